''' <summary>
''' Start screen, licence agreement, translations, and main's report.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class StartScreenTests

    <Test>
    Public Sub MainShowsTheStartScreenAndReportsTheResult()
        freshRecord()
        globals.s_regRecord = Nothing
        Dim caption As String = Nothing
        Using boxes As New Dialogs(Sub(form)
                                       caption = form.Text
                                       CType(form, frmStartup_V2).btnContinue.PerformClick()
                                   End Sub)
            globals.main()
            Assert.AreEqual("Enregistrement CLIP", caption)
            StringAssert.StartsWith("registration is not valid, but there is no corruption", boxes.allMessages)
        End Using
    End Sub

    <Test>
    Public Sub TranslatedFilesAreChosenByLanguage()
        Dim english As String = Path.Combine(getAssemblyDir(), "Texts", "INCIDENT_GB.htm")
        File.WriteAllText(english, "<table></table>")
        Try
            StringAssert.EndsWith("/Texts/INCIDENT_FR.htm", CLIP_INCIDENT_Tools.getTranslatedFilePath("INCIDENT_*.htm"))
            s_ClipLNG = "GB"
            StringAssert.EndsWith("/Texts/INCIDENT_GB.htm", CLIP_INCIDENT_Tools.getTranslatedFilePath("INCIDENT_*.htm"))
            Assert.IsNull(CLIP_INCIDENT_Tools.getTranslatedFilePath("\NOTHING_*.txt"))
            Assert.AreEqual("Motif de l'appel", textCodes.getText(RSRWin_Text_Helpdesk_ServiceReasonCode))
        Finally
            s_ClipLNG = "FR"
            File.Delete(english)
        End Try
    End Sub

    <Test>
    Public Sub TheProgramFindsItsFolderWhenItsPathHasASpace()
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("RUN_DIR"), "program files")
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(getAssemblyDir(), "Registration.exe"), Path.Combine(folder, "Registration.exe"), True)
        Dim copy As Reflection.Assembly = Reflection.Assembly.LoadFile(Path.Combine(folder, "Registration.exe"))
        Assert.AreEqual(folder, copy.GetType("Registration.globals").GetMethod("getAssemblyDir", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing))
    End Sub

    <Test>
    Public Sub ErrorsOnTheScreenAreLoggedAndReported()
        Dim logFile As String = Path.Combine(Environment.GetEnvironmentVariable("ALLUSERSPROFILE"), "RegistrationLog.txt")
        Assert.IsTrue(globals.ensureFolder(Path.GetDirectoryName(logFile)))
        globals.configureExceptionHandling()
        Dim window As New Form()
        Dim thrown As Boolean = False
        AddHandler window.Paint, Sub()
                                     If thrown Then Return
                                     thrown = True
                                     Throw New InvalidOperationException("no file C:\{4F2A}\x")
                                 End Sub
        Using boxes As New Dialogs(Sub(form) If boxes.messages.Count > 0 Then window.Close())
            window.ShowDialog()
            StringAssert.Contains("no file C:\{4F2A}\x", boxes.allMessages)
        End Using
        Using reader As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            StringAssert.Contains("(System.InvalidOperationException) : (no file C:\{4F2A}\x)", reader.ReadToEnd())
        End Using
    End Sub

    <Test>
    Public Sub StartScreenShowsFrenchTextsTheAgreementAndTheDaysLeft()
        freshRecord()
        Using form As New frmStartup_V2()
            Assert.AreEqual("Nombre de jours avant blocage de votre CLIP:" & vbCrLf & "5", form.lblDaysRemaining.Text)
            Assert.AreEqual("Plus tard", form.btnContinue.Text)
            StringAssert.StartsWith("CONTRAT DE LICENCE", form.txtEULA.Text)
            Assert.IsFalse(form.btnRegisterNow.Enabled)
            form.CheckBoxEULA.Checked = True
            Assert.IsTrue(form.btnRegisterNow.Enabled)
        End Using
    End Sub

    <Test>
    Public Sub CloseAfterTheGracePeriodEndsTheTrial()
        freshRecord().graceExpiry = s_todayInvariant
        Using form As New frmStartup_V2()
            Assert.AreEqual("Fermer", form.btnContinue.Text)
            Assert.IsFalse(form.lblDaysRemaining.Visible)
            form.Show()
            form.btnContinue.PerformClick()
            Assert.AreEqual(DialogResult.Cancel, form.DialogResult)
            Assert.IsFalse(s_regRecord.updateAllowedToRun)
        End Using
    End Sub

    <Test>
    Public Sub AcceptingTheAgreementRecordsIt()
        Dim record As CRegistrationRecord = freshRecord()
        globals.registerFromNowTo(30)
        Assert.IsTrue(record.isRegistered)
        Assert.IsFalse(record.isEULAAccepted)
        Using New Dialogs(Sub(form) CType(form, frmEULA).btnAccept.PerformClick())
            Assert.AreEqual(DialogResult.OK, New frmEULA().ShowDialog())
        End Using
        Assert.IsTrue(record.isEULAAccepted)
    End Sub

End Class

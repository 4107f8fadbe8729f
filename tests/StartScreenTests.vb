''' <summary>
''' Start screen, licence agreement, translations, and main's report.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class StartScreenTests

    <Test>
    Public Sub MainShowsTheStartScreenAndReportsTheResult()
        freshRecord()
        ' The record file is written, then s_regRecord is cleared, so main must load the record
        ' itself.
        globals.s_regRecord = Nothing
        Dim caption As String = Nothing
        Using boxes As New Dialogs(Sub(form)
                                       caption = form.Text
                                       ' Records the start screen's caption and presses Continue
                                       ' to end it.
                                       CType(form, frmStartup_V2).btnContinue.PerformClick()
                                   End Sub)
            globals.main()
            Assert.AreEqual("Enregistrement CLIP", caption)
            ' main reports the outcome in a message box.
            StringAssert.StartsWith("registration is not valid, but there is no corruption", boxes.allMessages)
        End Using
    End Sub

    <Test>
    Public Sub TranslatedFilesAreChosenByLanguage()
        Dim english As String = Path.Combine(getAssemblyDir(), "Texts", "INCIDENT_GB.htm")
        ' An English incident file is created so the GB lookup has a file to find; it is deleted
        ' in Finally.
        File.WriteAllText(english, "<table></table>")
        Try
            ' The * in the pattern is replaced by the current language, FR by default.
            StringAssert.EndsWith("/Texts/INCIDENT_FR.htm", CLIP_INCIDENT_Tools.getTranslatedFilePath("INCIDENT_*.htm"))
            s_ClipLNG = "GB"
            StringAssert.EndsWith("/Texts/INCIDENT_GB.htm", CLIP_INCIDENT_Tools.getTranslatedFilePath("INCIDENT_*.htm"))
            ' A pattern that matches no file gives Nothing.
            Assert.IsNull(CLIP_INCIDENT_Tools.getTranslatedFilePath("\NOTHING_*.txt"))
            Assert.AreEqual("Motif de l'appel", textCodes.getText(RSRWin_Text_Helpdesk_ServiceReasonCode))
        Finally
            ' Restored so later tests see French texts.
            s_ClipLNG = "FR"
            File.Delete(english)
        End Try
    End Sub

    <Test>
    Public Sub TheProgramAndItsAgreementAreFoundWhenItsPathHasASpace()
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("RUN_DIR"), "program files")
        Directory.CreateDirectory(Path.Combine(folder, "Texts"))
        ' The program and its Texts folder are copied to a folder whose name has a space.
        ' getAssemblyDir on the loaded copy must return that folder.
        File.Copy(Path.Combine(getAssemblyDir(), "Registration.exe"), Path.Combine(folder, "Registration.exe"), True)
        For Each text As String In Directory.GetFiles(Path.Combine(getAssemblyDir(), "Texts"))
            File.Copy(text, Path.Combine(folder, "Texts", Path.GetFileName(text)), True)
        Next
        Dim copy As Reflection.Assembly = Reflection.Assembly.LoadFile(Path.Combine(folder, "Registration.exe"))
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Assert.AreEqual(folder, copy.GetType("Registration.globals").GetMethod("getAssemblyDir", flags).Invoke(Nothing, Nothing))

        ' Internet Explorer, as a script that keeps the name of the file it is asked to show.
        Dim shown As String = Path.Combine(folder, "shown.txt")
        File.WriteAllText(Path.Combine(folder, "IExplore.exe"), "#!/bin/sh" & vbLf & "printf %s ""$1"" > '" & shown & "'" & vbLf)
        Process.Start("chmod", "+x '" & Path.Combine(folder, "IExplore.exe") & "'").WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & ":" & searchPath)
        Try
            Assert.IsTrue(copy.GetType("Registration.textCodes").GetMethod("launchDisplayUserLicense", flags).Invoke(Nothing, Nothing))
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        ' The script runs as a separate process, so the test waits up to 5 for it to write the
        ' file.
        pumpUntil(Function() File.Exists(shown) AndAlso File.ReadAllText(shown) <> "", 5)
        ' The licence path with the space must arrive whole as one argument.
        Assert.AreEqual(Path.Combine(folder, "Texts", "CLIP_License_FR.txt"), File.ReadAllText(shown))
    End Sub

    <Test>
    Public Sub ErrorsOnTheScreenAreLoggedAndReported()
        Dim logFile As String = Path.Combine(Environment.GetEnvironmentVariable("ALLUSERSPROFILE"), "RegistrationLog.txt")
        Assert.IsTrue(globals.ensureFolder(Path.GetDirectoryName(logFile)))
        ' Installs the program's exception handling before the window throws.
        globals.configureExceptionHandling()
        Dim window As New Form()
        Dim thrown As Boolean = False
        ' The Paint handler throws only once; the thrown flag stops later repaints from throwing
        ' again.
        AddHandler window.Paint, Sub()
                                     If thrown Then Return
                                     thrown = True
                                     Throw New InvalidOperationException("no file C:\{4F2A}\x")
                                 End Sub
        ' Closes the window once a message box has appeared, so ShowDialog returns.
        Using boxes As New Dialogs(Sub(form) If boxes.messages.Count > 0 Then window.Close())
            window.ShowDialog()
            StringAssert.Contains("no file C:\{4F2A}\x", boxes.allMessages)
        End Using
        ' FileShare.ReadWrite lets the log be read even if it is still open for writing.
        Using reader As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            StringAssert.Contains("(System.InvalidOperationException) : (no file C:\{4F2A}\x)", reader.ReadToEnd())
        End Using
    End Sub

    <Test>
    Public Sub StartScreenShowsFrenchTextsTheAgreementAndTheDaysLeft()
        freshRecord()
        Using form As New frmStartup_V2()
            ' A fresh record shows 5 days left under the French label.
            Assert.AreEqual("Nombre de jours avant blocage de votre CLIP:" & vbCrLf & "5", form.lblDaysRemaining.Text)
            Assert.AreEqual("Plus tard", form.btnContinue.Text)
            StringAssert.StartsWith("CONTRAT DE LICENCE", form.txtEULA.Text)
            ' Register Now stays disabled until the agreement box is ticked.
            Assert.IsFalse(form.btnRegisterNow.Enabled)
            form.CheckBoxEULA.Checked = True
            Assert.IsTrue(form.btnRegisterNow.Enabled)
        End Using
    End Sub

    <Test>
    Public Sub CloseAfterTheGracePeriodEndsTheTrial()
        ' A grace period that ends today turns Continue into Fermer and hides the days label.
        ' Pressing it returns Cancel and running is no longer allowed.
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
        ' registerFromNowTo registers the record but does not mark the agreement as accepted; only
        ' Accept in frmEULA does that.
        globals.registerFromNowTo(30)
        Assert.IsTrue(record.isRegistered)
        Assert.IsFalse(record.isEULAAccepted)
        Using New Dialogs(Sub(form) CType(form, frmEULA).btnAccept.PerformClick())
            Assert.AreEqual(DialogResult.OK, New frmEULA().ShowDialog())
        End Using
        Assert.IsTrue(record.isEULAAccepted)
    End Sub

End Class

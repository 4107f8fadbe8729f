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
        Finally
            s_ClipLNG = "FR"
            File.Delete(english)
        End Try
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

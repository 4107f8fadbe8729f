''' <summary>
''' Phone registration: the help desk screen.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class HelpDeskTests

    ''' <summary>
    ''' A new help desk screen (GetInstance keeps the first one it made).
    ''' </summary>
    Private Function openHelpDesk(ByVal reason As FrmHelpDesk.serviceReasonCode, ByVal userInfo As String) As FrmHelpDesk
        ' GetInstance hands back the screen it already holds, so the private static field
        ' "instance" is cleared by reflection first. That way each call builds a new screen with
        ' its own reason and userInfo, which the second screen in the first test depends on.
        GetType(FrmHelpDesk).GetField("instance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Dim desk As FrmHelpDesk = FrmHelpDesk.GetInstance(reason, userInfo)
        desk.Show()
        Return desk
    End Function

    ''' <summary>
    ''' The tests use index 0 as the box showing the code to read out and index 1 as the box the
    ''' unlock code is typed into.
    ''' </summary>
    Private Function codes(ByVal desk As FrmHelpDesk) As List(Of UserControlHelplineCode)
        Return desk.Controls.OfType(Of UserControlHelplineCode)().ToList()
    End Function

    <Test>
    Public Sub TheHelpDeskShowsWhatToReadOutToTheHelpLine()
        ' freshRecord makes this the program's record, so the screen should show its serial and
        ' its authentication code.
        Dim record As CRegistrationRecord = freshRecord()
        Using desk As FrmHelpDesk = openHelpDesk(FrmHelpDesk.serviceReasonCode.HelpDesk_NoToken, Nothing)
            StringAssert.StartsWith("Vous devez vous enregistrer par téléphone.", desk.lblCallHelpDeskInstructions.Text)
            Assert.AreEqual(s_serial, desk.textBoxSerial.Text)
            Assert.AreEqual(36, codes(desk)(0).str.Length)
            Assert.AreEqual(CType(record, IRegistrationRecord).getAuthenticationCode(), codes(desk)(0).str)
            Assert.AreEqual("", codes(desk)(1).str)
        End Using

        Using desk As FrmHelpDesk = openHelpDesk(FrmHelpDesk.serviceReasonCode.HelpDesk_ServerRequest, "call us")
            StringAssert.StartsWith("Le serveur ne peut traiter votre demande, elle doit être gérée par la helpline", desk.lblCallHelpDeskInstructions.Text)
            ' The userInfo passed to GetInstance ends the reason label, after a line break.
            StringAssert.EndsWith(vbCrLf & "call us", desk.lblCallHelpDeskReason.Text)
        End Using
    End Sub

    <Test>
    Public Sub WrongUnlockCodesAreRefusedAndChangeNothing()
        Dim record As CRegistrationRecord = freshRecord()
        ' Kept so that the test can check that wrong codes leave the grace period untouched.
        Dim grace As Date = record.graceExpiry
        Using desk As FrmHelpDesk = openHelpDesk(FrmHelpDesk.serviceReasonCode.HelpDesk_NoToken, Nothing)
            ' The second code is 36 characters long, like a real authentication code, so the right
            ' length alone must not get a code accepted.
            For Each code As String In {"ABC123", "ABCDEF123456ABCDEF123456ABCDEF123456"}
                ' Each click opens a modal message box; Dialogs records it and answers it so the
                ' test thread goes on.
                Using boxes As New Dialogs()
                    codes(desk)(1).str = code
                    desk.btnValidateCode.PerformClick()
                    Assert.AreEqual("Code incorrect, vérifiez votre saisie", boxes.allMessages, code)
                End Using
            Next
            ' None means the screen was not closed with a result.
            Assert.AreEqual(DialogResult.None, desk.DialogResult)
        End Using
        Assert.IsFalse(record.isCorrupt)
        Assert.IsFalse(record.isRegistered)
        Assert.AreEqual(grace, record.graceExpiry)
    End Sub

End Class

Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Security token detection, with the token stand-in of stubs/.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class TokenTests

    <TearDown>
    Public Sub removeToken()
        runScript("token-remove.sh")
    End Sub

    <Test>
    Public Sub OnlyACertificateValidNowWithItsKeyIsAToken()
        ' The token is removed first so the test starts without one. An inserted certificate that
        ' is no longer valid (token-insert.sh with -1) does not count as a token.
        removeToken()
        Assert.IsFalse(CertificateDetectLoop.TokenPresent)
        runScript("token-insert.sh", "-1")
        Assert.IsFalse(CertificateDetectLoop.TokenPresent, "expired")

        Dim withoutKey As String = Path.Combine(Environment.GetEnvironmentVariable("TOKEN_DIR"), "nokey.cer")
        ' makecert creates a self-signed certificate with the token's name but without its private
        ' key, and it is added to the current user's personal store.
        Process.Start(New ProcessStartInfo("makecert", "-r -n ""CN=Jalberex token"" " & withoutKey) With {.UseShellExecute = False}).WaitForExit()
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadWrite)
        store.Add(New X509Certificate2(withoutKey))
        store.Close()
        Assert.IsFalse(CertificateDetectLoop.TokenPresent, "without its key")

        runScript("token-insert.sh")
        ' Only a normal insert, valid now and with its key, is seen as a token.
        Assert.IsTrue(CertificateDetectLoop.TokenPresent)
    End Sub

    <Test>
    Public Sub TheTokenDialogClosesOnceTheTokenIsInserted()
        removeToken()
        Dim progress As Integer = 0
        Using New Dialogs(Sub(form)
                              ' Records the detection progress bar, inserts the token once it
                              ' reaches 2, and the dialog must then close with OK.
                              progress = CType(form, frmInsertToken).progBarDetect.Value
                              If progress = 2 Then runScript("token-insert.sh")
                          End Sub)
            Assert.AreEqual(DialogResult.OK, New frmInsertToken().ShowDialog())
        End Using
        Assert.GreaterOrEqual(progress, 2)

        ' Both Cancel and closing the window end the dialog with Cancel.
        For Each ending As Action(Of frmInsertToken) In {Sub(dialog As frmInsertToken) dialog.btnCancel.PerformClick(), Sub(dialog As frmInsertToken) dialog.Close()}
            removeToken()
            Dim dialog As New frmInsertToken()
            Using New Dialogs(Sub(form) ending(form))
                Assert.AreEqual(DialogResult.Cancel, dialog.ShowDialog())
            End Using
            runScript("token-insert.sh")
            ' Inserting the token after that, and waiting up to 3, must not change the closed
            ' dialog's result.
            pumpUntil(Function() dialog.DialogResult <> DialogResult.Cancel, 3)
            Assert.AreEqual(DialogResult.Cancel, dialog.DialogResult)
        Next
    End Sub

End Class

''' <summary>
''' Shows the licence agreement when it changed since it was accepted: Accept records it (OK),
''' Refuse leaves it unaccepted (Cancel), Print shows its file.
''' </summary>
Friend Class frmEULA

    Friend Sub New()
        InitializeComponent()

        Me.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)
        btnAccept.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Accept_License)
        btnPrint.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Print_License)
        btnRefuse.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Refuse_License)
        txtEULA.Text = textCodes.getTextEULA()
    End Sub

    Private Sub btnAccept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAccept.Click
        s_regRecord.setEULAAgreement()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click
        textCodes.launchDisplayUserLicense()
    End Sub

End Class

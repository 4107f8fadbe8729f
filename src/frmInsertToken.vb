Friend Class frmInsertToken


#Region "Private Members"

    Private WithEvents m_tokenDetectLoop As CertificateDetectLoop

#End Region


#Region "Private Methods"

    Private Sub translate()
        Me.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)
        lblInsertToken.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Token_InsertToken)
        btnCancel.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_CancelButtonTitle)

    End Sub

#End Region


#Region "Public Methods"

    Friend Sub New()
        'constructor
        MyBase.New()
        InitializeComponent()

        ' The tick and found handlers touch controls, so the loop is created only after
        ' InitializeComponent.
        m_tokenDetectLoop = New CertificateDetectLoop

        'start timer
        m_tokenDetectLoop.timerEnabled = True

        'translate form
        translate()

    End Sub

#End Region


#Region "Form Events"

    Private Sub frmInsertToken_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    End Sub

    'TimerTick event handler
    Private Sub m_tokenDetectLoop_TimerTick() Handles m_tokenDetectLoop.TimerTick
        ' Looping progress: with Minimum 0 and Maximum 10 the value runs 0 to 10 and then wraps,
        ' one cycle per 11 ticks.
        If progBarDetect.Value < progBarDetect.Maximum Then
            progBarDetect.Value = progBarDetect.Value + 1
        Else
            progBarDetect.Value = progBarDetect.Minimum

        End If
    End Sub

    'TokenFound event handler
    Private Sub m_tokenDetectLoop_TokenFound() Handles m_tokenDetectLoop.TokenFound
        ' Stop polling first so no further ticks or TokenFound events arrive after the dialog
        ' ends.
        m_tokenDetectLoop.timerEnabled = False
        Me.Hide()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    'Cancel button Click event handler
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    'Form Closed event handler: Cancel and the title bar's close box end the dialog too
    Private Sub frmInsertToken_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' No further ticks or TokenFound events once the dialog has ended.
        m_tokenDetectLoop.timerEnabled = False
    End Sub

#End Region

End Class

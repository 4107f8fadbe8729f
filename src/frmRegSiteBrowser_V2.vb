Friend Class frmRegSiteBrowser_V2

#Region "Private Members"

    ''' <summary>
    ''' Shared with the caller; this form only shows its browser and reacts to serverReply.
    ''' </summary>
    Private WithEvents m_serverComm As ServerCommunication

    Private WithEvents WebBrowser_Regsite As System.Windows.Forms.WebBrowser

#End Region


#Region "Public Methods"

    Public Sub New(ByVal serverComm As ServerCommunication)
        'constructor
        MyBase.New()

        'Set communication object
        m_serverComm = serverComm
        ' The browser belongs to the communication object and is taken here so the form can add it
        ' as a child control.
        Me.WebBrowser_Regsite = m_serverComm.browserControl

        Me.InitializeComponent()

        'Add browser
        Me.Controls.Add(WebBrowser_Regsite)

    End Sub

#End Region


#Region "Form Events"

    ' Form Resize EVENT
    Private Sub frmRegSiteBrowser_V2_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.doResize()
    End Sub

    'Resize Webrowser Control with form
    Private Sub doResize()

        ' Guards a Nothing browser; the browser sits at the origin and fills the whole client
        ' area.
        If WebBrowser_Regsite IsNot Nothing Then
            With WebBrowser_Regsite

                .Top = 0
                .Left = 0
                .Width = Me.ClientSize.Width
                .Height = Me.ClientSize.Height

            End With

        End If
    End Sub

    'Form Closed EVENT
    Private Sub frmRegSiteBrowser_V2_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' UseWaitCursor is application-wide, so it is cleared on every close or other windows
        ' would keep the wait cursor.
        System.Windows.Forms.Application.UseWaitCursor = False

        'evaluate formClosed reason
        Select Case e.CloseReason
            ' Only a user close reports cancellation to the communication object; these reasons
            ' leave DialogResult unchanged.
            Case CloseReason.None
            Case CloseReason.WindowsShutDown
            Case CloseReason.UserClosing
                'was the close event triggered by the user: user has canceled the registration process. Delay or Cancel
                m_serverComm.setUserCancel()
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

            Case Else

        End Select

    End Sub

    'start the server communication process as soon as the form is shown
    Private Sub frmRegSiteBrowser_V2_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        'translate windows text
        Me.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)

        ' Set before communication starts and cleared again in FormClosed.
        System.Windows.Forms.Application.UseWaitCursor = True

        'start communication
        m_serverComm.startCommunication(Nothing)

    End Sub

    Private Sub WebBrowser_Regsite_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser_Regsite.DocumentCompleted
        'note: the browsercontrol Readystate is not used just for the determination ... the page will be completly loaded
        System.Windows.Forms.Application.UseWaitCursor = False

    End Sub

    'serverReply event handler
    Private Sub m_serverComm_serverReply(ByVal status As KindOfServerStatus, ByVal regDate As DateTime, ByVal graceDate As DateTime, ByVal userInfo As String) Handles m_serverComm.serverReply
        ' Every status other than server_OK ends the dialog as Cancel.
        If status = KindOfServerStatus.server_OK Then
            'we are done ; we got all the expected data and stored them
            'hide the form
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

#End Region

End Class

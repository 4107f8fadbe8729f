' A help-desk dialog shows the product's authentication code and serial number and lets the user
' type a helpline unlock code. The constructor fills in translated labels and the two code
' controls, and picks instruction text by the service reason. It also loads an incident HTML page
' into a separate extended browser object. When that page finishes loading, its first table is
' trimmed to fewer columns and written into the visible browser. Validate closes the dialog with
' OK only for a 36-character code that the registration record accepts, and Cancel closes it with
' Cancel.
Imports System.ComponentModel
Imports mshtml

Friend Class FrmHelpDesk
#Region "fields"
  ''' <summary>
  ''' Holds the single form instance; GetInstance creates it once and returns it on every later
  ''' call.
  ''' </summary>
  Private Shared instance As FrmHelpDesk = Nothing
  Friend Enum serviceReasonCode
    HelpDesk_NoToken
    HelpDesk_ServerRequest
  End Enum

  Private m_serviceReasonCode As serviceReasonCode
  ''' <summary>
  ''' Server-supplied text, appended to the reason label only for HelpDesk_ServerRequest.
  ''' </summary>
  Private m_userInfo As String = Nothing
  Private WithEvents m_browser As Registration.WebBrowserExtensibility.WebBrowser2
  Private m_AuthControl As New UserControlHelplineCode
  Private m_UnlockControl As New UserControlHelplineCode
  ''' <summary>
  ''' Set to True once the incident table is found to have rows.
  ''' </summary>
  Private m_tableConverted As Boolean = False

#End Region


#Region "window elements"

#End Region

#Region "translations"
  Private Sub translate()
    Me.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)
    Me.lblTypeCodeHere.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_InputUnlockCode)
    Me.lblSerialNumber.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_SerialNumber)
    Me.btnCancelHelpDesk.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_CancelButtonTitle)
    Me.btnValidateCode.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_Validate)
    Me.lblAuthenticationCode.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_AuthenticationCode)
  End Sub
#End Region

#Region "properties"
  Friend ReadOnly Property serviceReason() As serviceReasonCode
    Get
      Return Me.m_serviceReasonCode
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Private, so forms are created only through GetInstance.
  ''' </summary>
  Private Sub New(ByVal reason As serviceReasonCode, ByVal userInfo As String)
    MyBase.New()
    InitializeComponent()

    Me.m_serviceReasonCode = reason
    Me.m_userInfo = userInfo

    translate()
    textBoxSerial.Text = globals.s_regRecord.serialNumber
    Me.Controls.Add(m_AuthControl)
    ' The authentication code is read-only, uses letter names and sits directly below its label.
    With m_AuthControl
      .useLetterNames = True
      .Top = Me.lblAuthenticationCode.Top + Me.lblAuthenticationCode.Height
      .Left = Me.lblAuthenticationCode.Left
      .canEdit = False
      .str = globals.s_regRecord.getAuthenticationCode
    End With

    Me.Controls.Add(m_UnlockControl)
    ' The unlock control is editable and starts empty; its str is what the Validate button checks.
    With m_UnlockControl
      .useLetterNames = False
      .Top = Me.lblTypeCodeHere.Top + Me.lblTypeCodeHere.Height
      .Left = Me.lblTypeCodeHere.Left
      .canEdit = True
      .str = Nothing
    End With


    'change messages
    Select Case Me.m_serviceReasonCode
      Case serviceReasonCode.HelpDesk_NoToken
        Me.lblCallHelpDeskInstructions.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_CallHelpDesk_PhoneRegistration) & vbCrLf & vbCrLf & _
          textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_ProvideLastDVDLetter)
        Me.lblCallHelpDeskReason.Text = Nothing
      Case serviceReasonCode.HelpDesk_ServerRequest
        Me.lblCallHelpDeskInstructions.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_CallHelpLine) & vbCrLf & vbCrLf & _
          textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_ProvideInvoice)
        Me.lblCallHelpDeskReason.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_ServerProvidedInfo) & vbCrLf & vbCrLf & Me.m_userInfo

    End Select

    'load incident information
    Dim filePath As String = CLIP_INCIDENT_Tools.getTranslatedFilePath("INCIDENT_*.htm")
    ' When no matching incident file is found, no browser is created, so the table conversion
    ' never runs.
    If Nothing <> filePath Then
      Call logInfo("navigate to '{0}'", filePath)
      Me.m_browser = New Registration.WebBrowserExtensibility.WebBrowser2
      Me.m_browser.Navigate(filePath)
    End If


  End Sub

  ''' <summary>
  ''' reason and userInfo take effect only on the first call; later calls return the existing form
  ''' and ignore new arguments.
  ''' </summary>
  Public Shared Function GetInstance(ByVal reason As serviceReasonCode, ByVal userInfo As String) As FrmHelpDesk
    If instance Is Nothing Then
      instance = New FrmHelpDesk(reason, userInfo)
    End If
    Return instance
  End Function

  Private Sub btnValidateCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValidateCode.Click
    ' The length must be exactly 36; a 35-character entry gets the same bad-code message as a
    ' rejected one, without consulting the registration record.
    If 36 = m_UnlockControl.str.Length Then
      ' Setting DialogResult closes a form shown modally and reports OK to the caller.
      If s_regRecord.takeHelpLineCode(m_UnlockControl.str) Then
        'code was valid for this product
        Me.DialogResult = DialogResult.OK
      Else
        'unknown code
        msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_BadUnlockCode, Nothing, MsgBoxStyle.Exclamation)
      End If
    Else
      'unknown code
      msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_BadUnlockCode, Nothing, MsgBoxStyle.Exclamation)
    End If
  End Sub

  Private Sub btnCancelHelpDesk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelHelpDesk.Click
    Me.DialogResult = DialogResult.Cancel
  End Sub


#Region "table"

  Private Sub FrmHelpDesk_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

  End Sub

  Private Sub updateHTML(ByVal newHTML As String)
    Try
      logInfo("updateHTML")
      ' A blank page is loaded and cleared before DocumentText replaces the content; exceptions
      ' are only logged.
      WebBrowser_Contact.Navigate("about:blank")
      WebBrowser_Contact.Document.Write(String.Empty)
      WebBrowser_Contact.DocumentText = newHTML

    Catch ex As Exception
      logException(ex, "frmHelpDesk::updateHTML")
    End Try

  End Sub


  ''' <summary>
  ''' Each completed load of the incident page rebuilds the visible contact table.
  ''' </summary>
  Private Sub m_browser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles m_browser.DocumentCompleted
    logInfo("m_browser_DocumentCompleted")
    updateHTML(getNewHTML_MSHTML)
  End Sub

  Private Function getNewHTML_MSHTML() As String
    logInfo("getNewHTML")
    Dim newHTML As String = Nothing
    Try
      Dim doc As HTMLDocument
      doc = m_browser.Document.DomDocument

      Dim table As HTMLTable
      ' Only the first table in the document is used.
      table = doc.getElementsByTagName("table").item(0)
      If Nothing IsNot table Then
        logInfo("converting table")
        Dim col As IHTMLElementCollection
        col = table.getElementsByTagName("tr")
        If 0 = col.length Then
          logError("zero rows found")
        Else
          logInfo("'{0}' rows found: assuming success", col.length)
          m_tableConverted = True
          ' Each row loses its last cell and then its second cell, so a row with cells A, B, C and
          ' D keeps A and C; an exception on any row is caught below and leaves the result
          ' Nothing.
          For Each dr As HTMLTableRow In col
            Dim cells As IHTMLElementCollection = dr.getElementsByTagName("td")
            dr.removeChild(cells.item(cells.length - 1))
            dr.removeChild(cells.item(1))
          Next
          ' The remaining rows are wrapped in a centred table inside a scrollable body.
          newHTML = "<body style=""overflow:auto""><table align=""center"">" & table.innerHTML & "</table></body>"
        End If
      Else
        logError("did not find contact numbers in incident table")
      End If
    Catch ex As Exception
      logInfo("Exception")
      logException(ex, "FrmHelpDesk::m_browser_DocumentCompleted")
    End Try

    ' Returns Nothing when there is no table, there are no rows, or an exception occurred, and
    ' updateHTML then receives Nothing.
    Return newHTML

  End Function

  ''' <summary>
  ''' Navigation errors are only logged with their status code.
  ''' </summary>
  Private Sub m_browser_NavigateError(ByVal sender As Object, ByVal e As Registration.WebBrowserExtensibility.WebBrowserNavigateErrorEventArgs) Handles m_browser.NavigateError
    logError("m_browser_NavigateError: '{0}'", e.StatusCode)
  End Sub


#End Region

End Class

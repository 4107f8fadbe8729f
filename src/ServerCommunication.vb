Imports System.Windows.Forms

Imports Registration.WebBrowserExtensibility

''' <summary>
''' Provides the ability to communicate with the registration server
''' </summary>
Friend NotInheritable Class ServerCommunication
	Private m_doc As HtmlDocument

	''' <summary>
	''' The name of the node in the response document, which has to be got
	''' </summary>
	Private Const s_RegServ_Status As String = "RegServ_Status"
	Private Const s_RegServ_RegDate As String = "RegServ_RegDate"
	Private Const s_RegServ_GraceDate As String = "RegServ_GraceDate"
	Private Const s_RegServ_UserInfo As String = "RegServ_UserInfo"
	Private Const s_RegServ_Key As String = "RegServ_Key"
	Private m_serverStatus As KindOfServerStatus = KindOfServerStatus.server_UnknownStatus
	Friend ReadOnly Property serverStatus() As KindOfServerStatus
		Get
			Return m_serverStatus
		End Get
	End Property
	Private m_userInfo As String = Nothing
	Friend ReadOnly Property userInfo() As String
		Get
			Return m_userInfo
		End Get
	End Property
	''' <summary>
	''' The information about the version tracking
	''' </summary>
	Private m_trackInfo As CTrackingInfo

	''' <summary>
	''' Set up the status
	''' </summary>
	Friend Sub setUserCancel()
		' Any status other than Busy or CommRequested ends the loop in waitCommunicationEnd. A reply
		' already received stays: Mono reports the close that the reply causes as UserClosing too.
		If ((m_serverStatus = KindOfServerStatus.server_Busy) Or (m_serverStatus = KindOfServerStatus.server_CommRequested)) Then
			m_serverStatus = KindOfServerStatus.server_UserCancel
		End If
	End Sub


	Public Sub New()
		m_browser = New WebBrowser2()
		m_browser.IsWebBrowserContextMenuEnabled = False
	End Sub
	Private WithEvents m_browser As WebBrowser2
	Friend ReadOnly Property browserControl() As WebBrowser
		Get
			Return m_browser
		End Get
	End Property

	Private ReadOnly Property isTrackingQuery() As Boolean
		Get
			Return m_trackInfo IsNot Nothing
		End Get
	End Property
	''' <summary>
	''' Start communication with server
	''' </summary>
	''' <returns>true if communication has started</returns>
	Public Overloads Function startCommunication(ByVal trackInfo As CTrackingInfo) As Boolean
		Dim success As Boolean
		Using New LogManagement.CLogBlock("startCommunication")
			' Passing Nothing selects registration mode; any other value selects version tracking
			' (see isTrackingQuery).
			m_trackInfo = trackInfo
			' The status is reset before building the URL. If there is no URL it stays
			' server_UnknownStatus and False is returned, so waitCommunicationEnd returns at once.
			m_serverStatus = KindOfServerStatus.server_UnknownStatus
			success = False
			gatewayTest.getGatewayConfigured()
			Dim queryURL As String = globals.s_regRecord.getQueryURL(m_trackInfo)
			LogManagement.logInfo("query URL is '{0}'", queryURL)
			If (Nothing <> queryURL) Then
				m_serverStatus = KindOfServerStatus.server_CommRequested
				m_browser.Navigate(queryURL)
				success = True
			End If
			LogManagement.logInfo("Start communication success: '{0}'", success)
		End Using
		Return success
	End Function


	''' <summary>
	''' Wait communication end
	''' </summary>
	''' <returns>the communication status</returns>
	Public Function waitCommunicationEnd() As KindOfServerStatus
		' DoEvents lets this thread run the browser's DocumentCompleted and NavigateError
		' handlers, which are the only code here that changes the status besides setUserCancel.
		' Without it the loop would never see a new status.
		While ((m_serverStatus = KindOfServerStatus.server_Busy) Or
				(m_serverStatus = KindOfServerStatus.server_CommRequested))
			Application.DoEvents()
			System.Threading.Thread.Sleep(250)
		End While
		Return m_serverStatus
	End Function


	''' <summary>
	''' Signal the status of the server
	''' </summary>
	Private Sub signalStatus(ByVal status As KindOfServerStatus, ByVal regDate As Date, ByVal graceDate As Date, ByVal userInfo As String)
		m_serverStatus = status
		m_userInfo = userInfo
		With globals.s_regRecord
			.registrationExpiryDate = regDate
			.graceExpiry = graceDate
		End With
		' The dates are read back from the record after being stored, so listeners get the values
		' the record holds.
		RaiseEvent serverReply(m_serverStatus, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, userInfo)
	End Sub
	''' <summary>
	''' Get an element by its name
	''' </summary>
	''' <param name="nodeID">the name of the node</param>
	''' <returns>the element or NOTHING if not found</returns>
	''' <remarks>returns the wanted node if found. If the first document hasn't it, look into the frames if there is any.</remarks>
	Private Function getDocumentNode(ByVal nodeID As String) As HtmlElement
		' The top document is searched first, then each frame one level deep. The first match
		' wins.
		Dim returned As HtmlElement = m_browser.Document.GetElementById(nodeID)
		If (Nothing Is returned) Then
			For Each subIFrame As Windows.Forms.HtmlWindow In m_browser.Document.Window.Frames
				returned = subIFrame.Document.GetElementById(nodeID)
				If (Nothing IsNot returned) Then
					Exit For
				End If
			Next
		End If
		Return returned
	End Function
	''' <summary>
	''' Get a document node value
	''' </summary>
	''' <returns>the node value or null</returns>
	Private Function getDocumentNodeValue(ByVal nodeID As String) As String
		getDocumentNodeValue = Nothing
		Dim sub_element As HtmlElement = getDocumentNode(nodeID)
		If (Nothing IsNot sub_element) Then
			getDocumentNodeValue = sub_element.GetAttribute("value")
			LogManagement.logInfo("value for node '{0}' is '{1}'", nodeID, getDocumentNodeValue)
		Else
			LogManagement.logError("node '{0}' is not found", nodeID)
		End If
	End Function

	''' <summary>
	''' Event to tell we have a reply from the server
	''' </summary>
	Friend Event serverReply(ByVal status As KindOfServerStatus, ByVal regDate As Date, ByVal graceDate As Date, ByVal userInfo As String)
	Private Sub m_browser_DocumentCompleted(ByVal sender As Object, _
		  ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) _
		  Handles m_browser.DocumentCompleted
		Using New LogManagement.CLogBlock("m_browser_DocumentCompleted")
			Dim status_str As String = getDocumentNodeValue(s_RegServ_Status)
			' A page without a status node is ignored and the wait continues. DocumentCompleted
			' also fires for pages that are not the reply.
			If (Nothing <> status_str) Then
				' The status node holds the numeric value of KindOfServerStatus. CType converts
				' the string as a number, so non-numeric text throws.
				Dim status As KindOfServerStatus = CType(status_str, KindOfServerStatus)
				' A Busy reply sets no status, so the wait goes on until a later page gives a
				' final status.
				Dim serverReceivedDocument As Boolean = Not (KindOfServerStatus.server_Busy = status)

				LogManagement.logInfo("server reply available: '{0}'", serverReceivedDocument)
				If (serverReceivedDocument) Then
					Dim regExpiryDate_str As String = getDocumentNodeValue(s_RegServ_RegDate)
					Dim graceExpiryDate_str As String = getDocumentNodeValue(s_RegServ_GraceDate)
					Dim userInfo_str As String = getDocumentNodeValue(s_RegServ_UserInfo)
					Dim key_str As String = getDocumentNodeValue(s_RegServ_Key)

					' Tracking mode only copies the status. No key check, no date change, and no
					' event on success.
					If (isTrackingQuery) Then
						m_serverStatus = status
						If (status = KindOfServerStatus.server_OK) Then
							If (globals.s_regRecord.setVersionTrackingSucceeded()) Then
								LogManagement.logInfo("Version tracking data has been updated")
							Else
								LogManagement.logInfo("CLIP doesn't succeed to record the version data")
								RaiseEvent serverReply(m_serverStatus, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, userInfo)
							End If
						Else
							LogManagement.logInfo("Version tracking sent but server doesn't replied a success code. Version Tracking will be try next launch")
						End If
					Else
						If (status = KindOfServerStatus.server_OK) Then
							' Dates are applied and the launch counter reset only when the key
							' check passes. A failed check reports server_badReplyKey and keeps
							' the stored dates.
							If (globals.s_regRecord.checkServerReply(status_str, regExpiryDate_str, graceExpiryDate_str, userInfo_str, key_str)) Then
								If (globals.s_regRecord.setVersionTrackingSucceeded()) Then
									LogManagement.logInfo("Version tracking data has been updated")
									Dim regExpiryDate As Date = dateManagement.s_todayInvariant
									dateManagement.parseDateString(regExpiryDate_str, regExpiryDate)
									Dim graceExpiryDate As Date = dateManagement.s_todayInvariant
									dateManagement.parseDateString(graceExpiryDate_str, graceExpiryDate)
									LogManagement.logInfo("Date returned by the server has been applied")
									' reset the lifetime counter 
									globals.s_regRecord.nbLaunch = 0
									signalStatus(status, regExpiryDate, graceExpiryDate, userInfo_str)
								Else
									LogManagement.logInfo("CLIP doesn't succeed to record the version tracking data")
									RaiseEvent serverReply(m_serverStatus, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, userInfo)
								End If
							Else
								LogManagement.logCriticalError("ServerCommunication::m_browser_DocumentCompleted invalid key ('{0}', '{1}', '{2}')", regExpiryDate_str, graceExpiryDate_str, key_str)
								signalStatus(KindOfServerStatus.server_badReplyKey, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, userInfo_str)
							End If
						Else
							LogManagement.logInfo("Registration sent but server doesn't replied a success code. The date returned has not been applied")
							' A non-OK registration reply keeps the stored dates and passes them
							' back unchanged.
							signalStatus(status, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, userInfo_str)
						End If
					End If
				End If
			End If
		End Using
	End Sub

	''' <summary>
	''' Manage the errors raised when navigating
	''' </summary>
	Private Sub m_browser_NavigateError(ByVal sender As Object, _
		   ByVal e As WebBrowserNavigateErrorEventArgs) Handles m_browser.NavigateError
		LogManagement.logWarning("ServerCommunication::m_browser_NavigateError '{0}' - Status Code : {1}", _
			 e.ToString(), e.StatusCode)
		' These navigation codes are reported as an authentication error and the next one as no
		' gateway. Every other code is a navigate error. In all three cases the user information
		' is cleared to Nothing.
		If ((e.StatusCode = -2146697208) Or (e.StatusCode = -2146697191)) Then
			signalStatus(KindOfServerStatus.server_AuthenticationError, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, Nothing)
		Else
			If (e.StatusCode = -2146697211) Then
				signalStatus(KindOfServerStatus.server_NoGateway, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, Nothing)
			Else
				signalStatus(KindOfServerStatus.server_NavigateError, globals.s_regRecord.registrationExpiryDate, globals.s_regRecord.graceExpiry, Nothing)
			End If
		End If
	End Sub

End Class

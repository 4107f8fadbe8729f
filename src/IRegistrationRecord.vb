''' <summary>
''' Licence record contract. Server reply fields reach checkServerReply as unparsed strings.
''' </summary>
Interface IRegistrationRecord

	Function setEULAAgreement() As Boolean

	Property stopNowRequested() As Boolean

	ReadOnly Property RegVersion() As String

	''' <summary>
	''' Declared as UInteger, so the launch count can never be negative, and it is both readable and
	''' writable.
	''' </summary>
	Property nbLaunch() As UInteger

	Function setVersionTrackingSucceeded() As Boolean

	Function getQueryURL(ByVal trackInfo As CTrackingInfo) As String

	Function getAuthenticationCode() As String

	Function takeHelpLineCode(ByVal code As String) As Boolean

	''' <summary>
	''' All five arguments arrive as plain strings, so converting dates or status and handling bad
	''' values is up to the implementation; the Boolean result reports the outcome.
	''' </summary>
	Function checkServerReply(ByVal status As String, ByVal stRegExpiry As String, ByVal stGraceExpiry As String, ByVal stUserInfo As String, ByVal key As String) As Boolean

	Function checkNbLaunchReached() As Boolean

	ReadOnly Property isCorrupt() As Boolean

	ReadOnly Property corruptCode() As textCodes.RSRWin_textCode

	ReadOnly Property isRegistered() As Boolean

	ReadOnly Property isEULAAccepted() As Boolean

	Property registrationExpiryDate() As DateTime

	Property graceExpiry() As DateTime

	''' <summary>
	''' UInteger, so the grace day count can never be negative.
	''' </summary>
	ReadOnly Property graceDays() As UInteger

	ReadOnly Property serialNumber() As String

	ReadOnly Property updateAllowedToRun() As Boolean

End Interface

Enum KindOfServerStatus	As Integer
	' Numbers from Enum ServerStatus as defined in WSLicense.cs on Web Server
	server_CommRequested	= -665
	server_UnknownStatus	= -666
	server_NavigateError	= -667
	server_NoGateway		= -668
	server_UserCancel		= -669
	server_badURLFragment	= -670
	server_badReplyKey		= -671
	server_AuthenticationError = -672

	server_OK				= 1
	server_Busy				= 0
	server_ImmediateStop	= -1
	server_RSACall			= -2
	server_HelpLineCall		= -3
	server_RetryLater		= -4
	server_ObsoleteSystem	= -5
End Enum

' Declares the handler signature for navigation-error events, which receive the sender and a
' WebBrowserNavigateErrorEventArgs.
Namespace WebBrowserExtensibility

	Public Delegate Sub WebBrowserNavigateErrorEventHandler(ByVal sender As Object, ByVal e As WebBrowserNavigateErrorEventArgs)

End Namespace

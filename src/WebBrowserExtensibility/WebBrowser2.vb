Imports System.Text.RegularExpressions

Namespace WebBrowserExtensibility

	''' <summary>
	''' A WebBrowser that raises NavigateError when a navigation fails. The engine tells of the
	''' failure through the status text "NavigateError code url", before the error page is loaded:
	''' code is the HTTP status, or the negative INET_E_ code when no server answered.
	''' </summary>
	Public Class WebBrowser2
		Inherits System.Windows.Forms.WebBrowser

		Public Event NavigateError As WebBrowserNavigateErrorEventHandler

		Protected Overrides Sub OnStatusTextChanged(ByVal e As EventArgs)
			MyBase.OnStatusTextChanged(e)
			Dim failure As Match = Regex.Match(Me.StatusText, "^NavigateError (-?\d+) (.*)$")
			If failure.Success Then
				RaiseEvent NavigateError(Me, New WebBrowserNavigateErrorEventArgs(failure.Groups(2).Value, CInt(failure.Groups(1).Value)))
			End If
		End Sub

	End Class

	Public Class WebBrowserNavigateErrorEventArgs
		Inherits EventArgs

		Private m_url As String
		Private m_statusCode As Integer

		Public Sub New(ByVal url As String, ByVal statusCode As Integer)
			m_url = url
			m_statusCode = statusCode
		End Sub

		Public ReadOnly Property Url() As String
			Get
				Return m_url
			End Get
		End Property

		Public ReadOnly Property StatusCode() As Integer
			Get
				Return m_statusCode
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return m_url
		End Function

	End Class

End Namespace

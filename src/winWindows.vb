' Exposes the user32 ShowWindow call and its show-state commands, so callers can hide, minimize,
' maximize or restore a window by handle.
Imports System.Runtime.InteropServices

Module winWindows

	<DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
	 Friend Function ShowWindow(ByVal hwnd As IntPtr, ByVal nCmdShow As ShowWindowCommands) As Boolean
	End Function

	Friend Enum ShowWindowCommands As Integer
		Hide = 0
		Normal = 1
		ShowMinimized = 2
		Maximize = 3
		ShowMaximized = 3
		ShowNoActivate = 4
		Show = 5
		Minimize = 6
		ShowMinNoActive = 7
		ShowNA = 8
		Restore = 9
		ShowDefault = 10
		ForceMinimize = 11
	End Enum

End Module

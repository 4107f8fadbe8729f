' Gathers machine identification through late-bound WMI queries and logs it: parent process name,
' model, BIOS serial, baseboard manufacturer and OS version. WMI_Read_Infos fills its ByRef
' arguments and the module fields s_model and s_setupInvoked. It then calls
' WMI_OperatingSystemInfo for the OS version. It returns False if any step outside the
' parent-process block throws.
Imports System.Diagnostics
Imports System.Management
Imports System.Reflection


' Additional information can be found in the Management Objects Browser (MBInfo.exe)


Module wmi_ser

	Friend Function WMI_Read_Infos(ByRef SerialNumber As String, ByRef Manufacturer As String, ByRef Model As String, ByRef OSVersion As String) As Boolean
		Using l_log As New CLogBlock("WMI_Read_Infos")

			Dim l_IsOK As Boolean = False

			Try
				Dim WMI_Services As Object, WMI_Object As Object

				WMI_Services = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\cimv2")
				WMI_Object = WMI_Services.Get("Win32_Process")

				Try
					Dim l_processId As String = Process.GetCurrentProcess.Id

					' This reads this process's Win32_Process row to find its parent.
					' GetProcessById throws if the parent has already exited; the inner Catch only
					' logs that, leaving s_setupInvoked unchanged and the overall result
					' unaffected.
					For Each WMI_Object In WMI_Services.ExecQuery("SELECT * FROM Win32_Process WHERE ProcessId = " & l_processId)
						Dim l_parentID As Integer = CInt(WMI_Object.ParentProcessId.ToString)
						Dim l_parentName As String = Process.GetProcessById(l_parentID).ProcessName
						logInfo("Started by                         :" & vbTab & "'" & l_parentName & "'") ' important, ne pas supprimer (gestion mise à jour)
						Dim l_regExpr As System.Text.RegularExpressions.Match
						' This is a case-insensitive prefix match: a parent named "Setup" sets
						' s_setupInvoked True, while "mysetup" sets it False.
						l_regExpr = System.Text.RegularExpressions.Regex.Match(l_parentName, "^setup", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
						s_setupInvoked = l_regExpr.Success ' When True, avoid starting MBS by the application (incremental update). Will close sooon
					Next
				Catch ex As Exception
					logException(ex, "MBInfos parent process management (not fatal)")
				End Try

				WMI_Services = GetObject("WinMgmts:")

				' Each class loop reads only its first instance. If a class returns none, the
				' matching ByRef argument keeps the caller's value.
				For Each WMI_Object In WMI_Services.instancesof("Win32_ComputerSystem")
					logInfo("Manufacturer (Win32_ComputerSystem):" & vbTab & "'" & WMI_Object.manufacturer.ToString & "'")
					s_model = WMI_Object.Model.ToString
					Model = s_model
					logInfo("Model        (Win32_ComputerSystem):" & vbTab & "'" & s_model & "'")
					Exit For
				Next

				For Each WMI_Object In WMI_Services.InstancesOf("Win32_BIOS")
					SerialNumber = WMI_Object.SerialNumber.ToString
					logInfo("Serial                             :" & vbTab & "'" & SerialNumber & "'")
					Exit For
				Next

				For Each WMI_Object In WMI_Services.InstancesOf("Win32_BaseBoard")
					Manufacturer = WMI_Object.Manufacturer.ToString
					logInfo("Manufacturer (Win32_BaseBoard)     :" & vbTab & "'" & Manufacturer & "'")
					logInfo("Model        (Win32_BaseBoard)     :" & vbTab & "'" & WMI_Object.model.ToString & "'")
					Exit For
				Next

				WMI_OperatingSystemInfo(OSVersion)

				l_IsOK = True
			Catch ex As Exception
				logException(ex, "MBInfos")
				l_IsOK = False
			End Try

			Return l_IsOK
		End Using
	End Function

	''' <summary>
	''' Caption, build and service-pack data are only logged. Version takes the Version of the last
	''' instance, or stays unchanged if there are none. Nothing is caught here, so a failure makes
	''' WMI_Read_Infos return False.
	''' </summary>
	Friend Sub WMI_OperatingSystemInfo(ByRef Version As String)

		Dim wmiObj As Object = GetObject("winmgmts:{impersonationLevel=impersonate}")
		Dim WMI_Objects As Object = wmiObj.InstancesOf("Win32_OperatingSystem")
		Dim WMI_Object As Object

		For Each WMI_Object In WMI_Objects
			Version = WMI_Object.Version
			logInfo("Operating System                   : '{0}'", WMI_Object.Caption)
			logInfo("Version                            : '{0}'", WMI_Object.Version)
			logInfo("BuildNumber                        : '{0}'", WMI_Object.BuildNumber)
			logInfo("BuildType                          : '{0}'", WMI_Object.BuildType)
			logInfo("Latest Service Pack                : '{0}'", WMI_Object.CSDVersion)

		Next
	End Sub

End Module

' Stand-in for the WMI service (winmgmts), a host these machines lack. The program's GetObject
' stand-in (stubs/WmiMoniker.vb) creates it by its ProgId. It answers the classes the program asks
' for from this machine: the DMI files of /sys/class/dmi/id, or of the folder that the environment
' variable WMI_DMI_PATH names; /proc for processes; /etc/os-release and the kernel for the system.
' A value that isn't there is Nothing, and reading it fails as it would with WMI.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

<ProgId("winmgmts")>
Public Class WmiService

    Public Function [Get](ByVal path As String) As Object
        Return path
    End Function

    ''' <summary>
    ''' Only "SELECT * FROM Win32_Process WHERE ProcessId = n".
    ''' </summary>
    Public Function ExecQuery(ByVal query As String) As Object()
        Dim processId As Match = Regex.Match(query, "FROM\s+Win32_Process\s+WHERE\s+ProcessId\s*=\s*(\d+)", RegexOptions.IgnoreCase)
        If Not processId.Success Or Not Directory.Exists("/proc/" & processId.Groups(1).Value) Then
            Return New Object() {}
        End If
        Return New Object() {New Win32_Process(processId.Groups(1).Value)}
    End Function

    Public Function InstancesOf(ByVal className As String) As Object()
        Select Case LCase(className)
            Case "win32_computersystem"
                Return New Object() {New Win32_ComputerSystem}
            Case "win32_bios"
                Return New Object() {New Win32_BIOS}
            Case "win32_baseboard"
                Return New Object() {New Win32_BaseBoard}
            Case "win32_operatingsystem"
                Return New Object() {New Win32_OperatingSystem}
        End Select
        Throw New COMException("Invalid class " & className)
    End Function

    ''' <summary>
    ''' The first line of file in folder, Nothing when there is no such file.
    ''' </summary>
    Friend Shared Function readLine(ByVal folder As String, ByVal file As String) As String
        Dim path As String = System.IO.Path.Combine(folder, file)
        If Not System.IO.File.Exists(path) Then
            Return Nothing
        End If
        Using reader As New StreamReader(path)
            Return Trim(reader.ReadLine())
        End Using
    End Function

    Friend Shared Function dmi(ByVal file As String) As String
        Dim folder As String = Environment.GetEnvironmentVariable("WMI_DMI_PATH")
        If folder = Nothing Then
            folder = "/sys/class/dmi/id"
        End If
        Return readLine(folder, file)
    End Function

    ''' <summary>
    ''' A value of /etc/os-release, without its quotes.
    ''' </summary>
    Friend Shared Function osRelease(ByVal name As String) As String
        If Not File.Exists("/etc/os-release") Then
            Return Nothing
        End If
        For Each line As String In File.ReadAllLines("/etc/os-release")
            If line.StartsWith(name & "=") Then
                Return line.Substring(name.Length + 1).Trim(""""c)
            End If
        Next
        Return Nothing
    End Function

End Class

Public Class Win32_ComputerSystem
    Public ReadOnly Property Manufacturer As String = WmiService.dmi("sys_vendor")
    Public ReadOnly Property Model As String = WmiService.dmi("product_name")
End Class

Public Class Win32_BIOS
    Public ReadOnly Property SerialNumber As String = WmiService.dmi("product_serial")
End Class

Public Class Win32_BaseBoard
    Public ReadOnly Property Manufacturer As String = WmiService.dmi("board_vendor")
    Public ReadOnly Property Model As String = WmiService.dmi("board_name")
End Class

Public Class Win32_OperatingSystem
    Public ReadOnly Property Version As String = WmiService.readLine("/proc/sys/kernel", "osrelease")
    Public ReadOnly Property Caption As String = WmiService.osRelease("PRETTY_NAME")
    Public ReadOnly Property BuildNumber As String = WmiService.osRelease("VERSION_ID")
    Public ReadOnly Property BuildType As String = WmiService.readLine("/proc/sys/kernel", "version")
    Public ReadOnly Property CSDVersion As String = Nothing
End Class

Public Class Win32_Process
    Public ReadOnly Property ParentProcessId As String

    Friend Sub New(ByVal processId As String)
        For Each line As String In File.ReadAllLines("/proc/" & processId & "/status")
            If line.StartsWith("PPid:") Then
                ParentProcessId = line.Substring(5).Trim()
            End If
        Next
    End Sub
End Class

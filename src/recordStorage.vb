Imports Microsoft.Win32
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

''' <summary>
''' Where the registration record is kept: an XML file in the All Users folder, and a second copy
''' of its XML in the registry under the installation's key.
''' </summary>
Module recordStorage
    Friend s_configFilePath As String = s_AllUsersPath & "\RegistrationRecord.xml"
    Private Const s_copyKey As String = s_ClipRegistryKey & "\Registration"
    Private Const s_copyValue As String = "record"

    Friend Function fileSave(ByVal text As String) As Boolean
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(s_copyKey)
                key.SetValue(s_copyValue, text)
            End Using
            Return True
        Catch ex As Exception
            Call logException(ex, "fileSave")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The copy, Nothing on a first start (no copy and no record file). A record file whose copy
    ''' is gone is given back as its own text, which is indented and so never equals the copy.
    ''' </summary>
    Friend Function fileRead() As String
        Dim copy As String = Nothing
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(s_copyKey)
            If (key IsNot Nothing) Then
                copy = key.GetValue(s_copyValue)
            End If
        End Using
        If (copy Is Nothing) And fileExists(s_configFilePath) Then
            copy = File.ReadAllText(s_configFilePath)
        End If
        Return copy
    End Function

    ''' <summary>
    ''' Lets every user write the record. A failure is only logged.
    ''' </summary>
    Friend Sub addFullAccessToWorld(ByVal path As String)
        Try
            Dim security As FileSecurity = File.GetAccessControl(path)
            security.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), FileSystemRights.FullControl, AccessControlType.Allow))
            File.SetAccessControl(path, security)
        Catch ex As Exception
            Call logException(ex, "addFullAccessToWorld '{0}'", path)
        End Try
    End Sub

End Module

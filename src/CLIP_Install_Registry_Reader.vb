Imports Microsoft.Win32

''' <summary>
''' Reads the values that the CLIP installation writes under HKLM.
''' </summary>
Module CLIP_Install_Registry_Reader
    Friend Const s_ClipRegistryKey As String = "SOFTWARE\OBBEMEX SA\CLIP\4.00"

    ''' <summary>
    ''' Language trigram of the installation; French until the installation's value is read.
    ''' </summary>
    Friend s_ClipLNG As String = "FR"
    Friend s_IPN As String = Nothing

    ''' <summary>
    ''' Base URL of the registration server (value regServerURL), Nothing to keep the one in
    ''' CRegistrationRecord.getQueryURL.
    ''' </summary>
    Friend s_regServerURL As String = Nothing

    ''' <summary>
    ''' False when the key, the install date, the install method or the version can't be read.
    ''' </summary>
    Friend Function readClipInstallRegistry(ByRef installDate As Date, ByRef installMethod As String, ByRef CLIPVersion As String) As Boolean
        Using (New CLogBlock("readClipInstallRegistry"))
            Try
                Using Clip_SubKey As RegistryKey = Registry.LocalMachine.OpenSubKey(s_ClipRegistryKey)
                    installMethod = Clip_SubKey.GetValue("InstallMethod")
                    CLIPVersion = Clip_SubKey.GetValue("CLIPVersion")
                    s_IPN = Clip_SubKey.GetValue("IPN")
                    s_ClipLNG = Clip_SubKey.GetValue("langue", s_ClipLNG)
                    s_regServerURL = Clip_SubKey.GetValue("regServerURL")
                    Call logInfo("install date '{0}', method '{1}', version '{2}', IPN '{3}', language '{4}'", Clip_SubKey.GetValue("InstallDate"), installMethod, CLIPVersion, s_IPN, s_ClipLNG)

                    Return parseDateString(Clip_SubKey.GetValue("InstallDate", ""), installDate) _
                        And (installMethod IsNot Nothing) And (CLIPVersion IsNot Nothing)
                End Using
            Catch ex As Exception
                Call logException(ex, "readClipInstallRegistry")
                Return False
            End Try
        End Using
    End Function

End Module

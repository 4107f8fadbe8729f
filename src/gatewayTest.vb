' Decides through WMI whether the machine has a working default gateway. For each IP-enabled
' adapter configuration with a non-empty gateway entry, it looks up the matching
' Win32_NetworkAdapter by caption. It returns True at the first one whose NetConnectionStatus
' counts as connected. Each adapter and gateway is logged inside nested blocks, and any exception
' is logged and yields False.
Imports System.Management
Friend Module gatewayTest
    Private s_gatewayResultLog As String = "gateway configuration result:'{0}'"

    ''' must run in an elevated context: allow to network adapters information querying
    Friend Function getGatewayConfigured() As Boolean
        Dim GatewayConfigured As Boolean = False

        Using logBlock As New LogManagement.CLogBlock("getGatewayConfigured")
            Try
                Dim wmiQueryString As String = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'True'"
                LogManagement.logInfo("performing query '{0}'", wmiQueryString)
                Dim query As New ObjectQuery(wmiQueryString)
                Dim searcher As New ManagementObjectSearcher(query)

                For Each queryObj As ManagementObject In searcher.Get()
                    Dim ItemCaption As String = queryObj.GetPropertyValue("Caption")
                    ' Configuration captions start with a bracketed index. For "[00000007]
                    ' Ethernet", InStr finds "]" at 11 and Mid from 13 gives "Ethernet". With no
                    ' "]", InStr gives 0 and only the first character is dropped.
                    Dim adapterName As String = Mid(ItemCaption, InStr(ItemCaption, "]") + 2)

                    Using adapterLogBlock As New LogManagement.CLogBlock("network config '{0}' (adapt name '{1}')", ItemCaption, adapterName)
                        'TEST DefaultIPGateway:  (Array:String) (Item List)
                        Dim gatewayItems As Array = queryObj.GetPropertyValue("DefaultIPGateway") 'Array
                        ' An adapter without a gateway yields a null property and is skipped.
                        If Not gatewayItems Is Nothing Then
                            For Each item As String In gatewayItems
                                Using gatewayLogBlock As New LogManagement.CLogBlock("defaultIPGateway '{0}'", item)
                                    ' This is a string comparison, so both Nothing and "" count as
                                    ' empty and are skipped.
                                    If Nothing <> item Then ' <=> Is empty gateway
                                        ' Backslashes and quotes are escaped for the WQL string
                                        ' literal. LIKE with % on both sides matches any caption
                                        ' containing the name, so several adapters may be checked.
                                        Dim adapterQueryString As String = "Select * from Win32_NetworkAdapter Where Caption like '%" & Replace(Replace(adapterName, "\", "\\"), "'", "\'") & "%'"
                                        LogManagement.logInfo("performing query '{0}'", adapterQueryString)
                                        Dim adapterQuery As New ObjectQuery(adapterQueryString)
                                        Dim adapterSearcher As New ManagementObjectSearcher(adapterQuery)

                                        For Each adapterObj As ManagementObject In adapterSearcher.Get()

                                            If checkAdapterStatus(adapterObj.GetPropertyValue("NetConnectionStatus")) Then
                                                GatewayConfigured = True
                                                LogManagement.logInfo(s_gatewayResultLog, GatewayConfigured)
                                                ' Returning here still disposes every open Using
                                                ' block, so the END lines are written for all of
                                                ' them.
                                                Return GatewayConfigured
                                            End If

                                        Next

                                    End If 'current gateway info is valid => we can look at interface state
                                End Using 'log one gateway
                            Next
                        End If
                    End Using 'adapter in network profile
                Next
                ' This is reached only when no adapter passed, and then the result is False.
                LogManagement.logWarning(s_gatewayResultLog, GatewayConfigured)
            Catch ex As Exception
                LogManagement.logException(ex, "GetGatewayConfigured")
            End Try
        End Using

        Return GatewayConfigured
    End Function



    ''' <summary>
    ''' returns False on ERROR or on hardware disabled
    ''' </summary>
    Private Function checkAdapterStatus(ByVal status As Object) As Boolean
        ' Only status 2 (Connected) and status 9 (Authentication succeeded) make the result True.
        ' Every other value gives False.
        Dim isConnected As Boolean = False
        Dim isError As Boolean = False
        Dim statusName As String
        Select Case status
            Case 0
                statusName = "(0x0)    Disconnected"
            Case 1
                statusName = "(0x1)    Connecting"
            Case 2
                statusName = "(0x2)    Connected"
                isConnected = True
            Case 3
                statusName = "(0x3)    Disconnecting"
            Case 4
                statusName = "(0x4)    Hardware not present"
            Case 5
                statusName = "(0x5)    Hardware disabled"
            Case 6
                statusName = "(0x6)    Hardware malfunction"
            Case 7
                statusName = "(0x7)    Media disconnected"
            Case 8
                statusName = "(0x8)    Authenticating"
            Case 9
                statusName = "(0x9)    Authentication succeeded"
                isConnected = True
            Case 10
                statusName = "(0xA) Authentication failed"
            Case 11
                statusName = "(0xB) Invalid address"
            Case 12
                statusName = "(0xC) Credentials required"
            Case Else
                ' Values outside 0 to 12 are logged as errors rather than info.
                statusName = "unknown status"
                isError = True
        End Select
        Dim logText As String = String.Format("adapter status is '{0}', result of test is '{1}'", status, statusName)
        If Not isError Then
            LogManagement.logInfo(logText)
        Else
            LogManagement.logError(logText)
        End If

        Return isConnected
    End Function

End Module

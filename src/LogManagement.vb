''' <summary>
''' Writes timestamped, levelled lines to one append-mode text file, opened on the first entry in a
''' Logs folder under the current directory, or in ALLUSERSPROFILE when that folder is missing.
''' Every public helper funnels into the private log routine, which treats the text as a composite
''' format string filled from the trailing arguments. Once any write throws, logging stays off for
''' the rest of the process. CLogBlock, used with Using, writes BEGIN and END lines and indents the
''' entries between them by one tab per open block.
''' </summary>
Friend Module LogManagement
    Private s_logWriter As System.IO.TextWriter
    Friend s_AllUsersPath As String = Environment.GetEnvironmentVariable("ALLUSERSPROFILE")
    ''' <summary>
    ''' The leading backslash is needed because the name is appended straight onto a folder path.
    ''' </summary>
    Private s_logFileName As String = "\RegistrationLog.txt"
    ' should exist in production environment
    Private s_logFolderRelativeProduction As String = "\..\..\Data\User\Logs"
    ' in AllUsersPath in development
    Private s_logFolderDev As String = s_AllUsersPath ' in dev case
    Private s_logIndent As String
    ''' <summary>
    ''' Latch that is set once when logging throws. Every later call then returns at once, and
    ''' nothing resets it.
    ''' </summary>
    Private s_logException As Boolean = False

    Private Function getLogFolderPath() As String
        ' The path is relative to the process working directory, not the assembly folder, so the
        ' chosen folder depends on how the program was started.
        Dim prodPath As String = Environment.CurrentDirectory & s_logFolderRelativeProduction
        If globals.folderExists(prodPath) Then
            Return prodPath
        Else
            Return s_logFolderDev
        End If
    End Function

    Private Enum kindOfLogEntry
        Log_Info
        Log_Warning
        Log_Error
        Log_CriticalError
    End Enum


    Private Sub log(ByVal kind As kindOfLogEntry, ByVal text As String, ByVal ParamArray args() As Object)
        Try
            If s_logException Then
                Exit Sub
            End If
            If s_logWriter Is Nothing Then
                ' AppendText creates the file if needed and keeps earlier sessions; the two blank
                ' lines separate them.
                s_logWriter = System.IO.File.AppendText(getLogFolderPath() & s_logFileName)
                s_logWriter.Write(vbCrLf & vbCrLf)

                s_logIndent = Nothing
                ' This nested call sees the writer already set, so the session header is written
                ' before the caller's own entry.
                logInfo("Starting new log session")
            End If
            If Not s_logWriter Is Nothing Then
                With s_logWriter
                    ' The text is a format string, so a literal brace in it makes WriteLine throw,
                    ' which trips the latch. Info entries have an empty kind field because the
                    ' kind string is Nothing; a warning looks like date, tab, time, tab, WARN,
                    ' indent, tab, text.
                    .WriteLine(getTimeStamp() & vbTab & getLogKindString(kind) & s_logIndent & vbTab & text, args)
                    ' Flushing after each entry keeps the file complete if the process dies.
                    .Flush()
                End With
            End If

        Catch ex As Exception
            s_logException = True
            System.Diagnostics.Debugger.Log(1, "ERR", "Exception in LogManagement::log(), cannot log!")
        End Try
    End Sub

    Friend Sub logInfo(ByVal text As String, ByVal ParamArray args() As Object)
        log(kindOfLogEntry.Log_Info, text, args)
    End Sub

    Friend Sub logWarning(ByVal text As String, ByVal ParamArray args() As Object)
        log(kindOfLogEntry.Log_Warning, text, args)
    End Sub

    Friend Sub logError(ByVal text As String, ByVal ParamArray args() As Object)
        log(kindOfLogEntry.Log_Error, text, args)
    End Sub

    Friend Sub logCriticalError(ByVal text As String, ByVal ParamArray args() As Object)
        log(kindOfLogEntry.Log_CriticalError, text, args)
    End Sub

    Friend Sub logException(ByVal ex As Exception, ByVal context As String, ByVal ParamArray args() As Object)
        ' The text is already formatted: it goes in as an argument, so braces in it are kept.
        logError("{0}", getExceptionLog(ex, context, args))
    End Sub

    Friend Sub logCriticalException(ByVal ex As Exception, ByVal context As String, ByVal ParamArray args() As Object)
        log(kindOfLogEntry.Log_CriticalError, "{0}", getExceptionLog(ex, context, args))
    End Sub


    Private Function getExceptionLog(ByVal ex As Exception, ByVal context As String, ByVal ParamArray args() As Object) As String
        ' The context is itself a format string, filled from args.
        Dim dsc As String = String.Format(context, args)
        Return String.Format("exception in '{0}' ({1}) : ({2})" & vbCrLf & "{3}", _
                        dsc, ex.GetType.FullName, ex.Message, ex.StackTrace.ToString)
    End Function

    Private Function getLogKindString(ByVal kind As kindOfLogEntry) As String
        ' The fallback covers values outside the enum. All codes are four characters so the
        ' columns line up.
        Dim kindStr As String = "UNK_"
        Select Case kind
            Case kindOfLogEntry.Log_Info
                kindStr = Nothing
            Case kindOfLogEntry.Log_Warning
                kindStr = "WARN"
            Case kindOfLogEntry.Log_Error
                kindStr = "ERR_"
            Case kindOfLogEntry.Log_CriticalError
                kindStr = "CRIT"
        End Select

        Return kindStr
    End Function

    Private Function getTimeStamp() As String
        Return Today.ToString("dd-MM-yyy") & vbTab & Now.ToString("HH:mm:ss:fff")
    End Function

    Private Sub beginLogBlock(ByVal desc As String)
        logInfo("BEGIN " & desc)
        ' Each open block adds one tab. Two nested blocks give two tabs, and ending the inner one
        ' leaves one.
        s_logIndent &= vbTab
    End Sub

    Private Sub endLogBlock(ByVal desc As String)
        ' Mid from position 2 drops one tab, and gives an empty string when there is none. It runs
        ' before the END line so that END aligns with its BEGIN.
        s_logIndent = Mid(s_logIndent, 2)
        logInfo("END " & desc)
    End Sub

    ''' <summary>
    ''' class meant to be used with Using construct, logging block begin and end
    ''' </summary>
    Friend Class CLogBlock
        Implements IDisposable
        Private m_desc As String

        Friend Sub New(ByVal blockDesc As String, ByVal ParamArray args() As Object)
            ' The description is formatted once and kept so the END line repeats it exactly.
            m_desc = String.Format(blockDesc, args)
            LogManagement.beginLogBlock(m_desc)
        End Sub

        ''' <summary>
        ''' Although private, this is reached through IDisposable, which End Using calls even when
        ''' the block exits by exception or Return.
        ''' </summary>
        Private Sub Dispose() Implements System.IDisposable.Dispose
            LogManagement.endLogBlock(m_desc)
        End Sub
    End Class

End Module

''' <summary>Manages unhandled exceptions on the main Form thread
'''     Front end for logging and gracefully reporting problems to user
''' See .NET
''' </summary>
Friend Class ThreadExceptionHandler

    ' Logs the UI thread exceptions.
    'NOTE attention ne jamais afficher de message qui depend du localize: crash dans le crash
    Public Sub OnThreadException(ByVal Sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        ' UI-thread exceptions are logged and shown in a fixed English box. Handling this event
        ' stops the default Windows Forms error dialog and lets the application continue.
        System.Diagnostics.Debugger.Log(1, "ERR", "ThreadExceptionHandler::OnThreadException '" & e.Exception.Message & "'")
        LogManagement.logCriticalException(e.Exception, "ThreadExceptionHandler::OnThreadException")
        MsgBox("Critical Exception detected" & vbCrLf & "'" & e.Exception.Message & "'", MsgBoxStyle.Critical)
    End Sub

    ''' <summary>Handles the case where  errors in exceptionnal handling... = crash 
    '''  </summary>
    ''' <param name="Sender">Object that triggered the exception </param>
    ''' <param name="e">Exceptions thrown </param>
    Public Sub OnUnhandledException(ByVal Sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        ' The runtime still ends the process after this handler returns. The box is the only
        ' notice the user gets.
        Dim ex As Exception = e.ExceptionObject
        'Us english and A fix language to avoid bug in wrong language detectoin stuff in systeme
        MsgBox("Critical Exception detected, CLIP will stop" & vbCrLf & "'" & ex.Message & "'")
    End Sub

End Class 'ThreadExceptionHandler

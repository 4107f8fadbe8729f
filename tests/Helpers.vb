Imports Microsoft.Win32

''' <summary>
''' The machine the tests run on, as tests/run.sh sets it up: the installation's registry values,
''' the DMI folder of the WMI stand-in, the record and the stand-in scripts of stubs/.
''' </summary>
Friend Module Machine

    Friend ReadOnly s_root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
    Friend ReadOnly s_dmiFolder As String = Environment.GetEnvironmentVariable("WMI_DMI_PATH")
    Friend Const s_serial As String = "SN0001234"

    ''' <summary>
    ''' This PC as the DMI files describe it: serial, maker and model (Nothing leaves a file out).
    ''' </summary>
    Friend Sub setMachine(ByVal serial As String, Optional ByVal maker As String = "Example Computers", Optional ByVal model As String = "Model 2000")
        Directory.CreateDirectory(s_dmiFolder)
        For Each value As String() In {New String() {"product_serial", serial}, New String() {"sys_vendor", maker},
                                       New String() {"board_vendor", maker}, New String() {"product_name", model}, New String() {"board_name", "Board"}}
            Dim file As String = Path.Combine(s_dmiFolder, value(0))
            If value(1) Is Nothing Then
                IO.File.Delete(file)
            Else
                IO.File.WriteAllText(file, value(1) & vbLf)
            End If
        Next
    End Sub

    Friend Function installKey() As RegistryKey
        Return Registry.LocalMachine.CreateSubKey(s_ClipRegistryKey)
    End Function

    ''' <summary>
    ''' A first start on this PC: no record yet. The new record becomes the program's.
    ''' </summary>
    Friend Function freshRecord() As CRegistrationRecord
        setMachine(s_serial)
        IO.File.Delete(s_configFilePath.Replace("\"c, "/"c))
        installKey().DeleteSubKeyTree("Registration", False)
        Return newRecord(True)
    End Function

    Friend Function newRecord(ByVal repair As Boolean) As CRegistrationRecord
        Dim record As New CRegistrationRecord(repair)
        globals.s_regRecord = record
        Return record
    End Function

    Friend Sub runScript(ByVal script As String, Optional ByVal args As String = "")
        Using process As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(s_root, "stubs", script) & """ " & args) With {.UseShellExecute = False})
            process.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the message loop until done gives True, for at most seconds.
    ''' </summary>
    Friend Function pumpUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 15) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        While Not done() And Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return done()
    End Function

End Module

''' <summary>
''' Answers the windows that the code under test opens modally: every 100 ms, on the test's
''' thread, each open message box is recorded and answered with answer, and each other visible
''' form is handed to onForm (which may open more modal windows).
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Private WithEvents m_timer As New Timer With {.Interval = 100}
    Friend ReadOnly messages As New List(Of String)
    Friend answer As DialogResult = DialogResult.OK
    Friend onForm As Action(Of Form)

    Friend Sub New(Optional ByVal onForm As Action(Of Form) = Nothing)
        Me.onForm = onForm
        m_timer.Start()
    End Sub

    Private Sub tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
        For Each form As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If form.GetType().Name = "MessageBoxForm" Then
                messages.Add(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                form.DialogResult = answer
            ElseIf form.Visible And onForm IsNot Nothing Then
                ' Posted, so that the tick ends first: a timer doesn't tick again inside its tick.
                form.BeginInvoke(onForm, form)
            End If
        Next
    End Sub

    Friend ReadOnly Property allMessages As String
        Get
            Return String.Join(vbLf, messages)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub

End Class

''' <summary>
''' A web server on 127.0.0.1 that answers every request with status and page, and keeps the last
''' URL asked for.
''' </summary>
Friend Class PageServer
    Implements IDisposable

    Private m_listener As New Net.HttpListener()
    Friend ReadOnly url As String
    Friend page As String = ""
    Friend status As Integer = 200
    Friend lastRequest As Uri

    Friend Sub New(ByVal port As Integer)
        url = "http://127.0.0.1:" & port
        m_listener.Prefixes.Add(url & "/")
        m_listener.Start()
        m_listener.BeginGetContext(AddressOf answer, Nothing)
    End Sub

    Private Sub answer(ByVal result As IAsyncResult)
        If Not m_listener.IsListening Then Return
        Dim context As Net.HttpListenerContext = m_listener.EndGetContext(result)
        m_listener.BeginGetContext(AddressOf answer, Nothing)
        lastRequest = context.Request.Url
        Dim body As Byte() = Text.Encoding.UTF8.GetBytes(page)
        context.Response.StatusCode = status
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' A reply page of the registration server.
    ''' </summary>
    Friend Shared Function reply(ByVal status As String, ByVal regDate As String, ByVal userInfo As String, ByVal key As String) As String
        Return String.Format("<html><body><input id=""RegServ_Status"" value=""{0}""><input id=""RegServ_RegDate"" value=""{1}"">" &
                             "<input id=""RegServ_GraceDate"" value=""{1}""><input id=""RegServ_UserInfo"" value=""{2}""><input id=""RegServ_Key"" value=""{3}""></body></html>",
                             status, regDate, userInfo, key)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_listener.Close()
    End Sub

End Class

' Stand-in for the registration server, a licence server: it always refuses. It answers the two
' pages of the registration client's query (/registrations/clip_interface.php, and vtrack.php for
' version tracking) on 127.0.0.1 with a page holding RegServ_Status, RegServ_RegDate,
' RegServ_GraceDate, RegServ_UserInfo and RegServ_Key as value attributes. The status is a refusal
' (default -2, call the administrator; another one may be given, never 1) with no key, and the
' user text is made from the request's fields.
' Usage: mono regserver.exe PORT [STATUS]
Imports System.Net
Imports System.Text

Module RegServer

    Function Main(ByVal args As String()) As Integer
        Dim status As Integer = -2
        If args.Length > 1 Then status = CInt(args(1))
        If args.Length = 0 Or status = 1 Then
            Console.Error.WriteLine("usage: regserver PORT [STATUS], STATUS a refusal (not 1)")
            Return 2
        End If
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("registration server stand-in on port {0}, status {1}", args(0), status)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim path As String = context.Request.Url.AbsolutePath
            Console.WriteLine("{0} {1}", context.Request.HttpMethod, context.Request.Url)
            If path = "/registrations/clip_interface.php" Or path = "/registrations/vtrack.php" Then
                reply(context.Response, 200, replyPage(context.Request.QueryString, status))
            Else
                reply(context.Response, 404, "<html><body>not found</body></html>")
            End If
        End While
        Return 0
    End Function

    Private Function replyPage(ByVal query As Specialized.NameValueCollection, ByVal status As Integer) As String
        Dim userInfo As String = String.Format("Registration refused for PC '{0}' ({1}), IPN '{2}', CLIP {3} installed {4}, client {5}",
            query("PCSerial"), query("PCManuf"), query("IPN"), query("Clip_ver"), query("Inst_Date"), query("Reg_ver"))
        Dim page As New StringBuilder("<html><body><form>" & vbCrLf)
        For Each field As String() In {
                New String() {"RegServ_Status", CStr(status)},
                New String() {"RegServ_RegDate", query("PCDate")},
                New String() {"RegServ_GraceDate", query("PCDate")},
                New String() {"RegServ_UserInfo", userInfo},
                New String() {"RegServ_Key", ""}}
            page.AppendFormat("<input type=""hidden"" id=""{0}"" value=""{1}"">" & vbCrLf, field(0), WebUtility.HtmlEncode(field(1)))
        Next
        Return page.Append("</form></body></html>").ToString()
    End Function

    Private Sub reply(ByVal response As HttpListenerResponse, ByVal code As Integer, ByVal html As String)
        Dim body As Byte() = Encoding.UTF8.GetBytes(html)
        response.StatusCode = code
        response.ContentType = "text/html; charset=utf-8"
        response.ContentLength64 = body.Length
        response.OutputStream.Write(body, 0, body.Length)
        response.Close()
    End Sub

End Module

''' <summary>
''' Online registration through the browser control, with the engine and server stand-ins.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class OnlineTests

    ''' <summary>
    ''' The page server is created again for each test and disposed in stopServer, so a page or
    ''' status set by one test never reaches the next; tests set its page and status and read url
    ''' and lastRequest.
    ''' </summary>
    Private m_server As PageServer
    ''' <summary>
    ''' Holds every host form that communicate opens, so stopServer can close them all after the
    ''' test.
    ''' </summary>
    Private m_windows As New List(Of Form)

    <SetUp>
    Public Sub startServer()
        m_server = New PageServer(8472)
    End Sub

    <TearDown>
    Public Sub stopServer()
        m_server.Dispose()
        ' Closes the host windows, then runs token-remove.sh so a token inserted during a test is
        ' gone before the next one starts.
        m_windows.ForEach(Sub(window) window.Close())
        runScript("token-remove.sh")
    End Sub

    ''' <summary>
    ''' Starts a communication as frmRegSiteBrowser_V2 does, and waits for its page.
    ''' </summary>
    Private Function communicate(ByVal serverURL As String, Optional ByVal track As CTrackingInfo = Nothing) As ServerCommunication
        ' The server URL reaches ServerCommunication only through the shared s_regServerURL, so it
        ' is set before the communication is created and started.
        s_regServerURL = serverURL
        Dim comm As New ServerCommunication()
        Dim window As New Form()
        ' The browser control is put in a shown form, the way the real window hosts it.
        window.Controls.Add(comm.browserControl)
        window.Show()
        m_windows.Add(window)
        Dim loaded As Boolean = False
        ' The handler is attached before startCommunication, so a page that completes during that
        ' call is still seen.
        AddHandler comm.browserControl.DocumentCompleted, Sub() loaded = True
        comm.startCommunication(track)
        ' The test fails here if no page completes while pumpUntil is waiting.
        Assert.IsTrue(pumpUntil(Function() loaded), "page loaded")
        Return comm
    End Function

    <Test>
    Public Sub TheRegistrationWindowBringsBackTheServersRefusal()
        ' Starts regserver.exe under mono on the port in REGSERVER_PORT; the Finally block kills
        ' it even when an assertion fails.
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", "regserver.exe " & Environment.GetEnvironmentVariable("REGSERVER_PORT")) With {.UseShellExecute = False})
        Try
            runScript("token-insert.sh")
            freshRecord()
            Dim registerPressed As Boolean = False
            ' The callback runs for each form shown; forms other than frmStartup_V2 are ignored.
            ' The first start screen gets the agreement ticked and Register Now pressed, and any
            ' later one gets Continue pressed, which ends the dialog.
            Using boxes As New Dialogs(Sub(form)
                                           Dim startup As frmStartup_V2 = TryCast(form, frmStartup_V2)
                                           If startup Is Nothing Then Return
                                           startup.CheckBoxEULA.Checked = True
                                           If registerPressed Then startup.btnContinue.PerformClick() Else startup.btnRegisterNow.PerformClick()
                                           registerPressed = True
                                       End Sub)
                ' Connects to the server port until a connection succeeds, because Process.Start
                ' returns before the server is listening.
                Assert.IsTrue(pumpUntil(Function()
                                            Try
                                                Using New Net.Sockets.TcpClient("127.0.0.1", CInt(Environment.GetEnvironmentVariable("REGSERVER_PORT")))
                                                End Using
                                                Return True
                                            Catch ex As Net.Sockets.SocketException
                                                Return False
                                            End Try
                                        End Function), "server started")
                Call New frmStartup_V2().ShowDialog()
                ' The refusal must reach the message boxes with the local French advice, the
                ' server's text and the serial line.
                StringAssert.Contains("contactez votre administrateur", boxes.allMessages)
                StringAssert.Contains("Registration refused for PC 'SN0001234' (Example Computers), IPN 'IPN-0001'", boxes.allMessages)
                StringAssert.Contains("Numéro de série de votre CLIP: 'SN0001234' (model: 'Model 2000')", boxes.allMessages)
            End Using
            ' A refused registration must leave the record unregistered.
            Assert.IsFalse(s_regRecord.isRegistered)
        Finally
            server.Kill()
        End Try
    End Sub

    <Test>
    Public Sub RepliesAreCheckedBeforeTheyCount()
        Dim record As CRegistrationRecord = freshRecord()
        Dim grace As Date = record.graceExpiry
        Dim later As String = getDateString(Today.AddDays(300))

        ' Reply fields are status, date, user text and key. Status -2 gives server_RSACall with
        ' the third field as userInfo, and the request carries the PC serial to
        ' clip_interface.php.
        m_server.page = PageServer.reply("-2", later, "refused", "")
        Dim comm As ServerCommunication = communicate(m_server.url)
        Assert.AreEqual(KindOfServerStatus.server_RSACall, comm.serverStatus)
        Assert.AreEqual("refused", comm.userInfo)
        StringAssert.StartsWith("/registrations/clip_interface.php?PCSerial=SN0001234&", m_server.lastRequest.PathAndQuery)

        ' Status 0 leaves the communication waiting in server_CommRequested. Sending the same
        ' request again with a -4 page moves it to server_RetryLater.
        m_server.page = PageServer.reply("0", later, "", "")
        comm = communicate(m_server.url)
        Assert.AreEqual(KindOfServerStatus.server_CommRequested, comm.serverStatus, "busy")
        Dim loaded As Boolean = False
        AddHandler comm.browserControl.DocumentCompleted, Sub() loaded = True
        m_server.page = PageServer.reply("-4", later, "later", "")
        comm.browserControl.Navigate(m_server.lastRequest)
        pumpUntil(Function() loaded)
        Assert.AreEqual(KindOfServerStatus.server_RetryLater, comm.serverStatus, "after busy")

        ' A status 1 reply whose key does not check out is rejected as server_badReplyKey, and the
        ' record keeps its registration state and its grace expiry.
        m_server.page = PageServer.reply("1", later, "welcome", "0123456789ABCDEF")
        Assert.AreEqual(KindOfServerStatus.server_badReplyKey, communicate(m_server.url).serverStatus)
        Assert.IsFalse(record.isRegistered)
        Assert.AreEqual(grace, record.graceExpiry)

        ' A page with no status at all leaves the communication in server_CommRequested.
        m_server.page = "<html><body>no status</body></html>"
        Assert.AreEqual(KindOfServerStatus.server_CommRequested, communicate(m_server.url).serverStatus, "no status")
    End Sub

    <Test>
    Public Sub NavigationFailuresAreToldApart()
        freshRecord()
        ' Nothing listens on port 1, so the refused connection gives server_NoGateway, while a 404
        ' from a live server gives server_NavigateError.
        Assert.AreEqual(KindOfServerStatus.server_NoGateway, communicate("http://127.0.0.1:1").serverStatus)
        m_server.status = 404
        Assert.AreEqual(KindOfServerStatus.server_NavigateError, communicate(m_server.url).serverStatus)

        ' The navigate-error handler is private, so it is called through reflection. Each code in
        ' the table must produce the status paired with it.
        Dim handler As Reflection.MethodInfo = GetType(ServerCommunication).GetMethod("m_browser_NavigateError", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each code In New Dictionary(Of Integer, KindOfServerStatus) From {
                {-2146697208, KindOfServerStatus.server_AuthenticationError}, {-2146697191, KindOfServerStatus.server_AuthenticationError},
                {-2146697211, KindOfServerStatus.server_NoGateway}, {500, KindOfServerStatus.server_NavigateError}}
            ' A new communication for each code keeps one case's status from carrying over to the
            ' next.
            Dim comm As New ServerCommunication()
            handler.Invoke(comm, {Nothing, New WebBrowserExtensibility.WebBrowserNavigateErrorEventArgs("http://x/", code.Key)})
            Assert.AreEqual(code.Value, comm.serverStatus, code.Key.ToString())
        Next
    End Sub

    <Test>
    Public Sub VersionTrackingRecordsTheInstallationOnlyWhenTheServerAgrees()
        Dim record As CRegistrationRecord = freshRecord()
        Dim track As New CTrackingInfo With {.m_IPN = "IPN-9", .m_AdditionalInfo = "extra"}
        ' With tracking info the request goes to vtrack.php, sending the tracking info's
        ' AdditionalInfo as PCManuf and m_IPN as IPN. A -4 reply leaves tracking still pending.
        m_server.page = PageServer.reply("-4", "", "", "")
        communicate(m_server.url, track)
        StringAssert.StartsWith("/registrations/vtrack.php?PCSerial=SN0001234&PCManuf=extra&IPN=IPN-9&", m_server.lastRequest.PathAndQuery)
        Assert.IsTrue(record.needsVersionTracking)

        ' Only a status 1 reply clears needsVersionTracking, and the record's InstallMethod then
        ' reads "DVD".
        m_server.page = PageServer.reply("1", "", "", "")
        Assert.AreEqual(KindOfServerStatus.server_OK, communicate(m_server.url, track).serverStatus)
        Assert.IsFalse(record.needsVersionTracking)
        Assert.AreEqual("DVD", record.InstallMethod)
    End Sub

End Class

''' <summary>
''' Startup dialog. It is hidden rather than closed, so callers read its DialogResult: OK when the
''' record allows running, Cancel at trial end.
''' </summary>
Friend Class frmStartup_V2

#Region "Member variables"

    Private m_languageTrigramIndexes As Dictionary(Of String, Integer)
    Private WithEvents m_tokenDetectLoop As CertificateDetectLoop
    Private m_myHelpDeskScreen As FrmHelpDesk = Nothing

#End Region

#Region "Form code"

    Private Sub translate()
        ' translation

        ' Text
        Me.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)

        ' labels
        Me.lblRegNeeded.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_RegistrationRequired)

        ' With 12 grace days the label reads "<DaysRemaining text>:" then 12 on the next line. At
        ' zero or below the label is hidden and the button becomes a close button.
        If (0 < s_regRecord.graceDays) Then
            Me.lblDaysRemaining.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_DaysRemaining) + ":" + vbCrLf & s_regRecord.graceDays

            ' button
            Me.btnContinue.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_RegisterLater)
        Else
            ' do not show that anymore
            Me.lblDaysRemaining.Visible = False

            If (s_clientInvoked = True) Then
                Me.btnContinue.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_CloseCLIP)
            Else
                Me.btnContinue.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Close)
            End If
        End If

        btnPrint.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Print_License)
        CheckBoxEULA.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_LicenseAgreement)
        btnRegisterNow.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_RegisterNow)

    End Sub

    ''' <summary>
    ''' The language must be set before translate(), or the captions come out in the previous
    ''' language.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_tokenDetectLoop = New CertificateDetectLoop()
        ' Register Now stays disabled until the EULA box is ticked. The CheckedChanged handler
        ' keeps the two in step.
        m_tokenDetectLoop.timerEnabled = True
        CheckBoxEULA.Checked = False
        btnRegisterNow.Enabled = False

        ' update the EULA text
        Dim eulaText As String = textCodes.getTextEULA()

        ' VB treats Nothing as an empty string here, so both a null and an empty EULA leave the
        ' designer text in place.
        If (Nothing <> eulaText) Then

            With Me.txtEULA

                .Clear()

                'Insert the text you need
                .AppendText(eulaText)

            End With

        End If

        ' start text translation
        textCodes.setCurrentLanguage(CLIP_Install_Registry_Reader.s_ClipLNG)

        'now set up the text in the window 
        translate()

    End Sub

    Private Sub btnRegisterNow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRegisterNow.Click
        ' Without a token, the user either searches for one or is sent to the helpdesk screen.
        ' Registration starts only if a token is found.
        If (False = CertificateDetectLoop.TokenPresent) Then
            ' check that a true security token is present
            m_myHelpDeskScreen = FrmHelpDesk.GetInstance(FrmHelpDesk.serviceReasonCode.HelpDesk_NoToken, Nothing)

            If (MsgBoxResult.Yes = msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_Main_TokenRequest, Nothing, MsgBoxStyle.Question + MsgBoxStyle.YesNo)) Then
                ' display the WinNTSecurity docking window
                Me.Hide()
                displayTokenSearch()

                ' The token is checked again after the search dialog, because the user may close
                ' it without inserting one.
                If (True = CertificateDetectLoop.TokenPresent) Then
                    'then install the active X control from the provisioning site
                    displayRegistrationSite()
                Else
                    Me.Show()
                End If
            Else
                Me.Hide()

                If (System.Windows.Forms.DialogResult.OK <> m_myHelpDeskScreen.ShowDialog(Me)) Then
                    Me.Enabled = True
                    Me.Show()
                End If
            End If
        Else
            ' then install the active X control from the provisioning site
            Me.Hide()
            displayRegistrationSite()
        End If

        ' flag the accepted EULA in the registry
        s_regRecord.setEULAAgreement()

    End Sub

    Private Function displayRegistrationSite() As KindOfServerStatus

        ' A new ServerCommunication is made for each attempt, so a status from an earlier attempt
        ' cannot carry over.
        Dim localServerComm As New ServerCommunication()
        Dim myRegSiteWindow As frmRegSiteBrowser_V2 = New frmRegSiteBrowser_V2(localServerComm)

        ' The detect loop is paused while the modal browser window is open and turned back on once
        ' it returns.
        m_tokenDetectLoop.timerEnabled = False

        myRegSiteWindow.ShowDialog(Me)

        m_tokenDetectLoop.timerEnabled = True

        ' The same ServerCommunication instance was passed to the browser window, so its status
        ' and userInfo are only read after that window closes.
        Dim returnedStatus As KindOfServerStatus = localServerComm.serverStatus

        manageServerStatus(returnedStatus, localServerComm.userInfo)

        Return returnedStatus
    End Function

    ''' <summary>
    ''' display a messagebox depending on the value of serverStatus
    ''' </summary>
    ''' <param name="status"></param>
    ''' <param name="userInfo">userInfo text returned from server</param>
    ''' <remarks></remarks>
    Public Sub manageServerStatus(ByVal status As KindOfServerStatus, ByVal userInfo As String)
        ' message content built from userInfo
        Dim message As String
        ' The device line looks like <SerialNumber text>: 'A123' (model: 'M1') for serial A123 and
        ' model M1.
        Dim deviceIDinfo As String = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Helpdesk_SerialNumber) + ": '" + s_regRecord.serialNumber + "' (model: '" + s_model + "')"


        Dim wantsToStay As Boolean = True

        message = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_ServerProvidedInfo) + vbCrLf + vbCrLf + userInfo _
            + vbCrLf + vbCrLf + deviceIDinfo

        Select Case status

            Case KindOfServerStatus.server_ImmediateStop
                ' try to close the session, deleting the certificate
                ' close CLIP to prevent CLIP lock
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_ImmediateStop, message, MsgBoxStyle.Critical)
                ' The stop flag is set only after the user has acknowledged the critical message.
                s_regRecord.stopNowRequested = True
                wantsToStay = False

            Case KindOfServerStatus.server_RSACall, KindOfServerStatus.server_ObsoleteSystem
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_CallRSA, message, MsgBoxStyle.Exclamation)

            Case KindOfServerStatus.server_HelpLineCall
                ' call local helpdesk screen
                m_myHelpDeskScreen = FrmHelpDesk.GetInstance(FrmHelpDesk.serviceReasonCode.HelpDesk_ServerRequest, userInfo)

                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_CallHelpLine, message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)

                ' The form is re-enabled and shown only when the helpdesk screen does not return
                ' OK.
                If (System.Windows.Forms.DialogResult.OK <> m_myHelpDeskScreen.ShowDialog(Me)) Then
                    Me.Enabled = True
                    Me.Show()
                End If

                wantsToStay = False

            Case KindOfServerStatus.server_RetryLater
                ' Shows the server's userInfo alone, without the device line.
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_ImmediateStop, userInfo, MsgBoxStyle.Exclamation)

            Case KindOfServerStatus.server_NavigateError
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_ConnectionProblem, Nothing, MsgBoxStyle.Exclamation)

            Case KindOfServerStatus.server_NoGateway
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_GatewayProblem, Nothing, MsgBoxStyle.Exclamation)

            ' These statuses show no message but leave the form shown again.
            Case KindOfServerStatus.server_badURLFragment, KindOfServerStatus.server_Busy, KindOfServerStatus.server_UserCancel

            Case KindOfServerStatus.server_OK
                ' all nice and clean
                wantsToStay = False

            Case KindOfServerStatus.server_badReplyKey
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_BadKey, Nothing, MsgBoxStyle.Exclamation)
            Case KindOfServerStatus.server_AuthenticationError
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_AuthenticationProblem, Nothing, MsgBoxStyle.Exclamation)
            Case Else
                msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_RegSite_CallRSA, message, MsgBoxStyle.Exclamation)
        End Select

        ' Only the statuses that keep wantsToStay True bring the form back. After OK,
        ' ImmediateStop or HelpLineCall it stays hidden, except that the helpdesk branch re-shows
        ' it itself.
        If (True = wantsToStay) Then
            Me.Show()
        End If

    End Sub

    Private Function displayTokenSearch() As System.Windows.Forms.DialogResult
        ' try to find a physical token, start a thread to scan current
        ' removeable drives
        Dim insertTokenScreen As frmInsertToken = New frmInsertToken()

        Return insertTokenScreen.ShowDialog(Me)
    End Function

    Private Sub btnContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnContinue.Click
        If (s_regRecord.updateAllowedToRun = True) Then
            ' all conditions are met for a valid registration expiry date

            ' then trigger the next phase: check the date values
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' trial end
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

        Me.Hide()
    End Sub

    Private Sub listBoxLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub languageSetup()
        ' get the trigram code associated to the language code

        m_languageTrigramIndexes = New Dictionary(Of String, Integer)

        ' store the language trigrams
        Dim languageIndex As Integer
        ' The range LNG_AL to LNG_TR is inclusive. Each trigram must be unique, because
        ' Dictionary.Add throws on a duplicate key.
        For currentCLIPLanguage As textCodes.RSRWin_textCode = textCodes.RSRWin_textCode.RSRWin_Text__LNG_AL To textCodes.RSRWin_textCode.RSRWin_Text__LNG_TR
            Dim langInfo As CTextBase.LanguageInfo = textCodes.getLanguageInfo(currentCLIPLanguage)

            m_languageTrigramIndexes.Add(langInfo.m_trigram, languageIndex)

        Next


    End Sub

    Private Sub frmStartup_V2_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close path, so the success message appears whenever the record is
        ' registered.
        Dim waitingKey As Boolean = s_regRecord.isRegistered

        If (True = waitingKey) Then
            ' the lucky client has reached the point where he needs to wait for arrival of reply key 
            msgBoxWithLog(textCodes.RSRWin_textCode.RSRWin_Text_Main_Success, s_regRecord.registrationExpiryDate.ToString(), MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub frmStartup_V2_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Setting DialogResult in Shown closes the modal dialog at once, and FormClosing then
        ' shows the success message.
        Dim reregistrationNeeded As Boolean = s_regRecord.isRegistered

        If (True = reregistrationNeeded) Then
            ' the lucky client has reached the point where he needs to wait for arrival of reply key 
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' we might need languages support
            languageSetup()

            ' not invoked by CLIP: check that the registration part
            ' is not corrupt, or a cancel has already been done
            If (s_regRecord.isCorrupt = True) Then
                Me.Hide()
            End If

        End If

    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click
        ' print the user license agreement if possible
        textCodes.launchDisplayUserLicense()

    End Sub

    Private Sub CheckBoxAcceptEULA_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxEULA.CheckedChanged

        ' An indeterminate state counts as not accepted.
        If (CheckBoxEULA.CheckState = CheckState.Checked) Then
            btnRegisterNow.Enabled = True
        Else
            btnRegisterNow.Enabled = False
        End If

    End Sub

#End Region

End Class

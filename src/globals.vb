Imports System.Management
Imports System.Security.Principal

Module globals
    Friend Const s_RegClientVersion As String = "001"

    'modifying any of the subs will make all terminal invalid !! but other messages might
    'be preferred to display the warnings

    Friend s_regRecord As IRegistrationRecord
    Friend s_model As String
    Friend s_clientInvoked As Boolean = False
    Friend s_setupInvoked As Boolean = False

    Private s_assemblyDir As String = ""

    '******************************************************************************
    'Function   : getAssemblyDir
    ' Provides a global way to get a handle in the folder containg the
    ' assembly manifest file, allowing file reading/writing 
    '******************************************************************************
    Friend Function getAssemblyDir() As String
        ' An empty string means the folder has not been computed yet. After the first call the
        ' cached value is returned.
        If "" = s_assemblyDir Then

            ' CodeBase is a file URI, so it is turned into a path (escapes such as %20 undone) and
            ' its parent folder taken.
            Dim uriPath As String = New System.Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath
            Dim appDir As New System.IO.DirectoryInfo(uriPath)
            s_assemblyDir = appDir.Parent.FullName
        End If
        Return s_assemblyDir
    End Function


    '*******************************************************************************
    'Function   : configureExceptionHandling
    ' Defines the strategy for handling critical exceptions
    '*******************************************************************************
    Friend Sub configureExceptionHandling()
        'critical unhandled exception handling \/
        System.Diagnostics.Debugger.Log(4, "WARN", "configuring exception handling")
        ' The delegates keep this handler instance alive for the life of the process.
        Dim handler As New ThreadExceptionHandler()
        AddHandler Application.ThreadException, AddressOf handler.OnThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf handler.OnUnhandledException
    End Sub


    ''' <summary>
    ''' The record is built only once. Later calls ignore repair.
    ''' </summary>
    Friend Sub initGlobals(ByVal repair As Boolean)
        'Because of the simple exception handling, there shouldn't be any need for delegating error handling    
        If s_regRecord Is Nothing Then
            s_regRecord = New CRegistrationRecord(repair)

            If s_regRecord.isCorrupt Then
                'registration is corrupt. Take further action unless that's already been done.
                If s_regRecord.corruptCode <> textCodes.RSRWin_textCode.RSRWin_Text_Corrupt_SaveFailed Then
                    'write corrupt notification and code in the registration record (in both cases)
                    msgBoxWithLog(s_regRecord.corruptCode, Nothing, MsgBoxStyle.Critical)
                End If
            End If
        End If


    End Sub

    Friend Function isUserInAdminGroup() As Boolean
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim WinPrincipal As New WindowsPrincipal(identity)

        Return WinPrincipal.IsInRole(WindowsBuiltInRole.Administrator) ' Determine whether the user is a member of the Windows Built-In administrators group.
    End Function


    ''' <summary>
    ''' A process without the administrator role relaunches itself with the runas verb and waits for
    ''' that copy to exit. Under UAC an unelevated admin also fails the role check. The elevated
    ''' copy passes it, so main runs fully only there. Declining the elevation prompt makes Start
    ''' throw: that is logged and this copy ends.
    ''' </summary>
    <STAThread()> _
    Friend Sub main()
        'see http://www.codeproject.com/KB/vb/VB_User_Impersonation.aspx
        If Not isUserInAdminGroup() Then ' Check to see the current user context is a Administrator.
            Dim elevator As New ProcessStartInfo(System.Reflection.Assembly.GetEntryAssembly.Location)
            elevator.Verb = "runas" ' indicating that process should be started with administrator context
            Dim proc As New Process
            proc.EnableRaisingEvents = True
            proc.StartInfo = elevator
            Try
                proc.Start()
                proc.WaitForExit()
            Catch ex As System.ComponentModel.Win32Exception
                LogManagement.logException(ex, "main: elevation")
            End Try

            Exit Sub
        End If

        configureExceptionHandling()
        initGlobals(True)
        
        ' When set, stop before any form is opened.
        If s_setupInvoked Then Exit Sub 'the setup (eula etc) shouldn't invade client

        ' Unregistered opens the startup form. Registered but without an accepted EULA opens the
        ' EULA form.
        If Not s_regRecord.isRegistered Then
            'perform configuration
            Dim frm As New frmStartup_V2
            frm.ShowDialog()
        Else
            If Not s_regRecord.isEULAAccepted Then
                Dim frmeula As New frmEULA
                frmeula.ShowDialog()
            End If
        End If


        ' Read again after the dialogs close rather than reusing the earlier value.
        If s_regRecord.isRegistered Then
            MsgBox("registration is valid")

        Else
            If s_regRecord.isCorrupt Then
                MsgBox("registration is corrupt", MsgBoxStyle.Exclamation)
            Else
                MsgBox("registration is not valid, but there is no corruption" & vbCrLf & "(maybe we just uncorrupted it)")
            End If
        End If

    End Sub


    Friend Sub registerFromNowTo(ByVal days As UInteger)
        ' Today has no time part, so 30 gives midnight of today plus 30 days.
        s_regRecord.registrationExpiryDate = DateAdd(DateInterval.Day, days, Today)
    End Sub

    Friend Function msgBoxWithLog(ByVal textCode As textCodes.RSRWin_textCode, ByVal details As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Dim Caption As String = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)

        ' The log gets the default text, while the box shows the translated text.
        LogManagement.logInfo("msgBoxWithLog: '{0}', '{1}'", textCodes.getDefaultText(textCode), details)
        Dim msgText As String = textCodes.getText(textCode)
        ' Null or empty details add no second line.
        If Nothing <> details Then
            msgText &= vbCrLf & details
        End If
        Return MsgBox(msgText, Buttons, Caption)
    End Function

    Friend Function untranslatedMsgBoxWithLog(ByVal Prompt As String, ByVal details As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        LogManagement.logInfo("untranslatedMsgBoxWithLog: '{0}', '{1}'", Prompt, details)
        Dim msgText As String = Prompt
        If Nothing <> details Then
            msgText &= vbCrLf & details
        End If
        ' The caption is fixed and not translated.
        Return MsgBox(msgText, Buttons, "CLIP Registration")
    End Function


    Friend Sub enableTextBox(ByVal tb As TextBox, ByVal en As Boolean)
        tb.Enabled = en
        If Not en Then
            tb.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        Else
            tb.BackColor = System.Drawing.Color.White
        End If
    End Sub

    Friend Function ensureFolder(ByVal path As String) As Boolean
        Dim inf As New System.IO.DirectoryInfo(path)
        If Not inf.Exists Then
            inf.Create()
        End If
        Return True
    End Function

    Friend Function folderExists(ByVal path As String) As Boolean
        Dim inf As New System.IO.DirectoryInfo(path)
        Return inf.Exists
    End Function

    Friend Function fileExists(ByVal path As String) As Boolean
        Dim inf As New System.IO.FileInfo(path)
        Return inf.Exists
    End Function
End Module

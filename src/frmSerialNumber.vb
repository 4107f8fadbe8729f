Friend Class frmSerialNumber

#Region "Private Members"

    Private WithEvents m_serialNumberLoop As SerialNumberLoop

    ''' <summary>
    ''' True only after SerialNumberRead; failure and cancel leave it False.
    ''' </summary>
    Private m_bSerialNumber As Boolean = False

#End Region


#Region "Public Methods"

    'translate form title, labels and buttons
    Private Sub translate()
        Me.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_Caption)
        lblSerialNumberReading.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_Main_ProcessingApplication)
        btnCancel.Text = textCodes.getText(textCodes.RSRWin_textCode.RSRWin_Text_CancelButtonTitle)
    End Sub

    Friend Sub New()
        'constructor
        MyBase.New()
        InitializeComponent()

        'translate labels
        translate()

        'Create an instance of internal SerialNumberLoop
        m_serialNumberLoop = New SerialNumberLoop()

        'start timer for SerialNumber detection 
        m_serialNumberLoop.timerEnabled = True

    End Sub

#End Region


#Region "Form Events"

    'SerialNumber was read successfully
    Private Sub m_serialNumberLoop_SerialNumberRead() Handles m_serialNumberLoop.SerialNumberRead
        LogManagement.logInfo("Serial Number Loop OK")

        ' Set before hiding so a caller checking updateSerialNumber after the dialog returns sees
        ' the result.
        m_bSerialNumber = True
        m_serialNumberLoop.timerEnabled = False

        Me.Hide()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    'SerialNumber was not read succesfully after number of set retries
    Private Sub m_serialNumberLoop_SerialNumberReadFailed() Handles m_serialNumberLoop.SerialNumberReadFailed
        LogManagement.logInfo("Serial Number Loop NOK : Max number of retries")

        m_bSerialNumber = False
        ' Stop the loop so no further read attempts or events follow.
        m_serialNumberLoop.timerEnabled = False
        Me.Hide()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    'Cancel button Click event handler
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' Stopping the loop keeps a later SerialNumberRead from setting the flag after a cancel.
        m_serialNumberLoop.timerEnabled = False

        Me.Hide()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    'Form Closed event handler: the title bar's close box ends the dialog too
    Private Sub frmSerialNumber_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        m_serialNumberLoop.timerEnabled = False
    End Sub


    'get the changes values from the serial number detection loop
    Public Function updateSerialNumber(ByRef SerialNumber As String, ByRef Manufacturer As String) As Boolean

        ' Loop values are read only after a successful read.
        If Me.m_bSerialNumber = True Then
            SerialNumber = m_serialNumberLoop.GetSerialNumber()
            Manufacturer = m_serialNumberLoop.GetManufacturerCheck()
        End If

        ' False after a failure, a cancel, or before any read has completed.
        Return Me.m_bSerialNumber

    End Function

#End Region

End Class

''' <summary>
''' Polls a WMI read every two seconds on a Windows Forms timer, so ticks run on the UI thread and
''' need a message loop. The timer is created disabled and is switched by timerEnabled, which logs
''' each change. After each tick the getters return whatever the fields then hold.
''' </summary>
Friend Class SerialNumberLoop

    Friend Sub New()
        m_Timer = New Windows.Forms.Timer
        m_Timer.Interval = m_uiTimeIntervalPolling
        m_Timer.Enabled = False
    End Sub

    ''' <summary>
    ''' Inteval for the loop on the serial reading retry
    ''' </summary>
    Private Const m_uiTimeIntervalPolling As Integer = 2000

    Protected WithEvents m_Timer As Windows.Forms.Timer

    ''' <summary>
    ''' Read serial number
    ''' </summary>
    Private m_serialCheck As String = Nothing
    Private m_manufCheck As String = Nothing
    Private m_modelCheck As String = Nothing
    Private m_OSVersion As String = Nothing


    Friend Event TimerTick()
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        Dim res As Boolean = False
        res = wmi_ser.WMI_Read_Infos(m_serialCheck, m_manufCheck, m_modelCheck, m_OSVersion)
        LogManagement.logInfo("Serial Number Loop result : '{0}'", res)

        ' This is raised on every successful tick while the timer runs, so a listener must disable
        ' the timer to stop repeats.
        If res Then RaiseEvent SerialNumberRead()
    End Sub

    Public Function GetSerialNumber() As String
        Return m_serialCheck
    End Function

    Public Function GetManufacturerCheck() As String

        Return m_manufCheck
    End Function

    Friend Property timerEnabled() As Boolean
        Set(ByVal value As Boolean)
            LogManagement.logInfo("Serial numner reading loop ENABLED : {0}", value)
            m_Timer.Enabled = value
        End Set
        Get
            Return m_Timer.Enabled
        End Get
    End Property

    Friend Event SerialNumberRead()
    Friend Event SerialNumberReadFailed()
End Class

Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' While enabled, looks for the security token every 1000 ms. TimerTick is raised on every tick,
''' TokenFound on every tick where the token is present, until the timer is disabled.
''' </summary>
Friend Class CertificateDetectLoop

    Friend Sub New()
        ' A Windows Forms timer ticks on the UI thread and only while a message loop runs.
        m_Timer = New Windows.Forms.Timer
        m_Timer.Interval = m_uiTimeIntervalPolling
        ' Polling starts only when timerEnabled is set.
        m_Timer.Enabled = False
    End Sub

    Private Const m_uiTimeIntervalPolling As Integer = 1000

    Protected WithEvents m_Timer As Windows.Forms.Timer

    Friend Event TimerTick()
    Friend Event TokenFound()

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        RaiseEvent TimerTick()
        If TokenPresent Then RaiseEvent TokenFound()
    End Sub

    Friend Property timerEnabled() As Boolean
        Set(ByVal value As Boolean)
            LogManagement.logInfo("Token detection loop ENABLED : {0}", value)
            m_Timer.Enabled = value
        End Set
        Get
            Return m_Timer.Enabled
        End Get
    End Property

    ''' <summary>
    ''' The token carries a certificate: it is present when the user's personal store holds a
    ''' certificate with its private key that is valid now.
    ''' </summary>
    Friend Shared ReadOnly Property TokenPresent() As Boolean
        Get
            Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            Try
                store.Open(OpenFlags.ReadOnly)
                For Each cert As X509Certificate2 In store.Certificates
                    If cert.HasPrivateKey And (cert.NotBefore <= Now) And (Now <= cert.NotAfter) Then
                        Return True
                    End If
                Next
            Catch ex As Exception
                LogManagement.logException(ex, "CertificateDetectLoop::TokenPresent")
            Finally
                store.Close()
            End Try
            Return False
        End Get
    End Property

End Class

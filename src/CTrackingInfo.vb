''' <summary>
''' What a version tracking query sends in place of the installation's IPN and the manufacturer.
''' </summary>
Friend Class CTrackingInfo
    Friend m_IPN As String = Nothing
    Friend m_AdditionalInfo As String = Nothing
End Class

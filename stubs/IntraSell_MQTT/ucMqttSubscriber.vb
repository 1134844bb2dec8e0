' Stand-in for the host's IntraSell_MQTT.ucMqttSubscriber: the members that the plug-in calls.
Public Class ucMqttSubscriber
    Inherits UserControl

    Public Event NewCommandDetected(topic As String, command As String)

    Public ReadOnly Property Status As Boolean

    Public Sub Konfiguriere(clientId As String, mandant As String, topic As String)
    End Sub

    Public Sub SendMessage(topic As String, message As String)
    End Sub

    Public Sub Connect()
    End Sub
End Class

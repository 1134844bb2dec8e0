' Stand-in for the host's IntraSell_MQTT.ucMqttSubscriber: a small MQTT 3.1.1 client (QoS 0) over
' TcpClient with keep-alive pings and a reader thread. The broker is taken from the setting
' MQTT.BROKER ("host:port", default localhost:1883).
Imports System.Net.Sockets
Imports System.Text
Imports IntraSell_DLL

Public Class ucMqttSubscriber
    Inherits UserControl

    Public Event NewCommandDetected(topic As String, command As String)

    Private ReadOnly labelState As New Label With {.Dock = DockStyle.Fill, .Text = "MQTT nicht verbunden"}
    Private ReadOnly sendLock As New Object
    Private ReadOnly topics As New List(Of String)
    Private clientId As String
    Private client As TcpClient
    Private stream As NetworkStream
    Private pingTimer As Threading.Timer
    Private connected As Boolean
    Private packetId As Integer

    Public Sub New()
        Controls.Add(labelState)
    End Sub

    Public ReadOnly Property Status As Boolean
        Get
            Return connected
        End Get
    End Property

    ''' <summary>Connects as clientId (once per control) and subscribes to topic.</summary>
    Public Sub Konfiguriere(clientId As String, mandant As String, topic As String)
        Me.clientId = clientId
        If Not topics.Contains(topic) Then topics.Add(topic)
        If connected Then Subscribe(topic) Else Connect()
    End Sub

    ''' <summary>(Re)connects with the last client id and subscribes to every topic given so far.</summary>
    Public Sub Connect()
        Try
            Close()
            Dim broker As String() = If(New ClassSettings().Read("MQTT.BROKER"), "localhost:1883").Split(":"c)
            client = New TcpClient(broker(0), CInt(broker(1)))
            stream = client.GetStream()
            Dim body As New List(Of Byte)(EncodeString("MQTT"))
            body.AddRange({4, 2, 0, 60}) ' protocol level 4, clean session, keep alive 60 s
            body.AddRange(EncodeString(clientId))
            Send(&H10, body)
            stream.ReadTimeout = 5000
            Dim connack As Byte() = ReadBytes(4)
            stream.ReadTimeout = Timeout.Infinite
            If connack(0) <> &H20 OrElse connack(3) <> 0 Then Throw New IOException("CONNACK refused: " & connack(3))
            connected = True
            For Each topic As String In topics
                Subscribe(topic)
            Next
            Dim reader As New Thread(AddressOf ReadLoop) With {.IsBackground = True}
            reader.Start(client)
            pingTimer = New Threading.Timer(AddressOf Ping, Nothing, 30000, 30000)
            ShowState("MQTT verbunden: " & String.Join(":", broker) & " " & String.Join(", ", topics))
        Catch ex As Exception
            connected = False
            WriteLog("MQTT Connect failed: " & ex.Message)
            ShowState("MQTT nicht verbunden: " & ex.Message)
        End Try
    End Sub

    Public Sub SendMessage(topic As String, message As String)
        If Not connected Then Connect()
        Dim body As New List(Of Byte)(EncodeString(topic))
        body.AddRange(Encoding.UTF8.GetBytes(message))
        Send(&H30, body)
    End Sub

    Private Sub Ping(state As Object)
        Try
            Send(&HC0, New List(Of Byte))
        Catch ex As Exception
            WriteLog("MQTT ping failed: " & ex.Message)
        End Try
    End Sub

    Private Sub Subscribe(topic As String)
        packetId += 1
        Dim body As New List(Of Byte)({CByte(packetId >> 8 And &HFF), CByte(packetId And &HFF)})
        body.AddRange(EncodeString(topic))
        body.Add(0)
        Send(&H82, body)
    End Sub

    Private Sub Send(header As Byte, body As List(Of Byte))
        Dim packet As New List(Of Byte) From {header}
        Dim length As Integer = body.Count
        Do
            Dim digit As Integer = length Mod 128
            length \= 128
            packet.Add(CByte(If(length > 0, digit Or 128, digit)))
        Loop While length > 0
        packet.AddRange(body)
        SyncLock sendLock
            stream.Write(packet.ToArray(), 0, packet.Count)
        End SyncLock
    End Sub

    Private Shared Function EncodeString(text As String) As Byte()
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(text)
        Return New Byte() {CByte(bytes.Length >> 8), CByte(bytes.Length And &HFF)}.Concat(bytes).ToArray()
    End Function

    Private Function ReadBytes(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim offset As Integer = 0
        While offset < count
            Dim read As Integer = stream.Read(buffer, offset, count - offset)
            If read = 0 Then Throw New IOException("connection closed")
            offset += read
        End While
        Return buffer
    End Function

    ''' <summary>Reads packets until the connection ends; each PUBLISH raises NewCommandDetected on the UI thread.</summary>
    Private Sub ReadLoop(owner As Object)
        Try
            Do
                Dim header As Byte = ReadBytes(1)(0)
                Dim length As Integer = 0, shift As Integer = 0, digit As Byte
                Do
                    digit = ReadBytes(1)(0)
                    length += (digit And 127) << shift
                    shift += 7
                Loop While (digit And 128) <> 0
                Dim body As Byte() = If(length > 0, ReadBytes(length), New Byte() {})
                If (header >> 4) = 3 Then
                    Dim topicLength As Integer = body(0) * 256 + body(1)
                    Dim topic As String = Encoding.UTF8.GetString(body, 2, topicLength)
                    Dim start As Integer = 2 + topicLength + If((header And 6) <> 0, 2, 0)
                    Dim payload As String = Encoding.UTF8.GetString(body, start, body.Length - start)
                    OnUiThread(Sub() RaiseEvent NewCommandDetected(topic, payload))
                End If
            Loop
        Catch ex As Exception
            If owner Is client Then
                connected = False
                ShowState("MQTT getrennt: " & ex.Message)
            End If
        End Try
    End Sub

    Private Sub OnUiThread(action As Action)
        If IsHandleCreated AndAlso InvokeRequired Then BeginInvoke(action) Else action()
    End Sub

    Private Sub ShowState(text As String)
        OnUiThread(Sub() labelState.Text = text)
    End Sub

    ''' <summary>Ends the connection; the reader thread sees it is no longer the current one and stays quiet.</summary>
    Private Sub Close()
        Dim closing As TcpClient = client
        If closing Is Nothing Then Return
        client = Nothing
        pingTimer?.Dispose()
        Try
            If connected Then Send(&HE0, New List(Of Byte))
        Catch ex As Exception
        End Try
        connected = False
        closing.Close()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Close()
        MyBase.Dispose(disposing)
    End Sub
End Class

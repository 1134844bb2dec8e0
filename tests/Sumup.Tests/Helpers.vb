Imports IntraSell_DLL
Imports IntraSell_MQTT

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Shared steps of the tests: fresh settings, the plug-in window as the host opens it,
''' the message loop, and closing the message boxes that the code shows.</summary>
Public Module Helpers
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>Starts from no stored settings, host variables, log or registered provider; then stores the pairs given.</summary>
    Public Sub Fresh(ParamArray keyValues As String())
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            open.Dispose()
        Next
        For Each name As String In {"settings.txt", "vars.txt", "Sumup.log"}
            File.Delete(Path.Combine(Folder, name))
        Next
        PaymentProviderRegistry.Providers.Clear()
        Dim settings As New ClassSettings
        For i As Integer = 0 To keyValues.Length - 1 Step 2
            settings.Write(keyValues(i), keyValues(i + 1))
        Next
    End Sub

    Public Function Stored(key As String) As String
        Return New ClassSettings().Read(key)
    End Function

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return DirectCast(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Runs the message loop until done() holds or the time runs out.</summary>
    Public Function PumpUntil(done As Func(Of Boolean), Optional milliseconds As Integer = 3000) As Boolean
        Dim until As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            If done() Then Return True
            Threading.Thread.Sleep(20)
        Loop While DateTime.Now < until
        Return done()
    End Function

    ''' <summary>Runs action while a timer closes every other open window (message boxes); returns their captions.</summary>
    Public Function ClosingDialogs(keep As Form, action As Action) As List(Of String)
        Dim closed As New List(Of String)
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If open IsNot keep AndAlso open.Visible Then
                                           closed.Add(open.Text)
                                           open.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return closed
    End Function

    ''' <summary>Opens the plug-in window as the start program does, closing any message box that Load shows.</summary>
    Public Function OpenForm(Optional dialogs As List(Of String) = Nothing) As FormSumup
        Dim form As New FormSumup()
        Dim closed As List(Of String) = ClosingDialogs(form, Sub()
                                                                 form.Show()
                                                                 PumpUntil(Function() False, 300)
                                                             End Sub)
        If dialogs IsNot Nothing Then dialogs.AddRange(closed)
        Return form
    End Function
End Module

''' <summary>The phone app: its own MQTT connection, taking the mandant's payment requests and replying.</summary>
Public Class Phone
    Implements IDisposable
    Public ReadOnly Requests As New List(Of String)
    Private ReadOnly mqtt As New ucMqttSubscriber()
    Private ReadOnly mandant As String

    Public Sub New(mandant As String)
        Me.mandant = mandant
        AddHandler mqtt.NewCommandDetected, Sub(topic As String, command As String)
                                                SyncLock Requests
                                                    Requests.Add(command)
                                                End SyncLock
                                            End Sub
        mqtt.Konfiguriere("phone-test", mandant, mandant & "/sumup/request_payment")
        PumpUntil(Function() False, 300)
    End Sub

    Public Function WaitForRequest() As Newtonsoft.Json.Linq.JObject
        Assert.True(PumpUntil(Function() Requests.Count > 0), "no payment request")
        Return Newtonsoft.Json.Linq.JObject.Parse(Requests.Last())
    End Function

    Public Sub Reply(text As String)
        mqtt.SendMessage(mandant & "/sumup/response_payment", text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mqtt.Dispose()
    End Sub
End Class

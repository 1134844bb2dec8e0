' Stand-in for the host program's library IntraSell_DLL: only the members that the plug-in calls.
' Settings and host variables are kept in key=value text files in the program's folder, the log is
' written to a file, and the registry holds the payment providers that the host shows.

Public Interface InterfacePaymentProvider
    Event PurchaseOK(amount As Decimal)
    Event PurchaseFailed(message As String)
    Event PurchaseTimeout()
    Event BalanceOK(amount As Decimal)
    Event BalanceFailed(message As String)
    Sub Balance()
    Sub Cancel(amount As Decimal)
    Sub DisposeProvider()
    Sub InitProvider()
    Sub Purchase(amount As Decimal, currency As String)
    Sub SetAmount(amount As Decimal, currency As String)
    Function GetBalanceButton() As Button
    Function GetPaymentButton() As Button
End Interface

''' <summary>A key=value text file in the program's folder, read anew on every call.</summary>
Friend Class KeyValueFile
    Private Shared ReadOnly Lock As New Object
    Private ReadOnly path As String

    Public Sub New(fileName As String)
        path = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName)
    End Sub

    Private Function Load() As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        If File.Exists(path) Then
            For Each line As String In File.ReadAllLines(path)
                Dim pos As Integer = line.IndexOf("="c)
                If pos > 0 Then values(line.Substring(0, pos)) = line.Substring(pos + 1)
            Next
        End If
        Return values
    End Function

    Public Function Read(key As String) As String
        SyncLock Lock
            Dim value As String = Nothing
            Load().TryGetValue(key, value)
            Return value
        End SyncLock
    End Function

    Public Sub Write(key As String, value As String)
        SyncLock Lock
            Dim values As Dictionary(Of String, String) = Load()
            values(key) = value
            Dim lines As New List(Of String)
            For Each pair As KeyValuePair(Of String, String) In values
                lines.Add(pair.Key & "=" & pair.Value)
            Next
            File.WriteAllLines(path, lines)
        End SyncLock
    End Sub
End Class

Public Class ClassSettings
    Private ReadOnly store As New KeyValueFile("settings.txt")

    Public Function Read(key As String) As String
        Return store.Read(key)
    End Function

    Public Sub Write(key As String, value As String)
        store.Write(key, value)
    End Sub
End Class

Public Class FunctionsVars
    Private Shared ReadOnly store As New KeyValueFile("vars.txt")

    Public Shared Function VarValue_Default(name As String, defaultValue As String) As String
        Dim value As String = store.Read(name)
        Return If(value, defaultValue)
    End Function

    Public Shared Sub SetVarValue(name As String, value As String)
        store.Write(name, value)
    End Sub
End Class

Public Module ModuleLog
    Private ReadOnly LogLock As New Object
    Private logFile As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IntraSell.log")

    Public Sub Init(fileName As String)
        logFile = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName)
        WriteLog("Log started")
    End Sub

    Public Sub WriteLog(text As String)
        SyncLock LogLock
            File.AppendAllText(logFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
        End SyncLock
    End Sub

    Public Sub WriteLog(ex As Exception)
        WriteLog(ex.ToString())
    End Sub

    Public Sub WriteDebug(text As String)
        WriteLog("DEBUG " & text)
    End Sub
End Module

Public Module ModuleMessages
    Public Sub HandleAppError(ex As Exception, Optional owner As Object = Nothing, Optional flag As Boolean = False)
        WriteLog("Error: " & ex.Message)
        WriteLog(ex)
        MessageBox.Show(ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Module

Public Module PaymentProviderRegistry
    Public ReadOnly Providers As New List(Of InterfacePaymentProvider)

    Public Sub RegisterPaymentProvider(provider As InterfacePaymentProvider)
        WriteLog("RegisterPaymentProvider " & provider.GetType().Name)
        Providers.Add(provider)
    End Sub
End Module

Public Class Achtung
    Inherits Form

    Public Sub New()
        AutoSize = True
    End Sub

    Public Sub ShowMessage(title As String, message As String, extra As Object)
        Text = title
        Controls.Add(New Label With {.Text = message, .Dock = DockStyle.Fill})
    End Sub
End Class

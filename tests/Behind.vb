Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

' The forms share one message loop and the stored settings: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Keeps the user's stored settings (HKCU\Software\NorvaFen) and puts them back.</summary>
Friend Class SavedSettings
    Implements IDisposable

    Private Const KeyName As String = "Software\NorvaFen"
    Private ReadOnly saved As New Dictionary(Of String, Object)

    Sub New(ParamArray cleared() As String)
        Using key = Registry.CurrentUser.CreateSubKey(KeyName)
            For Each name In key.GetValueNames()
                saved(name) = key.GetValue(name)
            Next
            For Each name In cleared
                key.DeleteValue(name, False)
            Next
        End Using
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Using key = Registry.CurrentUser.CreateSubKey(KeyName)
            For Each name In key.GetValueNames()
                If Not saved.ContainsKey(name) Then key.DeleteValue(name)
            Next
            For Each pair In saved
                key.SetValue(pair.Key, pair.Value)
            Next
        End Using
    End Sub
End Class

''' <summary>
''' Runs the program's forms as a user meets them: the main form shown as the program shows it, the
''' ticket check in force, every message box answered (and its text kept).
''' </summary>
Friend Module Behind

    ''' <summary>The texts of the message boxes answered since the last run began.</summary>
    Friend ReadOnly Messages As New List(Of String)
    ''' <summary>What a Yes/No message box is answered.</summary>
    Friend Answer As DialogResult = DialogResult.Yes
    Private ReadOnly handlers As New Dictionary(Of Type, Action(Of Form))

    ''' <summary>Runs action (posted to the form's loop) the next time a form of type T is shown.</summary>
    Sub WhenShown(Of T As Form)(action As Action(Of T))
        handlers(GetType(T)) = Sub(form) action(DirectCast(form, T))
    End Sub

    ''' <summary>
    ''' Shows FrmUtama as the program creates it and waits until the ticket check has refused the
    ''' stored ticket and put its dialog in front; body then works the main form behind it. Last the
    ''' dialog is closed: the ticket is not valid, so the program ends as it would. refused, where
    ''' given, works the main form the moment the check has refused, before it opens its dialog.
    ''' </summary>
    Sub RunBehindTicketCheck(body As Action(Of FrmUtama, FrmTicketValidation), Optional refused As Action(Of FrmUtama) = Nothing)
        clsFreeNorvaFen.iTicketStatus = 0
        Messages.Clear()
        handlers.Clear()
        Answer = DialogResult.Yes
        Dim main As FrmUtama = Global.BQ_BEI_Downloader.My.MyProject.Forms.FrmUtama
        Dim check = GetType(FrmUtama).GetField("oFreeNorvaFen", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main)
        Dim failure As Exception = Nothing
        Dim finished As Boolean
        If body IsNot Nothing Then
            WhenShown(Of FrmTicketValidation)(
                Sub(dialog)
                    Try
                        body(main, dialog)
                    Catch ex As Exception
                        failure = ex
                    End Try
                    If Not dialog.IsDisposed Then dialog.Close()
                    finished = True
                End Sub)
        End If
        Dim ended As Boolean
        Try
            ' The timer answers inside every loop, the ticket dialog's modal one too.
            Using answerer As New System.Windows.Forms.Timer With {.Interval = 50}
                AddHandler answerer.Tick, Sub() AnswerDialogs()
                answerer.Start()
                main.Show()
                If refused IsNot Nothing Then
                    WaitUntil(Function() clsFreeNorvaFen.iTicketStatus >= 2)
                    ' Nothing is pumped now, so the check can't open its dialog first.
                    Assert.True(SpinWait.SpinUntil(Function() clsFreeNorvaFen.iTicketStatus = 3, 30000))
                    refused(main)
                End If
                WaitUntil(Function() finished OrElse (body Is Nothing AndAlso main.IsDisposed), 120)
            End Using
        Finally
            ended = main.IsDisposed
            If Not ended Then main.Close()
            ' The program's process would end here; this one goes on, so the check's timer is stopped.
            CType(check.GetType().GetProperty("oTimer", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(check), IDisposable).Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Assert.True(ended, "the program did not end")
    End Sub

    ''' <summary>Pumps the message loop until done is true.</summary>
    Sub WaitUntil(done As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until done()
            If Date.Now > deadline Then Throw New TimeoutException("waited " & seconds & " s in vain")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Private Sub AnswerDialogs()
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not form.Visible OrElse form.IsDisposed Then Continue For
            If form.GetType().Name = "MessageBoxForm" AndAlso form.DialogResult = DialogResult.None Then
                Dim field = Function(name As String) form.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
                Messages.Add(CStr(field("msgbox_text")).Trim())
                form.DialogResult = If(CType(field("msgbox_buttons"), MessageBoxButtons) = MessageBoxButtons.OK, DialogResult.OK, Answer)
            ElseIf handlers.ContainsKey(form.GetType()) Then
                Dim handler = handlers(form.GetType())
                handlers.Remove(form.GetType())
                form.BeginInvoke(handler, form)
            End If
        Next
    End Sub

    ''' <summary>A TCP port of this machine where nothing listens.</summary>
    Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function
End Module

''' <summary>The stand-in server (stubs/BEIServer) run as its own process; Requests holds its log lines.</summary>
Friend Class StubServer
    Implements IDisposable

    ReadOnly Property Port As Integer = FreePort()
    ReadOnly Property Requests As New List(Of String)
    Private ReadOnly process As Process

    Sub New(Optional folder As String = Nothing)
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BEIServer.exe")
        process = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {Port}" & If(folder Is Nothing, "", $" ""{folder}""")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim ready As New ManualResetEvent(False)
        AddHandler process.OutputDataReceived,
            Sub(sender, e)
                If e.Data Is Nothing Then Return
                If e.Data.StartsWith("listening") Then ready.Set() Else SyncLock Requests : Requests.Add(e.Data) : End SyncLock
            End Sub
        process.BeginOutputReadLine()
        Assert.True(ready.WaitOne(30000), "the stand-in server did not start")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        process.Kill()
        process.WaitForExit()
    End Sub
End Class

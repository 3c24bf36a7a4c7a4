Imports System.Reflection
Imports Newtonsoft.Json

''' <summary>
''' Answers the modal dialogs that a test's clicks open (message boxes, the program's own dialogs,
''' file dialogs), from a timer that ticks inside their modal loops.
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Private ReadOnly timer As New Timer With {.Interval = 20}
    Private ReadOnly handled As New HashSet(Of Form)
    Private ReadOnly answer As Func(Of Form, String, DialogResult)
    ''' <summary>The text of every message box shown, in order.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Every modal form shown, in order.</summary>
    Public ReadOnly Shown As New List(Of Form)

    ''' <summary>
    ''' answer gets each modal form with its message box text (Nothing for other forms) and gives the
    ''' result that closes it, or None when it has closed the form itself.
    ''' </summary>
    Public Sub New(answer As Func(Of Form, String, DialogResult))
        Me.answer = answer
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each dialog In Application.OpenForms.Cast(Of Form).ToList()
            If dialog.Modal AndAlso dialog.Visible AndAlso handled.Add(dialog) Then
                Dim text = TryCast(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(dialog), String)
                If text IsNot Nothing Then Messages.Add(text)
                Shown.Add(dialog)
                ' Answered from the message loop rather than inside the tick, so that dialogs the
                ' answer opens in turn are answered too.
                dialog.BeginInvoke(New Action(Sub()
                                                  Try
                                                      Dim result = answer(dialog, text)
                                                      If result <> DialogResult.None Then dialog.DialogResult = result
                                                  Catch ex As Exception
                                                      If Failure Is Nothing Then Failure = ex
                                                      dialog.DialogResult = DialogResult.Abort
                                                  End Try
                                              End Sub))
            End If
        Next
    End Sub

    Public Function MessageContaining(part As String) As String
        Return Messages.FirstOrDefault(Function(m) m.Contains(part))
    End Function

    ''' <summary>Stops answering and disposes the dialogs seen here (closed modal forms stay undisposed).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
        For Each dialog In Shown
            dialog.Dispose()
        Next
        If Failure IsNot Nothing Then Throw New Exception("Answering a dialog failed: " & Failure.Message, Failure)
    End Sub

    ''' <summary>The first error raised while answering a dialog; that dialog is closed with Abort.</summary>
    Public Failure As Exception

End Class

Public Module Ui

    ''' <summary>Runs the message loop until the condition holds; fails after the timeout.</summary>
    Public Sub PumpUntil(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > deadline Then Throw New TimeoutException("The form did not reach the expected state. Open forms: " &
                String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType().Name & "(" & f.Text & ", modal " & f.Modal & ", visible " & f.Visible & ")")))
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Waits for an asynchronous call, running the message loop meanwhile.</summary>
    Public Function Finish(Of T)(start As Func(Of Task(Of T))) As T
        Dim running = start()
        PumpUntil(Function() running.IsCompleted)
        Return running.Result
    End Function

    ''' <summary>Calls a form's own (private) member by name.</summary>
    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Dim type = target.GetType()
        While type.GetMethod(name, Members) Is Nothing
            type = type.BaseType
        End While
        Return type.GetMethod(name, Members).Invoke(target, args)
    End Function

    Public Function PrivateField(target As Object, name As String) As Object
        Dim type = target.GetType()
        While type.GetField(name, Members) Is Nothing
            type = type.BaseType
        End While
        Return type.GetField(name, Members).GetValue(target)
    End Function

    Private Const Members As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly

End Module

''' <summary>
''' The Meadow API stand-in server (stubs/MeadowServer), started once for the test run on a free port,
''' with MEADOW_API_URL pointing at it. Each organization gets a client key folder of its own.
''' </summary>
Public NotInheritable Class MeadowStandIn

    Private Shared ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "meadow-" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Server As Lazy(Of Process) = New Lazy(Of Process)(AddressOf Start)

    Public ReadOnly ClientKey As String = Guid.NewGuid().ToString("N")

    Public Sub New(Optional organizationId As Integer = 1234)
        Dim unused = Server.Value
        Directory.CreateDirectory(Path.Combine(DataFolder, ClientKey))
        Write("organization", New With {.id = organizationId, .name = "Green Leaf"})
    End Sub

    Private Shared Function Start() As Process
        Dim script = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "MeadowServer", "meadow_server.py"))
        Directory.CreateDirectory(DataFolder)
        Dim server = Process.Start(New ProcessStartInfo("python3", """" & script & """ """ & DataFolder & """ 0 " & Process.GetCurrentProcess().Id) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Environment.SetEnvironmentVariable("MEADOW_API_URL", "http://127.0.0.1:" & server.StandardOutput.ReadLine().Trim())
        Return server
    End Function

    ''' <summary>Writes one of the organization's files (organization, orders, order-returns, products, purchase-orders).</summary>
    Public Sub Write(name As String, content As Object)
        File.WriteAllText(Path.Combine(DataFolder, ClientKey, name & ".json"), JsonConvert.SerializeObject(content))
    End Sub

End Class

Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs each test on one UI thread, as a Windows Forms program runs, and answers the message
''' boxes and dialogs that the code under test opens while it waits for them.
''' </summary>
Friend NotInheritable Class Ui
    Private Shared ReadOnly Work As New BlockingCollection(Of Action)
    Private Shared _thread As Thread
    Private Shared _failure As Exception
    Private Shared ReadOnly Answers As New Queue(Of String)
    Private Shared ReadOnly Handlers As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private Shared ReadOnly Seen As New HashSet(Of Form)

    ''' <summary>
    ''' The texts of the message boxes shown so far in this test.
    ''' </summary>
    Public Shared ReadOnly Messages As New List(Of String)

    Public Shared Sub Run(test As Action)
        If _thread Is Nothing Then
            _thread = New Thread(AddressOf Pump) With {.IsBackground = True}
            _thread.SetApartmentState(ApartmentState.STA)
            _thread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         Messages.Clear() : Answers.Clear() : Handlers.Clear() : Seen.Clear() : _failure = Nothing
                         ' Each test starts as a new run of the programs, with no code list read yet.
                         TELSAVIA.Utils.CodeLists.ClearAllLists()
                         TELSAVIA.TELSAVIAHelper.Clearcodes()
                         test()
                         If _failure IsNot Nothing Then Throw _failure
                     Catch ex As Exception
                         failure = If(_failure, ex)
                     Finally
                         For Each form In Application.OpenForms.Cast(Of Form).ToList()
                             form.Dispose()
                         Next
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("The UI thread did not finish the test.")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Shared Sub Pump()
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e) _failure = If(_failure, e.Exception)
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
        For Each action In Work.GetConsumingEnumerable()
            action()
        Next
    End Sub

    ''' <summary>
    ''' The buttons ("Yes", "No", "OK", "Cancel") that the next message boxes get; one without an
    ''' answer gets its last button.
    ''' </summary>
    Public Shared Sub Answer(ParamArray buttons As String())
        For Each button In buttons
            Answers.Enqueue(button)
        Next
    End Sub

    ''' <summary>
    ''' Runs the handler once, when a form of that type is shown.
    ''' </summary>
    Public Shared Sub WhenShown(Of T As Form)(handler As Action(Of T))
        Handlers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) handler(CType(f, T))))
    End Sub

    ''' <summary>
    ''' Lets the forms work until the condition holds.
    ''' </summary>
    Public Shared Sub WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim limit = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > limit Then Throw New TimeoutException("The condition was not met in time.")
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Sub Tick(sender As Object, e As EventArgs)
        For Each form In Application.OpenForms.Cast(Of Form).ToList()
            If Not form.Visible OrElse Seen.Contains(form) Then Continue For
            If form.GetType().Name = "MessageBoxForm" Then
                Seen.Add(form)
                Messages.Add(CStr(Field(form, "msgbox_text")))
                Dim buttons = CType(Field(form, "buttons"), Button()).Where(Function(b) b IsNot Nothing).ToList()
                Dim wanted = If(Answers.Count > 0, Answers.Dequeue(), buttons.Last().Text)
                buttons.First(Function(b) b.Text = wanted).PerformClick()
            Else
                Dim handler = Handlers.FirstOrDefault(Function(h) h.Key.IsInstanceOfType(form))
                If handler.Value Is Nothing Then Continue For
                Seen.Add(form)
                Handlers.Remove(handler)
                ' Run from the form's queue, not from this tick: Mono fires no tick while one runs,
                ' and the handler may open message boxes of its own.
                form.BeginInvoke(New MethodInvoker(Sub()
                                                       Try
                                                           handler.Value.Invoke(form)
                                                       Catch ex As Exception
                                                           _failure = If(_failure, ex)
                                                           form.Close()
                                                       End Try
                                                   End Sub))
            End If
        Next
    End Sub

    Public Shared Function Field(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub
End Class

Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>What a user does on the tools' windows: wait for them, click rows, press keys, answer message boxes.</summary>
Public Module Ui
    ' Mono's Windows Forms posts every Async continuation to the thread that first made a
    ' WindowsFormsSynchronizationContext, so every form of these tests lives on this one thread.
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly Worker As Thread = StartWorker()

    Private Function StartWorker() As Thread
        Dim t As New Thread(Sub()
                                SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                While True
                                    Dim a As Action = Nothing
                                    If Work.TryTake(a, 50) Then a() Else Application.DoEvents()
                                End While
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs a test's body on the forms' thread and rethrows what it threw.</summary>
    Public Sub OnUi(body As Action)
        Dim err As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         err = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromSeconds(180)) Then Throw New TimeoutException("The form test did not end.")
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>The texts of the message boxes answered so far.</summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>Runs the message loop until the condition holds (the forms load in Async Subs).</summary>
    Public Sub Pump(cond As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim until = Date.Now.AddSeconds(seconds)
        While Not cond()
            If Date.Now > until Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Closes each message box that opens, keeping its text; Stop it when done.</summary>
    Public Function AnswerMessageBoxes() As Windows.Forms.Timer
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name.Contains("MessageBox") Then
                                       SyncLock Messages
                                           Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                           Messages.Add(If(text?.GetValue(f)?.ToString(), f.Text))
                                       End SyncLock
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>Waits for a message box whose text holds the given words and returns that text.</summary>
    Public Function WaitMessage(words As String) As String
        Dim found As String = Nothing
        Try
            Pump(Function()
                     SyncLock Messages
                         found = Messages.FirstOrDefault(Function(m) m.Contains(words))
                         If found IsNot Nothing Then Messages.Remove(found)
                     End SyncLock
                     Return found IsNot Nothing
                 End Function)
        Catch ex As TimeoutException
            Throw New TimeoutException($"No message ""{words}"", only: {String.Join(" | ", Messages)}")
        End Try
        Return found
    End Function

    ''' <summary>Clicks a cell of a grid's row, as the mouse does: the row becomes current, then CellClick.</summary>
    Public Sub ClickRow(grid As DataGridView, row As Integer)
        grid.CurrentCell = grid.Rows(row).Cells(1)
        CallProtected(grid, "OnCellClick", New DataGridViewCellEventArgs(1, row))
    End Sub

    ''' <summary>
    ''' Presses a key in the control that has the focus, as the keyboard does: the key goes through
    ''' the control's key message, so a window with KeyPreview sees it first.
    ''' </summary>
    Public Sub PressKey(focused As Control, key As Keys)
        Dim m = Message.Create(focused.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        Dim args As Object() = {m}
        focused.GetType().GetMethod("ProcessKeyMessage", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(focused, args)
    End Sub

    Private Sub CallProtected(target As Object, method As String, e As EventArgs)
        Dim m = target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing)
        m.Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' Clicks a button that opens a modal window of type T; once ready holds on it, runs work on it
    ''' (inside the window's own message loop) and closes it. Rethrows what work threw.
    ''' </summary>
    Public Sub InDialog(Of T As Form)(button As Button, ready As Func(Of T, Boolean), work As Action(Of T))
        Dim failure As Exception = Nothing
        Dim done As Boolean = False
        Dim until = Date.Now.AddSeconds(60)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of T).FirstOrDefault()
                                   If f Is Nothing Then Return
                                   If Not ready(f) Then
                                       If Date.Now < until Then Return
                                       failure = New TimeoutException(GetType(T).Name & " never got ready")
                                   End If
                                   timer.Stop()
                                   If failure Is Nothing Then
                                       Try
                                           work(f)
                                       Catch ex As Exception
                                           failure = ex
                                       End Try
                                   End If
                                   done = True
                                   f.Close()
                               End Sub
        timer.Start()
        button.PerformClick()
        timer.Stop()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        If Not done Then Throw New InvalidOperationException(GetType(T).Name & " did not open")
    End Sub
End Module

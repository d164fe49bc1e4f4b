Imports System.Linq

' The windows, the install folder and the environment are shared: the tests take turns.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal dialogs (message boxes too) that open while a step runs: under Xvfb they
''' block until something closes them.
''' </summary>
Public Module Dialogs

    ''' <summary>WinForms under Mono keeps to the thread that first used it: every test's window work runs on this one.</summary>
    Private ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly uiThread As Threading.Thread = StartUiThread()

    Private Function StartUiThread() As Threading.Thread
        Dim thread As New Threading.Thread(Sub()
                                               For Each item As Action In work.GetConsumingEnumerable()
                                                   item()
                                               Next
                                           End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    ''' <summary>Runs the test's steps on the window thread; what they throw is thrown here.</summary>
    Public Sub OnUiThread(ByVal steps As Action)
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim()
        work.Add(Sub()
                     Try
                         steps()
                     Catch thrown As Exception
                         failure = thrown
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Runs the step; the i-th dialog that opens gets the i-th answer (one past the answers given is
    ''' closed). Returns the captions of the dialogs met, in turn.
    ''' </summary>
    Public Function Answer(ByVal stepToRun As Action, ByVal ParamArray answers As Action(Of Form)()) As List(Of String)
        Dim captions As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If dialog.Modal AndAlso dialog.Visible AndAlso known.Add(dialog) Then
                                           Dim reply As Action(Of Form) = If(captions.Count < answers.Length, answers(captions.Count), Nothing)
                                           captions.Add(dialog.Text)
                                           dialog.BeginInvoke(Sub() If reply Is Nothing Then dialog.Close() Else reply(dialog))
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            stepToRun()
            Application.DoEvents()
        Finally
            timer.Stop()
        End Try
        Return captions
    End Function

    ''' <summary>Clicks the dialog's button that shows the text.</summary>
    Public Function Press(ByVal text As String) As Action(Of Form)
        Return Sub(dialog) Button(dialog, text).PerformClick()
    End Function

    Private Function Button(ByVal parent As Control, ByVal text As String) As Button
        For Each child As Control In parent.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = text Then Return CType(child, Button)
            Dim inner As Button = Button(child, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Calls a form's private event handler, as the control whose click raises it does.</summary>
    Public Sub Raise(ByVal form As Form, ByVal handler As String)
        form.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, New Object() {form, EventArgs.Empty})
    End Sub

End Module

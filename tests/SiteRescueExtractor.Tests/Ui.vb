Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the forms of the tests on one UI thread with its own message loop, and drives them from the
''' test thread as a user does: clicks strip items by caption, answers message boxes and dialogs.
''' </summary>
Friend NotInheritable Class Ui
    Private Shared ReadOnly Marshaller As Control = StartUiThread()

    Private Shared Function StartUiThread() As Control
        Dim ready As New ManualResetEventSlim()
        Dim holder As Control = Nothing
        Dim uiThread As New Thread(Sub()
                                       holder = New Control()
                                       holder.CreateControl()
                                       ready.Set()
                                       Application.Run()
                                   End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ready.Wait()
        Return holder
    End Function

    Public Shared Function Run(Of T)(work As Func(Of T)) As T
        Return DirectCast(Marshaller.Invoke(work), T)
    End Function

    Public Shared Sub Run(work As Action)
        Marshaller.Invoke(work)
    End Sub

    ''' <summary>Starts work that opens a modal dialog, without waiting for it.</summary>
    Public Shared Sub Post(work As Action)
        Marshaller.BeginInvoke(work)
    End Sub

    Public Shared Sub WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim clock = Stopwatch.StartNew()
        Do Until Run(condition)
            If clock.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException("the window never reached the expected state")
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>A new main window, shown, as Program.Main makes it.</summary>
    Public Shared Function OpenMainForm() As MainForm
        Return Run(Function()
                       Dim form As New MainForm()
                       form.Show()
                       Return form
                   End Function)
    End Function

    Public Shared Sub Close(form As Form)
        Run(Sub() form.Close())
    End Sub

    ''' <summary>The open dialog or message box with this caption, once it shows.</summary>
    Public Shared Function WaitForDialog(caption As String) As Form
        Dim found As Form = Nothing
        WaitUntil(Function()
                      found = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Text = caption)
                      Return found IsNot Nothing
                  End Function)
        Return found
    End Function

    ''' <summary>Mono's message box keeps its text in a private field.</summary>
    Public Shared Function MessageText(box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>Waits for the message box with this caption, answers it and returns its text.</summary>
    Public Shared Function AnswerMessage(caption As String, answer As DialogResult) As String
        Dim box = WaitForDialog(caption)
        Dim text = Run(Function() MessageText(box))
        Run(Sub() box.DialogResult = answer)
        Return text
    End Function

    ''' <summary>Every item of the window's menus, toolbars and status bar and of its open context menus.</summary>
    Public Shared Function StripItems(form As Form) As List(Of ToolStripItem)
        Dim strips As New List(Of ToolStrip)()
        Dim pending As New Queue(Of Control)({form})
        Do While pending.Count > 0
            Dim current = pending.Dequeue()
            If TypeOf current Is ToolStrip Then strips.Add(DirectCast(current, ToolStrip))
            For Each child As Control In current.Controls
                pending.Enqueue(child)
            Next
        Loop
        Dim items As New List(Of ToolStripItem)()
        Dim addAll As Action(Of ToolStripItemCollection) = Nothing
        addAll = Sub(collection)
                     For Each item As ToolStripItem In collection
                         items.Add(item)
                         Dim dropDown = TryCast(item, ToolStripDropDownItem)
                         If dropDown IsNot Nothing Then addAll(dropDown.DropDownItems)
                     Next
                 End Sub
        For Each strip In strips.Concat(OpenContextMenus())
            addAll(strip.Items)
        Next
        Return items
    End Function

    Private Shared Function OpenContextMenus() As IEnumerable(Of ToolStrip)
        Return Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) f.Controls.OfType(Of ToolStrip)()).
            Where(Function(s) TypeOf s Is ContextMenuStrip AndAlso s.Visible)
    End Function

    Public Shared Function Item(form As Form, caption As String) As ToolStripItem
        Return Run(Function() StripItems(form).First(Function(i) i.Text = caption))
    End Function

    ''' <summary>Clicks the strip item with this caption, as the user does, once it is enabled.</summary>
    Public Shared Sub Click(form As Form, caption As String)
        Dim target = Item(form, caption)
        WaitUntil(Function() target.Enabled)
        Post(Sub() target.PerformClick())
    End Sub

    ''' <summary>A mouse button released over a control at a point in its coordinates.</summary>
    Public Shared Sub MouseUp(control As Control, button As MouseButtons, location As Point)
        Post(Sub() GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).
                 Invoke(control, New Object() {New MouseEventArgs(button, 1, location.X, location.Y, 0)}))
    End Sub
End Class

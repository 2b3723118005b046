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
        ' The windows' saved bounds go to a folder of the tests' own, not to the user's.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", IO.Path.Combine(IO.Path.GetTempPath(), "srx_tests_data"))
        Dim ready As New ManualResetEventSlim()
        Dim holder As Control = Nothing
        Dim failure As Exception = Nothing
        Dim uiThread As New Thread(Sub()
                                       Try
                                           holder = New Control()
                                           holder.CreateControl()
                                       Catch ex As Exception
                                           failure = ex
                                       Finally
                                           ready.Set()
                                       End Try
                                       If failure Is Nothing Then Application.Run()
                                   End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        If Not ready.Wait(TimeSpan.FromSeconds(60)) OrElse failure IsNot Nothing Then
            Throw New InvalidOperationException("the UI thread could not start on the display", failure)
        End If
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

    ''' <summary>Every item of the window's menus, toolbars and status bar.</summary>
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
        For Each strip In strips
            addAll(strip.Items)
        Next
        Return items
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

    ''' <summary>The context menu that the popup shows (the stand-in keeps it in a private field), once it shows.</summary>
    Private Shared Function ShownMenu(popup As DevExpress.XtraBars.PopupMenu) As ContextMenuStrip
        Dim menu = DirectCast(GetType(DevExpress.XtraBars.PopupMenu).GetField("_menu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(popup), ContextMenuStrip)
        WaitUntil(Function() menu.Visible)
        Return menu
    End Function

    ''' <summary>The captions of the items that the popup's context menu shows; closes the menu.</summary>
    Public Shared Function PopupCaptions(popup As DevExpress.XtraBars.PopupMenu) As List(Of String)
        Dim menu = ShownMenu(popup)
        Return Run(Function()
                       Dim captions = menu.Items.OfType(Of ToolStripMenuItem)().Select(Function(i) i.Text).ToList()
                       menu.Close()
                       Return captions
                   End Function)
    End Function

    ''' <summary>Clicks the item with this caption in the context menu that the popup shows.</summary>
    Public Shared Sub ClickPopupItem(popup As DevExpress.XtraBars.PopupMenu, caption As String)
        Dim menu = ShownMenu(popup)
        Dim target = Run(Function() menu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = caption))
        WaitUntil(Function() target.Enabled)
        Post(Sub()
                 menu.Close()
                 target.PerformClick()
             End Sub)
    End Sub

    ''' <summary>A mouse button released over a control at a point in its coordinates.</summary>
    Public Shared Sub MouseUp(control As Control, button As MouseButtons, location As Point)
        Post(Sub() GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).
                 Invoke(control, New Object() {New MouseEventArgs(button, 1, location.X, location.Y, 0)}))
    End Sub

    ''' <summary>Keys pressed on the window, as the keyboard sends them.</summary>
    Public Shared Sub PressKeys(form As Form, keys As Keys)
        Post(Sub() GetType(Form).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).
                 Invoke(form, New Object() {New Message(), keys}))
    End Sub

    ''' <summary>A key pressed in a control.</summary>
    Public Shared Sub KeyDown(control As Control, key As Keys)
        Post(Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).
                 Invoke(control, New Object() {New KeyEventArgs(key)}))
    End Sub

    Public Shared Function ClipboardText() As String
        Return Run(Function() Clipboard.GetText())
    End Function

    ''' <summary>The real grid under a grid control, and the real tree under the tree list.</summary>
    Public Shared Function Grid(control As DevExpress.XtraGrid.GridControl) As DataGridView
        Return DirectCast(control.Controls(0), DataGridView)
    End Function

    Public Shared Function Tree(control As DevExpress.XtraTreeList.TreeList) As TreeView
        Return DirectCast(control.Controls(0), TreeView)
    End Function

    ''' <summary>The texts a grid column shows, top to bottom.</summary>
    Public Shared Function Column(grid As DataGridView, caption As String) As List(Of String)
        Return Run(Function()
                       Dim index = grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = caption).Index
                       Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(index).Value)).ToList()
                   End Function)
    End Function

    ''' <summary>The texts of all the tree's nodes, depth first.</summary>
    Public Shared Function TreeTexts(treeList As DevExpress.XtraTreeList.TreeList) As List(Of String)
        Return Run(Function()
                       Dim texts As New List(Of String)()
                       Dim walk As Action(Of TreeNodeCollection) = Nothing
                       walk = Sub(nodes)
                                  For Each node As TreeNode In nodes
                                      texts.Add(node.Text)
                                      walk(node.Nodes)
                                  Next
                              End Sub
                       walk(Tree(treeList).Nodes)
                       Return texts
                   End Function)
    End Function

    ''' <summary>The centre of a row of a grid, in the grid's coordinates.</summary>
    Public Shared Function RowPoint(grid As DataGridView, row As Integer) As Point
        Return Run(Function()
                       Dim cell = grid.GetCellDisplayRectangle(0, row, False)
                       Return New Point(cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2)
                   End Function)
    End Function

    ''' <summary>The message that the program shows when the desktop can't open a web page or folder.</summary>
    Public Shared Function AnswerOpenMessage() As String
        Return AnswerMessage(Utils.AppBranding.ShortName, DialogResult.OK)
    End Function
End Class

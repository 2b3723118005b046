Imports System.Threading
Imports SiteRescueExtractor.Utils

Public Class StartJobTests
    ''' <summary>Starts the program as its start command does, on a thread of its own, and returns its window.</summary>
    Private Shared Function StartProgram(ByRef programThread As Thread) As MainForm
        programThread = New Thread(AddressOf Program.Main)
        ' Windows Forms needs a single-threaded apartment on the thread that runs the message
        ' loop.
        programThread.SetApartmentState(ApartmentState.STA)
        programThread.Start()
        Dim clock = Stopwatch.StartNew()
        Do
            ' Application.OpenForms is polled every 100 ms, for up to 60 s, until the window has a
            ' handle and is visible.
            Dim window = Application.OpenForms.OfType(Of MainForm)().FirstOrDefault(Function(f) f.IsHandleCreated AndAlso f.Visible)
            If window IsNot Nothing Then Return window
            If clock.Elapsed.TotalSeconds > 60 Then Throw New TimeoutException("the main window never opened")
            Thread.Sleep(100)
        Loop
    End Function

    <Fact>
    Public Sub Job01_MainWindowOpensAndRestoresTheBoundsSavedOnClose()
        ' Mono marshals async continuations of every UI thread through the first one that made a
        ' window; that must be the other tests' UI thread, which outlives this program's thread.
        Ui.Run(Sub() Application.DoEvents())
        File.Delete(FormLocationHelper.GetPlacementFilePath())
        Dim programThread As Thread = Nothing
        Dim window = StartProgram(programThread)
        ' All UI state is read in a single Invoke on the window's own thread; the anonymous object
        ' is then read by late binding.
        Dim view = DirectCast(window.Invoke(Function() New With {
            .Menus = Ui.StripItems(window).OfType(Of ToolStripMenuItem)().Where(Function(i) TypeOf i.Owner Is MenuStrip).Select(Function(i) i.Text).ToList(),
            .ToolStrips = window.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.OfType(Of ToolStrip)()).Count(),
            .Status = Ui.StripItems(window).Any(Function(i) TypeOf i.Owner Is StatusStrip AndAlso i.Text.StartsWith("左上でURL")),
            .Source = window.txtStartUrl.Visible AndAlso window.radSourceMode.Visible,
            .Tabs = window.tabRightPreview.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage)().Select(Function(p) p.Text).ToList(),
            .Tree = window.treePages.Visible}), Object)
        Assert.Equal({"ファイル(&F)", "編集(&E)", "表示(&V)", "ヘルプ(&H)"}, view.Menus)
        Assert.True(view.ToolStrips >= 2)
        Assert.True(view.Status AndAlso view.Source AndAlso view.Tree)
        Assert.Equal(3, view.Tabs.Count)

        ' The bounds are set before Close so that closing saves them.
        window.Invoke(Sub() window.Bounds = New Rectangle(40, 30, 900, 640))
        window.Invoke(Sub() window.Close())
        ' Waits up to 30 s for the program thread to end, so the placement file is written before
        ' it is checked.
        programThread.Join(30000)
        Assert.True(File.Exists(FormLocationHelper.GetPlacementFilePath()))

        window = StartProgram(programThread)
        Dim restored = DirectCast(window.Invoke(Function() window.Size), Size)
        window.Invoke(Sub() window.Close())
        programThread.Join(30000)
        ' Only the size is compared; the restored location is not asserted.
        Assert.Equal(New Size(900, 640), restored)
    End Sub
End Class

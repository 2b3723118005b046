' Stand-in for DevExpress: DevExpress.XtraBars over MenuStrip/ToolStrip/StatusStrip/ContextMenuStrip, written for this project (see README).

Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    Public Enum BarItemPaintStyle
        Standard = 0
        Caption = 1
        CaptionInMenu = 2
        CaptionGlyph = 3
    End Enum

    Public Enum BarItemLinkAlignment
        [Default] = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum BarStaticItemSize
        None = 0
        Content = 1
        Spring = 2
    End Enum

    Public Enum BarDockStyle
        None = 0
        Left = 1
        Top = 2
        Right = 3
        Bottom = 4
        Standalone = 5
    End Enum

    <Flags>
    Public Enum BarCanDockStyle
        Floating = 1
        Left = 2
        Top = 4
        Right = 8
        Bottom = 16
        Standalone = 32
        All = 63
    End Enum

    Public Class BarShortcut
        Public Sub New(key As Keys)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As Keys

        Public Overrides Function ToString() As String
            Return New KeysConverter().ConvertToString(Key)
        End Function
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs

        Public Sub New(link As BarItemLink, prevLink As BarItemLink)
            Me.Link = link
            Me.PrevLink = prevLink
        End Sub

        Public ReadOnly Property Link As BarItemLink
        Public ReadOnly Property PrevLink As BarItemLink
    End Class

    Public Delegate Sub HighlightedLinkChangedEventHandler(sender As Object, e As HighlightedLinkChangedEventArgs)

    Public Class BarItemAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
        Public ReadOnly Property Hovered As New AppearanceObject()
        Public ReadOnly Property Pressed As New AppearanceObject()
        Public ReadOnly Property Disabled As New AppearanceObject()
    End Class

    Public Class LinkPersistInfo
        Public Sub New(item As BarItem)
            Me.New(item, False)
        End Sub

        Public Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean
    End Class

    ''' <summary>One place a BarItem is shown; Visible hides its strip items.</summary>
    Public Class BarItemLink
        Private _visible As Boolean = True
        Friend ReadOnly Views As New List(Of ToolStripItem)

        Friend Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                For Each v In Views
                    v.Visible = value
                Next
            End Set
        End Property
    End Class

    ''' <summary>LinksPersistInfo: each entry added also becomes one BarItemLink in Links.</summary>
    Public Class LinksInfo
        Inherits Collection(Of LinkPersistInfo)

        Friend ReadOnly Links As New List(Of BarItemLink)

        Public Sub AddRange(items As LinkPersistInfo())
            For Each i In items
                Add(i)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As LinkPersistInfo)
            MyBase.InsertItem(index, item)
            Links.Insert(index, New BarItemLink(item.Item, item.BeginGroup))
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Links.RemoveAt(index)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Links.Clear()
        End Sub
    End Class

    Friend Enum StripPlace
        MenuBar
        ToolBar
        StatusBar
        DropDown
    End Enum

    ''' <summary>A strip item showing a BarItem, with its pointer state.</summary>
    Friend Class StripView
        Public Item As ToolStripItem
        Public Link As BarItemLink
        Public Place As StripPlace
        Public Hovered As Boolean
        Public Pressed As Boolean
    End Class

    ''' <summary>Base of bar items. Every strip item showing it has Tag = the BarItem and Name = its Name,
    ''' and follows later changes of Caption, Enabled, Hint/SuperTip and ItemAppearance.</summary>
    Public Class BarItem
        Private _caption As String = String.Empty
        Private _enabled As Boolean = True
        Private _hint As String = String.Empty
        Private _superTip As SuperToolTip
        Friend ReadOnly Views As New List(Of StripView)

        Public Event ItemClick As ItemClickEventHandler

        Public Sub New()
            For Each a In {ItemAppearance.Normal, ItemAppearance.Hovered, ItemAppearance.Pressed, ItemAppearance.Disabled}
                AddHandler a.Changed, Sub(s, e) UpdateViews()
            Next
        End Sub

        Public Property Name As String
        Public Property Id As Integer
        Public Property Manager As BarManager
        Public Property Alignment As BarItemLinkAlignment
        ''' <summary>
        ''' PaintStyle and ImageOptions are only stored in this stub: every strip item shows the
        ''' caption text and no image. DevExpress draws the item's glyph and chooses caption, glyph
        ''' or both by PaintStyle.
        ''' </summary>
        Public Property PaintStyle As BarItemPaintStyle
        Public Property ItemShortcut As BarShortcut
        Public ReadOnly Property ImageOptions As New ImageOptions()
        Public ReadOnly Property ItemAppearance As New BarItemAppearances()

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, String.Empty) : UpdateViews()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value : UpdateViews()
            End Set
        End Property

        Public Property Hint As String
            Get
                Return _hint
            End Get
            Set(value As String)
                _hint = If(value, String.Empty) : UpdateViews()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value : UpdateViews()
            End Set
        End Property

        Friend Sub RaiseItemClick(link As BarItemLink)
            If _enabled Then RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, link))
        End Sub

        Friend Overridable ReadOnly Property Clickable As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overridable Function CreateStripItem(place As StripPlace) As ToolStripItem
            Select Case place
                Case StripPlace.ToolBar : Return New ToolStripButton()
                Case StripPlace.StatusBar : Return New ToolStripStatusLabel()
                Case Else : Return New ToolStripMenuItem()
            End Select
        End Function

        ''' <summary>Makes the strip item for one link and keeps it up to date.</summary>
        Friend Function CreateView(link As BarItemLink, place As StripPlace) As ToolStripItem
            Dim sv As New StripView With {.Item = CreateStripItem(place), .Link = link, .Place = place}
            Dim v As ToolStripItem = sv.Item
            v.Tag = Me
            v.Name = Name
            v.Visible = link.Visible
            If Alignment = BarItemLinkAlignment.Right AndAlso (place = StripPlace.ToolBar OrElse place = StripPlace.MenuBar) Then v.Alignment = ToolStripItemAlignment.Right
            If Clickable Then AddHandler v.Click, Sub(s, e) RaiseItemClick(link)
            AddHandler v.MouseEnter, Sub(s, e)
                                         sv.Hovered = True
                                         UpdateView(sv)
                                         Manager?.SetHighlightedLink(link)
                                     End Sub
            AddHandler v.MouseLeave, Sub(s, e)
                                         sv.Hovered = False
                                         sv.Pressed = False
                                         UpdateView(sv)
                                         Manager?.SetHighlightedLink(Nothing)
                                     End Sub
            AddHandler v.MouseDown, Sub(s, e)
                                        sv.Pressed = True
                                        UpdateView(sv)
                                    End Sub
            AddHandler v.MouseUp, Sub(s, e)
                                      sv.Pressed = False
                                      UpdateView(sv)
                                  End Sub
            AddHandler v.Disposed, Sub(s, e)
                                       Views.Remove(sv)
                                       link.Views.Remove(v)
                                   End Sub
            Views.Add(sv)
            link.Views.Add(v)
            UpdateView(sv)
            Return v
        End Function

        Private Sub UpdateViews()
            For Each sv In Views.ToArray()
                UpdateView(sv)
            Next
        End Sub

        Friend Overridable Sub UpdateView(sv As StripView)
            Dim v As ToolStripItem = sv.Item
            v.Text = _caption
            v.Enabled = _enabled
            Dim tip As String = If(_superTip?.GetText(), String.Empty)
            v.ToolTipText = If(tip.Length > 0, tip, _hint)
            Dim menuItem = TryCast(v, ToolStripMenuItem)
            If menuItem IsNot Nothing AndAlso ItemShortcut IsNot Nothing Then menuItem.ShortcutKeyDisplayString = ItemShortcut.ToString()
            Dim a As AppearanceObject = If(Not _enabled, ItemAppearance.Disabled, If(sv.Pressed, ItemAppearance.Pressed, If(sv.Hovered, ItemAppearance.Hovered, ItemAppearance.Normal)))
            Dim fore As Color = a.GetForeColor()
            Dim font As Font = a.GetFont(Nothing)
            If _enabled AndAlso a IsNot ItemAppearance.Normal Then
                If fore.IsEmpty Then fore = ItemAppearance.Normal.GetForeColor()
                If font Is Nothing Then font = ItemAppearance.Normal.GetFont(Nothing)
            End If
            v.ForeColor = fore
            v.Font = font
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>Text only: a status label (Spring fills the rest of the status bar), a label in tool bars.</summary>
    Public Class BarStaticItem
        Inherits BarItem

        Public Property AutoSize As BarStaticItemSize = BarStaticItemSize.Content
        Public Property Border As BorderStyles

        Friend Overrides Function CreateStripItem(place As StripPlace) As ToolStripItem
            Select Case place
                Case StripPlace.StatusBar
                    Return New ToolStripStatusLabel() With {
                        .Spring = (AutoSize = BarStaticItemSize.Spring),
                        .TextAlign = ContentAlignment.MiddleLeft,
                        .BorderSides = If(Border = BorderStyles.NoBorder, ToolStripStatusLabelBorderSides.None, ToolStripStatusLabelBorderSides.All)}
                Case StripPlace.ToolBar
                    Return New ToolStripLabel()
                Case Else
                    Return MyBase.CreateStripItem(place)
            End Select
        End Function
    End Class

    ''' <summary>A drop-down (menu-bar entry or drop-down button) holding its own links.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property LinksPersistInfo As New LinksInfo()

        Friend Overrides ReadOnly Property Clickable As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides Function CreateStripItem(place As StripPlace) As ToolStripItem
            Dim dropDown As ToolStripDropDownItem
            If place = StripPlace.MenuBar OrElse place = StripPlace.DropDown Then
                dropDown = New ToolStripMenuItem()
            Else
                dropDown = New ToolStripDropDownButton()
            End If
            BarManager.FillItems(dropDown.DropDownItems, LinksPersistInfo.Links, StripPlace.DropDown, False)
            Return dropDown
        End Function
    End Class

    ''' <summary>An editor in a bar; with a RepositoryItemProgressBar it is a progress bar showing EditValue.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private _editValue As Object

        Public Property Edit As RepositoryItem
        Public Property EditWidth As Integer = 100
        Public Property EditHeight As Integer = 16
        ''' <summary>
        ''' CanOpenEdit is only stored in this stub. Any editor other than a progress bar becomes a
        ''' plain label showing EditValue as text. DevExpress shows the real in-place editor given
        ''' by Edit and lets the user open it.
        ''' </summary>
        Public Property CanOpenEdit As Boolean = True

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                _editValue = value
                For Each sv In Views.ToArray()
                    UpdateView(sv)
                Next
            End Set
        End Property

        Friend Overrides Function CreateStripItem(place As StripPlace) As ToolStripItem
            If TypeOf Edit Is RepositoryItemProgressBar Then
                Return New ToolStripProgressBar() With {.AutoSize = False, .Size = New Size(EditWidth, EditHeight)}
            End If
            Return New ToolStripLabel()
        End Function

        Friend Overrides Sub UpdateView(sv As StripView)
            Dim bar = TryCast(sv.Item, ToolStripProgressBar)
            If bar Is Nothing Then
                MyBase.UpdateView(sv)
                sv.Item.Text = Convert.ToString(_editValue)
                Return
            End If
            Dim p = DirectCast(Edit, RepositoryItemProgressBar)
            bar.Minimum = p.Minimum
            bar.Maximum = p.Maximum
            Dim v As Integer = If(_editValue Is Nothing, p.Minimum, Convert.ToInt32(_editValue))
            bar.Value = Math.Max(p.Minimum, Math.Min(p.Maximum, v))
            bar.Enabled = Enabled
            bar.ToolTipText = Hint
        End Sub
    End Class

    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DrawDragBorder As Boolean = True
        ''' <summary>
        ''' These options are only stored and nothing in this stub reads them. In DevExpress,
        ''' MultiLine wraps a bar's links onto several rows, UseWholeRow stretches the bar across
        ''' its dock row, and DrawDragBorder and AllowQuickCustomization change how the bar is drawn
        ''' and customised.
        ''' </summary>
        Public Property MultiLine As Boolean
        Public Property UseWholeRow As Boolean
    End Class

    ''' <summary>A bar: the manager shows it as a MenuStrip (MainMenu), StatusStrip (StatusBar) or ToolStrip, Tag = the Bar.</summary>
    Public Class Bar
        Private _text As String = String.Empty

        Public Property BarName As String
        Public Property CanDockStyle As BarCanDockStyle = BarCanDockStyle.All
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle = BarDockStyle.Top
        Public ReadOnly Property LinksPersistInfo As New LinksInfo()
        Public ReadOnly Property OptionsBar As New BarOptions()
        Friend Property Strip As ToolStrip

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, String.Empty)
                If Strip IsNot Nothing Then Strip.Text = _text
            End Set
        End Property
    End Class

    ''' <summary>A StatusStrip whose Spring labels get the width the other items leave (Mono would push those out instead).</summary>
    Friend Class SpringStatusStrip
        Inherits StatusStrip

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            Dim all = Items.Cast(Of ToolStripItem)().Where(Function(i) i.Available).ToList()
            Dim springs = all.OfType(Of ToolStripStatusLabel)().Where(Function(l) l.Spring).ToList()
            If springs.Count > 0 Then
                Dim used As Integer = all.Except(springs).Sum(Function(i) i.GetPreferredSize(Size.Empty).Width + i.Margin.Horizontal)
                Dim w As Integer = Math.Max(0, (DisplayRectangle.Width - used) \ springs.Count)
                For Each l In springs
                    l.AutoSize = False
                    If l.Width <> w - l.Margin.Horizontal Then l.Width = Math.Max(0, w - l.Margin.Horizontal)
                Next
            End If
            MyBase.OnLayout(e)
        End Sub
    End Class

    ''' <summary>A panel the manager puts its strips in (stacked in DockRow order); its height follows theirs.</summary>
    Public Class BarDockControl
        Inherits Panel

        Public Property Manager As BarManager

        Friend Sub AddStrips(strips As IList(Of ToolStrip))
            For i = strips.Count - 1 To 0 Step -1
                strips(i).Dock = DockStyle.Top
                AddHandler strips(i).SizeChanged, Sub(s, e) FitHeight()
                Controls.Add(strips(i))
            Next
            FitHeight()
        End Sub

        Private Sub FitHeight()
            If Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom Then
                Height = Controls.Cast(Of Control)().Sum(Function(c) c.Height)
            End If
        End Sub
    End Class

    ''' <summary>Holds the bars and items. At EndInit it builds the strips: MainMenu as a MenuStrip and the other
    ''' top bars as ToolStrips in the top dock control (DockRow order), StatusBar as a StatusStrip in the bottom one.
    ''' Item shortcuts are handled in the form's ProcessCmdKey.</summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Private _form As Control
        Private _highlighted As BarItemLink
        Private _built As Boolean

        Public Event HighlightedLinkChanged As HighlightedLinkChangedEventHandler

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        ''' <summary>
        ''' AllowCustomization and AllowQuickCustomization are only stored in this stub, so no
        ''' customisation window or quick-customisation menu ever appears, unlike DevExpress.
        ''' </summary>
        Public Property AllowCustomization As Boolean = True
        Public Property AllowQuickCustomization As Boolean = True
        Public Property ShowScreenTipsInToolbars As Boolean = True
        Public Property MaxItemId As Integer
        Public Property MainMenu As Bar
        Public Property StatusBar As Bar
        Public ReadOnly Property Bars As New List(Of Bar)()
        Public ReadOnly Property Items As New BarItemList(Me)
        Public ReadOnly Property DockControls As New List(Of BarDockControl)
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)

        Public Property Form As Control
            Get
                Return _form
            End Get
            Set(value As Control)
                Dim oldForm = TryCast(_form, XtraForm)
                If oldForm IsNot Nothing Then oldForm.ShortcutHandlers.Remove(AddressOf ProcessShortcut)
                _form = value
                Dim xf = TryCast(value, XtraForm)
                If xf IsNot Nothing Then
                    xf.ShortcutHandlers.Add(AddressOf ProcessShortcut)
                ElseIf value IsNot Nothing Then
                    Dim f = TryCast(value, Form)
                    If f IsNot Nothing Then f.KeyPreview = True
                    AddHandler value.KeyDown, Sub(s, e) e.Handled = ProcessShortcut(e.KeyData)
                End If
            End Set
        End Property

        Public Class BarItemList
            Inherits List(Of BarItem)

            Private ReadOnly _owner As BarManager

            Friend Sub New(owner As BarManager)
                _owner = owner
            End Sub

            Public Shadows Sub AddRange(items As BarItem())
                For Each i In items
                    i.Manager = _owner
                Next
                MyBase.AddRange(items)
            End Sub
        End Class

        Friend Function ProcessShortcut(keyData As Keys) As Boolean
            For Each item In Items
                If item.ItemShortcut IsNot Nothing AndAlso item.ItemShortcut.Key = keyData AndAlso item.Enabled Then
                    Dim link As BarItemLink = item.Views.Select(Function(v) v.Link).FirstOrDefault()
                    item.RaiseItemClick(link)
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Sub SetHighlightedLink(link As BarItemLink)
            If link Is _highlighted Then Return
            Dim prev = _highlighted
            _highlighted = link
            RaiseEvent HighlightedLinkChanged(Me, New HighlightedLinkChangedEventArgs(link, prev))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If Not _built Then BuildBars()
        End Sub

        Private Sub BuildBars()
            _built = True
            ' Only Top and Bottom bars get strips here. Bars docked Left, Right, Standalone or
            ' None are never shown, and CanDockStyle is ignored, unlike DevExpress, which docks
            ' bars on any side and lets the user float them.
            For Each dockStyle In {BarDockStyle.Top, BarDockStyle.Bottom}
                Dim winDock As DockStyle = If(dockStyle = BarDockStyle.Top, Windows.Forms.DockStyle.Top, Windows.Forms.DockStyle.Bottom)
                Dim host As BarDockControl = DockControls.FirstOrDefault(Function(d) d.Dock = winDock)
                If host Is Nothing Then Continue For
                Dim strips As New List(Of ToolStrip)
                For Each bar In Bars.Where(Function(b) b.DockStyle = dockStyle).OrderBy(Function(b) b.DockRow).ThenBy(Function(b) b.DockCol)
                    strips.Add(CreateStrip(bar))
                Next
                host.AddStrips(strips)
            Next
        End Sub

        Private Function CreateStrip(bar As Bar) As ToolStrip
            Dim strip As ToolStrip
            Dim place As StripPlace
            If bar Is MainMenu Then
                strip = New MenuStrip()
                place = StripPlace.MenuBar
                Dim f = TryCast(_form, Form)
                If f IsNot Nothing AndAlso f.MainMenuStrip Is Nothing Then f.MainMenuStrip = DirectCast(strip, MenuStrip)
            ElseIf bar Is StatusBar Then
                strip = New SpringStatusStrip() With {.SizingGrip = False}
                place = StripPlace.StatusBar
            Else
                strip = New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden}
                place = StripPlace.ToolBar
            End If
            strip.Text = bar.Text
            If _form IsNot Nothing Then strip.Font = _form.Font
            strip.Name = bar.BarName
            strip.Tag = bar
            strip.ShowItemToolTips = ShowScreenTipsInToolbars OrElse place <> StripPlace.ToolBar
            bar.Strip = strip
            FillItems(strip.Items, bar.LinksPersistInfo.Links, place, place = StripPlace.ToolBar OrElse place = StripPlace.MenuBar)
            SetDropDownFont(strip.Items, strip.Font)
            Return strip
        End Function

        Private Shared Sub SetDropDownFont(items As ToolStripItemCollection, font As Font)
            For Each dropDown In items.OfType(Of ToolStripDropDownItem)()
                dropDown.DropDown.Font = font
                SetDropDownFont(dropDown.DropDownItems, font)
            Next
        End Sub

        ''' <summary>Adds one strip item per link (a separator before BeginGroup links). Right-aligned items of
        ''' tool bars and menu bars are added in reverse, since such strips place them from the right edge.</summary>
        Friend Shared Sub FillItems(target As ToolStripItemCollection, links As IEnumerable(Of BarItemLink), place As StripPlace, reverseRight As Boolean, Optional onlyVisible As Boolean = False)
            Dim rightGroups As New List(Of ToolStripItem())
            For Each link In links
                If onlyVisible AndAlso Not link.Visible Then Continue For
                Dim v As ToolStripItem = link.Item.CreateView(link, place)
                Dim sep As ToolStripSeparator = Nothing
                If link.BeginGroup AndAlso (target.Count > 0 OrElse rightGroups.Count > 0) Then
                    sep = New ToolStripSeparator() With {.Alignment = v.Alignment, .Visible = link.Visible}
                    Dim capturedSep As ToolStripSeparator = sep
                    link.Views.Add(sep)
                    AddHandler sep.Disposed, Sub(s, e) link.Views.Remove(capturedSep)
                End If
                If reverseRight AndAlso v.Alignment = ToolStripItemAlignment.Right Then
                    rightGroups.Add(If(sep Is Nothing, {v}, New ToolStripItem() {v, sep}))
                Else
                    If sep IsNot Nothing Then target.Add(sep)
                    target.Add(v)
                End If
            Next
            For i = rightGroups.Count - 1 To 0 Step -1
                For Each v In rightGroups(i)
                    target.Add(v)
                Next
            Next
        End Sub
    End Class

    ''' <summary>A context menu: ShowPopup raises BeforePopup, then shows a ContextMenuStrip (field _menu) with the
    ''' links whose Visible is True.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _menu As New ContextMenuStrip() With {.ShowItemToolTips = True}

        Public Event BeforePopup As CancelEventHandler

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Public Property Name As String
        Public Property Manager As BarManager
        Public ReadOnly Property LinksPersistInfo As New LinksInfo()

        Public ReadOnly Property ItemLinks As ReadOnlyCollection(Of BarItemLink)
            Get
                Return LinksPersistInfo.Links.AsReadOnly()
            End Get
        End Property

        Public Sub ShowPopup(manager As BarManager, point As Point)
            If manager IsNot Nothing Then Me.Manager = manager
            Dim e As New CancelEventArgs()
            RaiseEvent BeforePopup(Me, e)
            If e.Cancel Then Return
            For Each old In _menu.Items.Cast(Of ToolStripItem)().ToArray()
                old.Dispose()
            Next
            _menu.Items.Clear()
            If Me.Manager?.Form IsNot Nothing Then _menu.Font = Me.Manager.Form.Font
            BarManager.FillItems(_menu.Items, LinksPersistInfo.Links, StripPlace.DropDown, False, True)
            If _menu.Items.Count > 0 Then _menu.Show(point)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _menu.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

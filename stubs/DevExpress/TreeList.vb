' Stand-in for DevExpress, written for this project: the XtraTreeList types the forms use, over a TreeView.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList

    Public Enum HitInfoType
        Empty = 0
        Cell = 1
        Column = 2
    End Enum

    Public Class TreeListHitInfo
        Friend Sub New(hitInfoType As HitInfoType, node As TreeListNode)
            Me.HitInfoType = hitInfoType
            Me.Node = node
        End Sub

        Public ReadOnly Property HitInfoType As HitInfoType
        Public ReadOnly Property Node As TreeListNode
    End Class

    Public Class FocusedNodeChangedEventArgs
        Inherits EventArgs

        Public Sub New(oldNode As TreeListNode, node As TreeListNode)
            Me.OldNode = oldNode
            Me.Node = node
        End Sub

        Public ReadOnly Property OldNode As TreeListNode
        Public ReadOnly Property Node As TreeListNode
    End Class

    Public Class GetCustomNodeCellStyleEventArgs
        Inherits EventArgs

        Public Sub New(node As TreeListNode, appearance As AppearanceObject)
            Me.Node = node
            Me.Appearance = appearance
        End Sub

        Public ReadOnly Property Node As TreeListNode
        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class TreeListOptionsBehavior
        Public Property Editable As Boolean = True
    End Class

    Public Class TreeListOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    Public Class TreeListOptionsView
        Public Property ShowHorzLines As Boolean = True
        Public Property ShowIndicator As Boolean = True
        Public Property ShowVertLines As Boolean = True
    End Class

    ''' <summary>
    ''' This stub gives each record a single TreeView node whose text is the visible columns'
    ''' formatted values, joined by " | " in VisibleIndex order. The DevExpress TreeList instead
    ''' shows each column as its own cell under column headers.
    ''' </summary>
    Public Class TreeList
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly Inner As New TreeView()
        Private _dataSource As Object
        Private _all As New List(Of TreeListNode)()
        Private _focused As TreeListNode
        Private _syncing As Boolean

        Public Sub New()
            Inner.Dock = DockStyle.Fill
            Inner.HideSelection = False
            Controls.Add(Inner)
            AddHandler Inner.AfterSelect, Sub(s, e) If Not _syncing Then SetFocused(TryCast(e.Node?.Tag, TreeListNode))
            AddHandler Inner.MouseUp, Sub(s, e) OnMouseUp(e)
        End Sub

        Public ReadOnly Property Columns As New List(Of TreeListColumn)()
        Public ReadOnly Property Nodes As New TreeListNodes()
        Public Property KeyFieldName As String = String.Empty
        Public Property ParentFieldName As String = String.Empty
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior()
        Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection()
        Public ReadOnly Property OptionsView As New TreeListOptionsView()

        Public Event FocusedNodeChanged As EventHandler(Of FocusedNodeChangedEventArgs)
        Public Event NodeCellStyle As EventHandler(Of GetCustomNodeCellStyleEventArgs)

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                LoadNodes()
            End Set
        End Property

        Public Property FocusedNode As TreeListNode
            Get
                Return _focused
            End Get
            Set(value As TreeListNode)
                SetFocused(value)
            End Set
        End Property

        Public Sub RefreshDataSource()
            LoadNodes()
        End Sub

        Public Sub BeginUpdate()
            Inner.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            Inner.EndUpdate()
        End Sub

        Public Sub ExpandAll()
            Inner.ExpandAll()
        End Sub

        Public Sub CollapseAll()
            Inner.CollapseAll()
        End Sub

        Public Sub ExpandToLevel(level As Integer)
            For Each n In _all
                If n.TreeNode.Level <= level Then n.TreeNode.Expand()
            Next
        End Sub

        Public Function GetDataRecordByNode(node As TreeListNode) As Object
            Return node?.Record
        End Function

        ''' <summary>
        ''' Only node rows are hit-tested here. A point inside a row's bounds gives Cell with that
        ''' node, and any other point gives Empty, so Column is never returned. The DevExpress
        ''' TreeList also reports column headers and other areas of the control.
        ''' </summary>
        Public Function CalcHitInfo(pt As Point) As TreeListHitInfo
            If Inner.ClientRectangle.Contains(pt) Then
                Dim tn As TreeNode = Inner.TopNode
                While tn IsNot Nothing AndAlso tn.Bounds.Top <= pt.Y
                    If pt.Y < tn.Bounds.Bottom Then Return New TreeListHitInfo(HitInfoType.Cell, TryCast(tn.Tag, TreeListNode))
                    tn = tn.NextVisibleNode
                End While
            End If
            Return New TreeListHitInfo(HitInfoType.Empty, Nothing)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Shared Function ReadKey(record As Object, fieldName As String) As String
            Return New FormatInfo().FormatField(record, fieldName)
        End Function

        Private Function NodeText(record As Object) As String
            Dim texts = Columns.Where(Function(c) c.Visible AndAlso c.VisibleIndex >= 0).OrderBy(Function(c) c.VisibleIndex).
                Select(Function(c) c.Format.FormatField(record, c.FieldName)).Where(Function(t) t.Length > 0)
            Return String.Join(" | ", texts)
        End Function

        Private Sub LoadNodes()
            Dim oldNode = _focused
            Dim oldKey = If(oldNode Is Nothing, String.Empty, ReadKey(oldNode.Record, KeyFieldName))
            Dim expandedKeys As New HashSet(Of String)(_all.Where(Function(n) n.TreeNode.IsExpanded).Select(Function(n) ReadKey(n.Record, KeyFieldName)))
            Dim source = TryCast(_dataSource, IEnumerable)
            Dim records = If(source Is Nothing, New List(Of Object)(), source.Cast(Of Object)().ToList())

            _all = records.Select(Function(r) New TreeListNode(r, New TreeNode(NodeText(r)))).ToList()
            Dim byKey As New Dictionary(Of String, TreeListNode)()
            For Each n In _all
                Dim key = ReadKey(n.Record, KeyFieldName)
                If key.Length > 0 AndAlso Not byKey.ContainsKey(key) Then byKey(key) = n
            Next
            For Each n In _all
                Dim parent As TreeListNode = Nothing
                Dim parentKey = ReadKey(n.Record, ParentFieldName)
                If parentKey.Length > 0 AndAlso byKey.TryGetValue(parentKey, parent) Then
                    Dim a = parent
                    While a IsNot Nothing AndAlso a IsNot n
                        a = a.ParentNode
                    End While
                    If a Is n Then parent = Nothing
                End If
                n.ParentNode = parent
            Next

            Dim newFocus As TreeListNode = Nothing
            _syncing = True
            Inner.BeginUpdate()
            Try
                Inner.Nodes.Clear()
                Nodes.Clear()
                For Each n In _all
                    If n.ParentNode Is Nothing Then
                        Nodes.Add(n)
                        Inner.Nodes.Add(n.TreeNode)
                    Else
                        n.ParentNode.TreeNode.Nodes.Add(n.TreeNode)
                    End If
                Next
                For Each n In _all
                    If expandedKeys.Contains(ReadKey(n.Record, KeyFieldName)) Then n.TreeNode.Expand()
                Next
                If oldKey.Length > 0 Then byKey.TryGetValue(oldKey, newFocus)
                If newFocus Is Nothing AndAlso oldNode IsNot Nothing Then newFocus = _all.FirstOrDefault(Function(n) n.Record Is oldNode.Record)
                If newFocus Is Nothing Then newFocus = Nodes.FirstOrDefault()
                _focused = newFocus
                Inner.SelectedNode = newFocus?.TreeNode
            Finally
                Inner.EndUpdate()
                _syncing = False
            End Try
            For Each n In _all
                ApplyStyle(n)
            Next
            If oldNode?.Record IsNot newFocus?.Record Then
                RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(oldNode, newFocus))
            End If
        End Sub

        Private Sub SetFocused(node As TreeListNode)
            If node Is _focused Then Return
            Dim oldNode = _focused
            _focused = node
            _syncing = True
            Try
                Inner.SelectedNode = node?.TreeNode
            Finally
                _syncing = False
            End Try
            If oldNode IsNot Nothing AndAlso _all.Contains(oldNode) Then ApplyStyle(oldNode)
            If node IsNot Nothing Then ApplyStyle(node)
            RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(oldNode, node))
        End Sub

        ''' <summary>
        ''' This stub raises NodeCellStyle once per node, with no column, and only when nodes are
        ''' reloaded or focus changes. The DevExpress TreeList raises it for each cell, with its
        ''' column, as the cell is drawn.
        ''' </summary>
        Private Sub ApplyStyle(node As TreeListNode)
            Dim appearance As New AppearanceObject()
            RaiseEvent NodeCellStyle(Me, New GetCustomNodeCellStyleEventArgs(node, appearance))
            node.TreeNode.ForeColor = appearance.GetForeColor(True)
            node.TreeNode.BackColor = appearance.GetBackColor(True)
            Dim font = appearance.GetFont(Inner.Font, True)
            node.TreeNode.NodeFont = If(font Is Inner.Font, Nothing, font)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    Public Class TreeListColumn
        Public Property Caption As String = String.Empty
        Public Property FieldName As String = String.Empty
        Public ReadOnly Property Format As New FormatInfo()
        Public Property MinWidth As Integer
        Public Property Name As String = String.Empty
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    Public Class TreeListNode
        Friend Sub New(record As Object, treeNode As TreeNode)
            Me.Record = record
            Me.TreeNode = treeNode
            treeNode.Tag = Me
        End Sub

        Friend ReadOnly Property Record As Object
        Friend ReadOnly Property TreeNode As TreeNode
        Friend Property ParentNode As TreeListNode
    End Class

    Public Class TreeListNodes
        Inherits Collection(Of TreeListNode)
    End Class

End Namespace

' Stand-in for DevExpress, written for this project: the XtraGrid types the forms use, over a read-only DataGridView.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.Utils

    Public Class FormatInfo
        Public Property FormatType As FormatType = FormatType.None
        Public Property FormatString As String = String.Empty

        Friend Function FormatField(item As Object, fieldName As String) As String
            If item Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return String.Empty
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(item).Find(fieldName, False)
            If prop Is Nothing Then Return String.Empty
            Dim value As Object = prop.GetValue(item)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            If FormatType <> FormatType.None AndAlso Not String.IsNullOrEmpty(FormatString) Then
                Return If(FormatString.Contains("{0"), String.Format(FormatString, value), String.Format("{0:" & FormatString & "}", value))
            End If
            Return Convert.ToString(value)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid

    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly Inner As DataGridView
        Private _mainView As BaseView
        Private _dataSource As Object
        Private _rebinding As Boolean

        ' Mono's DataGridView moves its current cell to the first row when its handle or binding context
        ' changes, so those moves are ignored and the focused row is put back afterwards.
        Private Class HostGrid
            Inherits DataGridView

            Private ReadOnly _owner As GridControl

            Public Sub New(owner As GridControl)
                _owner = owner
            End Sub

            Private Sub KeepFocus(baseCall As Action)
                _owner._rebinding = True
                Try
                    baseCall()
                Finally
                    _owner._rebinding = False
                End Try
                _owner.View?.Resync()
            End Sub

            Protected Overrides Sub OnHandleCreated(e As EventArgs)
                KeepFocus(Sub() MyBase.OnHandleCreated(e))
            End Sub

            Protected Overrides Sub OnBindingContextChanged(e As EventArgs)
                KeepFocus(Sub() MyBase.OnBindingContextChanged(e))
            End Sub
        End Class

        Public Sub New()
            Inner = New HostGrid(Me)
            With Inner
                .Dock = DockStyle.Fill
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .RowHeadersVisible = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .AutoGenerateColumns = False
            End With
            Controls.Add(Inner)
            AddHandler Inner.CurrentCellChanged, Sub() If Not _rebinding Then View?.OnInnerCurrentCellChanged()
            AddHandler Inner.MouseUp, Sub(s, e) View?.OnInnerMouseUp(e)
            AddHandler Inner.ColumnWidthChanged, Sub(s, e) View?.OnInnerColumnWidthChanged(e.Column)
        End Sub

        Public ReadOnly Property ViewCollection As New List(Of BaseView)()

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                If value IsNot Nothing Then value.GridControl = Me
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                View?.LoadRows(True)
            End Set
        End Property

        Private ReadOnly Property View As GridView
            Get
                Return TryCast(_mainView, GridView)
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            View?.LoadRows(False)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class GridColumn
        Public Property Caption As String = String.Empty
        Public ReadOnly Property DisplayFormat As New FormatInfo()
        Public Property FieldName As String = String.Empty
        Public Property MaxWidth As Integer
        Public Property Name As String = String.Empty
        ''' <summary>
        ''' Visible and VisibleIndex are separate settings in this stub, whereas in DevExpress
        ''' setting one updates the other; here a column shows only when Visible is True and
        ''' VisibleIndex is zero or more.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    <Flags>
    Public Enum GridRowCellState
        [Default] = 0
        Focused = 1
        Selected = 2
    End Enum

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle
            Me.FocusedRowHandle = focusedRowHandle
        End Sub

        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer
    End Class

    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String = String.Empty
        Public Property GridControl As GridControl

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
    End Class

    Public Class GridOptionsDetail
        Public Property EnableMasterViewMode As Boolean = True
    End Class

    Public Class GridOptionsFind
        Public Property AlwaysVisible As Boolean
    End Class

    ''' <summary>
    ''' These options, like those in the option classes above, are only stored: nothing in this stub
    ''' reads them. The inner grid is always read-only, with no group panel, no row indicator and no
    ''' find panel, whereas DevExpress applies each option to the view.
    ''' </summary>
    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property EnableAppearanceEvenRow As Boolean
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowIndicator As Boolean = True
    End Class

    Public Class RowStyleEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, state As GridRowCellState, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.State = state
            Me.Appearance = appearance
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property State As GridRowCellState
        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, column As GridColumn, state As GridRowCellState, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.State = state
            Me.Appearance = appearance
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property State As GridRowCellState
        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class GridView
        Inherits BaseView

        Private Const InvalidRowHandle As Integer = Integer.MinValue
        Private _items As New List(Of Object)()
        Private _focused As Integer = InvalidRowHandle
        Private _syncing As Boolean

        Public ReadOnly Property Columns As New List(Of GridColumn)()
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsDetail As New GridOptionsDetail()
        Public ReadOnly Property OptionsFind As New GridOptionsFind()
        Public ReadOnly Property OptionsView As New GridOptionsView()

        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event MouseUp As MouseEventHandler
        Public Event RowStyle As EventHandler(Of RowStyleEventArgs)
        Public Event RowCellStyle As EventHandler(Of RowCellStyleEventArgs)

        Private ReadOnly Property Inner As DataGridView
            Get
                Return GridControl?.Inner
            End Get
        End Property

        Public Property FocusedRowHandle As Integer
            Get
                Return _focused
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value < _items.Count AndAlso value <> _focused Then SetFocus(value)
            End Set
        End Property

        Public Function GetRow(rowHandle As Integer) As Object
            Return If(rowHandle >= 0 AndAlso rowHandle < _items.Count, _items(rowHandle), Nothing)
        End Function

        Public Function GetFocusedRow() As Object
            Return GetRow(_focused)
        End Function

        Public Function IsRowSelected(rowHandle As Integer) As Boolean
            Dim dgv = Inner
            Return dgv IsNot Nothing AndAlso rowHandle >= 0 AndAlso rowHandle < dgv.Rows.Count AndAlso dgv.Rows(rowHandle).Selected
        End Function

        Public Sub RefreshData()
            LoadRows(False)
        End Sub

        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim dgv = Inner
            If dgv Is Nothing Then Return New GridHitInfo(False, False, InvalidRowHandle)
            Dim hit = dgv.HitTest(pt.X, pt.Y)
            Select Case hit.Type
                Case DataGridViewHitTestType.Cell
                    Return New GridHitInfo(True, True, hit.RowIndex)
                Case DataGridViewHitTestType.RowHeader
                    Return New GridHitInfo(True, False, hit.RowIndex)
                Case Else
                    Return New GridHitInfo(False, False, InvalidRowHandle)
            End Select
        End Function

        Private Function VisibleColumns() As List(Of GridColumn)
            Return Columns.Where(Function(c) c.Visible AndAlso c.VisibleIndex >= 0).OrderBy(Function(c) c.VisibleIndex).ToList()
        End Function

        Private Sub SyncColumns(dgv As DataGridView)
            Dim wanted = VisibleColumns()
            If wanted.SequenceEqual(dgv.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) DirectCast(c.Tag, GridColumn))) Then Return
            dgv.Rows.Clear()
            dgv.Columns.Clear()
            For Each col In wanted
                ' Every column is made NotSortable, so clicking a header never sorts the rows
                ' here, unlike the DevExpress grid, which sorts on a header click by default.
                Dim dc As New DataGridViewTextBoxColumn() With {
                    .Name = col.Name, .HeaderText = col.Caption, .Tag = col,
                    .SortMode = DataGridViewColumnSortMode.NotSortable, .ReadOnly = True}
                dc.Width = If(col.MaxWidth > 0, Math.Min(col.Width, col.MaxWidth), col.Width)
                dgv.Columns.Add(dc)
            Next
        End Sub

        Friend Sub LoadRows(newSource As Boolean)
            Dim dgv = Inner
            If dgv Is Nothing Then Return
            Dim prev = _focused
            _syncing = True
            Try
                SyncColumns(dgv)
                ' Only a source that is itself IEnumerable supplies rows here. A DataTable
                ' implements IListSource but not IEnumerable, so it loads no rows in this stub,
                ' while the DevExpress GridControl binds it through its list.
                Dim source = TryCast(GridControl.DataSource, IEnumerable)
                _items = If(source Is Nothing, New List(Of Object)(), source.Cast(Of Object)().ToList())
                dgv.Rows.Clear()
                Dim cols = dgv.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) DirectCast(c.Tag, GridColumn)).ToList()
                If cols.Count > 0 Then
                    For Each item In _items
                        dgv.Rows.Add(cols.Select(Function(c) CObj(c.DisplayFormat.FormatField(item, c.FieldName))).ToArray())
                    Next
                End If
                If _items.Count = 0 Then
                    _focused = InvalidRowHandle
                ElseIf newSource OrElse prev < 0 Then
                    _focused = 0
                Else
                    _focused = Math.Min(prev, _items.Count - 1)
                End If
            Finally
                _syncing = False
            End Try
            Resync()
            If _focused <> prev OrElse (newSource AndAlso _focused >= 0) Then
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(prev, _focused))
            End If
        End Sub

        Private Sub SetFocus(handle As Integer)
            Dim prev = _focused
            _focused = handle
            Resync()
            RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(prev, handle))
        End Sub

        Friend Sub Resync()
            Dim dgv = Inner
            If dgv Is Nothing Then Return
            _syncing = True
            Try
                SyncSelection(dgv)
            Finally
                _syncing = False
            End Try
            For i = 0 To dgv.Rows.Count - 1
                ApplyStyle(dgv, i)
            Next
        End Sub

        Private Sub SyncSelection(dgv As DataGridView)
            If _focused >= 0 AndAlso _focused < dgv.Rows.Count Then
                Try
                    dgv.CurrentCell = dgv.Rows(_focused).Cells(0)
                Catch ex As ArgumentOutOfRangeException
                    ' Mono's DataGridView throws here while it has no room to show any row.
                End Try
                dgv.ClearSelection()
                dgv.Rows(_focused).Selected = True
            Else
                dgv.CurrentCell = Nothing
                dgv.ClearSelection()
            End If
        End Sub

        Private Sub ApplyStyle(dgv As DataGridView, rowIndex As Integer)
            Dim state As GridRowCellState = GridRowCellState.Default
            If rowIndex = _focused Then state = state Or GridRowCellState.Focused
            If dgv.Rows(rowIndex).Selected Then state = state Or GridRowCellState.Selected
            Dim rowAppearance As New AppearanceObject()
            RaiseEvent RowStyle(Me, New RowStyleEventArgs(rowIndex, state, rowAppearance))
            For Each cell As DataGridViewCell In dgv.Rows(rowIndex).Cells
                Dim cellAppearance As New AppearanceObject()
                RaiseEvent RowCellStyle(Me, New RowCellStyleEventArgs(rowIndex, DirectCast(dgv.Columns(cell.ColumnIndex).Tag, GridColumn), state, cellAppearance))
                Dim fore = cellAppearance.GetForeColor(True)
                Dim back = cellAppearance.GetBackColor(True)
                Dim font = cellAppearance.GetFont(rowAppearance.GetFont(dgv.Font, True), True)
                cell.Style.ForeColor = If(fore.IsEmpty, rowAppearance.GetForeColor(True), fore)
                cell.Style.BackColor = If(back.IsEmpty, rowAppearance.GetBackColor(True), back)
                cell.Style.Font = If(font Is dgv.Font, Nothing, font)
            Next
        End Sub

        Friend Sub OnInnerCurrentCellChanged()
            If _syncing Then Return
            Dim cell = Inner.CurrentCell
            If cell IsNot Nothing AndAlso cell.RowIndex <> _focused Then SetFocus(cell.RowIndex)
        End Sub

        Friend Sub OnInnerMouseUp(e As MouseEventArgs)
            RaiseEvent MouseUp(Me, e)
        End Sub

        Friend Sub OnInnerColumnWidthChanged(column As DataGridViewColumn)
            Dim col = TryCast(column.Tag, GridColumn)
            If col Is Nothing Then Return
            If col.MaxWidth > 0 AndAlso column.Width > col.MaxWidth Then column.Width = col.MaxWidth
            col.Width = column.Width
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        Friend Sub New(inRow As Boolean, inRowCell As Boolean, rowHandle As Integer)
            Me.InRow = inRow
            Me.InRowCell = inRowCell
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property InRow As Boolean
        Public ReadOnly Property InRowCell As Boolean
        Public ReadOnly Property RowHandle As Integer
    End Class

End Namespace

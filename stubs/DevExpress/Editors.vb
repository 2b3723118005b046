' Stand-in for DevExpress: DevExpress.XtraEditors and DevExpress.XtraTab, thin layers over Windows Forms controls, written for this project (see README).

Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
    End Enum

    Public Enum PictureSizeMode
        Clip = 0
        Stretch = 1
        Zoom = 2
        Squeeze = 3
    End Enum

    Public Enum ButtonPredefines
        Glyph = 0
        Combo = 1
        Ellipsis = 2
    End Enum

    Public Class EditorButtonImageOptions
        Inherits ImageOptions
    End Class

    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Sub New(kind As ButtonPredefines, caption As String, width As Integer, enabled As Boolean, visible As Boolean, isLeft As Boolean, imageOptions As EditorButtonImageOptions)
            Me.Kind = kind
            Me.Caption = caption
            Me.Width = width
            Me.Enabled = enabled
            Me.Visible = visible
            Me.IsLeft = isLeft
            Me.ImageOptions = imageOptions
        End Sub

        Public Property Kind As ButtonPredefines
        Public Property Caption As String = String.Empty
        Public Property Width As Integer = -1
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property IsLeft As Boolean
        Public Property ImageOptions As EditorButtonImageOptions

        Friend Function DisplayText() As String
            If Not String.IsNullOrEmpty(Caption) Then Return Caption
            Return If(Kind = ButtonPredefines.Combo, "▼", "...")
        End Function
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    Public Delegate Sub ButtonPressedEventHandler(sender As Object, e As ButtonPressedEventArgs)

    Public Class RadioGroupItem
        Public Sub New(value As Object, description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public Property Value As Object
        Public Property Description As String
    End Class

    ''' <summary>A list that tells its owner when it changes.</summary>
    Public Class NotifyingCollection(Of T)
        Inherits Collection(Of T)

        Friend Event Changed As EventHandler

        Public Sub AddRange(items As T())
            For Each i In items
                Add(i)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>An editor's settings; its editor re-applies them on each change (after EndInit when inside BeginInit/EndInit).</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private _initCount As Integer
        Private _readOnly As Boolean
        Private _borderStyle As BorderStyles

        Friend Event Changed As EventHandler

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) OnChanged()
        End Sub

        Public Property Name As String
        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value : OnChanged()
            End Set
        End Property

        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value : OnChanged()
            End Set
        End Property

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Protected Sub OnChanged()
            If _initCount = 0 Then RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initCount = Math.Max(0, _initCount - 1)
            OnChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private _nullValuePrompt As String = String.Empty

        Public Property NullValuePrompt As String
            Get
                Return _nullValuePrompt
            End Get
            Set(value As String)
                _nullValuePrompt = If(value, String.Empty) : OnChanged()
            End Set
        End Property

        ''' <summary>
        ''' This flag is stored but never read in this stub: TextEdit shows the prompt whenever the
        ''' box is empty and not focused. In DevExpress the prompt shows for an empty string only
        ''' when this is True.
        ''' </summary>
        Public Property NullValuePromptShowForEmptyValue As Boolean
        ''' <summary>
        ''' The mask is kept but never applied, so any text can be typed; DevExpress editors limit
        ''' input to the edit mask.
        ''' </summary>
        Public Property EditMask As String
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public Sub New()
            AddHandler Buttons.Changed, Sub(s, e) OnChanged()
        End Sub

        Public ReadOnly Property Buttons As New NotifyingCollection(Of EditorButton)
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit

        Private _scrollBars As ScrollBars = ScrollBars.Vertical
        Private _wordWrap As Boolean = True

        Public Property ScrollBars As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(value As ScrollBars)
                _scrollBars = value : OnChanged()
            End Set
        End Property

        Public Property WordWrap As Boolean
            Get
                Return _wordWrap
            End Get
            Set(value As Boolean)
                _wordWrap = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit

        Private _minValue As Decimal
        Private _maxValue As Decimal
        Private _increment As Decimal = 1D
        Private _isFloatValue As Boolean = True

        Public Property MinValue As Decimal
            Get
                Return _minValue
            End Get
            Set(value As Decimal)
                _minValue = value : OnChanged()
            End Set
        End Property

        Public Property MaxValue As Decimal
            Get
                Return _maxValue
            End Get
            Set(value As Decimal)
                _maxValue = value : OnChanged()
            End Set
        End Property

        Public Property Increment As Decimal
            Get
                Return _increment
            End Get
            Set(value As Decimal)
                _increment = value : OnChanged()
            End Set
        End Property

        Public Property IsFloatValue As Boolean
            Get
                Return _isFloatValue
            End Get
            Set(value As Boolean)
                _isFloatValue = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = String.Empty

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, String.Empty) : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Private _columns As Integer

        Public Sub New()
            AddHandler Items.Changed, Sub(s, e) OnChanged()
        End Sub

        Public ReadOnly Property Items As New NotifyingCollection(Of RadioGroupItem)

        Public Property Columns As Integer
            Get
                Return _columns
            End Get
            Set(value As Integer)
                _columns = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Private _nullText As String = String.Empty
        Private _sizeMode As PictureSizeMode = PictureSizeMode.Clip

        Public Property NullText As String
            Get
                Return _nullText
            End Get
            Set(value As String)
                _nullText = If(value, String.Empty) : OnChanged()
            End Set
        End Property

        Public Property SizeMode As PictureSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As PictureSizeMode)
                _sizeMode = value : OnChanged()
            End Set
        End Property

        ''' <summary>
        ''' This flag is stored but no context menu is ever shown in this stub; in DevExpress, when
        ''' it is True, right-clicking a PictureEdit opens a menu of image commands such as cut,
        ''' copy, paste, load and save.
        ''' </summary>
        Public Property ShowMenu As Boolean = True
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Private _minimum As Integer
        Private _maximum As Integer = 100

        Public Property Minimum As Integer
            Get
                Return _minimum
            End Get
            Set(value As Integer)
                _minimum = value : OnChanged()
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return _maximum
            End Get
            Set(value As Integer)
                _maximum = value : OnChanged()
            End Set
        End Property

        Public Property PercentView As Boolean
        Public Property ShowTitle As Boolean
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default] = 0
        None = 1
        Horizontal = 2
        Vertical = 3
    End Enum

    Public Enum SplitFixedPanel
        None = 0
        Panel1 = 1
        Panel2 = 2
    End Enum

    Public Class WindowsFormsSettings
        ''' <summary>
        ''' Only XtraForm reads this font, and only in its constructor, so setting it later changes
        ''' no open form, and no other control in this stub uses it; in DevExpress it is the default
        ''' font for its controls in general.
        ''' </summary>
        Public Shared Property DefaultFont As Font
        Public Shared Property CompactUIMode As DefaultBoolean

        ''' <summary>
        ''' This does nothing in this stub, so the process's DPI awareness stays as the manifest or
        ''' runtime sets it; in DevExpress this call makes the application DPI-aware.
        ''' </summary>
        Public Shared Sub SetDPIAware()
        End Sub
    End Class

    ''' <summary>A Form; it also lets its bar managers see command keys first (their item shortcuts).</summary>
    Public Class XtraForm
        Inherits Form

        Friend ReadOnly ShortcutHandlers As New List(Of Func(Of Keys, Boolean))

        Public Sub New()
            If WindowsFormsSettings.DefaultFont IsNot Nothing Then Font = WindowsFormsSettings.DefaultFont
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            For Each handler In ShortcutHandlers.ToArray()
                If handler(keyData) Then Return True
            Next
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class

    Public Class XtraMessageBox
        ''' <summary>
        ''' Both overloads hand straight to the standard Windows Forms MessageBox, so the dialog has
        ''' the system look; DevExpress instead shows its own skinned message form.
        ''' </summary>
        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton)
        End Function
    End Class

    Friend Module AppearanceHelper
        ''' <summary>Puts an appearance's flagged colours and font on a control (unflagged ones fall back to the parent's).</summary>
        Friend Sub ApplyTo(a As AppearanceObject, c As Control, Optional includeBackColor As Boolean = True)
            c.ForeColor = a.GetForeColor()
            If includeBackColor Then c.BackColor = a.GetBackColor()
            c.Font = a.GetFont(Nothing)
        End Sub

        Friend Function ToPanelBorder(b As BorderStyles) As BorderStyle
            Return If(b = BorderStyles.NoBorder, BorderStyle.None, BorderStyle.FixedSingle)
        End Function
    End Module

    ''' <summary>A single-line text box (inner TextBox) with a grey prompt shown while it is empty.</summary>
    Public Class TextEdit
        Inherits Panel

        Protected ReadOnly Box As TextBox
        Private ReadOnly _prompt As Label
        Private ReadOnly _properties As RepositoryItemTextEdit

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            _properties = CreateProperties()
            Box = New TextBox With {.Dock = DockStyle.Fill}
            _prompt = New Label With {.ForeColor = SystemColors.GrayText, .BackColor = SystemColors.Window, .AutoSize = False, .Visible = False}
            Controls.Add(Box)
            Controls.Add(_prompt)
            _prompt.BringToFront()
            AddHandler Box.TextChanged, Sub(s, e)
                                            OnTextChanged(e)
                                            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
                                            UpdatePrompt()
                                        End Sub
            AddHandler Box.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler Box.GotFocus, Sub(s, e) UpdatePrompt()
            AddHandler Box.LostFocus, Sub(s, e) UpdatePrompt()
            AddHandler Box.SizeChanged, Sub(s, e) UpdatePrompt()
            AddHandler _prompt.Click, Sub(s, e) Box.Focus()
            AddHandler _properties.Changed, Sub(s, e) ApplyProperties()
            Size = New Size(100, 24)
            ApplyProperties()
        End Sub

        Protected Overridable Function CreateProperties() As RepositoryItemTextEdit
            Return New RepositoryItemTextEdit()
        End Function

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _properties
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return If(Box Is Nothing, MyBase.Text, Box.Text)
            End Get
            Set(value As String)
                If Box Is Nothing Then MyBase.Text = value Else Box.Text = value
            End Set
        End Property

        Public Shadows Function Focus() As Boolean
            Return Box.Focus()
        End Function

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Box.Focus()
        End Sub

        Protected Overridable Sub ApplyProperties()
            Box.ReadOnly = _properties.ReadOnly
            AppearanceHelper.ApplyTo(_properties.Appearance, Box, False)
            If _properties.Appearance.Options.UseBackColor Then Box.BackColor = _properties.Appearance.BackColor
            _prompt.Text = _properties.NullValuePrompt
            _prompt.Font = Box.Font
            UpdatePrompt()
        End Sub

        Protected Sub PromptToFront()
            _prompt.BringToFront()
            UpdatePrompt()
        End Sub

        Private Sub UpdatePrompt()
            _prompt.Bounds = New Rectangle(Box.Left + 3, Box.Top + 3, Math.Max(0, Box.Width - 6), Math.Max(0, Box.Height - 6))
            _prompt.Visible = _prompt.Text.Length > 0 AndAlso Box.TextLength = 0 AndAlso Not Box.Focused
        End Sub
    End Class

    ''' <summary>A TextEdit with a push button per Properties.Buttons entry; a click raises ButtonClick.</summary>
    Public Class ButtonEdit
        Inherits TextEdit

        Private ReadOnly _buttons As New List(Of Button)

        Public Event ButtonClick As ButtonPressedEventHandler

        Protected Overrides Function CreateProperties() As RepositoryItemTextEdit
            Return New RepositoryItemButtonEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

        Protected Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If _buttons Is Nothing Then Return
            For Each b In _buttons
                Controls.Remove(b)
                b.Dispose()
            Next
            _buttons.Clear()
            For Each eb In Properties.Buttons
                If Not eb.Visible Then Continue For
                Dim captured As EditorButton = eb
                Dim b As New Button With {.Text = eb.DisplayText(), .Enabled = eb.Enabled, .Dock = If(eb.IsLeft, DockStyle.Left, DockStyle.Right), .Tag = eb}
                b.Width = If(eb.Width > 0, eb.Width, TextRenderer.MeasureText(b.Text, b.Font).Width + 16)
                AddHandler b.Click, Sub(s, e) OnButtonClick(New ButtonPressedEventArgs(captured))
                ' Mono draws no caption on a button lower than its font needs, as this one is once scaled.
                AddHandler b.Paint, Sub(s, e) If b.ClientSize.Height < b.Font.Height + 8 Then TextRenderer.DrawText(e.Graphics, b.Text, b.Font, b.ClientRectangle, b.ForeColor)
                _buttons.Add(b)
                Controls.Add(b)
            Next
            Box.BringToFront()
            PromptToFront()
        End Sub

        Protected Overridable Sub OnButtonClick(e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(Me, e)
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Box.Multiline = True
            Box.AcceptsReturn = True
            ApplyProperties()
        End Sub

        Protected Overrides Function CreateProperties() As RepositoryItemTextEdit
            Return New RepositoryItemMemoEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Protected Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Not Box.Multiline Then Return
            Box.ScrollBars = Properties.ScrollBars
            Box.WordWrap = Properties.WordWrap
        End Sub

        Public Property SelectionStart As Integer
            Get
                Return Box.SelectionStart
            End Get
            Set(value As Integer)
                Box.SelectionStart = value
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Return Box.SelectionLength
            End Get
            Set(value As Integer)
                Box.SelectionLength = value
            End Set
        End Property

        Public Sub ScrollToCaret()
            Box.ScrollToCaret()
        End Sub
    End Class

    ''' <summary>A NumericUpDown; Value/EditValue are Decimal, limited by Properties.MinValue/MaxValue.</summary>
    Public Class SpinEdit
        Inherits Panel

        Private ReadOnly _spin As New NumericUpDown With {.Dock = DockStyle.Fill}
        Private _value As Decimal

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Properties = New RepositoryItemSpinEdit()
            Controls.Add(_spin)
            Size = New Size(100, 24)
            AddHandler Properties.Changed, Sub(s, e) ApplyProperties()
            AddHandler _spin.ValueChanged, Sub(s, e)
                                               If _spin.Value = _value Then Return
                                               _value = _spin.Value
                                               RaiseEvent EditValueChanged(Me, EventArgs.Empty)
                                           End Sub
            ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemSpinEdit

        ''' <summary>A number typed into the box is taken in, clamped to the range, when Value is read.</summary>
        Public Property Value As Decimal
            Get
                Dim typed As Decimal
                If Not Properties.IsInitializing AndAlso Decimal.TryParse(_spin.Text, typed) AndAlso typed <> _value Then Me.Value = typed
                Return _value
            End Get
            Set(v As Decimal)
                _value = v
                If Not Properties.IsInitializing Then ApplyProperties()
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                Value = If(v Is Nothing, 0D, Convert.ToDecimal(v))
            End Set
        End Property

        Private Sub ApplyProperties()
            Dim hasRange As Boolean = Properties.MaxValue > Properties.MinValue
            Dim min As Decimal = If(hasRange, Properties.MinValue, Decimal.MinValue)
            Dim max As Decimal = If(hasRange, Properties.MaxValue, Decimal.MaxValue)
            Dim oldValue As Decimal = _value
            _spin.DecimalPlaces = If(Properties.IsFloatValue, 2, 0)
            _spin.Increment = Properties.Increment
            _spin.ReadOnly = Properties.ReadOnly
            _spin.Minimum = Math.Min(min, _spin.Minimum)
            _spin.Maximum = Math.Max(max, _spin.Maximum)
            Dim v As Decimal = Math.Max(min, Math.Min(max, _value))
            If Not Properties.IsFloatValue Then v = Math.Round(v)
            _value = v
            _spin.Value = v
            _spin.Minimum = min
            _spin.Maximum = max
            If v <> oldValue Then RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A CheckBox whose text is Properties.Caption.</summary>
    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemCheckEdit()
            AddHandler Properties.Changed, Sub(s, e)
                                               Text = Properties.Caption
                                               AppearanceHelper.ApplyTo(Properties.Appearance, Me)
                                           End Sub
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If Properties IsNot Nothing AndAlso Properties.IsInitializing Then Return
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class

    ''' <summary>One RadioButton per Properties.Items entry, laid out in Properties.Columns columns.</summary>
    Public Class RadioGroup
        Inherits Panel

        Private ReadOnly _radios As New List(Of RadioButton)
        Private _selectedIndex As Integer = -1

        Public Event SelectedIndexChanged As EventHandler

        Public Sub New()
            Properties = New RepositoryItemRadioGroup()
            AddHandler Properties.Changed, Sub(s, e) Rebuild()
            Rebuild()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemRadioGroup

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse (_radios.Count > 0 AndAlso value >= _radios.Count) Then value = -1
                If value = _selectedIndex Then Return
                _selectedIndex = value
                For i = 0 To _radios.Count - 1
                    _radios(i).Checked = (i = value)
                Next
                If Not Properties.IsInitializing Then RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub Rebuild()
            MyBase.BorderStyle = AppearanceHelper.ToPanelBorder(Properties.BorderStyle)
            If _radios.Count = Properties.Items.Count AndAlso _radios.Select(Function(r) r.Tag).SequenceEqual(Properties.Items) Then
                LayoutRadios()
                Return
            End If
            For Each r In _radios
                Controls.Remove(r)
                r.Dispose()
            Next
            _radios.Clear()
            For i = 0 To Properties.Items.Count - 1
                Dim index As Integer = i
                Dim r As New RadioButton With {.Text = Properties.Items(i).Description, .Tag = Properties.Items(i), .Checked = (i = _selectedIndex), .AutoSize = False}
                AddHandler r.CheckedChanged, Sub(s, e)
                                                 If r.Checked Then SelectedIndex = index
                                             End Sub
                _radios.Add(r)
                Controls.Add(r)
            Next
            LayoutRadios()
        End Sub

        Private Sub LayoutRadios()
            If _radios.Count = 0 Then Return
            Dim cols As Integer = If(Properties.Columns > 0, Properties.Columns, _radios.Count)
            Dim rows As Integer = CInt(Math.Ceiling(_radios.Count / cols))
            Dim area As Rectangle = DisplayRectangle
            Dim w As Integer = area.Width \ cols
            Dim h As Integer = area.Height \ rows
            For i = 0 To _radios.Count - 1
                _radios(i).Bounds = New Rectangle(area.X + (i Mod cols) * w, area.Y + (i \ cols) * h, w, h)
            Next
        End Sub

        Protected Overrides Sub OnResize(eventargs As EventArgs)
            MyBase.OnResize(eventargs)
            LayoutRadios()
        End Sub
    End Class

    ''' <summary>A PictureBox that draws Properties.NullText while it has no image; Zoom and Squeeze keep the aspect.</summary>
    Public Class PictureEdit
        Inherits PictureBox

        Public Sub New()
            Properties = New RepositoryItemPictureEdit()
            AddHandler Properties.Changed, Sub(s, e) ApplyProperties()
            ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemPictureEdit
        Public Property SvgImage As Svg.SvgImage

        Public Shadows Property Image As Image
            Get
                Return MyBase.Image
            End Get
            Set(value As Image)
                MyBase.Image = value
                ApplySizeMode()
                Invalidate()
            End Set
        End Property

        Private Sub ApplyProperties()
            MyBase.BorderStyle = If(Properties.BorderStyle = BorderStyles.NoBorder, BorderStyle.None, BorderStyle.FixedSingle)
            If Properties.Appearance.Options.UseBackColor Then BackColor = Properties.Appearance.BackColor Else BackColor = Color.Empty
            ApplySizeMode()
            Invalidate()
        End Sub

        Private Sub ApplySizeMode()
            Select Case Properties.SizeMode
                Case PictureSizeMode.Zoom
                    SizeMode = PictureBoxSizeMode.Zoom
                Case PictureSizeMode.Stretch
                    SizeMode = PictureBoxSizeMode.StretchImage
                Case PictureSizeMode.Squeeze
                    Dim img As Image = MyBase.Image
                    Dim larger As Boolean = img IsNot Nothing AndAlso (img.Width > ClientSize.Width OrElse img.Height > ClientSize.Height)
                    SizeMode = If(larger, PictureBoxSizeMode.Zoom, PictureBoxSizeMode.CenterImage)
                Case Else
                    SizeMode = PictureBoxSizeMode.Normal
            End Select
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            ApplySizeMode()
        End Sub

        Protected Overrides Sub OnPaint(pe As PaintEventArgs)
            MyBase.OnPaint(pe)
            If MyBase.Image Is Nothing AndAlso Properties.NullText.Length > 0 Then
                TextRenderer.DrawText(pe.Graphics, Properties.NullText, Font, ClientRectangle, SystemColors.GrayText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
            End If
        End Sub
    End Class

    ''' <summary>A Label; Appearance (Use* flags) gives its colours, font and alignment; AutoSizeMode sizes it.</summary>
    Public Class LabelControl
        Inherits Label

        Private _autoSizeMode As LabelAutoSizeMode = LabelAutoSizeMode.Default

        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, Sub(s, e) ApplyAppearance()
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                AutoSize = (value = LabelAutoSizeMode.Default OrElse value = LabelAutoSizeMode.Horizontal)
                FitHeight()
            End Set
        End Property

        Private Sub ApplyAppearance()
            AppearanceHelper.ApplyTo(Appearance, Me)
            If Not Appearance.Options.UseTextOptions Then
                TextAlign = ContentAlignment.TopLeft
                Return
            End If
            Dim col As Integer = If(Appearance.TextOptions.HAlignment = HorzAlignment.Center, 1, If(Appearance.TextOptions.HAlignment = HorzAlignment.Far, 2, 0))
            Dim row As Integer = If(Appearance.TextOptions.VAlignment = VertAlignment.Center, 1, If(Appearance.TextOptions.VAlignment = VertAlignment.Bottom, 2, 0))
            TextAlign = CType(1 << (row * 4 + col), ContentAlignment)
            FitHeight()
        End Sub

        Private Sub FitHeight()
            If _autoSizeMode = LabelAutoSizeMode.Vertical AndAlso Width > 0 Then Height = GetPreferredSize(New Size(Width, 0)).Height
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitHeight()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            FitHeight()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            FitHeight()
        End Sub
    End Class

    ''' <summary>A Button; Appearance gives its font and colours; ImageOptions (SVG glyph) are kept without effect.</summary>
    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) AppearanceHelper.ApplyTo(Appearance, Me, False)
        End Sub

        Public Shadows ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property ImageOptions As New ImageOptions()
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles

        Public Sub New()
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                MyBase.BorderStyle = AppearanceHelper.ToPanelBorder(value)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A bordered panel with a caption bar showing Text in AppearanceCaption's font and colour.</summary>
    Public Class GroupControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
            AddHandler AppearanceCaption.Changed, Sub(s, e)
                                                      PerformLayout()
                                                      Invalidate()
                                                  End Sub
        End Sub

        Public ReadOnly Property AppearanceCaption As New AppearanceObject()

        Private ReadOnly Property CaptionFont As Font
            Get
                Return AppearanceCaption.GetFont(Font)
            End Get
        End Property

        Private ReadOnly Property CaptionHeight As Integer
            Get
                Return CaptionFont.Height + 8
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim r As Rectangle = MyBase.DisplayRectangle
                Return New Rectangle(r.X + 1, r.Y + CaptionHeight, Math.Max(0, r.Width - 2), Math.Max(0, r.Height - CaptionHeight - 1))
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim bar As New Rectangle(0, 0, Width - 1, CaptionHeight)
            Using b As New SolidBrush(ControlPaint.Light(SystemColors.ControlDark, 0.6F))
                e.Graphics.FillRectangle(b, bar)
            End Using
            Dim fore As Color = AppearanceCaption.GetForeColor()
            TextRenderer.DrawText(e.Graphics, Text, CaptionFont, New Rectangle(6, 0, Width - 12, CaptionHeight),
                                  If(fore.IsEmpty, ForeColor, fore), TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            PerformLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SplitGroupPanel
        Inherits Panel

        Private _minSize As Integer

        Public Property MinSize As Integer
            Get
                Return _minSize
            End Get
            Set(value As Integer)
                _minSize = value
                Parent?.PerformLayout()
            End Set
        End Property
    End Class

    ''' <summary>Two panels with a draggable splitter between them; Horizontal puts them side by side,
    ''' SplitterPosition is the size of the fixed panel (Panel1 unless FixedPanel is Panel2).</summary>
    Public Class SplitContainerControl
        Inherits Panel
        Implements ISupportInitialize

        Private Const SplitterWidth As Integer = 6
        Private _horizontal As Boolean = True
        Private _fixedPanel As SplitFixedPanel = SplitFixedPanel.Panel1
        Private _splitterPosition As Integer = 100
        Private _dragging As Boolean

        Public Sub New()
            Controls.Add(Panel1)
            Controls.Add(Panel2)
        End Sub

        Public ReadOnly Property Panel1 As New SplitGroupPanel()
        Public ReadOnly Property Panel2 As New SplitGroupPanel()

        Public Property Horizontal As Boolean
            Get
                Return _horizontal
            End Get
            Set(value As Boolean)
                _horizontal = value : PerformLayout()
            End Set
        End Property

        Public Property FixedPanel As SplitFixedPanel
            Get
                Return _fixedPanel
            End Get
            Set(value As SplitFixedPanel)
                _fixedPanel = value : PerformLayout()
            End Set
        End Property

        Public Property SplitterPosition As Integer
            Get
                Return _splitterPosition
            End Get
            Set(value As Integer)
                _splitterPosition = value : PerformLayout()
            End Set
        End Property

        Private ReadOnly Property Extent As Integer
            Get
                Return If(_horizontal, ClientSize.Width, ClientSize.Height) - SplitterWidth
            End Get
        End Property

        Private Function Panel1Size() As Integer
            Dim avail As Integer = Extent
            Dim p1 As Integer = If(_fixedPanel = SplitFixedPanel.Panel2, avail - _splitterPosition, _splitterPosition)
            p1 = Math.Min(Math.Max(p1, Panel1.MinSize), avail - Panel2.MinSize)
            Return Math.Max(0, Math.Min(p1, avail))
        End Function

        Private Function SplitterBounds() As Rectangle
            Dim p1 As Integer = Panel1Size()
            Return If(_horizontal, New Rectangle(p1, 0, SplitterWidth, ClientSize.Height), New Rectangle(0, p1, ClientSize.Width, SplitterWidth))
        End Function

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            ArrangePanels()
        End Sub

        Private Sub ArrangePanels()
            Dim p1 As Integer = Panel1Size()
            Dim p2 As Integer = Math.Max(0, Extent - p1)
            If _horizontal Then
                Panel1.Bounds = New Rectangle(0, 0, p1, ClientSize.Height)
                Panel2.Bounds = New Rectangle(p1 + SplitterWidth, 0, p2, ClientSize.Height)
            Else
                Panel1.Bounds = New Rectangle(0, 0, ClientSize.Width, p1)
                Panel2.Bounds = New Rectangle(0, p1 + SplitterWidth, ClientSize.Width, p2)
            End If
        End Sub

        Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
            MyBase.ScaleControl(factor, specified)
            Dim f As Single = If(_horizontal, factor.Width, factor.Height)
            _splitterPosition = CInt(Math.Round(_splitterPosition * f))
            Panel1.MinSize = CInt(Math.Round(Panel1.MinSize * f))
            Panel2.MinSize = CInt(Math.Round(Panel2.MinSize * f))
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            _dragging = e.Button = MouseButtons.Left AndAlso SplitterBounds().Contains(e.Location)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Cursor = If(_dragging OrElse SplitterBounds().Contains(e.Location), If(_horizontal, Cursors.VSplit, Cursors.HSplit), Cursors.Default)
            If Not _dragging Then Return
            Dim p1 As Integer = If(_horizontal, e.X, e.Y) - SplitterWidth \ 2
            SplitterPosition = If(_fixedPanel = SplitFixedPanel.Panel2, Extent - p1, p1)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _dragging Then
                _dragging = False
                _splitterPosition = If(_fixedPanel = SplitFixedPanel.Panel2, Extent - Panel1Size(), Panel1Size())
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Panel1.SuspendLayout()
            Panel2.SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ArrangePanels()
            Panel1.ResumeLayout(True)
            Panel2.ResumeLayout(True)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTab

    Public Class XtraTabPage
        Inherits TabPage

        Public ReadOnly Property ImageOptions As New ImageOptions()
    End Class

    ''' <summary>A TabControl; SelectedTabPage switches the visible page (a page set before it is added is selected once it is).</summary>
    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private _pendingPage As XtraTabPage

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing AndAlso Not TabPages.Contains(value) Then
                    _pendingPage = value
                Else
                    _pendingPage = Nothing
                    SelectedTab = value
                End If
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If _pendingPage IsNot Nothing AndAlso e.Control Is _pendingPage Then SelectedTabPage = _pendingPage
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _pendingPage IsNot Nothing Then SelectedTabPage = _pendingPage
        End Sub
    End Class

End Namespace

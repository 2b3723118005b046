' Stand-in for DevExpress: shared DevExpress.Utils appearance types, written for this project (see README).

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum VertAlignment
        [Default] = 0
        Top = 1
        Center = 2
        Bottom = 3
    End Enum

    Public Enum WordWrap
        [Default] = 0
        Wrap = 1
        NoWrap = 2
    End Enum

    Public Class AppearanceOptions
        Private ReadOnly _owner As AppearanceObject
        Private _useForeColor, _useBackColor, _useFont, _useTextOptions As Boolean

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value : _owner.RaiseChanged()
            End Set
        End Property

        Public Property UseBackColor As Boolean
            Get
                Return _useBackColor
            End Get
            Set(value As Boolean)
                _useBackColor = value : _owner.RaiseChanged()
            End Set
        End Property

        Public Property UseFont As Boolean
            Get
                Return _useFont
            End Get
            Set(value As Boolean)
                _useFont = value : _owner.RaiseChanged()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _useTextOptions
            End Get
            Set(value As Boolean)
                _useTextOptions = value : _owner.RaiseChanged()
            End Set
        End Property
    End Class

    Public Class TextOptions
        Private ReadOnly _owner As AppearanceObject
        Private _h As HorzAlignment
        Private _v As VertAlignment
        Private _wrap As WordWrap

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property HAlignment As HorzAlignment
            Get
                Return _h
            End Get
            Set(value As HorzAlignment)
                _h = value : _owner.RaiseChanged()
            End Set
        End Property

        Public Property VAlignment As VertAlignment
            Get
                Return _v
            End Get
            Set(value As VertAlignment)
                _v = value : _owner.RaiseChanged()
            End Set
        End Property

        Public Property WordWrap As WordWrap
            Get
                Return _wrap
            End Get
            Set(value As WordWrap)
                _wrap = value : _owner.RaiseChanged()
            End Set
        End Property
    End Class

    ''' <summary>Colours and font a control shows; a value counts when its Options.Use* flag is True.</summary>
    Public Class AppearanceObject
        Private _foreColor As Color = Color.Empty
        Private _backColor As Color = Color.Empty
        Private _font As Font
        Private _fontStyleDelta As FontStyle = FontStyle.Regular

        Public Event Changed As EventHandler

        Public Sub New()
            Options = New AppearanceOptions(Me)
            TextOptions = New TextOptions(Me)
        End Sub

        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                ' Setting ForeColor, BackColor or Font here leaves the matching Options.Use* flag
                ' as it was, unlike DevExpress, where assigning one of these properties turns its
                ' flag on. Get* then returns Color.Empty or the base font unless that flag was
                ' also set or setCounts is True.
                _foreColor = value : RaiseChanged()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value : RaiseChanged()
            End Set
        End Property

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value : RaiseChanged()
            End Set
        End Property

        Public Property FontStyleDelta As FontStyle
            Get
                Return _fontStyleDelta
            End Get
            Set(value As FontStyle)
                _fontStyleDelta = value : RaiseChanged()
            End Set
        End Property

        ''' <summary>The colour to show: set and flagged (or, in style events, just set), else Color.Empty.</summary>
        Public Function GetForeColor(Optional setCounts As Boolean = False) As Color
            Return If(Options.UseForeColor OrElse (setCounts AndAlso Not _foreColor.IsEmpty), _foreColor, Color.Empty)
        End Function

        Public Function GetBackColor(Optional setCounts As Boolean = False) As Color
            Return If(Options.UseBackColor OrElse (setCounts AndAlso Not _backColor.IsEmpty), _backColor, Color.Empty)
        End Function

        ''' <summary>The font to show on top of baseFont: Font when UseFont (or set in style events), plus FontStyleDelta.</summary>
        Public Function GetFont(baseFont As Font, Optional setCounts As Boolean = False) As Font
            Dim f As Font = If(_font IsNot Nothing AndAlso (Options.UseFont OrElse setCounts), _font, baseFont)
            If f IsNot Nothing AndAlso _fontStyleDelta <> FontStyle.Regular AndAlso (f.Style And _fontStyleDelta) <> _fontStyleDelta Then
                Return New Font(f, f.Style Or _fontStyleDelta)
            End If
            Return f
        End Function

        Friend Sub RaiseChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

' Stand-in for DevExpress: DevExpress.Utils tool tips and image options, DevExpress.Skins and DevExpress.LookAndFeel, written for this project (see README).

Imports System.Collections.ObjectModel

Namespace DevExpress.Utils

    Public Enum SvgImageColorizationMode
        [Default] = 0
        None = 1
        Full = 2
        CommonPalette = 3
    End Enum

    ''' <summary>SVG glyph settings; the stand-in draws no glyphs, so these are kept without effect.</summary>
    Public Class ImageOptions
        Public Property SvgImage As Svg.SvgImage
        Public Property SvgImageSize As Size
        Public Property SvgImageColorizationMode As SvgImageColorizationMode
        Public Property ImageToTextIndent As Integer = -1
    End Class

    Public Class ToolTipItem
        Public Property Text As String = String.Empty
    End Class

    ''' <summary>Its items' text, one per line, is the tool tip shown.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New Collection(Of ToolTipItem)

        Friend Function GetText() As String
            Return String.Join(Environment.NewLine, Items.Select(Function(i) i.Text).Where(Function(t) Not String.IsNullOrEmpty(t)))
        End Function
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Public Class UserLookAndFeel
        Public Shared ReadOnly Property [Default] As New UserLookAndFeel()

        Public ReadOnly Property SkinName As String = "DevExpress Style"

        Public Sub SetSkinStyle(skinName As String)
            _SkinName = skinName
        End Sub
    End Class

End Namespace

Namespace DevExpress.Skins

    Public Class SkinManager
        Public Shared Sub EnableFormSkins()
        End Sub

        Public Shared Sub EnableMdiFormSkins()
        End Sub
    End Class

    Public NotInheritable Class CommonColors
        Public Const Control As String = "Control"
        Public Const DisabledText As String = "DisabledText"
    End Class

    ''' <summary>A skin's colours are the matching system colours.</summary>
    Public Class SkinColors
        Public Function GetColor(name As String) As Color
            Select Case name
                Case CommonColors.Control : Return SystemColors.Control
                Case CommonColors.DisabledText : Return SystemColors.GrayText
                Case Else : Return Color.Empty
            End Select
        End Function
    End Class

    Public Class Skin
        Public ReadOnly Property Colors As New SkinColors()
    End Class

    Public Class CommonSkins
        Public Shared Function GetSkin(provider As LookAndFeel.UserLookAndFeel) As Skin
            Return New Skin()
        End Function
    End Class

End Namespace

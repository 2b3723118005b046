' Stand-in for DevExpress: DevExpress.Utils.Svg.SvgImage, written for this project (see README).

Namespace DevExpress.Utils.Svg

    ''' <summary>Holds the SVG text it was made from; the stand-in draws no SVG.</summary>
    Public Class SvgImage
        Public ReadOnly Property SvgText As String

        Public Sub New(svgText As String)
            Me.SvgText = If(svgText, String.Empty)
        End Sub
    End Class

End Namespace

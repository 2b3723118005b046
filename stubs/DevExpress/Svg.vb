' Stand-in for DevExpress: DevExpress.Utils.Svg.SvgImage, written for this project (see README).
Imports System.IO
Imports System.Text

Namespace DevExpress.Utils.Svg

    ''' <summary>Holds the SVG text it was made from; the stand-in draws no SVG.</summary>
    Public Class SvgImage
        Public ReadOnly Property SvgText As String

        Public Sub New(svgText As String)
            Me.SvgText = If(svgText, String.Empty)
        End Sub

        Public Sub New(stream As Stream)
            Using reader As New StreamReader(stream, Encoding.UTF8)
                SvgText = reader.ReadToEnd()
            End Using
        End Sub
    End Class

End Namespace

Imports DevExpress.Utils.Svg

Namespace Utils

    ''' <summary>
    ''' 画面で使う SVG アイコンの一覧。アイコンの図柄は手元に無いため、どれも同じ空の 16x16 SVG を
    ''' 仮に持つ（図柄が揃ったら各メンバーの SVG 文字列を差し替える）。
    ''' </summary>
    Public NotInheritable Class SvgIconCatalog

        Private Sub New()
        End Sub

        Private Const BlankSvg As String =
            "<svg xmlns=""http://www.w3.org/2000/svg"" width=""16"" height=""16"" viewBox=""0 0 16 16""></svg>"

        Public Shared ReadOnly PlayBlue As New SvgImage(BlankSvg)
        Public Shared ReadOnly StopDanger As New SvgImage(BlankSvg)
        Public Shared ReadOnly SaveTeal As New SvgImage(BlankSvg)
        Public Shared ReadOnly FolderOpen As New SvgImage(BlankSvg)
        Public Shared ReadOnly SettingsGear As New SvgImage(BlankSvg)
        Public Shared ReadOnly ClearReset As New SvgImage(BlankSvg)
        Public Shared ReadOnly ExitApp As New SvgImage(BlankSvg)
        Public Shared ReadOnly Copy As New SvgImage(BlankSvg)
        Public Shared ReadOnly CodeHtml As New SvgImage(BlankSvg)
        Public Shared ReadOnly GlobeBlue As New SvgImage(BlankSvg)
        Public Shared ReadOnly TrashDanger As New SvgImage(BlankSvg)
        Public Shared ReadOnly FileText As New SvgImage(BlankSvg)
        Public Shared ReadOnly ImageAssetIcon As New SvgImage(BlankSvg)
        Public Shared ReadOnly TableList As New SvgImage(BlankSvg)
        Public Shared ReadOnly ExpandAll As New SvgImage(BlankSvg)
        Public Shared ReadOnly CollapseAll As New SvgImage(BlankSvg)
        Public Shared ReadOnly ManualBook As New SvgImage(BlankSvg)
        Public Shared ReadOnly CheckUpdate As New SvgImage(BlankSvg)
        Public Shared ReadOnly GlobeNavy As New SvgImage(BlankSvg)
        Public Shared ReadOnly InfoNavy As New SvgImage(BlankSvg)
        Public Shared ReadOnly ExternalLink As New SvgImage(BlankSvg)
        Public Shared ReadOnly HeadingOutline As New SvgImage(BlankSvg)
        Public Shared ReadOnly AppEmblemBase As New SvgImage(BlankSvg)

    End Class

End Namespace

' Shows one page's stored raw HTML next to the joined run log, and lets either be copied to the
' clipboard. The constructor captures both texts into read-only fields, then fills each memo with
' that text or with a placeholder message. The copy buttons therefore act on the captured text,
' never on the placeholder shown in the memo. Each button is enabled only when its captured text
' is non-empty, and the copy helper checks that again before touching the clipboard.
Option Strict On
Option Explicit On

Imports DevExpress.Utils
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Public Class RawHtmlLogDialog

    Private ReadOnly _rawHtmlContent As String
    Private ReadOnly _logContent As String

    ''' <summary>
    ''' One shared font, used by every dialog instance for the target label and both group captions.
    ''' </summary>
    Private Shared ReadOnly CaptionBoldFont As New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)

    Public Sub New()
        ' Passes no page and no logs, so the dialog opens in its unselected state with both copy
        ' buttons disabled.
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal selectedPage As PageAsset, ByVal logs As IEnumerable(Of String))
        InitializeComponent()

        Dim appIcon As Icon = AppBranding.GetApplicationIcon()
        If appIcon IsNot Nothing Then
            Me.Icon = appIcon
        End If

        Me.Text = "生HTML・実行ログ - 公開サイト丸ごと救出・引っ越し素材ツール"

        ApplyColorTheme()
        ApplySvgIcons()

        ' A virtual directory entry is handled like no selection: placeholder text and empty raw
        ' HTML.
        If selectedPage IsNot Nothing AndAlso Not selectedPage.IsVirtualDirectory Then
            lblTargetInfo.Text = String.Format("対象ページ：{0}   （階層: {1} / 文字コード: {2}）",
                                               selectedPage.Url, selectedPage.RelativePath, selectedPage.EncodingName)
            ' A null RawHtml becomes an empty string, so the emptiness check and the button
            ' enabling deal with a single case.
            _rawHtmlContent = If(selectedPage.RawHtml, String.Empty)
            If String.IsNullOrEmpty(_rawHtmlContent) Then
                memRawHtml.Text = "（生HTMLバックアップがOFF、またはこのページのHTMLソースは空です）"
            Else
                memRawHtml.Text = _rawHtmlContent
            End If
        Else
            lblTargetInfo.Text = "対象ページ：（未選択 - ツリーまたは全ページ台帳からページを選択すると生HTMLを確認できます）"
            _rawHtmlContent = String.Empty
            memRawHtml.Text = "（ページが選択されていません）"
        End If

        If logs IsNot Nothing Then
            ' Each entry becomes one line, so three entries give two line breaks; an empty
            ' sequence yields an empty string, just like Nothing.
            _logContent = String.Join(Environment.NewLine, logs)
        Else
            _logContent = String.Empty
        End If

        If String.IsNullOrEmpty(_logContent) Then
            memLogs.Text = "（まだ実行ログはありません）"
        Else
            memLogs.Text = _logContent
            ' Moving the caret to the end before scrolling keeps the newest log line in view.
            memLogs.SelectionStart = memLogs.Text.Length
            memLogs.ScrollToCaret()
        End If

        btnCopyRawHtml.Enabled = Not String.IsNullOrEmpty(_rawHtmlContent)
        btnCopyLogs.Enabled = Not String.IsNullOrEmpty(_logContent)
    End Sub

    Private Sub ApplyColorTheme()
        lblTargetInfo.Appearance.Font = CaptionBoldFont
        lblTargetInfo.Appearance.Options.UseFont = True

        For Each grp As DevExpress.XtraEditors.GroupControl In {grpRawHtml, grpLogs}
            grp.AppearanceCaption.Font = CaptionBoldFont
            grp.AppearanceCaption.Options.UseFont = True
        Next

        lblCopyStatus.Appearance.ForeColor = ThemePalette.TextSecondary
        lblCopyStatus.Appearance.Options.UseForeColor = True
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    Private Sub ApplySvgIcons()
        Dim iconSize As New Size(16, 16)

        btnCopyRawHtml.ImageOptions.SvgImage = SvgIconCatalog.CodeHtml
        btnCopyRawHtml.ImageOptions.SvgImageSize = iconSize
        btnCopyRawHtml.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
        btnCopyRawHtml.ImageOptions.ImageToTextIndent = 5

        btnCopyLogs.ImageOptions.SvgImage = SvgIconCatalog.Copy
        btnCopyLogs.ImageOptions.SvgImageSize = iconSize
        btnCopyLogs.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
        btnCopyLogs.ImageOptions.ImageToTextIndent = 5
    End Sub

    Private Sub btnCopyRawHtml_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopyRawHtml.Click
        CopyToClipboardSafe(_rawHtmlContent, "生HTMLソースをクリップボードへコピーしました。")
    End Sub

    Private Sub btnCopyLogs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopyLogs.Click
        CopyToClipboardSafe(_logContent, "実行ログをクリップボードへコピーしました。")
    End Sub

    Private Sub CopyToClipboardSafe(ByVal content As String, ByVal successMessage As String)
        If String.IsNullOrEmpty(content) Then
            Return
        End If

        Try
            Clipboard.SetText(content)
            lblCopyStatus.Text = successMessage
        Catch
            lblCopyStatus.Text = "クリップボードへのコピーに失敗しました。少し待ってから再度お試しください。"
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Clears any selection in the raw HTML memo, and focus goes to the close button.
        memRawHtml.SelectionLength = 0
        btnClose.Focus()
    End Sub

End Class

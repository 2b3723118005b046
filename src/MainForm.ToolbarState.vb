' Sets up the main form's bar items and tab icons, applies the colour theme, and keeps each
' toolbar, menu and popup item's enabled state in line with the form's current state.
' ApplySvgIcons and ApplyColorTheme only set appearance. UpdateActionStates recomputes enabled
' states from the shared fields _isBusy, _currentResult, _selectedPage, _livePages, _executionLogs
' and _outputFolder. The input handlers, the folder pickers and the settings dialog each call it
' after changing that state. CancelActiveOperation only signals _cts, and the work holding that
' token is what actually stops.
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Services
Imports SiteRescueExtractor.Utils
Imports System.IO
Imports System.Net.Http

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

#Region "起動・ツールバー初期化"

    ''' <summary>
    ''' Bar items get 16×16 glyphs through AssignBarIcon, and the status-bar credit link gets 14×14.
    ''' Items that share a command in the menu and the toolbar, such as settings, manual and update
    ''' check, get the same icon.
    ''' </summary>
    Private Sub ApplySvgIcons()
        Dim glyphSize As New System.Drawing.Size(16, 16)

        AssignBarIcon(bbiStartCrawl, SvgIconCatalog.PlayBlue, glyphSize)             ' 抽出開始
        AssignBarIcon(bbiCancelCrawl, SvgIconCatalog.StopDanger, glyphSize)           ' 停止
        AssignBarIcon(bbiExportAll, SvgIconCatalog.SaveTeal, glyphSize)            ' 全て保存
        AssignBarIcon(bbiChooseOutputFolder, SvgIconCatalog.FolderOpen, glyphSize)       ' 出力先変更
        AssignBarIcon(bbiOpenOutputFolder, SvgIconCatalog.FolderOpen, glyphSize)       ' 出力先オープン
        AssignBarIcon(bbiSettingsMenu, SvgIconCatalog.SettingsGear, glyphSize)         ' 設定
        AssignBarIcon(bbiSettingsToolbar, SvgIconCatalog.SettingsGear, glyphSize)         ' 設定
        AssignBarIcon(bbiClearResults, SvgIconCatalog.ClearReset, glyphSize)           ' 解析内容クリア
        AssignBarIcon(bbiExit, SvgIconCatalog.ExitApp, glyphSize)             ' 終了
        AssignBarIcon(bbiCopyBody, SvgIconCatalog.Copy, glyphSize)             ' 本文をコピー
        AssignBarIcon(bbiCopyPageUrl, SvgIconCatalog.Copy, glyphSize)               ' リンクをコピー
        AssignBarIcon(bbiCopyRawHtml, SvgIconCatalog.CodeHtml, glyphSize)               ' 生HTMLをコピー
        AssignBarIcon(bbiOpenPageInBrowser, SvgIconCatalog.GlobeBlue, glyphSize)               ' ブラウザで表示
        AssignBarIcon(bbiRemovePage, SvgIconCatalog.TrashDanger, glyphSize)               ' ページを除外

        ' タブヘッダーアイコン
        AssignBarIcon(bbiTabDetail, SvgIconCatalog.FileText, glyphSize)
        AssignBarIcon(bbiTabImages, SvgIconCatalog.ImageAssetIcon, glyphSize)
        AssignBarIcon(bbiTabInventory, SvgIconCatalog.TableList, glyphSize)

        ' 実行ログ
        AssignBarIcon(bbiShowRawHtmlLogs, SvgIconCatalog.CodeHtml, glyphSize)

        ' サイト構造の操作
        AssignBarIcon(bbiExpandTree, SvgIconCatalog.ExpandAll, glyphSize)             ' すべて開く
        AssignBarIcon(bbiCollapseTree, SvgIconCatalog.CollapseAll, glyphSize)             ' すべて閉じる

        ' マニュアル
        AssignBarIcon(bbiOpenManual, SvgIconCatalog.ManualBook, glyphSize)      ' メニュー
        AssignBarIcon(bbiOpenManualToolbar, SvgIconCatalog.ManualBook, glyphSize)      ' ツールバー

        ' 確認
        AssignBarIcon(bbiCheckUpdateMenu, SvgIconCatalog.CheckUpdate, glyphSize)   ' メニュー
        AssignBarIcon(bbiCheckUpdateToolbar, SvgIconCatalog.CheckUpdate, glyphSize)   ' ツールバー

        ' クレジット
        AssignBarIcon(bbiOpenDalrilinSite, SvgIconCatalog.GlobeNavy, glyphSize)   ' メニュー

        ' バージョン情報
        AssignBarIcon(bbiAbout, SvgIconCatalog.InfoNavy, glyphSize)   ' メニュー

        ' ▼ アドレスリンク
        AssignBarIcon(bbiStatusCredit, SvgIconCatalog.ExternalLink, New System.Drawing.Size(14, 14))

        ' 画像一覧
        ' - 右ペイン
        AssignBarIcon(bbiImgOpenUrl, SvgIconCatalog.GlobeBlue, glyphSize)   ' ブラウザで開く
        AssignBarIcon(bbiImgCopyUrl, SvgIconCatalog.Copy, glyphSize)   ' URLをコピー
        AssignBarIcon(bbiImgCopyFileName, SvgIconCatalog.Copy, glyphSize)   ' ファイル名をコピー
        AssignBarIcon(bbiImgCopyAlt, SvgIconCatalog.FileText, glyphSize)   ' 代替テキストをコピー
        AssignBarIcon(bbiImgSaveSingle, SvgIconCatalog.ImageAssetIcon, glyphSize)   ' 画像を名前を付けて保存...
        AssignBarIcon(bbiImgRemove, SvgIconCatalog.TrashDanger, glyphSize)   ' この画像をリストから除外
        ' - 一覧
        AssignBarIcon(bbiHeadingCopySelected, SvgIconCatalog.Copy, glyphSize)   ' 選択された項目をコピー
        AssignBarIcon(bbiHeadingCopyAll, SvgIconCatalog.HeadingOutline, glyphSize)   ' すべてコピー

        ' Tab pages are not BarItems, so AssignBarIcon cannot take them, and the same three image
        ' properties are set here directly with the same size and colorization mode.
        tabPageDetail.ImageOptions.SvgImage = SvgIconCatalog.FileText          ' ページ内容
        tabPageDetail.ImageOptions.SvgImageSize = glyphSize
        tabPageDetail.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
        tabImages.ImageOptions.SvgImage = SvgIconCatalog.ImageAssetIcon          ' 画像一覧
        tabImages.ImageOptions.SvgImageSize = glyphSize
        tabImages.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
        tabInventory.ImageOptions.SvgImage = SvgIconCatalog.TableList          ' リスト
        tabInventory.ImageOptions.SvgImageSize = glyphSize
        tabInventory.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default

    End Sub

    ''' <summary>
    ''' ツールバー・メニューバーの項目にSVGアイコンを割り当てる補助メソッドです。
    ''' 色付けは既定の設定に従います。
    ''' </summary>
    Private Shared Sub AssignBarIcon(item As DevExpress.XtraBars.BarItem, ByVal icon As SvgImage, ByVal iconSize As System.Drawing.Size)
        ' Shared and stateless, so it depends only on its arguments. A Nothing item fails on this
        ' first property access.
        item.ImageOptions.SvgImage = icon
        item.ImageOptions.SvgImageSize = iconSize
        item.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
    End Sub

    ''' <summary>
    ''' 現在のスキンが暗い（Dark 系）かどうかを判定します。
    ''' スキンの Control 色の輝度が 128 未満なら暗色と判定します。
    ''' </summary>
    Private Shared Function IsDarkSkinBackground() As Boolean
        Try
            ' The colour is read from the skin of the default look-and-feel at call time. Any
            ' failure in this lookup falls through to the Catch, which treats the skin as light.
            Dim ctlColor As System.Drawing.Color = DevExpress.Skins.CommonSkins.GetSkin(
                    DevExpress.LookAndFeel.UserLookAndFeel.Default).Colors.GetColor(DevExpress.Skins.CommonColors.Control)
            ' 輝度計算: R*0.299 + G*0.587 + B*0.114（知覚輝度式）
            Dim luminance As Double = 0.299 * ctlColor.R + 0.587 * ctlColor.G + 0.114 * ctlColor.B
            ' Worked example: a Control colour of (45,45,48) gives 13.455 + 26.415 + 5.472 =
            ' 45.342, which is below 128, so the skin counts as dark. A colour of (240,240,240)
            ' gives 240, so it counts as light.
            Return luminance < 128
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' スキンが暗い場合はこちらの配色を使います（ThemePalette.LinkDarkNormal 参照）。
    ''' 明るい場合はライト用の暗めカラーを使います（ThemePalette.LinkLightNormal 参照）。
    ''' </summary>
    Private Sub ApplyColorTheme()
        ' Starts from the system GrayText and is replaced by the skin's DisabledText colour only
        ' if the skin lookup succeeds. A failed lookup silently keeps GrayText.
        Dim disabledFg As Color = System.Drawing.SystemColors.GrayText
        Try
            disabledFg = DevExpress.Skins.CommonSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default).Colors.GetColor(DevExpress.Skins.CommonColors.DisabledText)
        Catch
        End Try
        ' This regular font is shared by the Disabled state of both accent buttons. Their Normal
        ' and Hovered states each get their own bold Font instance.
        Dim baseFont As New Font("Yu Gothic UI", 9, FontStyle.Regular)

        ' 抽出開始：アクセントブルーを常時適用
        bbiStartCrawl.ItemAppearance.Normal.ForeColor = ThemePalette.AccentBlue
        bbiStartCrawl.ItemAppearance.Normal.Font = New Font("Yu Gothic UI", 9, FontStyle.Bold)
        ' Each colour and font only takes effect when its Options.Use* flag is True. Without the
        ' flag the skin's own value is drawn instead, so every assignment in this method is paired
        ' with one.
        bbiStartCrawl.ItemAppearance.Normal.Options.UseForeColor = True
        bbiStartCrawl.ItemAppearance.Normal.Options.UseFont = True
        ' The start button's hover colour is always the light-skin link colour; unlike the credit
        ' link below, it does not depend on IsDarkSkinBackground.
        bbiStartCrawl.ItemAppearance.Hovered.ForeColor = ThemePalette.LinkLightNormal
        bbiStartCrawl.ItemAppearance.Hovered.Font = New Font("Yu Gothic UI", 9, FontStyle.Bold)
        bbiStartCrawl.ItemAppearance.Hovered.Options.UseForeColor = True
        bbiStartCrawl.ItemAppearance.Hovered.Options.UseFont = True
        bbiStartCrawl.ItemAppearance.Disabled.ForeColor = disabledFg
        bbiStartCrawl.ItemAppearance.Disabled.Font = baseFont
        bbiStartCrawl.ItemAppearance.Disabled.Options.UseForeColor = True
        bbiStartCrawl.ItemAppearance.Disabled.Options.UseFont = True

        ' 全て保存：AccentTeal を常時適用（開始ボタンと同じパターン）
        bbiExportAll.ItemAppearance.Normal.ForeColor = ThemePalette.AccentTeal
        bbiExportAll.ItemAppearance.Normal.Font = New Font("Yu Gothic UI", 9, FontStyle.Bold)
        bbiExportAll.ItemAppearance.Normal.Options.UseForeColor = True
        bbiExportAll.ItemAppearance.Normal.Options.UseFont = True
        ' The hover colour is derived, not taken from the palette. ControlPaint.Dark with 0.08
        ' gives a slightly darker shade of the same teal used for Normal.
        bbiExportAll.ItemAppearance.Hovered.ForeColor = System.Windows.Forms.ControlPaint.Dark(ThemePalette.AccentTeal, 0.08F)
        bbiExportAll.ItemAppearance.Hovered.Font = New Font("Yu Gothic UI", 9, FontStyle.Bold)
        bbiExportAll.ItemAppearance.Hovered.Options.UseForeColor = True
        bbiExportAll.ItemAppearance.Hovered.Options.UseFont = True
        bbiExportAll.ItemAppearance.Disabled.ForeColor = disabledFg
        bbiExportAll.ItemAppearance.Disabled.Font = baseFont
        bbiExportAll.ItemAppearance.Disabled.Options.UseForeColor = True
        bbiExportAll.ItemAppearance.Disabled.Options.UseFont = True

        ' サマリーテキスト
        bsiSummary.ItemAppearance.Normal.Font = New Font("Yu Gothic UI", 8.75F, FontStyle.Bold)
        ' Only the summary font is overridden. Its fore colour is left to the skin.
        bsiSummary.ItemAppearance.Normal.Options.UseFont = True

        ' バックエンドアドレスリンク
        ' Normal / Hovered / Pressed の3状態すべてを統一強制
        Dim useDark As Boolean = IsDarkSkinBackground()
        ' Darkness is evaluated once, when this method runs. The link keeps these colours until
        ' ApplyColorTheme is called again.
        Dim creditBase As Color = If(useDark, ThemePalette.LinkDarkNormal, ThemePalette.LinkLightNormal)
        Dim creditHover As Color = If(useDark, ThemePalette.LinkDarkHover, ThemePalette.LinkLightHover)
        ' One underlined Font instance is shared by Normal, Hovered and Pressed so the link text
        ' keeps the same size in every state. Pressed reuses the hover colour.
        Dim creditFont As New Font("Yu Gothic UI", 8.5F, FontStyle.Underline)
        bbiStatusCredit.ItemAppearance.Normal.ForeColor = creditBase
        bbiStatusCredit.ItemAppearance.Normal.Font = creditFont
        bbiStatusCredit.ItemAppearance.Normal.Options.UseForeColor = True
        bbiStatusCredit.ItemAppearance.Normal.Options.UseFont = True
        bbiStatusCredit.ItemAppearance.Hovered.ForeColor = creditHover
        bbiStatusCredit.ItemAppearance.Hovered.Font = creditFont
        bbiStatusCredit.ItemAppearance.Hovered.Options.UseForeColor = True
        bbiStatusCredit.ItemAppearance.Hovered.Options.UseFont = True
        bbiStatusCredit.ItemAppearance.Pressed.ForeColor = creditHover
        bbiStatusCredit.ItemAppearance.Pressed.Font = creditFont
        bbiStatusCredit.ItemAppearance.Pressed.Options.UseForeColor = True
        bbiStatusCredit.ItemAppearance.Pressed.Options.UseFont = True

        ' グループ見出しフォントの初期化
        Dim labledGrps() As GroupControl = {grpSettings, grpPageTree, grpHeadings, grpBodyText, grpImagePreview}
        ' Each group in the array gets its own new bold caption font. A group missing from this
        ' array keeps the skin's caption font.
        For Each grp As GroupControl In labledGrps
            grp.AppearanceCaption.Font = New Font("Yu Gothic UI", 9, FontStyle.Bold)
            grp.AppearanceCaption.Options.UseFont = True
        Next

        ' 描画統計
        lblMetaStats.Appearance.ForeColor = ThemePalette.TextSecondary
        ' The statistics label and the image-count note use the same secondary text colour from
        ' ThemePalette.
        lblMetaStats.Appearance.Options.UseForeColor = True

        lblImageCountNote.Appearance.ForeColor = ThemePalette.TextSecondary
        lblImageCountNote.Appearance.Options.UseForeColor = True
    End Sub

    ' バックエンドアドレスリンクのホバーで手の形カーソルをステータスバーに表示
    Private Sub barManagerMain_HighlightedLinkChanged(sender As Object, e As DevExpress.XtraBars.HighlightedLinkChangedEventArgs) Handles barManagerMain.HighlightedLinkChanged
        ' e.Link is Nothing when the pointer leaves all links. Any other link, or none, therefore
        ' resets the cursor to Default. The cursor is set on both the bottom dock control and the
        ' form.
        Dim targetCursor = If(e.Link IsNot Nothing AndAlso e.Link.Item Is bbiStatusCredit, Cursors.Hand, Cursors.Default)
        barDockControlBottom.Cursor = targetCursor
        Me.Cursor = targetCursor
    End Sub

    Private Sub InitializeDefaultPaths()
        ' The default output folder sits on the desktop and is named with the current date as
        ' yyyyMMdd, eight digits of year, month and day. The folder is not created here.
        Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        _defaultOutputFolder = Path.Combine(desktopPath, "SiteRescueOutput_" & DateTime.Now.ToString("yyyyMMdd"))
        ' The current output folder starts equal to the default. The default is kept separately
        ' and passed to SettingsDialog later.
        _outputFolder = _defaultOutputFolder
    End Sub

    Private Sub SetStatusMessage(ByVal message As String)
        bsiStatus.Caption = message
    End Sub

    Private Sub SetProgressValue(ByVal percent As Integer)
        ' Clamps the value into 0–100 before display; for example 135 shows as 100 and -5 shows as
        ' 0.
        beiProgress.EditValue = Math.Max(0, Math.Min(100, percent))
    End Sub

    Private Sub SetSummaryDisplay(ByVal summaryText As String)
        bsiSummary.Caption = summaryText
    End Sub

    Private Sub UpdateSummaryFromCurrentResult()
        ' No result or zero pages shows a fixed all-zero summary, so the counts below are never
        ' computed on an empty page list.
        If _currentResult Is Nothing OrElse _currentResult.Pages.Count = 0 Then
            SetSummaryDisplay("0 ページ / 画像 0 枚 / 0 文字")
            Return
        End If

        ' Character counts are summed as Long so that totals across many pages cannot overflow
        ' Integer. Example: three pages of 1200, 800 and 0 characters with 5 unique images format
        ' as "3 ページ / 画像 5 枚 / 2,000 文字". The thousands separator follows the current culture, and
        ' images come from UniqueImages rather than from the pages.
        Dim textLen As Long = _currentResult.Pages.Sum(Function(p) CLng(p.CharacterCount))
        SetSummaryDisplay(String.Format("{0:N0} ページ / 画像 {1:N0} 枚 / {2:N0} 文字",
            _currentResult.Pages.Count,
            _currentResult.UniqueImages.Count,
            textLen))
    End Sub

    Private Function HasSourceInput() As Boolean
        ' Index 0 is the online URL mode; any other index uses the local-folder editor. Only
        ' non-blank text is checked here, not whether the URL or folder is valid.
        If radSourceMode.SelectedIndex = 0 Then
            Return Not String.IsNullOrWhiteSpace(txtStartUrl.Text)
        End If
        Return Not String.IsNullOrWhiteSpace(btnLocalFolder.Text)
    End Function

    Private Function HasExistingOutputFolder() As Boolean
        ' A Nothing folder is treated as empty and the path is trimmed. Any exception from the
        ' existence check maps to False, so the open-folder button stays disabled.
        Dim outputPath As String = If(_outputFolder, String.Empty).Trim()
        If String.IsNullOrWhiteSpace(outputPath) Then
            Return False
        End If

        Try
            Return Directory.Exists(outputPath)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recomputes every enabled state below from scratch, so it can be called repeatedly after any
    ''' change. Virtual directory nodes do not count as a page selection. _selectedPage.RawHtml is
    ''' only read when hasPageSelection is True, because of the AndAlso short-circuit. The log
    ''' dialog is allowed when the selected page has raw HTML or when any execution log exists.
    ''' </summary>
    Private Sub UpdateActionStates()
        Dim hasSource As Boolean = HasSourceInput()
        Dim hasResults As Boolean = (_currentResult IsNot Nothing AndAlso _currentResult.Pages.Count > 0)
        Dim hasPageSelection As Boolean = (_selectedPage IsNot Nothing AndAlso Not _selectedPage.IsVirtualDirectory)
        Dim canCopyBody As Boolean = hasPageSelection AndAlso Not String.IsNullOrEmpty(memBodyText.Text)
        Dim canCopyRawHtml As Boolean = hasPageSelection AndAlso Not String.IsNullOrEmpty(_selectedPage.RawHtml)
        Dim canOpenPageTarget As Boolean = hasPageSelection AndAlso MainForm.CanOpenPageTarget(_selectedPage)
        Dim canOpenOutputFolder As Boolean = HasExistingOutputFolder()
        Dim hasProcessLogs As Boolean = canCopyRawHtml OrElse (_executionLogs.Count > 0)

        ' --- ファイルタブ（抽出系）---
        bbiStartCrawl.Enabled = If(_isBusy, False, hasSource)
        bbiCancelCrawl.Enabled = _isBusy
        bbiChooseOutputFolder.Enabled = Not _isBusy
        bbiSettingsMenu.Enabled = Not _isBusy
        bbiSettingsToolbar.Enabled = Not _isBusy
        bbiExportAll.Enabled = If(_isBusy, False, hasResults)
        bbiOpenOutputFolder.Enabled = If(_isBusy, False, canOpenOutputFolder)
        ' Clearing is allowed when there are finished results or live pages from a crawl, but
        ' never while busy.
        bbiClearResults.Enabled = Not _isBusy AndAlso (hasResults OrElse _livePages.Count > 0)

        ' --- 編集タブ（ページツリー右クリック）---
        bbiCopyBody.Enabled = canCopyBody
        bbiCopyPageUrl.Enabled = (hasPageSelection AndAlso Not String.IsNullOrWhiteSpace(_selectedPage.Url))
        bbiCopyRawHtml.Enabled = canCopyRawHtml
        bbiOpenPageInBrowser.Enabled = canOpenPageTarget
        bbiRemovePage.Enabled = If(_isBusy OrElse Not hasResults, False, hasPageSelection)

        ' 実行ログ
        bbiShowRawHtmlLogs.Enabled = hasProcessLogs

        ' サイト構造の操作
        bbiExpandTree.Enabled = (treePages.Nodes.Count > 0)
        bbiCollapseTree.Enabled = (treePages.Nodes.Count > 0)

        ' 画像右クリックメニュー
        UpdateImagePopupItemStates()

        ' 見出し一覧右クリックメニュー
        UpdateHeadingPopupItemStates()
    End Sub

    ''' <summary>
    ''' 画像一覧のフォーカス行に応じてコンテキストメニューアイテムの有効/無効を更新します。
    ''' </summary>
    Private Sub UpdateImagePopupItemStates()
        ' No focused row, or a focused row that is not an ImageAsset, disables every image popup
        ' item and returns early.
        Dim img = TryCast(gvImages.GetFocusedRow(), ImageAsset)

        If img Is Nothing Then
            bbiImgOpenUrl.Enabled = False
            bbiImgCopyUrl.Enabled = False
            bbiImgCopyFileName.Enabled = False
            bbiImgCopyAlt.Enabled = False
            bbiImgSaveSingle.Enabled = False
            bbiImgRemove.Enabled = False
            Return
        End If

        Dim hasWebUrl As Boolean = Not String.IsNullOrWhiteSpace(img.SourceUrl) AndAlso
            (img.SourceUrl.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse img.SourceUrl.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
        Dim canOpenImage As Boolean = hasWebUrl OrElse IsOpenableLocalImage(img)
        ' Saving needs either downloaded image bytes with at least one byte, or a local source
        ' file that IsOpenableLocalImage accepts.
        Dim canSaveSingleImage As Boolean = (img.ImageData IsNot Nothing AndAlso img.ImageData.Length > 0) OrElse IsOpenableLocalImage(img)

        bbiImgOpenUrl.Enabled = canOpenImage
        bbiImgCopyUrl.Enabled = Not String.IsNullOrWhiteSpace(img.SourceUrl)
        bbiImgCopyFileName.Enabled = Not String.IsNullOrWhiteSpace(img.SavedFileName)
        bbiImgCopyAlt.Enabled = Not String.IsNullOrWhiteSpace(img.AltText)
        bbiImgSaveSingle.Enabled = canSaveSingleImage
        ' Removal depends only on an image being focused, a result existing and no running
        ' operation, not on the image's own fields.
        bbiImgRemove.Enabled = Not _isBusy AndAlso (_currentResult IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Local images count only when the current result came from OfflineFolder mode. The
    ''' containment check against the result's RootTarget is delegated to
    ''' UrlNormalizer.IsLocalImageInsideRoot.
    ''' </summary>
    Private Function IsOpenableLocalImage(img As ImageAsset) As Boolean
        If img Is Nothing OrElse String.IsNullOrWhiteSpace(img.LocalSourceFilePath) Then
            Return False
        End If
        If _currentResult Is Nothing OrElse _currentResult.SourceMode <> ExtractionSourceMode.OfflineFolder Then
            Return False
        End If
        Return UrlNormalizer.IsLocalImageInsideRoot(img.LocalSourceFilePath, _currentResult.RootTarget)
    End Function

    ''' <summary>
    ''' 見出し一覧（gvHeadings）の選択状態に応じてコンテキストメニューアイテムの有効/無効を更新します。
    ''' </summary>
    Private Sub UpdateHeadingPopupItemStates()
        ' Copying the selected heading needs non-blank text. Copying all headings reads the
        ' selected page's Headings list rather than the grid rows.
        Dim heading = TryCast(gvHeadings.GetFocusedRow(), HeadingItem)
        bbiHeadingCopySelected.Enabled = (heading IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(heading.Text))
        bbiHeadingCopyAll.Enabled = (_selectedPage IsNot Nothing AndAlso _selectedPage.Headings IsNot Nothing AndAlso _selectedPage.Headings.Count > 0)
    End Sub

    ''' <summary>
    ''' A web URL wins first. Otherwise the local source file must exist on disk when checked, so
    ''' every UpdateActionStates call touches the file system for the selected page.
    ''' </summary>
    Private Shared Function CanOpenPageTarget(ByVal page As PageAsset) As Boolean
        If page Is Nothing Then
            Return False
        End If

        If Not String.IsNullOrWhiteSpace(page.Url) AndAlso (page.Url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse page.Url.StartsWith("https://", StringComparison.OrdinalIgnoreCase)) Then
            Return True
        End If

        Return Not String.IsNullOrWhiteSpace(page.LocalSourceFilePath) AndAlso File.Exists(page.LocalSourceFilePath)
    End Function

    ''' <summary>
    ''' Visibility is switched first, so that HasSourceInput then reads the editor that belongs to
    ''' the new mode.
    ''' </summary>
    Private Sub radSourceMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles radSourceMode.SelectedIndexChanged
        UpdateModeControls()
        UpdateActionStates()
    End Sub

    ''' <summary>
    ''' Both EditValueChanged and TextChanged are handled, so the states may be recomputed twice per
    ''' keystroke. That is harmless because the recomputation has no side effects beyond setting
    ''' Enabled.
    ''' </summary>
    Private Sub txtStartUrl_EditValueChanged(sender As Object, e As EventArgs) Handles txtStartUrl.EditValueChanged, txtStartUrl.TextChanged
        UpdateActionStates()
    End Sub

    Private Sub btnLocalFolder_EditValueChanged(sender As Object, e As EventArgs) Handles btnLocalFolder.EditValueChanged, btnLocalFolder.TextChanged
        UpdateActionStates()
    End Sub

    ''' <summary>
    ''' Only one input editor is visible at a time. The label switches between URL and location to
    ''' match.
    ''' </summary>
    Private Sub UpdateModeControls()
        Dim onlineMode As Boolean = radSourceMode.SelectedIndex = 0
        txtStartUrl.Visible = onlineMode
        btnLocalFolder.Visible = Not onlineMode
        lblTargetInput.Text = If(onlineMode, "URL：", "場所：")
    End Sub

    Private Sub btnLocalFolder_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles btnLocalFolder.ButtonClick
        Using dlg As New FolderBrowserDialog()
            dlg.Description = "保存済みのHTMLフォルダを選択してください。"
            ' The dialog starts in the current folder only if that text names an existing
            ' directory; otherwise it keeps its own default.
            If Not String.IsNullOrWhiteSpace(btnLocalFolder.Text) AndAlso Directory.Exists(btnLocalFolder.Text) Then
                dlg.SelectedPath = btnLocalFolder.Text
            End If

            If dlg.ShowDialog(Me) = DialogResult.OK Then
                ' The chosen path replaces the editor text, and states are recomputed so the start
                ' button reflects the new input.
                btnLocalFolder.Text = dlg.SelectedPath
                UpdateActionStates()
            End If
        End Using
    End Sub

    Private Sub ChooseOutputFolder()
        Using dlg As New FolderBrowserDialog()
            dlg.Description = "救出素材の出力先フォルダを選択してください。"
            ' As with the local-folder picker, the current output folder is preselected only when
            ' it exists.
            If Not String.IsNullOrWhiteSpace(_outputFolder) AndAlso Directory.Exists(_outputFolder) Then
                dlg.SelectedPath = _outputFolder
            End If

            If dlg.ShowDialog(Me) = DialogResult.OK Then
                ' The selection is taken as-is. An existing folder can now enable the
                ' open-output-folder item.
                _outputFolder = dlg.SelectedPath
                SetStatusMessage("出力先フォルダを変更しました。")
                UpdateActionStates()
            End If
        End Using
    End Sub

    Private Sub OpenSettingsDialog()
        ' Settings are locked while an operation runs, matching the disabled settings items in
        ' UpdateActionStates.
        If _isBusy Then
            Return
        End If

        ' The current values go in. On OK all seven values, including the output folder, are
        ' copied back; Cancel leaves every field untouched.
        Using dlg As New SettingsDialog(_delayMilliseconds, _maxConcurrency, _maxPages, _downloadImages, _saveRawHtml, _respectRobotsTxt, _outputFolder, _defaultOutputFolder)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                _delayMilliseconds = dlg.DelayMilliseconds
                _maxConcurrency = dlg.MaxConcurrency
                _maxPages = dlg.MaxPages
                _downloadImages = dlg.DownloadImages
                _saveRawHtml = dlg.SaveRawHtml
                _respectRobotsTxt = dlg.RespectRobotsTxt
                _outputFolder = dlg.OutputFolder
                SetStatusMessage("詳細設定を更新しました。")
                UpdateActionStates()
            End If
        End Using
    End Sub

    Private Sub ShowRawHtmlLogDialog()
        ' The dialog receives the selected page, which may be Nothing, and the execution log
        ' collection.
        Using dlg As New RawHtmlLogDialog(_selectedPage, _executionLogs)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub bbiCancelCrawl_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCancelCrawl.ItemClick
        CancelActiveOperation()
    End Sub
    Private Sub CancelActiveOperation()
        ' Acts at most once per token: a missing or already-cancelled source does nothing. The
        ' button is disabled immediately, and the status text tells the user that loads already in
        ' progress will finish first.
        If _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
            bbiCancelCrawl.Enabled = False
            SetStatusMessage("停止しています。処理中の読み込み完了をお待ちください...")
            _cts.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the folder already holds the inventory CSV or a non-empty pages, images or
    ''' raw_html subfolder. For example, an empty pages folder next to an images folder with one
    ''' file gives True. A missing folder, or any exception such as denied access, gives False.
    ''' </summary>
    Private Shared Function HasExistingPackage(ByVal outDir As String) As Boolean
        Try
            If Not Directory.Exists(outDir) Then
                Return False
            End If

            If File.Exists(Path.Combine(outDir, "site_inventory.csv")) Then
                Return True
            End If

            Dim packageDirs = {"pages", "images", "raw_html"}
            For Each d In packageDirs
                Dim p = Path.Combine(outDir, d)
                If Directory.Exists(p) AndAlso Directory.EnumerateFileSystemEntries(p).Any() Then
                    Return True
                End If
            Next
        Catch
        End Try
        Return False
    End Function

#End Region

End Class

' Drives the main window's result display. It builds crawl options from the inputs, switches the
' busy state, shows live progress from the crawl, and binds the finished result to the page tree,
' the inventory grid, the headings grid and the image grid. One selected page (_selectedPage) is
' kept in step across these views: tree focus, grid focus and mouse clicks all lead to
' DisplaySelectedPage, which fills the detail card, body preview and image grid and then refreshes
' command states. During a crawl, pages collect in _livePages; afterwards every view is rebuilt
' from _currentResult. Context menus are prepared in BeforePopup handlers and opened from MouseUp
' handlers, and style handlers colour rows by status code, body length and download state.
Option Strict Off

Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraSplashScreen

Partial Public Class MainForm
    Inherits XtraForm

#Region " Action Handlers and Display "

    ''' <summary>
    ''' 最新の出力フォルダをエクスプローラー等で開く。
    ''' </summary>
    Private Sub OpenOutputFolder()
        ' Nothing is handed to the shell unless HasExistingOutputFolder agrees. The stored path is
        ' trimmed only at the point of use.
        If Not HasExistingOutputFolder() Then
            Return
        End If

        AppBranding.OpenShellTarget(_outputFolder.Trim())
    End Sub

#End Region

#Region " UI State Management "

    ''' <summary>
    ''' 現在のユーザーインターフェースの入力値から解析オプションインスタンスを構築する
    ''' </summary>
    Private Function BuildCrawlOptionsFromUi() As CrawlOptions
        ' Index 0 of radSourceMode means online URL and any other index means offline folder. The
        ' local folder path is read from btnLocalFolder's caption text, so whatever that button
        ' shows is what the crawl uses. The numeric and boolean settings come from form fields,
        ' not from controls on this view.
        Return New CrawlOptions With {
            .SourceMode = If(radSourceMode.SelectedIndex = 0, ExtractionSourceMode.OnlineUrl, ExtractionSourceMode.OfflineFolder),
            .StartUrl = txtStartUrl.Text.Trim(),
            .LocalRootFolder = btnLocalFolder.Text.Trim(),
            .DelayMilliseconds = _delayMilliseconds,
            .MaxConcurrency = _maxConcurrency,
            .MaxPages = _maxPages,
            .DownloadImages = _downloadImages,
            .SaveRawHtml = _saveRawHtml,
            .RespectRobotsTxt = _respectRobotsTxt
        }
    End Function

    ''' <summary>
    ''' 処理中状態と表示文字列のセットアップ
    ''' </summary>
    Private Sub SetBusyState(busy As Boolean, statusMessage As String)
        ' _isBusy is the flag that RemoveSelectedPageFromResult and the clear command check, so
        ' that results are not changed while a crawl runs.
        _isBusy = busy

        ' Only the source inputs are toggled directly here. The enabled state of everything else
        ' is left to UpdateModeControls and UpdateActionStates, which run after the flag is set.
        radSourceMode.Enabled = (Not busy)
        txtStartUrl.Enabled = (Not busy)
        btnLocalFolder.Enabled = (Not busy)

        UpdateModeControls()
        UpdateActionStates()
        SetStatusMessage(statusMessage)
    End Sub

    ''' <summary>
    ''' 一覧をクリアし、内部のキャプチャ済データも破棄・初期化する
    ''' </summary>
    Private Sub ResetResultViews(Optional forNewCrawl As Boolean = False)
        ' The cached result state is dropped before any view is unbound. _livePages and
        ' _executionLogs are emptied in place, not replaced with new lists.
        _currentResult = Nothing
        _selectedPage = Nothing
        _livePages.Clear()
        _executionLogs.Clear()

        ' 進捗バーのリセット
        SetProgressValue(0)

        ' If unbinding fires the focus handlers, they find no record and only refresh command
        ' states, because _selectedPage is already Nothing.
        treePages.DataSource = Nothing
        grdHeadings.DataSource = Nothing
        grdImages.DataSource = Nothing
        grdInventory.DataSource = Nothing

        ' Clearing the preview also disposes the bitmap it was showing.
        ClearPageDetailCard()
        ClearPicturePreview()

        lblImageCountNote.Text = "表示件数: 0 件"

        ' True marks the start of a crawl: the summary shows the in-progress text and the caller's
        ' status message is left in place. False is the user's clear command, which resets the
        ' summary and reports the clear.
        If forNewCrawl Then
            SetSummaryDisplay("解析中...")
        Else
            SetSummaryDisplay("0 ページ / 画像 0 枚 / 0 文字")
            SetStatusMessage("抽出結果をクリアしました。")
        End If

        ' This runs last so that commands reflect the emptied state.
        UpdateActionStates()
    End Sub

    ''' <summary>
    ''' ページ詳細パネルの各入力項目をクリアする
    ''' </summary>
    Private Sub ClearPageDetailCard()
        ' The headings grid is unbound here too, because DisplaySelectedPage binds it straight to
        ' a page's Headings list.
        txtMetaUrl.Text = String.Empty
        txtMetaTitle.Text = String.Empty
        txtMetaDescription.Text = String.Empty
        lblMetaStats.Text = "大見出し：-  ｜  本文：0 文字  ｜  ページ内画像：0 枚"
        grdHeadings.DataSource = Nothing
        memBodyText.Text = String.Empty
    End Sub

    ''' <summary>
    ''' ワーカースレッドから送出される更新情報の受信と、画面へのリアルタイム反映
    ''' </summary>
    Private Sub OnCrawlProgressReported(info As CrawlProgressInfo)
        ' A report with no payload is dropped, so the property reads below need no null checks.
        If info Is Nothing Then Return

        ' 進捗とステータス文字列の更新
        SetProgressValue(info.Percentage)
        SetStatusMessage($"{info.PhaseMessage}  {info.CurrentTarget}")

        ' ログ行が届いていれば追加し、ログ表示スイッチを有効化
        If Not String.IsNullOrEmpty(info.LogLine) Then
            ' These lines only serve the live view. BindCompletedResult later replaces the whole
            ' list with the result's own logs.
            _executionLogs.Add(info.LogLine)
            ' The log switch becomes available as soon as the first log line arrives.
            bbiShowRawHtmlLogs.Enabled = True
        End If

        ' 処理済みの最新ページが届いていれば、リストへ加算
        If info.LatestPage IsNot Nothing Then
            ' During a crawl, _livePages grows only here. It is separate from
            ' _currentResult.Pages.
            _livePages.Add(info.LatestPage)

            ' パフォーマンス配慮: 30 ページを超えた後は 5 ページごとにのみツリーを再描画
            If _livePages.Count <= 30 OrElse _livePages.Count Mod 5 = 0 Then
                ' BuildTreeBindableList rebuilds the whole list from all live pages on every
                ' redraw. ExpandToLevel(1) keeps the live tree shallow, whereas the completed tree
                ' is fully expanded.
                Dim treeList As List(Of PageAsset) = UrlNormalizer.BuildTreeBindableList(_livePages)
                ' BeginUpdate and EndUpdate are paired through Finally, so the tree leaves update
                ' mode even if binding throws.
                treePages.BeginUpdate()
                Try
                    treePages.DataSource = treeList
                    treePages.ExpandToLevel(1)
                Finally
                    treePages.EndUpdate()
                End Try
            End If

            ' 集計の再算出
            Dim totalChars As Long = _livePages.Sum(Function(p) CLng(p.CharacterCount))
            SetSummaryDisplay($"{_livePages.Count} ページ / {totalChars:N0} 文字")
        End If
    End Sub

    ''' <summary>
    ''' 解析完了後の結果を画面のオブジェクトに一括でバインドする
    ''' </summary>
    Private Sub BindCompletedResult(res As SiteRescueResult)
        If res Is Nothing Then Return

        ' Live log lines are thrown away, so after completion the log view holds only res.Logs.
        _executionLogs.Clear()
        _executionLogs.AddRange(res.Logs)

        ' res supplies only the logs here. RebindPageAndInventoryViews reads _currentResult, so
        ' that field must already hold the finished result before this call. Passing True selects
        ' the first page when no earlier selection survives.
        RebindPageAndInventoryViews(True)

        ' 集計の最終確定
        UpdateSummaryFromCurrentResult()
        UpdateActionStates()
    End Sub

    ''' <summary>
    ''' ページツリーと一覧のデータバインドを再実行する
    ''' </summary>
    Private Sub RebindPageAndInventoryViews(selectFirstIfMissing As Boolean)
        ' With no result, the tree, inventory grid and detail card are emptied. RefreshImageGrid
        ' then rebuilds the image grid and its count label from the current scope.
        If _currentResult Is Nothing Then
            treePages.DataSource = Nothing
            grdInventory.DataSource = Nothing
            ClearPageDetailCard()
            RefreshImageGrid()
            Return
        End If

        ' Rebinding refocuses a row, and its focus handler overwrites _selectedPage, so the page to
        ' keep is taken first.
        Dim keptPage As PageAsset = _selectedPage
        ' The tree gets a list derived by BuildTreeBindableList, while the inventory grid is bound
        ' straight to _currentResult.Pages. In-place edits to Pages therefore reach the grid once
        ' it is rebound.
        Dim treeList As List(Of PageAsset) = UrlNormalizer.BuildTreeBindableList(_currentResult.Pages)

        treePages.BeginUpdate()
        Try
            treePages.DataSource = treeList
            ' After completion every level is expanded, unlike the one-level expansion used during
            ' the live crawl.
            treePages.ExpandAll()
        Finally
            treePages.EndUpdate()
        End Try

        ' 古い行が残らないよう、グリッドのデータソースを一度解除してから再設定する
        grdInventory.DataSource = Nothing
        grdInventory.DataSource = _currentResult.Pages

        ' The page held before rebinding is shown again if it is still in the result.
        ' RemoveSelectedPageFromResult relies on this by storing its fallback page in
        ' _selectedPage before calling here. Otherwise the first page is shown when
        ' selectFirstIfMissing is True, or the selection, detail card and image grid are cleared.
        If keptPage IsNot Nothing AndAlso _currentResult.Pages.Contains(keptPage) Then
            DisplaySelectedPage(keptPage)
        ElseIf selectFirstIfMissing AndAlso _currentResult.Pages.Count > 0 Then
            DisplaySelectedPage(_currentResult.Pages(0))
        Else
            _selectedPage = Nothing
            ClearPageDetailCard()
            RefreshImageGrid()
        End If
    End Sub

#End Region

#Region " Detail Display and Selection "

    ''' <summary>
    ''' ページツリーのフォーカス変更時に、選択中のページオブジェクトを取得して詳細パネルを切り替える
    ''' </summary>
    Private Sub treePages_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles treePages.FocusedNodeChanged
        ' A Nothing node, as when the tree is unbound, leaves _selectedPage unchanged.
        If e.Node Is Nothing Then
            UpdateActionStates()
            Return
        End If

        ' Records flagged IsVirtualDirectory are never displayed. Focusing one keeps the previous
        ' page in the detail panel and only refreshes commands.
        Dim page As PageAsset = TryCast(treePages.GetDataRecordByNode(e.Node), PageAsset)
        If page IsNot Nothing AndAlso Not page.IsVirtualDirectory Then
            DisplaySelectedPage(page)
        Else
            UpdateActionStates()
        End If
    End Sub

    ''' <summary>
    ''' 一覧テーブルビューのフォーカス変更時に、選択中の行オブジェクトを取得して詳細パネルを切り替える
    ''' </summary>
    Private Sub gvInventory_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvInventory.FocusedRowChanged
        ' Any row that casts to PageAsset is displayed. Focus on anything else only refreshes
        ' commands.
        Dim page As PageAsset = TryCast(gvInventory.GetFocusedRow(), PageAsset)
        If page IsNot Nothing Then
            DisplaySelectedPage(page)
        Else
            UpdateActionStates()
        End If
    End Sub

    ''' <summary>
    ''' 見出し一覧のフォーカス変更時に副メニューの選択状態を更新する
    ''' </summary>
    Private Sub gvHeadings_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvHeadings.FocusedRowChanged
        UpdateHeadingPopupItemStates()
    End Sub

    ''' <summary>
    ''' 単一の選択された PageAsset の内容をオーバービューパネルに描画する
    ''' </summary>
    Private Sub DisplaySelectedPage(page As PageAsset)
        ' The field is set first because UpdateBodyTextPreview and RefreshImageGrid take no
        ' parameter and read _selectedPage. Passing Nothing clears the detail card but leaves the
        ' image grid as it was.
        _selectedPage = page

        If page Is Nothing Then
            ClearPageDetailCard()
            UpdateActionStates()
            Return
        End If

        ' メタ情報エリア
        txtMetaUrl.Text = $"{page.Url}   (階層: {page.RelativePath})"
        txtMetaTitle.Text = page.Title
        txtMetaDescription.Text = page.MetaDescription

        ' 見出し・文字数面の更新
        Dim displayH1 As String = If(String.IsNullOrWhiteSpace(page.PrimaryH1), "(なし)", page.PrimaryH1)
        lblMetaStats.Text = $"大見出し：{displayH1}  ｜  本文：{page.CharacterCount:N0} 文字  ｜  ページ内画像：{page.ImageCount} 枚"

        ' 見出しグリッドへのバインド
        grdHeadings.DataSource = page.Headings

        ' コンテンツエリア
        UpdateBodyTextPreview()

        ' When the scope is all pages, this still rebinds the whole-result list and resets the
        ' preview to its first image.
        RefreshImageGrid()
        UpdateActionStates()
    End Sub

#End Region

#Region " Content Preview Manipulation "

    ''' <summary>
    ''' 本文プレビュー表示の切替時の反応
    ''' </summary>
    Private Sub chkShowStructuredBody_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowStructuredBody.CheckedChanged
        ' CopySelectedBodyText copies memBodyText as displayed, so this toggle changes which text
        ' the copy command takes.
        UpdateBodyTextPreview()
        UpdateActionStates()
    End Sub

    ''' <summary>
    ''' 選択中のアセットの本文テキストをテキストエリアにセットし、構造表示オプション状態に応じて文字列を選択する
    ''' </summary>
    Private Sub UpdateBodyTextPreview()
        If _selectedPage Is Nothing Then
            memBodyText.Text = String.Empty
            Return
        End If

        ' Checked shows StructuredBodyText, and unchecked shows BodyText.
        If chkShowStructuredBody.Checked Then
            memBodyText.Text = _selectedPage.StructuredBodyText
        Else
            memBodyText.Text = _selectedPage.BodyText
        End If
    End Sub

    ''' <summary>
    ''' テキストデータのシステムクリップボードへの安全な登録
    ''' </summary>
    Private Sub CopyTextToClipboard(text As String, successMessage As String)
        ' Empty or Nothing text is ignored silently: the clipboard is not touched and no status
        ' message is written.
        If String.IsNullOrEmpty(text) Then Return

        ' Any exception from SetText, such as when another process holds the clipboard open,
        ' becomes a retry message in the status bar. The exception detail is not kept.
        Try
            ' クリップボード登録失敗(競合や権限制限等)を回避する
            Clipboard.SetText(text)
            SetStatusMessage(successMessage)
        Catch ex As Exception
            SetStatusMessage("クリップボードへコピーできませんでした。少し待ってから再度お試しください。")
        End Try
    End Sub

    ''' <summary>
    ''' 本文テキストボックスが保持するテキストの安全なコピー
    ''' </summary>
    Private Sub CopySelectedBodyText()
        ' The copy follows whichever body variant chkShowStructuredBody currently shows.
        If String.IsNullOrEmpty(memBodyText.Text) Then Return
        CopyTextToClipboard(memBodyText.Text, "表示中の本文テキストをコピーしました。")
    End Sub

    ''' <summary>
    ''' 選択中の PageAsset が持つ URL 全体の文字列のコピー
    ''' </summary>
    Private Sub CopySelectedPageUrl()
        ' A whitespace-only URL counts as missing.
        If _selectedPage Is Nothing OrElse String.IsNullOrWhiteSpace(_selectedPage.Url) Then Return
        CopyTextToClipboard(_selectedPage.Url, "選択ページのURLをコピーしました。")
    End Sub

    ''' <summary>
    ''' 生 HTML ソースの安全なクリップボードへの登録
    ''' </summary>
    Private Sub CopySelectedRawHtml()
        ' With no selection or empty raw HTML, the call does nothing.
        If _selectedPage Is Nothing OrElse String.IsNullOrEmpty(_selectedPage.RawHtml) Then Return
        CopyTextToClipboard(_selectedPage.RawHtml, "選択ページの生HTMLをコピーしました。")
    End Sub
    ''' <summary>
    ''' 選択中ページのURLをOSの既定のブラウザで開く
    ''' </summary>
    Private Sub OpenSelectedPageInBrowser()
        If _selectedPage Is Nothing Then Return

        If Not String.IsNullOrWhiteSpace(_selectedPage.Url) AndAlso (_selectedPage.Url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse _selectedPage.Url.StartsWith("https://", StringComparison.OrdinalIgnoreCase)) Then
            AppBranding.OpenShellTarget(_selectedPage.Url)
            Return
        End If

        If Not String.IsNullOrWhiteSpace(_selectedPage.LocalSourceFilePath) AndAlso System.IO.File.Exists(_selectedPage.LocalSourceFilePath) Then
            AppBranding.OpenShellTarget(_selectedPage.LocalSourceFilePath)
        End If
    End Sub

    ''' <summary>
    ''' 選択中のページを救出結果から除外し、一覧および集計データを更新する
    ''' </summary>
    Private Sub RemoveSelectedPageFromResult()
        ' Removal is refused while busy, without a result or selection, or for entries flagged
        ' IsVirtualDirectory.
        If _isBusy OrElse _currentResult Is Nothing OrElse _selectedPage Is Nothing OrElse _selectedPage.IsVirtualDirectory Then Return

        Dim removedPage As PageAsset = _selectedPage
        ' IndexOf both confirms that the page belongs to the result and fixes the position used to
        ' choose the next selection.
        Dim removedIndex As Integer = _currentResult.Pages.IndexOf(removedPage)

        If removedIndex < 0 Then Return

        _currentResult.Pages.RemoveAt(removedIndex)

        ' The remaining pages are renumbered from 1, and their file names are rebuilt from the new
        ' index. For example, removing page 2 of 4 turns the old pages 3 and 4 into 2 and 3, with
        ' .txt and .html names built from those numbers.
        For i As Integer = 0 To _currentResult.Pages.Count - 1
            Dim page As PageAsset = _currentResult.Pages(i)
            page.Index = i + 1
            Dim safeBaseName As String = UrlNormalizer.BuildSafePageFileBaseName(page.Index, page.RelativePath)
            page.SavedTextFileName = safeBaseName & ".txt"
            page.SavedRawHtmlFileName = safeBaseName & ".html"
        Next

        ' The set collects every image still referenced by any remaining page. UniqueImages is
        ' then filtered against it, keeping its order, so an image used only by the removed page
        ' leaves the all-pages list.
        Dim remainingImages As New HashSet(Of Models.ImageAsset)()
        For Each page As PageAsset In _currentResult.Pages
            If page.Images IsNot Nothing Then
                For Each img As Models.ImageAsset In page.Images
                    remainingImages.Add(img)
                Next
            End If
        Next

        _currentResult.UniqueImages = _currentResult.UniqueImages.Where(Function(img) remainingImages.Contains(img)).ToList()

        If _currentResult.Pages.Count > 0 Then
            ' The selection moves to the page now at the removed position, clamped to the end.
            ' Removing index 2 of 5 selects the old index 3, now at index 2. Removing the last
            ' page, index 4, selects the new last page at index 3.
            Dim fallbackIndex As Integer = Math.Min(removedIndex, _currentResult.Pages.Count - 1)
            _selectedPage = _currentResult.Pages(fallbackIndex)
        Else
            _selectedPage = Nothing
        End If

        ' Rebinding keeps the fallback page because _selectedPage was set just above.
        RebindPageAndInventoryViews(True)
        UpdateSummaryFromCurrentResult()
        UpdateActionStates()
        SetStatusMessage($"ページ「{removedPage.RelativePath}」を救出結果から除外しました。")
    End Sub

    ''' <summary>
    ''' 画像一覧のスコープ（選択ページ内/全ページ合算）設定値に応じて表示を更新する
    ''' </summary>
    Private Sub radImageScope_SelectedIndexChanged(sender As Object, e As EventArgs) Handles radImageScope.SelectedIndexChanged
        RefreshImageGrid()
    End Sub

    ''' <summary>
    ''' 画像グリッドの表示データを更新する
    ''' </summary>
    Private Sub RefreshImageGrid()
        ' Scope index 0 shows only the selected page's images, and any other index shows the
        ' result's UniqueImages. A missing source becomes an empty list, so the grid and count
        ' label always get a list.
        Dim imagesToDisplay As IList(Of Models.ImageAsset) = Nothing

        If radImageScope.SelectedIndex = 0 Then
            Dim page As PageAsset = _selectedPage
            If page IsNot Nothing Then
                imagesToDisplay = page.Images
            End If
        Else
            Dim result As SiteRescueResult = _currentResult
            If result IsNot Nothing Then
                imagesToDisplay = result.UniqueImages
            End If
        End If

        If imagesToDisplay Is Nothing Then
            imagesToDisplay = New List(Of Models.ImageAsset)()
        End If

        ' Setting Nothing first means that a list instance changed in place, as after a page
        ' removal, is bound afresh instead of being reassigned to itself.
        grdImages.DataSource = Nothing
        grdImages.DataSource = imagesToDisplay
        lblImageCountNote.Text = $"表示件数: {imagesToDisplay.Count:N0} 件"

        ' After each refresh the preview shows the first image in the list.
        If imagesToDisplay.Count > 0 Then
            ShowImageAssetPreview(imagesToDisplay(0))
        Else
            ClearPicturePreview()
        End If

        UpdateImagePopupItemStates()
    End Sub

#End Region

#Region " Image Preview "

    ''' <summary>
    ''' 画像一覧テーブルビューのフォーカス変更時にプレビュー欄を可能な限り更新する
    ''' </summary>
    Private Sub gvImages_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvImages.FocusedRowChanged
        ' When no image row is focused, the preview falls back to its prompt text.
        Dim img As Models.ImageAsset = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        ShowImageAssetPreview(img)
        UpdateImagePopupItemStates()
    End Sub

    ''' <summary>
    ''' 選択された画像アセットインスタンスのアセットデータ/ローカル保存先パスから画像のプレビューやメタ情報表示欄の描画を行う
    ''' </summary>
    Private Sub ShowImageAssetPreview(img As Models.ImageAsset)
        ' Clearing first disposes the old bitmap and restores the default placeholder. If neither
        ' image source is usable, the preview stays empty.
        ClearPicturePreview()
        If img Is Nothing Then
            lblSelectedImgInfo.Text = "一覧から画像を選択してください"
            Return
        End If

        ' The info label is filled before loading, so it stays visible even when decoding fails.
        lblSelectedImgInfo.Text = $"{img.SavedFileName} ({img.FileSizeDisplay}){Environment.NewLine}代替テキスト: {If(String.IsNullOrEmpty(img.AltText), "(未設定)", img.AltText)}"

        ' Bytes held in memory take precedence over the local file. Each branch copies into a new
        ' Bitmap so that the stream and the decoded source image can be disposed at once, since an
        ' Image from FromStream needs its stream for its whole lifetime. Any read or decode error
        ' falls to Catch, which only swaps the placeholder text.
        Try
            If img.ImageData IsNot Nothing AndAlso img.ImageData.Length > 0 Then
                ' オンメモリバイトからの安全なプレビューオブジェクト生成
                Using ms As New System.IO.MemoryStream(img.ImageData)
                    Using sourceImg As Image = Image.FromStream(ms)
                        picPreview.Image = New Bitmap(sourceImg)
                    End Using
                End Using
            ElseIf IsOpenableLocalImage(img) Then
                ' オンディスク読込時の安全なプレビュー生成 (ロック回避)
                Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(img.LocalSourceFilePath)
                Using ms As New System.IO.MemoryStream(fileBytes)
                    Using sourceImg As Image = Image.FromStream(ms)
                        picPreview.Image = New Bitmap(sourceImg)
                    End Using
                End Using
            End If
        Catch
            ' AVIF / WebP / SVG 等、フレームワーク非対応の画像はプレビュー不能にする
            ' もっとも保存自体は生のバイナリとしてそのまま一括保存可能とする
            picPreview.Properties.NullText = "（プレビュー表示非対応形式ですが、一括保存ではそのまま保存されます）"
        End Try
    End Sub

    ''' <summary>
    ''' 画像のプレビュー表示欄のクリアリセット
    ''' </summary>
    Private Sub ClearPicturePreview()
        ' The old image is detached before it is disposed, so the control never holds a disposed
        ' image. Bitmaps made by ShowImageAssetPreview belong to the control until this runs.
        Dim prevImage As Image = picPreview.Image
        picPreview.Image = Nothing
        picPreview.Properties.NullText = "（プレビューなし）"
        If prevImage IsNot Nothing Then prevImage.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' ページ一覧グリッドでのエラー行・空本文行の背景色を制御する
    ''' </summary>
    Private Sub gvInventory_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles gvInventory.RowStyle
        ' Negative row handles (non-data rows) and the focused row are skipped, so the focus
        ' highlight stays visible. Status 0 is coloured as an error, the same as 400 and above. A
        ' successful page with an empty body gets the warning colour, and any other page keeps the
        ' default.
        If e.RowHandle >= 0 AndAlso (e.State And DevExpress.XtraGrid.Views.Base.GridRowCellState.Focused) = 0 Then
            Dim page As PageAsset = TryCast(gvInventory.GetRow(e.RowHandle), PageAsset)
            If page IsNot Nothing Then
                If page.StatusCode >= 400 OrElse page.StatusCode = 0 Then
                    e.Appearance.BackColor = ThemePalette.StatusErrorBack
                    e.Appearance.Options.UseBackColor = True
                ElseIf page.CharacterCount = 0 Then
                    e.Appearance.BackColor = ThemePalette.StatusWarningBack
                    e.Appearance.Options.UseBackColor = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ページ一覧の状態セルを、ページの状態に応じた配色で表示する
    ''' </summary>
    Private Sub gvInventory_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvInventory.RowCellStyle
        ' Only the status column is styled, and selected or focused rows are skipped. Unlike the
        ' row style, every other page gets success colours, so this cell is always coloured. Only
        ' errors are bold.
        If e.RowHandle >= 0 AndAlso e.Column Is colInvStatus AndAlso Not gvInventory.IsRowSelected(e.RowHandle) AndAlso gvInventory.FocusedRowHandle <> e.RowHandle Then
            Dim page As PageAsset = TryCast(gvInventory.GetRow(e.RowHandle), PageAsset)
            If page IsNot Nothing Then
                If page.StatusCode >= 400 OrElse page.StatusCode = 0 Then
                    e.Appearance.ForeColor = ThemePalette.StatusErrorText
                    e.Appearance.BackColor = ThemePalette.StatusErrorBack
                    e.Appearance.FontStyleDelta = FontStyle.Bold
                ElseIf page.CharacterCount = 0 Then
                    e.Appearance.ForeColor = ThemePalette.StatusWarningText
                    e.Appearance.BackColor = ThemePalette.StatusWarningBack
                Else
                    e.Appearance.ForeColor = ThemePalette.StatusSuccessText
                    e.Appearance.BackColor = ThemePalette.StatusSuccessBack
                End If
                e.Appearance.Options.UseForeColor = True
                e.Appearance.Options.UseBackColor = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' 画像一覧グリッドでのエラー行背景設定
    ''' </summary>
    Private Sub gvImages_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles gvImages.RowStyle
        ' Only images that were not downloaded get a row colour: error or warning, depending on
        ' IsImageErrorStatus.
        If e.RowHandle >= 0 AndAlso (e.State And DevExpress.XtraGrid.Views.Base.GridRowCellState.Focused) = 0 Then
            Dim img As Models.ImageAsset = TryCast(gvImages.GetRow(e.RowHandle), Models.ImageAsset)
            If img IsNot Nothing AndAlso Not img.IsDownloaded Then
                If IsImageErrorStatus(img) Then
                    e.Appearance.BackColor = ThemePalette.StatusErrorBack
                Else
                    e.Appearance.BackColor = ThemePalette.StatusWarningBack
                End If
                e.Appearance.Options.UseBackColor = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' 画像一覧の状態セルを、画像の保存状態に応じた配色で表示する
    ''' </summary>
    Private Sub gvImages_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvImages.RowCellStyle
        ' IsDownloaded is checked first, so IsImageErrorStatus decides only among images that were
        ' not downloaded.
        If e.RowHandle >= 0 AndAlso e.Column Is colImgStatus AndAlso Not gvImages.IsRowSelected(e.RowHandle) AndAlso gvImages.FocusedRowHandle <> e.RowHandle Then
            Dim img As Models.ImageAsset = TryCast(gvImages.GetRow(e.RowHandle), Models.ImageAsset)
            If img IsNot Nothing Then
                If img.IsDownloaded Then
                    e.Appearance.ForeColor = ThemePalette.StatusSuccessText
                    e.Appearance.BackColor = ThemePalette.StatusSuccessBack
                ElseIf IsImageErrorStatus(img) Then
                    e.Appearance.ForeColor = ThemePalette.StatusErrorText
                    e.Appearance.BackColor = ThemePalette.StatusErrorBack
                    e.Appearance.FontStyleDelta = FontStyle.Bold
                Else
                    e.Appearance.ForeColor = ThemePalette.StatusWarningText
                    e.Appearance.BackColor = ThemePalette.StatusWarningBack
                End If
                e.Appearance.Options.UseForeColor = True
                e.Appearance.Options.UseBackColor = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' 画像に HTTP エラー等の通信失敗・参照未検出によって保存されていない状態が発生しているかの判定
    ''' </summary>
    Private Shared Function IsImageErrorStatus(img As Models.ImageAsset) As Boolean
        ' A downloaded image is never an error, and a Nothing message counts as empty, giving
        ' False. "HTTP" matches in any letter case, while the two Japanese phrases match exactly.
        ' "HTTP 404" gives True, but a message with none of the three gives False and the warning
        ' colour.
        If img Is Nothing OrElse img.IsDownloaded Then Return False
        Dim status As String = If(img.StatusMessage, String.Empty)
        Return status.IndexOf("HTTP", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               status.Contains("失敗") OrElse
               status.Contains("未検出")
    End Function

    ''' <summary>
    ''' サイト・階層ツリーのセルレベルカスタム描画
    ''' </summary>
    Private Sub treePages_NodeCellStyle(sender As Object, e As DevExpress.XtraTreeList.GetCustomNodeCellStyleEventArgs) Handles treePages.NodeCellStyle
        ' Virtual directories get secondary text. Error pages, meaning status 0 or 400 and above,
        ' get red text.
        If e.Node Is Nothing Then Return

        Dim page As PageAsset = TryCast(treePages.GetDataRecordByNode(e.Node), PageAsset)

        If page IsNot Nothing Then
            If page.IsVirtualDirectory Then
                e.Appearance.ForeColor = ThemePalette.TextSecondary
                e.Appearance.Options.UseForeColor = True
            ElseIf page.StatusCode >= 400 OrElse page.StatusCode = 0 Then
                e.Appearance.ForeColor = ThemePalette.StatusErrorText
                e.Appearance.Options.UseForeColor = True

                ' 選択行でなければ背景色を変更し、フォーカス行の選択色のコントラストを崩さないようにする
                If e.Node IsNot treePages.FocusedNode Then
                    e.Appearance.BackColor = ThemePalette.StatusErrorBack
                    e.Appearance.Options.UseBackColor = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' popupPages opens from both the tree and the inventory grid. The MouseUp handlers set
    ''' _popupPagesFromTree before ShowPopup, so this handler knows which one opened it and shows
    ''' the expand and collapse items only for the tree.
    ''' </summary>
    Private Sub popupPages_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles popupPages.BeforePopup
        ' ツリーの展開・折りたたみ項目は、ツリーから呼ばれた場合のみ表示する
        UpdateActionStates()
        For Each link As DevExpress.XtraBars.BarItemLink In popupPages.ItemLinks
            If link.Item Is bbiExpandTree OrElse link.Item Is bbiCollapseTree Then
                link.Visible = _popupPagesFromTree
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both refreshes run just before showing, so the items match the current selection and focused
    ''' image.
    ''' </summary>
    Private Sub popupImages_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles popupImages.BeforePopup
        UpdateActionStates()
        UpdateImagePopupItemStates()
    End Sub

    Private Sub popupHeadings_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles popupHeadings.BeforePopup
        UpdateHeadingPopupItemStates()
    End Sub

    Private Sub treePages_MouseUp(sender As Object, e As MouseEventArgs) Handles treePages.MouseUp
        ' Clicks on empty space or on column headers are ignored entirely.
        Dim hitInfo As DevExpress.XtraTreeList.TreeListHitInfo = treePages.CalcHitInfo(e.Location)

        ' ツリーリストのクライアント領域内（カラムヘッダーや何もない空白部分以外）でのクリックを制御する
        If hitInfo.HitInfoType <> DevExpress.XtraTreeList.HitInfoType.Empty _
           AndAlso hitInfo.HitInfoType <> DevExpress.XtraTreeList.HitInfoType.Column Then

            Dim page As PageAsset = Nothing
            If hitInfo.Node IsNot Nothing Then
                page = TryCast(treePages.GetDataRecordByNode(hitInfo.Node), PageAsset)
            End If

            ' Left clicks on a cell select here as well as through FocusedNodeChanged. The
            ' identity check skips a redisplay when the focus handler has already shown the page.
            If e.Button = MouseButtons.Left Then
                ' 左クリックの場合、明確にセル（HitInfoType.Cell）をクリックした場合のみ選択を変更（テキスト部分を含む）
                If hitInfo.HitInfoType = DevExpress.XtraTreeList.HitInfoType.Cell _
                   AndAlso page IsNot Nothing AndAlso Not page.IsVirtualDirectory Then

                    If page IsNot _selectedPage Then
                        DisplaySelectedPage(page)
                    End If
                End If
            ElseIf e.Button = MouseButtons.Right Then
                ' 右クリック時はカーソルのある行をフォーカスする
                If hitInfo.Node IsNot Nothing Then
                    ' A virtual-directory or non-page node clears _selectedPage, so the menu acts
                    ' on no page. A right click on a spot with no node still opens the menu.
                    treePages.FocusedNode = hitInfo.Node

                    ' 右クリックで選択したノードを現在の選択アイテムとしてステータスと状態に反映し同期する
                    If page IsNot Nothing AndAlso Not page.IsVirtualDirectory Then
                        DisplaySelectedPage(page)
                    Else
                        _selectedPage = Nothing
                        UpdateActionStates()
                    End If
                Else
                    UpdateActionStates()
                End If

                ' ツリーから呼ばれたことを示すフラグを立て、popupPages 表示
                _popupPagesFromTree = True
                popupPages.ShowPopup(barManagerMain, treePages.PointToScreen(e.Location))
            End If
        End If
    End Sub

    Private Sub gvInventory_MouseUp(sender As Object, e As MouseEventArgs) Handles gvInventory.MouseUp
        ' The inventory menu opens only over a real data row that holds a page. The flag is set
        ' False there, which hides the tree-only items.
        If e.Button = MouseButtons.Right Then
            Dim hti As GridHitInfo = gvInventory.CalcHitInfo(e.Location)
            If hti.InRow OrElse hti.InRowCell Then
                If hti.RowHandle >= 0 Then
                    ' 右クリックした行をフォーカスし、現在の選択アイテムとしてステータスと状態に反映し同期する
                    gvInventory.FocusedRowHandle = hti.RowHandle
                    Dim page As PageAsset = TryCast(gvInventory.GetRow(hti.RowHandle), PageAsset)
                    If page IsNot Nothing Then
                        DisplaySelectedPage(page)
                        _popupPagesFromTree = False
                        popupPages.ShowPopup(barManagerMain, grdInventory.PointToScreen(e.Location))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The clicked image is previewed directly and its menu items are refreshed before the image
    ''' menu opens.
    ''' </summary>
    Private Sub gvImages_MouseUp(sender As Object, e As MouseEventArgs) Handles gvImages.MouseUp
        If e.Button = MouseButtons.Right Then
            Dim hti As GridHitInfo = gvImages.CalcHitInfo(e.Location)
            If hti.InRow OrElse hti.InRowCell Then
                If hti.RowHandle >= 0 Then
                    ' 右クリックした行をフォーカスし、プレビューと状態に反映する
                    gvImages.FocusedRowHandle = hti.RowHandle
                    Dim img As Models.ImageAsset = TryCast(gvImages.GetRow(hti.RowHandle), Models.ImageAsset)
                    If img IsNot Nothing Then
                        ShowImageAssetPreview(img)
                        UpdateImagePopupItemStates()
                        popupImages.ShowPopup(barManagerMain, grdImages.PointToScreen(e.Location))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The headings menu opens only over a data row. It sets focus first so the menu's item states
    ''' match that row.
    ''' </summary>
    Private Sub gvHeadings_MouseUp(sender As Object, e As MouseEventArgs) Handles gvHeadings.MouseUp
        If e.Button = MouseButtons.Right Then
            Dim hti As GridHitInfo = gvHeadings.CalcHitInfo(e.Location)
            If hti.InRow OrElse hti.InRowCell Then
                If hti.RowHandle >= 0 Then
                    gvHeadings.FocusedRowHandle = hti.RowHandle
                    UpdateHeadingPopupItemStates()
                    popupHeadings.ShowPopup(barManagerMain, grdHeadings.PointToScreen(e.Location))
                End If
            End If
        End If
    End Sub

    Private Sub bbiChooseOutputFolder_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiChooseOutputFolder.ItemClick
        ChooseOutputFolder()
    End Sub

    Private Sub bbiOpenOutputFolder_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenOutputFolder.ItemClick
        OpenOutputFolder()
    End Sub

    ''' <summary>
    ''' The settings menu item and the toolbar button both open the same dialog.
    ''' </summary>
    Private Sub bbiSettingsMenu_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSettingsMenu.ItemClick
        OpenSettingsDialog()
    End Sub

    Private Sub bbiSettingsToolbar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSettingsToolbar.ItemClick
        OpenSettingsDialog()
    End Sub

    Private Sub bbiClearResults_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiClearResults.ItemClick
        ' Clearing is ignored while a crawl is running.
        If Not _isBusy Then
            ResetResultViews(False)
        End If
    End Sub

    Private Sub bbiExit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExit.ItemClick
        ' Exit goes through the form's normal closing sequence.
        Me.Close()
    End Sub

    Private Sub bbiCopyBody_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyBody.ItemClick
        CopySelectedBodyText()
    End Sub

    Private Sub bbiCopyPageUrl_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyPageUrl.ItemClick
        CopySelectedPageUrl()
    End Sub
End Class

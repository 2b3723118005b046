' Connects the main form's menu, toolbar, status-bar and context-menu items to their actions.
' These actions switch preview tabs, expand or collapse the page tree, open help and branding
' pages through Utils.AppBranding, and act on the focused row of the image and heading grids. The
' image commands read the focused ImageAsset from gvImages and choose between its web URL, its
' in-memory bytes, or a local file that IsOpenableLocalImage accepts. Removing an image edits the
' shared _currentResult, then refreshes every view built from it and the summary. On close, the
' form saves its window bounds, cancels the running task through _cts and clears the preview
' before the base closing logic runs.
Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList.Nodes
Imports SiteRescueExtractor.Models

Partial Public Class MainForm
    Inherits XtraForm

#Region " 各種ボタンのイベント制御部 "

    Private Sub bbiCopyRawHtml_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCopyRawHtml.ItemClick
        CopySelectedRawHtml()
    End Sub

    Private Sub bbiOpenPageInBrowser_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenPageInBrowser.ItemClick
        OpenSelectedPageInBrowser()
    End Sub

    Private Sub bbiRemovePage_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiRemovePage.ItemClick
        RemoveSelectedPageFromResult()
    End Sub

    ''' <summary>
    ''' The three tab handlers only change the selected page of tabRightPreview and keep no state of
    ''' their own.
    ''' </summary>
    Private Sub bbiTabDetail_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiTabDetail.ItemClick
        tabRightPreview.SelectedTabPage = tabPageDetail
    End Sub

    Private Sub bbiTabImages_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiTabImages.ItemClick
        tabRightPreview.SelectedTabPage = tabImages
    End Sub

    Private Sub bbiTabInventory_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiTabInventory.ItemClick
        tabRightPreview.SelectedTabPage = tabInventory
    End Sub

    ' HTMLログ表示
    Private Sub bbiShowRawHtmlLogs_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiShowRawHtmlLogs.ItemClick
        ShowRawHtmlLogDialog()
    End Sub

    ' サイト階層ツリーの全展開、全折りたたみ
    Private Sub bbiExpandTree_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiExpandTree.ItemClick
        treePages.ExpandAll()
    End Sub

    Private Sub bbiCollapseTree_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCollapseTree.ItemClick
        treePages.CollapseAll()
    End Sub

    ' ヘルプのボタン処理
    Private Sub bbiOpenManual_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenManual.ItemClick
        ' The menu and toolbar variants call the same AppBranding method, so both entries always
        ' open the same page.
        Utils.AppBranding.OpenOnlineManualPage()
    End Sub

    Private Sub bbiOpenManualToolbar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenManualToolbar.ItemClick
        Utils.AppBranding.OpenOnlineManualPage()
    End Sub

    Private Sub bbiCheckUpdateMenu_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCheckUpdateMenu.ItemClick
        Utils.AppBranding.OpenLatestVersionPage()
    End Sub

    Private Sub bbiCheckUpdateToolbar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCheckUpdateToolbar.ItemClick
        Utils.AppBranding.OpenLatestVersionPage()
    End Sub

    Private Sub bbiOpenDalrilinSite_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenDalrilinSite.ItemClick
        Utils.AppBranding.OpenDalrilinOfficialSite()
    End Sub

    Private Sub bbiStatusCredit_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiStatusCredit.ItemClick
        Utils.AppBranding.OpenDalrilinOfficialSite()
    End Sub

    Private Sub bbiAbout_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAbout.ItemClick
        ' ShowDialog(Me) makes this form the owner of the modal dialog, and Using disposes the
        ' dialog once it closes.
        Using dialog As New AboutForm()
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ' 画像素材一覧の右クリックメニュー操作
    Private Sub bbiImgOpenUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgOpenUrl.ItemClick
        ' TryCast yields Nothing when no row is focused or the focused row is not an ImageAsset,
        ' and then the click does nothing.
        Dim imageRow = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        If imageRow IsNot Nothing Then
            If Not String.IsNullOrWhiteSpace(imageRow.SourceUrl) AndAlso
               (imageRow.SourceUrl.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse
                imageRow.SourceUrl.StartsWith("https://", StringComparison.OrdinalIgnoreCase)) Then
                Utils.AppBranding.OpenShellTarget(imageRow.SourceUrl)
            ElseIf IsOpenableLocalImage(imageRow) Then
                Utils.AppBranding.OpenShellTarget(imageRow.LocalSourceFilePath)
            Else
                ' This is reached for a relative or non-web source that IsOpenableLocalImage
                ' rejects, and for a blank SourceUrl.
                SetStatusMessage("この画像はファイルとして開けません（画像以外のファイル、選んだフォルダーの外、または見つからない参照です）。")
            End If
        End If
    End Sub

    Private Sub bbiImgCopyUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgCopyUrl.ItemClick
        Dim imageRow = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        ' A blank or whitespace-only value is skipped silently, with no clipboard change and no
        ' status message; the two copy handlers below follow the same rule.
        If imageRow IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(imageRow.SourceUrl) Then
            CopyTextToClipboard(imageRow.SourceUrl, "画像URL / パスをコピーしました。")
        End If
    End Sub

    Private Sub bbiImgCopyFileName_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgCopyFileName.ItemClick
        Dim imageRow = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        If imageRow IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(imageRow.SavedFileName) Then
            CopyTextToClipboard(imageRow.SavedFileName, "保存ファイル名をコピーしました。")
        End If
    End Sub

    Private Sub bbiImgCopyAlt_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgCopyAlt.ItemClick
        Dim imageRow = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        If imageRow IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(imageRow.AltText) Then
            CopyTextToClipboard(imageRow.AltText, "代替テキスト (alt) をコピーしました。")
        End If
    End Sub

    Private Sub bbiImgSaveSingle_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgSaveSingle.ItemClick
        Dim imageRow = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        If imageRow IsNot Nothing Then
            ' SavedFileName is the suggested name, and the all-files filter does not force an
            ' extension onto the user's choice.
            Using dialog As New SaveFileDialog()
                dialog.Title = "画像素材の個別保存"
                dialog.FileName = imageRow.SavedFileName
                dialog.Filter = "すべてのファイル (*.*)|*.*"
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    Try
                        ' Downloaded bytes take priority, and an empty array counts as no data. In
                        ' that case the local source file is copied instead, and True lets
                        ' File.Copy overwrite the path the user chose.
                        If imageRow.ImageData IsNot Nothing AndAlso imageRow.ImageData.Length > 0 Then
                            File.WriteAllBytes(dialog.FileName, imageRow.ImageData)
                        ElseIf IsOpenableLocalImage(imageRow) Then
                            File.Copy(imageRow.LocalSourceFilePath, dialog.FileName, True)
                        Else
                            XtraMessageBox.Show(Me, "この画像は実データ未取得のため保存できません。", "保存確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' Return skips the success status message, so it appears only after
                            ' bytes were written or a file was copied.
                            Return
                        End If
                        SetStatusMessage("画像を保存しました。")
                    Catch ex As Exception
                        XtraMessageBox.Show(Me, "画像の保存中にエラーが発生しました。" & Environment.NewLine & ex.Message, "保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End Using
        End If
    End Sub

    Private Sub bbiImgRemove_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgRemove.ItemClick
        ' The result is left untouched while another operation is busy, or when no extraction
        ' result exists yet.
        If _isBusy OrElse _currentResult Is Nothing Then Return
        Dim focusedImage = TryCast(gvImages.GetFocusedRow(), Models.ImageAsset)
        If focusedImage IsNot Nothing Then
            ' The same ImageAsset instance is taken out of the unique-image list and out of each
            ' page's image list, so no output still refers to it.
            _currentResult.UniqueImages.Remove(focusedImage)
            For Each pageItem In _currentResult.Pages
                If pageItem.Images IsNot Nothing Then
                    pageItem.Images.Remove(focusedImage)
                End If
            Next

            ' The grid, tree and inventory are all refreshed because each of them shows data drawn
            ' from the lists that were just edited.
            RefreshImageGrid()
            treePages.RefreshDataSource()
            gvInventory.RefreshData()
            If _selectedPage IsNot Nothing Then
                ' The metadata line is rebuilt so it reads the page's current ImageCount. A blank
                ' H1 shows as (なし), and N0 adds group separators, so a count of 12345 appears as
                ' 12,345.
                Dim headingText = If(String.IsNullOrWhiteSpace(_selectedPage.PrimaryH1), "(なし)", _selectedPage.PrimaryH1)
                lblMetaStats.Text = $"大見出し：{headingText}  ｜  本文：{_selectedPage.CharacterCount:N0} 文字  ｜  ページ内画像：{_selectedPage.ImageCount} 枚"
            End If
            ' The summary totals are recomputed from _currentResult after the removal.
            UpdateSummaryFromCurrentResult()
            SetStatusMessage($"画像「{focusedImage.SavedFileName}」を出力リストから除外しました。")
        End If
    End Sub

    ' 見出し一覧の右クリックメニュー操作
    Private Sub bbiHeadingCopySelected_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHeadingCopySelected.ItemClick
        Dim selectedHeading = TryCast(gvHeadings.GetFocusedRow(), Models.HeadingItem)
        If selectedHeading IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(selectedHeading.Text) Then
            CopyTextToClipboard(selectedHeading.Text, "選択中の見出しテキストをコピーしました。")
        End If
    End Sub

    Private Sub bbiHeadingCopyAll_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHeadingCopyAll.ItemClick
        ' A selected page with at least one heading is required, and otherwise nothing is copied.
        If _selectedPage IsNot Nothing AndAlso _selectedPage.Headings IsNot Nothing AndAlso _selectedPage.Headings.Count > 0 Then
            Dim builder As New StringBuilder()
            For Each headingItem In _selectedPage.Headings
                ' Each heading's IndentedDisplay goes on its own line. TrimEnd then drops the
                ' newline left by the last AppendLine.
                builder.AppendLine(headingItem.IndentedDisplay)
            Next
            CopyTextToClipboard(builder.ToString().TrimEnd(), "見出し一覧をすべてコピーしました。")
        End If
    End Sub

#End Region

#Region " 各種終了処理 "

    ' ウインドウを閉じる時の処理
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' ウインドウ情報の保存
        Utils.FormLocationHelper.SaveMainFormBounds(Me)

        ' 進行中のタスク停止
        If _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
            ' Cancel is skipped when cancellation was already requested. Work watching this token
            ' source is asked to stop before the window goes away.
            _cts.Cancel()
        End If

        ' プレビュー表示のクリア
        ClearPicturePreview()

        ' The base call runs last, so FormClosing subscribers see a form whose task is already
        ' cancelled and whose preview is already cleared, even if one of them then cancels the
        ' close.
        MyBase.OnFormClosing(e)
    End Sub

    ' 終了処理
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            ' components holds designer-created components and is disposed only on an explicit
            ' Dispose, not during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally makes sure the base Dispose runs even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

End Class

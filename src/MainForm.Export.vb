' Exports the current crawl result to the configured output folder when the bulk-save item is
' clicked. ExportAllAsync checks the busy state and the folder, asks before writing over an
' earlier package, then passes the result, UI-built options, a progress reporter and a
' cancellation token to the standard exporter. When that finishes, it copies the result's logs
' into the execution log list and builds a summary from the exporter's Last* counts, which are
' read only after ExportAsync returns. The _cts field exists only for the length of one export.
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraEditors
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Partial Public Class MainForm
    Inherits XtraForm

    Private Async Sub bbiExportAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportAll.ItemClick
        Await ExportAllAsync()
    End Sub

    Private Async Function ExportAllAsync() As Task
        ' Returns without a message when another operation is running, there is no result, or the
        ' result has no pages.
        If _isBusy OrElse _currentResult Is Nothing OrElse _currentResult.Pages.Count = 0 Then Return

        ' A null folder becomes an empty string before Trim, so the check below treats null and
        ' blank settings the same way.
        Dim outputFolderPath As String = If(_outputFolder, String.Empty).Trim()
        If String.IsNullOrWhiteSpace(outputFolderPath) Then
            XtraMessageBox.Show(Me, "出力先フォルダが未設定です。右上の「詳細設定」から出力先フォルダを指定してください。", "出力確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Only opens the settings dialog and does not retry the export, so the user must start
            ' it again.
            OpenSettingsDialog()
            Return
        End If

        ' 同じフォルダーに過去の救出素材が残っていると、既存ファイルは上書きされる一方で、
        ' 今回含まれなかったファイルはそのまま残り、出力先フォルダーが今回の結果と整合しない
        ' 状態になるため、保存前に確認する
        If HasExistingPackage(outputFolderPath) Then
            Dim overwriteAnswer As DialogResult = XtraMessageBox.Show(Me, $"出力先フォルダには、以前に保存した救出素材が残っています。{Environment.NewLine}{Environment.NewLine}このまま保存すると同じ名前のファイルは上書きされ、今回の結果に含まれないファイルはそのまま残ります。{Environment.NewLine}{Environment.NewLine}上書きして保存しますか？{Environment.NewLine}［いいえ］を選ぶと保存を中止します。「詳細設定」から別の出力先フォルダを指定してから保存してください。", "出力先の確認", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If overwriteAnswer <> DialogResult.Yes Then
                SetStatusMessage("一括保存を中止しました。「詳細設定」から出力先を変更できます。")
                Return
            End If
        End If

        Dim exportOptions As CrawlOptions = BuildCrawlOptionsFromUi()

        SetBusyState(True, "救出素材を一括保存しています...")
        ' A new token source is made for each export and is disposed and set to Nothing in
        ' Finally.
        _cts = New CancellationTokenSource()
        Dim progress = New Progress(Of CrawlProgressInfo)(AddressOf OnCrawlProgressReported)

        Try
            ' The Progress instance was created on the UI thread, so OnCrawlProgressReported callbacks run
            ' on that thread.
            Await _standardExporter.ExportAsync(_currentResult, outputFolderPath, exportOptions, progress, _cts.Token)
            ' Sets the bar to 100 after the export completes, whatever value was reported last.
            SetProgressValue(100)
            SetBusyState(False, "救出素材の一括保存が完了しました。")

            ' Clears the list before adding, so it holds only this result's logs.
            _executionLogs.Clear()
            _executionLogs.AddRange(_currentResult.Logs)

            ' 保存件数の内訳は、保存できなかった画像(未取得 / 書き込み失敗)も黙って落とさず
            ' 同じダイアログの中で見せる
            Dim savedImageSummary As String = $"・images\（画像 {_standardExporter.LastSavedImageCount} 枚を保存"
            ' Each extra count is added only when it is nonzero. For example, 12 saved, 0 unsaved
            ' and 2 failed gives the saved part, then the failure part, then the closing bracket.
            If _standardExporter.LastUnsavedImageCount > 0 Then
                savedImageSummary += $"／未取得のため保存なし {_standardExporter.LastUnsavedImageCount} 枚"
            End If
            If _standardExporter.LastFailedImageCount > 0 Then
                savedImageSummary += $"／書き込み失敗 {_standardExporter.LastFailedImageCount} 枚（メニュー「表示」→「生HTML・実行ログを表示...」を参照）"
            End If
            savedImageSummary += "）"

            ' The raw_html line appears only when the exporter reports that it wrote raw HTML.
            If XtraMessageBox.Show(Me, $"救出素材の一括保存が完了しました。{Environment.NewLine}{Environment.NewLine}保存先：{outputFolderPath}{Environment.NewLine}・site_inventory.csv（全ページ一覧）{Environment.NewLine}・pages\（{_currentResult.Pages.Count} ページ分の本文＆見出し）{Environment.NewLine}{savedImageSummary}{If(_standardExporter.LastWroteRawHtml, Environment.NewLine & "・raw_html\（元のHTMLバックアップ）", String.Empty)}{Environment.NewLine}{Environment.NewLine}出力先フォルダを今すぐ開きますか？", "一括保存完了", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                AppBranding.OpenShellTarget(outputFolderPath)
            End If
        Catch ex As OperationCanceledException
            ' Cancellation is caught before the general handler, so it only sets a status message
            ' and shows no error dialog.
            SetBusyState(False, "一括保存を中断しました。")
        Catch ex As Exception
            SetBusyState(False, "保存中にエラーが発生しました。")
            Dim errorMessage As String = "ファイル保存中にエラーが発生しました。"
            ' IO and access errors get an extra hint about files held open by another program and
            ' about folders that cannot be written.
            If TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException Then
                errorMessage += Environment.NewLine + "出力先の site_inventory.csv などを Excel 等で開いている場合は、閉じてからもう一度「救出素材を一括保存」を実行してください。書き込めないフォルダーの場合は「詳細設定」で出力先を変えてください。"
            End If
            XtraMessageBox.Show(Me, errorMessage + Environment.NewLine + Environment.NewLine + "詳細：" + ex.Message, "保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If _cts IsNot Nothing Then
                _cts.Dispose()
                _cts = Nothing
            End If
            ' Runs on success, cancellation and failure alike, so action states are refreshed
            ' after every export attempt.
            UpdateActionStates()
        End Try
    End Function

End Class

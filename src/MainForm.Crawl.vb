' Runs one extraction from the form. Pressing Enter in the start URL box and clicking the
' start-crawl bar item both call StartCrawlAsync, which checks the input and then passes the
' options to either the online crawler or the offline folder scanner. Progress reports come back
' through a Progress(Of CrawlProgressInfo). The run shares _isBusy, _cts and _currentResult with
' the rest of the form, and _cts exists only while a run is in progress. The final status text
' depends on cancellation, page count and error count.
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Shows one progress report: the percentage sets the progress value, and the status line is
    ''' the phase message, a space, then the current target.
    ''' </summary>
    Private Sub ApplyCrawlProgress(ByVal info As CrawlProgressInfo)
        SetProgressValue(info.Percentage)
        SetStatusMessage(info.PhaseMessage & " " & info.CurrentTarget)
    End Sub

    Private Async Sub txtStartUrl_KeyDown(sender As Object, e As KeyEventArgs) Handles txtStartUrl.KeyDown
        ' Enter starts a run only when the form is idle and source input exists; SuppressKeyPress
        ' stops the key from being processed further by the text box.
        If e.KeyCode = Keys.Enter AndAlso Not _isBusy AndAlso HasSourceInput() Then
            e.SuppressKeyPress = True
            Await StartCrawlAsync()
        End If
    End Sub

    Private Async Sub bbiStartCrawl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiStartCrawl.ItemClick
        Await StartCrawlAsync()
    End Sub

    Private Async Function StartCrawlAsync() As Task
        ' These guards also cover the toolbar click, whose handler calls straight in without
        ' checking anything.
        If _isBusy Then Return
        If Not HasSourceInput() Then Return

        Dim options As CrawlOptions = BuildCrawlOptionsFromUi()

        If options.SourceMode = ExtractionSourceMode.OnlineUrl Then
            Dim normalizedUri As Uri = Nothing
            Dim normalizeError As String = String.Empty
            ' On failure the normalizer's own message is shown and focus returns to the URL box,
            ' before any view or state has been reset.
            If Not UrlNormalizer.TryNormalizeStartUrl(options.StartUrl, normalizedUri, normalizeError) Then
                XtraMessageBox.Show(Me, normalizeError, "入力確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtStartUrl.Focus()
                Return
            End If

            ' The normalized URI replaces both the option and the box text, so the crawl and the
            ' UI show the same address.
            options.StartUrl = normalizedUri.AbsoluteUri
            txtStartUrl.Text = normalizedUri.AbsoluteUri
        Else
            If Not Directory.Exists(options.LocalRootFolder) Then
                XtraMessageBox.Show(Me, "指定されたローカルフォルダが見つかりません。存在するフォルダを選択してください。", "入力確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnLocalFolder.Focus()
                Return
            End If
        End If

        ResetResultViews(True)
        SetBusyState(True, "サイトの解析・救出を実行しています...")
        _cts = New CancellationTokenSource()

        ' A Progress created here captures the UI synchronization context, so report callbacks run
        ' on the UI thread.
        Dim progress As Progress(Of CrawlProgressInfo) = New Progress(Of CrawlProgressInfo)(AddressOf OnCrawlProgressReported)

        Try
            If options.SourceMode = ExtractionSourceMode.OnlineUrl Then
                _currentResult = Await _crawlerService.CrawlAsync(options, progress, _cts.Token)
            Else
                _currentResult = Await _offlineScanner.ScanFolderAsync(options, progress, _cts.Token)
            End If
            BindCompletedResult(_currentResult)

            ' A cancellation reported through the result keeps any pages already rescued, and the
            ' message depends on whether there are any.
            If _currentResult.WasCancelled Then
                If _currentResult.Pages.Count > 0 Then
                    SetBusyState(False, "停止しました。救出済みのページはそのまま確認・保存できます。")
                Else
                    SetBusyState(False, "処理を停止しました（救出済みのページはありません）。")
                End If
            ElseIf _currentResult.Pages.Count = 0 Then
                Dim noPageMessage As String = If(options.SourceMode = ExtractionSourceMode.OfflineFolder,
                                                 "ページを読み込めませんでした。HTMLの入ったフォルダを確認してください。",
                                                 "ページを取得できませんでした。URLと実行ログを確認してください。")
                SetBusyState(False, noPageMessage)
                ' Completed runs force the bar to 100; cancelled runs leave it where it stopped.
                SetProgressValue(100)
            ElseIf _currentResult.ErrorCount > 0 Then
                SetBusyState(False, "取得できなかったページがあります。［表示］メニューの実行ログを確認してください。")
                SetProgressValue(100)
            Else
                SetBusyState(False, "救出が完了しました。「救出素材を一括保存」で保存できます。")
                SetProgressValue(100)
            End If
        Catch ex As OperationCanceledException When _cts IsNot Nothing AndAlso _cts.IsCancellationRequested
            SetBusyState(False, "処理を停止しました（救出済みのページはありません）。")
            UpdateSummaryFromCurrentResult()
        Catch ex As Exception
            SetBusyState(False, "解析処理中にエラーが発生しました。")
            UpdateSummaryFromCurrentResult()
            XtraMessageBox.Show(Me, "解析処理中にエラーが発生しました。" & Environment.NewLine & ex.Message, "解析エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Disposing and clearing the source means a later run always creates a fresh one, and
            ' UpdateActionStates runs whatever the outcome.
            If _cts IsNot Nothing Then
                _cts.Dispose()
                _cts = Nothing
            End If

            UpdateActionStates()
        End Try
    End Function

End Class

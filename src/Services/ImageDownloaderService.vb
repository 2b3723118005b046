' Builds one deduplicated list of image assets for a set of extracted pages and records a status
' on each one. It either resolves references against files under a chosen local folder or fetches
' them over HTTP. Both paths rewrite each page's Images list so that pages sharing a reference
' point at the same ImageAsset instance. Both assign saved file names through a set of used names
' so names stay distinct. The online path builds the unique list first, then downloads with a
' concurrency gate and a start-spacing throttle. CollectImagesAfterCancel can gather those same
' instances after a stop and relabel items that were still waiting.
Imports System.Net.Http
Imports System.Threading
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Namespace Services
    ''' <summary>
    ''' Downloads images referenced by extracted pages, optionally in parallel with a limit.
    ''' </summary>
    Public Class ImageDownloaderService

        ''' <summary>1 画像あたりの最大バイト数（メモリ・時間の爆発抑制）</summary>
        Private Const MaxImageBytes As Long = 30L * 1024L * 1024L

        ''' <summary>
        ''' Walks the pages in order and returns each distinct image once, using ImageAsset equality
        ''' in the HashSet, so instances shared across pages appear only once. A Nothing pages list
        ''' gives an empty list, and pages with no Images or Nothing entries are skipped.
        ''' </summary>
        Public Shared Function CollectImagesAfterCancel(pages As IList(Of PageAsset)) As List(Of ImageAsset)
            Dim seen As New HashSet(Of ImageAsset)()
            Dim allImages As New List(Of ImageAsset)()

            If pages Is Nothing Then
                Return allImages
            End If

            For Each page In pages
                If page.Images IsNot Nothing Then
                    For Each img In page.Images
                        If img IsNot Nothing AndAlso seen.Add(img) Then
                            ' Only items still carrying the waiting status, which
                            ' CollectOnlineImagesAsync sets when downloading is on, are relabelled
                            ' as not fetched because of the stop. Items that failed, were skipped
                            ' or were only recorded keep their own message.
                            If img.IsDownloaded = False AndAlso String.Equals(img.StatusMessage, "待機中", StringComparison.Ordinal) Then
                                img.StatusMessage = "未取得（停止のため）"
                            End If
                            allImages.Add(img)
                        End If
                    Next
                End If
            Next

            Return allImages
        End Function

        ''' <summary>
        ''' ローカル解析時、HTML からリンク抽出した <see cref="PageAsset.Images"/> の参照パス／URL を解決する。
        ''' 選択フォルダー配下の既存ファイルのみ対象（拡張子ホワイトリスト）。
        ''' </summary>
        Public Function ResolveOfflineImages(pages As IList(Of PageAsset), localRootFolder As String, pageHtmlFilePaths As IDictionary(Of PageAsset, String), collectImages As Boolean, logs As IList(Of String)) As List(Of ImageAsset)
            ' Maps a reference key, either an absolute URL or a full local path compared ignoring
            ' case, to the single asset created for it. The same file reached by different
            ' relative paths from different pages therefore collapses to one entry.
            Dim normalizedKeyMap As New Dictionary(Of String, ImageAsset)(StringComparer.OrdinalIgnoreCase)
            ' Holds saved names already handed out, so EnsureUniqueFileName gives each resolved
            ' local file a distinct output name.
            Dim usedFileNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim allImages As New List(Of ImageAsset)()
            Dim rootNorm As String = UrlNormalizer.NormalizeFolderPath(localRootFolder)

            For Each page In pages
                If page.Images IsNot Nothing Then
                    Dim pageFilePath As String = String.Empty
                    ' A page missing from the map, or mapped to an empty path, falls back to the
                    ' root folder as the base for its relative references.
                    pageHtmlFilePaths.TryGetValue(page, pageFilePath)

                    Dim pageDir As String
                    If Not String.IsNullOrEmpty(pageFilePath) Then
                        pageDir = System.IO.Path.GetDirectoryName(pageFilePath)
                    Else
                        pageDir = rootNorm
                    End If

                    Dim resolvedList As New List(Of ImageAsset)()
                    For Each img In page.Images
                        Dim referenceUrl = img.SourceUrl
                        ' Blank references are dropped from the page's rewritten list entirely
                        ' rather than recorded as an asset.
                        If String.IsNullOrWhiteSpace(referenceUrl) Then
                            Continue For
                        End If

                        Dim cleanPath As String = referenceUrl
                        ' The query and fragment are cut before unescaping, so
                        ' "img/a%20b.png?v=2#x" becomes "img/a b.png", which can be matched
                        ' against a file on disk.
                        Dim qIdx = cleanPath.IndexOfAny({"?"c, "#"c})
                        If qIdx >= 0 Then
                            cleanPath = cleanPath.Substring(0, qIdx)
                        End If
                        cleanPath = Uri.UnescapeDataString(cleanPath)

                        Dim candidateKey As String = referenceUrl
                        Dim localFullPath As String = String.Empty

                        ' Absolute web URLs are keyed by the cleaned URL and never get a local
                        ' path, so they end up unresolved with the external-reference status.
                        If cleanPath.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse
                           cleanPath.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                            candidateKey = cleanPath
                        Else
                            Try
                                Dim combinedPath As String
                                ' A leading slash or backslash marks a site-root path, which is
                                ' resolved from the chosen root folder. Other paths resolve from
                                ' the page's own directory, so "../img/a.png" from
                                ' root\docs\page.html becomes root\img\a.png after GetFullPath.
                                If cleanPath.StartsWith("/", StringComparison.Ordinal) OrElse
                                   cleanPath.StartsWith("\", StringComparison.Ordinal) Then
                                    combinedPath = System.IO.Path.Combine(rootNorm, cleanPath.TrimStart("/"c, "\"c).Replace("/"c, System.IO.Path.DirectorySeparatorChar))
                                Else
                                    combinedPath = System.IO.Path.Combine(pageDir, cleanPath.Replace("/"c, System.IO.Path.DirectorySeparatorChar))
                                End If

                                ' GetFullPath collapses ".." segments so the key and the
                                ' containment check below see the final location. If combining or
                                ' expanding throws, the path stays empty and the raw reference
                                ' remains the key.
                                localFullPath = System.IO.Path.GetFullPath(combinedPath)
                                candidateKey = localFullPath
                            Catch
                                localFullPath = String.Empty
                            End Try
                        End If

                        Dim knownItem As ImageAsset = Nothing
                        If Not normalizedKeyMap.TryGetValue(candidateKey, knownItem) Then

                            ' Each check builds on the previous one. The disk is only touched once
                            ' the path is known to lie inside the root, and a file counts as
                            ' resolved only when it exists and has an allowed extension.
                            Dim hasPath = Not String.IsNullOrEmpty(localFullPath)
                            Dim pathInsideFolder = hasPath AndAlso UrlNormalizer.IsPathInsideFolder(localFullPath, rootNorm)
                            Dim physExists = pathInsideFolder AndAlso System.IO.File.Exists(localFullPath)
                            Dim validExt = UrlNormalizer.IsSupportedImageExtension(localFullPath)
                            Dim fileResolved = physExists AndAlso validExt

                            Dim baseName As String
                            Dim resolvedName As String
                            ' Only resolved files reserve a unique saved name in usedFileNames;
                            ' unresolved entries keep the sanitized base name without reserving
                            ' it.
                            If fileResolved Then
                                baseName = UrlNormalizer.SanitizeImageFileName(localFullPath, String.Empty, False)
                                resolvedName = UrlNormalizer.EnsureUniqueFileName(baseName, usedFileNames)
                            Else
                                baseName = UrlNormalizer.SanitizeImageFileName(If(hasPath, localFullPath, referenceUrl), String.Empty, True)
                                resolvedName = baseName
                            End If

                            ' LocalSourceFilePath is non-empty exactly when the file was found
                            ' inside the root with an allowed extension.
                            knownItem = New ImageAsset() With {
                                .SourceUrl = referenceUrl,
                                .NormalizedKey = candidateKey,
                                .OriginalFileName = baseName,
                                .SavedFileName = resolvedName,
                                .AltText = img.AltText,
                                .LocalSourceFilePath = If(fileResolved, localFullPath, String.Empty),
                                .ReferrerPageUrl = page.Url
                            }

                            ' The size is read from disk even when collection is off; IsDownloaded
                            ' marks the file as available only when collecting is enabled.
                            If fileResolved Then
                                Dim fileNfo As New System.IO.FileInfo(localFullPath)
                                knownItem.FileSizeBytes = fileNfo.Length
                                If collectImages Then
                                    knownItem.IsDownloaded = True
                                    knownItem.StatusMessage = "ローカル検出済"
                                Else
                                    knownItem.IsDownloaded = False
                                    knownItem.StatusMessage = "パス記録のみ（収集オフ）"
                                End If
                            Else
                                knownItem.IsDownloaded = False
                                ' The status reflects the first failing check in this order: no
                                ' local path, outside the root, missing on disk, then a non-image
                                ' extension. Only the outside-root and non-image messages begin
                                ' with the prefix counted in the summary log below.
                                If Not hasPath Then
                                    knownItem.StatusMessage = If(referenceUrl.StartsWith("http", StringComparison.OrdinalIgnoreCase), "外部URL参照", "元ファイル未検出")
                                ElseIf Not pathInsideFolder Then
                                    knownItem.StatusMessage = "対象外（選んだフォルダーの外）"
                                ElseIf Not physExists Then
                                    knownItem.StatusMessage = "元ファイル未検出"
                                Else
                                    knownItem.StatusMessage = "対象外（画像以外のファイル）"
                                End If
                            End If

                            normalizedKeyMap.Add(candidateKey, knownItem)
                            allImages.Add(knownItem)
                        ElseIf String.IsNullOrEmpty(knownItem.AltText) AndAlso Not String.IsNullOrEmpty(img.AltText) Then

                            ' A later reference to a known key contributes alt text only when the
                            ' asset has none yet, so the first non-empty alt text wins.
                            knownItem.AltText = img.AltText
                        End If

                        ' The known instance is added even when repeated, so a page referencing
                        ' the same image twice keeps both entries in its rewritten list.
                        resolvedList.Add(knownItem)
                    Next

                    ' Replacing the page's list makes it point at the shared, resolved instances
                    ' instead of its raw extracted ones.
                    page.Images = resolvedList
                End If
            Next

            ' Counting by status prefix folds both outside-folder and non-image entries into this
            ' single figure.
            Dim nonImageCount As Integer = allImages.Where(Function(x) x.StatusMessage.StartsWith("対象外", StringComparison.Ordinal)).Count()
            If nonImageCount > 0 Then
                logs.Add($"[ローカル画像解決] 画像以外のファイル、または選んだフォルダーの外を指す参照 {nonImageCount} 件は対象外にしました（開く・保存・コピーはしません）。")
            End If

            If collectImages Then
                ' With collection on, IsDownloaded is true only for resolved files, so this counts
                ' files confirmed on disk.
                Dim resolved = allImages.Where(Function(x) x.IsDownloaded).Count()
                logs.Add($"[ローカル画像解決] 重複排除後 {allImages.Count} 件中 {resolved} 件の実画像ファイルを確認しました。")
            Else
                logs.Add($"[ローカル画像解決] 画像の収集がオフのため、参照パス {allImages.Count} 件の記録のみ行いました（一括保存で images\ にはコピーしません）。")
            End If

            Return allImages
        End Function

        ''' <summary>
        ''' Deduplicates the pages' images by source URL, ignoring case, then fetches each unique
        ''' image once if downloading is enabled. It returns the unique list in first-seen order.
        ''' </summary>
        Public Async Function CollectOnlineImagesAsync(pages As IList(Of PageAsset),
                                                 httpClient As HttpClient,
                                                 options As CrawlOptions,
                                                 progress As IProgress(Of CrawlProgressInfo),
                                                 logs As IList(Of String),
                                                 cancellationToken As CancellationToken) As Task(Of List(Of ImageAsset))
            ' Keyed by the raw SourceUrl with no further normalization, so URLs differing only in
            ' query or fragment count as separate images.
            Dim uniqueImages As New Dictionary(Of String, ImageAsset)(StringComparer.OrdinalIgnoreCase)
            Dim usedFileNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim allImages As New List(Of ImageAsset)()
            For Each page In pages
                If page.Images IsNot Nothing Then
                    Dim uniqueList As New List(Of ImageAsset)()
                    For Each img In page.Images
                        If Not String.IsNullOrWhiteSpace(img.SourceUrl) Then
                            Dim candidate As ImageAsset = Nothing
                            If uniqueImages.TryGetValue(img.SourceUrl, candidate) = False Then
                                ' Names are reserved here one after another before any download
                                ' starts. Afterwards the download tasks change the set only while
                                ' holding the throttle lock.
                                Dim baseName = UrlNormalizer.SanitizeImageFileName(img.SourceUrl, String.Empty, False)
                                Dim resolvedName = UrlNormalizer.EnsureUniqueFileName(baseName, usedFileNames)
                                candidate = New ImageAsset() With {
                                    .SourceUrl = img.SourceUrl,
                                    .NormalizedKey = img.SourceUrl,
                                    .OriginalFileName = img.OriginalFileName,
                                    .SavedFileName = resolvedName,
                                    .AltText = img.AltText,
                                    .ReferrerPageUrl = page.Url,
                                    .StatusMessage = If(options.DownloadImages, "待機中", "URL記録のみ（DLオフ）")
                                }
                                uniqueImages.Add(img.SourceUrl, candidate)
                                allImages.Add(candidate)
                            Else
                                If String.IsNullOrEmpty(candidate.AltText) AndAlso Not String.IsNullOrEmpty(img.AltText) Then
                                    candidate.AltText = img.AltText
                                End If
                            End If
                            uniqueList.Add(candidate)
                        End If
                    Next
                    page.Images = uniqueList
                End If
            Next

            If Not options.DownloadImages OrElse allImages.Count = 0 Then
                Return allImages
            End If

            ' Concurrency is clamped to the range 1 to 4 whatever the options say, so
            ' MaxConcurrency 8 gives 4 and 0 gives 1.
            Dim maxParallel = Math.Max(1, Math.Min(4, options.MaxConcurrency))
            ' Requests are spaced at half the configured page delay, but never less than 50 ms:
            ' 300 ms gives 150, and 60 ms gives 30, raised to 50.
            Dim delay As Integer = Math.Max(50, options.DelayMilliseconds \ 2)
            Dim processed As Integer = 0
            Dim total As Integer = allImages.Count
            Using gateSemaphore As New SemaphoreSlim(maxParallel, maxParallel)
                Using throttleLock As New SemaphoreSlim(1, 1)
                    ' Holds the time the last request was allowed to start; it is read and written
                    ' only while throttleLock is held, which serializes the spacing check across
                    ' tasks.
                    Dim lastIssueTime As DateTime = DateTime.MinValue

                    Dim tasks As New List(Of Task)()
                    For Each img In allImages
                        Dim imgWrapper = img
                        ' Starts one task per image. The gate limits how many download at once,
                        ' while the throttle spaces out their start times.
                        Dim downloadTask = Task.Run(Async Function()
                                                        Await gateSemaphore.WaitAsync(cancellationToken).ConfigureAwait(False)
                                                        Try
                                                            Await throttleLock.WaitAsync(cancellationToken).ConfigureAwait(False)
                                                            Try
                                                                ' On the first request lastIssueTime is MinValue, so
                                                                ' elapsed is huge and there is no wait. Otherwise,
                                                                ' with a delay of 150 and 40 ms elapsed, the task
                                                                ' waits 110 ms while holding the lock, which also
                                                                ' holds back the others.
                                                                Dim elapsed = DateTime.UtcNow - lastIssueTime
                                                                Dim elapsedMs = elapsed.TotalMilliseconds
                                                                If elapsedMs < delay Then
                                                                    Dim wait = CInt(Math.Ceiling(delay - elapsedMs))
                                                                    If wait > 0 Then
                                                                        Await Task.Delay(wait, cancellationToken).ConfigureAwait(False)
                                                                    End If
                                                                End If
                                                                ' The stamp is taken after waiting, so the next task
                                                                ' measures from this start rather than from when
                                                                ' this one arrived.
                                                                lastIssueTime = DateTime.UtcNow
                                                            Finally
                                                                throttleLock.Release()
                                                            End Try

                                                            ' throttleLock doubles as the file-name gate, so
                                                            ' renames touching usedFileNames never run
                                                            ' concurrently with one another.
                                                            Await DownloadSingleImageAsync(httpClient, imgWrapper, usedFileNames, throttleLock, cancellationToken).ConfigureAwait(False)
                                                        Finally
                                                            ' The gate slot is released even if the download
                                                            ' throws, so one failure does not block the
                                                            ' remaining tasks.
                                                            gateSemaphore.Release()
                                                        End Try

                                                        ' Progress counts finished images, and Interlocked
                                                        ' keeps the count correct across tasks. For example,
                                                        ' 3 of 8 done reports 37 percent by integer
                                                        ' division.
                                                        Dim currentProcessed = Interlocked.Increment(processed)
                                                        If progress IsNot Nothing Then
                                                            Dim pct = Math.Min(100, (currentProcessed * 100) \ Math.Max(1, total))
                                                            progress.Report(New CrawlProgressInfo() With {
                                                                .ProcessedPages = currentProcessed,
                                                                .TotalQueuedOrTarget = total,
                                                                .MaxPages = total,
                                                                .CurrentTarget = imgWrapper.SavedFileName,
                                                                .PhaseMessage = $"画像素材を収集中 ({currentProcessed} / {total})",
                                                                .Percentage = pct
                                                            })
                                                        End If
                                                    End Function, cancellationToken)
                        tasks.Add(downloadTask)
                    Next

                    ' A cancelled token makes the waits, Task.Run or the rethrow in
                    ' DownloadSingleImageAsync fail with cancellation. That surfaces here, and the
                    ' summary log below is then skipped.
                    Await Task.WhenAll(tasks).ConfigureAwait(False)
                End Using
            End Using

            Dim downloadedCount = allImages.Where(Function(x) x.IsDownloaded).Count()
            logs.Add($"[画像収集] 重複排除後 {allImages.Count} 件中 {downloadedCount} 件の画像データを取得しました。")

            Return allImages
        End Function

        ''' <summary>
        ''' Fetches one image and records the outcome on the asset itself. Every failure other than
        ''' caller cancellation becomes a status message instead of an exception, so one bad URL
        ''' does not fail the batch.
        ''' </summary>
        Private Shared Async Function DownloadSingleImageAsync(httpClient As HttpClient, img As ImageAsset, usedFileNames As HashSet(Of String), fileNameGate As SemaphoreSlim, cancellationToken As CancellationToken) As Task
            Try
                Using request As New HttpRequestMessage(HttpMethod.Get, img.SourceUrl)
                    ' The page that referenced the image is sent as the Referer header, but only
                    ' when its URL parses as an absolute URI.
                    If Not String.IsNullOrEmpty(img.ReferrerPageUrl) Then
                        Dim uriRef As Uri = Nothing
                        If Uri.TryCreate(img.ReferrerPageUrl, UriKind.Absolute, uriRef) Then
                            request.Headers.Referrer = uriRef
                        End If
                    End If

                    ' ResponseHeadersRead lets the status, content type and declared length be
                    ' checked before any body bytes are read.
                    Using response As HttpResponseMessage = Await httpClient.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, cancellationToken).ConfigureAwait(False)
                        If Not response.IsSuccessStatusCode Then
                            img.IsDownloaded = False
                            img.StatusMessage = $"HTTP {CInt(response.StatusCode)}"
                            Return
                        End If

                        Dim mime As String = String.Empty
                        If response.Content.Headers.ContentType IsNot Nothing AndAlso response.Content.Headers.ContentType.MediaType IsNot Nothing Then
                            mime = response.Content.Headers.ContentType.MediaType
                        End If
                        img.ContentType = mime

                        ' Any media type containing "html", such as text/html, is treated as a
                        ' page rather than an image. An absent content type leaves mime empty and
                        ' passes this check.
                        If mime.IndexOf("html", StringComparison.OrdinalIgnoreCase) >= 0 Then
                            img.IsDownloaded = False
                            img.StatusMessage = $"画像ではない応答（{mime}）のためスキップ"
                            Return
                        End If

                        ' A declared length over the 30 MB cap skips the body entirely. Responses
                        ' with no declared length are still bounded by the cap passed to the
                        ' reader below.
                        If response.Content.Headers.ContentLength.HasValue AndAlso response.Content.Headers.ContentLength.Value > MaxImageBytes Then
                            img.IsDownloaded = False
                            img.StatusMessage = "サイズ上限超過のためスキップ"
                            Return
                        End If

                        ' The body's idle timeout is derived from the client's overall timeout,
                        ' and a Nothing result is treated the same as exceeding the cap.
                        Dim bytes = Await HttpBodyReader.ReadAllBytesAsync(
                            response, MaxImageBytes, HttpBodyReader.GetBodyIdleTimeout(httpClient.Timeout), cancellationToken, False).ConfigureAwait(False)

                        If bytes Is Nothing Then
                            img.IsDownloaded = False
                            img.StatusMessage = "サイズ上限超過のためスキップ"
                            Return
                        End If

                        img.ImageData = bytes
                        img.FileSizeBytes = bytes.Length
                        img.IsDownloaded = True
                        img.StatusMessage = "取得済"

                        ' Once the content type is known, the name is sanitized again with the
                        ' MIME type. If that yields a different, non-empty extension, the saved
                        ' name keeps its stem and takes the new extension.
                        If Not String.IsNullOrEmpty(mime) Then
                            Dim possibleName = UrlNormalizer.SanitizeImageFileName(img.SourceUrl, mime, False)
                            Dim oldExt = System.IO.Path.GetExtension(img.SavedFileName)
                            Dim newExt = System.IO.Path.GetExtension(possibleName)
                            If Not String.Equals(oldExt, newExt, StringComparison.OrdinalIgnoreCase) AndAlso Not String.IsNullOrEmpty(newExt) Then
                                Await fileNameGate.WaitAsync(cancellationToken).ConfigureAwait(False)
                                Try
                                    ' The old name is released before the new one is reserved.
                                    ' EnsureUniqueFileName may still alter the new name if another
                                    ' image already holds it.
                                    usedFileNames.Remove(img.SavedFileName)
                                    Dim newName = System.IO.Path.GetFileNameWithoutExtension(img.SavedFileName) & newExt
                                    img.SavedFileName = UrlNormalizer.EnsureUniqueFileName(newName, usedFileNames)
                                Finally
                                    fileNameGate.Release()
                                End Try
                            End If
                        End If
                    End Using
                End Using
            Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                ' Only cancellation requested through the caller's token propagates. An
                ' OperationCanceledException without it, such as an HttpClient timeout, falls to
                ' the general handler and becomes a failure status.
                Throw
            Catch ex As Exception
                img.IsDownloaded = False
                ' The client timeout is passed along so the failure description can take it into
                ' account.
                img.StatusMessage = "取得失敗: " & HttpBodyReader.DescribeError(ex, httpClient.Timeout)
            End Try
        End Function

    End Class
End Namespace

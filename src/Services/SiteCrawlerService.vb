' Crawls a website from a start URL and returns its readable pages and their images. CrawlAsync
' validates and clamps the options, builds one HttpClient for the whole run, and can load
' robots.txt into a RobotsTxtGuard through LoadRobotsTxtAsync. It then starts several workers that
' share a concurrent URL queue, a visited set, Interlocked counters and a lock for the page list
' and logs. Each worker fetches a page through FetchAndExtractSinglePageAsync and queues the
' same-site links it finds. A semaphore spaces out the start of each request, and after all
' workers finish the pages are sorted and ImageDownloaderService collects their images.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Namespace Services

    ''' <summary>
    ''' サイトクロールエンジン
    ''' リンクを辿ってWebページを取得・抽出する
    '''
    ''' クロールは <see cref="CrawlAsync"/> が全体の流れをまとめ、実体は次の役割へ分離している。
    '''   ・robots.txt の取得と適用        : <see cref="LoadRobotsTxtAsync"/>
    '''   ・単一ページの取得と抽出          : <see cref="FetchAndExtractSinglePageAsync"/>
    '''   ・オンライン画像の収集            : <see cref="ImageDownloaderService.CollectOnlineImagesAsync"/>
    ''' </summary>
    Public Class SiteCrawlerService

        ''' <summary>巡回時に使用するUser-Agent。ログインを伴わない公開Webページのみを対象とする。</summary>
        Private Const CrawlerUserAgent As String = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) SiteRescueExtractor/1.0 (+https://crawler-info.example/)"

        ''' <summary>robots.txt の解釈に用いるボット名。</summary>
        Private Const BotToken As String = "SiteRescueExtractor"

        ''' <summary>単一HTMLレスポンスの読み込み上限（10MB 超は非Web資産とみなす）。</summary>
        Private Const MaxHtmlBytes As Long = 10 * 1024 * 1024

        ''' <summary>robots.txt 本体の読み込み上限（512KB）。</summary>
        Private Const MaxRobotsBytes As Long = 512 * 1024

        ''' <summary>本文抽出を担うサービス。</summary>
        Private ReadOnly _extractor As New ContentExtractorService()

        ''' <summary>オンライン画像の収集を担うサービス。</summary>
        Private ReadOnly _imageDownloader As New ImageDownloaderService()

        ''' <summary>
        ''' A shared constructor runs once, before the class is first used, and it changes the
        ''' process-wide ServicePointManager setting. When SystemDefault is in effect, the operating
        ''' system keeps choosing protocols and nothing is added.
        ''' </summary>
        Shared Sub New()
            ' 既定 (SystemDefault) 以外のプロトコルが指定されている場合は TLS 1.2 を追加で有効にする
            If ServicePointManager.SecurityProtocol <> SecurityProtocolType.SystemDefault Then
                ' The Or keeps every protocol that is already enabled and only adds TLS 1.2, so
                ' Tls Or Tls11 becomes Tls Or Tls11 Or Tls12.
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            End If
        End Sub

        ''' <summary>単一ページ取得の結果。</summary>
        Private Class PageFetchOutcome
            ''' <summary>取得したページ（非HTML等でスキップされた場合は Nothing）。</summary>
            Public Property Page As PageAsset = Nothing
            ''' <summary>リダイレクト解決後の最終 URI（相対リンク解決の基準）。</summary>
            Public Property FinalUri As Uri = Nothing
            ''' <summary>非HTML・上限超過・外部ドメインへの転送でスキップされたか。</summary>
            Public Property SkippedAsNonHtml As Boolean = False
            ''' <summary>スキップ時に記録する除外理由ログ。</summary>
            Public Property LogNote As String = String.Empty
        End Class

        ''' <summary>
        ''' ページ1件を取得して本文抽出する（並列ワーカーから呼び出す対象）。
        ''' <para>
        ''' HTML以外（画像・ZIP・動画・OCTET-STREAM 等）と転送先が外部ドメインの場合を事前に弾き、
        ''' 本文を最大 <see cref="MaxHtmlBytes"/> までに制限する。タイムアウト/通信失敗時も
        ''' 例外を外へ投げず、取得エラー相当の <see cref="PageAsset"/> を返してクロールを継続する。
        ''' キャンセルは例外を伝播させ、上位側で「中断」扱いに正規化する。
        ''' </para>
        ''' </summary>
        Private Async Function FetchAndExtractSinglePageAsync(httpClient As HttpClient,
                                                              targetUri As Uri,
                                                              rootUri As Uri,
                                                              keepRawHtml As Boolean,
                                                              cancellationToken As Threading.CancellationToken) As Task(Of PageFetchOutcome)

            ' The defaults are no page, not skipped and an empty note, so each return path below
            ' sets only the fields that differ.
            Dim outcome As New PageFetchOutcome()

            Try
                ' ResponseHeadersRead returns as soon as the headers arrive, so the redirect,
                ' Content-Type and Content-Length checks can reject a response before its body is
                ' downloaded; the Using block disposes the response on every early Return.
                Using response As HttpResponseMessage =
                    Await httpClient.GetAsync(targetUri, HttpCompletionOption.ResponseHeadersRead, cancellationToken).ConfigureAwait(False)

                    ' 最終URI（転送後のURL）を記録する
                    Dim finalUri As Uri =
                        If(response.RequestMessage IsNot Nothing AndAlso response.RequestMessage.RequestUri IsNot Nothing,
                           response.RequestMessage.RequestUri, targetUri)
                    ' After the handler follows redirects, the request URI on the response
                    ' reflects the last hop. It is stored before any skip check so that the caller
                    ' can later detect a redirect and resolve relative links against it.
                    outcome.FinalUri = finalUri

                    ' 外部ドメインへリダイレクトされた場合は除外する
                    If Not UrlNormalizer.IsSameSiteHost(rootUri.Host, finalUri.Host) Then
                        ' A redirect that leaves the site is reported as a skip, not as an error,
                        ' so the caller gives back the page slot it reserved.
                        outcome.SkippedAsNonHtml = True
                        outcome.LogNote = "[スキップ] 外部ドメインへのリダイレクトを除外: " & finalUri.AbsoluteUri
                        Return outcome
                    End If

                    ' The numeric status is captured once here and is used both for error rows and
                    ' for successfully extracted pages.
                    Dim statusCode As Integer = CInt(response.StatusCode)

                    ' Content-Type を判定する（HTML 系であることを基本とする）
                    Dim contentTypeText As String = String.Empty
                    ' The header charset, if any, is later passed to the decoder as a hint
                    ' alongside the raw bytes.
                    Dim charSetHint As String = String.Empty
                    If response.Content IsNot Nothing AndAlso response.Content.Headers.ContentType IsNot Nothing Then
                        ' The media type is lowercased so that the Contains checks below ignore
                        ' case; a header without a media type gives an empty string.
                        contentTypeText = If(response.Content.Headers.ContentType.MediaType, String.Empty).ToLowerInvariant()
                        charSetHint = If(response.Content.Headers.ContentType.CharSet, String.Empty)
                    End If

                    ' An empty content type passes, so a response without a Content-Type header is
                    ' treated as HTML. For example, image/png is skipped and application/xhtml+xml
                    ' passes. This check runs before the status check, so a 404 served as
                    ' text/plain is skipped rather than recorded as an error.
                    If Not String.IsNullOrEmpty(contentTypeText) AndAlso
                       Not contentTypeText.Contains("html") AndAlso
                       Not contentTypeText.Contains("xhtml") Then
                        ' Webページの内容を含まない非HTMLコンテンツ（画像・ZIP・動画・OCTET-STREAM 等）は除外する
                        outcome.SkippedAsNonHtml = True
                        ' The caller writes this note to the crawl log and does not count the URL
                        ' toward the page limit.
                        outcome.LogNote = $"[スキップ] 非HTMLコンテンツ ({contentTypeText}): {finalUri.AbsoluteUri}"
                        Return outcome
                    End If

                    ' 過大HTML対策：Content-Length 事前拒否 ＋ 読み込み総量の上限制限
                    If response.Content.Headers.ContentLength.HasValue AndAlso
                       response.Content.Headers.ContentLength.Value > MaxHtmlBytes Then
                        ' The response is rejected early only when the server declares a length
                        ' above 10,485,760 bytes; when no length is sent, the streaming limit
                        ' below still applies.
                        outcome.SkippedAsNonHtml = True
                        outcome.LogNote = "[スキップ] HTMLサイズ上限(10MB)超過: " & finalUri.AbsoluteUri
                        Return outcome
                    End If

                    ' The body is read even for non-success statuses, so an error response with an
                    ' oversized body ends up skipped instead of being recorded as an error row.
                    Dim isSuccessStatus As Boolean = response.IsSuccessStatusCode

                    ' The body is read under the same 10MB cap, with an idle timeout derived from
                    ' the client timeout; the check below treats a Nothing result as the cap being
                    ' exceeded.
                    Dim htmlBytes As Byte() =
                        Await HttpBodyReader.ReadAllBytesAsync(
                            response, MaxHtmlBytes, HttpBodyReader.GetBodyIdleTimeout(httpClient.Timeout),
                            cancellationToken, False).ConfigureAwait(False)

                    ' This case covers servers whose declared length is missing or smaller than
                    ' the real body.
                    If htmlBytes Is Nothing Then
                        ' ストリーム上限を超過（Content-Length を信頼できない過大コンテンツ）
                        outcome.SkippedAsNonHtml = True
                        outcome.LogNote = "[スキップ] HTMLストリーム上限超過: " & finalUri.AbsoluteUri
                        Return outcome
                    End If

                    ' ファイル保存・取得済み判定の基礎となる URL / 相対パスを正規化する
                    Dim normalizedUrl As String = UrlNormalizer.CanonicalizeUri(finalUri)
                    ' The relative path comes from the canonical final URI, so a redirected page
                    ' is filed under the address it ended up at, not the one requested.
                    Dim relativePath As String = UrlNormalizer.GetRelativePathFromUrl(normalizedUrl)

                    ' The caller counts only statuses of 400 or more, or 0, as failures, so a
                    ' non-success status below 400 is recorded here without raising the failure
                    ' count.
                    If Not isSuccessStatus Then
                        ' HTTPエラーステータスの場合は本文抽出をスキップし、取得エラーとして記録する
                        Dim failedPage As New PageAsset With {
                            .Url = normalizedUrl,
                            .RelativePath = relativePath,
                            .Title = "(取得エラー)",
                            .StatusCode = statusCode,
                            .StatusText = $"HTTP {statusCode}"
                        }
                        UrlNormalizer.AssignSinglePageHierarchy(failedPage)
                        outcome.Page = failedPage
                        Return outcome
                    End If

                    ' HTMLの文字コードを判定してデコード
                    Dim detectedEncoding As String = "UTF-8"
                    ' Decoding uses both the bytes and the header charset, and the encoding name
                    ' that results is passed to the extractor together with the text.
                    Dim htmlText As String = HtmlEncodingDetector.DecodeHtml(htmlBytes, charSetHint, detectedEncoding)

                    ' 本文と使用画像を抽出する
                    Dim page As PageAsset = _extractor.ExtractPage(htmlText, normalizedUrl, relativePath, detectedEncoding, keepRawHtml)
                    ' The extractor does not receive the status, so it is set here; the caller's
                    ' failure check and the output both read it.
                    page.StatusCode = statusCode

                    outcome.Page = page
                    Return outcome
                End Using
            Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                ' ユーザー中断はそのまま伝播させ、上位側で "中断" 扱いにする
                Throw
            Catch ex As Exception
                ' 通信失敗（タイムアウト含む）は例外を投げず、取得エラー相当の行を残して継続する
                Dim normalizedUrl As String = UrlNormalizer.CanonicalizeUri(targetUri)
                ' An HttpClient timeout raises a cancellation exception whose token is not the
                ' caller's, so the filter above lets it through and it lands here as a timeout row
                ' with status 0. The requested URI is used because the final URI may never have
                ' been known.
                Dim relativePath As String = UrlNormalizer.GetRelativePathFromUrl(normalizedUrl)
                Dim errorPage As New PageAsset With {
                    .Url = normalizedUrl,
                    .RelativePath = relativePath,
                    .Title = "(通信エラー: " & HttpBodyReader.DescribeError(ex, httpClient.Timeout) & ")",
                    .StatusCode = 0,
                    .StatusText = If(HttpBodyReader.IsTimeout(ex), "タイムアウト", "通信エラー")
                }
                UrlNormalizer.AssignSinglePageHierarchy(errorPage)
                ' An error row is returned as a page, not as a skip, so the caller keeps its page
                ' slot counted and adds one to the failure count.
                outcome.Page = errorPage
                Return outcome
            End Try
        End Function

        ''' <summary>
        ''' クロールを実行する（リンクを辿ってページを取得し、結果を集約する）
        ''' </summary>
        Public Async Function CrawlAsync(options As CrawlOptions,
                                         progress As IProgress(Of CrawlProgressInfo),
                                         cancellationToken As Threading.CancellationToken) As Task(Of SiteRescueResult)

            ' === パス正規化・スタートURL検証 ===
            Dim rootUri As Uri = Nothing
            Dim errorMessage As String = String.Empty
            ' An invalid start URL stops the crawl with an ArgumentException before any request is
            ' made.
            If Not UrlNormalizer.TryNormalizeStartUrl(options.StartUrl, rootUri, errorMessage) Then
                Throw New ArgumentException(errorMessage)
            End If

            ' Start and completion times are stored in local time.
            Dim result As New SiteRescueResult With {
                .SourceMode = ExtractionSourceMode.OnlineUrl,
                .RootTarget = rootUri.AbsoluteUri,
                .StartedAt = DateTime.Now
            }

            ' The page limit is clamped to the range 1 to 5000, so 0 becomes 1 and 8000 becomes
            ' 5000.
            Dim maxPages As Integer = Math.Max(1, Math.Min(5000, options.MaxPages))
            ' Between 1 and 5 workers run, and each worker has at most one request in flight.
            Dim maxConcurrency As Integer = Math.Max(1, Math.Min(5, options.MaxConcurrency))
            ' The interval between request starts has a floor of 100ms and no upper bound;
            ' robots.txt can raise it further below.
            Dim delayMs As Integer = Math.Max(100, options.DelayMilliseconds)
            ' The per-request timeout is clamped to between 5 and 120 seconds, and it also sets
            ' the idle timeout used when reading bodies.
            Dim timeoutSec As Integer = Math.Max(5, Math.Min(120, options.RequestTimeoutSeconds))

            ' HttpClientHandler：自動展開／自動リダイレクト・クッキー無効
            Using httpHandler As New HttpClientHandler With {
                .AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate,
                .AllowAutoRedirect = True,
                .MaxAutomaticRedirections = 5,
                .UseCookies = False
            }

                ' This single client serves robots.txt, every page and the image collection, so
                ' all of them must finish inside this Using block before the client is disposed.
                Using httpClient As New HttpClient(httpHandler) With {.Timeout = TimeSpan.FromSeconds(timeoutSec)}
                    ' TryAddWithoutValidation adds the header values as written, without the typed
                    ' header parser rejecting their format.
                    httpClient.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", CrawlerUserAgent)
                    httpClient.DefaultRequestHeaders.TryAddWithoutValidation("Accept", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8")
                    httpClient.DefaultRequestHeaders.TryAddWithoutValidation("Accept-Language", "ja,en-US;q=0.8,en;q=0.6")

                    ' === robots.txt ===
                    Dim robotsGuard As New RobotsTxtGuard()
                    ' When robots.txt is not respected, the guard is never parsed and the workers
                    ' never consult it, because the check there also tests this option.
                    If options.RespectRobotsTxt Then
                        Await LoadRobotsTxtAsync(httpClient, rootUri, robotsGuard, result.Logs, progress, cancellationToken).ConfigureAwait(False)
                        ' robots.txt の Crawl-delay に合わせて待機間隔を引き上げる（短縮はしない）
                        If robotsGuard.CrawlDelayMilliseconds > delayMs Then
                            ' Crawl-delay can only lengthen the interval: with a 500ms interval
                            ' and a Crawl-delay of 2000ms it becomes 2000ms, while a Crawl-delay
                            ' of 0 leaves it at 500ms.
                            delayMs = robotsGuard.CrawlDelayMilliseconds
                            result.Logs.Add($"[安全制御] robots.txt の Crawl-delay 指定に基づき待機間隔を {delayMs}ms に調整しました。")
                        End If
                    End If

                    ' === クロール用キュー・取得済み集合・排他用オブジェクト ===
                    Dim urlQueue As New ConcurrentQueue(Of String)()
                    ' Canonical URLs are added here when they are queued, not when they are
                    ' fetched, so the set means "seen or scheduled"; the Boolean value is never
                    ' read.
                    Dim visitedUrls As New ConcurrentDictionary(Of String, Boolean)(StringComparer.Ordinal)
                    ' A List is not thread-safe, so the workers touch it only inside SyncLock
                    ' syncRoot.
                    Dim collectedPages As New List(Of PageAsset)()
                    ' This lock guards collectedPages and result.Logs, both of which several
                    ' workers write to.
                    Dim syncRoot As New Object()

                    Dim startCanonical As String = UrlNormalizer.CanonicalizeUri(rootUri)
                    ' The start URL is marked before it is queued, so links that point back to it
                    ' are never queued a second time.
                    visitedUrls.TryAdd(startCanonical, True)
                    urlQueue.Enqueue(startCanonical)

                    result.Logs.Add($"[開始] クロール開始: {startCanonical} (間隔: {delayMs}ms / 同時接続: {maxConcurrency} / 上限: {maxPages}ページ)")

                    ' 共有可変カウンタ（Interlocked で更新する）
                    Dim processedCount As Integer = 0
                    ' This counts workers that hold a dequeued URL. An idle worker exits only when
                    ' it is 0, because a busy worker may still add new links.
                    Dim activeWorkers As Integer = 0
                    ' The count covers HTTP statuses of 400 or more, communication failures with
                    ' status 0, and one unexpected failure of the whole run.
                    Dim failedCount As Integer = 0

                    ' ページリクエストの直列化
                    Using fetchSemaphore As New Threading.SemaphoreSlim(1, 1)

                        ' 直前の取得開始時刻（全ワーカーで共有し、待機間隔の基準とする）
                        Dim lastFetchStartTime As DateTime = DateTime.MinValue

                        ' ワーカー本体の定義
                        Dim workerBody As Func(Of Task) =
                            Async Function() As Task

                                ' Cancellation is checked at the top of each pass, and it also
                                ' surfaces as exceptions from the awaited delays, the semaphore
                                ' and the fetch.
                                While Not cancellationToken.IsCancellationRequested

                                    ' 既に上限へ達している場合は終了する
                                    If Threading.Volatile.Read(processedCount) >= maxPages Then Exit While

                                    ' URL取得
                                    Dim currentTarget As String = Nothing
                                    ' A worker whose queue is empty waits and checks again rather
                                    ' than exiting, because other workers may still be about to
                                    ' add links.
                                    If Not urlQueue.TryDequeue(currentTarget) Then
                                        ' キューが空の場合
                                        ' 他ワーカーの取得中（追加予定）でなく、キューも空なら終了する
                                        If Threading.Volatile.Read(activeWorkers) = 0 AndAlso urlQueue.IsEmpty Then Exit While
                                        ' 他ワーカーの取得中はすぐ終わる可能性があるため短く待機して再確認する
                                        Await Task.Delay(80, cancellationToken).ConfigureAwait(False)
                                        ' The queue is polled every 80ms until work appears or
                                        ' every worker is idle.
                                        Continue While
                                    End If

                                    ' 取得中ワーカー数を増やす
                                    Threading.Interlocked.Increment(activeWorkers)

                                    ' The Finally below lowers activeWorkers on every path out of
                                    ' this block, including Continue While, Exit While and
                                    ' exceptions.
                                    Try
                                        ' 上限の再確認
                                        If Threading.Volatile.Read(processedCount) >= maxPages Then Exit While

                                        ' 入力URLの検証
                                        Dim currentUri As Uri = Nothing
                                        ' Queued entries are canonical absolute URLs, so this
                                        ' rarely fails; a failure drops the URL without using a
                                        ' page slot.
                                        If Not Uri.TryCreate(currentTarget, UriKind.Absolute, currentUri) Then
                                            Continue While
                                        End If

                                        ' robots.txt で巡回不可とされた対象かどうか検証する
                                        If options.RespectRobotsTxt AndAlso Not robotsGuard.IsAllowed(currentUri) Then
                                            ' A URL blocked by robots.txt is only logged, and it
                                            ' uses no page slot because the slot is reserved
                                            ' later.
                                            SyncLock syncRoot
                                                result.Logs.Add("[スキップ] robots.txt 制限により除外: " & currentTarget)
                                            End SyncLock
                                            Continue While
                                        End If

                                        ' ページリクエストを直列化し、前回の取得開始から待機間隔が経過するまで待つ
                                        Await fetchSemaphore.WaitAsync(cancellationToken).ConfigureAwait(False)
                                        Try
                                            ' The shared start time begins at DateTime.MinValue,
                                            ' so the first request waits for nothing. With a
                                            ' 1000ms interval and a previous start 300ms ago, the
                                            ' worker waits 700ms while holding the semaphore, so
                                            ' the other workers line up behind it. Request starts
                                            ' are therefore at least the interval apart, while up
                                            ' to maxConcurrency downloads can still overlap.
                                            Dim fetchElapsedMs As Double = (DateTime.UtcNow - lastFetchStartTime).TotalMilliseconds
                                            If fetchElapsedMs < delayMs Then
                                                ' Rounding up makes sure the full interval passes;
                                                ' 699.4ms of remaining time becomes a 700ms wait.
                                                Dim waitRemain As Integer = CInt(Math.Ceiling(delayMs - fetchElapsedMs))
                                                If waitRemain > 0 Then
                                                    Await Task.Delay(waitRemain, cancellationToken).ConfigureAwait(False)
                                                End If
                                            End If
                                            ' The time is recorded when the request is allowed to
                                            ' start, not when it finishes. Only the semaphore
                                            ' holder writes this shared local, so reads and writes
                                            ' never overlap.
                                            lastFetchStartTime = DateTime.UtcNow
                                        Finally
                                            ' The semaphore is released in Finally, so a
                                            ' cancellation during the wait does not leave it held
                                            ' and block the other workers.
                                            fetchSemaphore.Release()
                                        End Try

                                        ' 上限の再検証
                                        Dim currentCount As Integer = Threading.Interlocked.Increment(processedCount)
                                        ' The increment reserves a slot in one atomic step. If the
                                        ' counter is already at 10 with maxPages 10, the next
                                        ' reservation returns 11, is undone, and that worker
                                        ' stops; the dequeued URL is dropped rather than queued
                                        ' again.
                                        If currentCount > maxPages Then
                                            Threading.Interlocked.Decrement(processedCount)
                                            Exit While
                                        End If

                                        ' ページ取得と本文抽出を行う
                                        Dim fetchOutcome = Await FetchAndExtractSinglePageAsync(
                                            httpClient, currentUri, rootUri, options.SaveRawHtml, cancellationToken).ConfigureAwait(False)

                                        ' Skipped responses (non-HTML, oversized, redirected off
                                        ' the site) give their reserved slot back and so do not
                                        ' use up the page budget.
                                        If fetchOutcome Is Nothing OrElse fetchOutcome.SkippedAsNonHtml Then
                                            ' HTMLでない・ドメイン外等は巡回件数にカウントしない
                                            Threading.Interlocked.Decrement(processedCount)
                                            If fetchOutcome IsNot Nothing AndAlso Not String.IsNullOrEmpty(fetchOutcome.LogNote) Then
                                                SyncLock syncRoot
                                                    result.Logs.Add(fetchOutcome.LogNote)
                                                End SyncLock
                                            End If
                                            Continue While
                                        End If

                                        ' リダイレクト先が既に取得済みの場合は重複格納を防ぐ
                                        If fetchOutcome.FinalUri IsNot Nothing Then
                                            ' The queue holds canonical strings, so comparing
                                            ' ordinally with currentTarget detects a redirect. If
                                            ' /a redirects to /b and /b is already seen or queued,
                                            ' the result for /a is dropped and /b is handled under
                                            ' its own entry. Otherwise /b is marked so that later
                                            ' links to it are not fetched again.
                                            Dim finalCanonicalEarly As String =
                                                UrlNormalizer.CanonicalizeUri(fetchOutcome.FinalUri)
                                            If Not String.Equals(finalCanonicalEarly, currentTarget, StringComparison.Ordinal) AndAlso
                                               Not visitedUrls.TryAdd(finalCanonicalEarly, True) Then
                                                Threading.Interlocked.Decrement(processedCount)
                                                SyncLock syncRoot
                                                    result.Logs.Add($"[スキップ] リダイレクト先が取得済み（または取得予定）のため重複を除外: {currentTarget} → {finalCanonicalEarly}")
                                                End SyncLock
                                                Continue While
                                            End If
                                        End If


                                        Dim crawlPage As PageAsset = fetchOutcome.Page
                                        If crawlPage IsNot Nothing Then

                                            ' HTTPエラーステータス（4xx / 5xx）と通信エラーを失敗件数として数える
                                            If crawlPage.StatusCode >= 400 OrElse crawlPage.StatusCode = 0 Then
                                                ' Failures are counted while the page is still kept,
                                                ' so error rows appear in the results and are also
                                                ' included in ErrorCount.
                                                Threading.Interlocked.Increment(failedCount)
                                            End If

                                            ' 新規リンクを未取得キューへ追加する（上限は件数の3倍で抑止）
                                            Dim baseForLinks As Uri =
                                                If(fetchOutcome.FinalUri, currentUri)
                                            ' Links are resolved against the final URI, so the
                                            ' relative links of a redirected page resolve from
                                            ' where the page actually ended up.
                                            For Each candidateLink As String In crawlPage.DiscoveredLinks
                                                ' The visited set includes queued URLs, so with
                                                ' maxPages 100 no more links are added once it holds
                                                ' 300 entries. The check and the add are separate
                                                ' steps, so workers running at once can go slightly
                                                ' past the cap.
                                                If visitedUrls.Count >= maxPages * 3 Then Exit For
                                                Dim normalizedCandidate As String = String.Empty
                                                If UrlNormalizer.TryResolveCrawlablePageUrl(
                                                    baseForLinks, rootUri, candidateLink, normalizedCandidate) Then
                                                    ' TryAdd is atomic, so a link that two workers find
                                                    ' at the same moment is queued only once.
                                                    If visitedUrls.TryAdd(normalizedCandidate, True) Then
                                                        urlQueue.Enqueue(normalizedCandidate)
                                                    End If
                                                End If
                                            Next

                                            ' 表示順・ファイル名を確定し、排他区間で取得済みページへ登録する
                                            Dim logLine As String
                                            SyncLock syncRoot
                                                ' The index comes from the list size under the lock,
                                                ' so indexes run from 1 to n in registration order.
                                                ' That order can differ from the order of the slot
                                                ' counter.
                                                crawlPage.Index = collectedPages.Count + 1
                                                ' The file base name includes the index, so two
                                                ' pages that map to the same relative path still get
                                                ' separate file names.
                                                Dim fileBaseName As String = UrlNormalizer.BuildSafePageFileBaseName(crawlPage.Index, crawlPage.RelativePath)
                                                crawlPage.SavedTextFileName = fileBaseName & ".txt"
                                                crawlPage.SavedRawHtmlFileName = fileBaseName & ".html"
                                                ' Pages are added only inside the lock; after the
                                                ' workers finish, the list is read without locking.
                                                collectedPages.Add(crawlPage)
                                                logLine = $"[取得 {crawlPage.Index}] {crawlPage.RelativePath} ({crawlPage.CharacterCount}字 / 画像{crawlPage.ImageCount}枚)"
                                                result.Logs.Add(logLine)
                                            End SyncLock

                                            ' 進捗報告
                                            If progress IsNot Nothing Then
                                                ' 目標件数は上限と現在のキュー件数から算出し、進捗率は 95% で頭打ちにする
                                                Dim targetCount As Integer =
                                                    Math.Min(maxPages, Math.Max(currentCount, currentCount + urlQueue.Count))
                                                ' The target is the page limit or the number of
                                                ' pages done plus the queue length, whichever is
                                                ' smaller. With max 100, 10 pages done and 30
                                                ' queued, the target is 40 and the percentage is
                                                ' 10*95\40 = 23; it never goes above 95.
                                                Dim percentage As Integer =
                                                    Math.Min(95, (currentCount * 95) \ Math.Max(1, targetCount))
                                                progress.Report(New CrawlProgressInfo With {
                                                    .ProcessedPages = currentCount,
                                                    .TotalQueuedOrTarget = targetCount,
                                                    .MaxPages = maxPages,
                                                    .CurrentTarget = crawlPage.Url,
                                                    .PhaseMessage = $"ページ巡回中 ({currentCount} / {targetCount} ページ)",
                                                    .LatestPage = crawlPage,
                                                    .LogLine = logLine,
                                                    .Percentage = percentage
                                                })
                                            End If
                                        End If

                                    Finally
                                        ' 取得中ワーカー数を減らす
                                        Threading.Interlocked.Decrement(activeWorkers)
                                    End Try

                                End While

                            End Function

                        ' === 実行 ===
                        Try
                            ' 最大同時接続数分のワーカーを並列に起動して待機する
                            Dim workerTasks As New List(Of Task)()
                            ' One task is started for each permitted connection, and all of them
                            ' run the same loop against the shared queue.
                            For workerIndex As Integer = 0 To maxConcurrency - 1
                                workerTasks.Add(Task.Run(workerBody))
                            Next
                            ' WhenAll waits for every worker before it throws. A run that only had
                            ' cancellations raises a cancellation exception, while a worker fault
                            ' raises that fault; in either case the flag set after this block
                            ' still marks the run as cancelled.
                            Await Task.WhenAll(workerTasks).ConfigureAwait(False)
                        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                            ' ユーザー中断は例外として伝播せず、ここまでに取得済みのページを結果に残す
                            result.WasCancelled = True
                            ' Cancellation ends here without an exception, so the caller still
                            ' receives the partial result and its pages.
                            result.Logs.Add("[中断] ユーザー操作によりクロールを停止しました。取得済みデータを保持します。")
                        Catch ex As Exception
                            ' 予期しない失敗は巡回全体を止めるが、取得済みデータはそのまま保持して処理する
                            Threading.Interlocked.Increment(failedCount)
                            ' The other workers have already finished by the time this runs, so
                            ' everything they registered is kept, and the message of the first
                            ' fault is logged.
                            result.Logs.Add("[エラー] 予期しないエラーにより巡回を中断しました（取得済みデータは保持します）: " & ex.Message)
                        End Try

                    End Using

                    ' 中断要求があった場合は中断扱いにする
                    If cancellationToken.IsCancellationRequested Then result.WasCancelled = True

                    ' === 取得済みページを登録順へ並べる ===
                    result.Pages = collectedPages.OrderBy(Function(p) p.Index).ToList()
                    ' This is read after every worker has finished, so a plain read of the counter
                    ' is enough.
                    result.ErrorCount = failedCount

                    ' === ページ取得が実行された場合 ===
                    If result.Pages.Count > 0 Then

                        ' 巡回段階で中断されていたかを記録する
                        Dim wasCancelled As Boolean = result.WasCancelled

                        ' The earlier value of the flag is kept in wasCancelled, so a cancellation
                        ' during image collection does not also start the listing-only pass below.
                        If Not result.WasCancelled Then
                            ' 取得済みページで使用されている画像を収集する
                            Try
                                ' The same client and token are passed on, so image collection
                                ' uses the crawl's timeout and headers and stops when the user
                                ' cancels.
                                result.UniqueImages =
                                    Await _imageDownloader.CollectOnlineImagesAsync(result.Pages, httpClient, options, progress, result.Logs, cancellationToken).ConfigureAwait(False)
                            Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                                ' After a stop during images, the list comes from the pages
                                ' already held, and the log reports how many images had
                                ' downloaded.
                                result.WasCancelled = True
                                ' 停止時は画像処理をキャンセルし、取得済み画像を保持する
                                result.UniqueImages = ImageDownloaderService.CollectImagesAfterCancel(result.Pages)

                                ' キャンセルログ
                                result.Logs.Add($"[中断] 画像ダウンロード中に停止されました。停止前に取得した画像 {result.UniqueImages.Where(Function(x) x.IsDownloaded).Count} 件は保持します。")

                            End Try
                        End If

                        ' This runs only when the stop came during page crawling; it lists the
                        ' images of the collected pages without downloading them.
                        If wasCancelled Then

                            ' 巡回中に停止された場合は画像をダウンロードせず、画像一覧だけを収集する
                            Dim configOptions As New CrawlOptions With {.DownloadImages = False}

                            ' CancellationToken.None lets this listing pass run even though the
                            ' caller's token is already cancelled, and a Nothing progress sends no
                            ' further reports.
                            result.UniqueImages = Await _imageDownloader.CollectOnlineImagesAsync(result.Pages, httpClient, configOptions, Nothing, result.Logs, Threading.CancellationToken.None).ConfigureAwait(False)

                            ' Images are marked as not fetched only when the user had asked for
                            ' downloads, so a crawl that never asked for them shows no such
                            ' status.
                            If options.DownloadImages Then
                                For Each imageAsset In result.UniqueImages
                                    imageAsset.StatusMessage = "未取得（停止のため）"
                                Next
                            End If

                        End If

                    End If

                End Using

            End Using

            ' This is set after the HTTP client has been disposed, so the duration includes image
            ' collection.
            result.CompletedAt = DateTime.Now
            result.Logs.Add($"[完了] 救出対象ページ: {result.Pages.Count} 件 / 重複排除画像: {result.UniqueImages.Count} 件")
            Return result
        End Function

        ''' <summary>
        ''' オリジンルートの robots.txt を取得し RobotsTxtGuard へ適用する。
        ''' 正常に取得できない場合は標準の安全制御で継続する。キャンセルは呼び出し側へ伝播する。
        ''' </summary>
        Private Shared Async Function LoadRobotsTxtAsync(httpClient As HttpClient,
                                                         rootUri As Uri,
                                                         guard As RobotsTxtGuard,
                                                         logs As IList(Of String),
                                                         progress As IProgress(Of CrawlProgressInfo),
                                                         cancellationToken As Threading.CancellationToken) As Task
            ' The leading slash makes the path resolve from the root of the host, so a start URL
            ' under /docs/ still reads the robots.txt at the root of the host.
            Dim robotsUri As New Uri(rootUri, "/robots.txt")

            ' This early fixed percentage is reported before any page progress begins.
            If progress IsNot Nothing Then
                progress.Report(New CrawlProgressInfo With {
                    .PhaseMessage = "robots.txt を確認中...",
                    .CurrentTarget = robotsUri.AbsoluteUri,
                    .Percentage = 2
                })
            End If

            Try
                Using response As HttpResponseMessage =
                    Await httpClient.GetAsync(robotsUri, HttpCompletionOption.ResponseHeadersRead, cancellationToken).ConfigureAwait(False)
                    ' Any non-success status leaves the guard unparsed, and the crawl then goes on
                    ' under its default state.
                    If response.IsSuccessStatusCode Then
                        Dim robotsCharSet As String = String.Empty
                        If response.Content.Headers.ContentType IsNot Nothing Then
                            robotsCharSet = If(response.Content.Headers.ContentType.CharSet, String.Empty)
                        End If

                        ' The body is capped at 524,288 bytes, with the same idle timeout that
                        ' page reads use.
                        Dim robotsBytes As Byte() =
                            Await HttpBodyReader.ReadAllBytesAsync(
                                response, MaxRobotsBytes, HttpBodyReader.GetBodyIdleTimeout(httpClient.Timeout),
                                cancellationToken, True).ConfigureAwait(False)

                        ' 上限に達した場合は、途中行が規則として誤適用されないよう最後の改行までで打ち切る
                        Dim sizeLimitReached As Boolean = (robotsBytes.Length >= MaxRobotsBytes)
                        ' A body that reaches the cap may end partway through a rule, so it is cut
                        ' back to a line boundary.
                        If sizeLimitReached Then
                            ' If the cap is hit and the last LF byte is at offset 524,200, the
                            ' array is resized to 524,201 bytes, dropping the 87-byte partial
                            ' line. When the buffer has no LF at all, it is kept whole.
                            Dim lastLineBreak As Integer = Array.LastIndexOf(robotsBytes, CByte(&HA))
                            If lastLineBreak >= 0 Then
                                Array.Resize(robotsBytes, lastLineBreak + 1)
                            End If
                        End If

                        Dim detectedTextEncoding As String = String.Empty
                        ' The HTML decoder is reused here, with the header charset as its hint.
                        Dim robotsText As String = HtmlEncodingDetector.DecodeHtml(robotsBytes, robotsCharSet, detectedTextEncoding)

                        ' Rules are read for the crawler's own bot token, and the guard then
                        ' serves IsAllowed checks and the Crawl-delay value.
                        guard.Parse(robotsText, BotToken)

                        If sizeLimitReached Then
                            logs.Add("[robots.txt] 取得完了・サイズが上限（512KB）に達したため、先頭 512KB のクロール許可ルールを適用しました。")
                        Else
                            logs.Add("[robots.txt] 取得完了・クロール許可ルールを適用しました。")
                        End If
                    Else
                        ' 404 等は「robots.txt 未設置」とみなし、標準の安全制御で進行する
                        logs.Add($"[robots.txt] 未設置または応答なし (HTTP {CInt(response.StatusCode)})。標準の安全制御で巡回します。")
                    End If
                End Using
            Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                ' A cancellation by the user is passed up so that CrawlAsync can record the run as
                ' cancelled.
                Throw
            Catch ex As Exception
                ' Other failures, including timeouts, are only logged, and the crawl continues
                ' with the guard unparsed.
                logs.Add("[robots.txt] 確認スキップ (" & HttpBodyReader.DescribeError(ex, httpClient.Timeout) & ")。標準の安全制御で巡回します。")
            End Try
        End Function

    End Class

End Namespace

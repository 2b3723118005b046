' Scans a local folder tree for HTML files and turns each one into an extracted page, then
' resolves the images those pages reference. EnumerateHtmlFilesSafe walks the directories
' depth-first up to a page limit. It then orders the files so that the root index page comes
' first. ScanFolderAsync decodes and extracts each file on a worker thread. It gives each page a
' web-style relative path built by BuildRelativeWebPath, records logs, errors and progress on a
' single SiteRescueResult, and finally hands all pages plus a page-to-file map to the image
' downloader.
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Namespace Services
    ''' <summary>
    ''' オフラインのローカルフォルダをスキャンしてコンテンツを抽出するサービス
    ''' </summary>
    Public Class OfflineFolderScannerService
        ''' <summary>
        ''' 解析対象とする標準HTML拡張子
        ''' </summary>
        Private Shared ReadOnly TargetHtmlExtensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            ".html", ".htm", ".shtml", ".xhtml"
        }

        ''' <summary>
        ''' One extractor and one downloader belong to each service instance and are reused for
        ''' every file of every scan it runs.
        ''' </summary>
        Private ReadOnly _extractor As New ContentExtractorService()
        Private ReadOnly _imageDownloader As New ImageDownloaderService()

        ''' <summary>
        ''' ローカルフォルダ内のHTMLファイルをセーフに列挙する（再帰・最大ページ数制限）
        ''' </summary>
        Private Shared Function EnumerateHtmlFilesSafe(rootFolder As String, maxPages As Integer) As List(Of String)
            Dim result As New List(Of String)
            ' An explicit stack gives a depth-first walk, so deep folder trees cannot cause
            ' recursion overflow.
            Dim dirStack As New Stack(Of String)()
            dirStack.Push(rootFolder)
            ' Clamps the limit to the range 1..10000: maxPages 0 gives 1, 200 gives 200, and 50000
            ' gives 10000.
            Dim safeLimit = Math.Max(1, Math.Min(10000, maxPages)) ' 安全なファイルスキャン上限

            While dirStack.Count > 0 AndAlso result.Count < safeLimit
                Dim currentDir = dirStack.Pop()
                ' 展開・テンプレートディレクトリは対象外とする
                Dim folderName = Path.GetFileName(currentDir)
                ' Folders named raw_html or .git are popped but neither scanned nor descended
                ' into, so their whole subtree is skipped.
                If String.Equals(folderName, "raw_html", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(folderName, ".git", StringComparison.OrdinalIgnoreCase) Then
                    Continue While
                End If
                Try
                    ' 拡張子を見てHTMLファイルを追加
                    Dim files = Directory.GetFiles(currentDir)
                    ' Sorting makes the walk deterministic, which matters because the limit
                    ' decides which files make the cut.
                    Array.Sort(files, StringComparer.OrdinalIgnoreCase)
                    For Each filePath In files
                        Dim ext = Path.GetExtension(filePath)
                        If TargetHtmlExtensions.Contains(ext) Then
                            result.Add(filePath)
                            ' Exit While leaves both the file loop and the directory loop, so no
                            ' more folders are read once the limit is hit.
                            If result.Count >= safeLimit Then Exit While
                        End If
                    Next

                    ' サブディレクトリをスタックに積む
                    Dim subDirs = Directory.GetDirectories(currentDir)
                    ' 逆順にスタックへ積むことで出力時の順序を安定させる
                    Array.Sort(subDirs, StringComparer.OrdinalIgnoreCase)
                    ' Pushing in reverse alphabetical order means the alphabetically first
                    ' subfolder is popped next. If GetFiles throws, the whole folder is skipped.
                    ' If only GetDirectories throws, files already added are kept but the
                    ' subfolders are not visited.
                    For i = subDirs.Length - 1 To 0 Step -1
                        dirStack.Push(subDirs(i))
                    Next
                Catch
                    ' アクセス拒否等のスキャンエラーは安全に無視する
                End Try
            End While

            ' Re-sorts the collected files by their web path. The walk order therefore only
            ' affects which files are kept, not the final order.
            Return result.OrderBy(Function(p) GetSortOrderKey(rootFolder, p), StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        ''' <summary>
        ''' ローカルストレージ上のファイルパスを論理的なサイトアドレスに整形
        ''' </summary>
        Private Shared Function GetSortOrderKey(rootFolder As String, fullPath As String) As String
            Dim relativeWebPath = BuildRelativeWebPath(rootFolder, fullPath)
            ' Only the root index page maps to "/". The "0000_" prefix sorts it before every
            ' "0001_" key: "0000_/" comes ahead of "0001_/about.html".
            If relativeWebPath = "/" Then
                Return "0000_/"
            End If
            Return "0001_" & relativeWebPath
        End Function

        Private Shared Function BuildRelativeWebPath(rootFolder As String, fullFilePath As String) As String
            ' Strips the root prefix and any leading separators, which works whether or not
            ' rootFolder ends with a separator. For example, root C:\site and file
            ' C:\site\docs\a.htm give "docs\a.htm", which becomes "/docs/a.htm".
            Dim relativePath = fullFilePath.Substring(rootFolder.Length).TrimStart(Path.DirectorySeparatorChar, "/"c)
            Dim relativeWebPath = "/" & relativePath.Replace(Path.DirectorySeparatorChar, "/"c)
            ' Only the top-level index.html or index.htm collapses to "/"; "/sub/index.html" is
            ' returned unchanged.
            If String.Equals(relativeWebPath, "/index.html", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(relativeWebPath, "/index.htm", StringComparison.OrdinalIgnoreCase) Then
                Return "/"
            End If
            Return relativeWebPath
        End Function

        ''' <summary>
        ''' ローカルフォルダの非同期スキャンおよび各ファイルの解析処理
        ''' </summary>
        Public Async Function ScanFolderAsync(options As CrawlOptions, progress As IProgress(Of CrawlProgressInfo), cancellationToken As CancellationToken) As Task(Of SiteRescueResult)
            ' 1. インプットフォルダの有効性と解決
            If String.IsNullOrWhiteSpace(options.LocalRootFolder) OrElse Not Directory.Exists(options.LocalRootFolder) Then
                ' Validation runs before any work is queued, so a bad folder surfaces as an
                ' exception from the call itself.
                Throw New DirectoryNotFoundException("指定されたローカルHTMLフォルダが見つかりません。")
            End If
            Dim rootFolder = UrlNormalizer.NormalizeFolderPath(options.LocalRootFolder)
            Dim result As New SiteRescueResult() With {
                .SourceMode = ExtractionSourceMode.OfflineFolder,
                .RootTarget = rootFolder,
                .StartedAt = DateTime.Now
            }

            ' Passing the token to Task.Run means a token already cancelled before start makes the
            ' await throw. Once running, cancellation is checked per file and a partial result is
            ' returned instead.
            Return Await Task.Run(Function()
                                      ' 2. 目標ファイルの列挙（再帰・最大数チェック付き）
                                      Dim htmlFiles = EnumerateHtmlFilesSafe(rootFolder, options.MaxPages)
                                      result.Logs.Add($"[ローカル解析] 対象フォルダ: {rootFolder} (検出HTMLファイル: {htmlFiles.Count} 件)")

                                      ' Keyed by the page object, this map lets the image resolver
                                      ' find the source file each page came from.
                                      Dim localFilesMap As New Dictionary(Of PageAsset, String)()
                                      Dim totalTargets = htmlFiles.Count
                                      Dim currentProcessing = 0

                                      ' 3. 各ファイルの読み込み・文字コード解決・解析抽出
                                      For Each filePath In htmlFiles
                                          ' The check runs before each file, so the file currently
                                          ' being processed always finishes before the loop stops.
                                          If cancellationToken.IsCancellationRequested Then
                                              result.WasCancelled = True
                                              result.Logs.Add("[中断] ユーザー操作によりローカル解析を停止しました。")
                                              Exit For
                                          End If

                                          currentProcessing += 1
                                          Try
                                              ' 生のバイト列を読み込み、HTML内部の指定も参照してデコード
                                              Dim rawBytes = File.ReadAllBytes(filePath)
                                              Dim encodingName = "UTF-8"
                                              ' The variable starts as "UTF-8" and is passed to
                                              ' the decoder with an empty second argument.
                                              ' Whatever it holds afterwards is what the extractor
                                              ' receives and the log line reports.
                                              Dim htmlContent = HtmlEncodingDetector.DecodeHtml(rawBytes, String.Empty, encodingName)

                                              ' ローカルパスを論理的相対パスへ変換（オフライン識別子）
                                              Dim relativeWebPath = BuildRelativeWebPath(rootFolder, filePath)
                                              Dim offlineUrl = "local://" & relativeWebPath

                                              Dim page = _extractor.ExtractPage(htmlContent, offlineUrl, relativeWebPath, encodingName, options.SaveRawHtml)
                                              ' The index is based on pages actually added, so
                                              ' files that failed leave no gaps.
                                              ' currentProcessing, by contrast, counts every
                                              ' attempt.
                                              page.Index = result.Pages.Count + 1
                                              page.LocalSourceFilePath = filePath
                                              ' The text and raw-HTML file names share one base
                                              ' built from the index and the relative path.
                                              Dim fileBaseName = UrlNormalizer.BuildSafePageFileBaseName(page.Index, page.RelativePath)
                                              page.SavedTextFileName = fileBaseName & ".txt"
                                              page.SavedRawHtmlFileName = fileBaseName & ".html"

                                              result.Pages.Add(page)
                                              localFilesMap(page) = filePath ' 重複解析・画像相対構築時のマッピング用

                                              Dim logLine = $"[ローカル抽出 {page.Index}] {page.RelativePath} ({page.CharacterCount}字 / 画像{page.ImageCount}枚 / {encodingName})"
                                              result.Logs.Add(logLine)

                                              If progress IsNot Nothing Then
                                                  ' Integer progress is scaled to at most 95 during
                                                  ' this loop. For example, file 3 of 7 gives 285 \ 7
                                                  ' = 40, and the last file gives exactly 95.
                                                  Dim percentage = Math.Min(95, (currentProcessing * 95) \ Math.Max(1, totalTargets))
                                                  progress.Report(New CrawlProgressInfo() With {
                                                      .ProcessedPages = currentProcessing,
                                                      .TotalQueuedOrTarget = totalTargets,
                                                      .MaxPages = totalTargets,
                                                      .CurrentTarget = relativeWebPath,
                                                      .PhaseMessage = $"ローカルHTMLを解析中 ({currentProcessing} / {totalTargets})",
                                                      .LatestPage = page,
                                                      .LogLine = logLine,
                                                      .Percentage = percentage
                                                  })
                                              End If

                                          Catch ex As Exception
                                              ' A failing file is counted and logged, and the loop
                                              ' continues with the next file.
                                              result.ErrorCount += 1
                                              result.Logs.Add($"[エラー] {filePath}: {ex.Message}")
                                          End Try
                                      Next

                                      ' 4. 重複画像の統合解析と一覧構築
                                      If result.Pages.Count > 0 Then
                                          ' Image resolution is skipped entirely when no page was
                                          ' extracted, leaving UniqueImages at its initial value.
                                          result.UniqueImages = _imageDownloader.ResolveOfflineImages(result.Pages, rootFolder, localFilesMap, options.DownloadImages, result.Logs)
                                      End If

                                      ' CompletedAt is set after image resolution, so the recorded
                                      ' duration covers both phases.
                                      result.CompletedAt = DateTime.Now
                                      result.Logs.Add($"[完了] ローカル抽出ページ: {result.Pages.Count} 件 / 検出画像: {result.UniqueImages.Count} 件")
                                      Return result
                                  End Function, cancellationToken).ConfigureAwait(False)
        End Function
    End Class
End Namespace

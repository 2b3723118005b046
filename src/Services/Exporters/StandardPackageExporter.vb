' Exports a rescued site into a folder package: one text document per page under pages, an
' optional raw_html copy of each page's source, a site_inventory.csv ledger and the unique images
' under images. ExportAsync does all file work on a background task, writing pages first, then the
' CSV, then the images, and checks the cancellation token before each step. Per-page file names
' and indexes are filled in during the page pass and reused by the CSV. Image outcome counts and
' the raw-HTML flag are kept in instance fields, so callers read them after the call finishes.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Namespace Services.Exporters
    Public Class StandardPackageExporter
        Implements ISiteExporter

        ''' <summary>
        ''' Caps how many individual image write errors go into result.Logs; any further errors are
        ''' reported as a single summary line.
        ''' </summary>
        Private Const MaxFailureLogLines As Integer = 20

        '！ 画像ファイル実保存件数・未取得件数・書き込み失敗件数の集計（LastSavedImageCount / LastUnsavedImageCount / LastFailedImageCount 各プロパティ参照）
        Public ReadOnly Property ExporterName As String Implements ISiteExporter.ExporterName
            Get
                Return "標準救出パッケージ出力（CSV台帳＋本文テキスト＋画像一式＋生HTML）"
            End Get
        End Property

        ''' <summary>
        ''' These four fields describe only the most recent ExportAsync call on this instance and
        ''' are reset at its start.
        ''' </summary>
        Private _lastSavedImageCount As Integer = 0
        Private _lastUnsavedImageCount As Integer = 0
        Private _lastFailedImageCount As Integer = 0
        Private _lastWroteRawHtml As Boolean = False

        Public ReadOnly Property LastSavedImageCount As Integer
            Get
                Return _lastSavedImageCount
            End Get
        End Property

        Public ReadOnly Property LastUnsavedImageCount As Integer
            Get
                Return _lastUnsavedImageCount
            End Get
        End Property

        Public ReadOnly Property LastFailedImageCount As Integer
            Get
                Return _lastFailedImageCount
            End Get
        End Property

        Public ReadOnly Property LastWroteRawHtml As Boolean
            Get
                Return _lastWroteRawHtml
            End Get
        End Property

        Public Async Function ExportAsync(result As SiteRescueResult, outputDirectory As String, options As CrawlOptions, progress As IProgress(Of CrawlProgressInfo), cancellationToken As CancellationToken) As Task Implements ISiteExporter.ExportAsync
            ' Both checks run before any directory is created, so invalid input leaves the file
            ' system untouched.
            If result Is Nothing OrElse result.Pages.Count = 0 Then
                Throw New InvalidOperationException("出力対象のページデータがありません。先に解析・救出を実行してください。")
            End If
            If String.IsNullOrWhiteSpace(outputDirectory) Then
                Throw New ArgumentException("出力先フォルダを指定してください。")
            End If

            ' The counters are reset here but only assigned their final values after the image
            ' loop, so a cancelled or failed export leaves them at zero.
            _lastSavedImageCount = 0
            _lastUnsavedImageCount = 0
            _lastFailedImageCount = 0
            _lastWroteRawHtml = False

            Await Task.Run(Sub()
                               Directory.CreateDirectory(outputDirectory)
                               Dim pagesDir As String = Path.Combine(outputDirectory, "pages")
                               Dim imagesDir As String = Path.Combine(outputDirectory, "images")
                               Dim rawHtmlDir As String = Path.Combine(outputDirectory, "raw_html")
                               Directory.CreateDirectory(pagesDir)
                               Directory.CreateDirectory(imagesDir)

                               ' 生HTML保存：オプション有効時かつ生HTMLを持つページがある場合のみ raw_html フォルダを作成する
                               Dim wroteRawHtml As Boolean = options.SaveRawHtml AndAlso result.Pages.Any(Function(p) Not String.IsNullOrEmpty(p.RawHtml))
                               If wroteRawHtml Then
                                   Directory.CreateDirectory(rawHtmlDir)
                               End If
                               _lastWroteRawHtml = wroteRawHtml

                               ' Passing True makes every text, HTML and CSV file start with a
                               ' UTF-8 byte order mark, which helps spreadsheet tools detect the
                               ' encoding of the Japanese text.
                               Dim utf8WithBom As New UTF8Encoding(True)

                               ' Progress units are one per page, one for the CSV and one per
                               ' unique image. For example, 3 pages and 5 images give 9 units, and
                               ' after the CSV completed is 4, which reports 44 percent.
                               Dim totalUnits As Integer = 1 + result.Pages.Count + result.UniqueImages.Count
                               Dim completed As Integer = 0

                               ' A local root is set only when the source is an offline folder. It
                               ' limits which local image files may be copied into the package.
                               Dim localRootFolder As String = If(result.SourceMode = ExtractionSourceMode.OfflineFolder, result.RootTarget, String.Empty)

                               For i As Integer = 0 To result.Pages.Count - 1
                                   cancellationToken.ThrowIfCancellationRequested()

                                   Dim page As PageAsset = result.Pages(i)
                                   ' Pages without a positive index are numbered by their 1-based
                                   ' position. Both the file name and the CSV No column use this
                                   ' index.
                                   If page.Index <= 0 Then
                                       page.Index = i + 1
                                   End If
                                   ' A base name is built only when no text file name exists yet,
                                   ' so names already assigned are kept. The .txt and .html names
                                   ' share one base.
                                   If String.IsNullOrWhiteSpace(page.SavedTextFileName) Then
                                       Dim bn As String = UrlNormalizer.BuildSafePageFileBaseName(page.Index, page.RelativePath)
                                       page.SavedTextFileName = bn & ".txt"
                                       page.SavedRawHtmlFileName = bn & ".html"
                                   End If

                                   Dim textSavePath As String = Path.Combine(pagesDir, page.SavedTextFileName)
                                   Dim documentText As String = BuildPageDocumentText(page, localRootFolder)
                                   ' Existing files with the same name are overwritten.
                                   File.WriteAllText(textSavePath, documentText, utf8WithBom)

                                   ' 生HTML保存（オプション時のみ）
                                   If wroteRawHtml AndAlso Not String.IsNullOrEmpty(page.RawHtml) Then
                                       File.WriteAllText(Path.Combine(rawHtmlDir, page.SavedRawHtmlFileName), page.RawHtml, utf8WithBom)
                                   End If

                                   completed += 1
                                   ReportExportProgress(progress, completed, totalUnits, "pages\" & page.SavedTextFileName, "ページ原稿テキストを書き出し中...")
                               Next

                               ' The CSV is written after the page loop because it reads the Index
                               ' and SavedTextFileName values that the loop may have just
                               ' assigned.
                               cancellationToken.ThrowIfCancellationRequested()

                               WriteInventoryCsv(Path.Combine(outputDirectory, "site_inventory.csv"), result.Pages, utf8WithBom)
                               completed += 1
                               ReportExportProgress(progress, completed, totalUnits, "site_inventory.csv", "サイト台帳CSVを出力中...")

                               ' 画像の書き込み・ローカルコピーを行い、保存・未取得・失敗件数を直接集計
                               Dim savedImageCount As Integer = 0
                               Dim unsavedImageCount As Integer = 0
                               Dim failedImageCount As Integer = 0
                               Dim failureLogLines As New List(Of String)

                               ' Image data in memory takes priority over copying a local file. An
                               ' image with neither counts as unsaved, not failed. Only exceptions
                               ' count as failures, and one bad image never stops the loop.
                               For Each img As ImageAsset In result.UniqueImages
                                   cancellationToken.ThrowIfCancellationRequested()
                                   Try
                                       Dim imgSavePath As String = Path.Combine(imagesDir, img.SavedFileName)
                                       If img.ImageData IsNot Nothing AndAlso img.ImageData.Length > 0 Then
                                           File.WriteAllBytes(imgSavePath, img.ImageData)
                                           savedImageCount += 1
                                       ElseIf IsLocalImageToCopy(img, localRootFolder) Then
                                           ' The third argument allows an existing file in images
                                           ' to be overwritten.
                                           File.Copy(img.LocalSourceFilePath, imgSavePath, True)
                                           savedImageCount += 1
                                       Else
                                           unsavedImageCount += 1
                                       End If
                                   Catch ex As Exception
                                       failedImageCount += 1
                                       If failureLogLines.Count < MaxFailureLogLines Then
                                           failureLogLines.Add($"[出力エラー] images\{img.SavedFileName}: {ex.Message}")
                                       End If
                                   End Try

                                   completed += 1
                                   ReportExportProgress(progress, completed, totalUnits, "images\" & img.SavedFileName, "画像ファイルを保存中...")
                               Next

                               _lastSavedImageCount = savedImageCount
                               _lastUnsavedImageCount = unsavedImageCount
                               _lastFailedImageCount = failedImageCount

                               ' The summary line is added before the individual error lines, so
                               ' the log reads as a total followed by its details.
                               result.Logs.Add($"[出力] {outputDirectory} へ保存しました：ページ {result.Pages.Count} 件 / 画像 {savedImageCount} 件（未取得のため保存なし {unsavedImageCount} 件・書き込み失敗 {failedImageCount} 件）")
                               result.Logs.AddRange(failureLogLines)
                               ' With 25 failures, the first 20 get their own lines and this adds
                               ' one line for the remaining 5.
                               If failedImageCount > failureLogLines.Count Then
                                   result.Logs.Add($"[出力エラー] ほか {failedImageCount - failureLogLines.Count} 件の画像も書き込めませんでした。")
                               End If
                           End Sub, cancellationToken).ConfigureAwait(False)
        End Function

        '！ BuildPageDocumentText の画像一覧判定：「images フォルダへ実際に書き込まれるか」と一致させる（保存予定と宣言しながら
        ' 書き込まれない画像に対して SavedFileName を列挙するとパッケージ内リンクが死にリンクになるため）。
        '   1. 画像データ（ImageData）を保持しているもの、または 2. 保存済みローカル画像パスが選択ルート配下にあるもの
        Private Shared Function WillBeSaved(img As ImageAsset, localRootFolder As String) As Boolean
            ' These are the same two conditions the image loop uses to decide whether to write or
            ' copy a file.
            Return (img.ImageData IsNot Nothing AndAlso img.ImageData.Length > 0) OrElse IsLocalImageToCopy(img, localRootFolder)
        End Function

        '！ site_inventory.csv のフィールドを引用符で囲む。中に引用符があればダブルクォートエスケープする
        ' CSV行中では , " 改行 タブ は引用符内でもリテラルとして扱われる。さらに数式インジェクション防止として
        ' =、+、-、@、タブ、CR で始まるフィールドの先頭にアポストロフィを付加して Excel が数式として評価しないようにする
        Private Shared Function NeutralizeFormulaPrefix(value As String) As String
            ' Null and empty values are returned unchanged because there is no first character to
            ' check.
            If String.IsNullOrEmpty(value) Then
                Return value
            End If

            Select Case value(0)
                Case "="c, "+"c, "-"c, "@"c, ControlChars.Tab, ControlChars.Cr
                    ' An apostrophe is prepended rather than the character being removed, so the
                    ' original text is still visible. For example, =SUM(A1) becomes '=SUM(A1).
                    Return "'" & value
                Case Else
                    Return value
            End Select
        End Function

        ''' <summary>
        ''' Every text field is wrapped in quotes, including empty ones, which become a pair of
        ''' quotes. For example, a"b becomes "a""b" after prefix handling. Because of the quoting,
        ''' embedded commas and line breaks stay inside the field.
        ''' </summary>
        Private Shared Function EscapeCsvField(value As String) As String
            If String.IsNullOrEmpty(value) Then Return """"""
            Dim escaped As String = NeutralizeFormulaPrefix(value).Replace("""", """""")
            Return """" & escaped & """"
        End Function

        Private Shared Sub WriteInventoryCsv(csvPath As String, pages As IList(Of PageAsset), utf8WithBom As Encoding)
            Dim sb As New StringBuilder()
            sb.AppendLine("No,URL,階層パス,title,meta description,H1,文字数,画像枚数,本文ファイル,文字コード,ステータス")
            For Each page As PageAsset In pages
                ' Numeric columns skip escaping and use the invariant culture, so they never
                ' contain group separators or culture-specific digits that could break the comma
                ' layout. The file path column repeats the pages\ prefix used in progress reports.
                Dim line As String = String.Join(",", New String() {page.Index.ToString(System.Globalization.CultureInfo.InvariantCulture), EscapeCsvField(page.Url), EscapeCsvField(page.RelativePath), EscapeCsvField(page.Title), EscapeCsvField(page.MetaDescription), EscapeCsvField(page.PrimaryH1), page.CharacterCount.ToString(System.Globalization.CultureInfo.InvariantCulture), page.ImageCount.ToString(System.Globalization.CultureInfo.InvariantCulture), EscapeCsvField("pages\" & page.SavedTextFileName), EscapeCsvField(page.EncodingName), EscapeCsvField(page.StatusText)})
                sb.AppendLine(line)
            Next
            File.WriteAllText(csvPath, sb.ToString(), utf8WithBom)
        End Sub

        ''' <summary>
        ''' Builds the page document in four parts: a fixed header block, a heading outline, an
        ''' image list and the body text. The heading section is always present, even when empty,
        ''' but the image section appears only when the page has images.
        ''' </summary>
        Private Shared Function BuildPageDocumentText(page As PageAsset, localRootFolder As String) As String
            Dim sb As New StringBuilder()
            sb.AppendLine("======================================================================")
            sb.AppendLine("【救出ページ情報】")
            sb.AppendFormat("URL             : {0}{1}", page.Url, Environment.NewLine)
            sb.AppendFormat("階層パス        : {0}{1}", page.RelativePath, Environment.NewLine)
            sb.AppendFormat("ページタイトル  : {0}{1}", page.Title, Environment.NewLine)
            sb.AppendFormat("meta description: {0}{1}", page.MetaDescription, Environment.NewLine)
            sb.AppendFormat("代表 H1 見出し  : {0}{1}", page.PrimaryH1, Environment.NewLine)
            sb.AppendFormat("本文文字数      : {0:N0} 文字 / 使用画像: {1} 枚{2}", page.CharacterCount, page.ImageCount, Environment.NewLine)
            sb.AppendLine("======================================================================")
            sb.AppendLine()

            sb.AppendLine("■ 見出し構造アウトライン (H1〜H3)")
            sb.AppendLine("----------------------------------------------------------------------")
            If page.Headings IsNot Nothing AndAlso page.Headings.Count > 0 Then
                For Each h As HeadingItem In page.Headings
                    sb.AppendLine(h.IndentedDisplay)
                Next
            Else
                sb.AppendLine("（見出し H1〜H3 なし）")
            End If
            sb.AppendLine()

            If page.Images IsNot Nothing AndAlso page.Images.Count > 0 Then
                sb.AppendLine("■ ページ内使用画像一覧")
                sb.AppendLine("----------------------------------------------------------------------")
                For Each img As ImageAsset In page.Images
                    Dim altText As String = If(String.IsNullOrEmpty(img.AltText), "(alt未設定)", img.AltText)
                    ' An image is listed under its images\ name only when the export will write
                    ' that file. Otherwise its status message is shown, so the document does not
                    ' point at a file that was never saved.
                    If WillBeSaved(img, localRootFolder) Then
                        sb.AppendFormat("・images\{0}  [alt: {1}]  ({2}){3}", img.SavedFileName, altText, img.SourceUrl, Environment.NewLine)
                    Else
                        sb.AppendFormat("・（images\ に未保存：{0}）  [alt: {1}]  ({2}){3}", img.StatusMessage, altText, img.SourceUrl, Environment.NewLine)
                    End If
                Next
                sb.AppendLine()
            End If

            sb.AppendLine("■ 抽出メイン本文テキスト（ナビ・ヘッダー・フッター除外済）")
            sb.AppendLine("----------------------------------------------------------------------")
            ' The structured body text is preferred. Plain body text is the fallback, and a
            ' placeholder is written only when both are blank or whitespace.
            If Not String.IsNullOrWhiteSpace(page.StructuredBodyText) Then
                sb.AppendLine(page.StructuredBodyText)
            ElseIf Not String.IsNullOrWhiteSpace(page.BodyText) Then
                sb.AppendLine(page.BodyText)
            Else
                sb.AppendLine("（抽出された本文テキストはありません）")
            End If

            Return sb.ToString()
        End Function

        '！画像がローカルに物理保存済みであり、かつ既選択ルートフォルダ配下にあることを検証してコピー対象かを返す
        Private Shared Function IsLocalImageToCopy(img As ImageAsset, localRootFolder As String) As Boolean
            ' The file must be marked downloaded, have a non-empty path and lie under the chosen
            ' root, as judged by UrlNormalizer.IsLocalImageInsideRoot. All three conditions must
            ' hold before the file is copied.
            Return img.IsDownloaded AndAlso Not String.IsNullOrEmpty(img.LocalSourceFilePath) AndAlso UrlNormalizer.IsLocalImageInsideRoot(img.LocalSourceFilePath, localRootFolder)
        End Function

        Private Shared Sub ReportExportProgress(progress As IProgress(Of CrawlProgressInfo), completed As Integer, total As Integer, targetName As String, phase As String)
            If progress Is Nothing Then Return
            ' Math.Max guards against division by zero, and Math.Min caps the result at 100.
            ' Integer division rounds down, so 4 of 9 reports 44.
            Dim pct As Integer = Math.Min(100, (completed * 100) \ Math.Max(1, total))
            ' ProcessedPages carries the count of completed units of any kind, and MaxPages is set
            ' to the same total as TotalQueuedOrTarget.
            progress.Report(New CrawlProgressInfo With {.ProcessedPages = completed, .TotalQueuedOrTarget = total, .MaxPages = total, .CurrentTarget = targetName, .PhaseMessage = phase, .Percentage = pct})
        End Sub
    End Class
End Namespace

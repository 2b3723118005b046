Imports System.Text
Imports System.Threading
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Services
Imports SiteRescueExtractor.Services.Exporters
Imports SiteRescueExtractor.Utils

''' <summary>
''' The rescue services joined as MainForm joins them: SiteCrawlerService.CrawlAsync or
''' OfflineFolderScannerService.ScanFolderAsync, then StandardPackageExporter.ExportAsync.
''' </summary>
Public Class RescueServiceTests

    ''' <summary>
    ''' A short byte array served and written as the image; the offline test compares the exported
    ''' file with it byte for byte.
    ''' </summary>
    Private Shared ReadOnly PngBytes As Byte() = {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA, 0, 0, 0, 0}

    ''' <summary>Collects the pages reported live, as MainForm's progress handler does.</summary>
    Private Class LivePages
        Implements IProgress(Of CrawlProgressInfo)
        Public ReadOnly Pages As New List(Of PageAsset)()
        Public Sub Report(value As CrawlProgressInfo) Implements IProgress(Of CrawlProgressInfo).Report
            SyncLock Pages
                If value.LatestPage IsNot Nothing Then Pages.Add(value.LatestPage)
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' Same page template as the online job tests: title in &lt;title&gt; and &lt;h1&gt;, body
    ''' inserted unescaped inside &lt;main&gt;&lt;p&gt;.
    ''' </summary>
    Private Shared Function Page(title As String, body As String) As String
        Return $"<html><head><title>{title}</title></head><body><main><h1>{title}</h1><p>{body}</p></main></body></html>"
    End Function

    <Fact>
    Public Async Function OnlineRescue_HonoursRobotsRedirectsAndLimit_ThenSaves() As Task
        ' A GUID in "N" format (32 hex digits, no hyphens) keeps the folders of parallel or
        ' repeated runs apart.
        Dim temp = Path.Combine(Path.GetTempPath(), "srx_online_" & Guid.NewGuid().ToString("N"))
        Using site As New LocalSite()
            ' The Crawl-delay of 0.2 s is longer than the 100 ms set in the options, so the
            ' crawler must raise its wait to 200 ms.
            site.Map("/robots.txt", 200, "text/plain", Encoding.ASCII.GetBytes("User-agent: *" & vbLf & "Disallow: /private/" & vbLf & "Crawl-delay: 0.2" & vbLf))
            ' The top page covers each case at once: a normal link, a redirect, a 404, a
            ' disallowed path, another host, mailto and an image.
            site.MapHtml("/", Page("トップ", "ようこそ。<a href=""about.html"">about</a> <a href=""/old-page"">old</a> <a href=""/missing.html"">missing</a> " &
                                        "<a href=""/private/secret.html"">secret</a> <a href=""http://other.example/x.html"">other</a> " &
                                        "<a href=""mailto:a@example.com"">mail</a> <img src=""/img/shared.png"" alt=""共通画像"">"))
            ' The same image is referenced again by a relative path with a #x fragment; it must
            ' still resolve to the one asset and be fetched once.
            site.MapHtml("/about.html", Page("会社案内", "案内です。<a href=""/"">top</a> <a href=""news/a.html"">a</a> <a href=""news/b.html"">b</a> <img src=""img/shared.png#x"">"))
            site.MapRedirect("/old-page", site.Url("/moved.html"))
            site.MapHtml("/moved.html", Page("移転先", "新しいページです。"))
            site.MapHtml("/news/a.html", Page("お知らせA", "本文A"))
            site.MapHtml("/news/b.html", Page("お知らせB", "本文B"))
            site.Map("/img/shared.png", 200, "image/png", PngBytes)

            ' One worker keeps the fetch order fixed, and MaxPages = 5 ends the crawl before
            ' /news/b.html.
            Dim options As New CrawlOptions With {.StartUrl = site.BaseUrl, .DelayMilliseconds = 100, .MaxConcurrency = 1, .MaxPages = 5}
            Dim live As New LivePages()
            Dim result = Await New SiteCrawlerService().CrawlAsync(options, live, CancellationToken.None)

            Assert.False(result.WasCancelled)
            ' Discovery order: the top page's links first (about, old-page, missing), then
            ' about.html's; news/a.html takes the fifth and last slot.
            Assert.Equal({"/", "/about.html", "/moved.html", "/missing.html", "/news/a.html"}, result.Pages.Select(Function(p) p.RelativePath))
            Assert.Equal({1, 2, 3, 4, 5}, result.Pages.Select(Function(p) p.Index))
            ' The saved name joins the four-digit page index with the page's stem: index 2 and
            ' about.html give 0002_about.txt.
            Assert.Equal("0002_about.txt", result.Pages(1).SavedTextFileName)
            Assert.Equal("トップ", result.Pages(0).Title)
            ' The redirected link is recorded under its target URL, /moved.html, not under
            ' /old-page.
            Assert.Equal(site.Url("/moved.html"), result.Pages(2).Url)
            Assert.Equal(404, result.Pages(3).StatusCode)
            Assert.Equal(1, result.ErrorCount)

            ' robots.txt: the disallowed page is never asked for, and Crawl-delay raises the delay.
            Assert.Equal(0, site.RequestCount("/private/secret.html"))
            Assert.Contains(result.Logs, Function(l) l.Contains("robots.txt 制限により除外"))
            Assert.Contains(result.Logs, Function(l) l.Contains("待機間隔を 200ms に調整"))
            ' The page limit stops before /news/b.html; the other host and mailto are not followed.
            Assert.Equal(0, site.RequestCount("/news/b.html"))
            Assert.DoesNotContain(result.Pages, Function(p) p.Url.Contains("other.example"))

            ' The shared image is fetched and kept once, and both pages point at the same asset.
            Assert.Equal(1, site.RequestCount("/img/shared.png"))
            Dim image = Assert.Single(result.UniqueImages)
            Assert.True(image.IsDownloaded)
            Assert.Equal("shared.png", image.SavedFileName)
            Assert.Same(image, result.Pages(1).Images.Single())
            ' Only the top page's tag has an alt attribute, so the shared asset keeps that text.
            Assert.Equal("共通画像", image.AltText)

            ' The live reports build the same tree the finished result does.
            Dim liveTree = UrlNormalizer.BuildTreeBindableList(live.Pages)
            Assert.Equal(UrlNormalizer.BuildTreeBindableList(result.Pages).Select(Function(p) p.NodeId), liveTree.Select(Function(p) p.NodeId))
            Assert.Same(result.Pages(0), liveTree(0))

            Try
                ' Four raw HTML files are expected for the five pages, since one of them is the
                ' 404.
                Await ExportAndCheck(result, options, temp, expectedSaved:=1, expectedUnsaved:=0, expectedRawHtml:=4)
            Finally
                Directory.Delete(temp, True)
            End Try
        End Using
    End Function

    <Fact>
    Public Async Function OfflineRescue_ReadsJapaneseEncodingsAndLocalImages_ThenSaves() As Task
        Dim temp = Path.Combine(Path.GetTempPath(), "srx_offline_" & Guid.NewGuid().ToString("N"))
        Dim root = Path.Combine(temp, "site")
        Try
            Directory.CreateDirectory(Path.Combine(root, "img"))
            Directory.CreateDirectory(Path.Combine(root, "news"))
            Directory.CreateDirectory(Path.Combine(root, "about"))
            File.WriteAllBytes(Path.Combine(root, "img", "logo.png"), PngBytes)
            ' The file is placed one level above the chosen root, so ../outside.png points outside
            ' the folder.
            File.WriteAllBytes(Path.Combine(temp, "outside.png"), PngBytes)
            File.WriteAllBytes(Path.Combine(root, "index.html"), Encoding.GetEncoding(932).GetBytes(
                "<html><head><meta charset=""Shift_JIS""><title>シフトJISのトップ</title></head><body><p>日本語の本文です。</p>" &
                "<img src=""img/logo.png"" alt=""ロゴ""><img src=""../outside.png""></body></html>"))
            ' Here the charset is declared through http-equiv Content-Type, not <meta charset>.
            File.WriteAllBytes(Path.Combine(root, "news", "euc.html"), Encoding.GetEncoding(51932).GetBytes(
                "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=EUC-JP""><title>EUCのお知らせ</title></head><body><p>お知らせ本文</p></body></html>"))
            ' UTF-8 without a byte-order mark and with no charset; /img/logo.png is root-relative
            ' and must resolve against the chosen folder, and missing.png does not exist.
            File.WriteAllBytes(Path.Combine(root, "about", "utf8.html"), New UTF8Encoding(False).GetBytes(
                "<html><head><title>UTF-8の案内</title></head><body><p>案内本文</p><img src=""/img/logo.png""><img src=""missing.png""></body></html>"))
            ' ISO-2022-JP is all 7-bit, so with no charset it must not be taken for UTF-8.
            File.WriteAllBytes(Path.Combine(root, "news", "jis.html"), Encoding.GetEncoding(50220).GetBytes(
                "<html><head><title>JISの速報</title></head><body><p>速報本文</p></body></html>"))

            Dim options As New CrawlOptions With {.SourceMode = ExtractionSourceMode.OfflineFolder, .LocalRootFolder = root & Path.DirectorySeparatorChar}
            Dim result = Await New OfflineFolderScannerService().ScanFolderAsync(options, Nothing, CancellationToken.None)

            Assert.Equal(UrlNormalizer.NormalizeFolderPath(root), result.RootTarget)
            ' index.html becomes "/" and the other pages follow in path order.
            Assert.Equal({"/", "/about/utf8.html", "/news/euc.html", "/news/jis.html"}, result.Pages.Select(Function(p) p.RelativePath))
            Assert.Equal({"シフトJISのトップ", "UTF-8の案内", "EUCのお知らせ", "JISの速報"}, result.Pages.Select(Function(p) p.Title))
            ' The JIS page is expected under the upper-cased web name of the encoding it was
            ' written with, not under a literal.
            Assert.Equal({"SHIFT_JIS", "UTF-8", "EUC-JP", Encoding.GetEncoding(50220).WebName.ToUpperInvariant()}, result.Pages.Select(Function(p) p.EncodingName))
            Assert.Contains("日本語の本文です。", result.Pages(0).BodyText)

            ' The logo is found once from two pages; references outside the folder or missing are only listed.
            Assert.Equal(3, result.UniqueImages.Count)
            Dim logo = result.UniqueImages.Single(Function(i) i.SavedFileName = "logo.png")
            Assert.True(logo.IsDownloaded)
            ' Pages(1) is about/utf8.html; its root-relative logo must be the same instance that
            ' index.html's relative reference found.
            Assert.Same(logo, result.Pages(1).Images(0))
            Assert.Equal("ロゴ", logo.AltText)
            Assert.Equal("対象外（選んだフォルダーの外）", result.UniqueImages.Single(Function(i) i.SourceUrl = "../outside.png").StatusMessage)
            Assert.Equal("元ファイル未検出", result.UniqueImages.Single(Function(i) i.SourceUrl = "missing.png").StatusMessage)

            Dim output = Path.Combine(temp, "out")
            ' One image saved, two unsaved (outside and missing), and one raw HTML file per page.
            Await ExportAndCheck(result, options, output, expectedSaved:=1, expectedUnsaved:=2, expectedRawHtml:=4)
            Assert.Equal(PngBytes, File.ReadAllBytes(Path.Combine(output, "images", "logo.png")))
        Finally
            Directory.Delete(temp, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves the result into <paramref name="output"/> as MainForm's 一括保存 does, and checks the package
    ''' and the counts its completion message shows.
    ''' </summary>
    Private Shared Async Function ExportAndCheck(result As SiteRescueResult, options As CrawlOptions, output As String, expectedSaved As Integer, expectedUnsaved As Integer, expectedRawHtml As Integer) As Task
        Dim exporter As New StandardPackageExporter()
        Await exporter.ExportAsync(result, output, options, Nothing, CancellationToken.None)

        ' Each page must have exactly one text file in pages/, with no extra files; both lists are
        ' sorted ordinally before comparing.
        Assert.Equal(result.Pages.Select(Function(p) p.SavedTextFileName).OrderBy(Function(n) n, StringComparer.Ordinal),
                     Directory.GetFiles(Path.Combine(output, "pages")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal))
        Dim csvLines = File.ReadAllLines(Path.Combine(output, "site_inventory.csv"), Encoding.UTF8)
        ' One header line plus one line per page.
        Assert.Equal(1 + result.Pages.Count, csvLines.Length)
        Assert.Contains(result.Pages(0).Title, File.ReadAllText(Path.Combine(output, "pages", result.Pages(0).SavedTextFileName), Encoding.UTF8))
        Assert.Equal(expectedSaved, Directory.GetFiles(Path.Combine(output, "images")).Length)
        Assert.Equal(expectedRawHtml, Directory.GetFiles(Path.Combine(output, "raw_html")).Length)

        ' The exporter's counters, which the completion message shows, must match the files
        ' actually on disk, with no failed images.
        Assert.Equal(expectedSaved, exporter.LastSavedImageCount)
        Assert.Equal(expectedUnsaved, exporter.LastUnsavedImageCount)
        Assert.Equal(0, exporter.LastFailedImageCount)
        Assert.True(exporter.LastWroteRawHtml)
    End Function

End Class

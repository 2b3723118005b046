Imports System.Text
Imports SiteRescueExtractor.Utils

''' <summary>
''' The online jobs of the main window (../shared/jobs.md: 3 online rescue, 5 stop, 8 page ledger) run as a
''' user runs them, against a small site served on 127.0.0.1 by <see cref="LocalSite"/>.
''' </summary>
Public Class OnlineJobTests

    ''' <summary>
    ''' Image bytes the local site serves at /img/logo.png; the test checks how often they are
    ''' requested and that they count as one image, not what they contain.
    ''' </summary>
    Private Shared ReadOnly PngBytes As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNkYPhfDwAChwGA60e6kgAAAABJRU5ErkJggg==")

    ''' <summary>
    ''' Builds a minimal page whose title appears in both &lt;title&gt; and &lt;h1&gt; and whose
    ''' body sits in &lt;main&gt;&lt;p&gt;; both are inserted without escaping, so callers can pass
    ''' links and images as raw markup.
    ''' </summary>
    Private Shared Function Page(title As String, body As String) As String
        Return $"<html><head><title>{title}</title></head><body><main><h1>{title}</h1><p>{body}</p></main></body></html>"
    End Function

    <Fact>
    Public Sub Job03_OnlineRescueWarnsOfABadUrlThenCrawlsTheSiteStartedWithEnter()
        Using site As New LocalSite()
            site.Map("/robots.txt", 200, "text/plain", Encoding.ASCII.GetBytes("User-agent: *" & vbLf & "Disallow: /private/" & vbLf))
            site.MapHtml("/", Page("トップ", "ようこそ。<a href=""about.html"">案内</a> <a href=""/private/secret.html"">秘密</a> " &
                                        "<a href=""news/a.html"">お知らせ</a> <img src=""/img/logo.png"" alt=""ロゴ"">"))
            site.MapHtml("/about.html", Page("会社案内", "案内です。<a href=""/"">top</a>"))
            site.MapHtml("/news/a.html", Page("お知らせA", "本文A"))
            site.MapHtml("/private/secret.html", Page("秘密", "非公開"))
            site.Map("/img/logo.png", 200, "image/png", PngBytes)
            Dim form = Ui.OpenMainForm()
            Try
                Ui.Run(Sub() form.txtStartUrl.Text = "ftp://example.com/")
                Ui.Click(form, "救出を開始")
                Assert.Contains("http:// または https:// で始まる公開サイトのURLを入力してください", Ui.AnswerMessage("入力確認", DialogResult.OK))

                ' The trailing slash is trimmed on purpose; the text box must show BaseUrl with
                ' the slash again once the run ends.
                Ui.Run(Sub() form.txtStartUrl.Text = site.BaseUrl.TrimEnd("/"c))
                ' Enter goes to the single TextBox inside the URL editor, because that inner box
                ' gets the keystrokes; .Single() fails if the editor holds no such box or more
                ' than one.
                Ui.KeyDown(form.txtStartUrl.Controls.OfType(Of TextBox)().Single(), Keys.Enter)
                Ui.WaitUntil(Function() form.bsiStatus.Caption = "救出が完了しました。「救出素材を一括保存」で保存できます。")

                Dim ledger = Ui.Grid(form.grdInventory)
                ' The summary adds up the tree rows below: 3 pages, the one logo, and 16 + 12 + 8
                ' = 36 characters.
                Assert.Equal({site.BaseUrl, "トップ", "3 ページ / 画像 1 枚 / 36 文字"}, Ui.Run(Function() {form.txtStartUrl.Text, form.txtMetaTitle.Text, form.bsiSummary.Caption}))
                Assert.Equal("トップ", Ui.Column(ledger, "ページタイトル")(0))
                ' Compared as a set so the order of the later pages does not matter;
                ' /private/secret.html must be missing because robots.txt disallows it.
                Assert.True(New HashSet(Of String)(Ui.Column(ledger, "階層パス")).SetEquals({"/", "/about.html", "/news/a.html"}))
                ' Each tree line reads name | title | characters | images; news/ is a folder node
                ' with no page of its own, so it shows （フォルダ） and zero counts.
                Assert.Equal({"/ | トップ | 16 | 1", "about.html | 会社案内 | 12 | 0", "news/ | （フォルダ） | 0 | 0", "a.html | お知らせA | 8 | 0"}, Ui.TreeTexts(form.treePages))
                Assert.Equal({1, 0, 1}, {site.RequestCount("/robots.txt"), site.RequestCount("/private/secret.html"), site.RequestCount("/img/logo.png")})
            Finally
                Ui.Close(form)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Job05_StopEndsARunningRescueAndKeepsThePagesAlreadyRescued()
        Using site As New LocalSite()
            ' Forty pages in all (the top page plus 39 links), so the crawl is still running when
            ' Stop is pressed.
            site.MapHtml("/", Page("トップ", String.Concat(Enumerable.Range(1, 39).Select(Function(i) $"<a href=""p{i}.html"">{i}</a> "))))
            For i = 1 To 39
                site.MapHtml($"/p{i}.html", Page($"ページ{i}", $"本文{i}"))
            Next
            Dim form = Ui.OpenMainForm()
            Try
                Ui.Run(Sub() form.txtStartUrl.Text = site.BaseUrl)
                Ui.Click(form, "救出を開始")
                ' Stop is pressed only after at least one page has reached the tree, so there is
                ' always something already rescued to keep.
                Ui.WaitUntil(Function() Ui.Tree(form.treePages).Nodes.Count > 0)
                Ui.Click(form, "停止")
                Ui.WaitUntil(Function() form.bsiStatus.Caption = "停止しました。救出済みのページはそのまま確認・保存できます。")

                Dim rows = Ui.Run(Function() Ui.Grid(form.grdInventory).Rows.Count)
                ' At most 39 of the 40 pages may be listed, which proves the stop cut the run
                ' short; the exact count depends on timing.
                Assert.InRange(rows, 1, 39)
                Assert.StartsWith($"{rows} ページ / ", Ui.Run(Function() form.bsiSummary.Caption))
                Assert.True(Ui.Run(Function() Ui.Tree(form.treePages).Nodes.Count > 0))
                Dim start = Ui.Item(form, "救出を開始"), [stop] = Ui.Item(form, "停止")
                ' After a stop, Start must be usable again and Stop disabled.
                Assert.Equal({True, False}, Ui.Run(Function() {start.Enabled, [stop].Enabled}))
            Finally
                Ui.Close(form)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Job08_PageLedgerColoursErrorAndEmptyRowsAndRightClickGivesThePageMenu()
        Using site As New LocalSite()
            ' missing.html is never mapped, so its fetch fails and gives the error row; empty.html
            ' has no body text and gives the warning row.
            site.MapHtml("/", Page("トップ", "ようこそ。<a href=""missing.html"">なし</a> <a href=""empty.html"">空</a>"))
            site.MapHtml("/empty.html", "<html><head><title>空</title></head><body></body></html>")
            Dim form = Ui.OpenMainForm()
            Try
                Ui.Run(Sub() form.txtStartUrl.Text = site.BaseUrl)
                Ui.Click(form, "救出を開始")
                Ui.WaitUntil(Function() form.bsiStatus.Caption = "取得できなかったページがあります。［表示］メニューの実行ログを確認してください。")
                ' The ledger grid is opened from its menu item, and the test waits until the grid
                ' is visible before reading it.
                Ui.Click(form, "全ページ台帳（CSVプレビュー）")
                Dim ledger = Ui.Grid(form.grdInventory)
                Ui.WaitUntil(Function() ledger.Visible)

                ' Row 0 (the top page) is the focused one; the colour is read in the title column, not 状態.
                Dim paths = Ui.Column(ledger, "階層パス")
                ' Rows are found by path, not by a fixed position, since only the top page's place
                ' (index 0) is asserted.
                Dim errorRow = paths.IndexOf("/missing.html"), emptyRow = paths.IndexOf("/empty.html")
                Assert.Equal({3, 0}, {paths.Count, paths.IndexOf("/")})
                ' The column index is looked up by its header, so reordering the columns does not
                ' break the colour check.
                Dim titleColumn = Ui.Run(Function() ledger.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = "ページタイトル").Index)
                Assert.Equal({ThemePalette.StatusErrorBack, ThemePalette.StatusWarningBack},
                             Ui.Run(Function() {ledger.Rows(errorRow).Cells(titleColumn).Style.BackColor, ledger.Rows(emptyRow).Cells(titleColumn).Style.BackColor}))

                ' A right-click on the empty page's row must also select that page; the title box
                ' then shows 空 below.
                Ui.MouseUp(ledger, MouseButtons.Right, Ui.RowPoint(ledger, emptyRow))
                Dim captions = Ui.PopupCaptions(form.popupPages)
                Assert.Contains("このページを救出結果から除外", captions)
                ' The tree's expand/collapse items must not appear in the popup when it is opened
                ' from the ledger.
                Assert.DoesNotContain("ツリーをすべて展開", captions)
                Assert.DoesNotContain("ツリーをすべて折りたたむ", captions)
                Assert.Equal("空", Ui.Run(Function() form.txtMetaTitle.Text))
            Finally
                Ui.Close(form)
            End Try
        End Using
    End Sub
End Class

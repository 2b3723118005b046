Imports System.Text
Imports SiteRescueExtractor.Utils

''' <summary>
''' The jobs of the main window (../shared/jobs.md) run as a user runs them, on a folder of saved HTML:
''' a top page with headings and an image, a Shift_JIS page in a sub-folder, and a page with no body text.
''' </summary>
Public Class MainFormJobTests

    ''' <summary>
    ''' Each call makes a new folder under the temp path, named with a GUID in "N" format so it
    ''' never collides with earlier runs. The folder holds three pages. index.html has a title, a
    ''' description, one H1, two H2s, an image and a link. menu/food.html is stored as Shift_JIS.
    ''' empty.html has an empty body, and no page links to it. Across the site two distinct image
    ''' files are used, and the tests below count that as 2.
    ''' </summary>
    Private Shared Function MakeSavedSite() As String
        Dim root = Path.Combine(Path.GetTempPath(), "srx_job_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "menu"))
        Directory.CreateDirectory(Path.Combine(root, "images"))
        ' A blank 4×3 bitmap is written to both image paths, so each src in the pages points at a
        ' real PNG that the preview and the save-all job can load and copy.
        Using logo As New Bitmap(4, 3)
            logo.Save(Path.Combine(root, "images", "logo.png"), Imaging.ImageFormat.Png)
            logo.Save(Path.Combine(root, "menu", "photo.png"), Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(Path.Combine(root, "index.html"),
            "<html><head><title>トップ</title><meta name=""description"" content=""店の案内""></head><body><main>" &
            "<h1>ようこそ</h1><h2>お知らせ</h2><p>本日は営業しています。</p><h2>アクセス</h2><p>駅から五分です。</p>" &
            "<img src=""images/logo.png"" alt=""ロゴ""><a href=""menu/food.html"">料理</a></main></body></html>")
        ' The bytes are encoded with code page 932, matching the page's meta charset. The Japanese
        ' title, heading and body that Job06 asserts can only come out right if the rescue decodes
        ' the page by its declared charset.
        File.WriteAllBytes(Path.Combine(root, "menu", "food.html"), Encoding.GetEncoding(932).GetBytes(
            "<html><head><meta charset=""Shift_JIS""><title>料理</title></head><body><main><h1>料理メニュー</h1>" &
            "<p>季節の料理をご用意しています。</p><img src=""photo.png"" alt=""料理の写真""><img src=""../images/logo.png"" alt=""ロゴ""></main></body></html>"))
        ' The empty body lets Job06 check that an empty page shows blank body text, and Job10
        ' removes this page to check renumbering.
        File.WriteAllText(Path.Combine(root, "empty.html"), "<html><head><title>空</title></head><body></body></html>")
        Return root
    End Function

    ''' <summary>
    ''' First throws when no radio button in the group has this caption, so a renamed option fails
    ''' the test here rather than later.
    ''' </summary>
    Private Shared Sub ChooseSource(form As MainForm, caption As String)
        Ui.Run(Sub() form.radSourceMode.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = caption).Checked = True)
    End Sub

    ''' <summary>A main window that has rescued the saved site, with its output folder set to a new folder.</summary>
    Private Shared Function OpenRescued(ByRef folder As String, Optional outputFolder As String = Nothing) As MainForm
        ' The folder goes back through ByRef so callers can build expected file paths inside the
        ' rescued site, such as menu/photo.png in Job07.
        folder = MakeSavedSite()
        Dim form = Ui.OpenMainForm()
        ChooseSource(form, "ローカルフォルダ")
        ' The ByRef parameter is copied to a local because a Visual Basic lambda cannot use a
        ' ByRef parameter.
        Dim target = folder
        ' The folder is typed straight into the box, skipping the browse dialog that Job04 covers.
        Ui.Run(Sub() form.btnLocalFolder.Text = target)
        Ui.Click(form, "救出を開始")
        ' The wait ends only when the status caption reports completion, so every test built on
        ' this helper sees the finished tree, ledger and image lists.
        Ui.WaitUntil(Function() form.bsiStatus.Caption.StartsWith("救出が完了しました"))
        If outputFolder IsNot Nothing Then SetOutputFolder(form, outputFolder)
        Return form
    End Function

    ''' <summary>
    ''' Two captions lead here, "詳細設定" and "詳細設定...", and Job14 uses both. The DirectCast throws if
    ''' the window with this title is not a SettingsDialog.
    ''' </summary>
    Private Shared Function OpenSettings(form As MainForm, caption As String) As SettingsDialog
        Ui.Click(form, caption)
        Return DirectCast(Ui.WaitForDialog("詳細設定 - 公開サイト丸ごと救出・引っ越し素材ツール"), SettingsDialog)
    End Function

    ''' <summary>
    ''' The OK is counted as accepted only once the main form shows its settings-updated status. A
    ''' rejected folder would leave the wait running.
    ''' </summary>
    Private Shared Sub SetOutputFolder(form As MainForm, outputFolder As String)
        Dim dialog = OpenSettings(form, "詳細設定")
        Ui.Run(Sub() dialog.btnOutputFolder.Text = outputFolder)
        Ui.Run(Sub() dialog.btnOk.PerformClick())
        Ui.WaitUntil(Function() form.bsiStatus.Caption = "詳細設定を更新しました。")
    End Sub

    ''' <summary>
    ''' 参照... opens the folder dialog at the folder typed in the box (Mono's dialog can't be steered to
    ''' another one), and OK puts the dialog's choice back in the box, which the test empties meanwhile.
    ''' </summary>
    Private Shared Sub PickFolderWithBrowseButton(box As DevExpress.XtraEditors.ButtonEdit, folder As String)
        ' The folder is typed in first because the browse dialog opens at the folder in the box.
        Ui.Run(Sub() box.Text = folder)
        ' Post is used instead of Run because the click shows a modal dialog, and Run would not
        ' return while that dialog is open.
        Ui.Post(Sub() box.Controls.OfType(Of Button)().Single().PerformClick())
        Dim picker = Ui.WaitForDialog("Browse For Folder")
        ' Once the box is empty, the wait below can only pass if OK wrote the dialog's choice
        ' back. The comparison trims a trailing slash from the returned path, so "/tmp/x/" matches
        ' "/tmp/x".
        Ui.Run(Sub() box.Text = String.Empty)
        Ui.Run(Sub() picker.DialogResult = DialogResult.OK)
        Ui.WaitUntil(Function() box.Text.TrimEnd("/"c) = folder)
    End Sub

    ''' <summary>
    ''' Everything is expanded first so the chosen node has on-screen bounds, which
    ''' RightClickTreeNode needs. find searches depth-first, taking parents before their children,
    ''' and returns the first node whose text starts with textStart. Because Select is lazy,
    ''' FirstOrDefault stops the recursion at the first match. find is declared as Nothing before it
    ''' is assigned so the lambda can call itself. When nothing matches, SelectedNode becomes
    ''' Nothing.
    ''' </summary>
    Private Shared Sub ChooseTreeNode(form As MainForm, textStart As String)
        Ui.Run(Sub()
                   Dim tree = Ui.Tree(form.treePages)
                   tree.ExpandAll()
                   Dim find As Func(Of TreeNodeCollection, TreeNode) = Nothing
                   find = Function(nodes) nodes.Cast(Of TreeNode)().Select(Function(n) If(n.Text.StartsWith(textStart), n, find(n.Nodes))).FirstOrDefault(Function(n) n IsNot Nothing)
                   tree.SelectedNode = find(tree.Nodes)
               End Sub)
    End Sub

    ''' <summary>
    ''' The click point is 2 pixels inside the top-left corner of the selected node's bounds. It is
    ''' read on the UI thread, since the bounds depend on the tree's current layout.
    ''' </summary>
    Private Shared Sub RightClickTreeNode(form As MainForm, textStart As String)
        ChooseTreeNode(form, textStart)
        Dim tree = Ui.Tree(form.treePages)
        Dim point = Ui.Run(Function() New Point(tree.SelectedNode.Bounds.X + 2, tree.SelectedNode.Bounds.Y + 2))
        Ui.MouseUp(tree, MouseButtons.Right, point)
    End Sub

    Private Shared Sub RightClickRow(grid As DataGridView, row As Integer)
        Ui.MouseUp(grid, MouseButtons.Right, Ui.RowPoint(grid, row))
    End Sub

    ''' <summary>
    ''' With the URL source chosen, the start button must stay disabled until the URL box has text.
    ''' </summary>
    <Fact>
    Public Sub Job02_SourceModeSwitchesTheBoxesAndStartNeedsTextInTheShownBox()
        Dim form = Ui.OpenMainForm()
        Try
            Dim start = Ui.Item(form, "救出を開始")
            Assert.False(Ui.Run(Function() start.Enabled))
            Ui.Run(Sub() form.txtStartUrl.Text = "example.com")
            Assert.True(Ui.Run(Function() start.Enabled))

            ' Switching to the local folder source hides the URL box and disables start again even
            ' though the URL text is still there. Only the box on show counts, and the folder box
            ' is empty.
            ChooseSource(form, "ローカルフォルダ")
            Assert.True(Ui.Run(Function() form.btnLocalFolder.Visible AndAlso Not form.txtStartUrl.Visible AndAlso form.lblTargetInput.Text = "場所："))
            Assert.False(Ui.Run(Function() start.Enabled))
            Ui.Run(Sub() form.btnLocalFolder.Text = Path.GetTempPath())
            Assert.True(Ui.Run(Function() start.Enabled))

            ' Switching back re-enables start at once, because the URL typed earlier is kept.
            ChooseSource(form, "公開URL")
            Assert.True(Ui.Run(Function() form.txtStartUrl.Visible AndAlso Not form.btnLocalFolder.Visible AndAlso start.Enabled))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    ''' <summary>
    ''' A folder that does not exist must be reported in the 入力確認 message, and the run must not
    ''' start.
    ''' </summary>
    <Fact>
    Public Sub Job04_OfflineRescueWarnsOfAMissingFolderThenReadsThePickedOne()
        Dim folder = MakeSavedSite()
        Dim form = Ui.OpenMainForm()
        Try
            ChooseSource(form, "ローカルフォルダ")
            Ui.Run(Sub() form.btnLocalFolder.Text = Path.Combine(folder, "missing"))
            Ui.Click(form, "救出を開始")
            Assert.Contains("ローカルフォルダが見つかりません", Ui.AnswerMessage("入力確認", DialogResult.OK))

            ' The browse button then picks the real folder, and a second start reads it.
            PickFolderWithBrowseButton(form.btnLocalFolder, folder)

            Ui.Click(form, "救出を開始")
            Ui.WaitUntil(Function() form.bsiStatus.Caption.StartsWith("救出が完了しました"))
            Dim ledger = Ui.Grid(form.grdInventory)
            ' All three pages count, including empty.html, which no page links to.
            Assert.True(New HashSet(Of String)(Ui.Column(ledger, "ページタイトル")).SetEquals({"トップ", "料理", "空"}))
            Ui.Run(Sub() form.radImageScope.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = "サイト全体の画像すべて").Checked = True)
            ' index.html uses logo.png, and food.html uses photo.png plus ../images/logo.png.
            ' Listing the whole site therefore gives 2 rows, with the shared logo.png counted
            ' once.
            Assert.Equal(2, Ui.Run(Function() Ui.Grid(form.grdImages).Rows.Count))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job06_ChoosingAPageShowsItsDetailsAndTheCheckboxSwitchesTheBodyText()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            ' Right after the rescue, the details show the top page.
            Assert.Equal({"トップ", "店の案内"}, Ui.Run(Function() {form.txtMetaTitle.Text, form.txtMetaDescription.Text}))
            ChooseTreeNode(form, "food.html")
            ' food.html has no description meta, so the description box must be empty.
            Assert.Equal({"料理", ""}, Ui.Run(Function() {form.txtMetaTitle.Text, form.txtMetaDescription.Text}))
            Assert.Contains("/menu/food.html", Ui.Run(Function() form.txtMetaUrl.Text))
            Assert.StartsWith("大見出し：料理メニュー", Ui.Run(Function() form.lblMetaStats.Text))
            ' The headings grid lists only the chosen page's headings, each tagged with its level.
            Assert.Equal({"[H1] 料理メニュー"}, Ui.Column(Ui.Grid(form.grdHeadings), "見出しテキスト"))
            Assert.Contains("[H1]", Ui.Run(Function() form.memBodyText.Text))
            ' Unchecking the structured view must drop the [H1] markers but keep the body text.
            Ui.Run(Sub() form.chkShowStructuredBody.Checked = False)
            Dim plain = Ui.Run(Function() form.memBodyText.Text)
            Assert.Contains("季節の料理", plain)
            Assert.DoesNotContain("[H1]", plain)

            Ui.Click(form, "全ページ台帳（CSVプレビュー）")
            Dim ledger = Ui.Grid(form.grdInventory)
            ' IndexOf takes the grid row to be in the same order as the column values. It gives
            ' -1, and the next line throws, if no row has the empty page's title.
            Dim emptyRow = Ui.Column(ledger, "ページタイトル").IndexOf("空")
            Ui.Run(Sub() ledger.CurrentCell = ledger.Rows(emptyRow).Cells(0))
            Assert.Equal({"空", ""}, Ui.Run(Function() {form.txtMetaTitle.Text, form.memBodyText.Text}))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    ''' <summary>
    ''' The images tab first lists only the current page's images. After the rescue that is the top
    ''' page, so the list holds just logo.png.
    ''' </summary>
    <Fact>
    Public Sub Job07_ImagesTabListsPreviewsAndItsMenuCopiesSavesOpensAndRemoves()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            Ui.Click(form, "画像素材一覧＆プレビュー")
            Dim images = Ui.Grid(form.grdImages)
            Assert.Equal({"logo.png"}, Ui.Column(images, "保存ファイル名"))
            Assert.True(Ui.Run(Function() form.picPreview.Image IsNot Nothing))
            Assert.Contains("代替テキスト: ロゴ", Ui.Run(Function() form.lblSelectedImgInfo.Text))
            ' Switching the scope to the whole site adds photo.png, for 2 rows as in Job04.
            Ui.Run(Sub() form.radImageScope.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = "サイト全体の画像すべて").Checked = True)
            Assert.Equal(2, Ui.Run(Function() images.Rows.Count))
            Dim photoRow = Ui.Column(images, "保存ファイル名").IndexOf("photo.png")
            Dim photoPath = Path.Combine(folder, "menu", "photo.png")

            ' Each copy item is checked against the clipboard. The URL copy is expected to be the
            ' bare src as written in food.html, photo.png, not a full path. The menu is opened
            ' again on the photo row before each item.
            For Each copy In {New With {.Caption = "画像URL / パスをコピー", .Expected = "photo.png"},
                              New With {.Caption = "保存ファイル名をコピー", .Expected = "photo.png"},
                              New With {.Caption = "代替テキスト (alt) をコピー", .Expected = "料理の写真"}}
                RightClickRow(images, photoRow)
                Ui.ClickPopupItem(form.popupImages, copy.Caption)
                Ui.WaitUntil(Function() Clipboard.GetText() = copy.Expected)
            Next

            RightClickRow(images, photoRow)
            Ui.ClickPopupItem(form.popupImages, "元画像URL / ファイルを開く")
            ' For a locally rescued site, opening the original gives the image's path inside the
            ' saved folder.
            Assert.Contains(photoPath, Ui.AnswerOpenMessage())

            Dim savedCopy = Path.Combine(folder, "copy.png")
            RightClickRow(images, photoRow)
            Ui.ClickPopupItem(form.popupImages, "この画像を個別に保存...")
            Dim saveDialog = Ui.WaitForDialog("画像素材の個別保存")
            ' The save dialog's file-name combo starts with photo.png. It is found by that text,
            ' replaced with the full target path, and confirmed with the dialog's Save button.
            Ui.Run(Sub()
                       saveDialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "photo.png").Text = savedCopy
                       saveDialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                   End Sub)
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "画像を保存しました。")
            ' The saved file must match the source byte for byte.
            Assert.Equal(File.ReadAllBytes(photoPath), File.ReadAllBytes(savedCopy))

            RightClickRow(images, photoRow)
            ' Removing the image must update the grid and the summary count, from 2 images down to
            ' 1.
            Ui.ClickPopupItem(form.popupImages, "この画像をリストから除外")
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "画像「photo.png」を出力リストから除外しました。")
            Assert.Equal({"logo.png"}, Ui.Column(images, "保存ファイル名"))
            Assert.Contains("画像 1 枚", Ui.Run(Function() form.bsiSummary.Caption))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job09_HeadingsMenuCopiesTheSelectedHeadingOrAll()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            Dim headings = Ui.Grid(form.grdHeadings)
            ' Row 1 is お知らせ, since row 0 is the H1. The single copy gives the heading text without
            ' its level tag.
            RightClickRow(headings, 1)
            Ui.ClickPopupItem(form.popupHeadings, "選択中の見出しをコピー")
            Ui.WaitUntil(Function() Clipboard.GetText() = "お知らせ")
            ' The copy-all item ignores which row was right-clicked. It copies every heading with
            ' its level tag, and each H2 is indented by one full-width space.
            RightClickRow(headings, 2)
            Ui.ClickPopupItem(form.popupHeadings, "すべての見出し一覧をコピー")
            Ui.WaitUntil(Function() Clipboard.GetText() = String.Join(Environment.NewLine, "[H1] ようこそ", "　[H2] お知らせ", "　[H2] アクセス"))
            Assert.Equal("見出し一覧をすべてコピーしました。", Ui.Run(Function() form.bsiStatus.Caption))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job10_PageActionsCopyOpenAndRemoveTheSelectedPage()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            ' Choosing food.html makes it the page that the copy and open actions below act on.
            ChooseTreeNode(form, "food.html")
            Ui.Click(form, "本文コピー")
            ' The body copy must equal the body box exactly, and the Contains check rules out both
            ' being empty.
            Ui.WaitUntil(Function() Clipboard.GetText() = form.memBodyText.Text AndAlso Clipboard.GetText().Contains("季節の料理"))
            Ui.Click(form, "URLをコピー")
            Ui.WaitUntil(Function() Clipboard.GetText().EndsWith("/menu/food.html"))
            RightClickTreeNode(form, "food.html")
            Ui.ClickPopupItem(form.popupPages, "生HTMLをコピー")
            Ui.WaitUntil(Function() Clipboard.GetText().Contains("<h1>料理メニュー</h1>"))
            Ui.Click(form, "URLを開く")
            ' For a local rescue, opening the URL opens the saved file's path.
            Assert.Contains(Path.Combine(folder, "menu", "food.html"), Ui.AnswerOpenMessage())

            RightClickTreeNode(form, "empty.html")
            Ui.ClickPopupItem(form.popupPages, "このページを救出結果から除外")
            ' The status names the removed page by its site path, /empty.html.
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "ページ「/empty.html」を救出結果から除外しました。")
            Dim ledger = Ui.Grid(form.grdInventory)
            ' The No column is renumbered after the removal, so the two pages left are 1 and 2.
            Assert.Equal({"1", "2"}, Ui.Column(ledger, "No"))
            Assert.DoesNotContain("空", Ui.Column(ledger, "ページタイトル"))
            Assert.DoesNotContain(Ui.TreeTexts(form.treePages), Function(t) t.StartsWith("empty.html"))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job11_ViewMenuSwitchesTabsShowsTheRawHtmlAndLogWindowAndFoldsTheTree()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            ' The view menu items carry the same captions as the tab pages. Each click is checked
            ' by waiting for that tab to be selected.
            For Each tabCaption In {"画像素材一覧＆プレビュー", "全ページ台帳（CSVプレビュー）", "ページ本文＆見出し構造"}
                Ui.Click(form, tabCaption)
                Ui.WaitUntil(Function() form.tabRightPreview.SelectedTabPage.Text = tabCaption)
            Next

            ' Folding and unfolding are checked on the first root node only.
            Ui.Click(form, "ツリーをすべて折りたたむ")
            Ui.WaitUntil(Function() Not Ui.Tree(form.treePages).Nodes(0).IsExpanded)
            Ui.Click(form, "ツリーをすべて展開")
            Ui.WaitUntil(Function() Ui.Tree(form.treePages).Nodes(0).IsExpanded)

            Ui.Click(form, "生HTML・実行ログを表示...")
            ' The dialog shows the raw HTML of the page in view. After the rescue that is the top
            ' page, hence its title tag.
            Dim dialog = DirectCast(Ui.WaitForDialog("生HTML・実行ログ - 公開サイト丸ごと救出・引っ越し素材ツール"), RawHtmlLogDialog)
            Assert.Contains("<title>トップ</title>", Ui.Run(Function() dialog.memRawHtml.Text))
            Ui.Run(Sub() dialog.btnCopyRawHtml.PerformClick())
            Assert.Contains("<title>トップ</title>", Ui.ClipboardText())
            Ui.Run(Sub() dialog.btnCopyLogs.PerformClick())
            Assert.Equal(Ui.Run(Function() dialog.memLogs.Text), Ui.ClipboardText())
            Assert.Equal("実行ログをクリップボードへコピーしました。", Ui.Run(Function() dialog.lblCopyStatus.Text))
            Ui.Run(Sub() dialog.btnClose.PerformClick())
            Ui.WaitUntil(Function() Not dialog.Visible)
        Finally
            Ui.Close(form)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+S runs save-all into the folder given to OpenRescued. Answering Yes to the report leads
    ''' to an open request for that folder.
    ''' </summary>
    <Fact>
    Public Sub Job12_SaveAllWritesThePackageReportsTheCountsAndAsksBeforeOverwriting()
        Dim folder As String = Nothing
        Dim output = Path.Combine(Path.GetTempPath(), "srx_out_" & Guid.NewGuid().ToString("N"))
        Dim form = OpenRescued(folder, output)
        Try
            Ui.PressKeys(form, Keys.Control Or Keys.S)
            Dim report = Ui.AnswerMessage("一括保存完了", DialogResult.Yes)
            Assert.Contains("・pages\（3 ページ分の本文＆見出し）", report)
            Assert.Contains("・images\（画像 2 枚を保存）", report)
            Assert.Contains("・raw_html\", report)
            Assert.Contains(output, Ui.AnswerOpenMessage())
            ' One text file is written per page, 3 in all. The inventory CSV has 4 lines, a header
            ' plus the 3 pages.
            Assert.Equal(3, Directory.GetFiles(Path.Combine(output, "pages"), "*.txt").Length)
            Assert.Equal(4, File.ReadAllLines(Path.Combine(output, "site_inventory.csv")).Length)
            ' Both distinct images are saved under their own file names, and one raw HTML file is
            ' saved per page.
            Assert.Equal({"logo.png", "photo.png"}, Directory.GetFiles(Path.Combine(output, "images")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            Assert.Equal(3, Directory.GetFiles(Path.Combine(output, "raw_html")).Length)

            ' Saving again into the now-filled folder must ask before overwriting. Answering No
            ' must stop the save.
            Ui.Click(form, "救出素材を一括保存")
            Assert.Contains("上書きして保存しますか", Ui.AnswerMessage("出力先の確認", DialogResult.No))
            Ui.WaitUntil(Function() form.bsiStatus.Caption.StartsWith("一括保存を中止しました。"))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job13_OutputFolderIsChosenAndOpened()
        Dim output = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "srx_out_" & Guid.NewGuid().ToString("N"))).FullName
        Dim form = Ui.OpenMainForm()
        Try
            ' On a fresh window the open-output item starts disabled, and it is checked here
            ' before any folder is set.
            Assert.False(Ui.Run(Function() Ui.Item(form, "出力先を開く").Enabled))
            SetOutputFolder(form, output)
            ' The folder dialog opens on the folder just set, and OK without changing it still
            ' reports a change.
            Ui.Click(form, "出力先フォルダを指定...")
            Dim picker = Ui.WaitForDialog("Browse For Folder")
            Ui.Run(Sub() picker.DialogResult = DialogResult.OK)
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "出力先フォルダを変更しました。")
            Ui.PressKeys(form, Keys.Control Or Keys.O)
            Assert.Contains(output, Ui.AnswerOpenMessage())
        Finally
            Ui.Close(form)
        End Try
    End Sub

    ''' <summary>
    ''' Every setting is moved off its default so the reopened dialog can show whether OK kept it.
    ''' </summary>
    <Fact>
    Public Sub Job14_SettingsDialogCarriesBackOkNotCancelResetsToDefaultsAndNeedsAFolder()
        Dim output = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "srx_out_" & Guid.NewGuid().ToString("N"))).FullName
        Dim form = Ui.OpenMainForm()
        Try
            Dim dialog = OpenSettings(form, "詳細設定...")
            Ui.Run(Sub()
                       dialog.spnDelayMs.Value = 500
                       dialog.spnConcurrency.Value = 3
                       ' The max-pages value is typed into the spin editor's inner text control
                       ' instead of being set through Value.
                       dialog.spnMaxPages.Controls(0).Text = "10"
                       dialog.chkRespectRobots.Checked = False
                       dialog.chkDownloadImages.Checked = False
                       dialog.chkSaveRawHtml.Checked = False
                       dialog.btnOutputFolder.Text = String.Empty
                   End Sub)
            ' OK with an empty output folder shows a modal message, so the click is posted and the
            ' message is answered. The dialog must stay open.
            Ui.Post(Sub() dialog.btnOk.PerformClick())
            Assert.Equal("救出素材の出力先フォルダを指定してください。", Ui.AnswerMessage("入力確認", DialogResult.OK))
            PickFolderWithBrowseButton(dialog.btnOutputFolder, output)
            Ui.Run(Sub() dialog.btnOk.PerformClick())
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "詳細設定を更新しました。")

            ' String.Join turns the values into text, which shows Booleans as True and False. The
            ' string is built on the UI thread.
            Dim shown = Function(d As SettingsDialog) Ui.Run(Function() String.Join("|", d.DelayMilliseconds, d.MaxConcurrency, d.MaxPages, d.RespectRobotsTxt, d.DownloadImages, d.SaveRawHtml, d.OutputFolder))
            dialog = OpenSettings(form, "詳細設定")
            Assert.Equal($"500|3|10|False|False|False|{output}", shown(dialog))
            Ui.Run(Sub() dialog.btnResetDefaults.PerformClick())
            Dim defaultFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "SiteRescueOutput_" & Date.Now.ToString("yyyyMMdd"))
            ' Reset to defaults changes only the values on show: delay 300, concurrency 2, max
            ' pages 200, the three options on, and a dated folder on the desktop.
            Assert.Equal($"300|2|200|True|True|True|{defaultFolder}", shown(dialog))
            Ui.Run(Sub() dialog.btnCancel.PerformClick())
            Ui.WaitUntil(Function() Not dialog.Visible)

            ' Cancel after the reset must drop it, so the reopened dialog still shows the values
            ' accepted with OK.
            dialog = OpenSettings(form, "詳細設定")
            Assert.Equal($"500|3|10|False|False|False|{output}", shown(dialog))
            Ui.Run(Sub() dialog.btnCancel.PerformClick())
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job15_ClearResultsEmptiesTheViews()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            Ui.Click(form, "結果クリア")
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "抽出結果をクリアしました。")
            Assert.Empty(Ui.TreeTexts(form.treePages))
            Assert.Equal(0, Ui.Run(Function() Ui.Grid(form.grdInventory).Rows.Count))
            ' Clearing must leave an empty summary and title, and must disable save-all because
            ' nothing is left to save.
            Assert.Equal({"0 ページ / 画像 0 枚 / 0 文字", "", "False"}, Ui.Run(Function() {form.bsiSummary.Caption, form.txtMetaTitle.Text, Ui.Item(form, "救出素材を一括保存").Enabled.ToString()}))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job16_HelpOpensTheManualLatestVersionOfficialSiteAndAbout()
        Dim form = Ui.OpenMainForm()
        Try
            Ui.Click(form, "オンラインマニュアルを開く")
            Assert.Contains(AppBranding.OnlineManualUrl, Ui.AnswerOpenMessage())
            ' Two captions, "オンラインマニュアルを開く" and "オンラインマニュアル", must both open the manual.
            Ui.Click(form, "オンラインマニュアル")
            Assert.Contains(AppBranding.OnlineManualUrl, Ui.AnswerOpenMessage())
            Ui.Click(form, "最新版を確認")
            Assert.Contains(AppBranding.LatestVersionUrl, Ui.AnswerOpenMessage())
            Ui.Click(form, "WELDALIA公式サイトを開く")
            Assert.Contains(AppBranding.DalrilinOfficialUrl, Ui.AnswerOpenMessage())

            ' The credit is the status-strip item whose text starts with "提供：".
            Dim credit = Ui.Run(Function() Ui.StripItems(form).First(Function(i) TypeOf i.Owner Is StatusStrip AndAlso i.Text.StartsWith("提供：")))
            ' OnMouseEnter and OnMouseLeave are protected members of ToolStripItem, so they are
            ' called through reflection to imitate the pointer moving over the credit.
            Dim raise = Sub(name As String) Ui.Run(Sub() GetType(ToolStripItem).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(credit, {EventArgs.Empty}))
            raise("OnMouseEnter")
            Assert.Equal(Cursors.Hand, Ui.Run(Function() form.Cursor))
            raise("OnMouseLeave")
            Assert.Equal(Cursors.Default, Ui.Run(Function() form.Cursor))
            Ui.Post(Sub() credit.PerformClick())
            Assert.Contains(AppBranding.DalrilinOfficialUrl, Ui.AnswerOpenMessage())

            Ui.Click(form, "バージョン情報")
            Dim about = DirectCast(Ui.WaitForDialog("バージョン情報 - 公開サイト丸ごと救出・引っ越し素材ツール"), AboutForm)
            Assert.StartsWith("バージョン ", Ui.Run(Function() about.lblVersion.Text))
            ' Both about-box buttons open URLs through a message, so they are posted and the
            ' message is answered.
            Ui.Post(Sub() about.btnCheckLatest.PerformClick())
            Assert.Contains(AppBranding.LatestVersionUrl, Ui.AnswerOpenMessage())
            Ui.Post(Sub() about.btnOfficialSite.PerformClick())
            Assert.Contains(AppBranding.DalrilinOfficialUrl, Ui.AnswerOpenMessage())
            Ui.Run(Sub() about.btnClose.PerformClick())
            Ui.WaitUntil(Function() Not about.Visible)
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job17_ExitClosesTheWindowAndSavesItsBounds()
        Dim form = Ui.OpenMainForm()
        ' The old placement file is deleted first, so the check below can only pass on a file
        ' written when this window closes.
        File.Delete(FormLocationHelper.GetPlacementFilePath())
        Ui.Run(Sub() form.Bounds = New Rectangle(20, 20, 800, 600))
        ' Exit is reached through the File menu as a user would, and the wait allows either
        ' disposal or just hiding.
        Ui.Click(form, "ファイル(&F)")
        Ui.Click(form, "終了(&X)")
        Ui.WaitUntil(Function() form.IsDisposed OrElse Not form.Visible)
        Assert.Contains("<LogicalWidth>800</LogicalWidth>", File.ReadAllText(FormLocationHelper.GetPlacementFilePath()))
    End Sub
End Class

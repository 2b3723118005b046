Imports System.Text
Imports SiteRescueExtractor.Utils

''' <summary>
''' The jobs of the main window (../shared/jobs.md) run as a user runs them, on a folder of saved HTML:
''' a top page with headings and an image, a Shift_JIS page in a sub-folder, and a page with no body text.
''' </summary>
Public Class MainFormJobTests

    Private Shared Function MakeSavedSite() As String
        Dim root = Path.Combine(Path.GetTempPath(), "srx_job_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "menu"))
        Directory.CreateDirectory(Path.Combine(root, "images"))
        Using logo As New Bitmap(4, 3)
            logo.Save(Path.Combine(root, "images", "logo.png"), Imaging.ImageFormat.Png)
            logo.Save(Path.Combine(root, "menu", "photo.png"), Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(Path.Combine(root, "index.html"),
            "<html><head><title>トップ</title><meta name=""description"" content=""店の案内""></head><body><main>" &
            "<h1>ようこそ</h1><h2>お知らせ</h2><p>本日は営業しています。</p><h2>アクセス</h2><p>駅から五分です。</p>" &
            "<img src=""images/logo.png"" alt=""ロゴ""><a href=""menu/food.html"">料理</a></main></body></html>")
        File.WriteAllBytes(Path.Combine(root, "menu", "food.html"), Encoding.GetEncoding(932).GetBytes(
            "<html><head><meta charset=""Shift_JIS""><title>料理</title></head><body><main><h1>料理メニュー</h1>" &
            "<p>季節の料理をご用意しています。</p><img src=""photo.png"" alt=""料理の写真""><img src=""../images/logo.png"" alt=""ロゴ""></main></body></html>"))
        File.WriteAllText(Path.Combine(root, "empty.html"), "<html><head><title>空</title></head><body></body></html>")
        Return root
    End Function

    Private Shared Sub ChooseSource(form As MainForm, caption As String)
        Ui.Run(Sub() form.radSourceMode.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = caption).Checked = True)
    End Sub

    ''' <summary>A main window that has rescued the saved site, with its output folder set to a new folder.</summary>
    Private Shared Function OpenRescued(ByRef folder As String, Optional outputFolder As String = Nothing) As MainForm
        folder = MakeSavedSite()
        Dim form = Ui.OpenMainForm()
        ChooseSource(form, "ローカルフォルダ")
        Dim target = folder
        Ui.Run(Sub() form.btnLocalFolder.Text = target)
        Ui.Click(form, "救出を開始")
        Ui.WaitUntil(Function() form.bsiStatus.Caption.StartsWith("救出が完了しました"))
        If outputFolder IsNot Nothing Then SetOutputFolder(form, outputFolder)
        Return form
    End Function

    Private Shared Function OpenSettings(form As MainForm, caption As String) As SettingsDialog
        Ui.Click(form, caption)
        Return DirectCast(Ui.WaitForDialog("詳細設定 - 公開サイト丸ごと救出・引っ越し素材ツール"), SettingsDialog)
    End Function

    Private Shared Sub SetOutputFolder(form As MainForm, outputFolder As String)
        Dim dialog = OpenSettings(form, "詳細設定")
        Ui.Run(Sub() dialog.btnOutputFolder.Text = outputFolder)
        Ui.Run(Sub() dialog.btnOk.PerformClick())
        Ui.WaitUntil(Function() form.bsiStatus.Caption = "詳細設定を更新しました。")
    End Sub

    Private Shared Function TreeTexts(form As MainForm) As List(Of String)
        Return Ui.Run(Function()
                          Dim texts As New List(Of String)()
                          Dim walk As Action(Of TreeNodeCollection) = Nothing
                          walk = Sub(nodes)
                                     For Each node As TreeNode In nodes
                                         texts.Add(node.Text)
                                         walk(node.Nodes)
                                     Next
                                 End Sub
                          walk(Ui.Tree(form.treePages).Nodes)
                          Return texts
                      End Function)
    End Function

    Private Shared Sub ChooseTreeNode(form As MainForm, textStart As String)
        Ui.Run(Sub()
                   Dim tree = Ui.Tree(form.treePages)
                   tree.ExpandAll()
                   Dim find As Func(Of TreeNodeCollection, TreeNode) = Nothing
                   find = Function(nodes) nodes.Cast(Of TreeNode)().Select(Function(n) If(n.Text.StartsWith(textStart), n, find(n.Nodes))).FirstOrDefault(Function(n) n IsNot Nothing)
                   tree.SelectedNode = find(tree.Nodes)
               End Sub)
    End Sub

    Private Shared Sub RightClickTreeNode(form As MainForm, textStart As String)
        ChooseTreeNode(form, textStart)
        Dim tree = Ui.Tree(form.treePages)
        Dim point = Ui.Run(Function() New Point(tree.SelectedNode.Bounds.X + 2, tree.SelectedNode.Bounds.Y + 2))
        Ui.MouseUp(tree, MouseButtons.Right, point)
    End Sub

    Private Shared Function Column(grid As DataGridView, caption As String) As List(Of String)
        Return Ui.Run(Function()
                          Dim index = grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = caption).Index
                          Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(index).Value)).ToList()
                      End Function)
    End Function

    Private Shared Sub RightClickRow(grid As DataGridView, row As Integer)
        Ui.MouseUp(grid, MouseButtons.Right, Ui.RowPoint(grid, row))
    End Sub

    <Fact>
    Public Sub Job02_SourceModeSwitchesTheBoxesAndStartNeedsTextInTheShownBox()
        Dim form = Ui.OpenMainForm()
        Try
            Dim start = Ui.Item(form, "救出を開始")
            Assert.False(Ui.Run(Function() start.Enabled))
            Ui.Run(Sub() form.txtStartUrl.Text = "example.com")
            Assert.True(Ui.Run(Function() start.Enabled))

            ChooseSource(form, "ローカルフォルダ")
            Assert.True(Ui.Run(Function() form.btnLocalFolder.Visible AndAlso Not form.txtStartUrl.Visible AndAlso form.lblTargetInput.Text = "場所："))
            Assert.False(Ui.Run(Function() start.Enabled))
            Ui.Run(Sub() form.btnLocalFolder.Text = Path.GetTempPath())
            Assert.True(Ui.Run(Function() start.Enabled))

            ChooseSource(form, "公開URL")
            Assert.True(Ui.Run(Function() form.txtStartUrl.Visible AndAlso Not form.btnLocalFolder.Visible AndAlso start.Enabled))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job04_OfflineRescueWarnsOfAMissingFolderThenReadsThePickedOne()
        Dim folder = MakeSavedSite()
        Dim form = Ui.OpenMainForm()
        Try
            ChooseSource(form, "ローカルフォルダ")
            Ui.Run(Sub() form.btnLocalFolder.Text = Path.Combine(folder, "missing"))
            Ui.Click(form, "救出を開始")
            Assert.Contains("ローカルフォルダが見つかりません", Ui.AnswerMessage("入力確認", DialogResult.OK))

            ' 参照... opens the folder dialog at the folder typed in the box, and OK puts its choice in the box.
            Ui.Run(Sub() form.btnLocalFolder.Text = folder)
            Ui.Post(Sub() form.btnLocalFolder.Controls.OfType(Of Button)().Single().PerformClick())
            Dim picker = Ui.WaitForDialog("Browse For Folder")
            Ui.Run(Sub() form.btnLocalFolder.Text = String.Empty)
            Ui.Run(Sub() picker.DialogResult = DialogResult.OK)
            Ui.WaitUntil(Function() form.btnLocalFolder.Text.TrimEnd("/"c) = folder)

            Ui.Click(form, "救出を開始")
            Ui.WaitUntil(Function() form.bsiStatus.Caption.StartsWith("救出が完了しました"))
            Dim ledger = Ui.Grid(form.grdInventory)
            Assert.True(New HashSet(Of String)(Column(ledger, "ページタイトル")).SetEquals({"トップ", "料理", "空"}))
            Ui.Run(Sub() form.radImageScope.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = "サイト全体の画像すべて").Checked = True)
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
            Assert.Equal({"トップ", "店の案内"}, Ui.Run(Function() {form.txtMetaTitle.Text, form.txtMetaDescription.Text}))
            ChooseTreeNode(form, "food.html")
            Assert.Equal({"料理", ""}, Ui.Run(Function() {form.txtMetaTitle.Text, form.txtMetaDescription.Text}))
            Assert.Contains("/menu/food.html", Ui.Run(Function() form.txtMetaUrl.Text))
            Assert.StartsWith("大見出し：料理メニュー", Ui.Run(Function() form.lblMetaStats.Text))
            Assert.Equal({"[H1] 料理メニュー"}, Column(Ui.Grid(form.grdHeadings), "見出しテキスト"))
            Assert.Contains("[H1]", Ui.Run(Function() form.memBodyText.Text))
            Ui.Run(Sub() form.chkShowStructuredBody.Checked = False)
            Dim plain = Ui.Run(Function() form.memBodyText.Text)
            Assert.Contains("季節の料理", plain)
            Assert.DoesNotContain("[H1]", plain)

            Ui.Click(form, "全ページ台帳（CSVプレビュー）")
            Dim ledger = Ui.Grid(form.grdInventory)
            Dim emptyRow = Column(ledger, "ページタイトル").IndexOf("空")
            Ui.Run(Sub() ledger.CurrentCell = ledger.Rows(emptyRow).Cells(0))
            Assert.Equal({"空", ""}, Ui.Run(Function() {form.txtMetaTitle.Text, form.memBodyText.Text}))
        Finally
            Ui.Close(form)
        End Try
    End Sub
    <Fact>
    Public Sub Job07_ImagesTabListsPreviewsAndItsMenuCopiesSavesOpensAndRemoves()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            Ui.Click(form, "画像素材一覧＆プレビュー")
            Dim images = Ui.Grid(form.grdImages)
            Assert.Equal({"logo.png"}, Column(images, "保存ファイル名"))
            Assert.True(Ui.Run(Function() form.picPreview.Image IsNot Nothing))
            Assert.Contains("代替テキスト: ロゴ", Ui.Run(Function() form.lblSelectedImgInfo.Text))
            Ui.Run(Sub() form.radImageScope.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = "サイト全体の画像すべて").Checked = True)
            Assert.Equal(2, Ui.Run(Function() images.Rows.Count))
            Dim photoRow = Column(images, "保存ファイル名").IndexOf("photo.png")
            Dim photoPath = Path.Combine(folder, "menu", "photo.png")

            For Each copy In {New With {.Caption = "画像URL / パスをコピー", .Expected = "photo.png"},
                              New With {.Caption = "保存ファイル名をコピー", .Expected = "photo.png"},
                              New With {.Caption = "代替テキスト (alt) をコピー", .Expected = "料理の写真"}}
                RightClickRow(images, photoRow)
                Ui.ClickPopupItem(form.popupImages, copy.Caption)
                Ui.WaitUntil(Function() Clipboard.GetText() = copy.Expected)
            Next

            RightClickRow(images, photoRow)
            Ui.ClickPopupItem(form.popupImages, "元画像URL / ファイルを開く")
            Assert.Contains(photoPath, Ui.AnswerOpenMessage())

            Dim savedCopy = Path.Combine(folder, "copy.png")
            RightClickRow(images, photoRow)
            Ui.ClickPopupItem(form.popupImages, "この画像を個別に保存...")
            Dim saveDialog = Ui.WaitForDialog("画像素材の個別保存")
            Ui.Run(Sub()
                       saveDialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "photo.png").Text = savedCopy
                       saveDialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                   End Sub)
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "画像を保存しました。")
            Assert.Equal(File.ReadAllBytes(photoPath), File.ReadAllBytes(savedCopy))

            RightClickRow(images, photoRow)
            Ui.ClickPopupItem(form.popupImages, "この画像をリストから除外")
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "画像「photo.png」を出力リストから除外しました。")
            Assert.Equal({"logo.png"}, Column(images, "保存ファイル名"))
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
            RightClickRow(headings, 1)
            Ui.ClickPopupItem(form.popupHeadings, "選択中の見出しをコピー")
            Ui.WaitUntil(Function() Clipboard.GetText() = "お知らせ")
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
            ChooseTreeNode(form, "food.html")
            Ui.Click(form, "本文コピー")
            Ui.WaitUntil(Function() Clipboard.GetText() = form.memBodyText.Text AndAlso Clipboard.GetText().Contains("季節の料理"))
            Ui.Click(form, "URLをコピー")
            Ui.WaitUntil(Function() Clipboard.GetText().EndsWith("/menu/food.html"))
            RightClickTreeNode(form, "food.html")
            Ui.ClickPopupItem(form.popupPages, "生HTMLをコピー")
            Ui.WaitUntil(Function() Clipboard.GetText().Contains("<h1>料理メニュー</h1>"))
            Ui.Click(form, "URLを開く")
            Assert.Contains(Path.Combine(folder, "menu", "food.html"), Ui.AnswerOpenMessage())

            RightClickTreeNode(form, "empty.html")
            Ui.ClickPopupItem(form.popupPages, "このページを救出結果から除外")
            Ui.WaitUntil(Function() form.bsiStatus.Caption = "ページ「/empty.html」を救出結果から除外しました。")
            Dim ledger = Ui.Grid(form.grdInventory)
            Assert.Equal({"1", "2"}, Column(ledger, "No"))
            Assert.DoesNotContain("空", Column(ledger, "ページタイトル"))
            Assert.DoesNotContain(TreeTexts(form), Function(t) t.StartsWith("empty.html"))
        Finally
            Ui.Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub Job11_ViewMenuSwitchesTabsShowsTheRawHtmlAndLogWindowAndFoldsTheTree()
        Dim folder As String = Nothing
        Dim form = OpenRescued(folder)
        Try
            For Each tabCaption In {"画像素材一覧＆プレビュー", "全ページ台帳（CSVプレビュー）", "ページ本文＆見出し構造"}
                Ui.Click(form, tabCaption)
                Ui.WaitUntil(Function() form.tabRightPreview.SelectedTabPage.Text = tabCaption)
            Next

            Ui.Click(form, "ツリーをすべて折りたたむ")
            Ui.WaitUntil(Function() Not Ui.Tree(form.treePages).Nodes(0).IsExpanded)
            Ui.Click(form, "ツリーをすべて展開")
            Ui.WaitUntil(Function() Ui.Tree(form.treePages).Nodes(0).IsExpanded)

            Ui.Click(form, "生HTML・実行ログを表示...")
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
End Class

Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.barManagerMain = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barMainMenu = New DevExpress.XtraBars.Bar()
        Me.barStep1 = New DevExpress.XtraBars.Bar()
        Me.barStep2 = New DevExpress.XtraBars.Bar()
        Me.barStatus = New DevExpress.XtraBars.Bar()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.mnuFile = New DevExpress.XtraBars.BarSubItem()
        Me.mnuEdit = New DevExpress.XtraBars.BarSubItem()
        Me.mnuView = New DevExpress.XtraBars.BarSubItem()
        Me.mnuHelp = New DevExpress.XtraBars.BarSubItem()
        Me.bbiStartCrawl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCancelCrawl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportAll = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiChooseOutputFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenOutputFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSettingsMenu = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSettingsToolbar = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiClearResults = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyBody = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyPageUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyRawHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenPageInBrowser = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRemovePage = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiTabDetail = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiTabImages = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiTabInventory = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowRawHtmlLogs = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExpandTree = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCollapseTree = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenManualToolbar = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckUpdateMenu = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenDalrilinSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckUpdateToolbar = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiStatus = New DevExpress.XtraBars.BarStaticItem()
        Me.beiProgress = New DevExpress.XtraBars.BarEditItem()
        Me.rpiProgress = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.bsiSummary = New DevExpress.XtraBars.BarStaticItem()
        Me.bbiStatusCredit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgOpenUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgCopyUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgCopyFileName = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgCopyAlt = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgSaveSingle = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgRemove = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHeadingCopySelected = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHeadingCopyAll = New DevExpress.XtraBars.BarButtonItem()
        Me.popupPages = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupImages = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupHeadings = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.splitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.grpSettings = New DevExpress.XtraEditors.GroupControl()
        Me.radSourceMode = New DevExpress.XtraEditors.RadioGroup()
        Me.lblTargetInput = New DevExpress.XtraEditors.LabelControl()
        Me.txtStartUrl = New DevExpress.XtraEditors.TextEdit()
        Me.btnLocalFolder = New DevExpress.XtraEditors.ButtonEdit()
        Me.pnlLeftSpacer = New DevExpress.XtraEditors.PanelControl()
        Me.grpPageTree = New DevExpress.XtraEditors.GroupControl()
        Me.treePages = New DevExpress.XtraTreeList.TreeList()
        Me.colTreeSegment = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeTitle = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeChars = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeImages = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.tabRightPreview = New DevExpress.XtraTab.XtraTabControl()
        Me.tabPageDetail = New DevExpress.XtraTab.XtraTabPage()
        Me.splitPageDetail = New DevExpress.XtraEditors.SplitContainerControl()
        Me.pnlMetaCard = New DevExpress.XtraEditors.PanelControl()
        Me.lblMetaUrlCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtMetaUrl = New DevExpress.XtraEditors.TextEdit()
        Me.lblMetaTitleCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtMetaTitle = New DevExpress.XtraEditors.TextEdit()
        Me.lblMetaDescCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtMetaDescription = New DevExpress.XtraEditors.TextEdit()
        Me.lblMetaStats = New DevExpress.XtraEditors.LabelControl()
        Me.grpHeadings = New DevExpress.XtraEditors.GroupControl()
        Me.grdHeadings = New DevExpress.XtraGrid.GridControl()
        Me.gvHeadings = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colHeadingTag = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHeadingText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grpBodyText = New DevExpress.XtraEditors.GroupControl()
        Me.pnlBodyToolbar = New DevExpress.XtraEditors.PanelControl()
        Me.chkShowStructuredBody = New DevExpress.XtraEditors.CheckEdit()
        Me.memBodyText = New DevExpress.XtraEditors.MemoEdit()
        Me.tabImages = New DevExpress.XtraTab.XtraTabPage()
        Me.pnlImageFilterBar = New DevExpress.XtraEditors.PanelControl()
        Me.radImageScope = New DevExpress.XtraEditors.RadioGroup()
        Me.lblImageCountNote = New DevExpress.XtraEditors.LabelControl()
        Me.splitImages = New DevExpress.XtraEditors.SplitContainerControl()
        Me.grdImages = New DevExpress.XtraGrid.GridControl()
        Me.gvImages = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colImgSavedName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgAlt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgSize = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgUrl = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grpImagePreview = New DevExpress.XtraEditors.GroupControl()
        Me.picPreview = New DevExpress.XtraEditors.PictureEdit()
        Me.lblSelectedImgInfo = New DevExpress.XtraEditors.LabelControl()
        Me.tabInventory = New DevExpress.XtraTab.XtraTabPage()
        Me.grdInventory = New DevExpress.XtraGrid.GridControl()
        Me.gvInventory = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colInvIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvRelPath = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvDesc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvH1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvChars = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvImgs = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvEncoding = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvUrl = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.barManagerMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rpiProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupPages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupHeadings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.SuspendLayout()
        CType(Me.grpSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSettings.SuspendLayout()
        CType(Me.radSourceMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartUrl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnLocalFolder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlLeftSpacer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpPageTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPageTree.SuspendLayout()
        CType(Me.treePages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabRightPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRightPreview.SuspendLayout()
        Me.tabPageDetail.SuspendLayout()
        CType(Me.splitPageDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitPageDetail.SuspendLayout()
        CType(Me.pnlMetaCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMetaCard.SuspendLayout()
        CType(Me.txtMetaUrl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMetaTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMetaDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpHeadings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpHeadings.SuspendLayout()
        CType(Me.grdHeadings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvHeadings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpBodyText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBodyText.SuspendLayout()
        CType(Me.pnlBodyToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBodyToolbar.SuspendLayout()
        CType(Me.chkShowStructuredBody.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memBodyText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabImages.SuspendLayout()
        CType(Me.pnlImageFilterBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImageFilterBar.SuspendLayout()
        CType(Me.radImageScope.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitImages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitImages.SuspendLayout()
        CType(Me.grdImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpImagePreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpImagePreview.SuspendLayout()
        CType(Me.picPreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabInventory.SuspendLayout()
        CType(Me.grdInventory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvInventory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'barManagerMain
        '
        Me.barManagerMain.AllowCustomization = False
        Me.barManagerMain.AllowQuickCustomization = False
        Me.barManagerMain.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.barMainMenu, Me.barStep1, Me.barStep2, Me.barStatus})
        Me.barManagerMain.DockControls.Add(Me.barDockControlTop)
        Me.barManagerMain.DockControls.Add(Me.barDockControlBottom)
        Me.barManagerMain.DockControls.Add(Me.barDockControlLeft)
        Me.barManagerMain.DockControls.Add(Me.barDockControlRight)
        Me.barManagerMain.Form = Me
        Me.barManagerMain.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuHelp, Me.bbiStartCrawl, Me.bbiCancelCrawl, Me.bbiExportAll, Me.bbiChooseOutputFolder, Me.bbiOpenOutputFolder, Me.bbiSettingsMenu, Me.bbiSettingsToolbar, Me.bbiClearResults, Me.bbiExit, Me.bbiCopyBody, Me.bbiCopyPageUrl, Me.bbiCopyRawHtml, Me.bbiOpenPageInBrowser, Me.bbiRemovePage, Me.bbiTabDetail, Me.bbiTabImages, Me.bbiTabInventory, Me.bbiShowRawHtmlLogs, Me.bbiExpandTree, Me.bbiCollapseTree, Me.bbiOpenManual, Me.bbiOpenManualToolbar, Me.bbiCheckUpdateMenu, Me.bbiOpenDalrilinSite, Me.bbiAbout, Me.bbiCheckUpdateToolbar, Me.bsiStatus, Me.beiProgress, Me.bsiSummary, Me.bbiStatusCredit, Me.bbiImgOpenUrl, Me.bbiImgCopyUrl, Me.bbiImgCopyFileName, Me.bbiImgCopyAlt, Me.bbiImgSaveSingle, Me.bbiImgRemove, Me.bbiHeadingCopySelected, Me.bbiHeadingCopyAll})
        Me.barManagerMain.MainMenu = Me.barMainMenu
        Me.barManagerMain.MaxItemId = 45
        Me.barManagerMain.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.rpiProgress})
        Me.barManagerMain.ShowScreenTipsInToolbars = True
        Me.barManagerMain.StatusBar = Me.barStatus
        '
        'barMainMenu
        '
        Me.barMainMenu.BarName = "Main menu"
        Me.barMainMenu.DockCol = 0
        Me.barMainMenu.DockRow = 0
        Me.barMainMenu.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barMainMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFile), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuEdit), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuView), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuHelp)})
        Me.barMainMenu.OptionsBar.AllowQuickCustomization = False
        Me.barMainMenu.OptionsBar.DrawDragBorder = False
        Me.barMainMenu.OptionsBar.MultiLine = True
        Me.barMainMenu.OptionsBar.UseWholeRow = True
        Me.barMainMenu.Text = "メインメニュー"
        '
        'barStep1
        '
        Me.barStep1.BarName = "Step1"
        Me.barStep1.DockCol = 0
        Me.barStep1.DockRow = 1
        Me.barStep1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barStep1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStartCrawl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancelCrawl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSettingsToolbar), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenManualToolbar), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckUpdateToolbar)})
        Me.barStep1.OptionsBar.AllowQuickCustomization = False
        Me.barStep1.OptionsBar.DrawDragBorder = False
        Me.barStep1.OptionsBar.MultiLine = False
        Me.barStep1.OptionsBar.UseWholeRow = True
        Me.barStep1.Text = "ステップ1：救出実行"
        '
        'barStep2
        '
        Me.barStep2.BarName = "Step2"
        Me.barStep2.DockCol = 0
        Me.barStep2.DockRow = 2
        Me.barStep2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barStep2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportAll), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyBody, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenPageInBrowser), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearResults)})
        Me.barStep2.OptionsBar.AllowQuickCustomization = False
        Me.barStep2.OptionsBar.DrawDragBorder = False
        Me.barStep2.OptionsBar.MultiLine = False
        Me.barStep2.OptionsBar.UseWholeRow = True
        Me.barStep2.Text = "ステップ2：保存・活用"
        '
        'barStatus
        '
        Me.barStatus.BarName = "Status bar"
        Me.barStatus.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.barStatus.DockCol = 0
        Me.barStatus.DockRow = 0
        Me.barStatus.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barStatus.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiStatus), New DevExpress.XtraBars.LinkPersistInfo(Me.beiProgress, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiSummary, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStatusCredit, True)})
        Me.barStatus.OptionsBar.AllowQuickCustomization = False
        Me.barStatus.OptionsBar.DrawDragBorder = False
        Me.barStatus.OptionsBar.UseWholeRow = True
        Me.barStatus.Text = "ステータスバー"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.barManagerMain
        Me.barDockControlTop.Size = New System.Drawing.Size(954, 82)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 718)
        Me.barDockControlBottom.Manager = Me.barManagerMain
        Me.barDockControlBottom.Size = New System.Drawing.Size(954, 26)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 82)
        Me.barDockControlLeft.Manager = Me.barManagerMain
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 636)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(954, 82)
        Me.barDockControlRight.Manager = Me.barManagerMain
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 636)
        '
        'mnuFile
        '
        Me.mnuFile.Caption = "ファイル(&F)"
        Me.mnuFile.Id = 0
        Me.mnuFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStartCrawl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancelCrawl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportAll, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiChooseOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSettingsMenu, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearResults), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExit, True)})
        Me.mnuFile.Name = "mnuFile"
        '
        'mnuEdit
        '
        Me.mnuEdit.Caption = "編集(&E)"
        Me.mnuEdit.Id = 1
        Me.mnuEdit.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyBody), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyPageUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyRawHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenPageInBrowser, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRemovePage, True)})
        Me.mnuEdit.Name = "mnuEdit"
        '
        'mnuView
        '
        Me.mnuView.Caption = "表示(&V)"
        Me.mnuView.Id = 2
        Me.mnuView.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabDetail), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabImages), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabInventory), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowRawHtmlLogs, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExpandTree, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCollapseTree)})
        Me.mnuView.Name = "mnuView"
        '
        'mnuHelp
        '
        Me.mnuHelp.Caption = "ヘルプ(&H)"
        Me.mnuHelp.Id = 3
        Me.mnuHelp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenManual), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckUpdateMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenDalrilinSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAbout, True)})
        Me.mnuHelp.Name = "mnuHelp"
        '
        'bbiStartCrawl
        '
        Me.bbiStartCrawl.Caption = "救出を開始"
        Me.bbiStartCrawl.Enabled = False
        Me.bbiStartCrawl.Hint = "指定した公開URLまたはローカルフォルダの解析・救出を開始します (F5)"
        Me.bbiStartCrawl.Id = 4
        Me.bbiStartCrawl.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F5)
        Me.bbiStartCrawl.Name = "bbiStartCrawl"
        Me.bbiStartCrawl.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCancelCrawl
        '
        Me.bbiCancelCrawl.Caption = "停止"
        Me.bbiCancelCrawl.Enabled = False
        Me.bbiCancelCrawl.Hint = "実行中の解析・保存処理を安全に停止します"
        Me.bbiCancelCrawl.Id = 5
        Me.bbiCancelCrawl.Name = "bbiCancelCrawl"
        Me.bbiCancelCrawl.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiExportAll
        '
        Me.bbiExportAll.Caption = "救出素材を一括保存"
        Me.bbiExportAll.Enabled = False
        Me.bbiExportAll.Hint = "抽出した本文・見出し・画像・ページ一覧CSVを出力先フォルダへ一括保存します (Ctrl" &
    "+S)"
        Me.bbiExportAll.Id = 6
        Me.bbiExportAll.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S)
        Me.bbiExportAll.Name = "bbiExportAll"
        Me.bbiExportAll.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiChooseOutputFolder
        '
        Me.bbiChooseOutputFolder.Caption = "出力先フォルダを指定..."
        Me.bbiChooseOutputFolder.Id = 7
        Me.bbiChooseOutputFolder.Name = "bbiChooseOutputFolder"
        '
        'bbiOpenOutputFolder
        '
        Me.bbiOpenOutputFolder.Caption = "出力先を開く"
        Me.bbiOpenOutputFolder.Enabled = False
        Me.bbiOpenOutputFolder.Hint = "出力先フォルダをエクスプローラーで開きます (Ctrl+O)"
        Me.bbiOpenOutputFolder.Id = 8
        Me.bbiOpenOutputFolder.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O)
        Me.bbiOpenOutputFolder.Name = "bbiOpenOutputFolder"
        Me.bbiOpenOutputFolder.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiSettingsMenu
        '
        Me.bbiSettingsMenu.Caption = "詳細設定..."
        Me.bbiSettingsMenu.Hint = "取得間隔・上限ページ数・画像収集・出力先フォルダを変更します"
        Me.bbiSettingsMenu.Id = 38
        Me.bbiSettingsMenu.Name = "bbiSettingsMenu"
        '
        'bbiSettingsToolbar
        '
        Me.bbiSettingsToolbar.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiSettingsToolbar.Caption = "詳細設定"
        Me.bbiSettingsToolbar.Hint = "取得間隔・上限ページ数・画像収集・出力先フォルダを設定します"
        Me.bbiSettingsToolbar.Id = 39
        Me.bbiSettingsToolbar.Name = "bbiSettingsToolbar"
        Me.bbiSettingsToolbar.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiClearResults
        '
        Me.bbiClearResults.Caption = "結果クリア"
        Me.bbiClearResults.Enabled = False
        Me.bbiClearResults.Hint = "現在の解析結果をクリアして初期状態に戻します"
        Me.bbiClearResults.Id = 9
        Me.bbiClearResults.Name = "bbiClearResults"
        Me.bbiClearResults.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiExit
        '
        Me.bbiExit.Caption = "終了(&X)"
        Me.bbiExit.Id = 10
        Me.bbiExit.Name = "bbiExit"
        '
        'bbiCopyBody
        '
        Me.bbiCopyBody.Caption = "本文コピー"
        Me.bbiCopyBody.Enabled = False
        Me.bbiCopyBody.Hint = "選択中ページの本文テキストをクリップボードへコピーします (Ctrl+Shift+C)"
        Me.bbiCopyBody.Id = 11
        Me.bbiCopyBody.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.C)
        Me.bbiCopyBody.Name = "bbiCopyBody"
        Me.bbiCopyBody.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCopyPageUrl
        '
        Me.bbiCopyPageUrl.Caption = "URLをコピー"
        Me.bbiCopyPageUrl.Enabled = False
        Me.bbiCopyPageUrl.Id = 12
        Me.bbiCopyPageUrl.Name = "bbiCopyPageUrl"
        '
        'bbiCopyRawHtml
        '
        Me.bbiCopyRawHtml.Caption = "生HTMLをコピー"
        Me.bbiCopyRawHtml.Enabled = False
        Me.bbiCopyRawHtml.Id = 13
        Me.bbiCopyRawHtml.Name = "bbiCopyRawHtml"
        '
        'bbiOpenPageInBrowser
        '
        Me.bbiOpenPageInBrowser.Caption = "URLを開く"
        Me.bbiOpenPageInBrowser.Enabled = False
        Me.bbiOpenPageInBrowser.Hint = "選択中ページのURL（またはローカルHTML）を既定ブラウザで開きます"
        Me.bbiOpenPageInBrowser.Id = 14
        Me.bbiOpenPageInBrowser.Name = "bbiOpenPageInBrowser"
        Me.bbiOpenPageInBrowser.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiRemovePage
        '
        Me.bbiRemovePage.Caption = "このページを救出結果から除外"
        Me.bbiRemovePage.Enabled = False
        Me.bbiRemovePage.Id = 15
        Me.bbiRemovePage.Name = "bbiRemovePage"
        '
        'bbiTabDetail
        '
        Me.bbiTabDetail.Caption = "ページ本文＆見出し構造"
        Me.bbiTabDetail.Id = 16
        Me.bbiTabDetail.Name = "bbiTabDetail"
        '
        'bbiTabImages
        '
        Me.bbiTabImages.Caption = "画像素材一覧＆プレビュー"
        Me.bbiTabImages.Id = 17
        Me.bbiTabImages.Name = "bbiTabImages"
        '
        'bbiTabInventory
        '
        Me.bbiTabInventory.Caption = "全ページ台帳（CSVプレビュー）"
        Me.bbiTabInventory.Id = 18
        Me.bbiTabInventory.Name = "bbiTabInventory"
        '
        'bbiShowRawHtmlLogs
        '
        Me.bbiShowRawHtmlLogs.Caption = "生HTML・実行ログを表示..."
        Me.bbiShowRawHtmlLogs.Enabled = False
        Me.bbiShowRawHtmlLogs.Hint = "選択ページの生HTMLソースと実行ログを別ウィンドウで確認します"
        Me.bbiShowRawHtmlLogs.Id = 19
        Me.bbiShowRawHtmlLogs.Name = "bbiShowRawHtmlLogs"
        '
        'bbiExpandTree
        '
        Me.bbiExpandTree.Caption = "ツリーをすべて展開"
        Me.bbiExpandTree.Enabled = False
        Me.bbiExpandTree.Id = 20
        Me.bbiExpandTree.Name = "bbiExpandTree"
        '
        'bbiCollapseTree
        '
        Me.bbiCollapseTree.Caption = "ツリーをすべて折りたたむ"
        Me.bbiCollapseTree.Enabled = False
        Me.bbiCollapseTree.Id = 21
        Me.bbiCollapseTree.Name = "bbiCollapseTree"
        '
        'bbiOpenManual
        '
        Me.bbiOpenManual.Caption = "オンラインマニュアルを開く"
        Me.bbiOpenManual.Hint = "オンラインマニュアルをブラウザで開きます"
        Me.bbiOpenManual.Id = 37
        Me.bbiOpenManual.Name = "bbiOpenManual"
        '
        'bbiOpenManualToolbar
        '
        Me.bbiOpenManualToolbar.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiOpenManualToolbar.Caption = "オンラインマニュアル"
        Me.bbiOpenManualToolbar.Hint = "オンラインマニュアルを既定ブラウザで開きます"
        Me.bbiOpenManualToolbar.Id = 40
        Me.bbiOpenManualToolbar.Name = "bbiOpenManualToolbar"
        Me.bbiOpenManualToolbar.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCheckUpdateMenu
        '
        Me.bbiCheckUpdateMenu.Caption = "最新版を確認"
        Me.bbiCheckUpdateMenu.Hint = "フリーソフト配布ページをブラウザで開きます"
        Me.bbiCheckUpdateMenu.Id = 22
        Me.bbiCheckUpdateMenu.Name = "bbiCheckUpdateMenu"
        '
        'bbiOpenDalrilinSite
        '
        Me.bbiOpenDalrilinSite.Caption = "WELDALIA公式サイトを開く"
        Me.bbiOpenDalrilinSite.Hint = "WELDALIA公式サイトをブラウザで開きます"
        Me.bbiOpenDalrilinSite.Id = 23
        Me.bbiOpenDalrilinSite.Name = "bbiOpenDalrilinSite"
        '
        'bbiAbout
        '
        Me.bbiAbout.Caption = "バージョン情報"
        Me.bbiAbout.Id = 24
        Me.bbiAbout.Name = "bbiAbout"
        '
        'bbiCheckUpdateToolbar
        '
        Me.bbiCheckUpdateToolbar.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiCheckUpdateToolbar.Caption = "最新版を確認"
        Me.bbiCheckUpdateToolbar.Hint = "既定ブラウザでフリーソフト配布ページを開いて最新版を確認します"
        Me.bbiCheckUpdateToolbar.Id = 25
        Me.bbiCheckUpdateToolbar.Name = "bbiCheckUpdateToolbar"
        Me.bbiCheckUpdateToolbar.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bsiStatus
        '
        Me.bsiStatus.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.bsiStatus.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiStatus.Caption = "左上でURLまたはフォルダを入力すると「救出を開始」が有効になります。"
        Me.bsiStatus.Id = 26
        Me.bsiStatus.Name = "bsiStatus"
        '
        'beiProgress
        '
        Me.beiProgress.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.beiProgress.CanOpenEdit = False
        Me.beiProgress.Edit = Me.rpiProgress
        Me.beiProgress.EditHeight = 16
        Me.beiProgress.EditValue = 0
        Me.beiProgress.EditWidth = 92
        Me.beiProgress.Id = 41
        Me.beiProgress.Name = "beiProgress"
        '
        'rpiProgress
        '
        Me.rpiProgress.Maximum = 100
        Me.rpiProgress.Minimum = 0
        Me.rpiProgress.Name = "rpiProgress"
        Me.rpiProgress.PercentView = True
        Me.rpiProgress.ShowTitle = True
        '
        'bsiSummary
        '
        Me.bsiSummary.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bsiSummary.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiSummary.Caption = "0 ページ / 画像 0 枚 / 0 文字"
        Me.bsiSummary.Id = 27
        Me.bsiSummary.Name = "bsiSummary"
        '
        'bbiStatusCredit
        '
        Me.bbiStatusCredit.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiStatusCredit.Caption = "提供：HP作成ソフト WELDALIA（https://weldalia.example/）"
        Me.bbiStatusCredit.Hint = "クリックしてWELDALIA公式サイトを開く"
        Me.bbiStatusCredit.Id = 28
        Me.bbiStatusCredit.Name = "bbiStatusCredit"
        Me.bbiStatusCredit.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiImgOpenUrl
        '
        Me.bbiImgOpenUrl.Caption = "元画像URL / ファイルを開く"
        Me.bbiImgOpenUrl.Enabled = False
        Me.bbiImgOpenUrl.Id = 29
        Me.bbiImgOpenUrl.Name = "bbiImgOpenUrl"
        '
        'bbiImgCopyUrl
        '
        Me.bbiImgCopyUrl.Caption = "画像URL / パスをコピー"
        Me.bbiImgCopyUrl.Enabled = False
        Me.bbiImgCopyUrl.Id = 30
        Me.bbiImgCopyUrl.Name = "bbiImgCopyUrl"
        '
        'bbiImgCopyFileName
        '
        Me.bbiImgCopyFileName.Caption = "保存ファイル名をコピー"
        Me.bbiImgCopyFileName.Enabled = False
        Me.bbiImgCopyFileName.Id = 31
        Me.bbiImgCopyFileName.Name = "bbiImgCopyFileName"
        '
        'bbiImgCopyAlt
        '
        Me.bbiImgCopyAlt.Caption = "代替テキスト (alt) をコピー"
        Me.bbiImgCopyAlt.Enabled = False
        Me.bbiImgCopyAlt.Id = 32
        Me.bbiImgCopyAlt.Name = "bbiImgCopyAlt"
        '
        'bbiImgSaveSingle
        '
        Me.bbiImgSaveSingle.Caption = "この画像を個別に保存..."
        Me.bbiImgSaveSingle.Enabled = False
        Me.bbiImgSaveSingle.Id = 33
        Me.bbiImgSaveSingle.Name = "bbiImgSaveSingle"
        '
        'bbiImgRemove
        '
        Me.bbiImgRemove.Caption = "この画像をリストから除外"
        Me.bbiImgRemove.Enabled = False
        Me.bbiImgRemove.Id = 34
        Me.bbiImgRemove.Name = "bbiImgRemove"
        '
        'bbiHeadingCopySelected
        '
        Me.bbiHeadingCopySelected.Caption = "選択中の見出しをコピー"
        Me.bbiHeadingCopySelected.Enabled = False
        Me.bbiHeadingCopySelected.Id = 35
        Me.bbiHeadingCopySelected.Name = "bbiHeadingCopySelected"
        '
        'bbiHeadingCopyAll
        '
        Me.bbiHeadingCopyAll.Caption = "すべての見出し一覧をコピー"
        Me.bbiHeadingCopyAll.Enabled = False
        Me.bbiHeadingCopyAll.Id = 36
        Me.bbiHeadingCopyAll.Name = "bbiHeadingCopyAll"
        '
        'popupPages
        '
        Me.popupPages.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenPageInBrowser), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyBody, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyPageUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyRawHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowRawHtmlLogs, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRemovePage, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExpandTree, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCollapseTree)})
        Me.popupPages.Manager = Me.barManagerMain
        Me.popupPages.Name = "popupPages"
        '
        'popupImages
        '
        Me.popupImages.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgOpenUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyUrl, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyFileName), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyAlt), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgSaveSingle, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgRemove, True)})
        Me.popupImages.Manager = Me.barManagerMain
        Me.popupImages.Name = "popupImages"
        '
        'popupHeadings
        '
        Me.popupHeadings.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiHeadingCopySelected), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiHeadingCopyAll)})
        Me.popupHeadings.Manager = Me.barManagerMain
        Me.popupHeadings.Name = "popupHeadings"
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        Me.splitMain.Horizontal = True
        Me.splitMain.Location = New System.Drawing.Point(0, 82)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Panel1.Controls.Add(Me.grpPageTree)
        Me.splitMain.Panel1.Controls.Add(Me.pnlLeftSpacer)
        Me.splitMain.Panel1.Controls.Add(Me.grpSettings)
        Me.splitMain.Panel1.MinSize = 230
        Me.splitMain.Panel1.Padding = New System.Windows.Forms.Padding(8, 6, 4, 6)
        Me.splitMain.Panel2.Controls.Add(Me.tabRightPreview)
        Me.splitMain.Panel2.MinSize = 560
        Me.splitMain.Panel2.Padding = New System.Windows.Forms.Padding(4, 6, 8, 6)
        Me.splitMain.Size = New System.Drawing.Size(954, 636)
        Me.splitMain.SplitterPosition = 264
        Me.splitMain.TabIndex = 0
        '
        'grpSettings
        '
        Me.grpSettings.Controls.Add(Me.radSourceMode)
        Me.grpSettings.Controls.Add(Me.lblTargetInput)
        Me.grpSettings.Controls.Add(Me.txtStartUrl)
        Me.grpSettings.Controls.Add(Me.btnLocalFolder)
        Me.grpSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpSettings.Location = New System.Drawing.Point(8, 6)
        Me.grpSettings.Name = "grpSettings"
        Me.grpSettings.Size = New System.Drawing.Size(252, 86)
        Me.grpSettings.TabIndex = 0
        Me.grpSettings.Text = "1. 救出元の指定"
        '
        'radSourceMode
        '
        Me.radSourceMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.radSourceMode.Location = New System.Drawing.Point(6, 24)
        Me.radSourceMode.Name = "radSourceMode"
        Me.radSourceMode.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.radSourceMode.Properties.Columns = 2
        Me.radSourceMode.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, "公開URL"), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "ローカルフォルダ")})
        Me.radSourceMode.SelectedIndex = 0
        Me.radSourceMode.Size = New System.Drawing.Size(240, 24)
        Me.radSourceMode.TabIndex = 0
        '
        'lblTargetInput
        '
        Me.lblTargetInput.Location = New System.Drawing.Point(8, 55)
        Me.lblTargetInput.Name = "lblTargetInput"
        Me.lblTargetInput.Text = "URL："
        '
        'txtStartUrl
        '
        Me.txtStartUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStartUrl.Location = New System.Drawing.Point(50, 52)
        Me.txtStartUrl.Name = "txtStartUrl"
        Me.txtStartUrl.Properties.NullValuePrompt = "https://example.com/"
        Me.txtStartUrl.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtStartUrl.Size = New System.Drawing.Size(193, 24)
        Me.txtStartUrl.TabIndex = 1
        '
        'btnLocalFolder
        '
        Me.btnLocalFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLocalFolder.Location = New System.Drawing.Point(50, 52)
        Me.btnLocalFolder.Name = "btnLocalFolder"
        Me.btnLocalFolder.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "参照...", -1, True, True, False, New DevExpress.XtraEditors.Controls.EditorButtonImageOptions())})
        Me.btnLocalFolder.Properties.NullValuePrompt = "HTMLフォルダを選択..."
        Me.btnLocalFolder.Properties.NullValuePromptShowForEmptyValue = True
        Me.btnLocalFolder.Size = New System.Drawing.Size(193, 24)
        Me.btnLocalFolder.TabIndex = 2
        Me.btnLocalFolder.Visible = False
        '
        'pnlLeftSpacer
        '
        Me.pnlLeftSpacer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlLeftSpacer.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLeftSpacer.Location = New System.Drawing.Point(8, 92)
        Me.pnlLeftSpacer.Name = "pnlLeftSpacer"
        Me.pnlLeftSpacer.Size = New System.Drawing.Size(252, 6)
        Me.pnlLeftSpacer.TabStop = False
        '
        'grpPageTree
        '
        Me.grpPageTree.Controls.Add(Me.treePages)
        Me.grpPageTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPageTree.Location = New System.Drawing.Point(8, 98)
        Me.grpPageTree.Name = "grpPageTree"
        Me.grpPageTree.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpPageTree.Size = New System.Drawing.Size(252, 532)
        Me.grpPageTree.TabIndex = 1
        Me.grpPageTree.Text = "2. 抽出ページ階層ツリー"
        '
        'treePages
        '
        Me.treePages.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colTreeSegment, Me.colTreeTitle, Me.colTreeChars, Me.colTreeImages})
        Me.treePages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treePages.KeyFieldName = "NodeId"
        Me.treePages.Location = New System.Drawing.Point(6, 27)
        Me.treePages.Name = "treePages"
        Me.treePages.OptionsBehavior.Editable = False
        Me.treePages.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.treePages.OptionsView.ShowHorzLines = False
        Me.treePages.OptionsView.ShowIndicator = False
        Me.treePages.OptionsView.ShowVertLines = False
        Me.treePages.ParentFieldName = "ParentNodeId"
        Me.treePages.Size = New System.Drawing.Size(240, 499)
        Me.treePages.TabIndex = 0
        '
        'colTreeSegment
        '
        Me.colTreeSegment.Caption = "階層"
        Me.colTreeSegment.FieldName = "DisplaySegment"
        Me.colTreeSegment.Name = "colTreeSegment"
        Me.colTreeSegment.Visible = True
        Me.colTreeSegment.VisibleIndex = 0
        Me.colTreeSegment.Width = 78
        '
        'colTreeTitle
        '
        Me.colTreeTitle.Caption = "タイトル"
        Me.colTreeTitle.FieldName = "Title"
        Me.colTreeTitle.Name = "colTreeTitle"
        Me.colTreeTitle.Visible = True
        Me.colTreeTitle.VisibleIndex = 1
        Me.colTreeTitle.Width = 70
        '
        'colTreeChars
        '
        Me.colTreeChars.Caption = "文字"
        Me.colTreeChars.FieldName = "CharacterCount"
        Me.colTreeChars.Format.FormatString = "N0"
        Me.colTreeChars.Format.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTreeChars.MinWidth = 46
        Me.colTreeChars.Name = "colTreeChars"
        Me.colTreeChars.Visible = True
        Me.colTreeChars.VisibleIndex = 2
        Me.colTreeChars.Width = 46
        '
        'colTreeImages
        '
        Me.colTreeImages.Caption = "画像"
        Me.colTreeImages.FieldName = "ImageCount"
        Me.colTreeImages.MinWidth = 46
        Me.colTreeImages.Name = "colTreeImages"
        Me.colTreeImages.Visible = True
        Me.colTreeImages.VisibleIndex = 3
        Me.colTreeImages.Width = 46
        '
        'tabRightPreview
        '
        Me.tabRightPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabRightPreview.Location = New System.Drawing.Point(4, 6)
        Me.tabRightPreview.Name = "tabRightPreview"
        Me.tabRightPreview.SelectedTabPage = Me.tabPageDetail
        Me.tabRightPreview.Size = New System.Drawing.Size(673, 624)
        Me.tabRightPreview.TabIndex = 0
        Me.tabRightPreview.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tabPageDetail, Me.tabImages, Me.tabInventory})
        '
        'tabPageDetail
        '
        Me.tabPageDetail.Controls.Add(Me.splitPageDetail)
        Me.tabPageDetail.Controls.Add(Me.pnlMetaCard)
        Me.tabPageDetail.Name = "tabPageDetail"
        Me.tabPageDetail.Padding = New System.Windows.Forms.Padding(6)
        Me.tabPageDetail.Size = New System.Drawing.Size(671, 595)
        Me.tabPageDetail.Text = "ページ本文＆見出し構造"
        '
        'pnlMetaCard
        '
        Me.pnlMetaCard.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMetaCard.Controls.Add(Me.lblMetaUrlCaption)
        Me.pnlMetaCard.Controls.Add(Me.txtMetaUrl)
        Me.pnlMetaCard.Controls.Add(Me.lblMetaTitleCaption)
        Me.pnlMetaCard.Controls.Add(Me.txtMetaTitle)
        Me.pnlMetaCard.Controls.Add(Me.lblMetaDescCaption)
        Me.pnlMetaCard.Controls.Add(Me.txtMetaDescription)
        Me.pnlMetaCard.Controls.Add(Me.lblMetaStats)
        Me.pnlMetaCard.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMetaCard.Location = New System.Drawing.Point(6, 6)
        Me.pnlMetaCard.Name = "pnlMetaCard"
        Me.pnlMetaCard.Size = New System.Drawing.Size(659, 108)
        Me.pnlMetaCard.TabIndex = 0
        '
        'lblMetaUrlCaption
        '
        Me.lblMetaUrlCaption.Location = New System.Drawing.Point(6, 9)
        Me.lblMetaUrlCaption.Name = "lblMetaUrlCaption"
        Me.lblMetaUrlCaption.Text = "URL / パス："
        '
        'txtMetaUrl
        '
        Me.txtMetaUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMetaUrl.Location = New System.Drawing.Point(104, 6)
        Me.txtMetaUrl.Name = "txtMetaUrl"
        Me.txtMetaUrl.Properties.ReadOnly = True
        Me.txtMetaUrl.Size = New System.Drawing.Size(549, 23)
        '
        'lblMetaTitleCaption
        '
        Me.lblMetaTitleCaption.Location = New System.Drawing.Point(6, 35)
        Me.lblMetaTitleCaption.Name = "lblMetaTitleCaption"
        Me.lblMetaTitleCaption.Text = "ページタイトル："
        '
        'txtMetaTitle
        '
        Me.txtMetaTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMetaTitle.Location = New System.Drawing.Point(104, 32)
        Me.txtMetaTitle.Name = "txtMetaTitle"
        Me.txtMetaTitle.Properties.ReadOnly = True
        Me.txtMetaTitle.Size = New System.Drawing.Size(549, 23)
        '
        'lblMetaDescCaption
        '
        Me.lblMetaDescCaption.Location = New System.Drawing.Point(6, 61)
        Me.lblMetaDescCaption.Name = "lblMetaDescCaption"
        Me.lblMetaDescCaption.Text = "ページ説明文："
        '
        'txtMetaDescription
        '
        Me.txtMetaDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMetaDescription.Location = New System.Drawing.Point(104, 58)
        Me.txtMetaDescription.Name = "txtMetaDescription"
        Me.txtMetaDescription.Properties.ReadOnly = True
        Me.txtMetaDescription.Size = New System.Drawing.Size(549, 23)
        '
        'lblMetaStats
        '
        Me.lblMetaStats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMetaStats.AutoEllipsis = True
        Me.lblMetaStats.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblMetaStats.Location = New System.Drawing.Point(104, 86)
        Me.lblMetaStats.Name = "lblMetaStats"
        Me.lblMetaStats.Size = New System.Drawing.Size(549, 16)
        Me.lblMetaStats.Text = "大見出し：-  ｜  本文：0 文字  ｜  ページ内画像：0 枚"
        '
        'splitPageDetail
        '
        Me.splitPageDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitPageDetail.Horizontal = False
        Me.splitPageDetail.Location = New System.Drawing.Point(6, 114)
        Me.splitPageDetail.Name = "splitPageDetail"
        Me.splitPageDetail.Panel1.Controls.Add(Me.grpHeadings)
        Me.splitPageDetail.Panel2.Controls.Add(Me.grpBodyText)
        Me.splitPageDetail.Size = New System.Drawing.Size(659, 475)
        Me.splitPageDetail.SplitterPosition = 160
        Me.splitPageDetail.TabIndex = 1
        '
        'grpHeadings
        '
        Me.grpHeadings.Controls.Add(Me.grdHeadings)
        Me.grpHeadings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpHeadings.Name = "grpHeadings"
        Me.grpHeadings.Text = "見出し構造（H1〜H3 / 右クリックでコピー）"
        '
        'grdHeadings
        '
        Me.grdHeadings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdHeadings.MainView = Me.gvHeadings
        Me.grdHeadings.Name = "grdHeadings"
        Me.grdHeadings.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvHeadings})
        '
        'gvHeadings
        '
        Me.gvHeadings.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colHeadingTag, Me.colHeadingText})
        Me.gvHeadings.GridControl = Me.grdHeadings
        Me.gvHeadings.Name = "gvHeadings"
        Me.gvHeadings.OptionsBehavior.Editable = False
        Me.gvHeadings.OptionsView.EnableAppearanceEvenRow = True
        Me.gvHeadings.OptionsView.ShowGroupPanel = False
        Me.gvHeadings.OptionsView.ShowIndicator = False
        '
        'colHeadingTag
        '
        Me.colHeadingTag.Caption = "見出し"
        Me.colHeadingTag.FieldName = "TagName"
        Me.colHeadingTag.MaxWidth = 70
        Me.colHeadingTag.Name = "colHeadingTag"
        Me.colHeadingTag.Visible = True
        Me.colHeadingTag.VisibleIndex = 0
        Me.colHeadingTag.Width = 65
        '
        'colHeadingText
        '
        Me.colHeadingText.Caption = "見出しテキスト"
        Me.colHeadingText.FieldName = "IndentedDisplay"
        Me.colHeadingText.Name = "colHeadingText"
        Me.colHeadingText.Visible = True
        Me.colHeadingText.VisibleIndex = 1
        Me.colHeadingText.Width = 560
        '
        'grpBodyText
        '
        Me.grpBodyText.Controls.Add(Me.memBodyText)
        Me.grpBodyText.Controls.Add(Me.pnlBodyToolbar)
        Me.grpBodyText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpBodyText.Name = "grpBodyText"
        Me.grpBodyText.Text = "抽出されたメイン本文（メニュー・フッター除外）"
        '
        'pnlBodyToolbar
        '
        Me.pnlBodyToolbar.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBodyToolbar.Controls.Add(Me.chkShowStructuredBody)
        Me.pnlBodyToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBodyToolbar.Name = "pnlBodyToolbar"
        Me.pnlBodyToolbar.Size = New System.Drawing.Size(655, 28)
        '
        'chkShowStructuredBody
        '
        Me.chkShowStructuredBody.Checked = True
        Me.chkShowStructuredBody.Location = New System.Drawing.Point(8, 3)
        Me.chkShowStructuredBody.Name = "chkShowStructuredBody"
        Me.chkShowStructuredBody.Properties.Caption = "見出しラベル（[H1]〜[H3]）を本文に付けて表示する"
        Me.chkShowStructuredBody.Size = New System.Drawing.Size(340, 22)
        '
        'memBodyText
        '
        Me.memBodyText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.memBodyText.Name = "memBodyText"
        Me.memBodyText.Properties.ReadOnly = True
        Me.memBodyText.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'tabImages
        '
        Me.tabImages.Controls.Add(Me.splitImages)
        Me.tabImages.Controls.Add(Me.pnlImageFilterBar)
        Me.tabImages.Name = "tabImages"
        Me.tabImages.Padding = New System.Windows.Forms.Padding(6)
        Me.tabImages.Size = New System.Drawing.Size(671, 595)
        Me.tabImages.Text = "画像素材一覧＆プレビュー"
        '
        'pnlImageFilterBar
        '
        Me.pnlImageFilterBar.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlImageFilterBar.Controls.Add(Me.radImageScope)
        Me.pnlImageFilterBar.Controls.Add(Me.lblImageCountNote)
        Me.pnlImageFilterBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlImageFilterBar.Name = "pnlImageFilterBar"
        Me.pnlImageFilterBar.Size = New System.Drawing.Size(659, 32)
        '
        'radImageScope
        '
        Me.radImageScope.Location = New System.Drawing.Point(4, 2)
        Me.radImageScope.Name = "radImageScope"
        Me.radImageScope.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.radImageScope.Properties.Columns = 2
        Me.radImageScope.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, "選択中ページの画像"), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "サイト全体の画像すべて")})
        Me.radImageScope.SelectedIndex = 0
        Me.radImageScope.Size = New System.Drawing.Size(390, 26)
        '
        'lblImageCountNote
        '
        Me.lblImageCountNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImageCountNote.Appearance.Options.UseTextOptions = True
        Me.lblImageCountNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblImageCountNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblImageCountNote.Location = New System.Drawing.Point(495, 7)
        Me.lblImageCountNote.Name = "lblImageCountNote"
        Me.lblImageCountNote.Size = New System.Drawing.Size(156, 18)
        Me.lblImageCountNote.Text = "表示件数: 0 件"
        '
        'splitImages
        '
        Me.splitImages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitImages.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.splitImages.Horizontal = True
        Me.splitImages.Location = New System.Drawing.Point(6, 38)
        Me.splitImages.Name = "splitImages"
        Me.splitImages.Panel1.Controls.Add(Me.grdImages)
        Me.splitImages.Panel2.Controls.Add(Me.grpImagePreview)
        Me.splitImages.Size = New System.Drawing.Size(659, 551)
        Me.splitImages.SplitterPosition = 200
        '
        'grdImages
        '
        Me.grdImages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdImages.MainView = Me.gvImages
        Me.grdImages.Name = "grdImages"
        Me.grdImages.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvImages})
        '
        'gvImages
        '
        Me.gvImages.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colImgSavedName, Me.colImgAlt, Me.colImgSize, Me.colImgStatus, Me.colImgUrl})
        Me.gvImages.GridControl = Me.grdImages
        Me.gvImages.Name = "gvImages"
        Me.gvImages.OptionsBehavior.Editable = False
        Me.gvImages.OptionsFind.AlwaysVisible = True
        Me.gvImages.OptionsView.EnableAppearanceEvenRow = True
        Me.gvImages.OptionsView.ShowGroupPanel = False
        '
        'colImgSavedName
        '
        Me.colImgSavedName.Caption = "保存ファイル名"
        Me.colImgSavedName.FieldName = "SavedFileName"
        Me.colImgSavedName.Name = "colImgSavedName"
        Me.colImgSavedName.Visible = True
        Me.colImgSavedName.VisibleIndex = 0
        Me.colImgSavedName.Width = 150
        '
        'colImgAlt
        '
        Me.colImgAlt.Caption = "代替テキスト (alt)"
        Me.colImgAlt.FieldName = "AltText"
        Me.colImgAlt.Name = "colImgAlt"
        Me.colImgAlt.Visible = True
        Me.colImgAlt.VisibleIndex = 1
        Me.colImgAlt.Width = 90
        '
        'colImgSize
        '
        Me.colImgSize.Caption = "サイズ"
        Me.colImgSize.FieldName = "FileSizeDisplay"
        Me.colImgSize.Name = "colImgSize"
        Me.colImgSize.Visible = True
        Me.colImgSize.VisibleIndex = 2
        Me.colImgSize.Width = 72
        '
        'colImgStatus
        '
        Me.colImgStatus.Caption = "状態"
        Me.colImgStatus.FieldName = "StatusMessage"
        Me.colImgStatus.Name = "colImgStatus"
        Me.colImgStatus.Visible = True
        Me.colImgStatus.VisibleIndex = 3
        Me.colImgStatus.Width = 110
        '
        'colImgUrl
        '
        Me.colImgUrl.Caption = "元画像URL / ファイル"
        Me.colImgUrl.FieldName = "SourceUrl"
        Me.colImgUrl.Name = "colImgUrl"
        Me.colImgUrl.Visible = True
        Me.colImgUrl.VisibleIndex = 4
        Me.colImgUrl.Width = 103
        '
        'grpImagePreview
        '
        Me.grpImagePreview.Controls.Add(Me.picPreview)
        Me.grpImagePreview.Controls.Add(Me.lblSelectedImgInfo)
        Me.grpImagePreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpImagePreview.Name = "grpImagePreview"
        Me.grpImagePreview.Text = "選択画像のプレビュー"
        '
        'lblSelectedImgInfo
        '
        Me.lblSelectedImgInfo.AutoEllipsis = True
        Me.lblSelectedImgInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSelectedImgInfo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblSelectedImgInfo.Name = "lblSelectedImgInfo"
        Me.lblSelectedImgInfo.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.lblSelectedImgInfo.Size = New System.Drawing.Size(241, 44)
        Me.lblSelectedImgInfo.Text = "一覧から画像を選択してください"
        '
        'picPreview
        '
        Me.picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Properties.NullText = "（プレビューなし）"
        Me.picPreview.Properties.ReadOnly = True
        Me.picPreview.Properties.ShowMenu = False
        Me.picPreview.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        '
        'tabInventory
        '
        Me.tabInventory.Controls.Add(Me.grdInventory)
        Me.tabInventory.Name = "tabInventory"
        Me.tabInventory.Padding = New System.Windows.Forms.Padding(6)
        Me.tabInventory.Size = New System.Drawing.Size(671, 595)
        Me.tabInventory.Text = "全ページ台帳（CSVプレビュー）"
        '
        'grdInventory
        '
        Me.grdInventory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdInventory.MainView = Me.gvInventory
        Me.grdInventory.Name = "grdInventory"
        Me.grdInventory.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvInventory})
        '
        'gvInventory
        '
        Me.gvInventory.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colInvIndex, Me.colInvRelPath, Me.colInvTitle, Me.colInvDesc, Me.colInvH1, Me.colInvChars, Me.colInvImgs, Me.colInvEncoding, Me.colInvStatus, Me.colInvUrl})
        Me.gvInventory.GridControl = Me.grdInventory
        Me.gvInventory.Name = "gvInventory"
        Me.gvInventory.OptionsBehavior.Editable = False
        Me.gvInventory.OptionsDetail.EnableMasterViewMode = False
        Me.gvInventory.OptionsFind.AlwaysVisible = True
        Me.gvInventory.OptionsView.ColumnAutoWidth = False
        Me.gvInventory.OptionsView.EnableAppearanceEvenRow = True
        Me.gvInventory.OptionsView.ShowGroupPanel = False
        '
        'colInvIndex
        '
        Me.colInvIndex.Caption = "No"
        Me.colInvIndex.FieldName = "Index"
        Me.colInvIndex.Name = "colInvIndex"
        Me.colInvIndex.Visible = True
        Me.colInvIndex.VisibleIndex = 0
        Me.colInvIndex.Width = 50
        '
        'colInvRelPath
        '
        Me.colInvRelPath.Caption = "階層パス"
        Me.colInvRelPath.FieldName = "RelativePath"
        Me.colInvRelPath.Name = "colInvRelPath"
        Me.colInvRelPath.Visible = True
        Me.colInvRelPath.VisibleIndex = 1
        Me.colInvRelPath.Width = 145
        '
        'colInvTitle
        '
        Me.colInvTitle.Caption = "ページタイトル"
        Me.colInvTitle.FieldName = "Title"
        Me.colInvTitle.Name = "colInvTitle"
        Me.colInvTitle.Visible = True
        Me.colInvTitle.VisibleIndex = 2
        Me.colInvTitle.Width = 190
        '
        'colInvDesc
        '
        Me.colInvDesc.Caption = "ページ説明文"
        Me.colInvDesc.FieldName = "MetaDescription"
        Me.colInvDesc.Name = "colInvDesc"
        Me.colInvDesc.Visible = True
        Me.colInvDesc.VisibleIndex = 3
        Me.colInvDesc.Width = 210
        '
        'colInvH1
        '
        Me.colInvH1.Caption = "大見出し (H1)"
        Me.colInvH1.FieldName = "PrimaryH1"
        Me.colInvH1.Name = "colInvH1"
        Me.colInvH1.Visible = True
        Me.colInvH1.VisibleIndex = 4
        Me.colInvH1.Width = 160
        '
        'colInvChars
        '
        Me.colInvChars.Caption = "文字数"
        Me.colInvChars.DisplayFormat.FormatString = "N0"
        Me.colInvChars.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colInvChars.FieldName = "CharacterCount"
        Me.colInvChars.Name = "colInvChars"
        Me.colInvChars.Visible = True
        Me.colInvChars.VisibleIndex = 5
        Me.colInvChars.Width = 70
        '
        'colInvImgs
        '
        Me.colInvImgs.Caption = "画像枚数"
        Me.colInvImgs.FieldName = "ImageCount"
        Me.colInvImgs.Name = "colInvImgs"
        Me.colInvImgs.Visible = True
        Me.colInvImgs.VisibleIndex = 6
        Me.colInvImgs.Width = 70
        '
        'colInvEncoding
        '
        Me.colInvEncoding.Caption = "文字コード"
        Me.colInvEncoding.FieldName = "EncodingName"
        Me.colInvEncoding.Name = "colInvEncoding"
        Me.colInvEncoding.Visible = True
        Me.colInvEncoding.VisibleIndex = 7
        Me.colInvEncoding.Width = 85
        '
        'colInvStatus
        '
        Me.colInvStatus.Caption = "状態"
        Me.colInvStatus.FieldName = "StatusText"
        Me.colInvStatus.Name = "colInvStatus"
        Me.colInvStatus.Visible = True
        Me.colInvStatus.VisibleIndex = 8
        Me.colInvStatus.Width = 85
        '
        'colInvUrl
        '
        Me.colInvUrl.Caption = "URL"
        Me.colInvUrl.FieldName = "Url"
        Me.colInvUrl.Name = "colInvUrl"
        Me.colInvUrl.Visible = True
        Me.colInvUrl.VisibleIndex = 9
        Me.colInvUrl.Width = 250
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 17!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(954, 744)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.MinimumSize = New System.Drawing.Size(880, 640)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "公開サイト丸ごと救出・引っ越し素材ツール by WELDALIA"
        CType(Me.barManagerMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rpiProgress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupPages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupHeadings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me.grpSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSettings.ResumeLayout(False)
        Me.grpSettings.PerformLayout()
        CType(Me.radSourceMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartUrl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnLocalFolder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlLeftSpacer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpPageTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPageTree.ResumeLayout(False)
        CType(Me.treePages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabRightPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRightPreview.ResumeLayout(False)
        Me.tabPageDetail.ResumeLayout(False)
        CType(Me.splitPageDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitPageDetail.ResumeLayout(False)
        CType(Me.pnlMetaCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMetaCard.ResumeLayout(False)
        Me.pnlMetaCard.PerformLayout()
        CType(Me.txtMetaUrl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMetaTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMetaDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpHeadings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpHeadings.ResumeLayout(False)
        CType(Me.grdHeadings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvHeadings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpBodyText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBodyText.ResumeLayout(False)
        CType(Me.pnlBodyToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBodyToolbar.ResumeLayout(False)
        CType(Me.chkShowStructuredBody.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memBodyText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabImages.ResumeLayout(False)
        CType(Me.pnlImageFilterBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImageFilterBar.ResumeLayout(False)
        Me.pnlImageFilterBar.PerformLayout()
        CType(Me.radImageScope.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitImages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitImages.ResumeLayout(False)
        CType(Me.grdImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpImagePreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpImagePreview.ResumeLayout(False)
        CType(Me.picPreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabInventory.ResumeLayout(False)
        CType(Me.grdInventory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvInventory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

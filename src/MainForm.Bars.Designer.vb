Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents barManagerMain As DevExpress.XtraBars.BarManager
    Friend WithEvents barMainMenu As DevExpress.XtraBars.Bar
    Friend WithEvents barStep1 As DevExpress.XtraBars.Bar
    Friend WithEvents barStep2 As DevExpress.XtraBars.Bar
    Friend WithEvents barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents mnuFile As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuEdit As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuView As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuHelp As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiStartCrawl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCancelCrawl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExportAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiChooseOutputFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenOutputFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSettingsMenu As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSettingsToolbar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiClearResults As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyBody As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyPageUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyRawHtml As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenPageInBrowser As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiRemovePage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiTabDetail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiTabImages As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiTabInventory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowRawHtmlLogs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExpandTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCollapseTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenManual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenManualToolbar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCheckUpdateMenu As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenDalrilinSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCheckUpdateToolbar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiStatus As DevExpress.XtraBars.BarStaticItem

End Class

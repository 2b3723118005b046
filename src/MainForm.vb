' Main window of the site-rescue tool, holding a crawler for live sites, a scanner for offline
' folders and a package exporter, each created once with the form and kept for its lifetime. The
' form tracks the current run through a cancellation source, the latest result, the selected page,
' a live page list and log lines, plus crawl settings with built-in defaults. The constructor must
' call InitializeComponent before anything else, because every later step uses designer-created
' controls. Loading then restores the saved window bounds, and showing puts focus on the URL box.
Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList.Columns
Imports SiteRescueExtractor.Services
Imports SiteRescueExtractor.Services.Exporters
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits XtraForm

    Private ReadOnly _crawlerService As New SiteCrawlerService()
    Private ReadOnly _offlineScanner As New OfflineFolderScannerService()
    Private ReadOnly _standardExporter As New StandardPackageExporter()

    ''' <summary>
    ''' Starts as Nothing and stays Nothing until a cancellation source is assigned to it.
    ''' </summary>
    Private _cts As CancellationTokenSource = Nothing
    Private _currentResult As SiteRescueResult = Nothing
    Private _selectedPage As PageAsset = Nothing
    ''' <summary>
    ''' ReadOnly fixes only the list reference, so its contents can still be cleared and refilled
    ''' between runs.
    ''' </summary>
    Private ReadOnly _livePages As New List(Of PageAsset)()
    Private ReadOnly _executionLogs As New List(Of String)()

    Private _isBusy As Boolean = False
    Private _popupPagesFromTree As Boolean = True

    ''' <summary>
    ''' Default crawl settings are a 300 ms delay, 2 concurrent requests and a 200-page cap, and the
    ''' three flags below start True.
    ''' </summary>
    Private _delayMilliseconds As Integer = 300
    Private _maxConcurrency As Integer = 2
    Private _maxPages As Integer = 200
    Private _downloadImages As Boolean = True
    Private _saveRawHtml As Boolean = True
    Private _respectRobotsTxt As Boolean = True
    ''' <summary>
    ''' Both folders start as empty strings.
    ''' </summary>
    Private _outputFolder As String = String.Empty
    Private _defaultOutputFolder As String = String.Empty

    Private components As System.ComponentModel.IContainer

    Friend WithEvents memBodyText As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents tabImages As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pnlImageFilterBar As DevExpress.XtraEditors.PanelControl
    Friend WithEvents radImageScope As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents lblImageCountNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents splitImages As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents grdImages As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvImages As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colImgSavedName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colImgAlt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colImgSize As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colImgStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colImgUrl As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grpImagePreview As DevExpress.XtraEditors.GroupControl
    Friend WithEvents picPreview As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents lblSelectedImgInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tabInventory As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents grdInventory As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvInventory As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colInvIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvRelPath As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvTitle As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvDesc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvH1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvChars As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvImgs As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvEncoding As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvUrl As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' The title, status and credit captions set below are written straight onto controls that
    ''' InitializeComponent creates, so it has to run first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' The icon is replaced only when the helper returns one; otherwise the designer's icon
        ' stays.
        Dim appIcon = AppBranding.GetApplicationIcon()
        If appIcon IsNot Nothing Then
            Icon = appIcon
        End If

        Text = "公開サイト丸ごと救出・引っ越し素材ツール by DALRILIN2"
        bsiStatus.Caption = "左上でURLまたはフォルダを入力すると「救出を開始」が有効になります。"
        bbiStatusCredit.Caption = "提供：HP作成ソフト DALRILIN2（https://dalrilin2-web.example/）"
        ' The mode controls are updated before the action states, and both run last so they see
        ' the captions, theme and default paths already applied.
        ConfigureCreditSuperTip()
        ApplySvgIcons()
        ApplyColorTheme()
        InitializeDefaultPaths()
        UpdateModeControls()
        UpdateActionStates()
    End Sub

    ''' <summary>
    ''' The base OnLoad runs first, and the saved bounds are applied after it.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        FormLocationHelper.RestoreMainFormBounds(Me)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Focus is requested only while the URL box is visible, because a hidden control cannot
        ' take focus.
        If txtStartUrl.Visible Then
            txtStartUrl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The same text goes into a SuperToolTip and into the plain Hint, so the credit item shows it
    ''' either way.
    ''' </summary>
    Private Sub ConfigureCreditSuperTip()
        Dim superTip As New SuperToolTip()
        superTip.Items.Add(New ToolTipItem() With {.Text = "クリックしてSIRIUS2公式サイトを開く"})
        bbiStatusCredit.SuperTip = superTip
        bbiStatusCredit.Hint = "クリックしてSIRIUS2公式サイトを開く"
    End Sub

End Class

' Shows the program's version-information dialog. The constructor builds the designer controls,
' swaps in the application icon when one is available, then fills the title, version and credit
' labels and sets muted colors and SVG images. On load, the dialog positions itself relative to
' its owner. Its buttons hand off to AppBranding to open external pages, or close the dialog.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports SiteRescueExtractor.Utils

Public Class AboutForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Dim appIcon As Icon = AppBranding.GetApplicationIcon()
        ' If GetApplicationIcon returns Nothing, the icon set by the designer stays in place.
        If appIcon IsNot Nothing Then Icon = appIcon
        ' Must run after InitializeComponent, because it writes to the controls that
        ' InitializeComponent creates.
        ApplyBrandingAndTheme()
    End Sub

    Private Sub ApplyBrandingAndTheme()
        Text = "バージョン情報 - 公開サイト丸ごと救出・引っ越し素材ツール"

        lblProductTitle.Text = "公開サイト丸ごと救出・引っ越し素材ツール by DALRILIN2"
        lblVersion.Text = "バージョン " & AppBranding.GetDisplayVersion()
        lblCopyright.Text = "提供：HP作成ソフト DALRILIN2（https://dalrilin2-web.example/）  |  Copyright (C) DALRILIN2"

        lblVersion.Appearance.ForeColor = ThemePalette.TextSecondary
        ' Without UseForeColor set to True, the DevExpress label ignores the ForeColor above and
        ' keeps the skin's color.
        lblVersion.Appearance.Options.UseForeColor = True
        lblCopyright.Appearance.ForeColor = ThemePalette.TextSecondary
        lblCopyright.Appearance.Options.UseForeColor = True

        picEmblem.SvgImage = SvgIconCatalog.AppEmblemBase

        btnCheckLatest.ImageOptions.SvgImage = SvgIconCatalog.CheckUpdate
        btnCheckLatest.ImageOptions.SvgImageSize = New Size(16, 16)
        btnCheckLatest.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        btnOfficialSite.ImageOptions.SvgImage = SvgIconCatalog.GlobeNavy
        btnOfficialSite.ImageOptions.SvgImageSize = New Size(16, 16)
        btnOfficialSite.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Runs after the base OnLoad, so the Owner given when the dialog was shown is already
        ' assigned.
        FormLocationHelper.ApplyChildFormLocation(Me, Owner)
    End Sub

    Private Sub btnCheckLatest_Click(sender As Object, e As EventArgs) Handles btnCheckLatest.Click
        AppBranding.OpenLatestVersionPage()
    End Sub

    Private Sub btnOfficialSite_Click(sender As Object, e As EventArgs) Handles btnOfficialSite.Click
        AppBranding.OpenDalrilinOfficialSite()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class

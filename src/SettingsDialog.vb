' Shows and edits the crawl settings: request delay, concurrency, page limit, three on/off options
' and the output folder. The constructor loads the caller's current values into the editors,
' clamping each number to its spin editor's range. After the dialog closes with OK, the caller
' reads the results back through the read-only properties. OK only succeeds once an output folder
' is filled in. Reset restores the same defaults as the parameterless constructor.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports SiteRescueExtractor.Utils

Public Class SettingsDialog

    ''' <summary>
    ''' Shared by every dialog instance, so the font is created once and never disposed per dialog.
    ''' </summary>
    Private Shared ReadOnly CaptionBoldFont As New Font("Yu Gothic UI", 9.0!, FontStyle.Bold)
    Private ReadOnly _defaultOutputFolder As String

    ''' <summary>規定値で初期化する場合に利用します。</summary>
    Public Sub New()
        ' These defaults (300, 2, 200, all options on) must match btnResetDefaults_Click. The
        ' empty default folder means Reset leaves the folder field unchanged.
        Me.New(300, 2, 200, True, True, True, String.Empty, String.Empty)
    End Sub

    Public Sub New(delayMilliseconds As Integer,
                   maxConcurrency As Integer,
                   maxPages As Integer,
                   downloadImages As Boolean,
                   saveRawHtml As Boolean,
                   respectRobotsTxt As Boolean,
                   outputFolder As String,
                   defaultOutputFolder As String)

        InitializeComponent()

        _defaultOutputFolder = defaultOutputFolder

        Dim appIcon = AppBranding.GetApplicationIcon()
        If appIcon IsNot Nothing Then
            Me.Icon = appIcon
        End If

        Me.Text = "詳細設定 - 公開サイト丸ごと救出・引っ越し素材ツール"
        ApplyColorTheme()

        ' Each value is clamped to its own editor's MinValue/MaxValue, so the value shown is
        ' always within range.
        spnDelayMs.Value = ClampDecimal(delayMilliseconds, spnDelayMs.Properties.MinValue, spnDelayMs.Properties.MaxValue)
        spnConcurrency.Value = ClampDecimal(maxConcurrency, spnConcurrency.Properties.MinValue, spnConcurrency.Properties.MaxValue)
        spnMaxPages.Value = ClampDecimal(maxPages, spnMaxPages.Properties.MinValue, spnMaxPages.Properties.MaxValue)

        chkDownloadImages.Checked = downloadImages
        chkSaveRawHtml.Checked = saveRawHtml
        chkRespectRobots.Checked = respectRobotsTxt

        ' A Nothing folder becomes empty text, which blocks OK until a folder is chosen.
        btnOutputFolder.Text = If(outputFolder, String.Empty)

    End Sub

    #Region "設定値プロパティ"
    Public ReadOnly Property DelayMilliseconds As Integer
        Get
            ' Convert.ToInt32 on a Decimal rounds to the nearest even integer, so a fractional
            ' spin value such as 2.5 is returned as 2.
            Return Convert.ToInt32(spnDelayMs.Value)
        End Get
    End Property

    Public ReadOnly Property MaxConcurrency As Integer
        Get
            Return Convert.ToInt32(spnConcurrency.Value)
        End Get
    End Property

    Public ReadOnly Property MaxPages As Integer
        Get
            Return Convert.ToInt32(spnMaxPages.Value)
        End Get
    End Property

    Public ReadOnly Property DownloadImages As Boolean
        Get
            Return chkDownloadImages.Checked
        End Get
    End Property

    Public ReadOnly Property SaveRawHtml As Boolean
        Get
            Return chkSaveRawHtml.Checked
        End Get
    End Property

    Public ReadOnly Property RespectRobotsTxt As Boolean
        Get
            Return chkRespectRobots.Checked
        End Get
    End Property

    Public ReadOnly Property OutputFolder As String
        Get
            ' Trimmed on read; btnOk_Click rejects whitespace-only text, so an accepted dialog
            ' never returns an empty folder.
            Return btnOutputFolder.Text.Trim()
        End Get
    End Property
    #End Region

    #Region "メソッド"
    Private Sub ApplyColorTheme()
        For Each grp In {grpCrawlSafety, grpCollection, grpOutput}
            grp.AppearanceCaption.Font = CaptionBoldFont
            grp.AppearanceCaption.Options.UseFont = True
        Next

        ' Only the hint labels are dimmed; the other labels keep their default color.
        For Each lbl In {lblDelayHint, lblConcurrencyHint, lblMaxPagesHint, lblOutputHint}
            lbl.Appearance.ForeColor = ThemePalette.TextSecondary
            lbl.Appearance.Options.UseForeColor = True
        Next
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Runs after the base load so the form's size is final before it is placed relative to its
        ' owner.
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    ''' <summary>
    ''' Converts to Decimal and pins the value to the inclusive range. For example, with a range of
    ''' 1 to 10, 0 gives 1, 15 gives 10 and 4 gives 4.
    ''' </summary>
    Private Shared Function ClampDecimal(value As Integer, minVal As Decimal, maxVal As Decimal) As Decimal
        Dim d = New Decimal(value)
        If d < minVal Then
            Return minVal
        End If
        If d > maxVal Then
            Return maxVal
        End If
        Return d
    End Function
    #End Region

    #Region "イベント"
    Private Sub btnOutputFolder_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles btnOutputFolder.ButtonClick
        Using dlg As New FolderBrowserDialog()
            dlg.Description = "救出素材（site_inventory.csv / pages / images / raw_html）の出力先フォルダを選択してください。"

            ' The current text is used as the starting folder only if it names an existing
            ' directory. A stale or typed path is ignored.
            If Not String.IsNullOrWhiteSpace(btnOutputFolder.Text) AndAlso
               System.IO.Directory.Exists(btnOutputFolder.Text) Then
                dlg.SelectedPath = btnOutputFolder.Text
            End If

            If dlg.ShowDialog(Me) = DialogResult.OK Then
                btnOutputFolder.Text = dlg.SelectedPath
            End If
        End Using
    End Sub

    Private Sub btnResetDefaults_Click(sender As Object, e As EventArgs) Handles btnResetDefaults.Click
        ' These values are assigned without ClampDecimal, so they must stay inside each spin
        ' editor's range.
        spnDelayMs.Value = 300
        spnConcurrency.Value = 2
        spnMaxPages.Value = 200
        chkDownloadImages.Checked = True
        chkSaveRawHtml.Checked = True
        chkRespectRobots.Checked = True

        ' If no default folder was supplied, the folder the user already chose is kept.
        If Not String.IsNullOrWhiteSpace(_defaultOutputFolder) Then
            btnOutputFolder.Text = _defaultOutputFolder
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        If String.IsNullOrWhiteSpace(btnOutputFolder.Text) Then
            XtraMessageBox.Show(Me, "救出素材の出力先フォルダを指定してください。", "入力確認",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnOutputFolder.Focus()
            Return
        End If

        ' DialogResult is set before Close so the caller's ShowDialog returns OK.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    #End Region

End Class

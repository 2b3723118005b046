<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.picEmblem = New DevExpress.XtraEditors.PictureEdit()
        Me.lblProductTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblVersion = New DevExpress.XtraEditors.LabelControl()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.lblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.lblCopyright = New DevExpress.XtraEditors.LabelControl()
        Me.pnlButtons = New DevExpress.XtraEditors.PanelControl()
        Me.btnCheckLatest = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOfficialSite = New DevExpress.XtraEditors.SimpleButton()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.picEmblem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Controls.Add(Me.lblVersion)
        Me.pnlHeader.Controls.Add(Me.lblProductTitle)
        Me.pnlHeader.Controls.Add(Me.picEmblem)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(520, 74)
        Me.pnlHeader.TabIndex = 0
        '
        'picEmblem
        '
        Me.picEmblem.Location = New System.Drawing.Point(16, 15)
        Me.picEmblem.Name = "picEmblem"
        Me.picEmblem.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.picEmblem.Properties.Appearance.Options.UseBackColor = True
        Me.picEmblem.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.picEmblem.Properties.ReadOnly = True
        Me.picEmblem.Properties.ShowMenu = False
        Me.picEmblem.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        Me.picEmblem.Size = New System.Drawing.Size(42, 42)
        Me.picEmblem.TabIndex = 0
        Me.picEmblem.TabStop = False
        '
        'lblProductTitle
        '
        Me.lblProductTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblProductTitle.Appearance.Options.UseFont = True
        Me.lblProductTitle.Location = New System.Drawing.Point(68, 16)
        Me.lblProductTitle.Name = "lblProductTitle"
        Me.lblProductTitle.Size = New System.Drawing.Size(430, 21)
        Me.lblProductTitle.TabIndex = 1
        Me.lblProductTitle.Text = "公開サイト丸ごと救出・引っ越し素材ツール by DALRILIN2"
        '
        'lblVersion
        '
        Me.lblVersion.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblVersion.Appearance.Options.UseFont = True
        Me.lblVersion.Location = New System.Drawing.Point(68, 42)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(160, 15)
        Me.lblVersion.TabIndex = 2
        Me.lblVersion.Text = "バージョン 1.0.0"
        '
        'pnlButtons
        '
        Me.pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlButtons.Controls.Add(Me.btnCheckLatest)
        Me.pnlButtons.Controls.Add(Me.btnOfficialSite)
        Me.pnlButtons.Controls.Add(Me.btnClose)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 198)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(520, 52)
        Me.pnlButtons.TabIndex = 2
        '
        'btnCheckLatest
        '
        Me.btnCheckLatest.Location = New System.Drawing.Point(16, 10)
        Me.btnCheckLatest.Name = "btnCheckLatest"
        Me.btnCheckLatest.Size = New System.Drawing.Size(148, 32)
        Me.btnCheckLatest.TabIndex = 0
        Me.btnCheckLatest.Text = "最新版を確認"
        '
        'btnOfficialSite
        '
        Me.btnOfficialSite.Location = New System.Drawing.Point(172, 10)
        Me.btnOfficialSite.Name = "btnOfficialSite"
        Me.btnOfficialSite.Size = New System.Drawing.Size(184, 32)
        Me.btnOfficialSite.TabIndex = 1
        Me.btnOfficialSite.Text = "DALRILIN2公式サイト"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Location = New System.Drawing.Point(412, 10)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(92, 32)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "閉じる"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.lblCopyright)
        Me.pnlBody.Controls.Add(Me.lblDescription)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 74)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(520, 124)
        Me.pnlBody.TabIndex = 1
        '
        'lblDescription
        '
        Me.lblDescription.Appearance.Options.UseTextOptions = True
        Me.lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblDescription.Location = New System.Drawing.Point(20, 16)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(480, 68)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "公開中WebサイトやローカルHTMLフォルダから、ページ階層構造・整理済み本文原稿・見出しアウトラ" &
    "イン・重複排除済み画像素材・台帳CSVを一括救出するWindows向け無料デスクトップツールです。"
        '
        'lblCopyright
        '
        Me.lblCopyright.Location = New System.Drawing.Point(20, 92)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(480, 18)
        Me.lblCopyright.TabIndex = 1
        Me.lblCopyright.Text = "提供：HP作成ソフト DALRILIN2（https://dalrilin2-web.example/）"
        '
        'AboutForm
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(520, 250)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "バージョン情報"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        CType(Me.picEmblem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents picEmblem As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents lblProductTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCopyright As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnCheckLatest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOfficialSite As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsDialog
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
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.grpCrawlSafety = New DevExpress.XtraEditors.GroupControl()
        Me.lblDelay = New DevExpress.XtraEditors.LabelControl()
        Me.spnDelayMs = New DevExpress.XtraEditors.SpinEdit()
        Me.lblDelayHint = New DevExpress.XtraEditors.LabelControl()
        Me.lblConcurrency = New DevExpress.XtraEditors.LabelControl()
        Me.spnConcurrency = New DevExpress.XtraEditors.SpinEdit()
        Me.lblConcurrencyHint = New DevExpress.XtraEditors.LabelControl()
        Me.lblMaxPages = New DevExpress.XtraEditors.LabelControl()
        Me.spnMaxPages = New DevExpress.XtraEditors.SpinEdit()
        Me.lblMaxPagesHint = New DevExpress.XtraEditors.LabelControl()
        Me.chkRespectRobots = New DevExpress.XtraEditors.CheckEdit()
        Me.grpCollection = New DevExpress.XtraEditors.GroupControl()
        Me.chkDownloadImages = New DevExpress.XtraEditors.CheckEdit()
        Me.chkSaveRawHtml = New DevExpress.XtraEditors.CheckEdit()
        Me.grpOutput = New DevExpress.XtraEditors.GroupControl()
        Me.btnOutputFolder = New DevExpress.XtraEditors.ButtonEdit()
        Me.lblOutputHint = New DevExpress.XtraEditors.LabelControl()
        Me.pnlButtons = New DevExpress.XtraEditors.PanelControl()
        Me.btnResetDefaults = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        CType(Me.grpCrawlSafety, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCrawlSafety.SuspendLayout()
        CType(Me.spnDelayMs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnConcurrency.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnMaxPages.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRespectRobots.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCollection.SuspendLayout()
        CType(Me.chkDownloadImages.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSaveRawHtml.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOutput.SuspendLayout()
        CType(Me.btnOutputFolder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.grpOutput)
        Me.pnlBody.Controls.Add(Me.grpCollection)
        Me.pnlBody.Controls.Add(Me.grpCrawlSafety)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 0)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(540, 362)
        Me.pnlBody.TabIndex = 0
        '
        'grpCrawlSafety
        '
        Me.grpCrawlSafety.Controls.Add(Me.lblDelay)
        Me.grpCrawlSafety.Controls.Add(Me.spnDelayMs)
        Me.grpCrawlSafety.Controls.Add(Me.lblDelayHint)
        Me.grpCrawlSafety.Controls.Add(Me.lblConcurrency)
        Me.grpCrawlSafety.Controls.Add(Me.spnConcurrency)
        Me.grpCrawlSafety.Controls.Add(Me.lblConcurrencyHint)
        Me.grpCrawlSafety.Controls.Add(Me.lblMaxPages)
        Me.grpCrawlSafety.Controls.Add(Me.spnMaxPages)
        Me.grpCrawlSafety.Controls.Add(Me.lblMaxPagesHint)
        Me.grpCrawlSafety.Controls.Add(Me.chkRespectRobots)
        Me.grpCrawlSafety.Location = New System.Drawing.Point(12, 12)
        Me.grpCrawlSafety.Name = "grpCrawlSafety"
        Me.grpCrawlSafety.Size = New System.Drawing.Size(516, 152)
        Me.grpCrawlSafety.TabIndex = 0
        Me.grpCrawlSafety.Text = "ページ取得の安全設定（公開URL時）"
        '
        'lblDelay
        '
        Me.lblDelay.Location = New System.Drawing.Point(14, 34)
        Me.lblDelay.Name = "lblDelay"
        Me.lblDelay.Text = "取得間隔（ミリ秒）："
        '
        'spnDelayMs
        '
        Me.spnDelayMs.EditValue = New Decimal(New Integer() {300, 0, 0, 0})
        Me.spnDelayMs.Location = New System.Drawing.Point(150, 31)
        Me.spnDelayMs.Name = "spnDelayMs"
        Me.spnDelayMs.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnDelayMs.Properties.EditMask = "d"
        Me.spnDelayMs.Properties.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.spnDelayMs.Properties.IsFloatValue = False
        Me.spnDelayMs.Properties.MaxValue = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.spnDelayMs.Properties.MinValue = New Decimal(New Integer() {100, 0, 0, 0})
        Me.spnDelayMs.Size = New System.Drawing.Size(92, 24)
        Me.spnDelayMs.TabIndex = 0
        '
        'lblDelayHint
        '
        Me.lblDelayHint.Location = New System.Drawing.Point(252, 34)
        Me.lblDelayHint.Name = "lblDelayHint"
        Me.lblDelayHint.Text = "サーバー負荷を抑えるため 300 ミリ秒以上を推奨"
        '
        'lblConcurrency
        '
        Me.lblConcurrency.Location = New System.Drawing.Point(14, 65)
        Me.lblConcurrency.Name = "lblConcurrency"
        Me.lblConcurrency.Text = "同時アクセス数："
        '
        'spnConcurrency
        '
        Me.spnConcurrency.EditValue = New Decimal(New Integer() {2, 0, 0, 0})
        Me.spnConcurrency.Location = New System.Drawing.Point(150, 62)
        Me.spnConcurrency.Name = "spnConcurrency"
        Me.spnConcurrency.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnConcurrency.Properties.EditMask = "d"
        Me.spnConcurrency.Properties.IsFloatValue = False
        Me.spnConcurrency.Properties.MaxValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.spnConcurrency.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnConcurrency.Size = New System.Drawing.Size(92, 24)
        Me.spnConcurrency.TabIndex = 1
        '
        'lblConcurrencyHint
        '
        Me.lblConcurrencyHint.Location = New System.Drawing.Point(252, 65)
        Me.lblConcurrencyHint.Name = "lblConcurrencyHint"
        Me.lblConcurrencyHint.Text = "1〜5 接続（既定: 2）"
        '
        'lblMaxPages
        '
        Me.lblMaxPages.Location = New System.Drawing.Point(14, 96)
        Me.lblMaxPages.Name = "lblMaxPages"
        Me.lblMaxPages.Text = "最大取得ページ数："
        '
        'spnMaxPages
        '
        Me.spnMaxPages.EditValue = New Decimal(New Integer() {200, 0, 0, 0})
        Me.spnMaxPages.Location = New System.Drawing.Point(150, 93)
        Me.spnMaxPages.Name = "spnMaxPages"
        Me.spnMaxPages.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnMaxPages.Properties.EditMask = "d"
        Me.spnMaxPages.Properties.Increment = New Decimal(New Integer() {50, 0, 0, 0})
        Me.spnMaxPages.Properties.IsFloatValue = False
        Me.spnMaxPages.Properties.MaxValue = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.spnMaxPages.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnMaxPages.Size = New System.Drawing.Size(92, 24)
        Me.spnMaxPages.TabIndex = 2
        '
        'lblMaxPagesHint
        '
        Me.lblMaxPagesHint.Location = New System.Drawing.Point(252, 96)
        Me.lblMaxPagesHint.Name = "lblMaxPagesHint"
        Me.lblMaxPagesHint.Text = "ページ（ローカルHTML解析にも適用）"
        '
        'chkRespectRobots
        '
        Me.chkRespectRobots.Checked = True
        Me.chkRespectRobots.Location = New System.Drawing.Point(12, 124)
        Me.chkRespectRobots.Name = "chkRespectRobots"
        Me.chkRespectRobots.Properties.Caption = "サイト側の巡回ルール（robots.txt）を尊重する"
        Me.chkRespectRobots.Size = New System.Drawing.Size(486, 22)
        Me.chkRespectRobots.TabIndex = 3
        '
        'grpCollection
        '
        Me.grpCollection.Controls.Add(Me.chkDownloadImages)
        Me.grpCollection.Controls.Add(Me.chkSaveRawHtml)
        Me.grpCollection.Location = New System.Drawing.Point(12, 174)
        Me.grpCollection.Name = "grpCollection"
        Me.grpCollection.Size = New System.Drawing.Size(516, 86)
        Me.grpCollection.TabIndex = 1
        Me.grpCollection.Text = "収集・バックアップ設定"
        '
        'chkDownloadImages
        '
        Me.chkDownloadImages.Checked = True
        Me.chkDownloadImages.Location = New System.Drawing.Point(12, 30)
        Me.chkDownloadImages.Name = "chkDownloadImages"
        Me.chkDownloadImages.Properties.Caption = "ページ内の画像をまとめて収集する（ローカル時は参照画像を収集）"
        Me.chkDownloadImages.Size = New System.Drawing.Size(490, 22)
        Me.chkDownloadImages.TabIndex = 0
        '
        'chkSaveRawHtml
        '
        Me.chkSaveRawHtml.Checked = True
        Me.chkSaveRawHtml.Location = New System.Drawing.Point(12, 56)
        Me.chkSaveRawHtml.Name = "chkSaveRawHtml"
        Me.chkSaveRawHtml.Properties.Caption = "元のHTMLファイルもバックアップ保存する"
        Me.chkSaveRawHtml.Size = New System.Drawing.Size(490, 22)
        Me.chkSaveRawHtml.TabIndex = 1
        '
        'grpOutput
        '
        Me.grpOutput.Controls.Add(Me.btnOutputFolder)
        Me.grpOutput.Controls.Add(Me.lblOutputHint)
        Me.grpOutput.Location = New System.Drawing.Point(12, 270)
        Me.grpOutput.Name = "grpOutput"
        Me.grpOutput.Size = New System.Drawing.Size(516, 82)
        Me.grpOutput.TabIndex = 2
        Me.grpOutput.Text = "救出素材の出力先フォルダ"
        '
        'btnOutputFolder
        '
        Me.btnOutputFolder.Location = New System.Drawing.Point(14, 30)
        Me.btnOutputFolder.Name = "btnOutputFolder"
        Me.btnOutputFolder.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "参照...", -1, True, True, False, New DevExpress.XtraEditors.Controls.EditorButtonImageOptions())})
        Me.btnOutputFolder.Size = New System.Drawing.Size(488, 24)
        Me.btnOutputFolder.TabIndex = 0
        '
        'lblOutputHint
        '
        Me.lblOutputHint.Location = New System.Drawing.Point(14, 59)
        Me.lblOutputHint.Name = "lblOutputHint"
        Me.lblOutputHint.Text = "一括保存時にページ一覧CSV・本文・画像フォルダを自動作成します。"
        '
        'pnlButtons
        '
        Me.pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlButtons.Controls.Add(Me.btnResetDefaults)
        Me.pnlButtons.Controls.Add(Me.btnOk)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 362)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(540, 52)
        Me.pnlButtons.TabIndex = 1
        '
        'btnResetDefaults
        '
        Me.btnResetDefaults.Location = New System.Drawing.Point(12, 10)
        Me.btnResetDefaults.Name = "btnResetDefaults"
        Me.btnResetDefaults.Size = New System.Drawing.Size(124, 32)
        Me.btnResetDefaults.TabIndex = 0
        Me.btnResetDefaults.Text = "既定値に戻す"
        '
        'btnOk
        '
        Me.btnOk.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.25!, System.Drawing.FontStyle.Bold)
        Me.btnOk.Appearance.Options.UseFont = True
        Me.btnOk.Location = New System.Drawing.Point(328, 10)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 32)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(432, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 32)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "キャンセル"
        '
        'SettingsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(540, 414)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "詳細設定"
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        CType(Me.grpCrawlSafety, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCrawlSafety.ResumeLayout(False)
        Me.grpCrawlSafety.PerformLayout()
        CType(Me.spnDelayMs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnConcurrency.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnMaxPages.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRespectRobots.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpCollection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCollection.ResumeLayout(False)
        CType(Me.chkDownloadImages.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSaveRawHtml.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpOutput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOutput.ResumeLayout(False)
        Me.grpOutput.PerformLayout()
        CType(Me.btnOutputFolder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents grpCrawlSafety As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblDelay As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnDelayMs As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblDelayHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblConcurrency As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnConcurrency As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblConcurrencyHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMaxPages As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnMaxPages As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblMaxPagesHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkRespectRobots As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpCollection As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkDownloadImages As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkSaveRawHtml As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpOutput As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnOutputFolder As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents lblOutputHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnResetDefaults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
End Class

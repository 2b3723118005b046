<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RawHtmlLogDialog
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
        pnlHeader = New DevExpress.XtraEditors.PanelControl()
        lblTargetInfo = New DevExpress.XtraEditors.LabelControl()
        splitContent = New DevExpress.XtraEditors.SplitContainerControl()
        grpRawHtml = New DevExpress.XtraEditors.GroupControl()
        memRawHtml = New DevExpress.XtraEditors.MemoEdit()
        grpLogs = New DevExpress.XtraEditors.GroupControl()
        memLogs = New DevExpress.XtraEditors.MemoEdit()
        pnlButtons = New DevExpress.XtraEditors.PanelControl()
        btnCopyRawHtml = New DevExpress.XtraEditors.SimpleButton()
        btnCopyLogs = New DevExpress.XtraEditors.SimpleButton()
        lblCopyStatus = New DevExpress.XtraEditors.LabelControl()
        btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlHeader.SuspendLayout()
        CType(splitContent, System.ComponentModel.ISupportInitialize).BeginInit()
        splitContent.SuspendLayout()
        CType(grpRawHtml, System.ComponentModel.ISupportInitialize).BeginInit()
        grpRawHtml.SuspendLayout()
        CType(memRawHtml.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(grpLogs, System.ComponentModel.ISupportInitialize).BeginInit()
        grpLogs.SuspendLayout()
        CType(memLogs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlButtons.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlHeader
        ' 
        pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        pnlHeader.Controls.Add(lblTargetInfo)
        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Location = New Point(0, 0)
        pnlHeader.Name = "pnlHeader"
        pnlHeader.Size = New Size(860, 38)
        pnlHeader.TabIndex = 0
        ' 
        ' lblTargetInfo
        ' 
        lblTargetInfo.Appearance.Options.UseTextOptions = True
        lblTargetInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblTargetInfo.AutoEllipsis = True
        lblTargetInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblTargetInfo.Dock = DockStyle.Fill
        lblTargetInfo.Location = New Point(2, 2)
        lblTargetInfo.Name = "lblTargetInfo"
        lblTargetInfo.Padding = New Padding(10, 0, 10, 0)
        lblTargetInfo.Size = New Size(856, 34)
        lblTargetInfo.Text = "対象ページ：未選択"
        ' 
        ' splitContent
        ' 
        splitContent.Dock = DockStyle.Fill
        splitContent.Horizontal = False
        splitContent.Location = New Point(0, 38)
        splitContent.Name = "splitContent"
        ' 
        ' splitContent.Panel1
        ' 
        splitContent.Panel1.Controls.Add(grpRawHtml)
        splitContent.Panel1.Padding = New Padding(10, 10, 10, 4)
        ' 
        ' splitContent.Panel2
        ' 
        splitContent.Panel2.Controls.Add(grpLogs)
        splitContent.Panel2.Padding = New Padding(10, 4, 10, 10)
        splitContent.Size = New Size(860, 492)
        splitContent.SplitterPosition = 270
        splitContent.TabIndex = 1
        ' 
        ' grpRawHtml
        ' 
        grpRawHtml.Controls.Add(memRawHtml)
        grpRawHtml.Dock = DockStyle.Fill
        grpRawHtml.Name = "grpRawHtml"
        grpRawHtml.Text = "選択ページの生HTMLソース"
        ' 
        ' memRawHtml
        ' 
        memRawHtml.Dock = DockStyle.Fill
        memRawHtml.Name = "memRawHtml"
        memRawHtml.Properties.Appearance.Font = New Font("Consolas", 9F)
        memRawHtml.Properties.Appearance.Options.UseFont = True
        memRawHtml.Properties.ReadOnly = True
        memRawHtml.Properties.ScrollBars = ScrollBars.Both
        memRawHtml.Properties.WordWrap = False
        ' 
        ' grpLogs
        ' 
        grpLogs.Controls.Add(memLogs)
        grpLogs.Dock = DockStyle.Fill
        grpLogs.Name = "grpLogs"
        grpLogs.Text = "クロール・抽出・出力 実行ログ"
        ' 
        ' memLogs
        ' 
        memLogs.Dock = DockStyle.Fill
        memLogs.Name = "memLogs"
        memLogs.Properties.ReadOnly = True
        memLogs.Properties.ScrollBars = ScrollBars.Vertical
        ' 
        ' pnlButtons
        ' 
        pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlButtons.Controls.Add(btnCopyRawHtml)
        pnlButtons.Controls.Add(btnCopyLogs)
        pnlButtons.Controls.Add(lblCopyStatus)
        pnlButtons.Controls.Add(btnClose)
        pnlButtons.Dock = DockStyle.Bottom
        pnlButtons.Location = New Point(0, 530)
        pnlButtons.Name = "pnlButtons"
        pnlButtons.Size = New Size(860, 50)
        pnlButtons.TabIndex = 2
        ' 
        ' btnCopyRawHtml
        ' 
        btnCopyRawHtml.Location = New Point(10, 9)
        btnCopyRawHtml.Name = "btnCopyRawHtml"
        btnCopyRawHtml.Size = New Size(158, 32)
        btnCopyRawHtml.TabIndex = 0
        btnCopyRawHtml.Text = "生HTMLをコピー"
        ' 
        ' btnCopyLogs
        ' 
        btnCopyLogs.Location = New Point(176, 9)
        btnCopyLogs.Name = "btnCopyLogs"
        btnCopyLogs.Size = New Size(158, 32)
        btnCopyLogs.TabIndex = 1
        btnCopyLogs.Text = "実行ログをコピー"
        ' 
        ' lblCopyStatus
        ' 
        lblCopyStatus.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        lblCopyStatus.AutoEllipsis = True
        lblCopyStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblCopyStatus.Location = New Point(344, 17)
        lblCopyStatus.Name = "lblCopyStatus"
        lblCopyStatus.Size = New Size(404, 18)
        lblCopyStatus.Text = ""
        ' 
        ' btnClose
        ' 
        btnClose.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btnClose.DialogResult = DialogResult.Cancel
        btnClose.Location = New Point(758, 9)
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(92, 32)
        btnClose.TabIndex = 2
        btnClose.Text = "閉じる"
        ' 
        ' RawHtmlLogDialog
        ' 
        AcceptButton = btnClose
        AutoScaleDimensions = New SizeF(7F, 17F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = btnClose
        ClientSize = New Size(860, 580)
        Controls.Add(splitContent)
        Controls.Add(pnlButtons)
        Controls.Add(pnlHeader)
        MinimumSize = New Size(660, 440)
        Name = "RawHtmlLogDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "生HTML・実行ログ"
        CType(pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        pnlHeader.ResumeLayout(False)
        CType(splitContent, System.ComponentModel.ISupportInitialize).EndInit()
        splitContent.ResumeLayout(False)
        CType(grpRawHtml, System.ComponentModel.ISupportInitialize).EndInit()
        grpRawHtml.ResumeLayout(False)
        CType(memRawHtml.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(grpLogs, System.ComponentModel.ISupportInitialize).EndInit()
        grpLogs.ResumeLayout(False)
        CType(memLogs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(pnlButtons, System.ComponentModel.ISupportInitialize).EndInit()
        pnlButtons.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblTargetInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents splitContent As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents grpRawHtml As DevExpress.XtraEditors.GroupControl
    Friend WithEvents memRawHtml As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents grpLogs As DevExpress.XtraEditors.GroupControl
    Friend WithEvents memLogs As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnCopyRawHtml As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCopyLogs As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblCopyStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgBatchCheckResultW
    Inherits System.Windows.Forms.Form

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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgBatchCheckResultW))
        Me.cmdOutputWarn = New System.Windows.Forms.Button()
        Me.cmdAllUnCheck = New System.Windows.Forms.Button()
        Me.cmdAllCheck = New System.Windows.Forms.Button()
        Me.dgvMsg = New System.Windows.Forms.DataGridView()
        Me.DGV_CHECK = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_DOC_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_ITEM_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DOC_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_ITEM_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_MSG = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_PARA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EXACT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmnWarn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiShowWarnForm = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.pdcWarn = New System.Drawing.Printing.PrintDocument()
        Me.cmnOutputWarn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiExportWarnCSV = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmiPrintWarn = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdNextRow = New System.Windows.Forms.Button()
        Me.cmdPrevRow = New System.Windows.Forms.Button()
        Me.pnlPrevNextRow = New System.Windows.Forms.Panel()
        Me.txtDmy = New System.Windows.Forms.TextBox()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlPrevNext = New System.Windows.Forms.Panel()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        CType(Me.dgvMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmnWarn.SuspendLayout()
        Me.cmnOutputWarn.SuspendLayout()
        Me.pnlPrevNextRow.SuspendLayout()
        Me.pnlPrevNext.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOutputWarn
        '
        Me.cmdOutputWarn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOutputWarn.Location = New System.Drawing.Point(116, 473)
        Me.cmdOutputWarn.Name = "cmdOutputWarn"
        Me.cmdOutputWarn.Size = New System.Drawing.Size(165, 23)
        Me.cmdOutputWarn.TabIndex = 12
        Me.cmdOutputWarn.TabStop = False
        Me.cmdOutputWarn.Text = "警告メッセージ一覧の出力"
        Me.cmdOutputWarn.UseVisualStyleBackColor = True
        '
        'cmdAllUnCheck
        '
        Me.cmdAllUnCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAllUnCheck.Location = New System.Drawing.Point(60, 473)
        Me.cmdAllUnCheck.Name = "cmdAllUnCheck"
        Me.cmdAllUnCheck.Size = New System.Drawing.Size(56, 23)
        Me.cmdAllUnCheck.TabIndex = 11
        Me.cmdAllUnCheck.Text = "全解除"
        Me.cmdAllUnCheck.UseVisualStyleBackColor = True
        '
        'cmdAllCheck
        '
        Me.cmdAllCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAllCheck.Location = New System.Drawing.Point(5, 473)
        Me.cmdAllCheck.Name = "cmdAllCheck"
        Me.cmdAllCheck.Size = New System.Drawing.Size(56, 23)
        Me.cmdAllCheck.TabIndex = 10
        Me.cmdAllCheck.Text = "全選択"
        Me.cmdAllCheck.UseVisualStyleBackColor = True
        '
        'dgvMsg
        '
        Me.dgvMsg.AllowUserToAddRows = False
        Me.dgvMsg.AllowUserToDeleteRows = False
        Me.dgvMsg.AllowUserToResizeRows = False
        Me.dgvMsg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMsg.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.dgvMsg.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvMsg.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.dgvMsg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMsg.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_CHECK, Me.COL_DOC_ID, Me.COL_ITEM_ID, Me.COL_DOC_NAME, Me.COL_ITEM_NAME, Me.COL_MSG, Me.COL_PARA, Me.COL_EXACT})
        Me.dgvMsg.ContextMenuStrip = Me.cmnWarn
        Me.dgvMsg.Location = New System.Drawing.Point(6, 24)
        Me.dgvMsg.MultiSelect = False
        Me.dgvMsg.Name = "dgvMsg"
        Me.dgvMsg.RowHeadersVisible = False
        Me.dgvMsg.RowTemplate.Height = 21
        Me.dgvMsg.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMsg.Size = New System.Drawing.Size(622, 447)
        Me.dgvMsg.TabIndex = 1
        '
        'DGV_CHECK
        '
        Me.DGV_CHECK.HeaderText = "出力対象"
        Me.DGV_CHECK.Name = "DGV_CHECK"
        Me.DGV_CHECK.Width = 40
        '
        'COL_DOC_ID
        '
        Me.COL_DOC_ID.HeaderText = "書類ID"
        Me.COL_DOC_ID.Name = "COL_DOC_ID"
        Me.COL_DOC_ID.ReadOnly = True
        Me.COL_DOC_ID.Visible = False
        '
        'COL_ITEM_ID
        '
        Me.COL_ITEM_ID.HeaderText = "ID"
        Me.COL_ITEM_ID.Name = "COL_ITEM_ID"
        Me.COL_ITEM_ID.ReadOnly = True
        Me.COL_ITEM_ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_ITEM_ID.Visible = False
        '
        'COL_DOC_NAME
        '
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_DOC_NAME.DefaultCellStyle = DataGridViewCellStyle11
        Me.COL_DOC_NAME.HeaderText = "対象"
        Me.COL_DOC_NAME.Name = "COL_DOC_NAME"
        Me.COL_DOC_NAME.ReadOnly = True
        Me.COL_DOC_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_ITEM_NAME
        '
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_ITEM_NAME.DefaultCellStyle = DataGridViewCellStyle12
        Me.COL_ITEM_NAME.HeaderText = "項目"
        Me.COL_ITEM_NAME.Name = "COL_ITEM_NAME"
        Me.COL_ITEM_NAME.ReadOnly = True
        Me.COL_ITEM_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_ITEM_NAME.Width = 170
        '
        'COL_MSG
        '
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_MSG.DefaultCellStyle = DataGridViewCellStyle13
        Me.COL_MSG.HeaderText = "メッセージ"
        Me.COL_MSG.Name = "COL_MSG"
        Me.COL_MSG.ReadOnly = True
        Me.COL_MSG.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_MSG.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_MSG.Width = 290
        '
        'COL_PARA
        '
        Me.COL_PARA.HeaderText = "パラメータ"
        Me.COL_PARA.Name = "COL_PARA"
        Me.COL_PARA.ReadOnly = True
        Me.COL_PARA.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_PARA.Visible = False
        '
        'COL_EXACT
        '
        Me.COL_EXACT.HeaderText = "完全一致"
        Me.COL_EXACT.Name = "COL_EXACT"
        Me.COL_EXACT.ReadOnly = True
        Me.COL_EXACT.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_EXACT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_EXACT.Visible = False
        '
        'cmnWarn
        '
        Me.cmnWarn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiShowWarnForm})
        Me.cmnWarn.Name = "cmsMenu"
        Me.cmnWarn.Size = New System.Drawing.Size(222, 26)
        '
        'cmiShowWarnForm
        '
        Me.cmiShowWarnForm.Name = "cmiShowWarnForm"
        Me.cmiShowWarnForm.Size = New System.Drawing.Size(221, 22)
        Me.cmiShowWarnForm.Text = "警告メッセージの箇所を開く(&O)"
        Me.cmiShowWarnForm.Value = Nothing
        '
        'tip
        '
        Me.tip.ShowAlways = True
        '
        'pdcWarn
        '
        '
        'cmnOutputWarn
        '
        Me.cmnOutputWarn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiExportWarnCSV, Me.cmiPrintWarn})
        Me.cmnOutputWarn.Name = "cmsMenu"
        Me.cmnOutputWarn.Size = New System.Drawing.Size(236, 48)
        '
        'cmiExportWarnCSV
        '
        Me.cmiExportWarnCSV.Name = "cmiExportWarnCSV"
        Me.cmiExportWarnCSV.Size = New System.Drawing.Size(235, 22)
        Me.cmiExportWarnCSV.Text = "警告メッセージ一覧のCSV出力(&V)"
        Me.cmiExportWarnCSV.Value = Nothing
        '
        'cmiPrintWarn
        '
        Me.cmiPrintWarn.Name = "cmiPrintWarn"
        Me.cmiPrintWarn.Size = New System.Drawing.Size(235, 22)
        Me.cmiPrintWarn.Text = "警告メッセージ一覧の印刷(&P)"
        Me.cmiPrintWarn.Value = Nothing
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(557, 473)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 23)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "閉じる"
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(8, 3)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(67, 15)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.Text = "メッセージ"
        '
        'cmdNextRow
        '
        Me.cmdNextRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdNextRow.Location = New System.Drawing.Point(62, 2)
        Me.cmdNextRow.Name = "cmdNextRow"
        Me.cmdNextRow.Size = New System.Drawing.Size(58, 23)
        Me.cmdNextRow.TabIndex = 1
        Me.cmdNextRow.Text = "↓次行"
        Me.cmdNextRow.UseVisualStyleBackColor = True
        '
        'cmdPrevRow
        '
        Me.cmdPrevRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPrevRow.Location = New System.Drawing.Point(3, 2)
        Me.cmdPrevRow.Name = "cmdPrevRow"
        Me.cmdPrevRow.Size = New System.Drawing.Size(58, 23)
        Me.cmdPrevRow.TabIndex = 0
        Me.cmdPrevRow.Text = "↑前行"
        Me.cmdPrevRow.UseVisualStyleBackColor = True
        '
        'pnlPrevNextRow
        '
        Me.pnlPrevNextRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPrevNextRow.Controls.Add(Me.cmdPrevRow)
        Me.pnlPrevNextRow.Controls.Add(Me.cmdNextRow)
        Me.pnlPrevNextRow.Location = New System.Drawing.Point(427, 471)
        Me.pnlPrevNextRow.Name = "pnlPrevNextRow"
        Me.pnlPrevNextRow.Size = New System.Drawing.Size(127, 29)
        Me.pnlPrevNextRow.TabIndex = 14
        Me.pnlPrevNextRow.Visible = False
        '
        'txtDmy
        '
        Me.txtDmy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtDmy.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtDmy.Location = New System.Drawing.Point(212, 520)
        Me.txtDmy.Name = "txtDmy"
        Me.txtDmy.Size = New System.Drawing.Size(25, 20)
        Me.txtDmy.TabIndex = 23
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "ID"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Visible = False
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "パラメータ１"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Visible = False
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridViewTextBoxColumn3.HeaderText = "パラメータ２"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Visible = False
        '
        'DataGridViewTextBoxColumn4
        '
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn4.DefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridViewTextBoxColumn4.HeaderText = "対象"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Visible = False
        Me.DataGridViewTextBoxColumn4.Width = 150
        '
        'DataGridViewTextBoxColumn5
        '
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridViewTextBoxColumn5.HeaderText = "項目"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 150
        '
        'DataGridViewTextBoxColumn6
        '
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn6.DefaultCellStyle = DataGridViewCellStyle17
        Me.DataGridViewTextBoxColumn6.HeaderText = "メッセージ"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Visible = False
        Me.DataGridViewTextBoxColumn6.Width = 290
        '
        'DataGridViewTextBoxColumn7
        '
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn7.DefaultCellStyle = DataGridViewCellStyle18
        Me.DataGridViewTextBoxColumn7.HeaderText = "キーワード"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Visible = False
        Me.DataGridViewTextBoxColumn7.Width = 290
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "ターゲット"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Visible = False
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.HeaderText = "ターゲット"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Visible = False
        '
        'pnlPrevNext
        '
        Me.pnlPrevNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPrevNext.Controls.Add(Me.cmdPrev)
        Me.pnlPrevNext.Controls.Add(Me.cmdNext)
        Me.pnlPrevNext.Location = New System.Drawing.Point(316, 471)
        Me.pnlPrevNext.Name = "pnlPrevNext"
        Me.pnlPrevNext.Size = New System.Drawing.Size(105, 29)
        Me.pnlPrevNext.TabIndex = 13
        Me.pnlPrevNext.Visible = False
        '
        'cmdPrev
        '
        Me.cmdPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPrev.Location = New System.Drawing.Point(3, 2)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(48, 23)
        Me.cmdPrev.TabIndex = 0
        Me.cmdPrev.Text = "≪前"
        Me.cmdPrev.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdNext.Location = New System.Drawing.Point(52, 2)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(48, 23)
        Me.cmdNext.TabIndex = 1
        Me.cmdNext.Text = "次≫"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'dlgBatchCheckResultW
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(634, 503)
        Me.Controls.Add(Me.pnlPrevNext)
        Me.Controls.Add(Me.pnlPrevNextRow)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOutputWarn)
        Me.Controls.Add(Me.dgvMsg)
        Me.Controls.Add(Me.cmdAllUnCheck)
        Me.Controls.Add(Me.cmdAllCheck)
        Me.Controls.Add(Me.txtDmy)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "dlgBatchCheckResultW"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "チェック結果"
        CType(Me.dgvMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmnWarn.ResumeLayout(False)
        Me.cmnOutputWarn.ResumeLayout(False)
        Me.pnlPrevNextRow.ResumeLayout(False)
        Me.pnlPrevNext.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvMsg As System.Windows.Forms.DataGridView
    Friend WithEvents cmdAllUnCheck As System.Windows.Forms.Button
    Friend WithEvents cmdAllCheck As System.Windows.Forms.Button
    Friend WithEvents cmdOutputWarn As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tip As System.Windows.Forms.ToolTip
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmnWarn As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiShowWarnForm As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents pdcWarn As System.Drawing.Printing.PrintDocument
    Friend WithEvents cmnOutputWarn As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiPrintWarn As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiExportWarnCSV As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents txtDmy As System.Windows.Forms.TextBox
    Friend WithEvents DGV_CHECK As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_DOC_ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_ITEM_ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DOC_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_ITEM_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_MSG As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_PARA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_EXACT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdNextRow As System.Windows.Forms.Button
    Friend WithEvents cmdPrevRow As System.Windows.Forms.Button
    Friend WithEvents pnlPrevNextRow As System.Windows.Forms.Panel
    Friend WithEvents pnlPrevNext As System.Windows.Forms.Panel
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
End Class

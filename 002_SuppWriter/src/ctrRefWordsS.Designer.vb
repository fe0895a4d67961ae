<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrRefWordsS
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナによって必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.chkUseInsertWord = New System.Windows.Forms.CheckBox()
        Me.chkListUpNewName = New System.Windows.Forms.CheckBox()
        Me.cmdMemoLog = New System.Windows.Forms.Button()
        Me.timWait = New System.Windows.Forms.Timer(Me.components)
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkKeepHilight = New System.Windows.Forms.CheckBox()
        Me.chkIgnoreShortWord = New System.Windows.Forms.CheckBox()
        Me.pnlSelRangeInfo = New System.Windows.Forms.Panel()
        Me.cmdShowSelRange = New System.Windows.Forms.Button()
        Me.chkUseSelRange = New System.Windows.Forms.CheckBox()
        Me.dgvWord = New System.Windows.Forms.DataGridView()
        Me.COL_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_HILIGHT = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmn = New SuppWriter.DocContextMenuStrip()
        Me.cmiAddExceptWord = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmiDeleteRow = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmiPasteWord = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.pnlSelRangeInfo.SuspendLayout()
        CType(Me.dgvWord, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmn.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdRefresh.Location = New System.Drawing.Point(303, 388)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(48, 23)
        Me.cmdRefresh.TabIndex = 5
        Me.cmdRefresh.TabStop = False
        Me.cmdRefresh.Text = "更新"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'chkUseInsertWord
        '
        Me.chkUseInsertWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkUseInsertWord.AutoSize = True
        Me.chkUseInsertWord.Checked = True
        Me.chkUseInsertWord.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseInsertWord.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkUseInsertWord.Location = New System.Drawing.Point(9, 392)
        Me.chkUseInsertWord.Name = "chkUseInsertWord"
        Me.chkUseInsertWord.Size = New System.Drawing.Size(130, 17)
        Me.chkUseInsertWord.TabIndex = 2
        Me.chkUseInsertWord.Text = "入力支援機能使用"
        Me.chkUseInsertWord.UseVisualStyleBackColor = True
        '
        'chkListUpNewName
        '
        Me.chkListUpNewName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkListUpNewName.AutoSize = True
        Me.chkListUpNewName.Checked = True
        Me.chkListUpNewName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkListUpNewName.Location = New System.Drawing.Point(9, 436)
        Me.chkListUpNewName.Name = "chkListUpNewName"
        Me.chkListUpNewName.Size = New System.Drawing.Size(166, 17)
        Me.chkListUpNewName.TabIndex = 5
        Me.chkListUpNewName.Text = "新規入力名称を自動抽出"
        Me.chkListUpNewName.UseVisualStyleBackColor = True
        '
        'cmdMemoLog
        '
        Me.cmdMemoLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMemoLog.Location = New System.Drawing.Point(202, 417)
        Me.cmdMemoLog.Name = "cmdMemoLog"
        Me.cmdMemoLog.Size = New System.Drawing.Size(147, 23)
        Me.cmdMemoLog.TabIndex = 4
        Me.cmdMemoLog.Text = "メモをログに記録"
        Me.cmdMemoLog.UseVisualStyleBackColor = True
        '
        'timWait
        '
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(252, 388)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(48, 23)
        Me.cmdAdd.TabIndex = 4
        Me.cmdAdd.TabStop = False
        Me.cmdAdd.Text = "追加"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClear.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdClear.Location = New System.Drawing.Point(201, 388)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(48, 23)
        Me.cmdClear.TabIndex = 3
        Me.cmdClear.TabStop = False
        Me.cmdClear.Text = "クリア"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'tip
        '
        Me.tip.ShowAlways = True
        '
        'chkKeepHilight
        '
        Me.chkKeepHilight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkKeepHilight.AutoSize = True
        Me.chkKeepHilight.Location = New System.Drawing.Point(9, 458)
        Me.chkKeepHilight.Name = "chkKeepHilight"
        Me.chkKeepHilight.Size = New System.Drawing.Size(99, 17)
        Me.chkKeepHilight.TabIndex = 9
        Me.chkKeepHilight.Text = "ハイライト保持"
        Me.tip.SetToolTip(Me.chkKeepHilight, "終了時に、本文のハイライトを保持。")
        Me.chkKeepHilight.UseVisualStyleBackColor = True
        '
        'chkIgnoreShortWord
        '
        Me.chkIgnoreShortWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkIgnoreShortWord.AutoSize = True
        Me.chkIgnoreShortWord.Checked = True
        Me.chkIgnoreShortWord.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkIgnoreShortWord.Location = New System.Drawing.Point(9, 414)
        Me.chkIgnoreShortWord.Name = "chkIgnoreShortWord"
        Me.chkIgnoreShortWord.Size = New System.Drawing.Size(158, 17)
        Me.chkIgnoreShortWord.TabIndex = 7
        Me.chkIgnoreShortWord.Text = "4文字以上の名称を利用"
        Me.chkIgnoreShortWord.UseVisualStyleBackColor = True
        '
        'pnlSelRangeInfo
        '
        Me.pnlSelRangeInfo.Controls.Add(Me.cmdShowSelRange)
        Me.pnlSelRangeInfo.Controls.Add(Me.chkUseSelRange)
        Me.pnlSelRangeInfo.Location = New System.Drawing.Point(0, 0)
        Me.pnlSelRangeInfo.Name = "pnlSelRangeInfo"
        Me.pnlSelRangeInfo.Size = New System.Drawing.Size(348, 26)
        Me.pnlSelRangeInfo.TabIndex = 0
        '
        'cmdShowSelRange
        '
        Me.cmdShowSelRange.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdShowSelRange.Location = New System.Drawing.Point(109, 2)
        Me.cmdShowSelRange.Name = "cmdShowSelRange"
        Me.cmdShowSelRange.Size = New System.Drawing.Size(119, 23)
        Me.cmdShowSelRange.TabIndex = 1
        Me.cmdShowSelRange.TabStop = False
        Me.cmdShowSelRange.Text = "指定範囲の表示"
        Me.cmdShowSelRange.UseVisualStyleBackColor = True
        '
        'chkUseSelRange
        '
        Me.chkUseSelRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkUseSelRange.AutoSize = True
        Me.chkUseSelRange.Checked = True
        Me.chkUseSelRange.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseSelRange.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkUseSelRange.Location = New System.Drawing.Point(9, 6)
        Me.chkUseSelRange.Name = "chkUseSelRange"
        Me.chkUseSelRange.Size = New System.Drawing.Size(97, 17)
        Me.chkUseSelRange.TabIndex = 0
        Me.chkUseSelRange.Text = "指定範囲あり"
        Me.chkUseSelRange.UseVisualStyleBackColor = True
        '
        'dgvWord
        '
        Me.dgvWord.AllowUserToDeleteRows = False
        Me.dgvWord.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvWord.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvWord.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWord.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_NAME, Me.COL_HILIGHT})
        Me.dgvWord.ContextMenuStrip = Me.cmn
        Me.dgvWord.Location = New System.Drawing.Point(1, 28)
        Me.dgvWord.MultiSelect = False
        Me.dgvWord.Name = "dgvWord"
        Me.dgvWord.RowHeadersVisible = False
        Me.dgvWord.RowTemplate.Height = 21
        Me.dgvWord.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvWord.Size = New System.Drawing.Size(350, 358)
        Me.dgvWord.TabIndex = 1
        '
        'COL_NAME
        '
        Me.COL_NAME.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.COL_NAME.HeaderText = "名称"
        Me.COL_NAME.Name = "COL_NAME"
        Me.COL_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'COL_HILIGHT
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.NullValue = False
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Window
        Me.COL_HILIGHT.DefaultCellStyle = DataGridViewCellStyle2
        Me.COL_HILIGHT.HeaderText = "ﾊｲﾗｲﾄ"
        Me.COL_HILIGHT.Name = "COL_HILIGHT"
        Me.COL_HILIGHT.Width = 56
        '
        'cmn
        '
        Me.cmn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiAddExceptWord, Me.cmiDeleteRow, Me.cmiPasteWord})
        Me.cmn.Name = "cmn"
        Me.cmn.Size = New System.Drawing.Size(166, 70)
        '
        'cmiAddExceptWord
        '
        Me.cmiAddExceptWord.Name = "cmiAddExceptWord"
        Me.cmiAddExceptWord.Size = New System.Drawing.Size(165, 22)
        Me.cmiAddExceptWord.Text = "除外登録"
        Me.cmiAddExceptWord.Value = Nothing
        '
        'cmiDeleteRow
        '
        Me.cmiDeleteRow.Name = "cmiDeleteRow"
        Me.cmiDeleteRow.Size = New System.Drawing.Size(165, 22)
        Me.cmiDeleteRow.Text = "選択行の削除"
        Me.cmiDeleteRow.Value = Nothing
        '
        'cmiPasteWord
        '
        Me.cmiPasteWord.Name = "cmiPasteWord"
        Me.cmiPasteWord.Size = New System.Drawing.Size(165, 22)
        Me.cmiPasteWord.Text = "選択名称の貼付け"
        Me.cmiPasteWord.Value = Nothing
        Me.cmiPasteWord.Visible = False
        '
        'ctrRefWordsS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.cmdMemoLog)
        Me.Controls.Add(Me.chkListUpNewName)
        Me.Controls.Add(Me.pnlSelRangeInfo)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.chkIgnoreShortWord)
        Me.Controls.Add(Me.chkKeepHilight)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.chkUseInsertWord)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.dgvWord)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MinimumSize = New System.Drawing.Size(352, 400)
        Me.Name = "ctrRefWordsS"
        Me.Size = New System.Drawing.Size(352, 481)
        Me.pnlSelRangeInfo.ResumeLayout(False)
        Me.pnlSelRangeInfo.PerformLayout()
        CType(Me.dgvWord, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmn.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvWord As System.Windows.Forms.DataGridView
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents chkUseInsertWord As System.Windows.Forms.CheckBox
    Friend WithEvents timWait As System.Windows.Forms.Timer
    Friend WithEvents cmn As SuppWriter.DocContextMenuStrip
    Friend WithEvents cmiPasteWord As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiDeleteRow As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmdMemoLog As System.Windows.Forms.Button
    Friend WithEvents cmiAddExceptWord As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents tip As System.Windows.Forms.ToolTip
    Friend WithEvents chkKeepHilight As System.Windows.Forms.CheckBox
    Friend WithEvents chkListUpNewName As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnoreShortWord As System.Windows.Forms.CheckBox
    Friend WithEvents pnlSelRangeInfo As System.Windows.Forms.Panel
    Friend WithEvents cmdShowSelRange As System.Windows.Forms.Button
    Friend WithEvents chkUseSelRange As System.Windows.Forms.CheckBox
    Friend WithEvents COL_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_HILIGHT As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class

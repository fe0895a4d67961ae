<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrSynonymEtcList
    Inherits System.Windows.Forms.UserControl

    'UserControl は d コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvKeyWordList = New System.Windows.Forms.DataGridView()
        Me.COL_USE = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_KEYWORDS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdClearSearch = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.cmiEdit = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmiDel = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        CType(Me.dgvKeyWordList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmn.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvKeyWordList
        '
        Me.dgvKeyWordList.AllowUserToAddRows = False
        Me.dgvKeyWordList.AllowUserToDeleteRows = False
        Me.dgvKeyWordList.AllowUserToResizeRows = False
        Me.dgvKeyWordList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvKeyWordList.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvKeyWordList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvKeyWordList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvKeyWordList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_USE, Me.COL_KEYWORDS})
        Me.dgvKeyWordList.ContextMenuStrip = Me.cmn
        Me.dgvKeyWordList.Location = New System.Drawing.Point(0, 34)
        Me.dgvKeyWordList.MultiSelect = False
        Me.dgvKeyWordList.Name = "dgvKeyWordList"
        Me.dgvKeyWordList.RowHeadersVisible = False
        Me.dgvKeyWordList.RowHeadersWidth = 20
        Me.dgvKeyWordList.RowTemplate.Height = 21
        Me.dgvKeyWordList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvKeyWordList.Size = New System.Drawing.Size(445, 402)
        Me.dgvKeyWordList.TabIndex = 5
        Me.dgvKeyWordList.TabStop = False
        '
        'COL_USE
        '
        Me.COL_USE.HeaderText = "使用"
        Me.COL_USE.Name = "COL_USE"
        Me.COL_USE.Visible = False
        Me.COL_USE.Width = 50
        '
        'COL_KEYWORDS
        '
        Me.COL_KEYWORDS.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COL_KEYWORDS.DefaultCellStyle = DataGridViewCellStyle2
        Me.COL_KEYWORDS.HeaderText = "キーワード群"
        Me.COL_KEYWORDS.Name = "COL_KEYWORDS"
        Me.COL_KEYWORDS.ReadOnly = True
        Me.COL_KEYWORDS.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cmn
        '
        Me.cmn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiEdit, Me.cmiDel})
        Me.cmn.Name = "cmn"
        Me.cmn.Size = New System.Drawing.Size(99, 48)
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.txtSearch.Location = New System.Drawing.Point(227, 7)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(122, 20)
        Me.txtSearch.TabIndex = 2
        '
        'cmdSearch
        '
        Me.cmdSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSearch.Location = New System.Drawing.Point(350, 5)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(41, 23)
        Me.cmdSearch.TabIndex = 3
        Me.cmdSearch.Text = "検索"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(3, 10)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(54, 15)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Label1"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(164, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "絞り込み："
        '
        'cmdClearSearch
        '
        Me.cmdClearSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClearSearch.Location = New System.Drawing.Point(391, 5)
        Me.cmdClearSearch.Name = "cmdClearSearch"
        Me.cmdClearSearch.Size = New System.Drawing.Size(54, 23)
        Me.cmdClearSearch.TabIndex = 4
        Me.cmdClearSearch.Text = "クリア"
        Me.cmdClearSearch.UseVisualStyleBackColor = True
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(0, 436)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(130, 23)
        Me.cmdAdd.TabIndex = 11
        Me.cmdAdd.Text = "キーワード群の追加"
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(137, 436)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(60, 23)
        Me.cmdEdit.TabIndex = 12
        Me.cmdEdit.Text = "編集"
        '
        'cmdDel
        '
        Me.cmdDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdDel.Location = New System.Drawing.Point(202, 436)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(60, 23)
        Me.cmdDel.TabIndex = 13
        Me.cmdDel.Text = "削除"
        '
        'cmiEdit
        '
        Me.cmiEdit.Name = "cmiEdit"
        Me.cmiEdit.Size = New System.Drawing.Size(98, 22)
        Me.cmiEdit.Text = "編集"
        Me.cmiEdit.Value = Nothing
        '
        'cmiDel
        '
        Me.cmiDel.Name = "cmiDel"
        Me.cmiDel.Size = New System.Drawing.Size(98, 22)
        Me.cmiDel.Text = "削除"
        Me.cmiDel.Value = Nothing
        '
        'ctrSynonymEtcList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdClearSearch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.dgvKeyWordList)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Name = "ctrSynonymEtcList"
        Me.Size = New System.Drawing.Size(445, 458)
        CType(Me.dgvKeyWordList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmn.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvKeyWordList As System.Windows.Forms.DataGridView
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdClearSearch As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmn As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiEdit As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiDel As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents COL_USE As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_KEYWORDS As System.Windows.Forms.DataGridViewTextBoxColumn

End Class

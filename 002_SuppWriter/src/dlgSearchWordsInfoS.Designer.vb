<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSearchWordsInfoS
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSearchWordsInfoS))
        Me.gbxExcept = New System.Windows.Forms.GroupBox()
        Me.cmdDelExceptWord = New System.Windows.Forms.Button()
        Me.cmdAddExceptWord = New System.Windows.Forms.Button()
        Me.dgvExcept = New System.Windows.Forms.DataGridView()
        Me.gbxAccept = New System.Windows.Forms.GroupBox()
        Me.cmdSampleE_Word = New System.Windows.Forms.Button()
        Me.cmdDelAcceptWord = New System.Windows.Forms.Button()
        Me.dgvAccept = New System.Windows.Forms.DataGridView()
        Me.cmdAddAcceptWord = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tipDate = New System.Windows.Forms.ToolTip(Me.components)
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_WORD_ACCEPT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_USE = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_WORD_EXCEPT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EXCEPT_TYPE = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.gbxExcept.SuspendLayout()
        CType(Me.dgvExcept, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxAccept.SuspendLayout()
        CType(Me.dgvAccept, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxExcept
        '
        Me.gbxExcept.Controls.Add(Me.cmdDelExceptWord)
        Me.gbxExcept.Controls.Add(Me.cmdAddExceptWord)
        Me.gbxExcept.Controls.Add(Me.dgvExcept)
        Me.gbxExcept.Location = New System.Drawing.Point(12, 4)
        Me.gbxExcept.Name = "gbxExcept"
        Me.gbxExcept.Size = New System.Drawing.Size(502, 232)
        Me.gbxExcept.TabIndex = 1
        Me.gbxExcept.TabStop = False
        Me.gbxExcept.Text = "抽出語句から除外する語"
        '
        'cmdDelExceptWord
        '
        Me.cmdDelExceptWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelExceptWord.Location = New System.Drawing.Point(433, 205)
        Me.cmdDelExceptWord.Name = "cmdDelExceptWord"
        Me.cmdDelExceptWord.Size = New System.Drawing.Size(64, 23)
        Me.cmdDelExceptWord.TabIndex = 4
        Me.cmdDelExceptWord.Text = "削除"
        Me.cmdDelExceptWord.UseVisualStyleBackColor = True
        '
        'cmdAddExceptWord
        '
        Me.cmdAddExceptWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddExceptWord.Location = New System.Drawing.Point(368, 205)
        Me.cmdAddExceptWord.Name = "cmdAddExceptWord"
        Me.cmdAddExceptWord.Size = New System.Drawing.Size(64, 23)
        Me.cmdAddExceptWord.TabIndex = 3
        Me.cmdAddExceptWord.Text = "追加"
        Me.cmdAddExceptWord.UseVisualStyleBackColor = True
        '
        'dgvExcept
        '
        Me.dgvExcept.AllowUserToAddRows = False
        Me.dgvExcept.AllowUserToDeleteRows = False
        Me.dgvExcept.AllowUserToResizeRows = False
        Me.dgvExcept.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvExcept.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvExcept.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvExcept.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvExcept.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_USE, Me.COL_WORD_EXCEPT, Me.COL_EXCEPT_TYPE})
        Me.dgvExcept.Location = New System.Drawing.Point(6, 17)
        Me.dgvExcept.MultiSelect = False
        Me.dgvExcept.Name = "dgvExcept"
        Me.dgvExcept.RowHeadersVisible = False
        Me.dgvExcept.RowHeadersWidth = 20
        Me.dgvExcept.RowTemplate.Height = 21
        Me.dgvExcept.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvExcept.ShowCellToolTips = False
        Me.dgvExcept.Size = New System.Drawing.Size(490, 187)
        Me.dgvExcept.TabIndex = 2
        Me.dgvExcept.TabStop = False
        '
        'gbxAccept
        '
        Me.gbxAccept.Controls.Add(Me.cmdSampleE_Word)
        Me.gbxAccept.Controls.Add(Me.cmdDelAcceptWord)
        Me.gbxAccept.Controls.Add(Me.dgvAccept)
        Me.gbxAccept.Controls.Add(Me.cmdAddAcceptWord)
        Me.gbxAccept.Location = New System.Drawing.Point(12, 242)
        Me.gbxAccept.Name = "gbxAccept"
        Me.gbxAccept.Size = New System.Drawing.Size(502, 237)
        Me.gbxAccept.TabIndex = 11
        Me.gbxAccept.TabStop = False
        Me.gbxAccept.Text = "語句として認識する語"
        '
        'cmdSampleE_Word
        '
        Me.cmdSampleE_Word.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSampleE_Word.Location = New System.Drawing.Point(5, 210)
        Me.cmdSampleE_Word.Name = "cmdSampleE_Word"
        Me.cmdSampleE_Word.Size = New System.Drawing.Size(106, 23)
        Me.cmdSampleE_Word.TabIndex = 13
        Me.cmdSampleE_Word.Text = "英字略語の抽出"
        Me.cmdSampleE_Word.UseVisualStyleBackColor = True
        '
        'cmdDelAcceptWord
        '
        Me.cmdDelAcceptWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelAcceptWord.Location = New System.Drawing.Point(433, 210)
        Me.cmdDelAcceptWord.Name = "cmdDelAcceptWord"
        Me.cmdDelAcceptWord.Size = New System.Drawing.Size(64, 23)
        Me.cmdDelAcceptWord.TabIndex = 15
        Me.cmdDelAcceptWord.Text = "削除"
        Me.cmdDelAcceptWord.UseVisualStyleBackColor = True
        '
        'dgvAccept
        '
        Me.dgvAccept.AllowUserToAddRows = False
        Me.dgvAccept.AllowUserToDeleteRows = False
        Me.dgvAccept.AllowUserToResizeRows = False
        Me.dgvAccept.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAccept.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvAccept.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvAccept.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvAccept.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_WORD_ACCEPT})
        Me.dgvAccept.Location = New System.Drawing.Point(6, 17)
        Me.dgvAccept.MultiSelect = False
        Me.dgvAccept.Name = "dgvAccept"
        Me.dgvAccept.RowHeadersVisible = False
        Me.dgvAccept.RowHeadersWidth = 20
        Me.dgvAccept.RowTemplate.Height = 21
        Me.dgvAccept.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAccept.ShowCellToolTips = False
        Me.dgvAccept.Size = New System.Drawing.Size(490, 192)
        Me.dgvAccept.TabIndex = 12
        Me.dgvAccept.TabStop = False
        '
        'cmdAddAcceptWord
        '
        Me.cmdAddAcceptWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddAcceptWord.Location = New System.Drawing.Point(368, 210)
        Me.cmdAddAcceptWord.Name = "cmdAddAcceptWord"
        Me.cmdAddAcceptWord.Size = New System.Drawing.Size(64, 23)
        Me.cmdAddAcceptWord.TabIndex = 14
        Me.cmdAddAcceptWord.Text = "追加"
        Me.cmdAddAcceptWord.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(436, 480)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(79, 24)
        Me.cmdCancel.TabIndex = 42
        Me.cmdCancel.Text = "キャンセル"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(351, 480)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(79, 24)
        Me.cmdOK.TabIndex = 41
        Me.cmdOK.Text = "OK"
        '
        'tipDate
        '
        Me.tipDate.AutomaticDelay = 250
        '
        'tip
        '
        Me.tip.ShowAlways = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "語句から除外する語"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 214
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "語句として認識する語"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 214
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "化学記号"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.Width = 214
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "数量単位"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Width = 214
        '
        'COL_WORD_ACCEPT
        '
        Me.COL_WORD_ACCEPT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.COL_WORD_ACCEPT.HeaderText = "語句として認識する語"
        Me.COL_WORD_ACCEPT.Name = "COL_WORD_ACCEPT"
        '
        'COL_USE
        '
        Me.COL_USE.HeaderText = "使用"
        Me.COL_USE.Name = "COL_USE"
        Me.COL_USE.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_USE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.COL_USE.Width = 50
        '
        'COL_WORD_EXCEPT
        '
        Me.COL_WORD_EXCEPT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.COL_WORD_EXCEPT.HeaderText = "語句から除外する語"
        Me.COL_WORD_EXCEPT.Name = "COL_WORD_EXCEPT"
        '
        'COL_EXCEPT_TYPE
        '
        Me.COL_EXCEPT_TYPE.HeaderText = "この語を除外する条件"
        Me.COL_EXCEPT_TYPE.Name = "COL_EXCEPT_TYPE"
        Me.COL_EXCEPT_TYPE.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_EXCEPT_TYPE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.COL_EXCEPT_TYPE.Width = 213
        '
        'dlgSearchWordsInfoS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(526, 513)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbxAccept)
        Me.Controls.Add(Me.gbxExcept)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSearchWordsInfoS"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "文書内語句抽出設定"
        Me.gbxExcept.ResumeLayout(False)
        CType(Me.dgvExcept, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxAccept.ResumeLayout(False)
        CType(Me.dgvAccept, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxExcept As System.Windows.Forms.GroupBox
    Friend WithEvents gbxAccept As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdAddExceptWord As System.Windows.Forms.Button
    Friend WithEvents dgvExcept As System.Windows.Forms.DataGridView
    Friend WithEvents cmdAddAcceptWord As System.Windows.Forms.Button
    Friend WithEvents dgvAccept As System.Windows.Forms.DataGridView
    Friend WithEvents tipDate As System.Windows.Forms.ToolTip
    Friend WithEvents tip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdDelExceptWord As System.Windows.Forms.Button
    Friend WithEvents cmdDelAcceptWord As System.Windows.Forms.Button
    Friend WithEvents cmdSampleE_Word As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_USE As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_WORD_EXCEPT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_EXCEPT_TYPE As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents COL_WORD_ACCEPT As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

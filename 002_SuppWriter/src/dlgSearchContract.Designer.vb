<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSearchContract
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSearchContract))
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.dgvDocList = New System.Windows.Forms.DataGridView()
        Me.COL_DOC_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DOC_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DISP_TEXT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblKeyWord = New System.Windows.Forms.Label()
        Me.cmdOpenTempDoc = New System.Windows.Forms.Button()
        Me.txtDmy = New System.Windows.Forms.TextBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboKeyWord = New System.Windows.Forms.ComboBox()
        CType(Me.dgvDocList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tip
        '
        Me.tip.ShowAlways = True
        '
        'dgvDocList
        '
        Me.dgvDocList.AllowUserToAddRows = False
        Me.dgvDocList.AllowUserToDeleteRows = False
        Me.dgvDocList.AllowUserToResizeRows = False
        Me.dgvDocList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDocList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.dgvDocList.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvDocList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvDocList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDocList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DOC_ID, Me.COL_DOC_NAME, Me.COL_DISP_TEXT})
        Me.dgvDocList.Location = New System.Drawing.Point(12, 35)
        Me.dgvDocList.MultiSelect = False
        Me.dgvDocList.Name = "dgvDocList"
        Me.dgvDocList.RowHeadersVisible = False
        Me.dgvDocList.RowTemplate.Height = 21
        Me.dgvDocList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvDocList.Size = New System.Drawing.Size(686, 387)
        Me.dgvDocList.TabIndex = 4
        '
        'COL_DOC_ID
        '
        Me.COL_DOC_ID.HeaderText = "ID"
        Me.COL_DOC_ID.Name = "COL_DOC_ID"
        Me.COL_DOC_ID.ReadOnly = True
        Me.COL_DOC_ID.Visible = False
        '
        'COL_DOC_NAME
        '
        Me.COL_DOC_NAME.HeaderText = "文書名"
        Me.COL_DOC_NAME.Name = "COL_DOC_NAME"
        Me.COL_DOC_NAME.ReadOnly = True
        Me.COL_DOC_NAME.Width = 200
        '
        'COL_DISP_TEXT
        '
        Me.COL_DISP_TEXT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.COL_DISP_TEXT.HeaderText = "内容"
        Me.COL_DISP_TEXT.Name = "COL_DISP_TEXT"
        Me.COL_DISP_TEXT.ReadOnly = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(620, 423)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(79, 24)
        Me.cmdClose.TabIndex = 12
        Me.cmdClose.Text = "閉じる"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "ID"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Visible = False
        Me.DataGridViewTextBoxColumn1.Width = 250
        '
        'DataGridViewTextBoxColumn2
        '
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewTextBoxColumn2.HeaderText = "ファイル名"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 150
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewTextBoxColumn3.HeaderText = "公報番号"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 150
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "発明／考案の名称"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Width = 300
        '
        'lblKeyWord
        '
        Me.lblKeyWord.AutoSize = True
        Me.lblKeyWord.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblKeyWord.Location = New System.Drawing.Point(13, 10)
        Me.lblKeyWord.Name = "lblKeyWord"
        Me.lblKeyWord.Size = New System.Drawing.Size(92, 13)
        Me.lblKeyWord.TabIndex = 0
        Me.lblKeyWord.Text = "検索キーワード："
        '
        'cmdOpenTempDoc
        '
        Me.cmdOpenTempDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOpenTempDoc.Location = New System.Drawing.Point(12, 423)
        Me.cmdOpenTempDoc.Name = "cmdOpenTempDoc"
        Me.cmdOpenTempDoc.Size = New System.Drawing.Size(150, 23)
        Me.cmdOpenTempDoc.TabIndex = 5
        Me.cmdOpenTempDoc.Text = "選択したひな型を開く"
        Me.cmdOpenTempDoc.UseVisualStyleBackColor = True
        '
        'txtDmy
        '
        Me.txtDmy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtDmy.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtDmy.Location = New System.Drawing.Point(206, 471)
        Me.txtDmy.Name = "txtDmy"
        Me.txtDmy.Size = New System.Drawing.Size(25, 20)
        Me.txtDmy.TabIndex = 24
        '
        'cmdSearch
        '
        Me.cmdSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSearch.Location = New System.Drawing.Point(410, 6)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(53, 23)
        Me.cmdSearch.TabIndex = 2
        Me.cmdSearch.Text = "検索"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(470, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "（スペース区切りで複数キーワード入力可）"
        '
        'cboKeyWord
        '
        Me.cboKeyWord.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboKeyWord.FormattingEnabled = True
        Me.cboKeyWord.Location = New System.Drawing.Point(109, 7)
        Me.cboKeyWord.Name = "cboKeyWord"
        Me.cboKeyWord.Size = New System.Drawing.Size(301, 21)
        Me.cboKeyWord.TabIndex = 28
        '
        'dlgSearchContract
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(710, 454)
        Me.Controls.Add(Me.cboKeyWord)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.txtDmy)
        Me.Controls.Add(Me.cmdOpenTempDoc)
        Me.Controls.Add(Me.lblKeyWord)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.dgvDocList)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSearchContract"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ひな型検索"
        CType(Me.dgvDocList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tip As System.Windows.Forms.ToolTip
    Friend WithEvents dgvDocList As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblKeyWord As System.Windows.Forms.Label
    Friend WithEvents cmdOpenTempDoc As System.Windows.Forms.Button
    Friend WithEvents txtDmy As System.Windows.Forms.TextBox
    Friend WithEvents COL_DOC_ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DOC_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DISP_TEXT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboKeyWord As System.Windows.Forms.ComboBox
End Class

Partial Class dlgCheckDocWordsS
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle30 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle31 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgCheckDocWordsS))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabCheckClaim = New System.Windows.Forms.TabControl()
        Me.tpgFluctuation = New System.Windows.Forms.TabPage()
        Me.dgvFluctuation = New System.Windows.Forms.DataGridView()
        Me.COL_BASE_WORD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_SIMILAR_WORD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.pnlUnmatchPart = New System.Windows.Forms.Panel()
        Me.rdoUnmatchLast = New System.Windows.Forms.RadioButton()
        Me.rdoUnmatchFirst = New System.Windows.Forms.RadioButton()
        Me.rdoUnmatchMiddle = New System.Windows.Forms.RadioButton()
        Me.chkUnmatchPart = New System.Windows.Forms.CheckBox()
        Me.pnlOnlyKanjiKatakana = New System.Windows.Forms.Panel()
        Me.rdoKanjiKatakana = New System.Windows.Forms.RadioButton()
        Me.rdoOnlyKanji = New System.Windows.Forms.RadioButton()
        Me.rdoOnlyKatakana = New System.Windows.Forms.RadioButton()
        Me.chkOnlyKanjiKatakana = New System.Windows.Forms.CheckBox()
        Me.pnlLengthDiff = New System.Windows.Forms.Panel()
        Me.lblLengthDiff_Num = New System.Windows.Forms.Label()
        Me.numFilterLengthDiff = New System.Windows.Forms.NumericUpDown()
        Me.chkIgnoreUnmatchSymbol = New System.Windows.Forms.CheckBox()
        Me.pnlFilterMinLength = New System.Windows.Forms.Panel()
        Me.lblFilterMinLength = New System.Windows.Forms.Label()
        Me.lblFilterMinLength_Num = New System.Windows.Forms.Label()
        Me.numFilterMinLength = New System.Windows.Forms.NumericUpDown()
        Me.cboSort_Fluctuation = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkShowWordLengthDiff = New System.Windows.Forms.CheckBox()
        Me.chkOnlyHilight = New System.Windows.Forms.CheckBox()
        Me.pnlFilterMaxUnmatch = New System.Windows.Forms.Panel()
        Me.lblFilterMaxUnmatch = New System.Windows.Forms.Label()
        Me.lblFilterMaxUnmatch_Num = New System.Windows.Forms.Label()
        Me.numFilterMaxUnmatch = New System.Windows.Forms.NumericUpDown()
        Me.tpgKanjiRepeat = New System.Windows.Forms.TabPage()
        Me.dgvKanjiRepeat = New System.Windows.Forms.DataGridView()
        Me.COL_REPEAT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkIgnore1ChrRepeat = New System.Windows.Forms.CheckBox()
        Me.tpgUnit = New System.Windows.Forms.TabPage()
        Me.dgvUnit = New System.Windows.Forms.DataGridView()
        Me.COL_UNIT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EXAMPLE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkIgnore1ChrUnit = New System.Windows.Forms.CheckBox()
        Me.tpgWordList = New System.Windows.Forms.TabPage()
        Me.lblMsg_Words = New System.Windows.Forms.Label()
        Me.dgvWordsSpec = New System.Windows.Forms.DataGridView()
        Me.COL_WORD_SPEC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_COUNT_WORD_SPEC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkHilight = New System.Windows.Forms.CheckBox()
        Me.pnlHilightMaxCnt = New System.Windows.Forms.Panel()
        Me.lblHilightMaxCnt = New System.Windows.Forms.Label()
        Me.lblHilightMaxCnt_Num = New System.Windows.Forms.Label()
        Me.numHilightMaxCnt = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cboSort_WordsSpec = New System.Windows.Forms.ComboBox()
        Me.cboCondition = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmdSetUp = New System.Windows.Forms.Button()
        Me.cmdExportListCSV = New System.Windows.Forms.Button()
        Me.cmnUnit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiShowUnit = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnWords = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiShowExact = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiShowPartial = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnFluctuation = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiShowExact_Fluct = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnRepeat = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiShowRepeat = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlPrevNext = New System.Windows.Forms.Panel()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.tabCheckClaim.SuspendLayout()
        Me.tpgFluctuation.SuspendLayout()
        CType(Me.dgvFluctuation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.pnlUnmatchPart.SuspendLayout()
        Me.pnlOnlyKanjiKatakana.SuspendLayout()
        Me.pnlLengthDiff.SuspendLayout()
        CType(Me.numFilterLengthDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilterMinLength.SuspendLayout()
        CType(Me.numFilterMinLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilterMaxUnmatch.SuspendLayout()
        CType(Me.numFilterMaxUnmatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgKanjiRepeat.SuspendLayout()
        CType(Me.dgvKanjiRepeat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgUnit.SuspendLayout()
        CType(Me.dgvUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgWordList.SuspendLayout()
        CType(Me.dgvWordsSpec, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHilightMaxCnt.SuspendLayout()
        CType(Me.numHilightMaxCnt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmnUnit.SuspendLayout()
        Me.cmnWords.SuspendLayout()
        Me.cmnFluctuation.SuspendLayout()
        Me.cmnRepeat.SuspendLayout()
        Me.pnlPrevNext.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(508, 519)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 23)
        Me.cmdClose.TabIndex = 61
        Me.cmdClose.Text = "閉じる"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.Location = New System.Drawing.Point(436, 519)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(72, 23)
        Me.cmdRefresh.TabIndex = 60
        Me.cmdRefresh.Text = "再表示"
        '
        'tip
        '
        Me.tip.ShowAlways = True
        '
        'tabCheckClaim
        '
        Me.tabCheckClaim.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabCheckClaim.Controls.Add(Me.tpgFluctuation)
        Me.tabCheckClaim.Controls.Add(Me.tpgKanjiRepeat)
        Me.tabCheckClaim.Controls.Add(Me.tpgUnit)
        Me.tabCheckClaim.Controls.Add(Me.tpgWordList)
        Me.tabCheckClaim.Location = New System.Drawing.Point(3, 4)
        Me.tabCheckClaim.Name = "tabCheckClaim"
        Me.tabCheckClaim.SelectedIndex = 0
        Me.tabCheckClaim.Size = New System.Drawing.Size(577, 515)
        Me.tabCheckClaim.TabIndex = 2
        '
        'tpgFluctuation
        '
        Me.tpgFluctuation.Controls.Add(Me.dgvFluctuation)
        Me.tpgFluctuation.Controls.Add(Me.Label10)
        Me.tpgFluctuation.Controls.Add(Me.GroupBox1)
        Me.tpgFluctuation.Location = New System.Drawing.Point(4, 23)
        Me.tpgFluctuation.Name = "tpgFluctuation"
        Me.tpgFluctuation.Size = New System.Drawing.Size(569, 488)
        Me.tpgFluctuation.TabIndex = 8
        Me.tpgFluctuation.Text = "誤記ゆらぎ"
        '
        'dgvFluctuation
        '
        Me.dgvFluctuation.AllowUserToAddRows = False
        Me.dgvFluctuation.AllowUserToDeleteRows = False
        Me.dgvFluctuation.AllowUserToResizeRows = False
        Me.dgvFluctuation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFluctuation.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvFluctuation.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvFluctuation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvFluctuation.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_BASE_WORD, Me.COL_SIMILAR_WORD})
        Me.dgvFluctuation.Location = New System.Drawing.Point(3, 155)
        Me.dgvFluctuation.MultiSelect = False
        Me.dgvFluctuation.Name = "dgvFluctuation"
        Me.dgvFluctuation.RowHeadersVisible = False
        Me.dgvFluctuation.RowHeadersWidth = 20
        Me.dgvFluctuation.RowTemplate.Height = 21
        Me.dgvFluctuation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvFluctuation.Size = New System.Drawing.Size(564, 328)
        Me.dgvFluctuation.TabIndex = 8
        Me.dgvFluctuation.TabStop = False
        '
        'COL_BASE_WORD
        '
        DataGridViewCellStyle2.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COL_BASE_WORD.DefaultCellStyle = DataGridViewCellStyle2
        Me.COL_BASE_WORD.HeaderText = "対象語句"
        Me.COL_BASE_WORD.Name = "COL_BASE_WORD"
        Me.COL_BASE_WORD.ReadOnly = True
        Me.COL_BASE_WORD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_BASE_WORD.Width = 283
        '
        'COL_SIMILAR_WORD
        '
        Me.COL_SIMILAR_WORD.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle5.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.NullValue = Nothing
        Me.COL_SIMILAR_WORD.DefaultCellStyle = DataGridViewCellStyle5
        Me.COL_SIMILAR_WORD.HeaderText = "類似語句"
        Me.COL_SIMILAR_WORD.Name = "COL_SIMILAR_WORD"
        Me.COL_SIMILAR_WORD.ReadOnly = True
        Me.COL_SIMILAR_WORD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(5, 138)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(322, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "※30文字を超える語句は、誤記・ゆらぎチェックを行いません。"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pnlUnmatchPart)
        Me.GroupBox1.Controls.Add(Me.chkUnmatchPart)
        Me.GroupBox1.Controls.Add(Me.pnlOnlyKanjiKatakana)
        Me.GroupBox1.Controls.Add(Me.chkOnlyKanjiKatakana)
        Me.GroupBox1.Controls.Add(Me.pnlLengthDiff)
        Me.GroupBox1.Controls.Add(Me.chkIgnoreUnmatchSymbol)
        Me.GroupBox1.Controls.Add(Me.pnlFilterMinLength)
        Me.GroupBox1.Controls.Add(Me.cboSort_Fluctuation)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.chkShowWordLengthDiff)
        Me.GroupBox1.Controls.Add(Me.chkOnlyHilight)
        Me.GroupBox1.Controls.Add(Me.pnlFilterMaxUnmatch)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(560, 132)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "表示対象"
        '
        'pnlUnmatchPart
        '
        Me.pnlUnmatchPart.Controls.Add(Me.rdoUnmatchLast)
        Me.pnlUnmatchPart.Controls.Add(Me.rdoUnmatchFirst)
        Me.pnlUnmatchPart.Controls.Add(Me.rdoUnmatchMiddle)
        Me.pnlUnmatchPart.Location = New System.Drawing.Point(159, 13)
        Me.pnlUnmatchPart.Name = "pnlUnmatchPart"
        Me.pnlUnmatchPart.Size = New System.Drawing.Size(294, 22)
        Me.pnlUnmatchPart.TabIndex = 1
        '
        'rdoUnmatchLast
        '
        Me.rdoUnmatchLast.AutoSize = True
        Me.rdoUnmatchLast.Location = New System.Drawing.Point(197, 3)
        Me.rdoUnmatchLast.Name = "rdoUnmatchLast"
        Me.rdoUnmatchLast.Size = New System.Drawing.Size(90, 17)
        Me.rdoUnmatchLast.TabIndex = 2
        Me.rdoUnmatchLast.Text = "末尾不一致"
        Me.rdoUnmatchLast.UseVisualStyleBackColor = True
        '
        'rdoUnmatchFirst
        '
        Me.rdoUnmatchFirst.AutoSize = True
        Me.rdoUnmatchFirst.Checked = True
        Me.rdoUnmatchFirst.Location = New System.Drawing.Point(4, 3)
        Me.rdoUnmatchFirst.Name = "rdoUnmatchFirst"
        Me.rdoUnmatchFirst.Size = New System.Drawing.Size(90, 17)
        Me.rdoUnmatchFirst.TabIndex = 0
        Me.rdoUnmatchFirst.TabStop = True
        Me.rdoUnmatchFirst.Text = "先頭不一致"
        Me.rdoUnmatchFirst.UseVisualStyleBackColor = True
        '
        'rdoUnmatchMiddle
        '
        Me.rdoUnmatchMiddle.AutoSize = True
        Me.rdoUnmatchMiddle.Location = New System.Drawing.Point(101, 3)
        Me.rdoUnmatchMiddle.Name = "rdoUnmatchMiddle"
        Me.rdoUnmatchMiddle.Size = New System.Drawing.Size(90, 17)
        Me.rdoUnmatchMiddle.TabIndex = 1
        Me.rdoUnmatchMiddle.Text = "中間不一致"
        Me.rdoUnmatchMiddle.UseVisualStyleBackColor = True
        '
        'chkUnmatchPart
        '
        Me.chkUnmatchPart.AutoSize = True
        Me.chkUnmatchPart.Checked = True
        Me.chkUnmatchPart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUnmatchPart.Location = New System.Drawing.Point(14, 17)
        Me.chkUnmatchPart.Name = "chkUnmatchPart"
        Me.chkUnmatchPart.Size = New System.Drawing.Size(148, 17)
        Me.chkUnmatchPart.TabIndex = 0
        Me.chkUnmatchPart.Text = "不一致箇所の絞り込み"
        Me.chkUnmatchPart.UseVisualStyleBackColor = True
        '
        'pnlOnlyKanjiKatakana
        '
        Me.pnlOnlyKanjiKatakana.Controls.Add(Me.rdoKanjiKatakana)
        Me.pnlOnlyKanjiKatakana.Controls.Add(Me.rdoOnlyKanji)
        Me.pnlOnlyKanjiKatakana.Controls.Add(Me.rdoOnlyKatakana)
        Me.pnlOnlyKanjiKatakana.Location = New System.Drawing.Point(168, 82)
        Me.pnlOnlyKanjiKatakana.Name = "pnlOnlyKanjiKatakana"
        Me.pnlOnlyKanjiKatakana.Size = New System.Drawing.Size(302, 23)
        Me.pnlOnlyKanjiKatakana.TabIndex = 7
        '
        'rdoKanjiKatakana
        '
        Me.rdoKanjiKatakana.AutoSize = True
        Me.rdoKanjiKatakana.Checked = True
        Me.rdoKanjiKatakana.Location = New System.Drawing.Point(176, 3)
        Me.rdoKanjiKatakana.Name = "rdoKanjiKatakana"
        Me.rdoKanjiKatakana.Size = New System.Drawing.Size(118, 17)
        Me.rdoKanjiKatakana.TabIndex = 2
        Me.rdoKanjiKatakana.TabStop = True
        Me.rdoKanjiKatakana.Text = "漢字・カタカナのみ"
        Me.rdoKanjiKatakana.UseVisualStyleBackColor = True
        '
        'rdoOnlyKanji
        '
        Me.rdoOnlyKanji.AutoSize = True
        Me.rdoOnlyKanji.Location = New System.Drawing.Point(4, 3)
        Me.rdoOnlyKanji.Name = "rdoOnlyKanji"
        Me.rdoOnlyKanji.Size = New System.Drawing.Size(74, 17)
        Me.rdoOnlyKanji.TabIndex = 0
        Me.rdoOnlyKanji.Text = DISP_COND_CJK
        Me.rdoOnlyKanji.UseVisualStyleBackColor = True
        '
        'rdoOnlyKatakana
        '
        Me.rdoOnlyKatakana.AutoSize = True
        Me.rdoOnlyKatakana.Location = New System.Drawing.Point(84, 3)
        Me.rdoOnlyKatakana.Name = "rdoOnlyKatakana"
        Me.rdoOnlyKatakana.Size = New System.Drawing.Size(85, 17)
        Me.rdoOnlyKatakana.TabIndex = 1
        Me.rdoOnlyKatakana.Text = "カタカナのみ"
        Me.rdoOnlyKatakana.UseVisualStyleBackColor = True
        '
        'chkOnlyKanjiKatakana
        '
        Me.chkOnlyKanjiKatakana.AutoSize = True
        Me.chkOnlyKanjiKatakana.Location = New System.Drawing.Point(14, 86)
        Me.chkOnlyKanjiKatakana.Name = "chkOnlyKanjiKatakana"
        Me.chkOnlyKanjiKatakana.Size = New System.Drawing.Size(156, 17)
        Me.chkOnlyKanjiKatakana.TabIndex = 6
        Me.chkOnlyKanjiKatakana.Text = "漢字・カタカナのみの語句"
        Me.chkOnlyKanjiKatakana.UseVisualStyleBackColor = True
        '
        'pnlLengthDiff
        '
        Me.pnlLengthDiff.Controls.Add(Me.lblLengthDiff_Num)
        Me.pnlLengthDiff.Controls.Add(Me.numFilterLengthDiff)
        Me.pnlLengthDiff.Location = New System.Drawing.Point(203, 59)
        Me.pnlLengthDiff.Name = "pnlLengthDiff"
        Me.pnlLengthDiff.Size = New System.Drawing.Size(85, 23)
        Me.pnlLengthDiff.TabIndex = 4
        '
        'lblLengthDiff_Num
        '
        Me.lblLengthDiff_Num.AutoSize = True
        Me.lblLengthDiff_Num.Location = New System.Drawing.Point(46, 5)
        Me.lblLengthDiff_Num.Name = "lblLengthDiff_Num"
        Me.lblLengthDiff_Num.Size = New System.Drawing.Size(33, 13)
        Me.lblLengthDiff_Num.TabIndex = 1
        Me.lblLengthDiff_Num.Text = "文字"
        '
        'numFilterLengthDiff
        '
        Me.numFilterLengthDiff.Location = New System.Drawing.Point(3, 2)
        Me.numFilterLengthDiff.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numFilterLengthDiff.Name = "numFilterLengthDiff"
        Me.numFilterLengthDiff.Size = New System.Drawing.Size(40, 20)
        Me.numFilterLengthDiff.TabIndex = 0
        Me.numFilterLengthDiff.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkIgnoreUnmatchSymbol
        '
        Me.chkIgnoreUnmatchSymbol.AutoSize = True
        Me.chkIgnoreUnmatchSymbol.Location = New System.Drawing.Point(14, 109)
        Me.chkIgnoreUnmatchSymbol.Name = "chkIgnoreUnmatchSymbol"
        Me.chkIgnoreUnmatchSymbol.Size = New System.Drawing.Size(231, 17)
        Me.chkIgnoreUnmatchSymbol.TabIndex = 8
        Me.chkIgnoreUnmatchSymbol.Text = "英数字・記号部分の不一致を無視する"
        Me.chkIgnoreUnmatchSymbol.UseVisualStyleBackColor = True
        '
        'pnlFilterMinLength
        '
        Me.pnlFilterMinLength.Controls.Add(Me.lblFilterMinLength)
        Me.pnlFilterMinLength.Controls.Add(Me.lblFilterMinLength_Num)
        Me.pnlFilterMinLength.Controls.Add(Me.numFilterMinLength)
        Me.pnlFilterMinLength.Location = New System.Drawing.Point(309, 35)
        Me.pnlFilterMinLength.Name = "pnlFilterMinLength"
        Me.pnlFilterMinLength.Size = New System.Drawing.Size(219, 23)
        Me.pnlFilterMinLength.TabIndex = 11
        '
        'lblFilterMinLength
        '
        Me.lblFilterMinLength.AutoSize = True
        Me.lblFilterMinLength.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblFilterMinLength.Location = New System.Drawing.Point(4, 5)
        Me.lblFilterMinLength.Name = "lblFilterMinLength"
        Me.lblFilterMinLength.Size = New System.Drawing.Size(109, 13)
        Me.lblFilterMinLength.TabIndex = 4
        Me.lblFilterMinLength.Text = "対象語句の文字数"
        '
        'lblFilterMinLength_Num
        '
        Me.lblFilterMinLength_Num.AutoSize = True
        Me.lblFilterMinLength_Num.Location = New System.Drawing.Point(158, 5)
        Me.lblFilterMinLength_Num.Name = "lblFilterMinLength_Num"
        Me.lblFilterMinLength_Num.Size = New System.Drawing.Size(59, 13)
        Me.lblFilterMinLength_Num.TabIndex = 6
        Me.lblFilterMinLength_Num.Text = "文字以上"
        '
        'numFilterMinLength
        '
        Me.numFilterMinLength.Location = New System.Drawing.Point(115, 2)
        Me.numFilterMinLength.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numFilterMinLength.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numFilterMinLength.Name = "numFilterMinLength"
        Me.numFilterMinLength.Size = New System.Drawing.Size(40, 20)
        Me.numFilterMinLength.TabIndex = 5
        Me.numFilterMinLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numFilterMinLength.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'cboSort_Fluctuation
        '
        Me.cboSort_Fluctuation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSort_Fluctuation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSort_Fluctuation.FormattingEnabled = True
        Me.cboSort_Fluctuation.Location = New System.Drawing.Point(458, 106)
        Me.cboSort_Fluctuation.Name = "cboSort_Fluctuation"
        Me.cboSort_Fluctuation.Size = New System.Drawing.Size(94, 21)
        Me.cboSort_Fluctuation.TabIndex = 14
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.Location = New System.Drawing.Point(403, 110)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 13)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "表示順："
        '
        'chkShowWordLengthDiff
        '
        Me.chkShowWordLengthDiff.AutoSize = True
        Me.chkShowWordLengthDiff.Location = New System.Drawing.Point(14, 63)
        Me.chkShowWordLengthDiff.Name = "chkShowWordLengthDiff"
        Me.chkShowWordLengthDiff.Size = New System.Drawing.Size(191, 17)
        Me.chkShowWordLengthDiff.TabIndex = 3
        Me.chkShowWordLengthDiff.Text = "対象／類似語句の文字数の差"
        Me.chkShowWordLengthDiff.UseVisualStyleBackColor = True
        '
        'chkOnlyHilight
        '
        Me.chkOnlyHilight.AutoSize = True
        Me.chkOnlyHilight.Location = New System.Drawing.Point(14, 40)
        Me.chkOnlyHilight.Name = "chkOnlyHilight"
        Me.chkOnlyHilight.Size = New System.Drawing.Size(231, 17)
        Me.chkOnlyHilight.TabIndex = 2
        Me.chkOnlyHilight.Text = "対象語句列の上下が類似している語句"
        Me.chkOnlyHilight.UseVisualStyleBackColor = True
        '
        'pnlFilterMaxUnmatch
        '
        Me.pnlFilterMaxUnmatch.Controls.Add(Me.lblFilterMaxUnmatch)
        Me.pnlFilterMaxUnmatch.Controls.Add(Me.lblFilterMaxUnmatch_Num)
        Me.pnlFilterMaxUnmatch.Controls.Add(Me.numFilterMaxUnmatch)
        Me.pnlFilterMaxUnmatch.Location = New System.Drawing.Point(309, 59)
        Me.pnlFilterMaxUnmatch.Name = "pnlFilterMaxUnmatch"
        Me.pnlFilterMaxUnmatch.Size = New System.Drawing.Size(218, 23)
        Me.pnlFilterMaxUnmatch.TabIndex = 12
        '
        'lblFilterMaxUnmatch
        '
        Me.lblFilterMaxUnmatch.AutoSize = True
        Me.lblFilterMaxUnmatch.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblFilterMaxUnmatch.Location = New System.Drawing.Point(4, 5)
        Me.lblFilterMaxUnmatch.Name = "lblFilterMaxUnmatch"
        Me.lblFilterMaxUnmatch.Size = New System.Drawing.Size(109, 13)
        Me.lblFilterMaxUnmatch.TabIndex = 4
        Me.lblFilterMaxUnmatch.Text = "類似語句の不一致"
        '
        'lblFilterMaxUnmatch_Num
        '
        Me.lblFilterMaxUnmatch_Num.AutoSize = True
        Me.lblFilterMaxUnmatch_Num.Location = New System.Drawing.Point(158, 5)
        Me.lblFilterMaxUnmatch_Num.Name = "lblFilterMaxUnmatch_Num"
        Me.lblFilterMaxUnmatch_Num.Size = New System.Drawing.Size(59, 13)
        Me.lblFilterMaxUnmatch_Num.TabIndex = 6
        Me.lblFilterMaxUnmatch_Num.Text = "文字以下"
        '
        'numFilterMaxUnmatch
        '
        Me.numFilterMaxUnmatch.Location = New System.Drawing.Point(115, 2)
        Me.numFilterMaxUnmatch.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numFilterMaxUnmatch.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numFilterMaxUnmatch.Name = "numFilterMaxUnmatch"
        Me.numFilterMaxUnmatch.Size = New System.Drawing.Size(40, 20)
        Me.numFilterMaxUnmatch.TabIndex = 5
        Me.numFilterMaxUnmatch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numFilterMaxUnmatch.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'tpgKanjiRepeat
        '
        Me.tpgKanjiRepeat.Controls.Add(Me.dgvKanjiRepeat)
        Me.tpgKanjiRepeat.Controls.Add(Me.chkIgnore1ChrRepeat)
        Me.tpgKanjiRepeat.Location = New System.Drawing.Point(4, 23)
        Me.tpgKanjiRepeat.Name = "tpgKanjiRepeat"
        Me.tpgKanjiRepeat.Size = New System.Drawing.Size(569, 488)
        Me.tpgKanjiRepeat.TabIndex = 9
        Me.tpgKanjiRepeat.Text = "連続文字"
        '
        'dgvKanjiRepeat
        '
        Me.dgvKanjiRepeat.AllowUserToAddRows = False
        Me.dgvKanjiRepeat.AllowUserToDeleteRows = False
        Me.dgvKanjiRepeat.AllowUserToResizeRows = False
        Me.dgvKanjiRepeat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvKanjiRepeat.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvKanjiRepeat.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.dgvKanjiRepeat.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvKanjiRepeat.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_REPEAT})
        Me.dgvKanjiRepeat.Location = New System.Drawing.Point(7, 26)
        Me.dgvKanjiRepeat.MultiSelect = False
        Me.dgvKanjiRepeat.Name = "dgvKanjiRepeat"
        Me.dgvKanjiRepeat.RowHeadersVisible = False
        Me.dgvKanjiRepeat.RowHeadersWidth = 20
        Me.dgvKanjiRepeat.RowTemplate.Height = 21
        Me.dgvKanjiRepeat.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvKanjiRepeat.Size = New System.Drawing.Size(561, 459)
        Me.dgvKanjiRepeat.TabIndex = 2
        Me.dgvKanjiRepeat.TabStop = False
        '
        'COL_REPEAT
        '
        Me.COL_REPEAT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle11.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COL_REPEAT.DefaultCellStyle = DataGridViewCellStyle11
        Me.COL_REPEAT.HeaderText = "連続文字"
        Me.COL_REPEAT.Name = "COL_REPEAT"
        Me.COL_REPEAT.ReadOnly = True
        Me.COL_REPEAT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chkIgnore1ChrRepeat
        '
        Me.chkIgnore1ChrRepeat.AutoSize = True
        Me.chkIgnore1ChrRepeat.Location = New System.Drawing.Point(5, 5)
        Me.chkIgnore1ChrRepeat.Name = "chkIgnore1ChrRepeat"
        Me.chkIgnore1ChrRepeat.Size = New System.Drawing.Size(153, 17)
        Me.chkIgnore1ChrRepeat.TabIndex = 1
        Me.chkIgnore1ChrRepeat.Text = "1文字の連続を無視する"
        Me.chkIgnore1ChrRepeat.UseVisualStyleBackColor = True
        '
        'tpgUnit
        '
        Me.tpgUnit.Controls.Add(Me.dgvUnit)
        Me.tpgUnit.Controls.Add(Me.chkIgnore1ChrUnit)
        Me.tpgUnit.Location = New System.Drawing.Point(4, 23)
        Me.tpgUnit.Name = "tpgUnit"
        Me.tpgUnit.Size = New System.Drawing.Size(569, 488)
        Me.tpgUnit.TabIndex = 10
        Me.tpgUnit.Text = "数量単位"
        '
        'dgvUnit
        '
        Me.dgvUnit.AllowUserToAddRows = False
        Me.dgvUnit.AllowUserToDeleteRows = False
        Me.dgvUnit.AllowUserToResizeRows = False
        Me.dgvUnit.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvUnit.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvUnit.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.dgvUnit.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvUnit.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_UNIT, Me.COL_EXAMPLE})
        Me.dgvUnit.Location = New System.Drawing.Point(5, 26)
        Me.dgvUnit.MultiSelect = False
        Me.dgvUnit.Name = "dgvUnit"
        Me.dgvUnit.RowHeadersVisible = False
        Me.dgvUnit.RowHeadersWidth = 20
        Me.dgvUnit.RowTemplate.Height = 21
        Me.dgvUnit.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUnit.Size = New System.Drawing.Size(562, 458)
        Me.dgvUnit.TabIndex = 2
        Me.dgvUnit.TabStop = False
        '
        'COL_UNIT
        '
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle16.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COL_UNIT.DefaultCellStyle = DataGridViewCellStyle16
        Me.COL_UNIT.HeaderText = "数量単位"
        Me.COL_UNIT.Name = "COL_UNIT"
        Me.COL_UNIT.ReadOnly = True
        Me.COL_UNIT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_UNIT.Width = 165
        '
        'COL_EXAMPLE
        '
        Me.COL_EXAMPLE.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle15.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COL_EXAMPLE.DefaultCellStyle = DataGridViewCellStyle15
        Me.COL_EXAMPLE.HeaderText = "本文中の表記"
        Me.COL_EXAMPLE.Name = "COL_EXAMPLE"
        Me.COL_EXAMPLE.ReadOnly = True
        Me.COL_EXAMPLE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chkIgnore1ChrUnit
        '
        Me.chkIgnore1ChrUnit.AutoSize = True
        Me.chkIgnore1ChrUnit.Location = New System.Drawing.Point(5, 5)
        Me.chkIgnore1ChrUnit.Name = "chkIgnore1ChrUnit"
        Me.chkIgnore1ChrUnit.Size = New System.Drawing.Size(179, 17)
        Me.chkIgnore1ChrUnit.TabIndex = 1
        Me.chkIgnore1ChrUnit.Text = "1文字の数量単位を無視する"
        Me.chkIgnore1ChrUnit.UseVisualStyleBackColor = True
        '
        'tpgWordList
        '
        Me.tpgWordList.Controls.Add(Me.lblMsg_Words)
        Me.tpgWordList.Controls.Add(Me.dgvWordsSpec)
        Me.tpgWordList.Controls.Add(Me.chkHilight)
        Me.tpgWordList.Controls.Add(Me.pnlHilightMaxCnt)
        Me.tpgWordList.Controls.Add(Me.Label13)
        Me.tpgWordList.Controls.Add(Me.cboSort_WordsSpec)
        Me.tpgWordList.Controls.Add(Me.cboCondition)
        Me.tpgWordList.Controls.Add(Me.Label12)
        Me.tpgWordList.Location = New System.Drawing.Point(4, 23)
        Me.tpgWordList.Name = "tpgWordList"
        Me.tpgWordList.Size = New System.Drawing.Size(569, 488)
        Me.tpgWordList.TabIndex = 11
        Me.tpgWordList.Text = "全語句"
        '
        'lblMsg_Words
        '
        Me.lblMsg_Words.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblMsg_Words.AutoSize = True
        Me.lblMsg_Words.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMsg_Words.Location = New System.Drawing.Point(128, 234)
        Me.lblMsg_Words.Name = "lblMsg_Words"
        Me.lblMsg_Words.Size = New System.Drawing.Size(294, 15)
        Me.lblMsg_Words.TabIndex = 15
        Me.lblMsg_Words.Text = "抽出対象の数量単位が登録されていません。"
        Me.lblMsg_Words.Visible = False
        '
        'dgvWordsSpec
        '
        Me.dgvWordsSpec.AllowUserToAddRows = False
        Me.dgvWordsSpec.AllowUserToDeleteRows = False
        Me.dgvWordsSpec.AllowUserToResizeRows = False
        Me.dgvWordsSpec.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvWordsSpec.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle17.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvWordsSpec.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle17
        Me.dgvWordsSpec.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvWordsSpec.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_WORD_SPEC, Me.COL_COUNT_WORD_SPEC})
        Me.dgvWordsSpec.Location = New System.Drawing.Point(5, 55)
        Me.dgvWordsSpec.MultiSelect = False
        Me.dgvWordsSpec.Name = "dgvWordsSpec"
        Me.dgvWordsSpec.RowHeadersVisible = False
        Me.dgvWordsSpec.RowHeadersWidth = 20
        Me.dgvWordsSpec.RowTemplate.Height = 21
        Me.dgvWordsSpec.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvWordsSpec.Size = New System.Drawing.Size(561, 428)
        Me.dgvWordsSpec.TabIndex = 12
        Me.dgvWordsSpec.TabStop = False
        '
        'COL_WORD_SPEC
        '
        Me.COL_WORD_SPEC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle3.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COL_WORD_SPEC.DefaultCellStyle = DataGridViewCellStyle3
        Me.COL_WORD_SPEC.HeaderText = "対象内の語句"
        Me.COL_WORD_SPEC.Name = "COL_WORD_SPEC"
        Me.COL_WORD_SPEC.ReadOnly = True
        Me.COL_WORD_SPEC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_WORD_SPEC.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'COL_COUNT_WORD_SPEC
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle6.NullValue = Nothing
        Me.COL_COUNT_WORD_SPEC.DefaultCellStyle = DataGridViewCellStyle6
        Me.COL_COUNT_WORD_SPEC.HeaderText = "出現回数"
        Me.COL_COUNT_WORD_SPEC.Name = "COL_COUNT_WORD_SPEC"
        Me.COL_COUNT_WORD_SPEC.ReadOnly = True
        Me.COL_COUNT_WORD_SPEC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_COUNT_WORD_SPEC.ToolTipText = "クリックすると符号順にソートを行います。"
        Me.COL_COUNT_WORD_SPEC.Width = 120
        '
        'chkHilight
        '
        Me.chkHilight.AutoSize = True
        Me.chkHilight.Checked = True
        Me.chkHilight.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHilight.Location = New System.Drawing.Point(13, 32)
        Me.chkHilight.Name = "chkHilight"
        Me.chkHilight.Size = New System.Drawing.Size(182, 17)
        Me.chkHilight.TabIndex = 8
        Me.chkHilight.Text = "少数語句をハイライト表示する"
        Me.chkHilight.UseVisualStyleBackColor = True
        '
        'pnlHilightMaxCnt
        '
        Me.pnlHilightMaxCnt.Controls.Add(Me.lblHilightMaxCnt)
        Me.pnlHilightMaxCnt.Controls.Add(Me.lblHilightMaxCnt_Num)
        Me.pnlHilightMaxCnt.Controls.Add(Me.numHilightMaxCnt)
        Me.pnlHilightMaxCnt.Location = New System.Drawing.Point(195, 28)
        Me.pnlHilightMaxCnt.Name = "pnlHilightMaxCnt"
        Me.pnlHilightMaxCnt.Size = New System.Drawing.Size(156, 23)
        Me.pnlHilightMaxCnt.TabIndex = 9
        '
        'lblHilightMaxCnt
        '
        Me.lblHilightMaxCnt.AutoSize = True
        Me.lblHilightMaxCnt.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblHilightMaxCnt.Location = New System.Drawing.Point(4, 5)
        Me.lblHilightMaxCnt.Name = "lblHilightMaxCnt"
        Me.lblHilightMaxCnt.Size = New System.Drawing.Size(59, 13)
        Me.lblHilightMaxCnt.TabIndex = 4
        Me.lblHilightMaxCnt.Text = "出現回数"
        '
        'lblHilightMaxCnt_Num
        '
        Me.lblHilightMaxCnt_Num.AutoSize = True
        Me.lblHilightMaxCnt_Num.Location = New System.Drawing.Point(107, 5)
        Me.lblHilightMaxCnt_Num.Name = "lblHilightMaxCnt_Num"
        Me.lblHilightMaxCnt_Num.Size = New System.Drawing.Size(46, 13)
        Me.lblHilightMaxCnt_Num.TabIndex = 6
        Me.lblHilightMaxCnt_Num.Text = "回以下"
        '
        'numHilightMaxCnt
        '
        Me.numHilightMaxCnt.Location = New System.Drawing.Point(64, 2)
        Me.numHilightMaxCnt.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numHilightMaxCnt.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numHilightMaxCnt.Name = "numHilightMaxCnt"
        Me.numHilightMaxCnt.Size = New System.Drawing.Size(40, 20)
        Me.numHilightMaxCnt.TabIndex = 5
        Me.numHilightMaxCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numHilightMaxCnt.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(397, 33)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(53, 13)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "表示順："
        '
        'cboSort_WordsSpec
        '
        Me.cboSort_WordsSpec.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSort_WordsSpec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSort_WordsSpec.FormattingEnabled = True
        Me.cboSort_WordsSpec.Location = New System.Drawing.Point(452, 29)
        Me.cboSort_WordsSpec.Name = "cboSort_WordsSpec"
        Me.cboSort_WordsSpec.Size = New System.Drawing.Size(94, 21)
        Me.cboSort_WordsSpec.TabIndex = 11
        '
        'cboCondition
        '
        Me.cboCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCondition.FormattingEnabled = True
        Me.cboCondition.Location = New System.Drawing.Point(78, 5)
        Me.cboCondition.Name = "cboCondition"
        Me.cboCondition.Size = New System.Drawing.Size(112, 21)
        Me.cboCondition.TabIndex = 7
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label12.Location = New System.Drawing.Point(10, 9)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(66, 13)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "抽出条件："
        '
        'cmdSetUp
        '
        Me.cmdSetUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSetUp.Location = New System.Drawing.Point(3, 519)
        Me.cmdSetUp.Name = "cmdSetUp"
        Me.cmdSetUp.Size = New System.Drawing.Size(109, 23)
        Me.cmdSetUp.TabIndex = 51
        Me.cmdSetUp.Text = "抽出語句の設定"
        '
        'cmdExportListCSV
        '
        Me.cmdExportListCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExportListCSV.Location = New System.Drawing.Point(283, 519)
        Me.cmdExportListCSV.Name = "cmdExportListCSV"
        Me.cmdExportListCSV.Size = New System.Drawing.Size(147, 23)
        Me.cmdExportListCSV.TabIndex = 53
        Me.cmdExportListCSV.Text = "表示リストのCSV出力"
        Me.cmdExportListCSV.Visible = False
        '
        'cmnUnit
        '
        Me.cmnUnit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiShowUnit})
        Me.cmnUnit.Name = "cmsMenu"
        Me.cmnUnit.Size = New System.Drawing.Size(166, 48)
        '
        'cmiShowUnit
        '
        Me.cmiShowUnit.Name = "cmiShowUnit"
        Me.cmiShowUnit.Size = New System.Drawing.Size(165, 22)
        Me.cmiShowUnit.Text = "単位の箇所を表示"
        '
        'cmnWords
        '
        Me.cmnWords.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiShowExact, Me.cmiShowPartial})
        Me.cmnWords.Name = "cmsMenu"
        Me.cmnWords.Size = New System.Drawing.Size(238, 48)
        '
        'cmiShowExact
        '
        Me.cmiShowExact.Name = "cmiShowExact"
        Me.cmiShowExact.Size = New System.Drawing.Size(237, 22)
        Me.cmiShowExact.Text = "語句の箇所を表示（完全一致）"
        '
        'cmiShowPartial
        '
        Me.cmiShowPartial.Name = "cmiShowPartial"
        Me.cmiShowPartial.Size = New System.Drawing.Size(237, 22)
        Me.cmiShowPartial.Text = "語句の箇所を表示（中間一致）"
        '
        'cmnFluctuation
        '
        Me.cmnFluctuation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiShowExact_Fluct})
        Me.cmnFluctuation.Name = "cmsMenu"
        Me.cmnFluctuation.Size = New System.Drawing.Size(166, 26)
        '
        'cmiShowExact_Fluct
        '
        Me.cmiShowExact_Fluct.Name = "cmiShowExact_Fluct"
        Me.cmiShowExact_Fluct.Size = New System.Drawing.Size(165, 22)
        Me.cmiShowExact_Fluct.Text = "語句の箇所を表示"
        '
        'cmnRepeat
        '
        Me.cmnRepeat.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiShowRepeat})
        Me.cmnRepeat.Name = "cmsMenu"
        Me.cmnRepeat.Size = New System.Drawing.Size(190, 26)
        '
        'cmiShowRepeat
        '
        Me.cmiShowRepeat.Name = "cmiShowRepeat"
        Me.cmiShowRepeat.Size = New System.Drawing.Size(189, 22)
        Me.cmiShowRepeat.Text = "連続文字の箇所を表示"
        '
        'txtDmy
        '
        Me.txtDmy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtDmy.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.txtDmy.Location = New System.Drawing.Point(235, 556)
        Me.txtDmy.Name = "txtDmy"
        Me.txtDmy.Size = New System.Drawing.Size(19, 20)
        Me.txtDmy.TabIndex = 55
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridViewTextBoxColumn1.HeaderText = "請求項"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewTextBoxColumn2.HeaderText = "警告メッセージ"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.HeaderText = "キーワード"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Visible = False
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "請求項内の語句"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Visible = False
        Me.DataGridViewTextBoxColumn4.Width = 370
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.NullValue = Nothing
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridViewTextBoxColumn5.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.NullValue = Nothing
        Me.DataGridViewTextBoxColumn6.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridViewTextBoxColumn6.HeaderText = "請求項内の数量"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Visible = False
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.NullValue = Nothing
        Me.DataGridViewTextBoxColumn7.DefaultCellStyle = DataGridViewCellStyle9
        Me.DataGridViewTextBoxColumn7.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Visible = False
        '
        'DataGridViewTextBoxColumn8
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.NullValue = Nothing
        Me.DataGridViewTextBoxColumn8.DefaultCellStyle = DataGridViewCellStyle10
        Me.DataGridViewTextBoxColumn8.HeaderText = "請求項内の化学記号"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn8.Visible = False
        Me.DataGridViewTextBoxColumn8.Width = 370
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle24.NullValue = Nothing
        Me.DataGridViewTextBoxColumn9.DefaultCellStyle = DataGridViewCellStyle24
        Me.DataGridViewTextBoxColumn9.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle25.NullValue = Nothing
        Me.DataGridViewTextBoxColumn10.DefaultCellStyle = DataGridViewCellStyle25
        Me.DataGridViewTextBoxColumn10.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn10.Visible = False
        '
        'DataGridViewTextBoxColumn11
        '
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle26.NullValue = Nothing
        Me.DataGridViewTextBoxColumn11.DefaultCellStyle = DataGridViewCellStyle26
        Me.DataGridViewTextBoxColumn11.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn11.ToolTipText = "クリックすると符号順にソートを行います。"
        Me.DataGridViewTextBoxColumn11.Visible = False
        Me.DataGridViewTextBoxColumn11.Width = 70
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle27.NullValue = Nothing
        Me.DataGridViewTextBoxColumn12.DefaultCellStyle = DataGridViewCellStyle27
        Me.DataGridViewTextBoxColumn12.HeaderText = "請求項内の化学記号"
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.ReadOnly = True
        Me.DataGridViewTextBoxColumn12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn12.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle28.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle28.NullValue = Nothing
        Me.DataGridViewTextBoxColumn13.DefaultCellStyle = DataGridViewCellStyle28
        Me.DataGridViewTextBoxColumn13.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.ReadOnly = True
        Me.DataGridViewTextBoxColumn13.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn13.ToolTipText = "クリックすると名称順にソートを行います。"
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle29.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle29.NullValue = Nothing
        Me.DataGridViewTextBoxColumn14.DefaultCellStyle = DataGridViewCellStyle29
        Me.DataGridViewTextBoxColumn14.HeaderText = "対象内" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出現回数"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.HeaderText = "符号"
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        Me.DataGridViewTextBoxColumn15.ReadOnly = True
        Me.DataGridViewTextBoxColumn15.ToolTipText = "クリックすると符号順にソートを行います。"
        Me.DataGridViewTextBoxColumn15.Width = 120
        '
        'DataGridViewTextBoxColumn16
        '
        Me.DataGridViewTextBoxColumn16.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn16.HeaderText = "名称"
        Me.DataGridViewTextBoxColumn16.Name = "DataGridViewTextBoxColumn16"
        Me.DataGridViewTextBoxColumn16.ReadOnly = True
        Me.DataGridViewTextBoxColumn16.ToolTipText = "クリックすると名称順にソートを行います。"
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle30.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle30.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataGridViewTextBoxColumn17.DefaultCellStyle = DataGridViewCellStyle30
        Me.DataGridViewTextBoxColumn17.HeaderText = "名称"
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.ReadOnly = True
        Me.DataGridViewTextBoxColumn17.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn17.ToolTipText = "クリックすると名称順にソートを行います。"
        Me.DataGridViewTextBoxColumn17.Visible = False
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle31.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataGridViewTextBoxColumn18.DefaultCellStyle = DataGridViewCellStyle31
        Me.DataGridViewTextBoxColumn18.HeaderText = "対象語句"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn18.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle20.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle20.NullValue = Nothing
        Me.DataGridViewTextBoxColumn19.DefaultCellStyle = DataGridViewCellStyle20
        Me.DataGridViewTextBoxColumn19.HeaderText = "類似語句"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        Me.DataGridViewTextBoxColumn19.ReadOnly = True
        Me.DataGridViewTextBoxColumn19.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn19.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'DataGridViewTextBoxColumn20
        '
        Me.DataGridViewTextBoxColumn20.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle21.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataGridViewTextBoxColumn20.DefaultCellStyle = DataGridViewCellStyle21
        Me.DataGridViewTextBoxColumn20.HeaderText = "連続文字"
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        Me.DataGridViewTextBoxColumn20.ReadOnly = True
        Me.DataGridViewTextBoxColumn20.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn20.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'DataGridViewTextBoxColumn21
        '
        Me.DataGridViewTextBoxColumn21.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle23.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataGridViewTextBoxColumn21.DefaultCellStyle = DataGridViewCellStyle23
        Me.DataGridViewTextBoxColumn21.HeaderText = "数量単位"
        Me.DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        Me.DataGridViewTextBoxColumn21.ReadOnly = True
        Me.DataGridViewTextBoxColumn21.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn22
        '
        Me.DataGridViewTextBoxColumn22.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle18.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataGridViewTextBoxColumn22.DefaultCellStyle = DataGridViewCellStyle18
        Me.DataGridViewTextBoxColumn22.HeaderText = "本文中の表記"
        Me.DataGridViewTextBoxColumn22.Name = "DataGridViewTextBoxColumn22"
        Me.DataGridViewTextBoxColumn22.ReadOnly = True
        Me.DataGridViewTextBoxColumn22.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn22.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'DataGridViewTextBoxColumn23
        '
        Me.DataGridViewTextBoxColumn23.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle22.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataGridViewTextBoxColumn23.DefaultCellStyle = DataGridViewCellStyle22
        Me.DataGridViewTextBoxColumn23.HeaderText = "対象内の語句"
        Me.DataGridViewTextBoxColumn23.Name = "DataGridViewTextBoxColumn23"
        Me.DataGridViewTextBoxColumn23.ReadOnly = True
        Me.DataGridViewTextBoxColumn23.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn23.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'DataGridViewTextBoxColumn24
        '
        Me.DataGridViewTextBoxColumn24.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle19.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle19.NullValue = Nothing
        Me.DataGridViewTextBoxColumn24.DefaultCellStyle = DataGridViewCellStyle19
        Me.DataGridViewTextBoxColumn24.HeaderText = "出現回数"
        Me.DataGridViewTextBoxColumn24.Name = "DataGridViewTextBoxColumn24"
        Me.DataGridViewTextBoxColumn24.ReadOnly = True
        Me.DataGridViewTextBoxColumn24.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn24.ToolTipText = "クリックすると符号順にソートを行います。"
        '
        'pnlPrevNext
        '
        Me.pnlPrevNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlPrevNext.Controls.Add(Me.cmdPrev)
        Me.pnlPrevNext.Controls.Add(Me.cmdNext)
        Me.pnlPrevNext.Location = New System.Drawing.Point(119, 518)
        Me.pnlPrevNext.Name = "pnlPrevNext"
        Me.pnlPrevNext.Size = New System.Drawing.Size(105, 29)
        Me.pnlPrevNext.TabIndex = 52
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
        'dlgCheckDocWordsS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(584, 553)
        Me.Controls.Add(Me.pnlPrevNext)
        Me.Controls.Add(Me.txtDmy)
        Me.Controls.Add(Me.cmdExportListCSV)
        Me.Controls.Add(Me.cmdSetUp)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.tabCheckClaim)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 500)
        Me.Name = "dlgCheckDocWordsS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "チェック結果"
        Me.tabCheckClaim.ResumeLayout(False)
        Me.tpgFluctuation.ResumeLayout(False)
        Me.tpgFluctuation.PerformLayout()
        CType(Me.dgvFluctuation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlUnmatchPart.ResumeLayout(False)
        Me.pnlUnmatchPart.PerformLayout()
        Me.pnlOnlyKanjiKatakana.ResumeLayout(False)
        Me.pnlOnlyKanjiKatakana.PerformLayout()
        Me.pnlLengthDiff.ResumeLayout(False)
        Me.pnlLengthDiff.PerformLayout()
        CType(Me.numFilterLengthDiff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilterMinLength.ResumeLayout(False)
        Me.pnlFilterMinLength.PerformLayout()
        CType(Me.numFilterMinLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilterMaxUnmatch.ResumeLayout(False)
        Me.pnlFilterMaxUnmatch.PerformLayout()
        CType(Me.numFilterMaxUnmatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgKanjiRepeat.ResumeLayout(False)
        Me.tpgKanjiRepeat.PerformLayout()
        CType(Me.dgvKanjiRepeat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgUnit.ResumeLayout(False)
        Me.tpgUnit.PerformLayout()
        CType(Me.dgvUnit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgWordList.ResumeLayout(False)
        Me.tpgWordList.PerformLayout()
        CType(Me.dgvWordsSpec, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHilightMaxCnt.ResumeLayout(False)
        Me.pnlHilightMaxCnt.PerformLayout()
        CType(Me.numHilightMaxCnt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmnUnit.ResumeLayout(False)
        Me.cmnWords.ResumeLayout(False)
        Me.cmnFluctuation.ResumeLayout(False)
        Me.cmnRepeat.ResumeLayout(False)
        Me.pnlPrevNext.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgWordsW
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgWordsW))
        Me.lblWords = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiCut = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmiCopy = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.cmiPaste = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSelectAll = New SuppWriter.PatStoryCommon.ExToolStripMenuItem()
        Me.txtWords = New System.Windows.Forms.TextBox()
        Me.cmdPasteUnMatchWords = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmn.SuspendLayout
        Me.Panel1.SuspendLayout
        Me.SuspendLayout
        '
        'lblWords
        '
        Me.lblWords.AutoSize = true
        Me.lblWords.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.lblWords.Location = New System.Drawing.Point(7, 8)
        Me.lblWords.Name = "lblWords"
        Me.lblWords.Size = New System.Drawing.Size(266, 26)
        Me.lblWords.TabIndex = 72
        Me.lblWords.Text = "{0}"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"（スペースまたは改行で区切っ"& _ 
            "て入力してください。）"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(300, 157)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "キャンセル"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(224, 157)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmn
        '
        Me.cmn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiCut, Me.cmiCopy, Me.cmiPaste, Me.ToolStripSeparator11, Me.cmiSelectAll})
        Me.cmn.Name = "cmsMenu"
        Me.cmn.Size = New System.Drawing.Size(155, 98)
        '
        'cmiCut
        '
        Me.cmiCut.Name = "cmiCut"
        Me.cmiCut.Size = New System.Drawing.Size(154, 22)
        Me.cmiCut.Text = "切り取り(&T)"
        Me.cmiCut.Value = Nothing
        '
        'cmiCopy
        '
        Me.cmiCopy.Name = "cmiCopy"
        Me.cmiCopy.Size = New System.Drawing.Size(154, 22)
        Me.cmiCopy.Text = "コピー(&C)"
        Me.cmiCopy.Value = Nothing
        '
        'cmiPaste
        '
        Me.cmiPaste.Name = "cmiPaste"
        Me.cmiPaste.Size = New System.Drawing.Size(154, 22)
        Me.cmiPaste.Text = "貼り付け(&P)"
        Me.cmiPaste.Value = Nothing
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(151, 6)
        '
        'cmiSelectAll
        '
        Me.cmiSelectAll.Name = "cmiSelectAll"
        Me.cmiSelectAll.Size = New System.Drawing.Size(154, 22)
        Me.cmiSelectAll.Text = "すべて選択(&A)"
        Me.cmiSelectAll.Value = Nothing
        '
        'txtWords
        '
        Me.txtWords.ContextMenuStrip = Me.cmn
        Me.txtWords.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtWords.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.txtWords.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.txtWords.Location = New System.Drawing.Point(0, 0)
        Me.txtWords.Multiline = true
        Me.txtWords.Name = "txtWords"
        Me.txtWords.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtWords.Size = New System.Drawing.Size(361, 118)
        Me.txtWords.TabIndex = 1
        '
        'cmdPasteUnMatchWords
        '
        Me.cmdPasteUnMatchWords.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdPasteUnMatchWords.Location = New System.Drawing.Point(8, 157)
        Me.cmdPasteUnMatchWords.Name = "cmdPasteUnMatchWords"
        Me.cmdPasteUnMatchWords.Size = New System.Drawing.Size(191, 23)
        Me.cmdPasteUnMatchWords.TabIndex = 73
        Me.cmdPasteUnMatchWords.Text = "不一致の語句を上に貼り付け"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.txtWords)
        Me.Panel1.Location = New System.Drawing.Point(9, 37)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(361, 118)
        Me.Panel1.TabIndex = 1
        '
        'dlgWordsW
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(381, 189)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdPasteUnMatchWords)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblWords)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "dlgWordsW"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "{0}の入力"
        Me.cmn.ResumeLayout(false)
        Me.Panel1.ResumeLayout(false)
        Me.Panel1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents lblWords As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmn As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiCut As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiCopy As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiPaste As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiSelectAll As SuppWriter.PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents txtWords As System.Windows.Forms.TextBox
    Friend WithEvents cmdPasteUnMatchWords As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgEditSynonymEtcWords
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgEditSynonymEtcWords))
        Me.lblWords = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.txtWords = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmiCut = New PatStoryCommon.ExToolStripMenuItem()
        Me.cmiCopy = New PatStoryCommon.ExToolStripMenuItem()
        Me.cmiPaste = New PatStoryCommon.ExToolStripMenuItem()
        Me.cmiSelectAll = New PatStoryCommon.ExToolStripMenuItem()
        Me.cmn.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblWords
        '
        Me.lblWords.AutoSize = True
        Me.lblWords.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblWords.Location = New System.Drawing.Point(7, 3)
        Me.lblWords.Name = "lblWords"
        Me.lblWords.Size = New System.Drawing.Size(57, 13)
        Me.lblWords.TabIndex = 72
        Me.lblWords.Text = "{0}の入力"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(300, 204)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "キャンセル"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(224, 204)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmn
        '
        Me.cmn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiCut, Me.cmiCopy, Me.cmiPaste, Me.ToolStripSeparator11, Me.cmiSelectAll})
        Me.cmn.Name = "cmsMenu"
        Me.cmn.Size = New System.Drawing.Size(144, 98)
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(140, 6)
        '
        'txtWords
        '
        Me.txtWords.ContextMenuStrip = Me.cmn
        Me.txtWords.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtWords.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtWords.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.txtWords.Location = New System.Drawing.Point(0, 0)
        Me.txtWords.Multiline = True
        Me.txtWords.Name = "txtWords"
        Me.txtWords.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtWords.Size = New System.Drawing.Size(361, 160)
        Me.txtWords.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.txtWords)
        Me.Panel1.Location = New System.Drawing.Point(9, 42)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(361, 160)
        Me.Panel1.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(7, 22)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(266, 13)
        Me.lblMsg.TabIndex = 73
        Me.lblMsg.Text = "（スペースまたは改行で区切って入力してください。）"
        '
        'cmiCut
        '
        Me.cmiCut.Name = "cmiCut"
        Me.cmiCut.Size = New System.Drawing.Size(143, 22)
        Me.cmiCut.Text = "切り取り(&T)"
        Me.cmiCut.Value = Nothing
        '
        'cmiCopy
        '
        Me.cmiCopy.Name = "cmiCopy"
        Me.cmiCopy.Size = New System.Drawing.Size(143, 22)
        Me.cmiCopy.Text = "コピー(&C)"
        Me.cmiCopy.Value = Nothing
        '
        'cmiPaste
        '
        Me.cmiPaste.Name = "cmiPaste"
        Me.cmiPaste.Size = New System.Drawing.Size(143, 22)
        Me.cmiPaste.Text = "貼り付け(&P)"
        Me.cmiPaste.Value = Nothing
        '
        'cmiSelectAll
        '
        Me.cmiSelectAll.Name = "cmiSelectAll"
        Me.cmiSelectAll.Size = New System.Drawing.Size(143, 22)
        Me.cmiSelectAll.Text = "すべて選択(&A)"
        Me.cmiSelectAll.Value = Nothing
        '
        'dlgEditSynonymEtcWords
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(381, 234)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblWords)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgEditSynonymEtcWords"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "{0}の入力"
        Me.cmn.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWords As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmn As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiCut As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiCopy As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents cmiPaste As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiSelectAll As PatStoryCommon.ExToolStripMenuItem
    Friend WithEvents txtWords As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblMsg As System.Windows.Forms.Label
End Class

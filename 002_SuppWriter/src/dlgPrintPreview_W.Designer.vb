<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgPrintPreview_W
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgPrintPreview_W))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdRatio = New System.Windows.Forms.Button
        Me.ppc = New System.Windows.Forms.PrintPreviewControl
        Me.cmdSetUp = New System.Windows.Forms.Button
        Me.lblPage = New System.Windows.Forms.Label
        Me.numPage = New System.Windows.Forms.NumericUpDown
        Me.psd = New System.Windows.Forms.PageSetupDialog
        Me.ptd = New System.Windows.Forms.PrintDialog
        CType(Me.numPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(364, 2)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(84, 23)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "閉じる"
        '
        'tip
        '
        Me.tip.ShowAlways = True
        '
        'cmn
        '
        Me.cmn.Name = "cmsMenu"
        Me.cmn.Size = New System.Drawing.Size(61, 4)
        '
        'cmdPrint
        '
        Me.cmdPrint.Location = New System.Drawing.Point(2, 2)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(84, 23)
        Me.cmdPrint.TabIndex = 1
        Me.cmdPrint.Text = "印刷"
        '
        'cmdRatio
        '
        Me.cmdRatio.Location = New System.Drawing.Point(276, 2)
        Me.cmdRatio.Name = "cmdRatio"
        Me.cmdRatio.Size = New System.Drawing.Size(84, 23)
        Me.cmdRatio.TabIndex = 5
        Me.cmdRatio.Text = "表示倍率"
        '
        'ppc
        '
        Me.ppc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ppc.Location = New System.Drawing.Point(2, 27)
        Me.ppc.Name = "ppc"
        Me.ppc.Size = New System.Drawing.Size(708, 481)
        Me.ppc.TabIndex = 7
        Me.ppc.TabStop = False
        '
        'cmdSetUp
        '
        Me.cmdSetUp.Location = New System.Drawing.Point(86, 2)
        Me.cmdSetUp.Name = "cmdSetUp"
        Me.cmdSetUp.Size = New System.Drawing.Size(84, 23)
        Me.cmdSetUp.TabIndex = 2
        Me.cmdSetUp.Text = "ページ設定"
        '
        'lblPage
        '
        Me.lblPage.AutoSize = True
        Me.lblPage.Location = New System.Drawing.Point(176, 8)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(40, 13)
        Me.lblPage.TabIndex = 3
        Me.lblPage.Text = "ページ"
        '
        'numPage
        '
        Me.numPage.Location = New System.Drawing.Point(219, 5)
        Me.numPage.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numPage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPage.Name = "numPage"
        Me.numPage.Size = New System.Drawing.Size(54, 20)
        Me.numPage.TabIndex = 4
        Me.numPage.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'psd
        '
        Me.psd.EnableMetric = True
        '
        'ptd
        '
        Me.ptd.AllowPrintToFile = False
        '
        'dlgPrintPreview_W
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(711, 511)
        Me.Controls.Add(Me.numPage)
        Me.Controls.Add(Me.cmdSetUp)
        Me.Controls.Add(Me.lblPage)
        Me.Controls.Add(Me.ppc)
        Me.Controls.Add(Me.cmdRatio)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "dlgPrintPreview_W"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "印刷プレビュー"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.numPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents tip As System.Windows.Forms.ToolTip
    Friend WithEvents cmn As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdRatio As System.Windows.Forms.Button
    Friend WithEvents ppc As System.Windows.Forms.PrintPreviewControl
    Friend WithEvents cmdSetUp As System.Windows.Forms.Button
    Friend WithEvents lblPage As System.Windows.Forms.Label
    Friend WithEvents numPage As System.Windows.Forms.NumericUpDown
    Friend WithEvents psd As System.Windows.Forms.PageSetupDialog
    Friend WithEvents ptd As System.Windows.Forms.PrintDialog

End Class

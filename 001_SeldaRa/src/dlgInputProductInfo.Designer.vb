<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgInputProductInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgInputProductInfo))
        Me.cboProductID = New System.Windows.Forms.ComboBox()
        Me.txtPKey4 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPKey3 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPKey2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPKey1 = New System.Windows.Forms.TextBox()
        Me.lblPK = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblType = New System.Windows.Forms.Label()
        Me.lblInput = New System.Windows.Forms.Label()
        Me.pnlPK = New System.Windows.Forms.Panel()
        Me.pnlPK.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboProductID
        '
        Me.cboProductID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProductID.FormattingEnabled = True
        Me.cboProductID.Location = New System.Drawing.Point(103, 36)
        Me.cboProductID.Name = "cboProductID"
        Me.cboProductID.Size = New System.Drawing.Size(286, 25)
        Me.cboProductID.TabIndex = 2
        '
        'txtPKey4
        '
        Me.txtPKey4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPKey4.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPKey4.Location = New System.Drawing.Point(230, 4)
        Me.txtPKey4.MaxLength = 4
        Me.txtPKey4.Name = "txtPKey4"
        Me.txtPKey4.Size = New System.Drawing.Size(57, 24)
        Me.txtPKey4.TabIndex = 37
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(214, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 17)
        Me.Label4.TabIndex = 43
        Me.Label4.Text = "-"
        '
        'txtPKey3
        '
        Me.txtPKey3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPKey3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPKey3.Location = New System.Drawing.Point(155, 4)
        Me.txtPKey3.MaxLength = 4
        Me.txtPKey3.Name = "txtPKey3"
        Me.txtPKey3.Size = New System.Drawing.Size(57, 24)
        Me.txtPKey3.TabIndex = 36
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(138, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 17)
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "-"
        '
        'txtPKey2
        '
        Me.txtPKey2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPKey2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPKey2.Location = New System.Drawing.Point(79, 4)
        Me.txtPKey2.MaxLength = 4
        Me.txtPKey2.Name = "txtPKey2"
        Me.txtPKey2.Size = New System.Drawing.Size(57, 24)
        Me.txtPKey2.TabIndex = 35
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(62, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 17)
        Me.Label2.TabIndex = 41
        Me.Label2.Text = "-"
        '
        'txtPKey1
        '
        Me.txtPKey1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPKey1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPKey1.Location = New System.Drawing.Point(3, 4)
        Me.txtPKey1.MaxLength = 4
        Me.txtPKey1.Name = "txtPKey1"
        Me.txtPKey1.Size = New System.Drawing.Size(57, 24)
        Me.txtPKey1.TabIndex = 34
        '
        'lblPK
        '
        Me.lblPK.AutoSize = True
        Me.lblPK.Location = New System.Drawing.Point(14, 68)
        Me.lblPK.Name = "lblPK"
        Me.lblPK.Size = New System.Drawing.Size(89, 17)
        Me.lblPK.TabIndex = 3
        Me.lblPK.Text = "プロダクトキー："
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(299, 97)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 26)
        Me.cmdCancel.TabIndex = 39
        Me.cmdCancel.Text = "キャンセル"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(199, 97)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 26)
        Me.cmdOK.TabIndex = 38
        Me.cmdOK.Text = "OK"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(15, 40)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(75, 17)
        Me.lblType.TabIndex = 1
        Me.lblType.Text = "機能タイプ："
        '
        'lblInput
        '
        Me.lblInput.AutoSize = True
        Me.lblInput.Location = New System.Drawing.Point(14, 10)
        Me.lblInput.Name = "lblInput"
        Me.lblInput.Size = New System.Drawing.Size(184, 17)
        Me.lblInput.TabIndex = 0
        Me.lblInput.Text = "ライセンス情報を入力してください。"
        '
        'pnlPK
        '
        Me.pnlPK.Controls.Add(Me.txtPKey2)
        Me.pnlPK.Controls.Add(Me.txtPKey1)
        Me.pnlPK.Controls.Add(Me.Label2)
        Me.pnlPK.Controls.Add(Me.txtPKey4)
        Me.pnlPK.Controls.Add(Me.Label3)
        Me.pnlPK.Controls.Add(Me.Label4)
        Me.pnlPK.Controls.Add(Me.txtPKey3)
        Me.pnlPK.Location = New System.Drawing.Point(101, 62)
        Me.pnlPK.Name = "pnlPK"
        Me.pnlPK.Size = New System.Drawing.Size(291, 30)
        Me.pnlPK.TabIndex = 4
        '
        'dlgInputProductInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(402, 130)
        Me.Controls.Add(Me.pnlPK)
        Me.Controls.Add(Me.lblInput)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.lblPK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cboProductID)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "dlgInputProductInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ライセンス情報の入力"
        Me.pnlPK.ResumeLayout(False)
        Me.pnlPK.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cboProductID As System.Windows.Forms.ComboBox
    Friend WithEvents txtPKey4 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPKey3 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPKey2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPKey1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPK As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblInput As System.Windows.Forms.Label
    Friend WithEvents pnlPK As System.Windows.Forms.Panel
End Class

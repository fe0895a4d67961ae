Partial Class rbnSpw
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    ''' <summary>必要なデザイナー変数です。</summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows.Forms クラス コンポーネント デザイナーのサポートに必要です。
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'この呼び出しは、Windows.Forms フォーム デザイナに必要です。
        InitializeComponent()

    End Sub

    'コンポーネントで dispose をオーバーライドし、コンポーネント一覧をクリーンアップします。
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

    'Windows フォーム デザイナで必要です。
    'コンポーネント デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rbnSpw))
        Me.Tab1 = Me.Factory.CreateRibbonTab()
        Me.tabSpw = Me.Factory.CreateRibbonTab()
        Me.grpEdit = Me.Factory.CreateRibbonGroup()
        Me.mnuContractTmp = Me.Factory.CreateRibbonMenu()
        Me.cmdSearchContract = Me.Factory.CreateRibbonButton()
        Me.Separator1 = Me.Factory.CreateRibbonSeparator()
        Me.cmdContractTmp_sy = Me.Factory.CreateRibbonButton()
        Me.cmdContractTmp_ti = Me.Factory.CreateRibbonButton()
        Me.cmdContractTmp_ch = Me.Factory.CreateRibbonButton()
        Me.cmdContractTmp_ro = Me.Factory.CreateRibbonButton()
        Me.cmdContractTmp_ki = Me.Factory.CreateRibbonButton()
        Me.mnuContractTmp_Other = Me.Factory.CreateRibbonMenu()
        Me.cmdContractTmp_ji = Me.Factory.CreateRibbonButton()
        Me.cmdContractTmp_da = Me.Factory.CreateRibbonButton()
        Me.cmdSupportInput = Me.Factory.CreateRibbonButton()
        Me.grpCheck = Me.Factory.CreateRibbonGroup()
        Me.cmdCheckDocWords = Me.Factory.CreateRibbonButton()
        Me.mnuCheckSpecifiedWords = Me.Factory.CreateRibbonMenu()
        Me.cmdCheckSynonym = Me.Factory.CreateRibbonButton()
        Me.cmdCheckAntonym = Me.Factory.CreateRibbonButton()
        Me.cmdSynonymEtcSetup = Me.Factory.CreateRibbonButton()
        Me.grpOther = Me.Factory.CreateRibbonGroup()
        Me.cmdConfigSampleWord = Me.Factory.CreateRibbonButton()
        Me.grpInfo = Me.Factory.CreateRibbonGroup()
        Me.cmdShowManual = Me.Factory.CreateRibbonButton()
        Me.cmdAbout = Me.Factory.CreateRibbonButton()
        Me.Tab1.SuspendLayout()
        Me.tabSpw.SuspendLayout()
        Me.grpEdit.SuspendLayout()
        Me.grpCheck.SuspendLayout()
        Me.grpOther.SuspendLayout()
        Me.grpInfo.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'tabSpw
        '
        Me.tabSpw.Groups.Add(Me.grpEdit)
        Me.tabSpw.Groups.Add(Me.grpCheck)
        Me.tabSpw.Groups.Add(Me.grpOther)
        Me.tabSpw.Groups.Add(Me.grpInfo)
        Me.tabSpw.Label = "私文書"
        Me.tabSpw.Name = "tabSpw"
        Me.tabSpw.Position = Me.Factory.RibbonPosition.BeforeOfficeId("TabAddIns")
        '
        'grpEdit
        '
        Me.grpEdit.Items.Add(Me.mnuContractTmp)
        Me.grpEdit.Items.Add(Me.cmdSupportInput)
        Me.grpEdit.Label = "作成支援"
        Me.grpEdit.Name = "grpEdit"
        '
        'mnuContractTmp
        '
        Me.mnuContractTmp.Items.Add(Me.cmdSearchContract)
        Me.mnuContractTmp.Items.Add(Me.Separator1)
        Me.mnuContractTmp.Items.Add(Me.cmdContractTmp_sy)
        Me.mnuContractTmp.Items.Add(Me.cmdContractTmp_ti)
        Me.mnuContractTmp.Items.Add(Me.cmdContractTmp_ch)
        Me.mnuContractTmp.Items.Add(Me.cmdContractTmp_ro)
        Me.mnuContractTmp.Items.Add(Me.cmdContractTmp_ki)
        Me.mnuContractTmp.Items.Add(Me.mnuContractTmp_Other)
        Me.mnuContractTmp.Label = "ひな型"
        Me.mnuContractTmp.Name = "mnuContractTmp"
        '
        'cmdSearchContract
        '
        Me.cmdSearchContract.Image = CType(resources.GetObject("cmdSearchContract.Image"), System.Drawing.Image)
        Me.cmdSearchContract.Label = "ひな型検索"
        Me.cmdSearchContract.Name = "cmdSearchContract"
        Me.cmdSearchContract.ShowImage = True
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'cmdContractTmp_sy
        '
        Me.cmdContractTmp_sy.Label = "商取引"
        Me.cmdContractTmp_sy.Name = "cmdContractTmp_sy"
        Me.cmdContractTmp_sy.ShowImage = True
        Me.cmdContractTmp_sy.Tag = "sy"
        '
        'cmdContractTmp_ti
        '
        Me.cmdContractTmp_ti.Label = "知的財産"
        Me.cmdContractTmp_ti.Name = "cmdContractTmp_ti"
        Me.cmdContractTmp_ti.ShowImage = True
        Me.cmdContractTmp_ti.Tag = "ti"
        '
        'cmdContractTmp_ch
        '
        Me.cmdContractTmp_ch.Label = "賃貸借"
        Me.cmdContractTmp_ch.Name = "cmdContractTmp_ch"
        Me.cmdContractTmp_ch.ShowImage = True
        Me.cmdContractTmp_ch.Tag = "ch"
        '
        'cmdContractTmp_ro
        '
        Me.cmdContractTmp_ro.Label = "労務"
        Me.cmdContractTmp_ro.Name = "cmdContractTmp_ro"
        Me.cmdContractTmp_ro.ShowImage = True
        Me.cmdContractTmp_ro.Tag = "ro"
        '
        'cmdContractTmp_ki
        '
        Me.cmdContractTmp_ki.Label = "金銭貸借"
        Me.cmdContractTmp_ki.Name = "cmdContractTmp_ki"
        Me.cmdContractTmp_ki.ShowImage = True
        Me.cmdContractTmp_ki.Tag = "ki"
        '
        'mnuContractTmp_Other
        '
        Me.mnuContractTmp_Other.Items.Add(Me.cmdContractTmp_ji)
        Me.mnuContractTmp_Other.Items.Add(Me.cmdContractTmp_da)
        Me.mnuContractTmp_Other.Label = "その他"
        Me.mnuContractTmp_Other.Name = "mnuContractTmp_Other"
        Me.mnuContractTmp_Other.ShowImage = True
        '
        'cmdContractTmp_ji
        '
        Me.cmdContractTmp_ji.Label = "示談"
        Me.cmdContractTmp_ji.Name = "cmdContractTmp_ji"
        Me.cmdContractTmp_ji.ShowImage = True
        Me.cmdContractTmp_ji.Tag = "ji"
        '
        'cmdContractTmp_da
        '
        Me.cmdContractTmp_da.Label = "男女問題"
        Me.cmdContractTmp_da.Name = "cmdContractTmp_da"
        Me.cmdContractTmp_da.ShowImage = True
        Me.cmdContractTmp_da.Tag = "da"
        '
        'cmdSupportInput
        '
        Me.cmdSupportInput.Label = "入力支援"
        Me.cmdSupportInput.Name = "cmdSupportInput"
        '
        'grpCheck
        '
        Me.grpCheck.Items.Add(Me.cmdCheckDocWords)
        Me.grpCheck.Items.Add(Me.mnuCheckSpecifiedWords)
        Me.grpCheck.Label = "チェック"
        Me.grpCheck.Name = "grpCheck"
        '
        'cmdCheckDocWords
        '
        Me.cmdCheckDocWords.Label = "全語句チェック"
        Me.cmdCheckDocWords.Name = "cmdCheckDocWords"
        '
        'mnuCheckSpecifiedWords
        '
        Me.mnuCheckSpecifiedWords.Items.Add(Me.cmdCheckSynonym)
        Me.mnuCheckSpecifiedWords.Items.Add(Me.cmdCheckAntonym)
        Me.mnuCheckSpecifiedWords.Items.Add(Me.cmdSynonymEtcSetup)
        Me.mnuCheckSpecifiedWords.Label = "指定語句"
        Me.mnuCheckSpecifiedWords.Name = "mnuCheckSpecifiedWords"
        '
        'cmdCheckSynonym
        '
        Me.cmdCheckSynonym.Label = "表記ゆらぎ"
        Me.cmdCheckSynonym.Name = "cmdCheckSynonym"
        Me.cmdCheckSynonym.ShowImage = True
        '
        'cmdCheckAntonym
        '
        Me.cmdCheckAntonym.Label = "対義語"
        Me.cmdCheckAntonym.Name = "cmdCheckAntonym"
        Me.cmdCheckAntonym.ShowImage = True
        '
        'cmdSynonymEtcSetup
        '
        Me.cmdSynonymEtcSetup.Image = My.Resources.Resources.setup_navy
        Me.cmdSynonymEtcSetup.Label = "指定語句設定"
        Me.cmdSynonymEtcSetup.Name = "cmdSynonymEtcSetup"
        Me.cmdSynonymEtcSetup.ShowImage = True
        '
        'grpOther
        '
        Me.grpOther.Items.Add(Me.cmdConfigSampleWord)
        Me.grpOther.Label = "その他"
        Me.grpOther.Name = "grpOther"
        '
        'cmdConfigSampleWord
        '
        Me.cmdConfigSampleWord.Image = My.Resources.Resources.setup_navy
        Me.cmdConfigSampleWord.Label = "抽出語句"
        Me.cmdConfigSampleWord.Name = "cmdConfigSampleWord"
        Me.cmdConfigSampleWord.ShowImage = True
        '
        'grpInfo
        '
        Me.grpInfo.Items.Add(Me.cmdShowManual)
        Me.grpInfo.Items.Add(Me.cmdAbout)
        Me.grpInfo.Label = "情報"
        Me.grpInfo.Name = "grpInfo"
        '
        'cmdShowManual
        '
        Me.cmdShowManual.Label = "かんたん取説"
        Me.cmdShowManual.Name = "cmdShowManual"
        '
        'cmdAbout
        '
        Me.cmdAbout.Label = "バージョン情報"
        Me.cmdAbout.Name = "cmdAbout"
        '
        'rbnSpw
        '
        Me.Name = "rbnSpw"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.Tab1)
        Me.Tabs.Add(Me.tabSpw)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.tabSpw.ResumeLayout(False)
        Me.tabSpw.PerformLayout()
        Me.grpEdit.ResumeLayout(False)
        Me.grpEdit.PerformLayout()
        Me.grpCheck.ResumeLayout(False)
        Me.grpCheck.PerformLayout()
        Me.grpOther.ResumeLayout(False)
        Me.grpOther.PerformLayout()
        Me.grpInfo.ResumeLayout(False)
        Me.grpInfo.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents tabSpw As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents grpEdit As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents cmdSupportInput As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents grpCheck As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents cmdCheckDocWords As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents mnuCheckSpecifiedWords As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents cmdCheckSynonym As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdCheckAntonym As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents grpInfo As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents cmdAbout As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents mnuContractTmp As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents cmdContractTmp_ro As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdContractTmp_ch As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdContractTmp_ki As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdContractTmp_sy As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdContractTmp_ti As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents mnuContractTmp_Other As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents cmdContractTmp_ji As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdContractTmp_da As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents grpOther As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents cmdConfigSampleWord As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdSynonymEtcSetup As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdShowManual As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cmdSearchContract As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
End Class

Friend Class dlgAbout

#Region "定数"
    Private Const LIMIT_NAME_TRIAL = "試用期限" '試用期限項目名
    Private Const LIMIT_NAME_YEARLY = "有効期限" '有効期限項目名
    Private Const DATE_FORMAT_FORM = "yyyy年M月d日"
#End Region

#Region "変数"
    Private m_addIn As DRALARAAddin_BL.IIBRAddIn
    Private m_blnShowInputPK As Boolean = False
#End Region

#Region "初期化処理"
    Public Sub New(ByVal addIn As DRALARAAddin_BL.IIBRAddIn, Optional ByVal blnShowInputPK As Boolean = False)
        InitializeComponent()
        '変数設定
        m_addIn = addIn
        m_blnShowInputPK = blnShowInputPK
        '製品情報表示
        Dim info As ApplicationServices.AssemblyInfo
        Dim intLeft As Integer
        Dim intWidth As Integer
        Dim userInfo As DRALARAAddin_BL.UserInfo
        userInfo = clsPatStoryW_BL.AuthProduct(DRALARAAddin_BL.ParaInfo.REQ_TYPE.Status, Nothing)
        info = My.Application.Info
        Me.lblProductName.Text = info.Title
        Dim strAppTypeName As String = clsPatStoryW_BL.GetPatStoryAppTypeName(userInfo.ProductID)
        If strAppTypeName <> "" Then
            '製品タイプ
            strAppTypeName = "（" & strAppTypeName & "）"
        End If
        Me.lblAppTypeName.Text = strAppTypeName
        ' The label's designer text is the format template, so it needs a {0} placeholder for the
        ' version string.
        Me.lblVersion.Text = String.Format(Me.lblVersion.Text, info.Version.ToString())
        Me.lblCopyright.Text = info.Copyright
        '製品体験版/正規版
        Me.lblTrial.Text = ""    '全バージョンでフリー版なしのため製品体験なし

        If userInfo.Limit = "" Then
            'Win版・・・有効期限なし
            Me.lblLimitDate.Visible = False
            Me.Height = Me.Height - (Me.lblLimitDate.Location.Y - Me.lblCopyright.Location.Y)
        Else
            'Winフル版の試用・Win年間版
            Me.lblLimitDate.Text = "有効期限：" & CDate(userInfo.Limit).ToString(DATE_FORMAT_FORM)
        End If

        '幅自動調整
        intLeft = Me.tlpProductName.Location.X + Me.tlpProductName.Width
        ' Each comparison keeps the largest right edge, starting from tlpProductName; lblLimitDate
        ' is measured even when hidden.
        intWidth = Me.lblAppTypeName.Location.X + Me.lblAppTypeName.Width
        If intWidth > intLeft Then
            intLeft = intWidth
        End If
        intWidth = Me.lblVersion.Location.X + Me.lblVersion.Width
        If intWidth > intLeft Then
            intLeft = intWidth
        End If
        intWidth = Me.lblCopyright.Location.X + Me.lblCopyright.Width
        If intWidth > intLeft Then
            intLeft = intWidth
        End If
        intWidth = Me.lblLimitDate.Location.X + Me.lblLimitDate.Width
        If intWidth > intLeft Then
            intLeft = intWidth
        End If
        ' The logo's X is reused as the right margin: with intLeft 300, logo X 12 and cmdOK.Right
        ' 280, the form grows by 32.
        If Me.cmdOK.Right < intLeft + Me.picLogo.Location.X Then
            Me.Width = Me.Width + (intLeft + Me.picLogo.Location.X - Me.cmdOK.Right)
        End If
        Me.cmdInputProductKey.Visible = True
    End Sub
#End Region

#Region "イベント処理"
    Private Sub dlgAbout_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If m_blnShowInputPK Then
            '製品キー入力画面表示
            ShowInputPK()
        End If
    End Sub

    Private Sub cmdInputProductKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInputProductKey.Click
        '製品キー入力画面表示
        ShowInputPK()
    End Sub

    Private Sub ShowInputPK()
        '製品キー入力画面表示
        Dim userInfo As DRALARAAddin_BL.UserInfo
        userInfo = clsPatStoryW_BL.AuthProduct(DRALARAAddin_BL.ParaInfo.REQ_TYPE.Regist, Me)
        ' SetFunctionAvailable runs first in every case, and in key-entry mode the dialog closes
        ' even if it returns False.
        If m_addIn.SetFunctionAvailable(userInfo) OrElse m_blnShowInputPK Then
            'アバウトBOXを閉じる
            Me.Close()
        End If
    End Sub
#End Region

End Class

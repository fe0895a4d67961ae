' Shows a localized dialog for picking a product and entering a four-part product key. The
' constructor calls SetInit, which loads the language table, labels the controls, lays them out,
' fills the product list from an XML file and pre-fills the key boxes. OK passes the product ID
' and hyphen-joined key to SeldaRa_BL.AuthPara, and stores both in the current user's registry
' only when it returns OK.
Imports System.IO
Imports Microsoft.Win32

Public Class dlgInputProductInfo
    Private Const DELI_KEYS As String = "-"
    Private Const PRODUCT_XML As String = "DRALARAAddInProduct.tmp"
    Private Const TABLE_NAME_TEXT_ITEM As String = "TEXT_ITEM"
    Private Const TABLE_KEY_ID As String = "ID"
    Private Const TABLE_KEY_JP As String = "JP"
    Private Const TABLE_KEY_EN As String = "EN"
    Private Const TABLE_KEY_CN As String = "CN"
    Private Const KEY_ITEM_TITLE_INPUT_LIC_INFO As String = "TITLE_INPUT_LIC_INFO"
    Private Const KEY_ITEM_MSG_INPUT_LIC_INFO As String = "MSG_INPUT_LIC_INFO"
    Private Const KEY_ITEM_LABEL_TYPE As String = "LABEL_TYPE"
    Private Const KEY_ITEM_LABEL_PK As String = "LABEL_PK"
    Private Const KEY_ITEM_CMD_OK As String = "CMD_OK"
    Private Const KEY_ITEM_CMD_CANCEL As String = "CMD_CANCEL"
    Private Const KEY_ITEM_TITLE_INVALID_PK As String = "TITLE_INVALID_PK"
    Private Const KEY_ITEM_MSG_INVALID_PK As String = "MSG_INVALID_PK"
    ''' <summary>
    ''' Holds the TEXT_ITEM rows. GetLangText reads it, so GetLangTable must run before any lookup.
    ''' </summary>
    Private m_dtLangText As DataTable = Nothing
    ''' <summary>
    ''' Holds the name of the column that GetLangText reads. It starts as EN and GetLangTable
    ''' replaces it.
    ''' </summary>
    Private m_strLangKey As String = TABLE_KEY_EN
    Public Sub New(ByVal strDefaultProductID As String, ByVal strDefaultPKey As String, ByVal typLang As DRALARAAddin_BL.ParaInfo.LANG_TYPE)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetInit(strDefaultProductID, strDefaultPKey, typLang)
    End Sub
    Private Sub GetLangTable(ByVal typLang As DRALARAAddin_BL.ParaInfo.LANG_TYPE)
        Dim strXMLString As String = My.Resources.LangTable
        Using srTemp As New StringReader(strXMLString)
            Dim dsTemp As New DataSet
            dsTemp.ReadXml(srTemp)
            m_dtLangText = dsTemp.Tables(TABLE_NAME_TEXT_ITEM)
        End Using
        ' EN and any unlisted language both map to the EN column.
        Select Case typLang
            Case DRALARAAddin_BL.ParaInfo.LANG_TYPE.JP
                m_strLangKey = TABLE_KEY_JP
            Case DRALARAAddin_BL.ParaInfo.LANG_TYPE.CN
                m_strLangKey = TABLE_KEY_CN
            Case DRALARAAddin_BL.ParaInfo.LANG_TYPE.EN
                m_strLangKey = TABLE_KEY_EN
            Case Else
                m_strLangKey = TABLE_KEY_EN
        End Select
    End Sub
    Private Function GetLangText(ByVal strID As String) As String
        Dim drTemp As DataRow
        Dim strTemp As String
        ' Takes the first row whose ID column matches strID.
        drTemp =
            (From drItem As DataRow In m_dtLangText.Rows
             Where drItem.Item(TABLE_KEY_ID) = strID).FirstOrDefault

        ' An unknown ID gives an empty caption instead of an error.
        If drTemp Is Nothing Then
            strTemp = ""
        Else
            strTemp = CStr(drTemp.Item(m_strLangKey))
        End If
        Return strTemp
    End Function
    Private Sub SetInit(ByVal strDefaultProductID As String, ByVal strDefaultPKey As String, ByVal typLang As DRALARAAddin_BL.ParaInfo.LANG_TYPE)
        GetLangTable(typLang)

        Me.Text = GetLangText(KEY_ITEM_TITLE_INPUT_LIC_INFO)
        lblInput.Text = GetLangText(KEY_ITEM_MSG_INPUT_LIC_INFO)
        cmdOK.Text = GetLangText(KEY_ITEM_CMD_OK)
        cmdCancel.Text = GetLangText(KEY_ITEM_CMD_CANCEL)
        lblType.Text = GetLangText(KEY_ITEM_LABEL_TYPE) & ":"
        lblPK.Text = GetLangText(KEY_ITEM_LABEL_PK) & ":"

        Dim intWidth As Integer
        ' Moves the inputs so they start 3 pixels past the wider label. For example, label right
        ' edges 80 and 95 with the combo at 90 give a margin of 8, so the combo moves to 98. Short
        ' labels give a negative margin, which shifts the inputs left and narrows the form.
        intWidth = Math.Max(lblType.Right, lblPK.Right)
        Dim intMargin As Integer = intWidth - cboProductID.Left + 3

        cboProductID.Left += intMargin
        pnlPK.Left += intMargin
        Me.Width += intMargin

        Dim strPRodXML As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PRODUCT_XML)
        '製品情報読込
        Dim dsProduct As New DataSet
        ' The file is read from the application's base directory. A missing file raises an
        ' exception out of the constructor.
        dsProduct.ReadXml(strPRodXML)
        Dim dtTable As DataTable = dsProduct.Tables(m_strSeries)
        With cboProductID
            .DataSource = dtTable
            .ValueMember = TABLE_KEY_ID
            .DisplayMember = "NAME"
        End With

        ' OK stays disabled when the product table has no rows.
        Dim flgTemp As Boolean = (cboProductID.Items.Count > 0)
        cmdOK.Enabled = flgTemp
        If flgTemp Then
            cboProductID.SelectedValue = strDefaultProductID
            ' A default ID that is not in the list leaves SelectedIndex at -1, so the first
            ' product is selected instead.
            If cboProductID.SelectedIndex < 0 Then cboProductID.SelectedIndex = 0
        End If

        Dim arrKeys() As String
        ' For example, "AB12-CD34-EF56-GH78" fills txtPKey1 to txtPKey4 in order. A key with any
        ' other number of parts leaves the boxes unchanged.
        arrKeys = Split(strDefaultPKey, DELI_KEYS, , CompareMethod.Binary)
        If arrKeys.Length = 4 Then
            For i As Integer = 1 To 4
                Dim strName As String = "txtPKey" & i.ToString
                ' Finds each box by name among pnlPK's direct children, so txtPKey1 to txtPKey4
                ' must keep those names and that parent.
                Dim txtPKey As TextBox = CType(pnlPK.Controls(strName), TextBox)
                txtPKey.Text = arrKeys(i - 1)
            Next i
        End If
    End Sub

    Private Sub txtPKey_Enter(sender As Object, e As EventArgs) Handles txtPKey4.Enter, txtPKey3.Enter, txtPKey2.Enter, txtPKey1.Enter
        Dim txtTemp As TextBox = CType(sender, TextBox)
        ' Selecting all on entry lets typing replace the old segment.
        txtTemp.SelectAll()
    End Sub

    Private Sub txtPKey_TextChanged(sender As Object, e As EventArgs) Handles txtPKey4.TextChanged, txtPKey3.TextChanged, txtPKey2.TextChanged, txtPKey1.TextChanged
        Dim txtTemp As TextBox = CType(sender, TextBox)
        ' When a box reaches its MaxLength, focus moves to the next tab stop so the key can be
        ' typed in one go.
        If txtTemp.TextLength = txtTemp.MaxLength Then
            SelectNextControl(txtTemp, True, True, True, True)
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' A rejected key keeps the dialog open, so the user can correct it.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim flgTemp As Boolean = SetPKey()
        If flgTemp Then
            Me.Close()
        End If
    End Sub
    Private Function SetPKey() As Boolean
        Dim stsTemp As SeldaRa_BL.STATUS
        Dim strTemp As String
        Dim strPKey As String
        Dim strProductID As String = CStr(cboProductID.SelectedValue)
        Dim strPK() As String = {txtPKey1.Text, txtPKey2.Text, txtPKey3.Text, txtPKey4.Text}
        ' Joins with the same hyphen that SetInit splits on, so a saved key fills the boxes again
        ' the next time the dialog opens.
        strPKey = Join(strPK, "-")
        stsTemp = SeldaRa_BL.AuthPara(strProductID, strPKey, "")
        If stsTemp = SeldaRa_BL.STATUS.OK Then
            SetRegProductKey(strProductID, strPKey)
            Return True
        Else
            strTemp = GetLangText(KEY_ITEM_TITLE_INVALID_PK)
            Dim strError As String
            strError = GetLangText(KEY_ITEM_MSG_INVALID_PK)
            ' The title and message come from the language table, as the other captions do.
            MessageBox.Show(Me, strError, strTemp, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
    End Function

    Private Sub SetRegProductKey(ByVal strProductID As String, ByVal strPkey As String)
        ' CreateSubKey opens the key under HKEY_CURRENT_USER, or creates it if absent. Both values
        ' overwrite any earlier entry.
        Using regKey As RegistryKey = Registry.CurrentUser.CreateSubKey(m_strRegKey)
            regKey.SetValue("Product_ID", strProductID)
            regKey.SetValue("Product_Key", strPkey)
            regKey.Close()
        End Using
    End Sub
End Class

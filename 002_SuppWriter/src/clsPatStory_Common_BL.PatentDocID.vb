' Shared helpers for the partial class: combo box upkeep, help-menu wiring chosen by product ID, a
' brightness cut-off test for colours, a keyword/position record, and the nested PatentDocID type.
' PatentDocID takes either a full document-number string or an assort key plus a number. Both
' constructors end in GetDocID, and the read-only properties return the fields it fills.
' SetHelpMenuPara stores a URL in the menu item's Tag and attaches WebHelpMenu_Click, which reads
' that Tag back when the item is clicked.
Imports System.Text.RegularExpressions
Imports SuppWriter.PatStoryCommon

Partial Public Class clsPatStory_Common_BL


    'パテントストーリープレミアムのアプリケーションID定数


    Public Shared Sub RemoveComboTextFromItem(ByVal cbo As ComboBox)
        ' Only editable DropDown combos are handled. A non-Nothing Tag triggers removal of the
        ' item equal to the current text, and clearing Tag afterwards makes a second call do
        ' nothing.
        If cbo.DropDownStyle <> ComboBoxStyle.DropDown Then Exit Sub
        If cbo.Tag IsNot Nothing Then
            ' The text is captured before Items.Remove because removing the matching item can
            ' change what the combo displays, so the next lines write it back. Prefixing "" turns
            ' a Nothing text into an empty string.
            Dim Str As String = "" & cbo.Text
            cbo.Items.Remove(Str)
            cbo.Text = Str
            cbo.Tag = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the item list with the numbers intStart through intEnd and selects intSelectedNo
    ''' clamped into that range. Item order follows the numbers, so an item's index is its number
    ''' minus intStart.
    ''' </summary>
    Public Shared Sub SetcboNo(ByVal cbo As ComboBox, ByVal intStart As Integer, _
                            ByVal intEnd As Integer, strFmt As String, ByVal intSelectedNo As System.Int32)

        Dim i As Integer
        cbo.Items.Clear()

        ' Raising intEnd guarantees at least one item, which keeps the SelectedIndex assignment
        ' valid. For example, start 3 and end 1 produce the single item 3.
        If intEnd < intStart Then intEnd = intStart

        For i = intStart To intEnd
            ' Each number is formatted through clsUtil.GetStringFormat with strFmt and then passed
            ' through clsUtil.ConvWideChar before it is added.
            cbo.Items.Add(clsUtil.ConvWideChar(clsUtil.GetStringFormat(strFmt, CStr(i))))
        Next

        If intSelectedNo < intStart Then
            intSelectedNo = intStart
        ElseIf intSelectedNo > intEnd Then
            intSelectedNo = intEnd
        End If
        ' Worked example: start 1, end 5, selected 9 is clamped to 5, giving index 4. Selected 0
        ' is clamped to 1, giving index 0.
        cbo.SelectedIndex = intSelectedNo - intStart
    End Sub

    ''' <summary>
    ''' Click handler attached by SetHelpMenuPara; the URL it opens is the string that method stored
    ''' in the item's Tag. Any exception is shown with the item's Value, cast to a Form, as the
    ''' owner.
    ''' </summary>
    Private Shared Sub WebHelpMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tsi As ExToolStripMenuItem = TryCast(sender, ExToolStripMenuItem)
        Dim strUrl As String
        Try
            strUrl = CType(tsi.Tag, String)
            ' In VB a Nothing string compares equal to "", so a missing or empty Tag starts
            ' nothing.
            If strUrl <> "" Then Process.Start(strUrl)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(TryCast(tsi.Value, Form), "clsPatStory_Common_BL.WebHelpMenu_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the help URL for a product ID and stores it in the item's Tag. The click handler is
    ''' attached only when a URL was found. IDs not listed leave Tag as "" and the item without a
    ''' handler.
    ''' </summary>
    Private Shared Sub SetHelpMenuPara(ByVal tsi As ExToolStripMenuItem, ByVal strProductID As String)
        Dim strWebHelpUrl As String = ""
        Select Case strProductID
            'パテントストーリープレミアム
            Case APP_ID_APP, APP_ID_P_W   '明細書
                strWebHelpUrl = WEB_HELP_URL_APP

            Case APP_ID_L_A, APP_ID_L_AW  'スピード明細編集α
                strWebHelpUrl = WEB_HELP_URL_L_A

            Case APP_ID_L_B   'スピード明細編集β
                strWebHelpUrl = WEB_HELP_URL_L_B

            Case APP_ID_CHK    '用語チェック
                strWebHelpUrl = WEB_HELP_URL_CHK

            Case APP_ID_L_S    '文字列検索
                strWebHelpUrl = WEB_HELP_URL_L_S

            Case APP_ID_L_R    'スピード明細編集γ
                strWebHelpUrl = WEB_HELP_URL_L_R

            Case APP_ID_L_T    'テキスト一括比較
                strWebHelpUrl = WEB_HELP_URL_L_T

            Case APP_ID_L_C    '超簡易請求の範囲チェック
                strWebHelpUrl = WEB_HELP_URL_L_C

            Case APP_ID_L_G    '請求の範囲チェック
                strWebHelpUrl = WEB_HELP_URL_L_G

            Case APP_ID_S_C    'スーパー請求の範囲チェック
                strWebHelpUrl = WEB_HELP_URL_S_C

            Case APP_ID_RES    '検索
                strWebHelpUrl = WEB_HELP_URL_RES

            Case APP_ID_P_U    'U検索パテント
                strWebHelpUrl = WEB_HELP_URL_P_U

            Case APP_ID_L_P  '検索パテント
                strWebHelpUrl = WEB_HELP_URL_L_P

            Case APP_ID_ANA    '分析
                strWebHelpUrl = WEB_HELP_URL_ANA

            Case APP_ID_P_M    '分析プラス
                strWebHelpUrl = WEB_HELP_URL_P_M

            Case APP_ID_P_V    '分析プラス
                strWebHelpUrl = WEB_HELP_URL_P_V

            Case APP_ID_P_MV    '分析プラス
                strWebHelpUrl = WEB_HELP_URL_P_MV


            ' All four IDs in this Case map to the same help URL.
            Case APP_ID_L_UV, APP_ID_L_UVI, APP_ID_L_EUV, APP_ID_L_EUVI '有効資料調査
                strWebHelpUrl = WEB_HELP_URL_L_UV

            Case APP_ID_L_MU    '分析+無効資料調査
                strWebHelpUrl = WEB_HELP_URL_L_MU

            Case APP_ID_L_U '分析+無効資料調査+有効資料調査　以外
                strWebHelpUrl = WEB_HELP_URL_L_U

        End Select
        ' Tag is overwritten even when no URL matched, so an old URL never survives a call with an
        ' unknown ID.
        tsi.Tag = strWebHelpUrl
        If strWebHelpUrl <> "" Then
            AddHandler tsi.Click, AddressOf WebHelpMenu_Click
        End If
    End Sub

    ''' <summary>
    ''' 指定されたカラーデータが有効かを返す
    ''' </summary>
    ''' <param name="dblTh">色を有効とするしきい値</param>
    ''' <remarks>背景の白っぽい色は無効とする</remarks>
    Private Shared Function ExistColorData(ByVal bytR As Byte, ByVal bytG As Byte, ByVal bytB As Byte, Optional ByVal dblTh As Double = 0.95) As Boolean
        ' The colour counts as present only when its luminance is strictly below 255 times the
        ' threshold. With the default 0.95 the cut-off is 242.25, so a luminance of 250
        ' (near-white background) gives False and 100 gives True.
        Dim dblY As Double = GetLuminance(bytR, bytG, bytB)
        Return (dblY < 255.0 * dblTh)
    End Function

    ''' <summary>
    ''' キーワードと位置情報を保持するデータ型
    ''' </summary>
    Public Structure KEYWORD_POS

        ''' <summary>
        ''' ID is a type identifier supplied by the caller, and Pos is the read position of KeyWord.
        ''' </summary>
        Public ID As String
        Public KeyWord As String
        Public Pos As Integer
        Public Text As String

        ''' <summary>
        ''' 指定されたパラメータで構造体を初期化する
        ''' </summary>
        ''' <param name="strID_In">構造体種別ID</param>
        ''' <param name="strKeyWord_In">キーワード</param>
        ''' <param name="intPos_In">キーワードの読み込み位置</param>
        Public Sub New(ByVal strID_In As String, ByVal strKeyWord_In As String, ByVal intPos_In As Integer)
            Me.ID = strID_In
            Me.KeyWord = strKeyWord_In
            Me.Pos = intPos_In
            ' Text starts empty rather than Nothing and is filled later through SetText.
            Me.Text = ""
        End Sub

        ''' <summary>
        ''' Because this is a structure, SetText changes only the instance it is called on and
        ''' returns a copy. When the value comes from a collection indexer, the stored element is
        ''' not updated, so callers must use the returned value.
        ''' </summary>
        Public Overloads Function SetText(ByVal strText As String) As KEYWORD_POS
            Me.Text = strText
            Return Me
        End Function

    End Structure

    Partial Public Class PatentDocID

        ''' <summary>
        ''' Display names for Japanese document types; the constructors prepend them to a bare
        ''' number to build a full document-number string.
        ''' </summary>
        Public Const DOC_TYPE_TOKKYO_SHUTSUGAN_NAME As String = "特願"
        Public Const DOC_TYPE_TOKKYO_KOUKAI_NAME As String = "特開"
        Public Const DOC_TYPE_TOKKYO_KOUKOKU_NAME As String = "特公"
        Public Const DOC_TYPE_TOKKYO_KOUHYOU_NAME As String = "特表"
        Public Const DOC_TYPE_TOKKYO_SAIKOUHYOU_NAME As String = "再表"
        Public Const DOC_TYPE_TOKKYO_TOROKU_NAME As String = "特許"
        Public Const DOC_TYPE_TOKKYO_TOROKU2_NAME As String = "特許特"
        Public Const DOC_TYPE_JITSUYOU_SHUTSUGAN_NAME As String = "実願"
        Public Const DOC_TYPE_JITSUYOU_KOUKAI_NAME As String = "実開"
        Public Const DOC_TYPE_JITSUYOU_KOUKOKU_NAME As String = "実公"
        Public Const DOC_TYPE_JITSUYOU_KOUHYOU_NAME As String = "実表"
        Public Const DOC_TYPE_JITSUYOU_TOROKU_NAME As String = "実登"
        Public Const DOC_TYPE_TOKKYO_WO1_NAME As String = "WO"
        Public Const DOC_TYPE_TOKKYO_WO2_NAME As String = "特WO"
        Public Const DOC_TYPE_TOKKYO_WO3_NAME As String = "特再WO"

        Public Const DOC_TYPE_F_US_A1_NAME As String = "米国特許出願公開"
        Public Const DOC_TYPE_F_US_B_NAME As String = "米国特許"
        Public Const DOC_TYPE_F_WO_A1_NAME As String = "国際公開"
        Public Const DOC_TYPE_F_EP_A1_NAME As String = "欧州特許出願公開"
        Public Const DOC_TYPE_F_EP_B1_NAME As String = "欧州特許"
        Public Const DOC_TYPE_F_GB_A_NAME As String = "英国特許出願公開"
        Public Const DOC_TYPE_F_GB_B_NAME As String = "英国特許"
        Public Const DOC_TYPE_F_DE_A1_NAME As String = "独国特許出願公開"
        Public Const DOC_TYPE_F_DE_A2_NAME As String = "西独国特許出願公開"
        Public Const DOC_TYPE_F_DE_B3_NAME As String = "独国特許発明"
        Public Const DOC_TYPE_F_DE_B1_NAME As String = "西独国特許出願公告"
        Public Const DOC_TYPE_F_DE_C1_NAME As String = "西独国特許"
        Public Const DOC_TYPE_F_FR_A_NAME As String = "仏国特許発明"
        Public Const DOC_TYPE_F_FR_A1_NAME As String = "仏国特許出願公開"
        Public Const DOC_TYPE_F_FR_A2_NAME As String = "仏国追加特許公開"
        Public Const DOC_TYPE_F_FR_A3_NAME As String = "仏国実用新案証公開"
        Public Const DOC_TYPE_F_FR_A4_NAME As String = "仏国追加実用新案公開"
        Public Const DOC_TYPE_F_FR_A6_NAME As String = "仏国追加特許発明"
        Public Const DOC_TYPE_F_FR_A7_NAME As String = "仏国実用新案証特許発明"
        Public Const DOC_TYPE_F_FR_A8_NAME As String = "仏国追加実用新案証特許"

        ''' <summary>
        ''' Several keys share a value ("A" for both 特開 and 特表, "B" for both 特公 and 特許, "U" for
        ''' several utility types). A key alone therefore does not fix the type, and the assort
        ''' constructor also inspects the number's form.
        ''' </summary>
        Public Const DOC_TYPE_TOKKYO_SHUTSUGAN_KEY As String = "BX"
        Public Const DOC_TYPE_TOKKYO_KOUKAI_KEY As String = "A"
        Public Const DOC_TYPE_TOKKYO_KOUKOKU_KEY As String = "B"
        Public Const DOC_TYPE_TOKKYO_KOUHYOU_KEY As String = "A"
        Public Const DOC_TYPE_TOKKYO_SAIKOUHYOU_KEY As String = "A1"
        Public Const DOC_TYPE_TOKKYO_TOROKU_KEY As String = "B"
        Public Const DOC_TYPE_TOKKYO_TOROKU_KEY_B2 As String = "B2"
        Public Const DOC_TYPE_JITSUYOU_SHUTSUGAN_KEY As String = "UX"
        Public Const DOC_TYPE_JITSUYOU_ZENBUN_KEY As String = "U1"
        Public Const DOC_TYPE_JITSUYOU_KOUKAI_KEY As String = "U"
        Public Const DOC_TYPE_JITSUYOU_KOUKOKU_KEY As String = "Y"
        Public Const DOC_TYPE_JITSUYOU_KOUHYOU_KEY As String = "U"
        Public Const DOC_TYPE_JITSUYOU_TOROKU_KEY As String = "Y"
        Public Const DOC_TYPE_TOROKU_JITSUYOU_KEY As String = "U"
        Public Const DOC_TYPE_F_US_A1_KEY As String = "A1"
        Public Const DOC_TYPE_F_US_AB_KEY As String = "A/B"
        Public Const DOC_TYPE_F_WO_A_KEY As String = "A"
        Public Const DOC_TYPE_F_EP_A_KEY As String = "A"
        Public Const DOC_TYPE_F_EP_B_KEY As String = "B"
        Public Const DOC_TYPE_F_GB_A_KEY As String = "A"
        Public Const DOC_TYPE_F_DE_A_KEY As String = "A"
        Public Const DOC_TYPE_F_DE_B_KEY As String = "B"
        Public Const DOC_TYPE_F_DE_C_KEY As String = "C"
        Public Const DOC_TYPE_F_FR_A_KEY As String = "A"

        ''' <summary>
        ''' Country codes; IsForeign compares the stored country against the JP code.
        ''' </summary>
        Public Const DOC_COUNTRY_JP_KEY As String = "JP"
        Public Const DOC_COUNTRY_US_KEY As String = "US"
        Public Const DOC_COUNTRY_EP_KEY As String = "EP"
        Public Const DOC_COUNTRY_WO_KEY As String = "WO"
        Public Const DOC_COUNTRY_CN_KEY As String = "CN"
        Public Const DOC_COUNTRY_KR_KEY As String = "KR"
        Public Const DOC_COUNTRY_GB_KEY As String = "GB"
        Public Const DOC_COUNTRY_DE_KEY As String = "DE"
        Public Const DOC_COUNTRY_FR_KEY As String = "FR"
        Public Const DOC_COUNTRY_CH_KEY As String = "CH"
        Public Const DOC_COUNTRY_CA_KEY As String = "CA"

        ''' <summary>
        ''' Matches a document number as optional repeated prefix groups followed by trailing
        ''' digits. A prefix group is either 特/実 with 願開公表, an optional S/H letter, digits and a
        ''' hyphen; or a name such as 国際公開 or WO with digits and - or /; or a registration name with
        ''' an optional hyphen. Example: "特開H10-123" matches as 特開, H, 10, -, then 123.
        ''' </summary>
        Private Const DOC_NO_PATTERN As String = "((特|実)(願|開|公|表)(S|H)?(\d+)\-|(米国特許出願公開|国際公開|特再WO|特WO|WO|再表)(\d+)(\-|/)|(米国特許|欧州特許出願公開|欧州特許|英国特許出願公開|英国特許|西独国特許出願公開|独国特許出願公開|西独国特許出願公告|独国特許発明|西独国特許|仏国特許発明|仏国特許出願公開|仏国実用新案証特許発明|仏国実用新案証公開|仏国追加特許発明|仏国追加特許公開|仏国追加実用新案証特許|仏国追加実用新案公開|特許特|特許|登録実用新案|実用新案登録|登実登|登実|実新登|実登)?(\-)?)*(\d+)"

        Public Property Assort() As String
            Get
                Return m_strAssort
            End Get
            Set(ByVal value As String)
                m_strAssort = value
            End Set
        End Property
        ''' <summary>
        ''' All fields start as empty strings, so the properties return "" rather than Nothing when
        ''' GetDocID sets nothing.
        ''' </summary>
        Private m_strAssort As String = ""
        Private m_strID As String = ""
        Private m_strDocID As String = ""
        Private m_strSearchKey As String = ""
        Private m_strPrefix As String = ""
        Private m_blnIsForeign As Boolean = False
        Private m_strCountry As String = ""

        ''' <summary>
        ''' Builds from a complete number string. blnIsTokkyo defaults to True and is passed to
        ''' GetDocID unchanged.
        ''' </summary>
        Public Sub New(ByVal strPatentNo As String, Optional ByVal blnIsTokkyo As Boolean = True, Optional ByVal blnExact As Boolean = False)
            GetDocID(strPatentNo, blnIsTokkyo, blnExact)
        End Sub

        ''' <summary>
        ''' Converts an assort key plus a number into a prefixed number string, then hands it to
        ''' GetDocID. strAssort is not stored, so Assort stays "" after this constructor.
        ''' </summary>
        Public Sub New(ByVal strAssort As String, ByVal strDocNo As String, Optional ByVal blnExact As Boolean = False)
            Dim blnIsTokkyo As Boolean
            Dim strDocNoRaw As String = ""
            Dim strDocNoWithType As String
            strAssort = Trim(strAssort)
            strDocNo = Trim(strDocNo)
            Select Case strAssort
                Case DOC_TYPE_TOKKYO_TOROKU_KEY, DOC_TYPE_TOKKYO_TOROKU_KEY_B2 '"B"
                    blnIsTokkyo = True
                    ' An all-digit number is treated as 特許; anything else, such as "H07-12345", as
                    ' 特公. So "1234567" becomes "特許1234567" and "H07-12345" becomes "特公H07-12345".
                    If Regex.IsMatch("" & strDocNo, "^\d+$") Then
                        strDocNoRaw = DOC_TYPE_TOKKYO_TOROKU_NAME
                    Else
                        strDocNoRaw = DOC_TYPE_TOKKYO_KOUKOKU_NAME
                    End If
                Case DOC_TYPE_JITSUYOU_KOUKOKU_KEY '"Y"
                    blnIsTokkyo = False
                    If Regex.IsMatch("" & strDocNo, "^\d+$") Then
                        strDocNoRaw = DOC_TYPE_JITSUYOU_TOROKU_NAME
                    Else
                        strDocNoRaw = DOC_TYPE_JITSUYOU_KOUKOKU_NAME
                    End If
                Case DOC_TYPE_TOKKYO_KOUKAI_KEY '"A"
                    blnIsTokkyo = True
                    If IsKouhyou(strDocNo) Then
                        strDocNoRaw = DOC_TYPE_TOKKYO_KOUHYOU_NAME
                    Else
                        strDocNoRaw = DOC_TYPE_TOKKYO_KOUKAI_NAME
                    End If
                Case DOC_TYPE_JITSUYOU_KOUKAI_KEY '"U"
                    blnIsTokkyo = False
                    ' For "U" the all-digit test runs before IsKouhyou, so an all-digit number
                    ' always becomes 実登.
                    If Regex.IsMatch("" & strDocNo, "^\d+$") Then
                        strDocNoRaw = DOC_TYPE_JITSUYOU_TOROKU_NAME
                    ElseIf IsKouhyou(strDocNo) Then
                        strDocNoRaw = DOC_TYPE_JITSUYOU_KOUHYOU_NAME
                    Else
                        strDocNoRaw = DOC_TYPE_JITSUYOU_KOUKAI_NAME
                    End If
                ' For "A1" strDocNoRaw stays empty, so the number reaches GetDocID without a type
                ' prefix.
                Case DOC_TYPE_F_US_A1_KEY '"A1"
                    blnIsTokkyo = True
                Case Else
                    ' Unknown keys return before GetDocID, leaving every field "". IsForeign then
                    ' reports True because the empty country differs from JP.
                    Exit Sub
            End Select
            strDocNoWithType = strDocNoRaw & strDocNo
            GetDocID(strDocNoWithType, blnIsTokkyo, blnExact)
        End Sub

        Public ReadOnly Property DocID() As String
            Get
                Return m_strDocID
            End Get
        End Property

        Public ReadOnly Property SearchKey() As String
            Get
                Return m_strSearchKey
            End Get
        End Property

        ' 速度的には問題にならないプロパティは毎回取得するようにしてシンプル化
        Public ReadOnly Property IsForeign() As Boolean
            Get
                ' Any country other than exactly "JP", including "", counts as foreign.
                Return (m_strCountry <> DOC_COUNTRY_JP_KEY)
            End Get
        End Property

        Public ReadOnly Property Country() As String
            Get
                Return m_strCountry
            End Get
        End Property

        ''' <summary>
        ''' 特許番号を取得する
        ''' </summary>
        Public ReadOnly Property DocumentNo() As String
            Get
                Dim intNo As Integer
                Dim mtc As Match
                Dim strID As String = m_strID
                Dim strFmt As String
                ' An all-digit ID is zero-padded to 7 digits; otherwise only its trailing digits
                ' are padded to 6. Example: "1234" becomes "0001234", and "H10-123" becomes
                ' "H10-000123".
                If Regex.IsMatch("" & strID, "^\d+$") Then
                    strFmt = "0000000"
                Else
                    strFmt = "000000"
                End If
                mtc = Regex.Match("" & strID, "\d+$")
                If mtc.Success Then
                    Dim strNum As String = mtc.Value
                    ' Trailing digits too large for Integer fail TryParse and are left unpadded.
                    If Integer.TryParse(strNum, intNo) Then
                        strNum = Format(intNo, strFmt)
                        strID = Regex.Replace("" & strID, "\d+$", strNum)
                    End If
                End If
                ' Only a leading H or S is replaced; "H10-000123" becomes "平10-000123". Once H has
                ' become 平 the string no longer starts with S, so at most one replacement applies
                ' before m_strPrefix is prepended.
                strID = Regex.Replace(strID, "^H", "平")
                strID = Regex.Replace(strID, "^S", "昭")
                Return m_strPrefix & strID
            End Get
        End Property

    End Class

End Class

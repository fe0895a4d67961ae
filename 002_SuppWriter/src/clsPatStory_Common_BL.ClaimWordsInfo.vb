' Normalizes free-text Japanese and foreign patent numbers into ID, document ID, search key,
' prefix, assortment and country fields. It also holds the claim-word tables (exception words,
' accepted words, units, chemical signs and alert limits), which are loaded from and saved to one
' XML file, and it wraps a document item number for display. The XML file is read at construction
' unless blnFillInfo is False, edited in memory through the Add and Clear methods, and written
' back by SaveClaimWordsInfo with the current version. The accepted-word pattern is cached in a
' field and rebuilt lazily after the accepted-word table changes.
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Web
Imports SuppWriter.CommonConst
Imports SuppWriter.PatStoryConst

Partial Public Class clsPatStory_Common_BL

#Region "パテントドキュメントID情報クラス"
    Partial Public Class PatentDocID
#Region "メンバー"
#End Region


#Region "パテントドキュメントID生成"
        ''' <summary>
        ''' Turns a typed patent or utility-model number into ID parts and writes them to the m_
        ''' fields only at the very end. Every Exit Sub before that point leaves assortment, ID, doc
        ''' ID, search key, prefix and country as they were, although m_blnIsForeign may already
        ''' have been set. The text is normalized, matched, then split by which prefix group is
        ''' filled: Japanese application or publication (groups 2 to 5), international or translated
        ''' (6 and 7), or registration and foreign (9).
        ''' </summary>
        Private Sub GetDocID(ByVal strPatentNo As String, ByVal blnIsTokkyo As Boolean, ByVal blnExact As Boolean)

            Dim strAssort As String = ""
            Dim strID As String = ""
            ' Country defaults to the Japanese key and is overwritten only by the foreign cases
            ' below.
            Dim strCountry As String = DOC_COUNTRY_JP_KEY
            Dim strDocID As String = ""
            Dim strPrefix As String = ""
            Dim strSearchKey As String = ""
            Dim strYear As String
            Dim intNo As Integer
            Dim lngNo As Long
            Dim strNo As String
            Dim strPat As String
            Dim strYearFormat As String
            Dim strPattern As String
            '2015/02/03 欧州出願の番号のみで、先頭に"EPA"が付いていない為、追加 ------------------ START
            Const DOC_NO_EXACT_PATTERN = "^\s*((特|実)(願|開|公|表)(S|H)?(\d+)\-|(米国特許出願公開|国際公開|特再WO|特WO|WO|再表)(\d+)(\-|/)|(米国特許|欧州特許出願公開|欧州特許|英国特許出願公開|英国特許|西独国特許出願公開|独国特許出願公開|西独国特許出願公告|独国特許発明|西独国特許|仏国特許発明|仏国特許出願公開|仏国実用新案証特許発明|仏国実用新案証公開|仏国追加特許発明|仏国追加特許公開|仏国追加実用新案証特許|仏国追加実用新案公開|特許特|特許|登録実用新案|実用新案登録|登実登|登実|実新登|実登)?(\-)?)*(\d+)\s*$"

            ' In DOC_NO_EXACT_PATTERN, groups 2 and 3 are the kind characters, 4 the era letter, 5
            ' the year, 6 the international prefix, 7 its year, 9 the registration or foreign
            ' prefix and 11 the final digit run. The code below reads these group numbers
            ' whichever pattern is chosen, so DOC_NO_PATTERN must number its groups the same way.
            If blnExact = True Then
                'blnExact がTrueの場合、プリフィックスにもハイフォンが必須
                'EPA月日年番号の場合は、プリフィックスは無し
                strPattern = DOC_NO_EXACT_PATTERN
            Else
                strPattern = DOC_NO_PATTERN
            End If
            '2015/02/03 欧州出願の番号のみで、先頭に"EPA"が付いていない為、追加 ------------------ E N D


            Dim mPatMatchNo As Match
            ' Normalization order matters. Whitespace is removed before matching, so "特願 平10 -
            ' 123号" and "特願平10-123" match alike. 号 and 第 are stripped and the era kanji are mapped
            ' to S or H, giving "特願H10-123".
            Dim strPatentNoDo As String = strPatentNo


            'HTMLエンティティを元に戻す
            strPatentNoDo = HttpUtility.HtmlDecode(strPatentNoDo)
            '大文字に変換
            strPatentNoDo = UCase(clsUtil.ConvNarrowChar(strPatentNoDo))
            'ハイフォン整理
            strPatentNoDo = clsUtil.ConvHyphen(strPatentNoDo)

            'スペース削除
            strPatentNoDo = Regex.Replace("" & strPatentNoDo, "\s+", "")

            '【以降があれば、削除・・・2004-no-001707対応】
            strPatentNoDo = Regex.Replace("" & strPatentNoDo, "【[\S\s]*$", "")
            '「号」・「号明細書」・「第」の削除・・・2005-no-002075対応
            strPatentNoDo = Regex.Replace("" & strPatentNoDo, "(号(明細書)?|第)", "")

            '平成・昭和を記号に置換
            strPatentNoDo = Replace(strPatentNoDo, "昭", "S")
            strPatentNoDo = Replace(strPatentNoDo, "平", "H")


            mPatMatchNo = Regex.Match("" & strPatentNoDo, strPattern)

            ' No match against the chosen pattern leaves all fields unchanged.
            If mPatMatchNo.Success = False Then
                Exit Sub
            End If

            'スラッシュで始まるとNGとする
            If Regex.IsMatch("" & strPatentNoDo, "(^|[^\d])[\-/]") = True Then
                ' Reached when a hyphen or slash is at the start or directly after a non-digit, as
                ' in "-123" or "WO/123". Only separators that follow a digit, as in "H10-123" or
                ' "WO2004/123", pass.
                Exit Sub
            End If

            Dim strNoDo As String

            ' Group 11 is the serial number; a digit run too long for Long fails TryParse and ends
            ' the call.
            strNoDo = "" & mPatMatchNo.Groups(11).Value


            'Noが数字でない時
            If Long.TryParse(strNoDo, lngNo) = False Then
                Exit Sub
            End If

            'パテント種類があるとき
            strPat = "" & mPatMatchNo.Groups(2).Value & mPatMatchNo.Groups(3).Value

            Dim strShLen As String

            ' Japanese application or publication. With an era letter the year is padded to two
            ' digits ("H10" gives "H10-"); without one it is padded to four ("2004" gives
            ' "2004-"). The serial is padded to six digits, so "特願H10-123" ends with ID
            ' "H10-000123".
            If strPat <> "" Then

                '出願番号の場合
                strShLen = "" & mPatMatchNo.Groups(4).Value
                strYear = "" & mPatMatchNo.Groups(5).Value

                '年がないとき
                If strShLen = "" Then
                    If Integer.TryParse(strYear, intNo) = False Then
                        Exit Sub
                    Else
                        strID = Format(intNo, "0000") & "-"
                    End If
                Else
                    If Integer.TryParse(strYear, intNo) = False Then
                        Exit Sub
                    Else
                        strID = strShLen & Format(intNo, "00") & "-"
                    End If
                End If

                '出願種別を設定・他言語処理対応
                Select Case strPat
                    ' Each kind pair maps to one assortment code: publication and kouhyou share
                    ' "A", and utility publication and kouhyou share "U". A pair not listed ends
                    ' the call without storing anything.
                    Case DOC_TYPE_TOKKYO_SHUTSUGAN_NAME
                        strAssort = DOC_TYPE_TOKKYO_SHUTSUGAN_KEY
                    Case DOC_TYPE_TOKKYO_KOUKAI_NAME
                        strAssort = "A"
                    Case DOC_TYPE_TOKKYO_KOUKOKU_NAME
                        strAssort = "B"
                    Case DOC_TYPE_TOKKYO_KOUHYOU_NAME
                        strAssort = "A"
                    Case DOC_TYPE_JITSUYOU_SHUTSUGAN_NAME
                        strAssort = DOC_TYPE_JITSUYOU_SHUTSUGAN_KEY
                    Case DOC_TYPE_JITSUYOU_KOUKAI_NAME
                        strAssort = "U"
                    Case DOC_TYPE_JITSUYOU_KOUKOKU_NAME
                        strAssort = "Y"
                    Case DOC_TYPE_JITSUYOU_KOUHYOU_NAME
                        strAssort = "U"
                    Case Else
                        Exit Sub
                End Select

                ' The prefix is the kind text, and the doc ID and search key start equal to the
                ' era/year part; all three get the serial appended at the end.
                strPrefix = strPat
                strDocID = strID
                strSearchKey = strID
                strNo = Format(lngNo, "000000")


            Else
                '戦前・戦時特許翻訳・海外資料の場合

                strPat = "" & mPatMatchNo.Groups(6).Value
                ' International or translation prefix from group 6. A value not listed in the
                ' first Select leaves prefix and assortment empty but still builds the ID.
                If strPat <> "" Then

                    Select Case strPat
                        Case DOC_TYPE_TOKKYO_SAIKOUHYOU_NAME, "WO", DOC_TYPE_TOKKYO_WO2_NAME, DOC_TYPE_TOKKYO_WO3_NAME
                            '戦時特許の場合
                            strPrefix = DOC_TYPE_TOKKYO_SAIKOUHYOU_NAME
                            strAssort = "A1"
                        Case DOC_TYPE_F_WO_A1_NAME
                            '翻訳文番号の場合
                            m_blnIsForeign = True
                            strAssort = "A"
                            strCountry = "WO"

                        Case DOC_TYPE_F_US_A1_NAME
                            '翻訳文番号の場合
                            m_blnIsForeign = True
                            strAssort = "A1"
                            strCountry = DOC_COUNTRY_US_KEY
                    End Select


                    strYear = "" & mPatMatchNo.Groups(7).Value

                    If Integer.TryParse(strYear, intNo) = False Then
                        Exit Sub
                    Else
                        ' Year length picks the format. More than two digits gives a four-digit
                        ' year with an empty doc-ID head; two or fewer are padded to two and
                        ' headed by "WO", so year "4" gives "04" and doc ID head "WO".
                        If Len(strYear) > 2 Then
                            strYearFormat = "0000"
                            strDocID = ""
                        Else
                            strYearFormat = "00"
                            strDocID = "WO"
                        End If
                    End If

                    strID = Format(intNo, strYearFormat)

                    Select Case strPat
                        Case DOC_TYPE_F_WO_A1_NAME, DOC_TYPE_F_US_A1_NAME
                            strPrefix = strPat
                            strDocID = strID
                        ' Translation prefixes keep the bare year as the doc-ID head. Here year
                        ' 2004 with serial 123 yields doc ID "2004-0000123" and ID "2004/0000123"
                        ' for a prefix outside the third Select's list, and the six-digit forms
                        ' "2004-000123" and "2004/000123" for a prefix in it.
                        Case Else
                            strDocID = strDocID & strID & "-"
                            strID = strID & "/"
                    End Select

                    Select Case strPat
                        ' WO-type prefixes get a search key from the year text as typed, not the
                        ' padded one, plus a six-digit serial, so "WO4/123" gives key
                        ' "WO4/000123". Other prefixes get a seven-digit serial and an empty key
                        ' head, so their search key is the serial alone.
                        Case DOC_TYPE_TOKKYO_SAIKOUHYOU_NAME, "WO", DOC_TYPE_TOKKYO_WO2_NAME, DOC_TYPE_TOKKYO_WO3_NAME, DOC_TYPE_F_WO_A1_NAME
                            '戦時特許、または翻訳文番号の場合
                            '2015/01/06 Renewal 海外由来で分類記号がおかしかった対応
                            strSearchKey = "WO" & strYear & "/"
                            strNo = Format(lngNo, "000000")
                        Case Else
                            strNo = Format(lngNo, "0000000")
                    End Select

                Else


                    '登録特許他の場合

                    strPat = "" & mPatMatchNo.Groups(9).Value

                    ' Without a prefix, the number counts as a Japanese patent registration only
                    ' when blnIsTokkyo is True. Otherwise the empty prefix falls to Case Else
                    ' below and is treated as a utility-model registration.
                    If strPat = "" Then
                        If blnIsTokkyo = True Then
                            strPat = DOC_TYPE_TOKKYO_TOROKU_NAME
                        End If
                    End If
                    strPrefix = strPat
                    ' Foreign is assumed first and reset to False only for the Japanese
                    ' registration cases. Country stays the Japanese key unless a foreign case
                    ' sets it.
                    m_blnIsForeign = True
                    strNo = Format(lngNo, "0000000")

                    '種別＝空白のとき日本の特許登録とみなす
                    '種別＝「JA特許登録」・・・2010/09/01 欧州特許、実用特許登録へのリンク対応
                    Select Case strPat
                        ' In this branch the ID, doc ID and search key heads are all empty, so
                        ' each ends as the seven-digit serial alone, for example "1234567".
                        Case DOC_TYPE_TOKKYO_TOROKU_NAME, DOC_TYPE_TOKKYO_TOROKU2_NAME

                            m_blnIsForeign = False

                            strPrefix = DOC_TYPE_TOKKYO_TOROKU_NAME
                            strAssort = "B"

                    '2011/5/30 ドキュメントID生成不具合対応 ADD-START
                        Case DOC_TYPE_F_US_B_NAME
                            '翻訳文番号の場合
                            strAssort = DOC_TYPE_F_US_AB_KEY
                            strCountry = DOC_COUNTRY_US_KEY
                    '2011/5/30 ADD-END

                        Case DOC_TYPE_F_EP_A1_NAME
                            '翻訳文番号の場合
                            strAssort = "A"
                            strCountry = DOC_COUNTRY_EP_KEY

                        Case DOC_TYPE_F_EP_B1_NAME
                            '翻訳文番号の場合
                            strAssort = "B"
                            strCountry = DOC_COUNTRY_EP_KEY

                    '2015/05/27 UKは、旧18桁採番に統一 ----------------------------------- START
                        Case DOC_TYPE_F_GB_A_NAME, DOC_TYPE_F_GB_B_NAME
                            '翻訳文番号の場合
                            strAssort = "A"
                            strCountry = DOC_COUNTRY_GB_KEY
                    '2015/05/27 UKは、旧18桁採番に統一 ----------------------------------- E N D

                        Case DOC_TYPE_F_DE_A1_NAME, DOC_TYPE_F_DE_A2_NAME
                            '翻訳文番号の場合
                            strAssort = "A"
                            strCountry = DOC_COUNTRY_DE_KEY

                        Case DOC_TYPE_F_DE_B1_NAME
                            '翻訳文番号の場合
                            strAssort = "B"
                            strCountry = DOC_COUNTRY_DE_KEY

                        Case DOC_TYPE_F_DE_B3_NAME, DOC_TYPE_F_DE_C1_NAME
                            '翻訳文番号の場合
                            strAssort = "C"
                            strCountry = DOC_COUNTRY_DE_KEY

                        Case DOC_TYPE_F_FR_A_NAME, DOC_TYPE_F_FR_A1_NAME, DOC_TYPE_F_FR_A2_NAME, DOC_TYPE_F_FR_A3_NAME, DOC_TYPE_F_FR_A4_NAME, DOC_TYPE_F_FR_A6_NAME, _
                        DOC_TYPE_F_FR_A7_NAME, DOC_TYPE_F_FR_A8_NAME
                            '翻訳文番号の場合
                            strAssort = "A" '実用が拒絶した場合、特許は可能性があるから「A」にする。
                            strCountry = DOC_COUNTRY_FR_KEY

                        ' Any other prefix, including empty, becomes a Japanese utility-model
                        ' registration whose assortment depends on the serial. Up to 3000000 gives
                        ' "Y", and 3000001 or above gives "U", so 2500000 is "Y" and 3100000 is
                        ' "U".
                        Case Else
                            m_blnIsForeign = False

                            strPrefix = DOC_TYPE_JITSUYOU_TOROKU_NAME
                            If lngNo < 3000001 Then
                                '2011/5/30 ドキュメントID生成不具合対応 MOD-START
                                strAssort = "Y"
                            Else
                                '特許と実用の何れかが不明の場合対応・・・2011/7/15 修正

                                '特許と実用の何れかが不明の場合対応・・・2011/7/15
                                strAssort = "U"
                                ' 2017/6/21 フランス国P換算番号対応_ 仏国追加証の一部のKEYは -> 「Y」から「U」に変換 '
                            End If
                            '2011/5/30 ドキュメントID生成不具合対応 MOD-START

                    End Select


                End If

            End If

            ' Only a fully parsed number reaches here; the serial is appended to all three keys
            ' and the results replace the fields together.
            strID = strID & strNo
            strDocID = strDocID & strNo
            strSearchKey = strSearchKey & strNo

            m_strAssort = strAssort
            m_strID = strID
            m_strDocID = strDocID
            m_strSearchKey = strSearchKey
            m_strPrefix = strPrefix
            m_strCountry = strCountry

        End Sub

        '***************************************************************************
        '機能： 入力された文字列が公表番号かどうかを判断する

        '返り値： True　-> 公表番号の場合
        '         False　-> 公報番号の場合

        '20110412 引数変数宣言
        '***************************************************************************
        Private Function IsKouhyou(ByVal strDocNo As String) As Boolean

            ' Takes the digit run directly after a hyphen at the very end and returns True only
            ' when it exceeds 500000. "2005-500001" gives True, while "2005-500000" and
            ' "2005-123456" give False. Text without a trailing hyphen and digits, or digits too
            ' large for Integer, gives False. Digits are narrowed after matching and before
            ' parsing.
            Dim strDocNoDo As String
            strDocNoDo = clsUtil.ConvHyphen(strDocNo)

            Dim mPatMatchNo As Match
            mPatMatchNo = Regex.Match("" & strDocNoDo, "-(\d+)$")

            If mPatMatchNo.Success = True Then
                Dim strNumber As String = clsUtil.ConvNarrowChar(mPatMatchNo.Groups(1).Value)
                Dim intNumber As Integer

                If Integer.TryParse(strNumber, intNumber) = True Then

                    If intNumber > 500000 Then
                        Return True
                    End If
                End If

            End If

            Return False

        End Function

#End Region


    End Class


#End Region

#Region "請求項語句クラス"

    '***************************************************************************
    ' 请求项语句、例外語句、受持語句Classです。
    '***************************************************************************
    ''' <summary>
    ''' 請求項語句クラス　情報を取得方法は4つあります
    ''' ・請求項語句のxmlファイルから取得
    ''' ・引数でDBから取得
    ''' ・add～でどれでも請求項語句、例外語句、受持語句作成可能
    ''' ・初期の場合　txtファイルから取得
    ''' </summary>
    Partial Public Class ClaimWordsInfo
#Region " Constフィールド "

        ''' <summary>
        ''' Version written into every saved XML file; GetClaimWordsInfo compares loaded files
        ''' against 4.4 and 4.6.
        ''' </summary>
        Private Const CLAIM_WORD_INFO_CURRENT_VERSION_MAJOR As Integer = 4
        Private Const CLAIM_WORD_INFO_CURRENT_VERSION_MINOR As Integer = 6

        '語句のタイプ
        Private Const EXCEPT_TYPE_EQUAL As String = "語句がこの語と一致する場合"
        ''' <summary>
        ''' Display labels that GetExceptTypeName and GetExceptTypeByName map to and from
        ''' EXCEPT_TYPE values; both directions compare these exact strings.
        ''' </summary>
        Private Const EXCEPT_TYPE_START As String = "語句がこの語で始まる場合"
        Private Const EXCEPT_TYPE_FINISH As String = "語句がこの語で終わる場合"
        Private Const EXCEPT_TYPE_INCLUDE As String = "語句にこの語が含まれている場合"

#End Region

#Region " フィールド "

        '例外語句
        Private m_dtExcept As DataTable
        '受持語句
        Private m_dtAccept As DataTable
        '単位
        Private m_dtUnit As DataTable
        '化学符号
        Private m_dtChemSign As DataTable
        '頻出語句警告の基準値（比率）
        Private m_dtAlertInfo As DataTable
        'プログラム内の情報バージョン
        Private m_verCurrent As Version
        '例外と受持語句
        Private m_strAcceptPtn As String = Nothing
        '親明細項目の最初文字ボタンに設定する語句
        Private m_strPrefixPtn As String = Nothing


#End Region

#Region " コンストラクタ "

        ''' <summary>
        ''' 請求項語句クラスのコンストラクタ
        ''' </summary>
        ''' <param name="blnFillInfo">請求項語句情報XMLファイルを読込む場合、Trueを指定（初期値＝True）</param>
        ''' <remarks></remarks>
        Public Sub New(Optional ByVal blnFillInfo As Boolean = True)
            'クラス定数
            SetInit()

            ' With blnFillInfo False, the instance keeps the empty tables from SetInit, ready for
            ' Add calls.
            If (blnFillInfo) Then
                'XMLファイルがある場合、XMLファイルから
                'XMLファイルない場合、Txtファイルから
                GetClaimWordsInfo()
            End If

        End Sub

#End Region

#Region " プロパティ "

        '' ''' <summary>
        '' ''' 例外語句を取得
        '' ''' </summary>
        '' ''' <returns>DataTable</returns>
        '' ''' <remarks></remarks>
        Public ReadOnly Property dtExcept() As DataTable
            Get
                Return m_dtExcept
            End Get
        End Property

        '' ''' <summary>
        '' ''' 受持語句を取得
        '' ''' </summary>
        '' ''' <returns>DataTable</returns>
        '' ''' <remarks></remarks>
        Public ReadOnly Property dtAccept(Optional ByVal blnAddProgrammedWord As Boolean = True) As DataTable
            Get
                ' Returns a fresh copy on every read, so the programmed words added here, and any
                ' edits by the caller, never reach m_dtAccept or the saved XML.
                Dim dtReturn As DataTable = m_dtAccept.Copy
                If blnAddProgrammedWord = True Then
                    'プログラムが自動的に存在すべきのアクセプトワードを読み込む場合
                    AddProgrammedAcceptWord(dtReturn)
                End If
                dtAccept = dtReturn
            End Get
        End Property

        ''' <summary>
        ''' 受持語句を取得 (dtAccept)
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal blnAddProgrammedWord As Boolean) As DataTable
            Get
                ' Default property, so instance(True) is the same as dtAccept(True).
                Return dtAccept(blnAddProgrammedWord)
            End Get
        End Property

        '' ''' <summary>
        '' ''' 単位を取得
        '' ''' </summary>
        '' ''' <returns>DataTable</returns>
        '' ''' <remarks></remarks>
        Public ReadOnly Property dtUnit() As DataTable
            Get
                Return m_dtUnit
            End Get
        End Property
        '' ''' <summary>
        '' ''' 化学符号を取得
        '' ''' </summary>
        '' ''' <returns>DataTable</returns>
        '' ''' <remarks></remarks>
        Public ReadOnly Property dtChemSign() As DataTable
            Get
                Return m_dtChemSign
            End Get
        End Property
        Public Property Limit_E() As Integer
            Get
                ' Both limits live in row 0 of the alert table, whose columns are String typed.
                ' The getter converts back with CType, and both getter and setter fail if that row
                ' is absent.
                Return CType(m_dtAlertInfo.Rows(0)(KEY_LEVEL_E_RATIO_LIMIT), Integer)
            End Get
            Set(ByVal Value As Integer)
                m_dtAlertInfo.Rows(0)(KEY_LEVEL_E_RATIO_LIMIT) = Value
            End Set
        End Property
        Public Property Limit_W() As Integer
            Get
                Return CType(m_dtAlertInfo.Rows(0)(KEY_LEVEL_W_RATIO_LIMIT), Integer)
            End Get
            Set(ByVal Value As Integer)
                m_dtAlertInfo.Rows(0)(KEY_LEVEL_W_RATIO_LIMIT) = Value
            End Set
        End Property


        ''' <summary>
        ''' 親明細項目の最初文字ボタンに設定する語句を取得
        ''' </summary>
        ''' <returns>正規パターン</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PrefixPtn() As String
            Get
                ' Nothing marks the pattern as not yet built; it is filled on first read.
                If (m_strPrefixPtn Is Nothing) Then
                    GetPrefixPtn()
                End If
                Return m_strPrefixPtn
            End Get
        End Property

        ''' <summary>
        ''' 例外と受持語句を取得
        ''' </summary>
        ''' <returns>正規パターン</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AcceptPtn() As String
            Get
                ' Cached until AddAcceptWord, ClearAcceptWord or GetClaimWordsInfo sets it back to
                ' Nothing.
                If (m_strAcceptPtn Is Nothing) Then
                    GetAcceptPtn()
                End If
                Return m_strAcceptPtn
            End Get
        End Property

        ''' <summary>
        ''' XMLファイル作成や処理を行う場合、一番最初にそれを
        ''' </summary>
        ''' <value></value>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property XMLFileName() As String
            Get
                ' Reading this property has a side effect: when the file is missing, the current
                ' tables are written to it first, so the returned path normally points at an
                ' existing file.
                Dim filename As String = GetXMLFileName()
                If Not IO.File.Exists(filename) Then
                    '保存していないことで、XMLファイルないから、保存処理を行う
                    Me.SaveClaimWordsInfo()
                End If
                Return filename
            End Get
        End Property


#End Region

#Region " 請求項語句を取得 "

        ''' <summary>
        ''' 請求項語句を取得する場合
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub GetClaimWordsInfo()
            Dim dsWordsInfo As New DataSet

            ' These flags tell AddInitExcept what to do. With no XML file, init reading stays on
            ' and the version is unconfirmed. A readable file turns init reading off and confirms
            ' the version. An old file that needs repair turns both back and schedules a save.
            Dim blnInitInfoNeedRead As Boolean = True   'txtファイルを読込必要より
            Dim blnVersionOK As Boolean = False         '該当バージョン対象
            Dim blnOldInfoFixed As Boolean = False      '古いIP, validation

            ' Tables are reset first, so anything absent from the file stays an empty table with
            ' the expected columns. This includes the unit and chemical-sign tables for files
            ' older than 4.4.
            Try
                'テーブルを作成
                CreateEmptyClaimWordsInfoTables()

                Dim filename As String = GetXMLFileName()

                If (System.IO.File.Exists(filename)) Then

                    blnInitInfoNeedRead = False

                    'XMLファイルから必要な情報を取得
                    dsWordsInfo.ReadXml(filename, XmlReadMode.ReadSchema)

                    'Version
                    Dim dtVersion As DataTable = dsWordsInfo.Tables("VERSION")
                    ' Row 0 of VERSION supplies MAJOR and MINOR; a file without it throws and
                    ' lands in the Catch.
                    Dim drVersion As DataRow = dtVersion.Rows(0)
                    Dim verXml As Version = New Version(CInt(drVersion("MAJOR")), CInt(drVersion("MINOR")))

                    ' Tables from the file replace the empty ones. The USE column is added when
                    ' absent and blank values become the True string, so every exception word from
                    ' an older file starts enabled.
                    m_dtExcept = dsWordsInfo.Tables(TABLE_EXCEPT_WORDS)

                    'Userコラムがない場合、
                    If m_dtExcept.Columns.Contains(KEY_USE) = False Then

                        'コラムを追加
                        m_dtExcept.Columns.Add(KEY_USE, GetType(System.String))
                    End If

                    For Each drExcept As DataRow In m_dtExcept.Rows
                        If "" & drExcept(KEY_USE) = "" Then
                            drExcept(KEY_USE) = clsUtil.ConvBlnToStr(True)
                        End If
                    Next
                    ' AcceptChanges keeps the defaulted USE values from counting as pending edits.
                    m_dtExcept.AcceptChanges()

                    m_dtAccept = dsWordsInfo.Tables(TABLE_ACCEPT_WORDS)
                    m_dtAlertInfo = dsWordsInfo.Tables(TABLE_ALERT_INFO)

                    If verXml >= New Version(4, 4) Then
                        m_dtUnit = dsWordsInfo.Tables(TABLE_UNIT)
                        m_dtChemSign = dsWordsInfo.Tables(TABLE_CHEM_SIGN)
                    End If

                    blnVersionOK = True

                    ' Only in the PatStoryW assembly is a file below 4.6 whose last write is after
                    ' a fixed timestamp re-initialized. Init reading is forced, the version is
                    ' treated as not OK, and the repaired result is saved.
                    If My.Application.Info.AssemblyName = "PatStoryW" AndAlso verXml < New Version(4, 6) Then

                        '古いxmlファイル（改行コードあってもスペースが生成されない）の場合、デフォルトの情報を更新する・・・2014/10/14
                        Dim writeTime As DateTime

                        'xmdファイルの更新日を確認する
                        writeTime = System.IO.File.GetLastWriteTime(filename)

                        If writeTime > New DateTime(2022, 1, 21, 15, 30, 0) Then
                            blnInitInfoNeedRead = True
                            blnVersionOK = False
                            blnOldInfoFixed = True
                        End If
                    End If


                End If

                Me.AddInitExcept(blnInitInfoNeedRead, blnVersionOK)

                ' Saving writes m_verCurrent, so the repaired file reads as 4.6 next time and
                ' skips this repair.
                If blnOldInfoFixed Then
                    '古いIPのValidationも変換・・・2014/10/14
                    SaveClaimWordsInfo()
                End If
            Catch ex As Exception
                ' Any exception, whether from reading, AddInitExcept or saving, discards what was
                ' loaded and leaves fresh tables from CreateEmptyClaimWordsInfoTables. The Finally
                ' clears the cached accept pattern either way.
                CreateEmptyClaimWordsInfoTables()
            Finally
                'キャッシュ情報をClear
                m_strAcceptPtn = Nothing
            End Try

        End Sub

#End Region ' ClaimWordsInfo必要な情報を取得

#Region " 例外語句タイプの名稱を取得する "
        ''' <summary>
        ''' 	例外語句タイプの名稱を取得する
        ''' </summary>
        ''' <param name="strType">例外語句タイプのＩＤ</param>
        ''' <returns>例外語句タイプの名稱</returns>
        ''' <remarks></remarks>
        Public Function GetExceptTypeName(ByVal strType As String) As String
            ' Maps an EXCEPT_TYPE value, compared in its string form, to its label; any other
            ' string gives "". GetExceptTypeByName is the reverse.
            Select Case strType
                Case CStr(EXCEPT_TYPE.Equal)
                    Return EXCEPT_TYPE_EQUAL
                Case CStr(EXCEPT_TYPE.Start)
                    Return EXCEPT_TYPE_START
                Case CStr(EXCEPT_TYPE.Finish)
                    Return EXCEPT_TYPE_FINISH
                Case CStr(EXCEPT_TYPE.Include)
                    Return EXCEPT_TYPE_INCLUDE
                Case Else
                    Return ""
            End Select
        End Function
#End Region ' 例外語句タイプの名稱を取得する

#Region " 例外語句タイプを名稱で取得する "
        ''' <summary>
        ''' 	例外語句タイプを名稱で取得する
        ''' </summary>
        ''' <param name="strName">例外語句タイプの名稱</param>
        ''' <returns>例外語句タイプのＩＤ</returns>
        ''' <remarks></remarks>
        Public Shared Function GetExceptTypeByName(ByVal strName As String) As String
            ' Shared, so a label can be resolved without an instance; unknown labels give "".
            Select Case strName
                Case EXCEPT_TYPE_EQUAL
                    Return CStr(EXCEPT_TYPE.Equal)
                Case EXCEPT_TYPE_START
                    Return CStr(EXCEPT_TYPE.Start)
                Case EXCEPT_TYPE_FINISH
                    Return CStr(EXCEPT_TYPE.Finish)
                Case EXCEPT_TYPE_INCLUDE
                    Return CStr(EXCEPT_TYPE.Include)
                Case Else
                    Return ""
            End Select
        End Function
#End Region

#Region " add～でどれでも請求項語句、例外語句、受持語句作成可能 "

        ''' <summary>
        ''' 例外語句を追加する
        ''' </summary>
        ''' <param name="strWord"></param>
        ''' <param name="strType"></param>
        ''' <param name="blnUse"></param>
        ''' <returns>True:売れたら追加成功</returns>
        ''' <remarks></remarks>
        Public Function AddExceptWord(ByVal strWord As String, ByVal strType As String, ByVal blnUse As Boolean, Optional ByVal blnNoChangeIfExist As Boolean = False) As Boolean
            Dim blnAdded As Boolean = False
            Dim blnModified As Boolean = False
            Dim blnMoved As Boolean = False
            Dim blnNothingToDo As Boolean = False
            Dim blnUnchange As Boolean = False

            ' Words are trimmed before lookup and storage, so " abc " and "abc" are the same
            ' entry.
            strWord = Trim(strWord)
            ' A word counts as present only with the same type; the same word under another type
            ' is added as a new row.
            Dim drExceptColl As DataRow() = m_dtExcept.Select("WORD " & clsUtil.ConvSQLChar_WhereEqual(strWord, False) & _
                        " AND EXCEPT_TYPE " & clsUtil.ConvSQLChar_WhereEqual(strType, False))
            Dim drExcept As DataRow
            ' New row: stored with its USE flag and committed. Only this path returns True.
            If drExceptColl.Length = 0 Then
                drExcept = m_dtExcept.NewRow
                drExcept(KEY_USE) = CType(clsUtil.ConvBlnToStr(blnUse), String)
                drExcept(KEY_WORD) = strWord
                drExcept(KEY_EXCEPT_TYPE) = strType
                m_dtExcept.Rows.Add(drExcept)
                m_dtExcept.AcceptChanges()
                blnAdded = True
            Else
                ' Existing word: with blnNoChangeIfExist nothing changes. Otherwise every matching
                ' row takes the new USE flag, left uncommitted, and the call returns False.
                If blnNoChangeIfExist Then
                Else
                    For Each drExcept In drExceptColl
                        drExcept(KEY_USE) = CType(clsUtil.ConvBlnToStr(blnUse), String)
                    Next
                End If
            End If

            '追加された場合、Trueを返す
            Return blnAdded
        End Function

        ''' <summary>
        ''' 受持語句を追加する
        ''' </summary>
        ''' <param name="strWord"></param>
        ''' <remarks></remarks>
        Public Sub AddAcceptWord(ByVal strWord As String)
            ' Words are appended without a duplicate check. Clearing m_strAcceptPtn makes
            ' AcceptPtn rebuild on its next read.
            Dim drAccept As DataRow = m_dtAccept.NewRow
            drAccept(KEY_WORD) = Trim(strWord)
            m_dtAccept.Rows.Add(drAccept)
            m_dtAccept.AcceptChanges()

            '受持語句Patternをクリア
            m_strAcceptPtn = Nothing
        End Sub

        ''' <summary>
        ''' 単位を追加する
        ''' </summary>
        ''' <param name="strUnit"></param>
        ''' <remarks></remarks>
        Public Sub AddUnit(ByVal strUnit As String)
            ' Appended trimmed with no duplicate check, unlike AddExceptWord; the same holds for
            ' AddChemSign.
            Dim drUnit As DataRow = m_dtUnit.NewRow
            drUnit(KEY_WORD) = Trim(strUnit)
            m_dtUnit.Rows.Add(drUnit)
            m_dtUnit.AcceptChanges()
        End Sub

        ''' <summary>
        ''' 化学符号を追加する
        ''' </summary>
        ''' <param name="strSign"></param>
        ''' <remarks></remarks>
        Public Sub AddChemSign(ByVal strSign As String)
            Dim drChemSign As DataRow = m_dtChemSign.NewRow
            drChemSign(KEY_WORD) = Trim(strSign)
            m_dtChemSign.Rows.Add(drChemSign)
            m_dtChemSign.AcceptChanges()
        End Sub

#End Region

#Region " 前の情報を全部クリア "

        ''' <summary>
        ''' 前の情報を全部クリア、 例外語句を
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearExceptWord()
            ' Of the Clear methods, only ClearAcceptWord also drops a cached pattern; the others
            ' just empty their table and commit.
            m_dtExcept.Rows.Clear()
            m_dtExcept.AcceptChanges()
        End Sub

        ''' <summary>
        ''' 前の情報を全部クリア、 受持語句を
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearAcceptWord()
            m_dtAccept.Rows.Clear()
            m_dtAccept.AcceptChanges()
            m_strAcceptPtn = Nothing
        End Sub

        ''' <summary>
        ''' 単位をクリア
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearUnit()
            m_dtUnit.Rows.Clear()
            m_dtUnit.AcceptChanges()
        End Sub

        ''' <summary>
        ''' 化学符号をクリア
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearChemSign()
            m_dtChemSign.Rows.Clear()
            m_dtChemSign.AcceptChanges()
        End Sub

#End Region

#Region " 請求項語句をXMLで保存 "

        ''' <summary>
        ''' 請求項語句をXMLで保存
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveClaimWordsInfo()
            'XMLファイル保存先のPATH
            Dim claimWordsFilepath As String = GetXMLFileName()
            ' A new DataSet is built on each save from the five tables plus a version table for
            ' m_verCurrent, so a file loaded at an older version is rewritten as the current one.
            ' The schema is written as well, so ReadXml with ReadSchema restores the same columns.
            ' The existing file is overwritten.
            Dim dsClaimInfo As DataSet = New DataSet

            'データセット名を登録
            dsClaimInfo.DataSetName = DATASET_CLAIM_WORDS_INFO

            'Merge Version
            Dim dtVersion As DataTable
            dtVersion = GetdtVersion(m_verCurrent)
            dsClaimInfo.Merge(dtVersion)

            'Merge Except words
            dsClaimInfo.Merge(m_dtExcept)
            'Merge accept words
            dsClaimInfo.Merge(m_dtAccept)
            'Merge Alerte words
            dsClaimInfo.Merge(m_dtAlertInfo)

            dsClaimInfo.Merge(m_dtUnit)
            dsClaimInfo.Merge(m_dtChemSign)

            dsClaimInfo.WriteXml(claimWordsFilepath, XmlWriteMode.WriteSchema)

        End Sub

#End Region

#Region " 必要なPrivateサブルーチン "

#Region " よく使う定数等を設定 "

        Private Sub SetInit()
            ' Fixes the version this instance will save and creates empty tables, so every table
            ' field is set before GetClaimWordsInfo runs.
            m_verCurrent = New Version(CLAIM_WORD_INFO_CURRENT_VERSION_MAJOR, _
                                       CLAIM_WORD_INFO_CURRENT_VERSION_MINOR)
            CreateEmptyClaimWordsInfoTables()

        End Sub

#End Region

#Region "空のDatatableを作成"

        ''' <summary>
        ''' Used both at construction and as the failure fallback. Each table gets its TableName,
        ''' and both the XML load and the save find tables by those names. The alert limits are
        ''' stored in String columns.
        ''' </summary>
        Private Sub CreateEmptyClaimWordsInfoTables()

            '例外語句100%
            m_dtExcept = New DataTable
            m_dtExcept.TableName = TABLE_EXCEPT_WORDS
            m_dtExcept.Columns.Add(KEY_USE, GetType(System.String))
            m_dtExcept.Columns.Add(KEY_WORD, GetType(System.String))
            m_dtExcept.Columns.Add(KEY_EXCEPT_TYPE, GetType(System.String))

            m_dtExcept.AcceptChanges()

            '受持語句
            m_dtAccept = New DataTable
            m_dtAccept.TableName = TABLE_ACCEPT_WORDS
            m_dtAccept.Columns.Add(KEY_WORD, GetType(System.String))

            m_dtAccept.AcceptChanges()

            '単位
            m_dtUnit = New DataTable
            m_dtUnit.TableName = TABLE_UNIT
            m_dtUnit.Columns.Add(KEY_WORD, GetType(System.String))
            m_dtUnit.AcceptChanges()

            '化学符号
            m_dtChemSign = New DataTable
            m_dtChemSign.TableName = TABLE_CHEM_SIGN
            m_dtChemSign.Columns.Add(KEY_WORD, GetType(System.String))
            m_dtChemSign.AcceptChanges()

            'アラートの基準情報
            m_dtAlertInfo = New DataTable
            m_dtAlertInfo.TableName = TABLE_ALERT_INFO
            m_dtAlertInfo.Columns.Add(KEY_LEVEL_E_RATIO_LIMIT, GetType(System.String))
            m_dtAlertInfo.Columns.Add(KEY_LEVEL_W_RATIO_LIMIT, GetType(System.String))

            AddInitAlertInfo()

            m_dtAlertInfo.AcceptChanges()

        End Sub


#End Region

#End Region

    End Class

    ''' <summary>
    ''' Holds one document item number with its label word; IsNumeric, ItemNumPart and DisplayNo are
    ''' computed once in the constructor.
    ''' </summary>
    Public Class DocItemNo


#Region " ドキュメント項目No【1-0001】 "
        Private m_strIDWord As String = ""
        Private m_strItemNo As String = ""
        Private m_strDisplayNo As String = ""
        Private m_intItemNum As Integer = 0
        Private m_blnIsNumeric As Boolean

#End Region


#Region " コンストラクタ "

        Public Sub New(ByVal strIDWord As String, ByVal strItemNo As String)
            m_strIDWord = strIDWord
            m_strItemNo = strItemNo

            Dim strItemNoDo As String

            ' The narrowed text is used only for the checks; DisplayNo keeps the original strings.
            strItemNoDo = "" & clsUtil.ConvNarrowChar(m_strItemNo)

            m_blnIsNumeric = Regex.IsMatch("" & strItemNoDo, "^\d+$")

            'クリーニング済みの項目NO【1-0010】から、数値を取得【1】
            Dim mPatMatch As Match = Regex.Match(strItemNoDo, "^\d+")
            ' For "1-0010", IsNumeric is False, ItemNumPart is 1 and DisplayNo is "【" + IDWord +
            ' "1-0010】". For "12", IsNumeric is True and the part is 12. No leading digits, or a
            ' run too large for Integer, gives 0.
            If mPatMatch.Success = False OrElse Integer.TryParse(mPatMatch.Value, m_intItemNum) = False Then
                m_intItemNum = 0
            End If

            'クリーニング済みの項目NO【1-0010】から、表示用NO4【1-0010】を生成

            m_strDisplayNo = "【" & m_strIDWord & m_strItemNo & "】"

        End Sub

#End Region

#Region " プロパティ "

        Public ReadOnly Property IDWord() As String
            Get
                Return m_strIDWord
            End Get
        End Property

        Public ReadOnly Property ItemNo() As String
            Get
                Return m_strItemNo
            End Get
        End Property

        Public ReadOnly Property DisplayNo() As String
            Get
                Return m_strDisplayNo
            End Get
        End Property

        Public ReadOnly Property ItemNumPart() As Integer
            Get
                Return m_intItemNum
            End Get
        End Property

        Public ReadOnly Property IsNumeric() As Boolean
            Get
                Return m_blnIsNumeric
            End Get
        End Property

#End Region


    End Class

#End Region

End Class

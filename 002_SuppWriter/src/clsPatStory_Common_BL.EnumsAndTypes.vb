' Declares shared enumerations, two interfaces and three helper classes nested in
' clsPatStory_Common_BL. UnitTextInfo keeps a unit, value and sample as strings and turns the
' value into a Decimal only when asked. SearchKeyWordHistory reads a keyword list from an XML file
' under the local application path when it is constructed. Each AddHistory call then puts the
' newest entry first, drops earlier entries that differ only in whitespace, cuts the list to
' twenty and rewrites the whole file. PartialMatchPara holds match-length settings; lengths that
' go through its check and fall outside 1 to 10 are reset to 1.
Partial Public Class clsPatStory_Common_BL

#Region "Enum"

    '-------------------------------------------------------------------------------
    ' 引用文献区分
    '-------------------------------------------------------------------------------
    Enum BIBLIOGRAPHY
        PatentDoc
        NotPatentDoc
    End Enum

    '-------------------------------------------------------------------------------
    ' サインサンプル候補抽出元の先頭文字
    '-------------------------------------------------------------------------------
    Enum SIGN_SAMPLE_TARGET_FIRST_CHAR

        ''' <summary>全ての文字</summary>
        Any

        ''' <summary>数字のみ</summary>
        NumberOnly

        ''' <summary>大文字のみ</summary>
        UpperOnly

        ''' <summary>数字・大文字のいずれか</summary>
        NumberOrUpper

        ''' <summary>小文字・大文字以外</summary>
        TestForLCase
    End Enum

    ''' <summary>図の文字列検索・変換の角度</summary>
    Enum IMAGE_ANGLE
        ''' <summary>元のまま検索・変換</summary>
        Angle0 = 0

        ''' <summary>右に90度回転して検索・変換</summary>
        Angle90 = 1

        ''' <summary>180度回転して検索・変換</summary>
        Angle180 = 2

        ''' <summary>左に90度回転して検索・変換</summary>
        Angle270 = 3
    End Enum

    ''' <summary>図の見出し行の指定</summary>
    Enum IMAGE_TYPE
        ''' <summary>
        ''' Figure is the first member, so it is 0 and is the value of any IMAGE_TYPE variable that
        ''' was never assigned.
        ''' </summary>
        Figure
        ''' <summary>
        ''' Table is 1 here but 0 in TABLE_ETC, so converting between the two enums by casting the
        ''' number would map Table to Chem; convert by name instead.
        ''' </summary>
        Table
        Chem
        Math
        ''' <summary>
        ''' (検索ファイル指定時)図か図表か判定がつかない場合
        ''' </summary>
        Unknown
    End Enum

    ''' <summary>画像の回転角度</summary>
    Enum IMAGE_ROTATION
        ''' <summary>回転無し</summary>
        None

        ''' <summary>右回転90度</summary>
        Rotate90

        ''' <summary>右回転180度</summary>
        Rotate180

        ''' <summary>右回転270度</summary>
        Rotate270
    End Enum

    ''' <summary>
    ''' 要約書で編集する項目
    ''' </summary>
    Enum SUMMARY
        Subject
        Method
        SelectFigure
    End Enum

    ' Word書類でファイル一覧に表示可能な拡張子
    Enum AVAILABLE_WORD_FILE_EXT
        ''' <summary>
        ''' None is 0, so an AVAILABLE_WORD_FILE_EXT variable that was never assigned reads as None
        ''' rather than as a Word extension.
        ''' </summary>
        None
        Doc
        Docx
    End Enum

    ' 検索種別
    Enum THESAURUS_SEARCH_TYPE
        First
        Last
        Include
        ''' <summary>
        ''' The brackets only escape the identifier; code refers to this member as Exact.
        ''' </summary>
        [Exact]
    End Enum

    ''' <summary>
    ''' 図表等の種別
    ''' </summary>
    Enum TABLE_ETC
        ''' <summary>
        ''' Values here run from 0 (Table) to 2 (Math), while in IMAGE_TYPE the same names run from
        ''' 1 to 3.
        ''' </summary>
        Table
        Chem
        Math
    End Enum

    ''' <summary>
    ''' ヘルプページの表示上の種別
    ''' </summary>
    Enum HELP_TYPE
        Form
        Tips
    End Enum

#End Region

#Region "Interface"
    ' フォームにGetHelpButtonControlを提供するインターフェイス
    Interface IHelpButtonControlForm
        ReadOnly Property HelpKey As String
        ReadOnly Property Hash As String
    End Interface

    ' 符号抽出条件用クラスの一部をまとめたインターフェイス
    Interface ISignInfo
        ReadOnly Property AllowHiragana As Boolean
        ReadOnly Property AllowStartAlpha As Boolean
        ReadOnly Property HiraganaMaxLength As Integer
        ReadOnly Property HiraganaRepeat As Integer
        ReadOnly Property NameMaxLength As Integer
    End Interface
#End Region

#Region "Class"

    ' 単位付きの値を保持するクラス
    Public Class UnitTextInfo

        '==========================================================================
        ' はじめに定義
        '==========================================================================
        Sub New(ByVal strUnit As String, ByVal strValue As String, ByVal strSample As String)
            ' The three strings are stored as given, with no check; the value is parsed only when
            ' GetNumericValue is called.
            MyClass.m_strUnit = strUnit
            MyClass.m_strValue = strValue
            MyClass.m_strSample = strSample
        End Sub

        '==========================================================================
        ' プロパティ定義用メンバー変数
        '==========================================================================
        Private m_strUnit As String
        Private m_strValue As String
        Private m_strSample As String

        '==========================================================================
        ' プロパティの定義
        '==========================================================================
        ReadOnly Property Unit As String
            Get
                Return m_strUnit
            End Get
        End Property

        ReadOnly Property Value As String
            Get
                Return m_strValue
            End Get
        End Property

        ReadOnly Property Sample As String
            Get
                Return m_strSample
            End Get
        End Property

        '==========================================================================
        ' Valueを数値に変換して返す
        '==========================================================================
        Public Function GetNumericValue() As Decimal
            ' Starts at 0, which is also the result for text that fails to parse, so a real "0"
            ' and unparsable text cannot be told apart.
            Dim tmpDec As Decimal = 0

            Dim tmpValue As String = clsUtil.ConvNarrowChar(m_strValue)

            ' Commas are removed before parsing, so "1,234.5" becomes "1234.5" and returns 1234.5;
            ' Decimal.TryParse then uses the current culture.
            tmpValue = Replace(tmpValue, ",", "")
            If Decimal.TryParse(tmpValue, tmpDec) Then
                Return tmpDec
            Else
                Return 0
            End If
        End Function
    End Class

    ' 検索キーワード履歴保存クラス
    Public Class SearchKeyWordHistory
        '==========================================================================
        ' はじめに定義
        '==========================================================================
        Sub New(Optional ByVal strXml As String = "", Optional ByVal blnAllowBlank As Boolean = False)

            ' An empty name falls back to history.xml; Path.Combine returns strXml itself when it
            ' is already a rooted path.
            If strXml = "" Then
                strXml = DEFAULT_HISTORY_XML
            End If

            MyClass.m_strXML = IO.Path.Combine(clsUtil.GetLocalAppPath(""), strXml)

            ' AllowBlank is set before loading, but only AddHistory reads it; entries loaded from
            ' the file are not filtered.
            MyClass.AllowBlank = blnAllowBlank

            ' Loading in the constructor means KeyWords shows the saved history as soon as the
            ' object exists.
            LoadHistory()
        End Sub
        '==========================================================================
        ' メンバー変数の定義
        '==========================================================================
        Private Const DEFAULT_HISTORY_XML = "history.xml"
        Private Const KEY_TABLE_NAME = "HISTORY"
        Private Const KEY_KEYWORDS = "KEYWORDS"
        ''' <summary>
        ''' The cap is applied only when saving, so a file holding more than 20 rows keeps all of
        ''' them in memory until the next AddHistory.
        ''' </summary>
        Private Const KEEP_MAX_COUNT = 20

        Private m_strXML As String
        Private m_lstKeyWords As New List(Of String)
        '==========================================================================
        ' プロパティの定義
        '==========================================================================
        ReadOnly Property KeyWords As String()
            Get
                ' ToArray returns a new array, so changing it does not alter the stored history.
                Return m_lstKeyWords.ToArray
            End Get
        End Property

        Property AllowBlank As Boolean = False
        '==========================================================================
        ' ロード
        '==========================================================================
        Sub LoadHistory()
            Dim tmpDst As DataSet
            Dim tmpTbl As DataTable

            ' With no file yet, the list stays as it is, which is empty on first use.
            If Not (IO.File.Exists(MyClass.m_strXML)) Then
                Exit Sub
            End If
            '
            Try
                ' Every exception after this point is swallowed; for example, a file with no
                ' HISTORY table gives a Nothing table, and the failure leaves only the rows added
                ' so far.
                m_lstKeyWords.Clear()
                '
                tmpDst = New DataSet
                tmpDst.ReadXml(MyClass.m_strXML, XmlReadMode.ReadSchema)

                tmpTbl = tmpDst.Tables(KEY_TABLE_NAME)
                '
                For cnt As Integer = 0 To tmpTbl.Rows.Count - 1
                    ' Concatenating with "" turns the cell object into a String before it is
                    ' added.
                    m_lstKeyWords.Add("" & tmpTbl.Rows(cnt).Item(KEY_KEYWORDS))
                Next
            Catch ex As Exception

            End Try
        End Sub

        Sub AddHistory(ByVal strKeyWords As String)

            ' With AllowBlank False an empty string is ignored; with True it is stored and
            ' de-duplicated like any other keyword.
            If Not AllowBlank AndAlso strKeyWords = "" Then
                Exit Sub
            End If

            Dim tmpLst As List(Of String)
            ' Entries are compared by pattern, not by exact text. If trimming leaves "foo  bar"
            ' and "foo" Tab "bar", both become "foo" LF "bar" and count as the same search.
            tmpLst = m_lstKeyWords.FindAll(Function(x) GetKeyWordPtn(x) = GetKeyWordPtn(strKeyWords))

            For Each tmpStrOld As String In tmpLst
                m_lstKeyWords.Remove(tmpStrOld)
            Next

            ' The new text goes first with its original spacing and replaces any equivalent older
            ' entries, so the list stays newest-first without repeats.
            m_lstKeyWords.Insert(0, strKeyWords)

            ' Table形に整形
            SaveHistoryTable()
        End Sub

        Private Function GetKeyWordPtn(ByVal strKeyWords As String) As String
            Dim tmpStr As String
            tmpStr = "" & clsUtil.TrimMultiLine(strKeyWords)
            ' Every run of whitespace, including line breaks, collapses to a single LF, so only
            ' the word sequence matters.
            tmpStr = System.Text.RegularExpressions.Regex.Replace(tmpStr, "\s+", vbLf)
            Return tmpStr
        End Function

        Private Sub SaveHistoryTable()

            Dim tmpDst As New DataSet
            ' Trimming comes first, so the saved file and the in-memory list both end up with at
            ' most 20 entries.
            KeepHistory()

            Dim tmpTbl As New DataTable
            tmpTbl.TableName = KEY_TABLE_NAME
            tmpTbl.Columns.Add(KEY_KEYWORDS, GetType(String))

            tmpTbl.AcceptChanges()
            '
            For Each tmpStrNew As String In m_lstKeyWords
                tmpTbl.Rows.Add(tmpStrNew)
            Next

            ' Merge puts the table into the DataSet under the name HISTORY, which LoadHistory
            ' looks for.
            tmpDst.Merge(tmpTbl)
            ' WriteSchema pairs with ReadSchema in LoadHistory so the KEYWORDS column comes back
            ' as String. The file is overwritten on each save, and a write error is not caught
            ' here, so it reaches the AddHistory caller.
            tmpDst.WriteXml(MyClass.m_strXML, XmlWriteMode.WriteSchema)
        End Sub

        Private Sub KeepHistory()
            ' Walks backwards so that RemoveAt does not shift entries still to be visited; when
            ' Count is at most KEEP_MAX_COUNT the loop body never runs.
            For intIdx As Integer = m_lstKeyWords.Count - 1 To KEEP_MAX_COUNT Step -1
                ' With 23 entries, indices 22, 21 and 20 are removed, leaving indices 0 to 19,
                ' which are the 20 newest.
                m_lstKeyWords.RemoveAt(intIdx)
            Next
        End Sub


    End Class

    ''' <summary>後方一致検索結果に対するパラメータ</summary>
    Public Class PartialMatchPara
        '==========================================================================
        ' 定義
        '==========================================================================
        Private Const DEFAULT_LENGTH As Integer = 1
        ''' <summary>
        ''' Lengths that go through CheckUnmatchWordLength must lie between DEFAULT_LENGTH (1) and
        ''' this value.
        ''' </summary>
        Private Const MAX_LENGTH As Integer = 10

        '==========================================================================
        ' メンバー変数の定義
        '==========================================================================
        Private m_blnReqUnmatchWordLength As Boolean
        Private m_intAllowUnmatchTopWordLength As Integer
        Private m_intAllowUnmatchEndWordLength As Integer

        '==========================================================================
        ' プロパティの定義
        '==========================================================================
        ''' <summary>前方不一致文字の文字数の必要性 True:一致が必要</summary>
        Property ReqUnmatchWordLength As Boolean
            Get
                Return m_blnReqUnmatchWordLength
            End Get
            Set(value As Boolean)
                m_blnReqUnmatchWordLength = value
            End Set
        End Property

        ''' <summary>前方不一致文字の文字数</summary>
        Property AllowUnmatchTopWordLength As Integer
            Get
                Return m_intAllowUnmatchTopWordLength
            End Get
            Set(value As Integer)
                ' The setter passes the value through CheckUnmatchWordLength, so assigning 0
                ' stores 1.
                m_intAllowUnmatchTopWordLength = CheckUnmatchWordLength(value)
            End Set
        End Property

        ''' <summary>後方不一致文字の文字数</summary>
        Property AllowUnmatchEndWordLength As Integer
            Get
                Return m_intAllowUnmatchEndWordLength
            End Get
            Set(value As Integer)
                ' This setter stores the value as given without CheckUnmatchWordLength; only the
                ' constructor applies the 1-to-10 check to the end length.
                m_intAllowUnmatchEndWordLength = value
            End Set
        End Property

        '==========================================================================
        ' はじめに定義
        '==========================================================================
        Sub New(Optional ByVal blnReqUnmatchWordLength As Boolean = False, _
                Optional intAllowUnmatchTopWordLength As Integer = DEFAULT_LENGTH, _
                Optional intAllowUnmatchEndWordLength As Integer = DEFAULT_LENGTH)

            m_blnReqUnmatchWordLength = blnReqUnmatchWordLength

            ' Both lengths are checked here; for example, New(False, 0, 15) stores 1 for both.
            m_intAllowUnmatchTopWordLength = CheckUnmatchWordLength(intAllowUnmatchTopWordLength)
            m_intAllowUnmatchEndWordLength = CheckUnmatchWordLength(intAllowUnmatchEndWordLength)
        End Sub

        '==========================================================================
        ' 前方・後方不一致文字長の設定の有効性チェック
        '==========================================================================
        Private Function CheckUnmatchWordLength(ByVal intLength As Integer) As Integer
            ' A value out of range is replaced by 1 rather than pulled to the nearest bound, so 11
            ' becomes 1, not 10.
            If intLength < DEFAULT_LENGTH OrElse intLength > MAX_LENGTH Then
                Return DEFAULT_LENGTH
            End If

            Return intLength
        End Function
    End Class

#End Region

End Class

' Finds groups of synonyms or antonyms that occur together in a text, and kanji and Arabic
' numerals in it that denote the same value. The word groups are loaded from and saved to an XML
' DataSet file. The constructor fills the kanji numeral tables, then loads both group lists,
' falling back to a temporary data file under the application base path when the given file is
' absent or unreadable. CheckWords walks each enabled group and keeps groups with two or more
' hits; for synonyms it adds numeral pairs, then drops results wholly contained in a larger one.
' SaveFile writes both lists back with a version table and records the path in the user settings,
' so the parameterless constructor reopens that file.
Imports System.Text.RegularExpressions
Imports System.IO

Public Class SynonymEtcChecker
    '類語、反対語チェック クラス

    Public Const CONFIG_FILE_EXT As String = ".scfg"
    Public Const CONFIG_FILE_DIALOG_FILTER As String = "指定語句設定ファイル(*.scfg)|*.scfg"

    '最新バージョン
    Private Const CURRENT_VERSION_MAJOR As Integer = 1
    Private Const CURRENT_VERSION_MINOR As Integer = 0

    ''' <summary>
    ''' Read from the application base path when no usable path is given or the given file fails to
    ''' load.
    ''' </summary>
    Private Const TEMP_DATA_FILE As String = "synonymetc.tmp"

    ''' <summary>
    ''' SaveFile writes and LoadFile reads these table names and column keys, so renaming any of
    ''' them stops earlier files from loading.
    ''' </summary>
    Private Const TABLE_SYNONYM_HEADER As String = "SYNONYM_HEADER"
    Private Const TABLE_ANTONYM_HEADER As String = "ANTONYM_HEADER"
    Private Const TABLE_SYNONYM_WORDS As String = "SYNONYM_WORDS"
    Private Const TABLE_ANTONYM_WORDS As String = "ANTONYM_WORDS"

    Private Const KEY_GROUP_ID As String = "GROUP_ID"
    Private Const KEY_SYSTEM_DEFAULT As String = "SYSTEM_DEFAULT"
    Private Const KEY_USE As String = "USE"
    Private Const KEY_KEYWORD As String = "KEYWORD"

    '2015/8/20
    Private Const PREFIX_USER As String = "U" 'ユーザー定義のグループＩＤはこの文字列に番号を結合する
    '2015/8/20end

    Private m_lstSynonym As New List(Of SynonymEtcCheckWords)
    Private m_lstAntonym As New List(Of SynonymEtcCheckWords)

    Private m_verCurrent As New Version(CURRENT_VERSION_MAJOR, CURRENT_VERSION_MINOR)

    ''' <summary>
    ''' Each pattern string is its list joined with no separator, placed inside a regex character
    ''' class. A character's index in its list is its power or digit value, so list order matters.
    ''' </summary>
    Private m_strCNumOdrPtn As String = ""  '漢数字の単位を含む正規表現パターン文字列
    Private m_lstCNumOdr As New List(Of String)    '漢数字の単位のリスト
    Private m_strCNumSubOdrPtn As String = ""  '漢数字の単位中の単位を含む正規表現パターン文字列
    Private m_lstCNumSubOdr As New List(Of String)    '漢数字の単位中の単位のリスト
    Private m_strCNumCharPtn As String = ""  '漢数字の単位中の数字を含む正規表現パターン文字列
    Private m_lstCNumChar As New List(Of String)    '漢数字の単位中の数字のリスト

    Private m_strXmlFile As String = ""

#Region "Public Functions"
    Public Sub New()
        ' Reads the last saved path from the user settings table; concatenating with an empty
        ' string turns a missing entry into an empty path, which makes SetInit read the temporary
        ' file.
        SetInit("" & m_htParaUser("SYNONYM_ETC_DATA_PATH"))
    End Sub

    Public Sub New(strFile As String)
        SetInit(strFile)
    End Sub

    Private Sub SetInit(strFile As String)
        m_lstCNumOdr.Clear()
        m_lstCNumSubOdr.Clear()
        m_lstCNumChar.Clear()
        ' 万, 億 and 兆 at indexes 0 to 2 give the multipliers 10^4, 10^8 and 10^12 in
        ' ConvCNumToANum.
        m_lstCNumOdr.Add("万")
        m_lstCNumOdr.Add("億")
        m_lstCNumOdr.Add("兆")
        m_strCNumOdrPtn = String.Join("", m_lstCNumOdr.ToArray)
        ' 十, 百 and 千 at indexes 0 to 2 give the multipliers 10, 100 and 1000.
        m_lstCNumSubOdr.Add("十")
        m_lstCNumSubOdr.Add("百")
        m_lstCNumSubOdr.Add("千")
        m_strCNumSubOdrPtn = String.Join("", m_lstCNumSubOdr.ToArray)
        ' Position in this list is the digit value, from 〇 as 0 to 九 as 9.
        m_lstCNumChar.Add("〇")
        m_lstCNumChar.Add("一")
        m_lstCNumChar.Add("二")
        m_lstCNumChar.Add("三")
        m_lstCNumChar.Add("四")
        m_lstCNumChar.Add("五")
        m_lstCNumChar.Add("六")
        m_lstCNumChar.Add("七")
        m_lstCNumChar.Add("八")
        m_lstCNumChar.Add("九")
        m_strCNumCharPtn = String.Join("", m_lstCNumChar.ToArray)

        Dim tmpPath As String = IO.Path.Combine(clsUtil.GetBasePath, TEMP_DATA_FILE)
        Dim goodFlg As Boolean
        Dim targetFile = tmpPath
        ' goodFlg is True only for a non-empty path to an existing file; otherwise the temporary
        ' file is read and DataFile stays empty.
        goodFlg = ExistXmlFile(strFile)
        If goodFlg Then
            'ファイル指定があり、正しく存在している場合
            targetFile = strFile
        End If
        Try
            LoadFile(targetFile)
            If goodFlg Then
                m_strXmlFile = strFile
            End If
        Catch ex As Exception
            ' LoadFile may have appended some groups before it threw, so both lists are emptied
            ' before the retry to avoid mixing two files.
            m_lstSynonym.Clear()
            m_lstAntonym.Clear()
            ' If the temporary file is missing too, the object starts with empty lists and no
            ' DataFile.
            If System.IO.File.Exists(tmpPath) Then
                '一時データファイルが存在したらそれを読み込んでみる
                LoadFile(tmpPath)
                If goodFlg Then
                    ' The extension comparison ignores case, so ".SCFG" also qualifies.
                    If LCase(Path.GetExtension(strFile)) = LCase(CONFIG_FILE_EXT) Then
                        '正しい拡張子を持ったファイルが読み込みに失敗した場合は
                        'そのパスをデータファイルに収める
                        m_strXmlFile = strFile
                    End If
                End If
            End If
        End Try
    End Sub

    Public ReadOnly Property SynonymList As List(Of SynonymEtcCheckWords)
        Get
            ' Returns the live list, not a copy, so edits by the caller change what CheckWords
            ' reads and SaveFile writes.
            Return m_lstSynonym
        End Get
    End Property
    Public ReadOnly Property AntonymList As List(Of SynonymEtcCheckWords)
        Get
            Return m_lstAntonym
        End Get
    End Property
    Public ReadOnly Property DataFile As String
        Get
            Return m_strXmlFile
        End Get
    End Property

    ''' <summary>
    ''' チェック設定ファイルを保存する
    ''' </summary>
    ''' <param name="strFile">ファイルパス 空文字の場合最後にロードまたは保存したファイルに保存する</param>
    ''' <remarks></remarks>
    Public Sub SaveFile(Optional strFile As String = "")
        Dim targetFile = strFile
        If targetFile = "" Then
            '空文字の場合は現在のファイルに上書き
            targetFile = m_strXmlFile
        End If
        ' With no argument and no loaded or saved path, nothing is written and the settings stay
        ' untouched.
        If targetFile = "" Then
            Exit Sub
        End If
        Using dtsAll = New DataSet
            Dim dtHeaderSynonym, dtWordsSynonym As DataTable
            dtHeaderSynonym = GetEmptyHeaderTable(TABLE_SYNONYM_HEADER)
            dtWordsSynonym = GetEmptyWordsTable(TABLE_SYNONYM_WORDS)
            Dim dtHeaderAntonym, dtWordsAntonym As DataTable
            dtHeaderAntonym = GetEmptyHeaderTable(TABLE_ANTONYM_HEADER)
            dtWordsAntonym = GetEmptyWordsTable(TABLE_ANTONYM_WORDS)
            ' LoadFile later reads a table named VERSION with MAJOR and MINOR columns from the
            ' written file.
            Dim dtVersion = clsPatStory_Common_BL.GetdtVersion(m_verCurrent)

            AddDataToTable(m_lstSynonym, dtHeaderSynonym, dtWordsSynonym)
            AddDataToTable(m_lstAntonym, dtHeaderAntonym, dtWordsAntonym)

            dtsAll.Merge(dtVersion)
            dtsAll.Merge(dtHeaderSynonym)
            dtsAll.Merge(dtWordsSynonym)
            dtsAll.Merge(dtHeaderAntonym)
            dtsAll.Merge(dtWordsAntonym)
            ' WriteSchema stores column types with the data, so LoadFile, reading with ReadSchema,
            ' gets SYSTEM_DEFAULT and USE back as Boolean.
            dtsAll.WriteXml(targetFile, XmlWriteMode.WriteSchema)
        End Using

        ' Only after a successful write does the path become DataFile and get saved as
        ' SYNONYM_ETC_DATA_PATH, which the parameterless constructor reads next time.
        m_strXmlFile = targetFile
        m_htParaUser("SYNONYM_ETC_DATA_PATH") = m_strXmlFile
        clsUtil.SaveAppUserPara(m_htParaUser)
    End Sub

    Private Function ExistXmlFile(strFile As String) As Boolean
        ' True only for a non-empty path that File.Exists reports as present.
        If strFile = "" Then
            Return False
        Else
            If File.Exists(strFile) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region

#Region "AddDataTo Datatable Functions"
    Private Sub AddDataToTable(lstTgt As List(Of SynonymEtcCheckWords), dtHdr As DataTable, dtWds As DataTable)
        ' Writes one header row per group and one word row per keyword, linked by GROUP_ID.
        ' Sorting SystemDefault descending puts True first, so system groups come before user
        ' groups, each set ordered by GroupNo.
        Dim orderByLst = From c In lstTgt _
            Order By c.SystemDefault Descending, c.GroupNo
        Dim newHdr As DataRow
        For Each st As SynonymEtcCheckWords In orderByLst
            newHdr = dtHdr.NewRow
            newHdr(KEY_GROUP_ID) = st.GroupID
            newHdr(KEY_SYSTEM_DEFAULT) = st.SystemDefault
            newHdr(KEY_USE) = st.Use
            dtHdr.Rows.Add(newHdr)
            Dim strword As String
            Dim strAddingWord As String
            Dim newWord As DataRow
            For Each strword In st.KeyWords
                ' Trimming only decides whether to skip a blank keyword; the row stores the
                ' untrimmed word.
                strAddingWord = Trim(strword)
                If strAddingWord <> "" Then
                    newWord = dtWds.NewRow
                    newWord(KEY_GROUP_ID) = st.GroupID
                    newWord(KEY_KEYWORD) = strword
                    dtWds.Rows.Add(newWord)
                End If
            Next
        Next
    End Sub
#End Region

#Region "Check Words"
    ''' <summary>
    ''' 類語チェック
    ''' </summary>
    ''' <param name="strText">対象文字列</param>
    ''' <returns>類語のリスト</returns>
    ''' <remarks></remarks>
    Public Function CheckSynonymWords(strText As String) As List(Of List(Of String))
        Return CheckWords(strText, True)
    End Function

    ''' <summary>
    ''' 対義語チェック
    ''' </summary>
    ''' <param name="strText">対象文字列</param>
    ''' <returns>対義語のリスト</returns>
    ''' <remarks></remarks>
    Public Function CheckAntonymWords(strText As String) As List(Of List(Of String))
        Return CheckWords(strText, False)
    End Function

    Public Enum KEYWORD_TYPE As Integer
        Synonym
        Antonym
    End Enum

    ''' <summary>
    ''' 類語・対義語検出
    ''' </summary>
    ''' <param name="strText">テキスト</param>
    ''' <param name="blnCheckSynonym">Trueの場合は類語、Falseの場合は対義語を検出</param>
    ''' <returns>検出対象ワードのリスト</returns>
    ''' <remarks>検出対象ワードは、1つのテキスト内に複数入っている場合にリスト化して返す</remarks>
    Public Function CheckWords(strText As String, blnCheckSynonym As Boolean, Optional ByRef lstNumbers As List(Of String) = Nothing) As List(Of List(Of String))
        ' lstNumbers is replaced with a new list of every distinct numeral run, but only on the
        ' synonym path; for antonyms it is left as passed.
        Dim lstResult As New List(Of List(Of String))

        Dim lstTarget As List(Of SynonymEtcCheckWords) = m_lstAntonym '対象辞書
        If blnCheckSynonym Then
            lstTarget = m_lstSynonym
        End If

        ' Groups whose Use flag is False are skipped entirely.
        Dim query = From st As SynonymEtcCheckWords In lstTarget _
                    Where st.Use

        Dim lstRes As List(Of String)
        For Each st As SynonymEtcCheckWords In query
            lstRes = New List(Of String)
            ' Orders the keywords longest first after clsUtil.ConvWideChar, and Distinct below
            ' drops duplicates; the order matters because of the replacement that follows.
            Dim qWds = From c In st.KeyWords Order By c.Length Descending _
                       Select clsUtil.ConvWideChar(c)
            ' Concatenating with an empty string turns a Nothing text into an empty one before it
            ' reaches Regex.
            Dim workText = strText & ""
            Dim prnWords As String
            For Each strword As String In qWds.Distinct
                prnWords = clsUtil.GetWideNarrowPattern(strword, True)
                If Regex.IsMatch(workText, prnWords) Then
                    lstRes.Add(strword)
                    ' Each hit is replaced by a line feed, so a shorter keyword inside a longer
                    ' one already found is not counted again. For example, with keywords ABC and
                    ' AB, the text ABC yields only ABC.
                    workText = Regex.Replace(workText, prnWords, vbLf)
                End If
            Next
            ' A group counts only when two or more of its distinct keywords appear; a single hit
            ' is no finding.
            If lstRes.Count > 1 Then
                lstResult.Add(lstRes)
            End If
        Next

        If blnCheckSynonym Then
            '類語の場合は漢数字——算用数字がマッチするか調査
            '   例：百五十万——1500000　など
            lstResult.AddRange(GetCANumCharPair(strText, lstNumbers))
        End If

        '入っている語句が多い順でソート
        lstResult = lstResult.OrderByDescending(Function(l) l.Count).ToList

        ' The results are sorted by size, so only earlier lists are tested as containers of later
        ' ones. A later list whose every word is in an earlier one is removed, and of two lists
        ' with equal contents the second goes.
        If lstResult.Count > 1 Then
            '1つのリストの内容物が同一のリストの内容物をすべて含んでいる場合、含まれる側を削除する
            Dim lstRemove As New List(Of List(Of String))
            Dim lstIncludes As List(Of String)
            Dim lstIncluded As List(Of String)
            Dim isLastIndex As Integer = lstResult.Count
            For intIncluded = 0 To isLastIndex - 2
                lstIncluded = lstResult(intIncluded)
                For intIncludes = intIncluded + 1 To isLastIndex - 1
                    lstIncludes = lstResult(intIncludes)
                    If Me.IncludedEachResult(lstIncluded, lstIncludes) Then
                        lstRemove.Add(lstIncludes)
                    End If
                Next
            Next
            ' Removal waits until both loops end so the indexes above stay valid. List.Remove
            ' compares lists by reference, so the exact contained list is dropped even when
            ' another list has equal contents.
            For Each lstDel As List(Of String) In lstRemove
                lstResult.Remove(lstDel)
            Next
        End If
        Return lstResult
    End Function
    Public Shared Function CreateUserGroupID(intIndex As Integer) As String
        ' Prefixes PREFIX_USER to the number; for example, 3 gives U3.
        Return PREFIX_USER & intIndex.ToString
    End Function

    '2015/8/20end

#End Region

#Region "Load/Save Functions"
    ''' <summary>
    ''' 既存データファイル読み込み
    ''' </summary>
    ''' <param name="strFile">ファイルパス</param>
    ''' <remarks></remarks>
    Private Sub LoadFile(strFile As String)
        ' Reads the file with its embedded schema and appends groups to both lists. A malformed
        ' file, a missing table or an empty VERSION table throws, which SetInit catches for the
        ' first file it tries.
        Using dtsAll = New DataSet

            dtsAll.ReadXml(strFile, XmlReadMode.ReadSchema)
            Dim dtVersion As DataTable = dtsAll.Tables("VERSION") '最終バージョン記録
            Dim drVersion As DataRow = dtVersion.Rows(0)
            Dim verVersion As New Version(drVersion("MAJOR"), drVersion("MINOR"))

            AddDataFromTable(m_lstSynonym, dtsAll.Tables(TABLE_SYNONYM_HEADER), dtsAll.Tables(TABLE_SYNONYM_WORDS))
            AddDataFromTable(m_lstAntonym, dtsAll.Tables(TABLE_ANTONYM_HEADER), dtsAll.Tables(TABLE_ANTONYM_WORDS))
        End Using
    End Sub

    Private Sub AddDataFromTable(lstTgt As List(Of SynonymEtcCheckWords), dtHdr As DataTable, dtWds As DataTable)
        ' Turns header rows into groups keyed by GROUP_ID, then attaches word rows to their group,
        ' appending the result to lstTgt without clearing it. A repeated GROUP_ID makes
        ' Dictionary.Add throw, and word rows whose group has no header are dropped.
        Dim dstList As New Dictionary(Of String, SynonymEtcCheckWords)
        For Each dr As DataRow In dtHdr.Rows
            '各グループ毎にインスタンスを生成し、ディクショナリに入れる
            Dim strKey = "" & dr(KEY_GROUP_ID)
            ' The group starts with Nothing for its words; AddKeyWord fills them below.
            Dim newInst = New SynonymEtcCheckWords(strKey, dr(KEY_SYSTEM_DEFAULT), dr(KEY_USE), Nothing)
            dstList.Add(strKey, newInst)
        Next
        For Each dr As DataRow In dtWds.Rows
            Dim strKey = "" & dr(KEY_GROUP_ID)
            If dstList.ContainsKey(strKey) Then
                'キーワードデータの分類先のキーがヘッダーにあればキーワードを追加
                Dim inst As SynonymEtcCheckWords = dstList(strKey)
                inst.AddKeyWord("" & dr(KEY_KEYWORD))
            End If
        Next
        For Each keySyn As String In dstList.Keys
            lstTgt.Add(dstList(keySyn))
        Next
    End Sub

#Region "Create Empty DataTables"
    Private Function GetEmptyHeaderTable(strTableName As String) As DataTable
        ' Column names and types must match those used by AddDataToTable and AddDataFromTable;
        ' AcceptChanges leaves the empty table with no pending changes.
        Dim dt As New DataTable
        dt.TableName = strTableName
        dt.Columns.Add(KEY_GROUP_ID, GetType(String))
        dt.Columns.Add(KEY_SYSTEM_DEFAULT, GetType(Boolean))
        dt.Columns.Add(KEY_USE, GetType(Boolean))
        dt.AcceptChanges()

        Return dt
    End Function
    Private Function GetEmptyWordsTable(strTableName As String) As DataTable
        Dim dt As New DataTable
        dt.TableName = strTableName
        dt.Columns.Add(KEY_GROUP_ID, GetType(String))
        dt.Columns.Add(KEY_KEYWORD, GetType(String))
        dt.AcceptChanges()

        Return dt
    End Function

#End Region

#End Region


#Region "Utility Functions for Checking words"
    ''' <summary>
    ''' 格納するリストに語句を追加する
    ''' </summary>
    ''' <param name="lstTgt">語句を追加するリストオブジェクト</param>
    ''' <param name="strGroupID">グループID</param>
    ''' <param name="blnSystemDefault">システム規定内部設定語句フラグ</param>
    ''' <param name="blnUse">マスタ語句使用フラグ</param>
    ''' <param name="lstWord">語句リスト</param>
    ''' <remarks></remarks>
    Private Sub AddWords(lstTgt As List(Of SynonymEtcCheckWords), strGroupID As String, blnSystemDefault As Boolean, blnUse As Boolean, lstWord As IEnumerable(Of String))
        ' Uses the same constructor argument order as AddDataFromTable.
        lstTgt.Add(New SynonymEtcCheckWords(strGroupID, blnSystemDefault, blnUse, lstWord))
    End Sub

    ''' <summary>
    ''' 2つのリストの内容比較
    ''' </summary>
    ''' <param name="lst1">リスト1</param>
    ''' <param name="lst2">リスト2</param>
    ''' <returns>リスト1にリスト2の内容物がすべて含まれる場合True</returns>
    ''' <remarks></remarks>
    Private Function IncludedEachResult(lst1 As List(Of String), lst2 As List(Of String)) As Boolean
        'リスト1がリスト2の内容物をすべて含んでいるかどうか
        For Each strClue As String In lst2
            ' Returns at the first word of lst2 missing from lst1; an empty lst2 counts as
            ' contained.
            If Not lst1.Contains(strClue) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' 対象文字列中に漢数字と算用数字があったら対とみなす
    ''' </summary>
    ''' <param name="strText">対象文字列</param>
    ''' <returns>漢数字と算用数字の配列のリスト</returns>
    ''' <remarks></remarks>
    Private Function GetCANumCharPair(strText As String, ByRef lstNumbers As List(Of String)) As List(Of List(Of String))
        ' Groups numerals by value: each key is a converted Arabic number, and its list holds that
        ' form first, then every kanji spelling that converts to the same value.
        Dim lstResult As New List(Of List(Of String))
        lstNumbers = New List(Of String)
        Dim dicData As New Dictionary(Of String, List(Of String))

        '算用数字の取得
        Dim mt As MatchCollection = Regex.Matches("" & strText, "\d+")
        Dim mtc As Match
        Dim strValue As String
        Dim lstC As List(Of String)
        For Each mtc In mt
            strValue = clsUtil.ConvWideChar(mtc.Value)
            If Not dicData.ContainsKey(strValue) Then
                lstC = New List(Of String)
                lstC.Add(strValue)
                dicData.Add(strValue, lstC)
                lstNumbers.Add(strValue)
            End If
        Next

        Dim dchkDuplication As New Dictionary(Of String, String)

        '漢数字の取得
        '   単位がひとつの算用数字を含まない場合があるため、算用数字の取得とは別に行う
        Dim strPtn As String = "[" & m_strCNumOdrPtn & m_strCNumSubOdrPtn & m_strCNumCharPtn & "]+"
        mt = Regex.Matches("" & strText, strPtn)
        For Each mtc In mt
            Dim strSyn As String = mtc.Value
            If Not dchkDuplication.ContainsKey(strSyn) Then
                '今までに取得していない漢数字なら
                dchkDuplication.Add(strSyn, strSyn)
                ' Every distinct kanji run is reported in lstNumbers, even one that ConvCNumToANum
                ' cannot convert.
                lstNumbers.Add(strSyn)

                '漢数字を算用数字に変換
                Dim strNum = ConvCNumToANum(strSyn)
                If strNum <> "" Then
                    ' A kanji value with no matching Arabic number still gets a list, which is
                    ' kept only if another spelling of the same value appears.
                    If dicData.ContainsKey(strNum) Then
                        lstC = dicData(strNum)
                    Else
                        lstC = New List(Of String)
                        dicData.Add(strNum, lstC)
                    End If
                    lstC.Add(strSyn)
                End If
            End If
        Next

        Dim keySyn As String
        For Each keySyn In dicData.Keys
            lstC = dicData(keySyn)
            ' Only values written in two or more forms become a result; for example, 2003 and 二千三
            ' in one text give a pair holding the converted 2003 and 二千三.
            If lstC.Count > 1 Then
                lstResult.Add(lstC)
            End If
        Next

        Return lstResult
    End Function

    ''' <summary>
    ''' 漢数字は算用数字に変換
    ''' </summary>
    ''' <param name="strCNum">変換する漢数字の文字列</param>
    ''' <returns>漢数字に対応する算用数字</returns>
    ''' <remarks>変換できない場合は空文字を返す</remarks>
    Public Function ConvCNumToANum(strCNum As String) As String
        ' Splits the text after each 万, 億 or 兆 into sections and reads 十, 百 and 千 inside each
        ' section. Each section's value is multiplied by its power of 10000 and the products are
        ' summed. For example, 二千三 has no large unit, so it is one section with multiplier 1: 二千
        ' gives 2×1000 and 三 gives 3, for 2003. Any broken rule sets blnSkip, and the result is
        ' then the empty string.
        Dim strTgtPtn As String '    漢数字を単位ごとに区切った文字列

        Dim strOdrPtn As String = "[" & m_strCNumOdrPtn & "]"
        Dim strSubPtn As String = "[" & m_strCNumSubOdrPtn & "]"

        Dim strResult As String = "" '            変換した算用数字
        Dim blnSkip As Boolean = False '          変換を止めたらTrue
        Dim lngTotal As Long = 0 '                4桁刻みの計算結果を「万・億・兆」単位で足した最終結果

        ' $& puts back the matched unit and the line feed follows it, so each part ends with its
        ' unit; for example, 三万五 becomes the parts 三万 and 五.
        strTgtPtn = Regex.Replace(strCNum, strOdrPtn, "$&" & vbLf)
        Dim strs() As String = Split(strTgtPtn, vbLf)

        For Each strOdrPart As String In strs   '<-$&である"[万億兆]"を含んだ形の文字列
            If strOdrPart = "" Then
                Continue For
            End If
            Dim strOdr As String = strOdrPart '                                     単位に相当する漢数字
            Dim lngOdr As Long = 1 '                                                単位を現す倍数
            Dim strSrchOdr As String = Right(strOdrPart, 1)  '単位を検索する文字列
            Dim isOdr As Integer = m_lstCNumOdr.FindIndex(Function(x) x = strSrchOdr)   '単位のFind結果
            If isOdr >= 0 Then
                ' Indexes 0, 1 and 2 give 10^4, 10^8 and 10^12; the Double from ^ is converted
                ' implicitly to Long.
                lngOdr = 10 ^ ((isOdr + 1) * 4)
                strOdr = Left(strOdr, strOdr.Length - 1)
                ' A bare unit such as 万 means one of that unit.
                If strOdr = "" Then
                    strOdr = "一"
                End If
            End If

            'lngOdrがその前より大きくない場合はこれ以降は無意味
            If lngTotal > 0 AndAlso lngOdr >= lngTotal Then
                blnSkip = True
                Exit For
            End If

            Dim intCOdr As Integer = 0 '                                    単位内の計算結果

            ' The same split is repeated inside a section, after each 十, 百 or 千.
            Dim strSubOdrPart As String = Regex.Replace(strOdr, strSubPtn, "$&" & vbLf)
            Dim strSubOdrs() As String = Split(strSubOdrPart, vbLf)
            For Each strSubOdr As String In strSubOdrs
                If strSubOdr = "" Then
                    Continue For
                End If
                Dim strSOdr As String = strSubOdr '                        単位中の単位（十，百，千)
                Dim intSOdr As Integer = 1 '                               倍数
                Dim strSrchSOdr As String = Right(strSubOdr, 1) '          単位中の単位を検索する文字列
                Dim isSOdr As Integer = m_lstCNumSubOdr.FindIndex(Function(x) x = strSrchSOdr)
                If isSOdr >= 0 Then
                    ' Gives 10, 100 or 1000 for 十, 百 or 千; a part without one of them keeps
                    ' multiplier 1 and is read as plain digits.
                    intSOdr = 10 ^ (isSOdr + 1)
                    strSOdr = Left(strSOdr, strSOdr.Length - 1)
                    If strSOdr = "" Then
                        strSOdr = "一"
                    End If
                End If

                'intSOdrがその前より大きくない場合はこれ以降は無意味 
                If intCOdr > 0 AndAlso intSOdr >= intCOdr Then
                    blnSkip = True '                                        変換を止めたらTrue
                    Exit For
                End If

                '単位中の単位（十，百，千)の前に数字が2文字以上ある場合は変換しない
                If intSOdr > 1 AndAlso strSOdr.Length > 1 Then
                    blnSkip = True
                    Exit For
                End If

                '漢数字を数字に変換
                Dim strDigit As String = ""
                ' Each character's index in the digit list becomes one decimal digit; any other
                ' character aborts the conversion.
                For i = 1 To strSOdr.Length
                    Dim strChr As String = Mid(strSOdr, i, 1)
                    Dim int1Digit As Integer = m_lstCNumChar.FindIndex(Function(x) x = strChr)
                    If int1Digit < 0 Then
                        blnSkip = True
                        Exit For
                    Else
                        strDigit = strDigit & int1Digit.ToString
                    End If
                Next

                If blnSkip Then
                    Exit For
                End If

                Dim intDigitValue As Integer
                ' A digit string too long for Integer fails TryParse and aborts the conversion.
                If Not Integer.TryParse(strDigit, intDigitValue) Then
                    blnSkip = True
                    Exit For
                End If
                intCOdr = intCOdr + (intSOdr * intDigitValue)
            Next

            If blnSkip Then
                Exit For
            End If
            ' Adds the section in Long arithmetic; for example, 三万五 adds 3×10000, then 5×1, for
            ' 30005.
            lngTotal = lngTotal + (lngOdr * intCOdr)
        Next

        ' An empty input has no non-empty parts, so it yields the zero value rather than an empty
        ' string.
        If Not blnSkip Then
            strResult = clsUtil.ConvWideChar(lngTotal.ToString)
        End If

        Return strResult
    End Function


#End Region
End Class

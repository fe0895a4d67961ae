' Supplies the claim-words collection's setup helpers, several data holders, a highlight-colour
' allocator and a recent-files list kept in an XML file. AddInitExcept seeds exclusion words
' through AddExceptWord. GetPrefixPtn and GetAcceptPtn later read the exclusion and accept tables
' and turn them into regex alternations stored in m_strPrefixPtn and m_strAcceptPtn. ClaimWords
' and WordCountInfo carry one claim's text and the word lists counted from it. HilightTextColor
' hands out palette colours per key and remembers them in a history so that a repeated key gets
' the same colour. RecentFiles loads its table in the constructor, and AddFileInfo updates it,
' trims it through KeepRecentData and writes it back.
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic

Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports System.Int16

Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Linq

Partial Public Class clsPatStory_Common_BL

    '----------------------------------------------------------------------
    ' 用途: クレーム用語集合
    '----------------------------------------------------------------------
    Partial Public Class ClaimWordsInfo

        ''' <summary>
        ''' GetPrefixPtn compares the stored type column with CStr of a member, which gives the
        ''' member's number as text (Equal "0", Start "1", Finish "2", Include "3", Num "4"), so
        ''' inserting or reordering members changes which stored rows match.
        ''' </summary>
        Public Enum EXCEPT_TYPE
            Equal
            Start
            Finish
            Include
            Num
        End Enum

        '----------------------------------------------------------------------
        ' 用途: 除外語の設定
        '----------------------------------------------------------------------
        Private Sub AddInitExcept(ByVal blnUse As Boolean, _
                ByVal blnNoChangeIfExist As Boolean)

            ' Both flags are passed unchanged to AddExceptWord for every word here except the last
            ' one; the first word is the CLAIM_KEY constant rather than a literal.
            Call Me.AddExceptWord(CLAIM_KEY, EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("予", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("約", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("従", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("有", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("項", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)

            Call Me.AddExceptWord("特徴", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("記載", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("備", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("設", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)

            Call Me.AddExceptWord("少", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("何", EXCEPT_TYPE.Equal, blnUse, blnNoChangeIfExist)

            ' Words registered as Start are the ones GetPrefixPtn gathers into m_strPrefixPtn,
            ' provided their use flag converts to True.
            Call Me.AddExceptWord("前記", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("上記", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("前述", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("上述", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("当該", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("該", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("各", EXCEPT_TYPE.Start, blnUse, blnNoChangeIfExist)

            Call Me.AddExceptWord("等", EXCEPT_TYPE.Finish, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("内", EXCEPT_TYPE.Finish, blnUse, blnNoChangeIfExist)

            Call Me.AddExceptWord("又", EXCEPT_TYPE.Finish, blnUse, blnNoChangeIfExist)
            Call Me.AddExceptWord("及", EXCEPT_TYPE.Finish, blnUse, blnNoChangeIfExist)

            Call Me.AddExceptWord("乃至", EXCEPT_TYPE.Include, blnUse, blnNoChangeIfExist)

            ' This word is passed True for the second flag whatever the caller supplied in
            ' blnNoChangeIfExist.
            Call Me.AddExceptWord("一項", EXCEPT_TYPE.Equal, blnUse, True)
        End Sub

        '----------------------------------------------------------------------
        ' 用途: 初期設定があったら追加
        '----------------------------------------------------------------------
        Private Sub AddInitAlertInfo()

            Dim drNew As DataRow

            ' Exactly one row is added, with the two ratio limits set to 50 and 75; AcceptChanges
            ' then marks it unchanged so it does not count as a pending edit.
            drNew = m_dtAlertInfo.NewRow()

            drNew.Item(KEY_LEVEL_E_RATIO_LIMIT) = 50
            drNew.Item(KEY_LEVEL_W_RATIO_LIMIT) = 75

            m_dtAlertInfo.Rows.Add(drNew)
            m_dtAlertInfo.AcceptChanges()
        End Sub
        '----------------------------------------------------------------------
        ' 用途: PatStoryで用意している承認語を追加
        '----------------------------------------------------------------------
        Private Sub AddProgrammedAcceptWord(ByVal dtAccept As DataTable)

            ' Rows.Add with a single value fills the table's first column, so this depends on the
            ' word column being first in dtAccept.
            dtAccept.Rows.Add("該当")

            dtAccept.AcceptChanges()

        End Sub

        '----------------------------------------------------------------------
        ' 用途: 承認用語正規表現取得
        '----------------------------------------------------------------------
        Private Sub GetAcceptPtn()

            Dim lstRet As List(Of String)
            Dim lstEachAcceptWord As List(Of String)
            Dim strEachAcceptWord As String

            ' Prefixing "" turns a DBNull cell into an empty string instead of failing in CStr.
            lstRet = (From r As DataRow In m_dtAccept.Rows _
                        Select CStr("" & r.Item(KEY_WORD)) _
                        ).ToList
            ' Sorting longest-first puts longer words earlier in the alternation, and regex
            ' alternation tries branches left to right, so with "AB" and "ABC" both registered the
            ' pattern matches "ABC" whole instead of stopping at "AB"; Distinct then drops
            ' repeated words.
            lstEachAcceptWord = (From c As String In lstRet Order By c.Length Descending).Distinct.ToList

            ' The pattern is rebuilt from scratch on each call, so it reflects only the rows
            ' present now; with no non-empty words it stays "".
            m_strAcceptPtn = ""
            For Each strEachAcceptWord In lstEachAcceptWord
                ' Blank words are skipped because an empty branch in an alternation would match at
                ' every position.
                If strEachAcceptWord <> "" Then
                    If m_strAcceptPtn <> "" Then
                        m_strAcceptPtn &= "|"
                    End If
                    ' Each word goes through clsUtil.GetWideNarrowPattern before being joined with
                    ' "|".
                    m_strAcceptPtn &= clsUtil.GetWideNarrowPattern(strEachAcceptWord, True)
                End If
            Next

        End Sub

        '----------------------------------------------------------------------
        ' 用途: 除外先頭用語正規表現取得
        '----------------------------------------------------------------------
        Private Sub GetPrefixPtn()

            Dim lstRet As List(Of String)
            Dim lstEachExceptWord As List(Of String)
            Dim strEachExceptWord As String

            ' Only rows whose use flag converts to True and whose type is Start contribute; other
            ' types are ignored here.
            lstRet = (From r As DataRow In m_dtExcept.Rows _
                            Where clsUtil.ConvStrToBln("" & r.Item(KEY_USE)) AndAlso _
                                r.Item(KEY_EXCEPT_TYPE) = CStr(EXCEPT_TYPE.Start) _
                            Select CStr("" & r.Item(KEY_WORD)) _
                            ).ToList
            ' The same longest-first ordering as GetAcceptPtn, so a longer prefix wins over a
            ' shorter one it begins with.
            lstEachExceptWord = (From c As String In lstRet Order By c.Length Descending).Distinct.ToList

            m_strPrefixPtn = ""
            For Each strEachExceptWord In lstEachExceptWord
                ' Empty words are skipped so the alternation never gets an empty branch.
                If strEachExceptWord <> "" Then
                    If m_strPrefixPtn <> "" Then
                        m_strPrefixPtn &= "|"
                    End If
                    m_strPrefixPtn &= clsUtil.GetWideNarrowPattern(strEachExceptWord, True)
                End If
            Next

        End Sub

        '----------------------------------------------------------------------
        ' 用途: ファイル名取得
        '----------------------------------------------------------------------
        Private Function GetXMLFileName() As String

            Dim strFile As String
            Dim strAsmName As String

            ' The comparison ignores case, so "suppwriter" keeps its own name, while any other
            ' assembly name, such as "Foo", is replaced by "PatStory" when the user folder is
            ' chosen.
            strAsmName = My.Application.Info.AssemblyName
            If LCase(strAsmName) <> LCase("SuppWriter") Then

                strAsmName = "PatStory"

            End If

            ' The XML file name is fixed by XML_CLAIM_WORDS_INFO; only the folder varies with the
            ' assembly name.
            strFile = Path.Combine(clsUtil.GetAppUserPath(strAsmName), XML_CLAIM_WORDS_INFO)

            GetXMLFileName = strFile

        End Function
    End Class

    '----------------------------------------------------------------------
    ' 用途: クレームワード情報
    '----------------------------------------------------------------------
    Public Class ClaimWords
        ''' <summary>
        ''' Holds one claim's identity, its full text and three word-count lists; the lists start
        ''' empty and are replaced only when the constructor receives a list.
        ''' </summary>
        Private m_intClaimNo As Integer
        Private m_strID As String
        Private m_lstClaimWords As New List(Of WordCountInfo)
        Private m_lstClaimNumUnit As New List(Of WordCountInfo)
        Private m_lstClaimChemSign As New List(Of WordCountInfo)
        Private m_strText As String

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New( _
                ByVal strID As String, _
                ByVal intClaimNo As Integer, _
                ByVal strText As String, _
                Optional ByVal lstClaimWords As List(Of WordCountInfo) = Nothing, _
                Optional ByVal lstClaimNumUnit As List(Of WordCountInfo) = Nothing, _
                Optional ByVal lstClaimChemSign As List(Of WordCountInfo) = Nothing _
            )

            ' ID, claim number and text are set once here; their properties are read-only.
            m_strID = strID
            m_intClaimNo = intClaimNo
            m_strText = strText

            ' When a list is passed, the field holds that same list object, not a copy, so later
            ' changes the caller makes to it show up through WordsList and the other list
            ' properties.
            Call Me.SetWordCountInfo(lstClaimWords, m_lstClaimWords)
            Call Me.SetWordCountInfo(lstClaimNumUnit, m_lstClaimNumUnit)
            Call Me.SetWordCountInfo(lstClaimChemSign, m_lstClaimChemSign)

        End Sub

        '----------------------------------------------------------------------
        ' 用途: ID
        '----------------------------------------------------------------------
        Public ReadOnly Property ID() As String
            Get
                ID = m_strID
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: クレーム番号
        '----------------------------------------------------------------------
        Public ReadOnly Property ClaimNo() As Integer
            Get
                ClaimNo = m_intClaimNo
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: クレーム全文テキスト
        '----------------------------------------------------------------------
        Public ReadOnly Property Text() As String
            Get
                Text = m_strText
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: クレーム用語リスト
        '----------------------------------------------------------------------
        Public ReadOnly Property WordsList() As List(Of WordCountInfo)
            Get
                ' Returns the internal list itself, so callers can add or remove entries on this
                ' claim directly.
                WordsList = m_lstClaimWords
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: クレーム数単位リスト
        '----------------------------------------------------------------------
        Public ReadOnly Property NumUnitList() As List(Of WordCountInfo)
            Get
                NumUnitList = m_lstClaimNumUnit
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: クレーム化学記号リスト
        '----------------------------------------------------------------------
        Public ReadOnly Property ChemSignList() As List(Of WordCountInfo)
            Get
                ChemSignList = m_lstClaimChemSign
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: 語カウント情報リスト設定
        '----------------------------------------------------------------------
        Private Sub SetWordCountInfo(ByVal lstRef As List(Of WordCountInfo), ByRef lstTarget As List(Of WordCountInfo))
            ' lstTarget is ByRef so the assignment replaces the caller's field; a Nothing argument
            ' leaves the field's default empty list in place.
            If lstRef IsNot Nothing Then
                lstTarget = lstRef
            End If
        End Sub

    End Class

    '----------------------------------------------------------------------
    ' 用途: 検索語カウント情報
    '----------------------------------------------------------------------
    Public Class WordCountInfo
        ''' <summary>
        ''' One counted word: its text, a count, the source strings that were merged into it, and an
        ''' optional super word.
        ''' </summary>
        Private m_strWord As String
        Private m_intCnt As Integer
        Private m_lstOriginalText As New List(Of String)
        Private m_strSuperWord As String

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New( _
                ByVal strWord As String, _
                Optional ByVal intCount As Integer = Nothing, _
                Optional ByVal lstOriginalText As List(Of String) = Nothing, _
                Optional ByVal strSuperWord As String = "" _
            )
            ' intCount defaults to Nothing, which for Integer is 0, so New("X") gives Count 0,
            ' OriginalTextList {"X"} and SuperWord "".
            m_strWord = strWord
            m_intCnt = intCount

            ' With no originals supplied, the word itself becomes the single original, so a
            ' freshly built instance has at least one entry.
            If lstOriginalText Is Nothing OrElse lstOriginalText.Count = 0 Then
                m_lstOriginalText.Add(strWord)
            Else
                ' AddRange copies the items into this instance's own list, so later edits to the
                ' caller's list do not reach it.
                m_lstOriginalText.AddRange(lstOriginalText)
            End If

            m_strSuperWord = strSuperWord
        End Sub

        '----------------------------------------------------------------------
        ' 用途: 語
        '----------------------------------------------------------------------
        Public ReadOnly Property Word() As String
            Get
                Word = m_strWord
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: カウント数
        '----------------------------------------------------------------------
        Public Property Count() As Integer
            Get
                Count = m_intCnt
            End Get
            Set(value As Integer)
                ' Count is writable so callers can accumulate occurrences after construction.
                m_intCnt = value
            End Set
        End Property

        '----------------------------------------------------------------------
        ' 用途: Wordに集約元だった字句たち
        '----------------------------------------------------------------------
        Public Property OriginalTextList() As List(Of String)
            Get
                OriginalTextList = m_lstOriginalText
            End Get
            Set(value As List(Of String))
                ' The setter replaces the list wholesale with whatever is assigned, including
                ' Nothing, so the at-least-one-entry state from the constructor holds only until
                ' this is used.
                m_lstOriginalText = value
            End Set
        End Property

        '----------------------------------------------------------------------
        ' 用途: Origins単語に対するSuper単語
        '----------------------------------------------------------------------
        Public Property SuperWord() As String
            Get
                SuperWord = m_strSuperWord
            End Get
            Set(value As String)
                m_strSuperWord = value
            End Set
        End Property

    End Class

    '----------------------------------------------------------------------
    ' 用途: 重要語句の文字色
    '----------------------------------------------------------------------
    Public Class HilightTextColor
        ''' <summary>
        ''' Index into m_lstColor of the last colour handed out; -1 means none yet.
        ''' </summary>
        Private m_intCnt As Integer = -1
        ''' <summary>
        ''' Palette to draw from, after excluded background colours are removed in AddTextColor.
        ''' </summary>
        Private m_lstColor As New List(Of TEXT_COLOR)
        ''' <summary>
        ''' Colours already assigned, one per key, seeded from the constructor's TEXT_COLOR array;
        ''' GetTextColor looks keys up here first.
        ''' </summary>
        Private m_lstColHistory As New List(Of TEXT_COLOR)

        ''' <summary>
        ''' Becomes True once every palette background colour is in the history; from then on
        ''' colours are handed out round-robin.
        ''' </summary>
        Private m_blnFilled As Boolean = False

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New(ByVal ParamArray acolExceptBackColor() As Color)
            ' Every constructor goes through SetInit; passing no highlight list selects the
            ' built-in palette.
            Call Me.SetInit(Nothing, acolExceptBackColor)
        End Sub

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New(ByVal lstColorForHilight As List(Of Color), ByVal ParamArray acolExceptBackColor() As Color)
            Call Me.SetInit(Nothing, acolExceptBackColor, lstColorForHilight)
        End Sub

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New(ByVal atco() As TEXT_COLOR, ByVal ParamArray acolExceptBackColor() As Color)
            Call Me.SetInit(atco, acolExceptBackColor)
        End Sub

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New(ByVal lstColorForHilight As List(Of Color), ByVal atco() As TEXT_COLOR, ByVal ParamArray acolExceptBackColor() As Color)
            Call Me.SetInit(atco, acolExceptBackColor, lstColorForHilight)
        End Sub

        '----------------------------------------------------------------------
        ' 用途: 色データ数
        '----------------------------------------------------------------------
        Public ReadOnly Property Count() As Integer
            Get
                Count = m_lstColor.Count
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: TEXT_COLOR取得
        '----------------------------------------------------------------------
        Public ReadOnly Property ColorHistoryList() As List(Of TEXT_COLOR)
            Get
                ColorHistoryList = m_lstColHistory
            End Get
        End Property

        '----------------------------------------------------------------------
        ' 用途: TEXT_COLOR取得
        '----------------------------------------------------------------------
        Public Function GetTextColor(ByVal strKey As String) As TEXT_COLOR

            Dim intIdx As Integer
            Dim tco As TEXT_COLOR
            Dim intIdxNotExist As Integer

            ' A key already in the history gets back its earlier colour, matched by exact string
            ' equality on Text.
            intIdx = m_lstColHistory.FindIndex(Function(x) x.Text = strKey)

            If intIdx >= 0 Then
                GetTextColor = m_lstColHistory(intIdx)
                Exit Function
            End If

            ' Once the palette is used up, the index simply advances and wraps through the range
            ' check below.
            If m_blnFilled Then
                m_intCnt += 1
            Else
                ' Before that, the first palette entry whose background is not yet in the history
                ' is chosen. With palette Gold, Violet, Cyan and a seeded Gold entry, new keys get
                ' Violet (1) and then Cyan (2); the next finds none unused, so it takes Gold (0)
                ' and sets the filled flag, and the one after gets Violet (1).
                intIdxNotExist = m_lstColor.FindIndex(Function(x1) Not m_lstColHistory.Exists(Function(x2) x2.BackColor = x1.BackColor))

                If intIdxNotExist < 0 Then
                    m_intCnt = 0
                    m_blnFilled = True
                Else
                    m_intCnt = intIdxNotExist
                End If
            End If

            ' Wraps the round-robin index back to 0 after the last entry; if exclusions left the
            ' palette empty, the index is 0 and the lookup below throws.
            If m_intCnt < 0 OrElse m_intCnt >= m_lstColor.Count Then
                m_intCnt = 0
            End If

            With m_lstColor(m_intCnt)
                ' The key is stored as Text so the FindIndex at the top finds this entry on the
                ' next request for the same key.
                tco = New TEXT_COLOR(.ForeColor, .BackColor, strKey)
            End With

            m_lstColHistory.Add(tco)

            GetTextColor = tco

        End Function

        '----------------------------------------------------------------------
        ' 用途: 初期化
        '----------------------------------------------------------------------
        Private Sub SetInit(ByVal atco() As TEXT_COLOR, _
                            ByVal acolExceptBackColor() As Color, _
                            Optional ByVal lstColorForHilight As List(Of Color) = Nothing)
            ' With no highlight list, or an empty one, 17 default background colours are used, in
            ' this order.
            Dim lstColBack As List(Of Color)

            lstColBack = New List(Of Color)

            If lstColorForHilight Is Nothing OrElse lstColorForHilight.Count = 0 Then

                lstColBack.Add(Color.Gold)
                lstColBack.Add(Color.Violet)
                lstColBack.Add(Color.Cyan)
                lstColBack.Add(Color.LawnGreen)
                lstColBack.Add(Color.Fuchsia)
                lstColBack.Add(Color.Red)
                lstColBack.Add(Color.Blue)
                lstColBack.Add(Color.Orange)
                lstColBack.Add(Color.Lime)
                lstColBack.Add(Color.DarkOrange)
                lstColBack.Add(Color.Green)
                lstColBack.Add(Color.DarkMagenta)
                lstColBack.Add(Color.DarkGreen)
                lstColBack.Add(Color.Navy)
                lstColBack.Add(Color.Olive)
                lstColBack.Add(Color.DarkRed)
                lstColBack.Add(Color.RoyalBlue)

            Else
                lstColBack.AddRange(lstColorForHilight)
            End If

            If atco IsNot Nothing Then

                ' Seeded entries go into the history before the palette is built, so their
                ' background colours count as already used when GetTextColor picks the first
                ' unused entry.
                m_lstColHistory.AddRange(atco)

            End If

            For Each colBack As Color In lstColBack
                ' The foreground for each background comes from GetForeColorByBackColor, and
                ' AddTextColor drops backgrounds in the exclusion list.
                Call Me.AddTextColor(New TEXT_COLOR(GetForeColorByBackColor(colBack), colBack), acolExceptBackColor)
            Next

        End Sub

        '----------------------------------------------------------------------
        ' 用途: 文字色追加
        '----------------------------------------------------------------------
        Private Sub AddTextColor(ByVal tco As TEXT_COLOR, _
                                 ByVal acolExceptBackColor() As Color)
            ' Colours are compared by ToArgb, so a named colour and an unnamed one with the same
            ' ARGB value count as the same; an empty exclusion array keeps everything.
            For Each colEachExcept As Color In acolExceptBackColor
                If tco.BackColor.ToArgb = colEachExcept.ToArgb Then
                    Exit Sub
                End If
            Next

            m_lstColor.Add(tco)
        End Sub

        ''' <summary>
        ''' A value type, so entries taken from the history are copies and changing them does not
        ''' alter the stored entry.
        ''' </summary>
        Structure TEXT_COLOR
            Public ForeColor As Color
            Public BackColor As Color
            Public Text As String

            '----------------------------------------------------------------------
            ' 用途: コンストラクタ
            '----------------------------------------------------------------------
            Public Sub New(ByVal colFore As Color, ByVal colBack As Color, Optional ByVal strText As String = "")
                ForeColor = colFore
                BackColor = colBack
                Text = strText
            End Sub
        End Structure

    End Class

    '----------------------------------------------------------------------
    ' 用途: 最近使ったファイル
    '----------------------------------------------------------------------
    Public Class RecentFiles
        ''' <summary>
        ''' The file name is fixed and the folder comes from GetLocalAppPath in the constructor.
        ''' </summary>
        Private Const RECENT_FILE_XML As String = "recent_file.xml"

        Private Const KEY_TABLE_NAME As String = "RECENT_FILES"
        Private Const KEY_FILE_NAME As String = "FILE_NAME"
        Private Const KEY_ACCESS_TIME As String = "ACCESS_TIME"
        ''' <summary>
        ''' At most 9 entries survive each trim in KeepRecentData.
        ''' </summary>
        Private Const KEEP_MAX_COUNT As Integer = 9

        Private m_strXML As String
        Private m_dtFiles As DataTable
        Private m_strProductID As String

        '----------------------------------------------------------------------
        ' 用途: コンストラクタ
        '----------------------------------------------------------------------
        Public Sub New(Optional ByVal strProductID As String = "")

            ' A missing file, or any exception while reading or filtering, leaves an empty table
            ' with the expected columns instead of failing the constructor.
            Dim ds As New DataSet
            Dim strFile As String
            Dim drFile As DataRow

            m_strProductID = strProductID
            Try
                m_strXML = Path.Combine(GetLocalAppPath(""), RECENT_FILE_XML)

                If Not File.Exists(m_strXML) Then
                    GoTo Exit_Try
                End If

                ' ReadSchema restores the column definitions that AddFileInfo writes with
                ' WriteSchema.
                Call ds.ReadXml(m_strXML, XmlReadMode.ReadSchema)

                m_dtFiles = ds.Tables(KEY_TABLE_NAME)

                ' For the listed product IDs, entries whose extension matches
                ' PAT_STORY_DATA_FILE_EXT (ignoring case) are removed from the list in memory; the
                ' file keeps them until the next AddFileInfo writes it.
                Select Case m_strProductID
                    Case APP_ID_ANA, APP_ID_L_U, APP_ID_L_MU, APP_ID_L_UV, _
                            APP_ID_L_UVI, APP_ID_L_EUV, APP_ID_L_EUVI, APP_ID_P_M, _
                            APP_ID_P_V, APP_ID_P_MV

                        For Each drFile In m_dtFiles.Rows
                            strFile = "" & drFile(KEY_FILE_NAME)
                            If strFile <> "" Then
                                If LCase(Path.GetExtension(strFile)) = "." & LCase(PAT_STORY_DATA_FILE_EXT) Then
                                    Call drFile.Delete()
                                End If
                            End If
                        Next

                        ' KeepRecentData rebuilds the table from Select, whose default row state
                        ' leaves out deleted rows, so the removals are gone from the new table as
                        ' well as sorted and trimmed.
                        Call Me.KeepRecentData()
                End Select

                ' Leaves before the label so the loaded table is not replaced by an empty one.
                Exit Sub

Exit_Try:

                Call Me.CreateFileInfoTable()

            Catch ex As Exception

                Call Me.CreateFileInfoTable()

            End Try


        End Sub

        '----------------------------------------------------------------------
        ' 用途: 最近使ったファイルプロパティ
        '----------------------------------------------------------------------
        Public ReadOnly Property arr(Optional ByVal intNum As Integer = Nothing) As String()
            Get
                Dim lstRet As New List(Of String)
                Dim intCnt As Integer
                Dim i As Integer

                ' Each read re-sorts and trims, so names come back newest first.
                Call Me.KeepRecentData()

                ' Zero (the default), a negative value or a value at or above the row count
                ' returns every row; with 5 rows, 3 gives the newest 3, while 5 or 7 give all 5.
                If intNum > 0 AndAlso intNum < m_dtFiles.Rows.Count Then
                    intCnt = intNum
                Else
                    intCnt = m_dtFiles.Rows.Count
                End If

                For i = 0 To intCnt - 1
                    lstRet.Add("" & m_dtFiles.Rows(i).Item(KEY_FILE_NAME))
                Next

                arr = lstRet.ToArray

            End Get
        End Property


        '----------------------------------------------------------------------
        ' 用途: 最近使ったファイル情報追加
        '----------------------------------------------------------------------
        Public Sub AddFileInfo(ByVal strFile As String)

            Dim ds As New DataSet
            Dim strTime As String
            Dim drTgt As DataRow()
            Dim drAdd As DataRow

            ' An empty name is ignored and nothing is written.
            If strFile = "" Then
                Exit Sub
            End If

            ' The fixed-width yyyyMMddHHmmss text sorts as a string in the same order as the times
            ' themselves, which KeepRecentData relies on; two accesses in the same second tie.
            strTime = Now.ToString("yyyyMMddHHmmss")

            ' An existing entry only has its time refreshed, so a file appears once however often
            ' it is opened.
            drTgt = m_dtFiles.Select("FILE_NAME " & ConvSQLChar_WhereEqual(strFile, False))

            If drTgt.Length = 0 Then

                drAdd = m_dtFiles.NewRow

                drAdd(KEY_FILE_NAME) = strFile
                drAdd(KEY_ACCESS_TIME) = strTime

                m_dtFiles.Rows.Add(drAdd)

            Else
                drTgt(0).Item(KEY_ACCESS_TIME) = strTime
            End If

            m_dtFiles.AcceptChanges()
            ' The table is trimmed to 9 before saving, so the file never holds more than that.
            Call Me.KeepRecentData()

            ' KeepRecentData leaves m_dtFiles as a table outside any DataSet, so it is merged into
            ' a new one to be written with WriteXml.
            ds.Merge(m_dtFiles)

            ' The schema is written so the constructor's ReadSchema gets the same columns back;
            ' errors from writing are not caught here.
            Call ds.WriteXml(m_strXML, XmlWriteMode.WriteSchema)

        End Sub

        '----------------------------------------------------------------------
        ' 用途: 最近使ったファイル 情報テーブル生成
        '----------------------------------------------------------------------
        Private Sub CreateFileInfoTable()

            ' The table name must equal KEY_TABLE_NAME, because the constructor finds the saved
            ' table by that name.
            m_dtFiles = New DataTable
            m_dtFiles.TableName = KEY_TABLE_NAME

            m_dtFiles.Columns.Add(KEY_FILE_NAME, GetType(String))
            ' Access time is stored as text, not as a date; ordering works only because of the
            ' fixed-width format from AddFileInfo.
            m_dtFiles.Columns.Add(KEY_ACCESS_TIME, GetType(String))

            m_dtFiles.AcceptChanges()

        End Sub

        '----------------------------------------------------------------------
        ' 用途: 最近使ったファイル 
        '       → 更新日時の遅い順に最大数まで残す
        '----------------------------------------------------------------------
        Private Sub KeepRecentData()

            Dim drTgt As DataRow()
            Dim drAdd As DataRow
            Dim drCol As DataColumn
            Dim i As Integer
            Dim dt As DataTable

            ' Clone copies the columns without rows, giving an empty table of the same shape to
            ' fill.
            dt = m_dtFiles.Clone

            ' Sorting is on the time text, newest first, and uses the current rows only.
            drTgt = m_dtFiles.Select("", KEY_ACCESS_TIME & " DESC")

            For i = 0 To drTgt.Length - 1
                ' With 11 rows, the 9 newest are copied and the 2 oldest are dropped.
                If i >= KEEP_MAX_COUNT Then
                    Exit For
                End If

                drAdd = dt.NewRow

                For Each drCol In dt.Columns
                    ' Values are copied column by column because a row cannot be added to a table
                    ' other than the one that owns it.
                    drAdd(drCol.ColumnName) = drTgt(i)(drCol.ColumnName)
                Next

                dt.Rows.Add(drAdd)

            Next

            dt.AcceptChanges()

            ' The field now points at the new table, so DataRow references taken from the old
            ' table no longer belong to m_dtFiles.
            m_dtFiles = dt

        End Sub

    End Class

    '----------------------------------------------------------------------
    ' 用途: [整理番号] ソート用の文字列
    ' [XX]2222-000(NM) ※[]内は無くても良い
    ' ┌NN  ┌0000 ┌00 - ┌000 ┌NM
    '----------------------------------------------------------------------
    Partial Public Class SignNumSortKey
        Implements System.IComparable

    End Class

End Class

' Supplies the nested helper types of clsPatStory2_BL: holders that group reference signs and
' their paired names, two fixed ISignInfo rule sets, and an NG-word list kept as an XML DataSet in
' the user application folder. Signs and names are compared only after both sides pass through
' clsUtil.ConvWideChar. NGWords loads itself on construction: it reads any existing file, and when
' none exists or its stored version is below 4.1 it merges the built-in resource words and saves
' at once. After that, Update writes the file only when the list's contents actually differ.
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Xml

Partial Public Class clsPatStory2_BL

    Partial Public Class ExtendClaimCheck
    End Class

    ''' <summary>署名について集計した情報を表すクラス</summary>
    Public Class SampledSignNameInfo
        ''' <summary>ref.署名、名前。正規化済み。</summary>
        Private m_strSign As String
        ''' <summary>集計元にもなったref.署名 (正規化前)。大抵の場合は1つ。</summary>
        Private m_lstOriginaiSign As New List(Of String)
        ''' <summary>名前集約リスト。</summary>
        Private m_lstNameInfo As New List(Of NameInfo)

        ''' <summary>コンストラクタ</summary>
        ''' <param name="strSign">ref.署名</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal strSign As String)
            ' The sign is normalized once here, and EqualSign applies the same conversion to its
            ' argument, so both sides of the comparison are always in the same form.
            m_strSign = clsUtil.ConvWideChar(strSign)
        End Sub
        ''' <summary>比較に使用する署名 (正規化済み)</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Sign() As String
            Get
                Return m_strSign
            End Get
        End Property
        ''' <summary>集計元にもなったref.署名 (正規化前)</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property OriginalSignList() As List(Of String)
            Get
                ' Returns the live list; this class never fills it, so callers add the
                ' pre-normalization signs directly.
                Return m_lstOriginaiSign
            End Get
        End Property
        ''' <summary>名前集約リスト</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property NameInfoList() As List(Of NameInfo)
            Get
                Return m_lstNameInfo
            End Get
        End Property

        ''' <summary>
        ''' Equal only when the argument, after clsUtil.ConvWideChar, matches the sign stored at
        ''' construction.
        ''' </summary>
        Public Function EqualSign(ByVal strRefSign As String) As Boolean
            Return m_strSign = clsUtil.ConvWideChar(strRefSign)
        End Function
    End Class

    ''' <summary>Refer. signに対をなす名前を集約して表すクラス</summary>
    Public Class NameInfo
        ''' <summary>集約された名前。正規化されていない。</summary>
        Private m_strName As String
        ''' <summary>集約元のdocIDリスト</summary>
        Private m_lstDocID As New List(Of String)
        ''' <summary>集約元の名前まとめ</summary>
        Private m_lstOriginalName As New List(Of String)
        ''' <summary>集約元の参考記載まとめ</summary>
        Private m_lstOriginalText As New List(Of String)

        ''' <summary>コンストラクタ</summary>
        ''' <param name="strName">集約に使われた名前</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal strName As String)
            ' The name is stored exactly as given; normalization happens only inside EqualName.
            m_strName = strName
        End Sub
        ''' <summary>集約された名前。正規化されていない。</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As String
            Get
                Return m_strName
            End Get
        End Property
        ''' <summary>集約元にもなった明細DocIDのリスト</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property DocIDList() As List(Of String)
            Get
                Return m_lstDocID
            End Get
        End Property
        ''' <summary>集約された名前(正規化前)のリスト</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property OriginalNameList() As List(Of String)
            Get
                Return m_lstOriginalName
            End Get
        End Property
        ''' <summary>集約された参考記載(正規化前)のリスト</summary>
        ''' <remarks></remarks>
        Public ReadOnly Property OriginalTextList() As List(Of String)
            Get
                Return m_lstOriginalText
            End Get
        End Property
        ''' <summary>
        ''' Both sides are converted on every call, so Name keeps its original spelling while
        ''' comparisons ignore whatever ConvWideChar normalizes.
        ''' </summary>
        Public Function EqualName(ByVal strRefName As String) As Boolean
            Return clsUtil.ConvWideChar(m_strName) = clsUtil.ConvWideChar(strRefName)
        End Function
    End Class

    ''' <summary>
    ''' Fixed rule set: hiragana disallowed, a leading alphabetic character allowed, and every
    ''' numeric limit returned as zero.
    ''' </summary>
    Public Class BaseSignInfo
        Implements clsPatStory_Common_BL.ISignInfo
        Public ReadOnly Property AllowHiragana() As Boolean Implements clsPatStory_Common_BL.ISignInfo.AllowHiragana
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property AllowStartAlpha() As Boolean Implements clsPatStory_Common_BL.ISignInfo.AllowStartAlpha
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property HiraganaMaxLength() As Integer Implements clsPatStory_Common_BL.ISignInfo.HiraganaMaxLength
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property HiraganaRepeat() As Integer Implements clsPatStory_Common_BL.ISignInfo.HiraganaRepeat
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property NameMaxLength() As Integer Implements clsPatStory_Common_BL.ISignInfo.NameMaxLength
            Get
                Return 0
            End Get
        End Property
    End Class
    ''' <summary>
    ''' 図面対応までの間検討中
    ''' </summary>
    Public Class SampleRefSignOnFigure
        Implements clsPatStory_Common_BL.ISignInfo
        ''' <summary>
        ''' Differs from BaseSignInfo only in the hiragana rules: hiragana allowed, maximum length 3
        ''' and repeat 1.
        ''' </summary>
        Public ReadOnly Property AllowHiragana() As Boolean Implements clsPatStory_Common_BL.ISignInfo.AllowHiragana
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property AllowStartAlpha() As Boolean Implements clsPatStory_Common_BL.ISignInfo.AllowStartAlpha
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property HiraganaMaxLength() As Integer Implements clsPatStory_Common_BL.ISignInfo.HiraganaMaxLength
            Get
                Return 3
            End Get
        End Property
        Public ReadOnly Property HiraganaRepeat() As Integer Implements clsPatStory_Common_BL.ISignInfo.HiraganaRepeat
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property NameMaxLength() As Integer Implements clsPatStory_Common_BL.ISignInfo.NameMaxLength
            Get
                Return 0
            End Get
        End Property
    End Class

    Public Class NGWords
        ''' <summary>
        ''' Written into the file's VERSION table; a stored file with a lower version makes SetInit
        ''' merge the built-in word lists again.
        ''' </summary>
        Const NG_WORDS_CURRENT_VERSION_MAJOR As Integer = 4
        Const NG_WORDS_CURRENT_VERSION_MINOR As Integer = 1

        Const XML_NG_WORDS As String = "NGWords.xml"
        Const DATASET_NG_WORDS As String = "NG_WORDS"
        Const TABLE_NG_WORDS As String = "NG_WORDS"
        Const KEY_WORD As String = "WORD"
        Const KEY_CHECK_SPEC As String = "CHECK_SPEC"
        Const KEY_CHECK_CLAIM As String = "CHECK_CLAIM"
        ''' <summary>NGワード登録リスト</summary>
        Private m_lstNgWords As New List(Of NG_WORD_PARA)
        ''' <summary>
        ''' Full path to NGWords.xml in the user application folder, set by SetInit before any Save.
        ''' </summary>
        Private m_strXML As String
        Private m_verCurrent As Version
        ''' <summary>クラス初期化。ファイルがなければ新規作成。</summary>
        ''' <remarks></remarks>
        Sub New(Optional ByVal blnForN As Boolean = False)
            ' blnForN adds the N-specific resource list, but only when SetInit decides to merge
            ' the resources.
            SetInit(blnForN)
        End Sub

        Public ReadOnly Property NGWordsList() As List(Of NG_WORD_PARA)
            Get
                ' Live list: edits made through it are not saved until Save runs, and Update
                ' compares against it, so such edits also change what Update sees as new.
                Return m_lstNgWords
            End Get
        End Property
        ''' <summary>登録ワードを更新</summary>
        ''' <param name="lstNew">更新後のリスト</param>
        ''' <returns>更新があったらtrue</returns>
        ''' <remarks></remarks>
        Public Function Update(ByVal lstNew As List(Of NG_WORD_PARA)) As Boolean
            Dim blnChanged As Boolean = False

            ' When the counts match, the occurrences of each entry are compared with the structure's
            ' field-by-field equality. The same entries in a different order do not count as a change and are not
            ' saved.
            If lstNew.Count = m_lstNgWords.Count Then
                ' Compares occurrence counts, not positions. Current [A,B] with new [B,A] gives
                ' 1=1 for each entry, so no change. New [A,A] gives A counted 2 against 1, so a
                ' change. With equal totals, any difference leaves some entry of lstNew
                ' overrepresented, so checking only lstNew's entries is enough.
                blnChanged = lstNew.Exists(Function(x) lstNew.FindAll(Function(y) y.Equals(x)).Count <> m_lstNgWords.FindAll(Function(y) y.Equals(x)).Count)
            Else
                blnChanged = True
            End If

            If blnChanged Then
                ' Refills the existing list instead of replacing it, so a reference taken earlier
                ' from NGWordsList sees the new contents.
                m_lstNgWords.Clear()
                m_lstNgWords.AddRange(lstNew)
                Save()
            End If

            Return blnChanged
        End Function

        ''' <summary>
        ''' Rebuilds the whole file from the in-memory list each time. It writes the version table
        ''' plus the NG_WORDS table with its schema, which is the layout SetInit reads back with
        ''' ReadSchema.
        ''' </summary>
        Public Sub Save()
            Dim di As DataRow
            Dim ds As New DataSet
            Dim dt As New DataTable
            Dim dtVer As DataTable
            Dim i As Integer
            Dim np As NG_WORD_PARA

            dt.TableName = TABLE_NG_WORDS
            dt.Columns.Add(KEY_WORD, GetType(String))
            dt.Columns.Add(KEY_CHECK_SPEC, GetType(String))
            dt.Columns.Add(KEY_CHECK_CLAIM, GetType(String))
            dt.AcceptChanges()

            For i = 0 To m_lstNgWords.Count - 1
                np = m_lstNgWords(i)
                di = dt.NewRow
                di(KEY_WORD) = np.Word
                ' Flags are stored as strings via ConvBlnToStr and turned back into booleans by
                ' ConvStrToBln in AddNgWordsTableData.
                di(KEY_CHECK_SPEC) = clsUtil.ConvBlnToStr(np.CheckSpcification)
                di(KEY_CHECK_CLAIM) = clsUtil.ConvBlnToStr(np.CheckClaim)
                dt.Rows.Add(di)
            Next
            dt.AcceptChanges()

            ds.DataSetName = DATASET_NG_WORDS
            ' Stamps the file with the current version, so the next load finds it up to date and
            ' skips the resource merge.
            dtVer = clsPatStory_Common_BL.GetdtVersion(m_verCurrent)
            ds.Merge(dtVer)
            ds.Merge(dt)
            ds.WriteXml(m_strXML, XmlWriteMode.WriteSchema)
        End Sub

        Private Sub SetInit(ByVal blnForN As Boolean)
            ' Starts as True so that when no file exists, the built-in words are loaded and the
            ' file is created.
            Dim blnV41Test As Boolean = True

            m_verCurrent = New Version(NG_WORDS_CURRENT_VERSION_MAJOR, NG_WORDS_CURRENT_VERSION_MINOR)
            m_strXML = Path.Combine(clsUtil.GetAppUserPath(""), XML_NG_WORDS)

            If File.Exists(m_strXML) Then
                Using ds As New DataSet
                    ds.ReadXml(m_strXML, XmlReadMode.ReadSchema)
                    Dim dr As DataRow
                    Dim dtVer As DataTable = ds.Tables("VERSION")
                    ' The stored file must contain a VERSION table whose first row holds MAJOR and
                    ' MINOR.
                    dr = dtVer.Rows(0)
                    Dim verNg As New Version(CInt(dr.Item("MAJOR")), CInt(dr.Item("MINOR")))

                    ' A stored 4.0 compares below 4.1, so the resources are merged. A stored 4.1
                    ' leaves the file's list as loaded.
                    blnV41Test = (verNg < New Version(NG_WORDS_CURRENT_VERSION_MAJOR, NG_WORDS_CURRENT_VERSION_MINOR))

                    ' File words are added before any resource words, so a word already in the
                    ' file keeps its saved check flags.
                    AddNgWordsTableData(ds.Tables(TABLE_NG_WORDS))
                End Using
            End If

            If blnV41Test Then
                ' Adds only words not already present, so words in the file are never overwritten
                ' or duplicated.
                AddNgWordsFromXmlResource(My.Resources.v4_1NGWords)

                If blnForN Then
                    AddNgWordsFromXmlResource(My.Resources.v4_1NGWords_N)
                End If

                ' Saving here writes the merged list with version 4.1, so the merge does not
                ' repeat on later loads.
                Save()
            End If
        End Sub

        Private Sub AddNgWordsFromXmlResource(ByVal strXmlText As String)
            Using sr As New StringReader(strXmlText)
                Using ds As New DataSet
                    ds.ReadXml(sr, XmlReadMode.ReadSchema)
                    AddNgWordsTableData(ds.Tables(TABLE_NG_WORDS))
                End Using
            End Using
        End Sub

        Private Sub AddNgWordsTableData(ByVal dtNGWord As DataTable)
            Dim strWord As String
            Dim dr As DataRow

            For Each dr In dtNGWord.Rows
                ' Concatenating with an empty string turns a DBNull cell into an empty string
                ' rather than failing.
                strWord = "" & dr(KEY_WORD)
                ' Duplicates are detected by Word alone, with an exact string match. The first
                ' occurrence wins, even for repeats within the same table.
                If Not m_lstNgWords.Exists(Function(x) x.Word = strWord) Then
                    m_lstNgWords.Add(New NG_WORD_PARA("" & dr(KEY_WORD), clsUtil.ConvStrToBln("" & dr(KEY_CHECK_SPEC)), clsUtil.ConvStrToBln("" & dr(KEY_CHECK_CLAIM))))
                End If
            Next

        End Sub

        ''' <summary>
        ''' Update relies on the default value-type Equals, which compares Word and both flags, so
        ''' changing only a flag still counts as a change.
        ''' </summary>
        Public Structure NG_WORD_PARA
            Public Word As String
            Public CheckSpcification As Boolean
            Public CheckClaim As Boolean

            Public Sub New(ByVal strWord As String, ByVal blnCheckSpcification As Boolean, ByVal blnCheckClaim As Boolean)
                Word = strWord
                CheckSpcification = blnCheckSpcification
                CheckClaim = blnCheckClaim
            End Sub
        End Structure
    End Class

    Public Enum IMAGE_CLIP_AREA_TYPE
        NoClip
        NewRegion
        DeleteRegions
    End Enum
End Class

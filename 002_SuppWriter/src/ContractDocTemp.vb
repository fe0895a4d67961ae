' Loads a catalog of template documents from embedded XML resources into shared dictionaries:
' group ID to group name, and group ID to that group's document list. It then answers lookups by
' group or document ID. The first construction triggers the load, and Ready reports whether it
' succeeded. SaveDocFile writes a template's bytes from a resource named by prefix plus document
' ID. CreateSearchXml opens each saved template in Word and writes a whitespace-free text table.
' LoadDocText reads a table of that shape from a resource into a per-instance list, which
' SearchDocText filters by keywords.
Imports System.Text.RegularExpressions

Public Class ContractDocTemp
#Region "path"
    '2015/05/28
    Private Const TMP_DOC_PFX As String = "tmp_"
#End Region
#Region "文書にまつわるテーブル定数"
    '2014/09/02
    Private Const TABLE_GROUP As String = "DOC_GROUP"
    Private Const TABLE_DOC_INFO As String = "DOC_INFO"
    '2015/01/24
    Private Const TABLE_DOC_SEARCH As String = "TABLE_DOC_SEARCH"
    '2014/09/02
    Private Const KEY_GROUP_ID As String = "GROUP_ID"
    Private Const KEY_GROUP_NAME As String = "GROUP_NAME"
    Private Const KEY_DOC_ID As String = "DOC_ID"
    Private Const KEY_DOC_NAME As String = "DOC_NAME"
    '2015/01/24
    Private Const KEY_DOC_TEXT As String = "DOC_TEXT"
#End Region
#Region "メッセージ定数"
    '2014/10/29
    Private Const TMP_LIST_ERR_MSG As String = "ひな型リストが取得できません。"
    Private Const TMP_PICKUP_ERR_MSG As String = "ひな型データの取得に失敗しました。"
#End Region
#Region "クラス変数"
    '2014/09/02
    Private Shared m_dicGrp As Dictionary(Of String, String) = Nothing
    Private Shared m_dicDoc As Dictionary(Of String, List(Of TempDocInfo)) = Nothing
    '2014/09/02
    Private Shared m_blnReady As Boolean = False
    '2015/01/24
    Private m_lstDocText As New List(Of TempDocText)
    '2015/05/28
    Private m_strErrMsg As String = ""
#End Region
    '2014/09/02
    Public Sub New()
        '2014/09/02 管理情報の初期化を行う
        Me.SetInit()
    End Sub
#Region "プロパティ"
    '2015/05/28
    Public ReadOnly Property ErrorMessage As String
        Get
            Return Me.m_strErrMsg
        End Get
    End Property
    '2014/09/02
    Public ReadOnly Property Ready As Boolean
        Get
            ' Shared, so it reflects the one process-wide load rather than this instance.
            Return m_blnReady
        End Get
    End Property
#End Region
#Region "パブリックメソッド"
    '****************************************************
    '*機能：文書グループ名を返す
    '*引数：strGrpID - グループID
    '*戻値：文書グループ名
    '*機能説明：
    '*備考：
    '****************************************************
    '2014/09/02
    Public Function GetGroupName(ByVal strGrpID As String) As String
        ' Requires a successful load, since the dictionaries are Nothing otherwise; an unknown ID
        ' returns Nothing rather than throwing.
        If m_dicGrp.ContainsKey(strGrpID) Then
            Return m_dicGrp.Item(strGrpID)
        End If
        Return Nothing
    End Function
    '****************************************************
    '*機能：指定グループの文書リストを返す
    '*引数：strGrpID - グループID
    '*戻値：文書情報リスト
    '*機能説明：
    '*備考：
    '****************************************************
    '2014/09/02
    Public Function GetGroupTempDocList(ByVal strGrpID As String) As List(Of TempDocInfo)
        If m_dicDoc.ContainsKey(strGrpID) Then
            Return m_dicDoc.Item(strGrpID)
        End If
        Return Nothing
    End Function
    '****************************************************
    '*機能：指定文書の文書情報を返す
    '*引数：strDocID - 文書ID
    '*戻値：文書情報
    '*機能説明：
    '*備考：
    '****************************************************
    '2015/05/30
    Public Function GetTempDocInfo(ByVal strDocID As String) As TempDocInfo
        ' Linear scan over every group. If the same document ID sits in several groups, the first
        ' one met in dictionary order is returned.
        For Each strGrpID In m_dicDoc.Keys
            Dim doc = m_dicDoc.Item(strGrpID).Find(Function(x) x.DocID = strDocID)
            If doc IsNot Nothing Then Return doc
        Next
        Return Nothing
    End Function
    '****************************************************
    '*機能：指定された文書名を取得する
    '*引数：strDocID - 文書ID
    '*戻値：文書名
    '*機能説明：
    '*備考：
    '****************************************************
    '2015/01/23
    Public Function GetTempDocName(ByVal strDocID As String) As String
        ' Yields an empty string, not Nothing, when the ID is unknown.
        GetTempDocName = ""
        Dim doc = Me.GetTempDocInfo(strDocID)
        If doc IsNot Nothing Then GetTempDocName = doc.DocName
    End Function
    '****************************************************
    '*機能：キーワード検索用文書テキストを読み込む
    '*引数：なし
    '*戻値：なし
    '*機能説明：
    '*備考：
    '****************************************************
    '2015/01/24
    Public Sub LoadDocText()
        ' Cleared first so that repeated loads replace the list instead of appending duplicates.
        m_lstDocText.Clear()
        Try
            Dim strBuff As String = My.Resources.tmpdoctext
            Using srTmp As New IO.StringReader(strBuff)
                Using dsTmp As New DataSet
                    dsTmp.ReadXml(srTmp, XmlReadMode.ReadSchema)
                    Dim dt As DataTable = dsTmp.Tables(TABLE_DOC_SEARCH)
                    For Each dr As DataRow In dt.Rows
                        Dim strDocID As String = CType(dr.Item(KEY_DOC_ID), String)
                        Dim strDocText As String = CType(dr.Item(KEY_DOC_TEXT), String)
                        m_lstDocText.Add(New TempDocText(strDocID, strDocText))
                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, such as a missing table or a null cell, leaves the list empty rather
            ' than partly filled, so later searches find nothing.
            m_lstDocText.Clear()
        End Try
    End Sub
    '****************************************************
    '*機能：キーワードを持つ文書テキストを検索する
    '*引数：lstWords - キーワードのリスト
    '*戻値：文書テキストのリスト
    '*機能説明：
    '*備考：
    '****************************************************
    '2015/01/24
    Public Function SearchDocText(ByVal lstWords As IEnumerable(Of String)) As List(Of TempDocText)
        ' A text matches only when every keyword occurs in it; an empty keyword list matches
        ' nothing. As a side effect, each text's FindIndex is updated.
        Return m_lstDocText.FindAll(Function(x) x.SearchKeyWords(lstWords) >= 0)
    End Function
    '****************************************************
    '*機能：文書ファイルの保存
    '*引数：strDocID     - 文書ID
    '*　　：strSaveFile  - 保存ファイルパス
    '*戻値：True - 成功 / False - 失敗
    '*機能説明：
    '*備考：
    '****************************************************
    '2015/01/24
    Public Function SaveDocFile(ByVal strDocID As String, _
                                ByVal strSaveFile As String) As Boolean
        Me.m_strErrMsg = ""
        Dim key As String = TMP_DOC_PFX & strDocID
        Dim bin As Object = My.Resources.ResourceManager.GetObject(key)
        ' TryCast turns a missing or non-byte resource into Nothing, so the failure is reported
        ' through ErrorMessage instead of an exception.
        Dim b As Byte() = TryCast(bin, Byte())
        If b Is Nothing Then
        '2014/10/29
            Me.m_strErrMsg = TMP_PICKUP_ERR_MSG
            Return False
        End If
        Try
            ' Overwrites any existing file at the path.
            IO.File.WriteAllBytes(strSaveFile, b)
        Catch ex As Exception
            ' Every write exception is reported with the same access-denied message plus the
            ' target path.
            Me.m_strErrMsg = clsUtil.GetStringFormat("ファイルへのアクセスが拒否されました。" & vbCrLf & _
                                                     "（{0}）", strSaveFile)
            Return False
        End Try
        Return True
    End Function
    '****************************************************
    '*機能：検索用文書テーブルを作成
    '*引数：strSaveXml  - 保存先xmlファイル
    '*戻値：なし
    '*機能説明：
    '*備考：
    '****************************************************
    '2015/01/24
    Public Sub CreateSearchXml(ByVal strSaveXml As String)
        ' Needs the running add-in's Word instance, because each template is opened as a real
        ' document.
        Dim objApp As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn_Spw.Application
        Dim dtNew As New DataTable
        dtNew.TableName = TABLE_DOC_SEARCH
        dtNew.Columns.Add(KEY_DOC_ID, GetType(String))
        dtNew.Columns.Add(KEY_DOC_TEXT, GetType(String))
        Dim count As Integer = 0
        Using fTmp As New clsUtil.TempFolder
            Dim strPath = fTmp.CurrentPath
            For Each strGrpID In m_dicDoc.Keys
                For Each objDoc In m_dicDoc.Item(strGrpID)
                    Dim strDocID As String = objDoc.DocID
                    Dim strDocFile As String = IO.Path.Combine(strPath, clsUtil.GetStringFormat("{0}.docx", strDocID))
                    ' Templates whose bytes cannot be saved are skipped silently, so they get no
                    ' row in the output table.
                    If SaveDocFile(strDocID, strDocFile) Then
                        Dim oTargetDoc = objApp.Documents.Open(strDocFile)
                        ' Prefixing "" turns a Nothing text into an empty string. The regex
                        ' removes all whitespace, so "A B\r" is stored as "AB", and keywords
                        ' containing spaces can never match later.
                        Dim strDocText As String = Regex.Replace("" & oTargetDoc.Content.Text, "\s+", "")
                        ' Closed without saving, so the temporary copy is left unchanged.
                        oTargetDoc.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                        Dim newRow As DataRow = dtNew.NewRow
                        newRow.Item(KEY_DOC_ID) = strDocID
                        newRow.Item(KEY_DOC_TEXT) = strDocText
                        dtNew.Rows.Add(newRow)
                    End If
                Next
            Next
            Using dsNew As New DataSet
                ' The table is merged into a DataSet so it can be written with its schema, which
                ' matches the ReadSchema mode used by LoadDocText.
                dsNew.Merge(dtNew)
                dsNew.WriteXml(strSaveXml, XmlWriteMode.WriteSchema)
            End Using
        End Using
    End Sub
#End Region
#Region "プライベートメソッド"
    '****************************************************
    '*機能：初期化処理
    '*引数：なし
    '*戻値：なし
    '*機能説明：
    '*備考：
    '****************************************************
    '2014/09/02
    Private Sub SetInit()
        ' The load runs only while the shared group dictionary is Nothing: once per process on
        ' success, and again on the next construction after a failure.
        If m_dicGrp Is Nothing Then
            Call LoadTmpListXml()
        End If
    End Sub
    '****************************************************
    '*機能：管理情報の読み込み処理
    '*引数：なし
    '*戻値：なし
    '*機能説明：
    '*備考：
    '****************************************************
    '2014/09/02
    Private Shared Sub LoadTmpListXml()
        ' Fresh dictionaries replace any earlier ones before the resource is parsed.
        m_dicGrp = New Dictionary(Of String, String)
        m_dicDoc = New Dictionary(Of String, List(Of TempDocInfo))
        Try
            Dim strBuff As String = My.Resources.tmpdocinfo
            Using srTmp As New IO.StringReader(strBuff)
                Using dsTmp As New DataSet
                    dsTmp.ReadXml(srTmp, XmlReadMode.ReadSchema)
                    Dim dtGrp As DataTable = dsTmp.Tables(TABLE_GROUP)
                    Dim dtDoc As DataTable = dsTmp.Tables(TABLE_DOC_INFO)
                    For Each dr As DataRow In dtGrp.Rows
                        Dim strGrpID = CType(dr.Item(KEY_GROUP_ID), String)
                        Dim strGrpName = CType(dr.Item(KEY_GROUP_NAME), String)
                        ' A duplicate group ID makes Add throw, which abandons the whole load
                        ' through the Catch below.
                        m_dicGrp.Add(strGrpID, strGrpName)
                    Next
                    '2014/09/02 文書情報のロード
                    For Each dr As DataRow In dtDoc.Rows
                        Dim strGrpID = CType(dr.Item(KEY_GROUP_ID), String)
                        Dim strDocID = CType(dr.Item(KEY_DOC_ID), String)
                        Dim strDocName = CType(dr.Item(KEY_DOC_NAME), String)
                        Dim lstDocInfo As List(Of TempDocInfo) = Nothing
                        ' Documents are bucketed by GROUP_ID as they arrive, in row order. A group
                        ' ID missing from the group table still gets its own list.
                        If m_dicDoc.ContainsKey(strGrpID) Then
                            lstDocInfo = m_dicDoc.Item(strGrpID)
                        Else
                            lstDocInfo = New List(Of TempDocInfo)
                            m_dicDoc.Add(strGrpID, lstDocInfo)
                        End If
                        lstDocInfo.Add(New TempDocInfo(strDocID, strDocName))
                    Next
                End Using
            End Using
            ' Set only after both tables are fully read.
            m_blnReady = True
        Catch ex As Exception
            ' Both dictionaries go back to Nothing, so SetInit will retry. The ready flag is not
            ' reset here; it stays False unless an earlier load succeeded.
            m_dicGrp = Nothing
            m_dicDoc = Nothing
        End Try
    End Sub
#End Region
    '2014/09/02
    Public Class TempDocInfo
        ''' <summary>
        ''' Immutable pair of document ID and display name, built from one DOC_INFO row.
        ''' </summary>
        Private m_strDocID As String
        Private m_strDocName As String

        Public Sub New(ByVal strDocID As String, ByVal strDocName As String)
            m_strDocID = strDocID
            m_strDocName = strDocName
        End Sub

        Public ReadOnly Property DocID As String
            Get
                Return m_strDocID
            End Get
        End Property

        Public ReadOnly Property DocName As String
            Get
                Return m_strDocName
            End Get
        End Property
    End Class
    '2015/01/24
    Public Class TempDocText
        Private m_strDocID As String
        Private m_strDocText As String
        ''' <summary>
        ''' Holds the result of the most recent SearchKeyWords call on this text, and is 0 until a
        ''' search runs.
        ''' </summary>
        Public Property FindIndex As Integer = 0

        Public Sub New(ByVal strDocID As String, ByVal strDocText As String)
            m_strDocID = strDocID
            m_strDocText = strDocText
        End Sub

        Public ReadOnly Property DocID As String
            Get
                Return m_strDocID
            End Get
        End Property

        Public ReadOnly Property DocText As String
            Get
                Return m_strDocText
            End Get
        End Property

        ''' <summary>
        ''' Returns the smallest zero-based position among all keywords, or -1 if any keyword is
        ''' absent or the list is empty.
        ''' </summary>
        Public Function SearchKeyWords(ByVal lstWords As IEnumerable(Of String)) As Integer
            Dim intIndex As Integer = -1
            For Each x As String In lstWords
                ' InStr is 1-based and returns 0 when the keyword is absent, so subtracting 1
                ' gives a zero-based index or -1. CompareMethod.Text ignores case. For example,
                ' with text "ABCDEF", "cd" gives 2 and "b" gives 1, so the result is 1.
                Dim intBuff As Integer = InStr(m_strDocText, x, CompareMethod.Text) - 1
                If intBuff < 0 Then
                    ' One missing keyword discards the positions already found, so the text counts
                    ' as a non-match.
                    intIndex = -1
                    Exit For
                End If
                If intIndex < 0 OrElse intBuff < intIndex Then
                    intIndex = intBuff
                End If
            Next
            FindIndex = intIndex
            Return intIndex
        End Function
    End Class
End Class

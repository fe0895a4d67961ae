''' <summary>
''' A keyword search dialog over template documents: it lists the templates whose text matches and
''' opens a chosen one as a copy in Word, with the caret on the first hit. The constructor loads
''' every template text into m_tmp and fills the keyword combo from saved history. SearchDoc fills
''' the grid and keeps the search words in m_astrWords, which OpenSelectedTmpDoc later passes
''' through SearchKeyWordOnDoc to place the caret in the opened copy. Opened windows are kept per
''' document ID in m_dicWin, so opening the same row again reactivates the existing window instead
''' of making another copy.
''' </summary>
Public Class dlgSearchContract
    Private Const TMP_PICKUP_ERR_MSG As String = "ひな型データの取得に失敗しました。"
    Private Const HISTORY_TEMP_XML As String = "hist_tmp.xml"

    Private m_tmp As ContractDocTemp = Nothing
    Private m_tmpFld As New clsUtil.TempFolder
    ''' <summary>
    ''' Makes each intermediate file name unique (0 gives tmp_0.docx, then tmp_1.docx); it is only
    ''' raised after a document has actually been opened.
    ''' </summary>
    Private m_intTmpCnt As Integer = 0
    ''' <summary>
    ''' Maps document ID to the Word window showing its copy; entries whose window was closed are
    ''' only dropped when they are next looked up.
    ''' </summary>
    Private m_dicWin As New Dictionary(Of String, Microsoft.Office.Interop.Word.Window)
    ''' <summary>
    ''' Set only after the templates and history have loaded; SelectionChanged ignores grid events
    ''' until then.
    ''' </summary>
    Private m_blnLoaded As Boolean = False
    ''' <summary>条件検索引き込み項目履歴</summary>
    Private m_objHist As New clsPatStory_Common_BL.SearchKeyWordHistory(HISTORY_TEMP_XML, False)

    Private m_mdc As clsPatStoryW_BL.ModelessDlgIMECtrl = Nothing
    ''' <summary>
    ''' Words of the last search; Nothing before any search or after one that stopped early, which
    ''' turns off positioning the caret on open.
    ''' </summary>
    Private m_astrWords() As String = Nothing

    Public Sub New()
        InitializeComponent()
        '初期表示
        SetInit()
    End Sub

    Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        SearchDoc()
    End Sub

    Private Sub cmdOpenTempDoc_Click(sender As Object, e As EventArgs) _
                                            Handles cmdOpenTempDoc.Click


        Try
            ' Only the first selected row is opened, because the loop exits after one pass.
            For Each row As DataGridViewRow In dgvDocList.SelectedRows
                OpenSelectedTmpDoc(row.Index)
                Exit For
            Next
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgSearchContract.cmdOpenTempDoc_Click", ex)
        End Try

    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            m_mdc.Close()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgSearchContract.cmdClose_Click", ex)
        End Try
    End Sub

    Private Sub dgvDocList_CellMouseDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
                                                                Handles dgvDocList.CellMouseDoubleClick
        Try
            OpenSelectedTmpDoc(e.RowIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgSearchContract.dgvDocList_CellMouseDoubleClick", ex)
        End Try
    End Sub

    Private Sub dgvDocList_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvDocList.CellMouseDown

        Try
            ' Clicks on the column header report row index -1.
            If e.RowIndex < 0 Then
                Exit Sub
            End If

            ' A right click replaces the whole selection with the clicked row, so a following
            ' action uses the row under the mouse.
            If e.Button = System.Windows.Forms.MouseButtons.Right Then

                'クリックした位置のセルをアクティブにする
                dgvDocList.ClearSelection()
                dgvDocList.Rows(e.RowIndex).Selected = True

            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgSearchContract.dgvDocList_CellMouseDown", ex)
        End Try
    End Sub

    Private Sub dgvDocList_SelectionChanged(sender As Object, e As EventArgs) Handles dgvDocList.SelectionChanged

        ' Clearing the grid in SetInit raises this event before loading finishes; the Finally in
        ' SetInit sets the button state instead.
        If Not m_blnLoaded Then
            Exit Sub
        End If
        '条件検索のリスト選択に応じて、開くボタンの使用可否を設定する
        SetOpenTmpBtnEnabled()
    End Sub

    Private Sub SetInit()

        'リストのサイズ
        SetGridElementSizeByDpi(dgvDocList)
        Try

            Dim oWinActive As Microsoft.Office.Interop.Word.Window = Globals.ThisAddIn_Spw.Application.ActiveWindow
            m_mdc = New clsPatStoryW_BL.ModelessDlgIMECtrl(Me, txtDmy, oWinActive)

            dgvDocList.Rows.Clear()

            m_tmp = New ContractDocTemp
            ' If templates are not ready, loading stops here: m_blnLoaded stays False and the
            ' history is not loaded, but the Finally still updates the button (disabled, since the
            ' grid is empty).
            If Not m_tmp.Ready Then
                Exit Sub
            End If

            'すべてのひな形を読み込む
            m_tmp.LoadDocText()

            'キーワードコンボにヒストリー登録
            Me.cboKeyWord.Items.Clear()
            Dim strHist As String
            For Each strHist In Me.m_objHist.KeyWords
                Me.cboKeyWord.Items.Add(strHist)
            Next
            m_blnLoaded = True
        Finally
            SetOpenTmpBtnEnabled()
        End Try


    End Sub

    Private Sub OpenSelectedTmpDoc(intRow As Integer)

        If intRow < 0 Then
            Exit Sub
        End If

        Dim oDoc As Microsoft.Office.Interop.Word.Document = Nothing

        ' The grid columns are filled in SearchDoc in the order ID, display name, excerpt.
        Dim strDocID As String = CStr(dgvDocList.Item(COL_DOC_ID.Index, intRow).Value)
        Dim strSearchTmpFolder As String = IO.Path.Combine(clsUtil.GetAppUserPath(""), "search_tmp")

        Try
            '既に開いているか？
            If m_dicWin.ContainsKey(strDocID) Then
                Try
                    Dim oWin As Microsoft.Office.Interop.Word.Window = m_dicWin.Item(strDocID)
                    ' Reading Document throws if the user has closed that window; when it
                    ' succeeds, Exit Sub still runs the Finally, which brings the window forward
                    ' and positions the caret again.
                    oDoc = oWin.Document                  '例外が発生しなければ問題なし
                    Exit Sub
                Catch ex As Exception
                    '既に閉じられて非表示となっている
                    '個別で一時ファイルを上書きするとロックがかかっているため開けない
                    '一旦辞書から削除する
                    m_dicWin.Remove(strDocID)
                    oDoc = Nothing
                End Try
            End If

            'ひな型ファイルを一時フォルダに新規作成する
            Dim strPath As String = m_tmpFld.CurrentPath
            ' For example, with m_intTmpCnt at 2 the template is saved as tmp_2.docx in the temp
            ' folder.
            Dim strNewTmpPath As String = IO.Path.Combine(strPath, clsUtil.GetStringFormat("tmp_{0}.docx", m_intTmpCnt.ToString))
            If Not m_tmp.SaveDocFile(strDocID, strNewTmpPath) Then
                clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.WAR, "中断", TMP_PICKUP_ERR_MSG)
                Exit Sub
            End If

            '検索用一時フォルダを作成
            clsUtil.CreateDir(strSearchTmpFolder)

            Dim strTmpDocName As String = m_tmp.GetTempDocName(strDocID)
            Dim strCopyPath As String = ""                 'コピー先
            Dim intCnt As Integer = 0
            ' Tries name.docx, then name(1).docx, name(2).docx and so on; an existing file is
            ' reused if it can be deleted, and skipped if deletion fails (for example while Word
            ' still holds it open).
            While True
                Dim strFileName As String = strTmpDocName
                If intCnt > 0 Then
                    strFileName = strFileName & "(" & intCnt.ToString & ")"
                End If
                strFileName = strFileName & ".docx"
                strCopyPath = IO.Path.Combine(strSearchTmpFolder, strFileName)
                If Not IO.File.Exists(strCopyPath) Then
                    Exit While
                End If
                '既存ファイルが存在する場合は削除を試行
                Try
                    IO.File.Delete(strCopyPath)
                    Exit While
                Catch ex As Exception
                    intCnt = intCnt + 1
                End Try
            End While
            'コピー
            IO.File.Copy(strNewTmpPath, strCopyPath, True)

            'ドキュメントを開く
            Dim oApp As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn_Spw.Application
            ' The copy in search_tmp is what Word opens, not the tmp_N file, so the window title
            ' shows the template name.
            oDoc = oApp.Documents.Open(strCopyPath)

            Dim oDocWin As Microsoft.Office.Interop.Word.Window = oDoc.ActiveWindow
            ' A stale entry for this ID was removed above and a live one exits early, so Add never
            ' meets a duplicate key.
            m_dicWin.Add(strDocID, oDocWin)
            m_intTmpCnt = m_intTmpCnt + 1

        Finally
            ' Runs on success, on the already-open path and after an exception, so the dialog
            ' always takes back focus.
            If oDoc IsNot Nothing Then
                '前面に
                oDoc.Activate()
                SearchKeyWordOnDoc(oDoc)
            End If
            Me.Activate()
        End Try
    End Sub

    Private Sub SetOpenTmpBtnEnabled()
        '選択行があれば有効
        Dim blnEnable As Boolean = dgvDocList.SelectedRows.Count > 0
        Me.cmdOpenTempDoc.Enabled = blnEnable

    End Sub

    Private Sub SearchKeyWordOnDoc(oDoc As Microsoft.Office.Interop.Word.Document)

        ' Without a previous search there are no words to look for, and the document is only
        ' activated.
        If m_astrWords Is Nothing Then
            Exit Sub
        End If

        Dim strDocText As String = oDoc.Content.Text
        Dim strPattern As String = "" '検索パターン
        For Each w As String In m_astrWords
            Dim strSearchPt As String = "" '単語検索パターン
            ' Each character's pattern from GetWideNarrowPattern is joined with \s*, so a word
            ' still matches when spaces or line breaks fall inside it; the word "ab" becomes
            ' P(a)\s*P(b).
            For i As Integer = 1 To w.Length
                If strSearchPt <> "" Then
                    strSearchPt = strSearchPt & "\s*"
                End If
                Dim w1 As String = Mid(w, i, 1)
                strSearchPt = strSearchPt & clsUtil.GetWideNarrowPattern(w1, True)
            Next
            If strSearchPt <> "" Then
                ' Alternation with | lets the first occurrence of any word match.
                If strPattern <> "" Then
                    strPattern = strPattern & "|"
                End If
                strPattern = strPattern & strSearchPt
            End If
        Next

        If strPattern = "" Then
            'これはないはず
            Exit Sub
        End If

        strPattern = "(" & strPattern & ")"
        '検索してほぼ100％検出される
        Dim mt As System.Text.RegularExpressions.Match = _
                    System.Text.RegularExpressions.Regex.Match("" & strDocText, strPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If mt.Success Then
            'とりあえず1個
            Dim unSearch As String = mt.Value       '見つかったテキスト
            Dim unSearch_tr As String = System.Text.RegularExpressions.Regex.Replace("" & unSearch, "\s+", "")
            '文書内の長さ
            Dim unSearchLen As Integer = mt.Length

            'ブロック間の仕様違いを吸収した検索パターン(スペース("\s+"に対して"\n"に置換)
            Dim strSearchPattern As String = System.Text.RegularExpressions.Regex.Replace("" & unSearch, "\s+", vbLf)
            ' Word's Find cannot take the regex, so only the part of the match before its first
            ' whitespace is searched literally and each hit is checked afterwards.
            Dim astr() As String = Split(strSearchPattern, vbLf)
            Dim strTopOfPattern As String = astr(0)

            Dim doc_con As Microsoft.Office.Interop.Word.Range = oDoc.Content
            ' Selecting the whole content makes Find on the selection cover the whole document;
            ' each successful Execute moves the selection to the hit, so the loop moves forward.
            doc_con.Select()
            Dim win As Microsoft.Office.Interop.Word.Window = oDoc.ActiveWindow
            Dim sel As Microsoft.Office.Interop.Word.Selection = win.Selection
            Dim find As Microsoft.Office.Interop.Word.Find = sel.Find
            find.MatchWildcards = False  'ワイルドカードを利用しない
            find.Forward = True            '前方検索
            find.Text = strTopOfPattern
            Dim finded_ri As Microsoft.Office.Interop.Word.Range = Nothing
            Do While find.Execute()
                Dim ri As Microsoft.Office.Interop.Word.Range = win.Selection.Range
                Dim ri2 As Microsoft.Office.Interop.Word.Range = ri.Duplicate  'まずコピーして
                ' For a match "甲 乙" (length 3) the head is "甲", so the range is extended by 2
                ' characters and its text "甲乙" (whitespace removed) is compared with unSearch_tr.
                Dim extend As Integer = unSearchLen - strTopOfPattern.Length  '検索文字列の拡張長さ
                If extend > 0 Then
                    ri2.MoveEnd(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, extend)
                End If
                Dim ri2_tr As String = System.Text.RegularExpressions.Regex.Replace("" & ri2.Text, "\s+", "")
                If ri2_tr = unSearch_tr Then
                    finded_ri = ri2
                    Exit Do
                End If
            Loop
            If finded_ri IsNot Nothing Then
                ' Collapsing puts the caret at the start of the hit instead of leaving the text
                ' highlighted.
                finded_ri.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                finded_ri.Select()
                win.ScrollIntoView(finded_ri)
            End If
        End If

    End Sub
    Private Sub DisposeObj()
        m_tmpFld.Dispose()
    End Sub

    ''' <summary>
    ''' 検索
    ''' </summary>
    Private Sub SearchDoc()

        ' Cleared first so a rejected or empty search leaves no words from an earlier search.
        m_astrWords = Nothing

        Try
            Dim strKeyWord As String = cboKeyWord.Text    'キーワード
            Dim strKeyWordTrim As String = clsUtil.TrimMultiLine(strKeyWord)
            If strKeyWordTrim = "" Then
                clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.WAR, "確認", "キーワードを入力してください。")
                cboKeyWord.Focus()
                Exit Sub
            End If

            dgvDocList.Rows.Clear()
            ' Runs of whitespace, including line breaks, become one space before splitting; "a  b"
            ' plus a line break plus "c" gives the words a, b, c.
            strKeyWordTrim = System.Text.RegularExpressions.Regex.Replace("" & strKeyWordTrim, "\s+", " ")  '改行をスペースに

            '複数ワード
            Dim astrWords() As String = Split(strKeyWordTrim, " ")
            m_astrWords = astrWords

            '文字列を検索
            Dim doc_texts As List(Of ContractDocTemp.TempDocText) = Me.m_tmp.SearchDocText(astrWords)
            If doc_texts.Count = 0 Then
                clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.INF, "検出データなし", "{0}が見つかりませんでした。", "対象の文書")
                Exit Sub
            End If

            Dim strGlobalID As String  'ファイル名
            Dim strDispFileName As String  '表示用ファイル名
            Dim strDispText As String
            For Each txt As ContractDocTemp.TempDocText In doc_texts
                strGlobalID = txt.DocID
                strDispFileName = m_tmp.GetTempDocName(strGlobalID)
                strDispText = Me.GetDispDocText(txt)
                Me.dgvDocList.Rows.Add(strGlobalID, strDispFileName, strDispText)
            Next
            'キーワードをコンボに登録
            cboKeyWord.Items.Remove(strKeyWord)
            cboKeyWord.Items.Insert(0, strKeyWord)
            cboKeyWord.Text = strKeyWord
            ' Adds the keyword to the history that SetInit loads into the combo.
            Me.m_objHist.AddHistory(strKeyWord)
        Finally        '検索の結果に応じて 開くボタンの使用可否を設定する
            SetOpenTmpBtnEnabled()
        End Try
    End Sub

    ''' <summary>
    ''' リスト表示用検索テキストの取得
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDispDocText(txt As ContractDocTemp.TempDocText) As String

        Dim strDispText As String  '表示用文字列
        Dim intFindIndex As Integer = txt.FindIndex

        ' FindIndex is treated as 0-based, so 1 is added for the 1-based Mid.
        strDispText = Mid(txt.DocText, intFindIndex + 1)
        ' After the first 40 characters, the rest is cut just after its first whitespace, 。、，： or
        ' ；; with no such character the whole remainder is kept.
        If strDispText.Length > 40 Then
            Dim strText1 As String = Strings.Left(strDispText, 40)
            Dim strText2 As String = Mid(strDispText, 41)
            Dim strAdd2 As String = System.Text.RegularExpressions.Regex.Replace("" & strText2, "([\s。、，：；])[\s\S]*$", "$1")
            strDispText = strText1 & strAdd2
        End If
        ' A trailing ellipsis is always added, and a leading one only when the hit is not at the
        ' start of the text.
        strDispText = strDispText & "..."
        If intFindIndex > 0 Then
            strDispText = "..." & strDispText
        End If
        Return strDispText

    End Function

    Private Sub dlgSearchContract_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the temporary folder of tmp_N files; the copies in search_tmp are left in
        ' place.
        DisposeObj()
    End Sub
End Class

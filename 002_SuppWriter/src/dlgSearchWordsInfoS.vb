''' <summary>
''' A dialog that edits two word lists held by clsPatStory_Common_BL.ClaimWordsInfo: an exclusion
''' grid whose rows hold a use flag, a word and a match condition, and an acceptance grid of plain
''' words. The constructor fills both grids from a new ClaimWordsInfo and keeps the document text it
''' is given. The add buttons open dlgWordsW or dlgSelectE_WordsW and pass the returned words to
''' AdddgvWords, and the delete buttons remove one selected row. On OK, every row is trimmed and
''' checked, the stored lists are rebuilt from the grids and saved, and the dialog closes with OK
''' only if every check passed.
''' </summary>
Public Class dlgSearchWordsInfoS

    ' ***********************************************************([Private]定数)*****
    Private Const TIP_ADD_EXCEPT_WORDS As String = "除外する語を追加します。"
    Private Const TIP_ADD_ACCEPT_WORDS As String = "語句として認識する語を追加します。"
    Private Const TIP_DELETE_WORDS As String = "選択した行の内容を削除します。"

    ' ***********************************************************([Private]メンバー変数:インスタンスデータ)*****
    Private m_strDocText As String = ""

    ''' <summary>
    ''' SetInit fills controls that InitializeComponent creates, so it must run after that call.
    ''' </summary>
    Public Sub New(strDocText As String)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        SetInit(strDocText)

    End Sub

    Private Sub cmdAddExceptWord_Click(sender As Object, e As System.EventArgs) Handles cmdAddExceptWord.Click
        Try
            ' ==========================================( 表示処理 )
            Using dlg As New dlgWordsW(gbxExcept.Text, "", "")
                ' On Cancel the grid is left unchanged; on any other result the words the
                ' sub-dialog returns are added.
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                ' グリッドへ追加
                AdddgvWords(dgvExcept, dlg.Words)
            End Using  ' dlg 破棄

        Catch ex As Exception
            ShowErr(Me, "dlgSearchWordsInfoA.cmdAddExceptWord_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The current accepted words, each trimmed, are passed to the extraction dialog together with
    ''' the stored document text.
    ''' </summary>
    Private Sub cmdSampleE_Word_Click(sender As Object, e As System.EventArgs) Handles cmdSampleE_Word.Click
        Dim col_strsWord As New List(Of String)()

        Try
            Dim i As Integer
            For i = 0 To dgvAccept.Rows.Count - 1
                col_strsWord.Add(Trim("" & dgvAccept.Rows(i).Cells(COL_WORD_ACCEPT.Index).Value))
            Next

            Using dlg1 As New dlgSelectE_WordsW(m_strDocText, col_strsWord.ToArray())
                ' OrElse checks NoData first, so the dialog is never shown when NoData is true.
                If dlg1.NoData OrElse dlg1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                ' グリッドへ追加
                AdddgvWords(dgvAccept, dlg1.Words)
            End Using

        Catch ex As Exception
            ShowErr(Me, "dlgSearchWordsInfoA.cmdSampleE_Word_Click", ex)
        End Try
    End Sub

    Private Sub cmdAddAcceptWord_Click(sender As Object, e As System.EventArgs) Handles cmdAddAcceptWord.Click
        Try
            ' ==========================================( 表示処理 )
            Using dlg As New dlgWordsW(gbxAccept.Text, "", "")
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                ' グリッドへ追加
                AdddgvWords(dgvAccept, dlg.Words)
            End Using  ' dlg 破棄

        Catch ex As Exception
            ShowErr(Me, "dlgSearchWordsInfoA.cmdAddExceptWord_Click", ex)
        End Try
    End Sub

    Private Sub cmdDelExceptWord_Click(sender As System.Object, e As System.EventArgs) Handles cmdDelExceptWord.Click

        Try
            DeletedgvWords(dgvExcept)

        Catch ex As Exception
            ShowErr(Me, "dlgSearchWordsInfoA.cmdDelExceptWord_Click", ex)
        End Try
    End Sub

    Private Sub cmdDelAcceptWord_Click(sender As System.Object, e As System.EventArgs) Handles cmdDelAcceptWord.Click

        Try
            DeletedgvWords(dgvAccept)

        Catch ex As Exception
            ShowErr(Me, "dlgSearchWordsInfoA.cmdDelAcceptWord_Click", ex)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click

        Try
            ' When a check fails, CheckAndSavedgvWords has already shown a warning and selected
            ' the bad cell, so the dialog stays open for correction.
            If CheckAndSavedgvWords() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ShowErr(Me, "dlgSearchWordsInfoA.cmdOK_Click", ex)
        End Try

    End Sub

    Private Sub dgvExcept_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvExcept.CellBeginEdit
        ' Mono gives a row's combo cell the column's conditions only once the cell's Items is read;
        ' unread, the editor opens empty and leaving it blanks the row's condition.
        If e.ColumnIndex = COL_EXCEPT_TYPE.Index Then
            Dim objItems As DataGridViewComboBoxCell.ObjectCollection = CType(dgvExcept.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewComboBoxCell).Items
        End If
    End Sub

    Private Sub SetInit(strDocText As String)
        Dim clm As New clsPatStory_Common_BL.ClaimWordsInfo(True)
        Dim dt As System.Data.DataTable
        Dim row As System.Data.DataRow
        Dim intI As Integer
        Dim bln As Boolean
        ' -----------------------------------------------------

        tip.SetToolTip(cmdAddExceptWord, TIP_ADD_EXCEPT_WORDS)
        tip.SetToolTip(cmdAddAcceptWord, TIP_ADD_ACCEPT_WORDS)
        tip.SetToolTip(cmdDelExceptWord, TIP_DELETE_WORDS)
        tip.SetToolTip(cmdDelAcceptWord, TIP_DELETE_WORDS)

        tip.SetToolTip(cmdOK, "入力内容を保存し、この画面を閉じます。")
        tip.SetToolTip(cmdCancel, "入力内容を破棄し、この画面を閉じます。")

        SetGridElementSizeByDpi(dgvAccept)
        SetGridElementSizeByDpi(dgvExcept)

        ' 除外グリッド設定
        ' Mono makes the form's BindingContext on first use, which rebinds the grids and moves
        ' their current cell to the first one; made here, the first edit of a condition keeps its cell.
        Me.BindingContext = New BindingContext()
        ' The first entry is empty, so a row can be left without a condition; such a row is caught
        ' at OK if GetExceptTypeByName maps the cell's text to an empty code.
        COL_EXCEPT_TYPE.Items.Clear()
        COL_EXCEPT_TYPE.Items.Add("")
        COL_EXCEPT_TYPE.Items.Add(clm.GetExceptTypeName(clsPatStory_Common_BL.ClaimWordsInfo.EXCEPT_TYPE.Equal))
        COL_EXCEPT_TYPE.Items.Add(clm.GetExceptTypeName(clsPatStory_Common_BL.ClaimWordsInfo.EXCEPT_TYPE.Start))
        COL_EXCEPT_TYPE.Items.Add(clm.GetExceptTypeName(clsPatStory_Common_BL.ClaimWordsInfo.EXCEPT_TYPE.Finish))
        COL_EXCEPT_TYPE.Items.Add(clm.GetExceptTypeName(clsPatStory_Common_BL.ClaimWordsInfo.EXCEPT_TYPE.Include))

        For intI = 0 To clm.dtExcept.Rows.Count - 1
            row = clm.dtExcept.Rows(intI)
            ' Each stored row is shown as its use flag, its word and the display name of its
            ' stored type code, so the combo column holds names while storage holds codes.
            dgvExcept.Rows.Add(clsUtil.ConvStrToBln(CStr(row("USE"))), "" & row("WORD"), clm.GetExceptTypeName("" & row("EXCEPT_TYPE")))
        Next
        ' 受理グリッド設定
        dt = clm.dtAccept(False)
        For intI = 0 To dt.Rows.Count - 1
            row = dt.Rows(intI)
            dgvAccept.Rows.Add("" & row("WORD"))
        Next
        '
        SetcmdDelEnabled()
        '「英字略語の抽出」ボタン設定
        m_strDocText = strDocText
        ' The extraction button is enabled only when the document text is non-empty.
        bln = m_strDocText <> ""
        cmdSampleE_Word.Enabled = bln
    End Sub

    Private Sub SetcmdDelEnabled()
        ' Each delete button is enabled only while its grid has at least one row; add and delete
        ' call this again after they change a grid.
        cmdDelExceptWord.Enabled = (dgvExcept.Rows.Count > 0)
        cmdDelAcceptWord.Enabled = (dgvAccept.Rows.Count > 0)
    End Sub

    ''' <summary>
    ''' Empty strings are skipped. A word is dropped when it already matches a cell in the
    ''' acceptance grid, but every non-empty word is added to the exclusion grid with its use flag
    ''' set and no condition. For example, acceptance rows {"CPU"} and words {"CPU", "", "GPU"} add
    ''' only "GPU" as row 1, which is then selected.
    ''' </summary>
    Private Sub AdddgvWords(dgv As DataGridView, ParamArray astrWords() As String)
        Dim bln As Boolean
        Dim intI As Integer
        Dim intJ As Integer
        Dim intbkRow As Integer
        Dim intCol As Integer = 0

        intbkRow = dgv.Rows.Count
        ' The exclusion grid's first column is the use checkbox, so the word sits in column 1; in
        ' the acceptance grid it sits in column 0.
        If dgv.Equals(dgvExcept) Then
            intCol = 1           'Exceptグリッド
        End If
        For intI = 0 To astrWords.Length - 1
            If astrWords(intI) <> "" Then
                ' 既存チェック
                bln = False
                If Not dgv.Equals(dgvExcept) Then      '受理グリッド
                    For intJ = 0 To dgv.Rows.Count - 1
                        ' Rows added earlier in this loop are also compared, so a word repeated in
                        ' the input is added only once.
                        If "" & dgv.Rows(intJ).Cells(intCol).Value = astrWords(intI) Then
                            bln = True
                            Exit For
                        End If
                    Next
                End If

                If Not bln Then
                    If dgv.Equals(dgvExcept) Then       'Exceptグリッド
                        ' グリッドへ追加（受理語には追加しない）
                        dgv.Rows.Add(True, astrWords(intI))
                    Else
                        ' グリッドへ追加
                        dgv.Rows.Add(astrWords(intI))
                    End If
                End If
            End If
        Next
        ' 行が増えていれば、追加した最初の行を選択
        If dgv.Rows.Count > intbkRow Then
            ' intbkRow still holds the row count from before the additions, so it is the index of
            ' the first new row.
            dgv.Rows(intbkRow).Cells(intCol).Selected = True
        End If
        ' 「削除」ボタンの状態設定
        SetcmdDelEnabled()
    End Sub

    ''' <summary>
    ''' All rows are checked before anything is written, so the stored lists change only when every
    ''' row passes. Trimmed text is written back into the grid even when a later check fails.
    ''' </summary>
    Private Function CheckAndSavedgvWords() As Boolean
        Dim clm As New clsPatStory_Common_BL.ClaimWordsInfo(True)
        Dim objRow As System.Windows.Forms.DataGridViewRow
        Dim intI As Integer

        For intI = 0 To dgvExcept.Rows.Count - 1
            objRow = dgvExcept.Rows(intI)
            objRow.Cells(COL_WORD_EXCEPT.Index).Value = Trim("" & objRow.Cells(COL_WORD_EXCEPT.Index).Value)
            If "" & objRow.Cells(COL_WORD_EXCEPT.Index).Value = "" Then
                ShowMsg(Me, MSG_TYPE.WAR, "入力エラー", "「{0}」を入力してください。", COL_WORD_EXCEPT.HeaderText)
                objRow.Cells(COL_WORD_EXCEPT.Index).Selected = True
                Return False
            End If
            ' The condition's display name is turned back into its type code; an empty code means
            ' no valid condition was chosen.
            If clsPatStory_Common_BL.ClaimWordsInfo.GetExceptTypeByName("" & objRow.Cells(COL_EXCEPT_TYPE.Index).Value) = "" Then
                ShowMsg(Me, MSG_TYPE.WAR, "入力エラー", "「{0}」を選択してください。", COL_EXCEPT_TYPE.HeaderText)
                objRow.Cells(COL_EXCEPT_TYPE.Index).Selected = True
                Return False
            End If

            objRow = Nothing
        Next

        For intI = 0 To dgvAccept.Rows.Count - 1
            objRow = dgvAccept.Rows(intI)
            objRow.Cells(COL_WORD_ACCEPT.Index).Value = Trim("" & objRow.Cells(COL_WORD_ACCEPT.Index).Value)
            If "" & objRow.Cells(COL_WORD_ACCEPT.Index).Value = "" Then
                ShowMsg(Me, MSG_TYPE.WAR, "入力エラー", "「{0}」を入力してください。", COL_WORD_ACCEPT.HeaderText)
                objRow.Cells(COL_WORD_ACCEPT.Index).Selected = True
                Return False
            End If
            objRow = Nothing
        Next

        ' The stored exclusion list is emptied and then refilled in grid order, so rows deleted in
        ' the grid disappear from storage as well.
        clm.ClearExceptWord()
        For intI = 0 To dgvExcept.Rows.Count - 1
            objRow = dgvExcept.Rows(intI)
            clm.AddExceptWord("" & objRow.Cells(COL_WORD_EXCEPT.Index).Value, _
                clsPatStory_Common_BL.ClaimWordsInfo.GetExceptTypeByName("" & objRow.Cells(COL_EXCEPT_TYPE.Index).Value), CBool(objRow.Cells(COL_USE.Index).Value), False)
            objRow = Nothing
        Next

        ' 受理グリッドの内容を受理語配列へ格納
        clm.ClearAcceptWord()
        For intI = 0 To dgvAccept.Rows.Count - 1
            Dim objRow1 As System.Windows.Forms.DataGridViewRow
            objRow1 = dgvAccept.Rows(intI)
            clm.AddAcceptWord("" & objRow1.Cells(COL_WORD_ACCEPT.Index).Value)
            objRow1 = Nothing
        Next

        ' Saving happens only after both lists have been rebuilt, so both are written together.
        clm.SaveClaimWordsInfo()
        Return True
    End Function

    '概要:dgvWordsで選択された行を削除する
    Private Sub DeletedgvWords(dgv As DataGridView)
        Dim intRow As Integer

        ' 行が選択されていなければ終わる
        If dgv.SelectedRows.Count = 0 Then Exit Sub
        ' Only the first entry in SelectedRows is removed, even when several rows are selected.
        intRow = dgv.SelectedRows(0).Index
        If intRow < 0 Then Exit Sub
        ' 行を削除
        dgv.Rows.RemoveAt(intRow)

        SetcmdDelEnabled()
    End Sub

End Class

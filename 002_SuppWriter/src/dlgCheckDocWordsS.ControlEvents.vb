' Event handlers and setup for a Word add-in dialog that lists words found in the active
' document's window in four grids: special words, spelling variants with a base and a similar
' word, repeats, and units. Checkbox and numeric-filter handlers rebuild the matching grid, but
' only once m_blnLoaded is true. Double-clicking a row, or choosing Show from a context menu,
' reads that row's word. It then collects longer listed words that contain it as exceptions and
' passes both to HilightDocWords, with the whole document content as the search range. SetInit
' fills the sort and filter combo boxes and restores the saved highlight count from m_htParaUser.
' It also wraps the document as a VSTO host item so that doc_Shutdown runs when the document
' closes.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Word
Imports System.Text.RegularExpressions

Partial Public Class dlgCheckDocWordsS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the repeat grid only after loading has finished, so check states set during setup
    ''' do not trigger a rebuild.
    ''' </summary>
    Private Sub chkIgnore1ChrRepeat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIgnore1ChrRepeat.CheckedChanged
        Try
            If (Me.m_blnLoaded = True) Then
                Me.SetdgvRepeat()
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.chkIgnore1ChrRepeat_CheckedChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same load guard as the repeat checkbox, but this one rebuilds the unit grid.
    ''' </summary>
    Private Sub chkIgnore1ChrUnit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIgnore1ChrUnit.CheckedChanged
        Try
            If (Me.m_blnLoaded = True) Then
                Me.SetdgvUnit()
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.chkIgnore1ChrUnit_CheckedChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When focus leaves one of the four numeric boxes with text that is not numeric (for example
    ''' empty or "1a"), the text is reset from Value, so the box again shows the last accepted
    ''' number.
    ''' </summary>
    Private Sub num_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numFilterLengthDiff.LostFocus, numFilterMinLength.LostFocus, numFilterMaxUnmatch.LostFocus, numHilightMaxCnt.LostFocus
        Dim num As NumericUpDown = DirectCast(sender, NumericUpDown)
        Try
            If Not IsNumeric(num.Text) Then
                num.Text = CStr(num.Value)
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.num_LostFocus", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes typed text into Value at once instead of waiting for validation, so the ValueChanged
    ''' handlers react while the user types.
    ''' </summary>
    Private Sub num_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numFilterLengthDiff.TextChanged, numFilterMinLength.TextChanged, numFilterMaxUnmatch.TextChanged, numHilightMaxCnt.TextChanged
        Dim intValue As Integer = 0
        Dim num As NumericUpDown = DirectCast(sender, NumericUpDown)
        Try
            ' Text written before loading ends, such as the saved count restored in SetInit, is
            ' not converted to Value here.
            If (Me.m_blnLoaded = False) Then
                Exit Sub
            End If

            ' Non-integer text leaves Value unchanged; num_LostFocus later restores the text.
            If (Integer.TryParse(num.Text, intValue) = False) Then
                Exit Sub
            End If

            ' Out-of-range numbers are ignored rather than clamped, because setting
            ' NumericUpDown.Value outside Minimum..Maximum throws ArgumentOutOfRangeException.
            ' With a range of 1..10, typing "12" keeps the old Value, while "7" sets Value to 7.
            If ((intValue < num.Minimum) OrElse (num.Maximum < intValue)) Then
                Exit Sub
            End If

            num.Value = intValue
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.num_TextChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also fires from num_TextChanged while the user types, so the stored count follows each
    ''' accepted keystroke.
    ''' </summary>
    Private Sub numHilightMaxCnt_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numHilightMaxCnt.ValueChanged
        Try
            If (Me.m_blnLoaded = True) Then
                ' Recolours the rows for the new maximum count, then stores it under
                ' MINOR_WORD_HILIGHT_MAX_COUNT for the next time the dialog opens (the box's text is
                ' updated only after this event).
                Me.SetGridRowBackColor()

                ''最多使用語句数を記録し次回起動時に反映する
                m_htParaUser.Item("MINOR_WORD_HILIGHT_MAX_COUNT") = CStr(numHilightMaxCnt.Value)
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.numHilightMaxCnt_ValueChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The three fluctuation filter boxes share this handler, and any change to one of them
    ''' rebuilds the whole fluctuation grid.
    ''' </summary>
    Private Sub numFilter_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numFilterLengthDiff.ValueChanged, numFilterMinLength.ValueChanged, numFilterMaxUnmatch.ValueChanged
        Try
            If (Me.m_blnLoaded = True) Then
                Me.SetdgvFluctuation()
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.numFilter_ValueChanged", ex)
        End Try
    End Sub

    Private Sub cmdExportListCSV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExportListCSV.Click
        Try
            Me.ExportListCSV()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cmdExportListCSV_Click", ex)
        End Try
    End Sub

    Private Sub cmiShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiShowExact.Click, cmiShowPartial.Click
        Try
            If (Me.dgvWordsSpec.SelectedRows.Count = 0) Then Exit Sub
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cmiShow_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the first selected cell; dgv_CellMouseDown leaves just the right-clicked cell selected,
    ''' so this is the cell under the pointer.
    ''' </summary>
    Private Sub cmiShowFluct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiShowExact_Fluct.Click
        Try
            If (Me.dgvFluctuation.SelectedCells.Count = 0) Then Exit Sub
            Dim dcSelected As DataGridViewCell = Me.dgvFluctuation.SelectedCells(0)
            Me.ShowFluctuationLocation(dcSelected.RowIndex, dcSelected.ColumnIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cmiShowFluctuation_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Highlights every occurrence of the clicked cell's text in the document. Listed words that
    ''' contain that text plus more characters are passed as exceptions, so that HilightDocWords can
    ''' tell them apart from the target.
    ''' </summary>
    Private Sub ShowFluctuationLocation(ByVal intRow As Integer, ByVal intCol As Integer)
        ' Negative indices come from header clicks and need no search.
        If (intRow < 0) Then Exit Sub
        If (intCol < 0) Then Exit Sub

        ''表記ゆれに該当する語句すべてが対象
        Dim intCols() As Integer = {COL_BASE_WORD.Index, COL_SIMILAR_WORD.Index}

        '' 要素検索
        Dim lstTarget As New List(Of Word.Range)
        lstTarget.Add(Me.m_oWin.Document.Content)

        ''検索a
        Dim w_searchTrg As String = "" & Me.dgvFluctuation(intCol, intRow).Value.ToString
        ' The wrapper below needs at least one extra character before or after. If the helper's
        ' pattern matches "AB", then "ABC" and "xAB" match it but "AB" alone does not, so the
        ' target itself never becomes an exception.
        Dim strPattern As String = clsUtil.GetWideNarrowPattern(w_searchTrg, True)
        ''  先に任意の文字列があるか
        ''  後に任意の文字列があるか..
        strPattern = "(.+" & strPattern & "|" & strPattern & ".+)"

        ' Both columns of every row are scanned, so the same text can be found many times; the
        ' Contains check keeps each exception only once.
        Dim lstExcepts As New List(Of String)
        Dim intRowIdx As Integer
        For intRowIdx = 0 To Me.dgvFluctuation.Rows.Count - 1
            For Each intColIdx As Integer In intCols
                Dim w_searchTxt_Col As String = "" & Me.dgvFluctuation.Item(intColIdx, intRowIdx).Value.ToString

                If (Regex.IsMatch("" & w_searchTxt_Col, strPattern) = True) Then

                    If Not (lstExcepts.Contains(w_searchTxt_Col) = True) Then
                        lstExcepts.Add(w_searchTxt_Col)
                    End If
                End If
            Next
        Next


        Me.HilightDocWords(w_searchTrg, lstExcepts, lstTarget, Nothing)
    End Sub

    Private Sub cmiShowRepeat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiShowRepeat.Click
        Try
            If (Me.dgvKanjiRepeat.SelectedRows.Count = 0) Then Exit Sub
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cmiShowRepeat_Click", ex)
        End Try
    End Sub

    Private Sub cmiShowUnit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiShowUnit.Click
        Try
            If (Me.dgvUnit.SelectedRows.Count = 0) Then Exit Sub
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cmiShowRepeat_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' On a right-click, selects just the clicked cell, so the context-menu actions that read the
    ''' selection act on the cell under the pointer. Header rows are ignored.
    ''' </summary>
    Private Sub dgv_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvWordsSpec.CellMouseDown, dgvFluctuation.CellMouseDown, dgvKanjiRepeat.CellMouseDown, dgvUnit.CellMouseDown
        Try
            If (e.RowIndex < 0) Then Exit Sub

            If (e.Button = MouseButtons.Right) Then
                Dim dgv As DataGridView = DirectCast(sender, DataGridView)
                dgv.ClearSelection()
                dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgv_CellMouseDown", ex)
        End Try
    End Sub

    Private Sub dgvWordsSpec_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvWordsSpec.CellMouseDoubleClick
        Try
            ' Header double-clicks pass -1, which ShowWordLocation rejects.
            Me.ShowWordLocation(e.RowIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgvWordsSpec_CellMouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like ShowFluctuationLocation, but scans only the special-word column of each row for
    ''' longer entries that contain the clicked word.
    ''' </summary>
    Private Sub ShowWordLocation(ByVal intRow As Integer)
        If (intRow < 0) Then Exit Sub

        ''語句a,b'がbで使用するaは認められない。 

        '' 要素検索
        Dim lstTarget As New List(Of Word.Range)
        lstTarget.Add(Me.m_oWin.Document.Content)

        ''検索a
        Dim w_searchTrg As String = "" & Me.dgvWordsSpec.Item(COL_WORD_SPEC.Index, intRow).Value
        ' The same wrapper as for fluctuations: only listed words with at least one extra
        ' character around the target become exceptions.
        Dim strPattern As String = clsUtil.GetWideNarrowPattern(w_searchTrg, True)
        ''  先に任意の文字列があるか
        ''  後に任意の文字列があるか..
        strPattern = "(.+" & strPattern & "|" & strPattern & ".+)"

        Dim lstExcepts As New List(Of String)
        For intRowIdx As Integer = 0 To Me.dgvWordsSpec.Rows.Count - 1
            Dim w_searchTxt_Col As String = "" & Me.dgvWordsSpec.Item(COL_WORD_SPEC.Index, intRowIdx).Value

            If (Regex.IsMatch("" & w_searchTxt_Col, strPattern) = True) Then

                If Not (lstExcepts.Contains(w_searchTxt_Col) = True) Then
                    lstExcepts.Add(w_searchTxt_Col)
                End If
            End If
        Next
        Me.HilightDocWords(w_searchTrg, lstExcepts, lstTarget, Nothing)
    End Sub

    Private Sub dgvFluctuation_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvFluctuation.CellMouseDoubleClick
        Try
            Me.ShowFluctuationLocation(e.RowIndex, e.ColumnIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgvFluctuation_CellMouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Custom painting covers only the base-word and similar-word columns; other columns keep the
    ''' grid's default painting.
    ''' </summary>
    Private Sub dgvFluctuation_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvFluctuation.CellPainting
        Try
            If (e.RowIndex < 0) Then Exit Sub

            Select Case e.ColumnIndex
                Case Me.COL_BASE_WORD.Index
                    Me.PaintWordCell(e)

                Case Me.COL_SIMILAR_WORD.Index
                    Me.PaintSimilarWordCell(e)

            End Select
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgvFluctuation_CellPainting", ex)
        End Try
    End Sub

    ''' <summary>
    ''' m_lstSelectedCell holds the base-word cells marked by the previous selection. Each one is
    ''' invalidated and removed, so it repaints through CellPainting. If the new current cell is a
    ''' base word, the base-word cells of every row with the same text are marked and invalidated
    ''' instead, and m_cel records the clicked cell. Any other column clears m_cel and leaves
    ''' nothing marked.
    ''' </summary>
    Private Sub dgvFluctuation_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvFluctuation.SelectionChanged
        Try
            Dim intColIdx As Integer
            Dim lstDelCell As New List(Of DataGridViewCell)
            ' The old cells are copied to a separate list first, because removing items from
            ' m_lstSelectedCell while enumerating it would throw InvalidOperationException.
            lstDelCell.AddRange(Me.m_lstSelectedCell)
            For Each delCell As DataGridViewCell In lstDelCell
                Me.dgvFluctuation.InvalidateCell(delCell)
                Me.m_lstSelectedCell.Remove(delCell)
            Next

            If (Me.dgvFluctuation.SelectedCells.Count = 0) Then Exit Sub

            intColIdx = Me.COL_BASE_WORD.Index '' 同じ基本語句の行を背景色対象とする

            Dim curCell As DataGridViewCell = dgvFluctuation.SelectedCells(0)
            If (curCell.ColumnIndex = Me.COL_BASE_WORD.Index) Then
                Dim lstRows As List(Of DataGridViewRow)
                Me.m_cel = curCell
                ' Concatenating with "" turns a Nothing value into "", so cells with no value
                ' compare equal to an empty key instead of failing.
                Dim w_Key As String = "" & curCell.Value
                lstRows = (From row As DataGridViewRow In dgvFluctuation.Rows
                            Where "" & row.Cells(intColIdx).Value = w_Key
                            Select row).ToList()

                For Each insRow As DataGridViewRow In lstRows
                    Dim backCell As DataGridViewCell = insRow.Cells(intColIdx)
                    Me.m_lstSelectedCell.Add(backCell)
                    ' The clicked cell itself is added but not invalidated here, since the grid
                    ' repaints a newly selected cell on its own.
                    If (backCell.Equals(curCell) = False) Then
                        Me.dgvFluctuation.InvalidateCell(backCell)
                    End If
                Next
            Else
                Me.m_cel = Nothing
            End If

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgvFluctuation_SelectionChanged", ex)
        End Try
    End Sub

    Private Sub dgvKanjiRepeat_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvKanjiRepeat.CellMouseDoubleClick
        Try
            Me.ShowRepeatLocation(e.RowIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgvKanjiRepeat_CellMouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other locators, this one uses no pattern: every repeat entry whose text differs
    ''' from the target becomes an exception. Rows equal to the target are left out, and other
    ''' duplicate texts are added once per row.
    ''' </summary>
    Private Sub ShowRepeatLocation(ByVal intRow As Integer)
        If (intRow < 0) Then Exit Sub

        '' 要素検索
        Dim lstTarget As New List(Of Word.Range)
        lstTarget.Add(Me.m_oWin.Document.Content)

        ''検索a
        Dim w_searchTrg As String = "" & Me.dgvKanjiRepeat.Item(COL_REPEAT.Index, intRow).Value

        Dim lstExcepts As New List(Of String)
        Dim intRowIdx As Integer
        For intRowIdx = 0 To Me.dgvKanjiRepeat.Rows.Count - 1
            Dim w_searchTxt_Col As String = "" & Me.dgvKanjiRepeat.Item(COL_REPEAT.Index, intRowIdx).Value

            If Not (w_searchTxt_Col = w_searchTrg) Then
                lstExcepts.Add(w_searchTxt_Col)
            End If
        Next

        Me.HilightDocWords(w_searchTrg, lstExcepts, lstTarget, Nothing)
    End Sub

    Private Sub dgvUnit_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvUnit.CellMouseDoubleClick
        Try
            Me.ShowUnitLocation(e.RowIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.dgvUnit_CellMouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like the fluctuation locator, but the target's own text is skipped before the regex test. No
    ''' Contains check is made, so a unit listed in two rows is added twice.
    ''' </summary>
    Private Sub ShowUnitLocation(ByVal intRow As Integer)
        If (intRow < 0) Then Exit Sub

        '' 要素検索
        Dim lstTarget As New List(Of Word.Range)
        lstTarget.Add(Me.m_oWin.Document.Content)

        ''検索a
        Dim w_searchTrg As String = "" & Me.dgvUnit.Item(COL_UNIT.Index, intRow).Value
        Dim strPattern As String = clsUtil.GetWideNarrowPattern(w_searchTrg, True)

        strPattern = "(.+" & strPattern & "|" & strPattern & ".+)" '' 包含語句はOK

        Dim lstExcepts As New List(Of String)
        Dim intRowIdx As Integer
        For intRowIdx = 0 To Me.dgvUnit.Rows.Count - 1
            Dim w_searchTxt_Col As String = "" & Me.dgvUnit.Item(COL_UNIT.Index, intRowIdx).Value

            If Not (w_searchTxt_Col = w_searchTrg) Then ''除外語句自体でない場合

                If (Regex.IsMatch("" & w_searchTxt_Col, strPattern) = True) Then
                    lstExcepts.Add(w_searchTxt_Col)
                End If
            End If
        Next

        Me.HilightDocWords(w_searchTrg, lstExcepts, lstTarget, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the dialog's one-time setup. It fetches the highlight info for the window, binds the
    ''' combo boxes, restores the saved count, matches the panels to their checkboxes, and finally
    ''' subscribes to the document's shutdown.
    ''' </summary>
    Private Sub SetInit()
        Dim oWin As Word.Window
        oWin = Me.m_oWin
        Me.m_hri = Globals.ThisAddIn_Spw.GetCheckHilightInfo(oWin)

        Me.tip.SetToolTip(Me.cmdSetUp, TIP_SETUP)
        Me.tip.SetToolTip(Me.cmdRefresh, TIP_REFRESH)
        Me.tip.SetToolTip(Me.cmdClose, "この画面を閉じます。")

        ' Each combo box is bound to a two-column DataTable: CBO_ID_KEY holds the value returned
        ' by SelectedValue and NAME holds the displayed text.
        Dim dtSort_SpecW As New DataTable
        dtSort_SpecW.Columns.Add(CBO_ID_KEY, GetType(clsPatStoryW_BL.SORT_TYPE))
        dtSort_SpecW.Columns.Add("NAME", GetType(String))
        Dim drNew As DataRow
        drNew = dtSort_SpecW.NewRow()
        drNew.Item(CBO_ID_KEY) = clsPatStoryW_BL.SORT_TYPE.Word
        drNew.Item("NAME") = DISP_SORT_WORD
        dtSort_SpecW.Rows.Add(drNew)
        drNew = dtSort_SpecW.NewRow()
        drNew.Item(CBO_ID_KEY) = clsPatStoryW_BL.SORT_TYPE.Reverse
        drNew.Item("NAME") = DISP_SORT_WORD_REVERSE
        dtSort_SpecW.Rows.Add(drNew)
        drNew = dtSort_SpecW.NewRow()
        drNew.Item(CBO_ID_KEY) = clsPatStoryW_BL.SORT_TYPE.Length
        drNew.Item("NAME") = DISP_SORT_LENGTH
        dtSort_SpecW.Rows.Add(drNew)
        drNew = dtSort_SpecW.NewRow()
        drNew.Item(CBO_ID_KEY) = clsPatStoryW_BL.SORT_TYPE.Count
        drNew.Item("NAME") = DISP_SORT_COUNT
        dtSort_SpecW.Rows.Add(drNew)
        dtSort_SpecW.AcceptChanges()

        ' The combo box is bound to a copy, so it does not share rows with dtSort_SpecW.
        Dim dtSort_SpecW2 As DataTable = dtSort_SpecW.Copy
        With Me.cboSort_WordsSpec
            .DataSource = dtSort_SpecW2
            .ValueMember = CBO_ID_KEY
            .DisplayMember = "NAME"
            .SelectedValue = CInt(clsPatStoryW_BL.SORT_TYPE.Count)

            ' If no row matches the requested value, SelectedIndex stays -1, so the first entry is
            ' chosen instead.
            If (.SelectedIndex < 0) Then
                .SelectedIndex = 0
            End If
        End With

        Me.tip.SetToolTip(Me.cmdSetUp, TIP_SETUP)
        Me.tip.SetToolTip(Me.cmdRefresh, TIP_REFRESH)
        Me.tip.SetToolTip(Me.cmdClose, "この画面を閉じます。")

        clsPatStory_Common_BL.SetGridElementSizeByDpi(Me.dgvWordsSpec)
        clsPatStory_Common_BL.SetGridElementSizeByDpi(Me.dgvFluctuation)
        clsPatStory_Common_BL.SetGridElementSizeByDpi(Me.dgvKanjiRepeat)
        clsPatStory_Common_BL.SetGridElementSizeByDpi(Me.dgvUnit)

        ''最多使用語句数を記録し次回起動時に反映する
        Dim w_val As String = "" & m_htParaUser.Item("MINOR_WORD_HILIGHT_MAX_COUNT")
        If (w_val <> "") Then numHilightMaxCnt.Text = w_val

        ''一文字単位フィルタ
        Dim dtFilterOneChr As New DataTable
        ' The first row's empty key stands for "all" and is the value selected below.
        dtFilterOneChr.Columns.Add(CBO_ID_KEY, GetType(String))
        dtFilterOneChr.Columns.Add("NAME", GetType(String))
        drNew = dtFilterOneChr.NewRow()
        drNew.Item(CBO_ID_KEY) = ""
        drNew.Item("NAME") = DISP_COND_ALL
        dtFilterOneChr.Rows.Add(drNew)
        drNew = dtFilterOneChr.NewRow()
        drNew.Item(CBO_ID_KEY) = KEY_COND_KATAKANA
        drNew.Item("NAME") = DISP_COND_KATAKANA
        dtFilterOneChr.Rows.Add(drNew)
        drNew = dtFilterOneChr.NewRow()
        drNew.Item(CBO_ID_KEY) = KEY_COND_CJK
        drNew.Item("NAME") = DISP_COND_CJK
        dtFilterOneChr.Rows.Add(drNew)
        drNew = dtFilterOneChr.NewRow()
        drNew.Item(CBO_ID_KEY) = KEY_COND_E_WORD
        drNew.Item("NAME") = DISP_COND_E_WORD
        dtFilterOneChr.Rows.Add(drNew)
        dtFilterOneChr.AcceptChanges()
        Me.cboCondition.DataSource = dtFilterOneChr
        Me.cboCondition.ValueMember = CBO_ID_KEY
        Me.cboCondition.DisplayMember = "NAME"
        Me.cboCondition.SelectedValue = ""

        If (Me.cboCondition.SelectedIndex < 0) Then
            Me.cboCondition.SelectedIndex = 0
        End If

        ' Only word order and reverse-word order are offered for the fluctuation grid.
        Dim dtSort_Fluct As New DataTable
        dtSort_Fluct.Columns.Add(CBO_ID_KEY, GetType(clsPatStoryW_BL.SORT_TYPE))
        dtSort_Fluct.Columns.Add("NAME", GetType(String))
        Dim drSort_New As DataRow
        drSort_New = dtSort_Fluct.NewRow()
        drSort_New.Item(CBO_ID_KEY) = clsPatStoryW_BL.SORT_TYPE.Word
        drSort_New.Item("NAME") = DISP_SORT_WORD
        dtSort_Fluct.Rows.Add(drSort_New)
        drSort_New = dtSort_Fluct.NewRow()
        drSort_New.Item(CBO_ID_KEY) = clsPatStoryW_BL.SORT_TYPE.Reverse
        drSort_New.Item("NAME") = DISP_SORT_WORD_REVERSE
        dtSort_Fluct.Rows.Add(drSort_New)

        drSort_New.AcceptChanges()
        With Me.cboSort_Fluctuation
            .DataSource = dtSort_Fluct
            .ValueMember = CBO_ID_KEY
            .DisplayMember = "NAME"
            .SelectedValue = clsPatStoryW_BL.SORT_TYPE.Word

            If (.SelectedIndex < 0) Then
                .SelectedIndex = 0
            End If
        End With

        ' Each option panel starts enabled or disabled to match its checkbox, using the same
        ' helpers as later toggles.
        Me.SetHilightCtrlEnabled()
        Me.SetLengthDiffCtrlEnabled()
        Me.SetUnmatchPartCtrlEnabled()
        Me.SetOnlyKanjiKatakanaCtrlEnabled()

        Dim w_doc As Word.Document = Me.m_oWin.Document
        ' GetVstoObject wraps the interop document in a VSTO host item, which exposes the Shutdown
        ' event subscribed to next.
        Me.m_doc = Globals.Factory.GetVstoObject(DirectCast(w_doc, Word._Document))

        ' Subscribes doc_Shutdown to the document's Shutdown event.
        AddHandler Me.m_doc.Shutdown, AddressOf Me.doc_Shutdown
    End Sub

    Private Sub RefreshForm()
        ''画面幅なども合わせて再設定

        Dim cls As New clsPatStoryW_BL.SuspendShowCommentsEtc(Me.m_oWin, "")

        ' Rebuilds the form through SetForm after the helper object has been created for the
        ' window.
        Me.SetForm()
    End Sub

    ''' <summary>
    ''' A public entry point that highlights a given keyword across the whole document. A keyword
    ''' that is blank after trimming does nothing, and a missing exception list is treated as empty.
    ''' </summary>
    Public Sub ShowSpecWord(ByVal strItemID As String, ByVal strKeyWord As String, Optional ByVal lstExceptWord As List(Of String) = Nothing)
        If (strKeyWord.Trim = "") Then Exit Sub

        Dim lstTarget As New List(Of Word.Range)
        lstTarget.Add(Me.m_oWin.Document.Content)

        If (lstExceptWord Is Nothing) Then
            lstExceptWord = New List(Of String)
        End If

        Me.HilightDocWords(strKeyWord, lstExceptWord, lstTarget, Nothing)

    End Sub

    Private Sub SetHilightCtrlEnabled()
        ' The highlight-count panel can be edited only while highlighting is checked; the three
        ' helpers below follow the same one-line pattern for their own panels.
        Me.pnlHilightMaxCnt.Enabled = Me.chkHilight.Checked
    End Sub

    Private Sub SetLengthDiffCtrlEnabled()
        Me.pnlLengthDiff.Enabled = Me.chkShowWordLengthDiff.Checked
    End Sub

    Private Sub SetUnmatchPartCtrlEnabled()
        Me.pnlUnmatchPart.Enabled = Me.chkUnmatchPart.Checked
    End Sub

    Private Sub SetOnlyKanjiKatakanaCtrlEnabled()
        Me.pnlOnlyKanjiKatakana.Enabled = Me.chkOnlyKanjiKatakana.Checked
    End Sub

End Class

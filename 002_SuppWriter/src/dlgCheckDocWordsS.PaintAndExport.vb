' Supports the word-check dialog's result grids. It decides whether two spellings of a term are
' variant notations, custom-paints the variant-word and similar-word columns, colors and sorts the
' word list, exports a grid to CSV, and highlights words in a Word document. IsFluctuated applies
' length and span rules, then hands each position array to IsFluctuatedSub, which clusters nearby
' positions. The painting routines share m_cel, m_dicSimBaseWordInfo, m_intEllipsisWidth and the
' current sort selection, and set e.Handled when they draw a cell themselves. fncHighlight drives
' Find through the window's Selection and restores the selection and screen updating when it
' finishes.
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Collections.Generic
Imports System.Drawing.Text

Partial Public Class dlgCheckDocWordsS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 用字用語の表記揺れか判断する
    ''' </summary>
    ''' <param name="achr1">表記１</param>
    ''' <param name="achr2">表記２</param>
    ''' <param name="aintPos1">表記１とは異なる用字の位置</param>
    ''' <param name="aintPos2">表記２とは異なる用字の位置</param>
    ''' <returns>表記ゆれの場合true</returns>
    ''' <remarks></remarks>
    Private Function IsFluctuated(achr1 As Char(), achr2 As Char(), aintPos1 As Integer(), aintPos2 As Integer()) As Boolean
        ' Each word longer than two characters must have at least half of its characters marked as
        ' differing. For example, a 5-character word with 2 differing positions gives 5 > 4 and is
        ' rejected, while 3 positions passes.
        If achr1.Length > 2 AndAlso achr1.Length > aintPos1.Length * 2 Then
            Return False
        End If
        If achr2.Length > 2 AndAlso achr2.Length > aintPos2.Length * 2 Then
            Return False
        End If
        ' Two 2-character words count as variants when at least one position matches, so 'AB' vs
        ' 'AC' passes and 'AB' vs 'CD' fails. The position arrays are not read on this path.
        If achr1.Length = 2 AndAlso achr2.Length = 2 Then
            If achr1(0) <> achr2(0) AndAlso
               achr1(1) <> achr2(1) Then
                Return False
            End If
            Return True
        End If

        '両方とも異なる用字の数が１でない場合
        Dim intDiff As Integer
        ' intDiff is the larger count of unchanged characters in the two words. Lengths 5 and 4
        ' with 3 and 2 differing positions both give 2.
        intDiff = Math.Max(achr1.Length - aintPos1.Length, achr2.Length - aintPos2.Length)
        '異なる用字だけで連続２文字以上の場合

        '異なる用字が連続する文字数
        Dim intDiffLen As Integer
        ' From here both position arrays are read at their first and last element, and the span is
        ' taken as last minus first, so positions are expected non-empty and ascending. The result
        ' is the shorter span plus one: {1,2,3} and {1,2} give min(2,1)+1 = 2.
        intDiffLen = Math.Min(aintPos1(aintPos1.Length - 1) - aintPos1(0),
                              aintPos2(aintPos2.Length - 1) - aintPos2(0)) + 1

        ' More than two shared characters combined with a differing span of a single character is
        ' not treated as a variant.
        If intDiff > 2 AndAlso
           intDiffLen < 2 Then
            '異なる用字の文字数==単語の長さの2/3以上のとき、１文字（まとまり）なら表記ゆれとする
            '異なる用字の文字数==単語の長さの2/3より少ないとき、2文字（まとまり）なら表記ゆれとする
            Return False
        End If

        ' Both words must pass the clustering test with the same intDiffLen.
        If IsFluctuatedSub(aintPos1, intDiffLen) = False OrElse
           IsFluctuatedSub(aintPos2, intDiffLen) = False Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Splits the differing positions into clusters and keeps only clusters that span at least two
    ''' characters. It accepts when those clusters together span at least half of intLength and hold
    ''' at least 70% of all positions.
    ''' </summary>
    Private Function IsFluctuatedSub(aintPos As Integer(), intLength As Integer) As Boolean
        Dim intGap As Integer
        Dim alstGroup As New List(Of List(Of Integer))
        Dim lst As New List(Of Integer)
        alstGroup.Add(lst)
        lst.Add(aintPos(0))

        ' This is the largest gap allowed between neighbours in one cluster. CInt rounds half to
        ' even, so intLength 2 gives 1.6 → 2 and intLength 5 gives 2.5 → 2.
        intGap = CInt(intLength * 0.3 + 1)
        For icnt As Integer = 1 To aintPos.Length - 1
            '異なる用字の終端=intGap文字より短い間隔のとき、まとまりと判定
            If aintPos(icnt) - aintPos(icnt - 1) > intGap Then
                lst = New List(Of Integer)
                alstGroup.Add(lst)
            End If
            lst.Add(aintPos(icnt))
        Next

        ' Single-position clusters are dropped here. With intLength 2 and positions {0,1,5}, the
        ' gap is 2 and the clusters are {0,1} and {5}. {0,1} survives and its span of 2 ≥ 1
        ' passes, but 2 members < 3 × 0.7 = 2.1 fails, so the result is False.
        alstGroup = alstGroup.Where(Function(t) (t.Last - t.First) >= 1).ToList
        If alstGroup.Select(Function(t) (t.Last - t.First + 1)).Sum >= intLength * 0.5 AndAlso
           alstGroup.Select(Function(t) t.Count).Sum >= aintPos.Length * 0.7 Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Rows whose count is at most the highlight limit turn Gold; the others get the grid's default
    ''' back color. With the checkbox off the limit is 0, so only rows with a count of 0 or less are
    ''' gold.
    ''' </summary>
    Private Sub SetGridRowBackColor()
        Dim colNoFoundBackColor As Color
        Dim colBackColor As Color
        colBackColor = dgvWordsSpec.DefaultCellStyle.BackColor
        Dim intHilightMax As Integer
        Dim dgvrow As DataGridViewRow
        intHilightMax = GetHilightMaxCnt()

        For inti As Integer = 0 To dgvWordsSpec.Rows.Count - 1
            dgvrow = dgvWordsSpec.Rows(inti)
            If dgvrow.Cells(COL_COUNT_WORD_SPEC.Index).Value > intHilightMax Then
                colNoFoundBackColor = colBackColor
            Else
                colNoFoundBackColor = Color.Gold
            End If

            dgvrow.DefaultCellStyle.BackColor = colNoFoundBackColor
        Next
    End Sub

    ''' <summary>
    ''' Returns the limit from the numeric box, or 0 when highlighting is off.
    ''' </summary>
    Private Function GetHilightMaxCnt() As Integer
        If chkHilight.Checked Then
            Return CInt(numHilightMaxCnt.Value)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' m_blnLoaded is False while the two filter boxes are unchecked, so anything reading the flag
    ''' during those changes sees False. The previous value is restored in Finally even if a change
    ''' throws.
    ''' </summary>
    Private Sub UncheckDiffSearchItems()
        Dim blnLoaded As Boolean
        blnLoaded = m_blnLoaded
        Try
            m_blnLoaded = False
            chkOnlyHilight.Checked = False
            chkShowWordLengthDiff.Checked = False
        Finally
            m_blnLoaded = blnLoaded
        End Try
    End Sub

    ''' <summary>
    ''' Reverse sort right-aligns the word column; the grid is then sorted by a comparer built from
    ''' the selected sort type.
    ''' </summary>
    Private Sub SortWordsSpecGrid()
        If cboSort_WordsSpec.SelectedValue = clsPatStoryW_BL.SORT_TYPE.Reverse Then
            COL_WORD_SPEC.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Else
            COL_WORD_SPEC.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End If
        dgvWordsSpec.Sort(New clsPatStoryW_BL.dgvWordsComparer(CType(cboSort_WordsSpec.SelectedValue, clsPatStoryW_BL.SORT_TYPE), 0, 1))
    End Sub
    ''' <summary>
    ''' Only the four listed tabs map to a grid; any other tab leaves dgv Nothing and returns
    ''' without output.
    ''' </summary>
    Private Sub ExportListCSV()
        Dim dgv As DataGridView = Nothing
        Dim inti As Integer
        Dim tpgSelected As TabPage = tabCheckClaim.SelectedTab

        If tpgSelected.Equals(tpgFluctuation) Then
            dgv = dgvFluctuation
        ElseIf tpgSelected.Equals(tpgUnit) Then
            dgv = dgvUnit
        ElseIf tpgSelected.Equals(tpgWordList) Then
            dgv = dgvWordsSpec
        ElseIf tpgSelected.Equals(tpgKanjiRepeat) Then
            dgv = dgvKanjiRepeat
        End If
        If dgv Is Nothing Then
            Return
        End If
        Dim enumColumn As IEnumerable(Of DataGridViewColumn)
        ' This deferred LINQ query is re-evaluated on every enumeration (count, header, each row).
        ' It yields visible columns in collection order, not display order.
        enumColumn = From col As DataGridViewColumn In dgv.Columns.Cast(Of Object) Where col.Visible

        If enumColumn.Count = 0 Then
            Return
        End If

        Dim strFileName As String
        Dim strFileName2 As String
        Dim strLine As String
        ' The tab caption plus "一覧" names the file and is reused in the completion message.
        strFileName2 = tpgSelected.Text & "一覧"
        strFileName = clsPatStoryW_BL.GetCheckResultCSVFileName(m_oWin, strFileName2)
        ' An empty name ends the export with no file and no message.
        If strFileName = "" Then
            Return
        End If
        Dim row As DataGridViewRow
        Try

            ' Overwrites any existing file and writes Shift_JIS. Each header and cell is wrapped
            ' in double quotes after ConvEscDoubleQuot, and fields are joined with commas.
            Using objWriter As New System.IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
                strLine = ""
                For Each col As DataGridViewColumn In enumColumn
                    If strLine <> "" Then
                        strLine &= ","
                    End If
                    strLine &= """" & clsUtil.ConvEscDoubleQuot(col.HeaderText) & """"
                Next
                objWriter.WriteLine(strLine)
                For inti = 0 To dgv.Rows.Count - 1
                    row = dgv.Rows(inti)
                    strLine = ""
                    For Each col As DataGridViewColumn In enumColumn
                        If strLine <> "" Then
                            strLine &= ","
                        End If
                        strLine &= """" & clsUtil.ConvEscDoubleQuot(row.Cells(col.Index).Value.ToString) & """"
                    Next
                    objWriter.WriteLine(strLine)
                Next
            End Using
        Catch ex As Exception
            ' Any failure while opening or writing is rethrown as FileUsingOtherProcessException
            ' carrying the original message, and the completion message is skipped.
            Throw New clsPatStory_Exception.FileUsingOtherProcessException(ex.Message)
        End Try
        clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.INF, "完了", "{0}を出力しました。", strFileName2)
    End Sub

    ''' <summary>
    ''' 表記揺れの単語セルを、同じ単語が続く行をまとめて描画し、セルより長い場合は省略記号で省略表示する。
    ''' </summary>
    ''' <param name="e">eからCellBounds、Graphics、ColumnIndex、RowIndex、CellStyleを取得する。</param>
    ''' <remarks></remarks>
    Private Sub PaintWordCell(e As DataGridViewCellPaintingEventArgs)
        ' This is the zero-based position of the current row among all rows in the column that
        ' hold the same word.
        Dim intMLCntColBefore As Integer

        Dim intColIndex As Integer = e.ColumnIndex
        Dim intRowIndex As Integer = e.RowIndex
        '前後のセルの値
        Dim strValueBefore As String = ""
        Dim strValueNext As String = ""
        '表記揺れの統合中の単語か(表記揺れ編集中の単語とは、m_celで保持している単語と同じ単語とする)を示す
        Dim blnSelPrev As Boolean = False
        Dim celThis As DataGridViewCell
        Dim strValue As String
        celThis = dgvFluctuation(intColIndex, intRowIndex)
        Dim enuPP As DataGridViewPaintParts
        Dim intMLOffset As Integer
        Dim fmtFlags As TextFormatFlags = TextFormatFlags.Default

        strValue = CStr(celThis.Value)
        Dim enuMLRows As List(Of DataGridViewCell)
        ' Collects every row of the column whose text equals this cell, in row order. The count
        ' sets the height of the block the word is centered on.
        enuMLRows = (From row As DataGridViewRow In dgvFluctuation.Rows.Cast(Of Object)() Where row.Cells(intColIndex).Value.ToString = strValue Order By row.Index Select row.Cells(intColIndex)).ToList

        intMLCntColBefore = enuMLRows.FindIndex(Function(t) t.RowIndex = intRowIndex)

        If intRowIndex > 0 Then
            strValueBefore = CStr(dgvFluctuation(intColIndex, intRowIndex - 1).Value)
        End If
        If intRowIndex < dgvFluctuation.Rows.Count - 1 Then
            strValueNext = CStr(dgvFluctuation(intColIndex, intRowIndex + 1).Value)
        End If
        ' Dropping the bottom border when the next row holds the same word makes the rows look
        ' like one merged cell.
        If strValue = strValueNext Then
            e.AdvancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
        End If

        ' Rows showing the same value as m_cel take the selection colors, so all rows of that word
        ' look selected together.
        If m_cel IsNot Nothing Then
            If dgvFluctuation(intColIndex, intRowIndex).Value = m_cel.Value Then
                '値が編集したセルと同じ場合
                blnSelPrev = True
            End If
        End If

        Dim colBackColor As Color
        Dim colForeColor As Color
        If blnSelPrev Then
            colBackColor = e.CellStyle.SelectionBackColor
            colForeColor = e.CellStyle.SelectionForeColor
        Else
            ' Words present in m_dicSimBaseWordInfo get LightCyan when their entry is True and
            ' LightGoldenrodYellow when it is False.
            If m_dicSimBaseWordInfo.ContainsKey(strValue) Then
                If m_dicSimBaseWordInfo(strValue) Then
                    colBackColor = Color.LightCyan
                Else
                    colBackColor = Color.LightGoldenrodYellow
                End If

                colForeColor = e.CellStyle.ForeColor
            Else
                colBackColor = e.CellStyle.BackColor
                colForeColor = e.CellStyle.ForeColor
            End If
        End If

        Using sdb As New SolidBrush(colBackColor)
            e.Graphics.FillRectangle(sdb, e.CellBounds)
        End Using

        With e.CellBounds
            ' The text is centered over the whole block, then shifted up by this row's place in
            ' it, so each row draws its slice of one shared label. With height 22, 3 rows and font
            ' height 12, the offset is ceil(54/2) = 27. The second row then draws at Y+5, the
            ' first at Y+27 and the third at Y-17.
            intMLOffset = CInt(Math.Ceiling((.Height * enuMLRows.Count - e.CellStyle.Font.Height) / 2))
            Dim recValue As New Rectangle(.X, .Y + intMLOffset - intMLCntColBefore * .Height, .Width, .Height)
            If cboSort_Fluctuation.SelectedValue = clsPatStoryW_BL.SORT_TYPE.Reverse Then
                '後ろを基準にソートしたとき
                fmtFlags = TextFormatFlags.Right
            End If
            ' EndEllipsis shortens words wider than the cell, and Right alignment is used for the
            ' reverse sort.
            TextRenderer.DrawText(DirectCast(e.Graphics, IDeviceContext), strValue, e.CellStyle.Font, recValue, colForeColor, TextFormatFlags.EndEllipsis Or fmtFlags)
            '枠を表示して完了
            enuPP = e.PaintParts And DataGridViewPaintParts.Border

            ' Only the border is left to the grid. Handled stops default drawing from covering the
            ' custom background and text.
            e.Paint(e.ClipBounds, enuPP)
            e.Handled = True
        End With
    End Sub

    Private Sub PaintSimilarWordCell(e As DataGridViewCellPaintingEventArgs)
        ' When the foreground is not requested, the cell is left to default painting and Handled
        ' stays False.
        If (e.PaintParts And DataGridViewPaintParts.ContentForeground) <> DataGridViewPaintParts.ContentForeground Then
            Return
        End If

        Dim enuPP As DataGridViewPaintParts
        enuPP = e.PaintParts And Not DataGridViewPaintParts.ContentForeground
        ' Background, border and selection parts are painted normally; only the text is drawn by
        ' hand below.
        e.Paint(e.ClipBounds, enuPP)
        Dim ptCell As Point
        Dim szText As Size
        Dim szTrunc As Size
        Dim sz3dot As Size
        Dim intY As Integer
        Dim blnNeedTrunc As Boolean
        Dim blnTrunc As Boolean
        Dim colBackColor As Color
        Dim colForeColor As Color
        Dim lstUnderline As List(Of KeyValuePair(Of String, Boolean))
        Dim pt1 As Point
        Dim pt2 As Point
        Dim intDiffX As Integer
        Dim intDiffY As Integer
        Dim intDiffFix As Integer
        Dim intCharPos As Integer
        ' The ellipsis width is measured once as six characters with EndEllipsis minus five
        ' characters measured plainly. It is then cached in m_intEllipsisWidth while it is
        ' nonzero.
        If m_intEllipsisWidth = 0 Then
            Dim sz11 As Size = TextRenderer.MeasureText(e.Graphics, "亜亜亜亜亜", e.CellStyle.Font, New Size(1000, e.CellBounds.Height), TextFormatFlags.Default)
            Dim sz12 As Size = TextRenderer.MeasureText(e.Graphics, "亜亜亜亜亜亜", e.CellStyle.Font, New Size(1000, e.CellBounds.Height), TextFormatFlags.Default)
            Dim sz2 As New Size(CInt(sz12.Width + (sz12.Width - sz11.Width) / 2), sz12.Height)
            Dim sz3 As Size = TextRenderer.MeasureText(e.Graphics, "亜亜亜亜亜亜", e.CellStyle.Font, New Size(1000, e.CellBounds.Height), TextFormatFlags.EndEllipsis)
            m_intEllipsisWidth = sz3.Width - sz11.Width
        End If
        colForeColor = e.CellStyle.ForeColor
        Dim simword As SimilarWord = DirectCast(e.Value, SimilarWord)
        Dim strAllValue As String = simword.ToString
        Dim strRefWord As String = simword.RefWord
        Dim strValueLeader As String
        lstUnderline = New List(Of KeyValuePair(Of String, Boolean))
        ' In PosList, X indexes RefWord and Y is a 1-based index into this word, as used with Mid.
        ' lstUnderline gets one entry per displayed character, flagged where a differing run
        ' starts, with full-width spaces padding the word into line with RefWord.
        Dim lstPos As List(Of Point) = simword.PosList
        If lstPos.Count > 0 Then
            Dim ptBase As Point
            Dim intDiff As Integer
            ptBase = lstPos(0)
            ' Leading padding is how far X is ahead of Y at the first point, clamped at 0.
            intDiff = ptBase.X - ptBase.Y
            If intDiff < 0 Then
                intDiff = 0
            End If
            '参照文字列と基本単語の異なる文字が複数ある場合、
            '先頭に全角スペースを入れる
            For inti As Integer = 1 To intDiff
                lstUnderline.Add(New KeyValuePair(Of String, Boolean)(ChrW(&H3000), False))
            Next
            '冒頭の基本単語中の異なる文字まで追加
            For inti As Integer = 1 To ptBase.Y - 1
                lstUnderline.Add(New KeyValuePair(Of String, Boolean)(Mid(strAllValue, inti, 1), False))
            Next
        End If
        ' Between consecutive points, the larger of the X and Y steps is emitted. The first dY
        ' steps copy this word's characters starting at the previous point's Y, flagging only the
        ' first one; any remaining steps are padding spaces.
        For inti As Integer = 1 To lstPos.Count - 1
            pt1 = lstPos(inti)
            pt2 = lstPos(inti - 1)
            intDiffY = pt1.Y - pt2.Y
            intDiffX = pt1.X - pt2.X
            intDiffFix = Math.Max(intDiffX, intDiffY)
            For intMLCount As Integer = 1 To intDiffFix
                If intMLCount <= intDiffY Then
                    intCharPos = pt2.Y + intMLCount - 1
                    lstUnderline.Add(New KeyValuePair(Of String, Boolean)(Mid(strAllValue, intCharPos, 1), intMLCount = 1))
                Else
                    lstUnderline.Add(New KeyValuePair(Of String, Boolean)(ChrW(&H3000), False))
                End If
            Next
        Next
        ' Example: word 'ABCD', RefWord length 4, PosList {(2,2),(3,4)}. This gives 'A' unflagged,
        ' then 'B' flagged and 'C' unflagged, then 'D' flagged from the last point, plus 4 - 3 - 0
        ' = 1 trailing full-width space.
        If lstPos.Count > 0 Then
            pt1 = lstPos.Item(lstPos.Count - 1)
            For inti As Integer = pt1.Y To strAllValue.Length
                lstUnderline.Add(New KeyValuePair(Of String, Boolean)(Mid(strAllValue, inti, 1), inti = pt1.Y))
            Next
            '参照文字列と基本単語の異なる文字が複数ある場合、
            '末尾に全角スペースを入れる
            intDiffFix = strRefWord.Length - pt1.X - (strAllValue.Length - pt1.Y)
            If intDiffFix < 0 Then
                intDiffFix = 0
            End If
            For intSpaceCnt As Integer = 1 To intDiffFix
                lstUnderline.Add(New KeyValuePair(Of String, Boolean)(ChrW(&H3000), False))
            Next
        End If
        strValueLeader = Join(lstUnderline.Select(Function(t) t.Key).ToArray, "")
        szText = TextRenderer.MeasureText(e.Graphics, strValueLeader, e.CellStyle.Font, e.CellBounds.Size, TextFormatFlags.EndEllipsis)
        intY = CInt(e.CellBounds.Y + Math.Ceiling((e.CellBounds.Height - szText.Height) / 2))


        szTrunc = TextRenderer.MeasureText(e.Graphics, strValueLeader, e.CellStyle.Font, e.CellBounds.Size, TextFormatFlags.Default)
        sz3dot = TextRenderer.MeasureText(e.Graphics, strValueLeader, e.CellStyle.Font, e.CellBounds.Size, TextFormatFlags.EndEllipsis)
        ' Truncation is needed when the ellipsized measurement differs from the plain one.
        blnNeedTrunc = (szTrunc.Width <> sz3dot.Width)
        blnTrunc = False
        Dim szPart As Size
        Dim szPart1 As New Size
        szPart = New Size
        Dim strPart As String = ""
        Dim chrValue As String
        ' Each character gets a box, Cyan where its flag is set and Gold otherwise, ending at the
        ' measured width of the prefix so far. Non-space characters are drawn in the box color, so
        ' only the box shows; padding spaces show a silver '□'.
        For inti As Integer = 1 To strValueLeader.Length
            ' Once the prefix plus the ellipsis reaches the truncated width, one more box is drawn
            ' with a filler character over the ellipsis area, and the loop ends.
            If blnTrunc Then
                chrValue = "あ"
            Else
                chrValue = Mid(strValueLeader, inti, 1)
            End If
            strPart &= chrValue
            szPart1 = TextRenderer.MeasureText(e.Graphics, strPart, e.CellStyle.Font, e.CellBounds.Size, TextFormatFlags.Default)
            Dim pr As KeyValuePair(Of String, Boolean)
            pr = lstUnderline(inti - 1)
            If pr.Value Then
                colBackColor = Color.Cyan
            Else
                colBackColor = Color.Gold
            End If
            Dim szChar As Size
            Dim recChar As Rectangle
            Dim intLoc As Integer
            Dim strDrawChar As String
            Dim colCharForeColor As Color
            szChar = TextRenderer.MeasureText(e.Graphics, chrValue, e.CellStyle.Font, e.CellBounds.Size, TextFormatFlags.Default)
            intLoc = e.CellBounds.X + szPart1.Width - szChar.Width
            recChar = New Rectangle(intLoc, intY, e.CellBounds.Width, szText.Height)
            If chrValue = ChrW(&H3000) Then
                strDrawChar = "□"
                colCharForeColor = Color.Silver
            Else
                strDrawChar = chrValue
                colCharForeColor = colBackColor
            End If
            TextRenderer.DrawText(e.Graphics, strDrawChar, e.CellStyle.Font, recChar, colCharForeColor, colBackColor, TextFormatFlags.Default)
            If blnTrunc Then
                Exit For
            End If

            If blnNeedTrunc Then
                If szPart1.Width + m_intEllipsisWidth >= sz3dot.Width Then
                    blnTrunc = True
                End If
            End If
            szPart = szPart1
        Next
        Dim recCell As Rectangle
        recCell = New Rectangle(e.CellBounds.X, intY, e.CellBounds.Width, szText.Height)
        ' The whole aligned text is drawn over the boxes in the cell's fore color with
        ' EndEllipsis. Padding spaces draw nothing, so the '□' marks stay visible.
        TextRenderer.DrawText(e.Graphics, strValueLeader, e.CellStyle.Font, recCell, colForeColor, TextFormatFlags.EndEllipsis)
        e.Handled = True
    End Sub

    ''' <summary>検索範囲内の単語を、除外する単語の位置を除いて背景色でハイライトします。</summary>
    ''' <param name="rngFind">検索範囲</param>
    ''' <param name="lstWord">検索する単語のリスト</param>
    ''' <param name="lstExceptWord">検索しない単語</param>
    ''' <param name="clrWd">背景色</param>
    ''' <returns>ハイライトした中で先頭へ移動するRange</returns>
    ''' <remarks></remarks>
    Private Shared Function fncHighlight(rngFind As Word.Range,
                                         lstWord As List(Of String),
                                         lstExceptWord As List(Of String),
                                         clrWd As Word.WdColor,
                                         dicOldHighlight As Dictionary(Of Word.Range, Word.WdColorIndex)) As Word.Range
        ' Returns Nothing when rngFind is Nothing or no hit qualifies; otherwise it returns a copy
        ' of the earliest highlighted hit.
        Dim rngFirst As Word.Range = Nothing
        If rngFind Is Nothing Then
            Return rngFirst
        End If
        Dim rngFound As Word.Range
        Dim rngTarget As Word.Range
        Dim intRngEnd As Integer
        Dim objDirection As Object
        Dim Win As Word.Window
        Dim Selection As Word.Selection
        Dim rngCollapsed As Word.Range
        Dim lstExceptRng As List(Of Word.Range)
        Win = rngFind.Document.ActiveWindow
        Dim oApp As Word.Application = Win.Application
        Selection = Win.Selection
        Dim rngSelected As Word.Range = Selection.Range
        ' rngCollapsed is the same Range object as rngSelected, so collapsing it shrinks the saved
        ' selection to its start. Finally therefore restores a caret at the start of the user's
        ' original selection.
        rngCollapsed = rngSelected
        objDirection = Word.WdCollapseDirection.wdCollapseStart
        rngCollapsed.Collapse(objDirection)
        ' Screen updating stays off while Find moves the selection and is switched back on in
        ' Finally.
        oApp.ScreenUpdating = False
        Try
            intRngEnd = rngFind.End

            lstExceptRng = New List(Of Word.Range)
            ' The first pass collects every occurrence of each excluded word that starts before
            ' rngFind's end.
            For Each strExceptKW As String In lstExceptWord
                rngTarget = rngFind.Duplicate
                objDirection = Word.WdCollapseDirection.wdCollapseStart
                rngTarget.Collapse(objDirection)

                ' Find runs on the window Selection, so each search starts from a caret at the
                ' start of rngFind.
                rngTarget.Select()
                With Win.Selection.Find
                    .MatchWildcards = False
                    .Text = strExceptKW
                    .Wrap = Word.WdFindWrap.wdFindStop
                    Do While .Execute()
                        rngFound = Win.Selection.Range
                        ' Find runs to the end of the document. A hit starting at or past
                        ' rngFind's end stops the loop.
                        If rngFound.Start >= intRngEnd Then
                            Exit Do
                        End If
                        lstExceptRng.Add(rngFound.Duplicate)
                    Loop
                End With
            Next

            For Each strHilightThis As String In lstWord
                rngTarget = rngFind.Duplicate
                objDirection = Word.WdCollapseDirection.wdCollapseStart
                rngTarget.Collapse(objDirection)
                rngTarget.Select()
                With Win.Selection.Find
                    .MatchWildcards = False
                    .Forward = True
                    .Text = strHilightThis
                    .Wrap = Word.WdFindWrap.wdFindStop
                    Do While .Execute()

                        Dim rngHit As Word.Range
                        rngFound = Win.Selection.Range
                        If rngFound.Start >= intRngEnd Then
                            Exit Do
                        End If

                        rngHit = rngFound.Duplicate
                        ' A hit is skipped when its start lies inside an excluded occurrence. An
                        ' excluded match from 10 to 13 (End exclusive) skips hits starting at 10,
                        ' 11 or 12, but not at 13.
                        If lstExceptRng.Exists(Function(pTarget) pTarget.Start <= rngHit.Start AndAlso rngHit.Start <= pTarget.End - 1) Then
                            Continue Do
                        End If

                        ' The original highlight index is stored only when this range is not
                        ' already a key, so the first recorded value is the one kept.
                        If dicOldHighlight.ContainsKey(rngHit) = False Then
                            dicOldHighlight.Add(rngHit, rngHit.HighlightColorIndex)
                        End If
                        ' The existing highlight is cleared and the range is passed to
                        ' SetBackGroundPatternColor with clrWd.
                        rngHit.HighlightColorIndex = Word.WdColorIndex.wdAuto
                        clsPatStoryW_BL.SetBackGroundPatternColor(rngHit, clrWd)
                        ' rngFirst tracks the hit with the smallest start across all words, held
                        ' as its own copy.
                        If rngFirst Is Nothing Then
                            rngFirst = rngHit.Duplicate
                        ElseIf rngFirst.Start > rngHit.Start Then
                            rngFirst = rngHit.Duplicate
                        End If
                    Loop
                End With
            Next
        Finally
            rngSelected.Select()
            oApp.ScreenUpdating = True
        End Try
        Return rngFirst
    End Function
End Class

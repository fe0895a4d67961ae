' Finds where specification paragraphs, claims and figure numbers sit in a Word document, and
' inserts missing figure-number headings in the drawings section. Text is matched with regular
' expressions, then turned into document positions with Word's Find on the window selection.
' During those searches the selection is saved, screen updating is turned off, and both are
' restored in a Finally block. Paragraph items run from their number marker to just before the
' next marker, or to the end of the section. InsertFigNoInDrawing takes the existing figure
' numbers from GetFigureNoRangeList and adds its insertions to that list as it goes, so later
' numbers are placed against them.
Option Strict Off
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic
Imports System.Linq

Partial Public Class clsPatStoryW_BL

    Partial Public Class DocRange

        ''' <summary>
        ''' Splits a spec item into ranges keyed by paragraph markers of four or more digits in 【】
        ''' brackets. Example: for text "intro【0001】A【0002】B" it yields a blank-ID item for "intro",
        ''' then 【0001】 up to one character before 【0002】 starts, then 【0002】 to the end of the spec
        ''' range.
        ''' </summary>
        Public Function GetSpecParagraphRangeList(ByVal strItemID As String) As List(Of clsPatStoryW_BL.ItemRangeInfo)
            Dim rngSpec As Word.Range = GetSpecItemRange(strItemID, clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Text, False)

            Dim strSpec As String = "" & rngSpec.Text
            Dim lstParaNo As New List(Of String)
            Dim mc As System.Text.RegularExpressions.MatchCollection = Regex.Matches("" & strSpec, "【\d{4,}】")

            For Each m As System.Text.RegularExpressions.Match In mc
                lstParaNo.Add(m.Value)
            Next

            ' With no markers, the whole spec range comes back as one item with an empty ID and
            ' name.
            If lstParaNo.Count = 0 Then
                Dim rng2(0) As clsPatStoryW_BL.ItemRangeInfo
                rng2(0) = New clsPatStoryW_BL.ItemRangeInfo("", "", rngSpec, -1)
                Return rng2.ToList
            End If

            Dim app As Word.Application = m_oWin.Application

            Dim sel As Word.Selection = m_oWin.Selection
            ' Only the start of the current selection is kept, so the Finally block restores a
            ' collapsed caret, not the original extent.
            Dim rngBackup As Word.Range = sel.Range
            rngBackup.Collapse(Word.WdCollapseDirection.wdCollapseStart)

            app.ScreenUpdating = False

            Dim lst As New List(Of clsPatStoryW_BL.ItemRangeInfo)

            Try
                Dim lstRange As New List(Of KeyValuePair(Of String, Word.Range))
                ' The start of rngFromStart moves past each accepted hit, so a marker that appears
                ' twice maps to two successive positions in document order.
                Dim rngFromStart As Word.Range = rngSpec.Duplicate

                For Each sNo As String In lstParaNo
                    Dim rngTmp As Word.Range = rngFromStart.Duplicate
                    rngTmp.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                    rngTmp.Select()

                    Dim sel2 As Word.Selection = m_oWin.Selection
                    Dim fnd As Word.Find = sel2.Find

                    fnd.MatchWildcards = False
                    fnd.Forward = True
                    fnd.Text = sNo

                    Dim bFound As Boolean = fnd.Execute()
                    If bFound Then
                        Dim rngFnd As Word.Range = m_oWin.Selection.Range
                        ' A hit at or beyond the end of the spec item lies outside it and is
                        ' dropped, and the search start is not advanced.
                        If rngFnd.Start < rngFromStart.End Then
                            lstRange.Add(New KeyValuePair(Of String, Word.Range)(sNo, rngFnd))
                            rngFromStart.Start = rngFnd.End
                        End If
                    End If
                Next

                Dim cntRng As Integer = lstRange.Count - 1
                For i As Integer = 0 To cntRng
                    Dim itm As KeyValuePair(Of String, Word.Range) = lstRange(i)
                    Dim strNo As String = itm.Key
                    Dim rng As Word.Range = itm.Value

                    Dim rngParaItem As Word.Range = rngSpec.Duplicate
                    Dim iPosRngNameStt As Integer = rng.Start
                    ' Text before the first marker becomes its own blank-ID item, but only if it
                    ' is not empty after TrimMultiLine.
                    If i = 0 Then
                        '最初の項目の番号前に文字があればその部分のItemを設定
                        Dim rngP As Word.Range = rngParaItem.Duplicate
                        rngP.SetRange(rngSpec.Start, rng.Start)
                        If clsUtil.TrimMultiLine(rngP.Text) <> "" Then
                            lst.Add(New clsPatStoryW_BL.ItemRangeInfo("", "", rngP, -1))
                        End If
                    End If

                    Dim iPosRngItemEnd As Integer
                    If i < cntRng Then
                        Dim itm2 As KeyValuePair(Of String, Word.Range) = lstRange(i + 1)
                        Dim rng2 As Word.Range = itm2.Value
                        ' Ending one character before the next marker keeps that marker out of
                        ' this item.
                        iPosRngItemEnd = rng2.Start - 1
                    Else
                        iPosRngItemEnd = rngSpec.End
                    End If
                    rngParaItem.SetRange(iPosRngNameStt, iPosRngItemEnd)

                    lst.Add(New clsPatStoryW_BL.ItemRangeInfo(strNo, strNo, rngParaItem, -1))
                Next
            Finally
                ' Runs even when a COM call throws, so the caret and screen updating are always
                ' put back.
                rngBackup.Select()
                app.ScreenUpdating = True
            End Try

            Return lst
        End Function

        ''' <summary>
        ''' Returns Nothing when there is no claim data, no claim with that No, or no
        ''' ClaimNoRangeList. Otherwise GetItemRange does the lookup, with intLastEnd passed through
        ''' unchanged.
        ''' </summary>
        Public Function GetClaimNoRange(ByVal intNo As Integer, ByVal typ As clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE, ByVal intLastEnd As Integer) As Word.Range
            If m_clm Is Nothing Then Return Nothing
            Dim itm As clsPatStory_DocCommon.PSItemData = m_clm.ClaimList.Find(Function(r) r.No = intNo)
            If itm Is Nothing Then Return Nothing

            Dim lst As List(Of clsPatStoryW_BL.ItemRangeInfo) = Me.ClaimNoRangeList
            If lst Is Nothing Then Return Nothing

            Return GetItemRange(lst, itm.No, typ, intLastEnd)
        End Function
        ''' <summary>
        ''' Builds name and text ranges for each claim in ClaimList order. Claims with Number &lt;=
        ''' 0, or missing either range, are skipped.
        ''' </summary>
        Public Function GetClaimNoRangeList() As List(Of clsPatStoryW_BL.ClaimNoRange)
            If m_clm Is Nothing Then Return Nothing
            Dim iPosLastEnd As Integer = -1
            Dim lstRange As New List(Of clsPatStoryW_BL.ClaimNoRange)
            For Each itm As clsPatStory_DocCommon.PSItemData In m_clm.ClaimList
                Dim iNo As Integer = itm.Number
                If iNo <= 0 Then Continue For
                Dim rngName As Word.Range = Me.GetClaimNoRange(iNo, clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Name, iPosLastEnd)
                If rngName Is Nothing Then Continue For
                Dim rngText As Word.Range = Me.GetClaimNoRange(iNo, clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Text, iPosLastEnd)
                If rngText Is Nothing Then Continue For
                Dim rng As New ClaimNoRange(iNo, rngName, rngText)
                lstRange.Add(rng)
                ' Only a claim that got both ranges moves iPosLastEnd forward. The next claim's
                ' lookup is then given the end of the last claim found.
                iPosLastEnd = rngText.End
            Next

            Return lstRange
        End Function

        ''' <summary>
        ''' Returns an empty list when the FIGURE section or its block of 【図n】 markers is missing.
        ''' Slashes and characters U+0000–U+0009 are stripped first. The first run of consecutive
        ''' markers, each optionally followed by whitespace, forms the block, and IMG_PTN_FIG then
        ''' picks the titles out of it.
        ''' </summary>
        Public Function GetFigureNoRangeList() As List(Of clsPatStoryW_BL.ItemRangeInfo)
            Dim lst As New List(Of clsPatStoryW_BL.ItemRangeInfo)
            Dim rng As Word.Range = GetDocRange("FIGURE", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
            If rng Is Nothing Then Return lst
            Dim strText As String = VB.Replace(rng.Text, "/", "")
            strText = System.Text.RegularExpressions.Regex.Replace("" & strText, "[\u0000-\u0009]+", "")
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match("" & strText, "(【図\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*】\s*)+")
            If Not m.Success Then Return lst

            Dim strFigNoBlock As String = m.Value
            Dim mc As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches("" & strFigNoBlock, IMG_PTN_FIG)

            For Each img As System.Text.RegularExpressions.Match In mc
                Dim strTitle As String = img.Value
                Dim strID As String = GetImageID(strTitle)
                ' Each item is built on its own copy of the whole FIGURE range. TextRange is then
                ' collapsed to its start, and ItemRange is reset to span from NameRange's start to
                ' that point.
                Dim rngInfo As New clsPatStoryW_BL.ItemRangeInfo(strID, strTitle, rng.Duplicate, -1)
                rngInfo.TextRange.End = rngInfo.TextRange.Start
                rngInfo.ItemRange.Start = rngInfo.NameRange.Start
                rngInfo.ItemRange.End = rngInfo.TextRange.End
                Dim strTmp As String = rngInfo.ItemRange.Text
                ' Trailing CR, LF or vertical-tab characters are trimmed off the end of the item
                ' by the length of the match.
                Dim m2 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match("" & strTmp, "[\r\n\v]+$")
                If m2.Success Then
                    Dim rngWK As Word.Range = rngInfo.ItemRange
                    rngWK.End -= m2.Length
                End If
                lst.Add(rngInfo)
            Next
            Dim ils As Word.InlineShapes = rng.InlineShapes
            ' Each inline picture is attached to the figure item whose TextRange starts at or
            ' before it and ends furthest. Example: in "【図1】¶[picture]" the gap is only "\r", so
            ' both ranges of figure 1 are extended to the picture's end. Any non-whitespace in the
            ' gap leaves the item unchanged.
            For Each ils1 As Word.InlineShape In ils
                Dim rngIls As Word.Range = ils1.Range
                Dim pos As Integer = rngIls.Start
                Dim rngInfo As clsPatStoryW_BL.ItemRangeInfo = lst.Where(Function(c) c.TextRange.Start <= pos).OrderByDescending(Function(c) c.TextRange.End).FirstOrDefault
                If rngInfo IsNot Nothing Then
                    Dim rng2 As Word.Range = rngInfo.TextRange.Duplicate
                    rng2.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                    rng2.End = pos
                    Dim strGap As String = rng2.Text
                    If System.Text.RegularExpressions.Regex.Replace("" & strGap, "\s+", "") = "" Then
                        Dim iEnd As Integer = rngIls.End
                        rngInfo.ItemRange.End = iEnd
                        rngInfo.TextRange.End = iEnd
                    End If
                End If
            Next

            Return lst
        End Function

        ''' <summary>
        ''' Without an argument, the distinct ItemNames from FigureExplanationList are used. Numbers
        ''' are handled in SignNumSortKey order.
        ''' </summary>
        Public Sub InsertFigNoInDrawing(Optional ByVal enmFigNo As IEnumerable(Of String) = Nothing)
            If enmFigNo Is Nothing Then
                Dim sd As clsPatStory_DocCommon.SpecificationData = Me.SpecificationDocData
                enmFigNo = (From c In sd.FigureExplanationList Select c.ItemName).Distinct()
            End If

            ' An empty input changes nothing in the document.
            If enmFigNo.Count = 0 Then Return
            Dim lstSort As IOrderedEnumerable(Of String) = From c As String In enmFigNo Order By New clsPatStory_Common_BL.SignNumSortKey(c)
            Dim rng As Word.Range = GetDocRange("FIGURE", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, True, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
            Dim rngNameFig As Word.Range = GetDocRange("FIGURE", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Name, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
            Dim lst As List(Of clsPatStoryW_BL.ItemRangeInfo) = GetFigureNoRangeList()
            ' Each missing number goes in just before the first existing item whose ID sorts after
            ' it. Example: with figures 1 and 3 present, figure 2 lands after figure 1's ItemRange
            ' and at list index 1.
            For Each strFigNo As String In lstSort
                Dim strImgID As String = GetImageID(strFigNo)
                ' IDs are compared after GetImageID normalisation, so a number already in the
                ' drawings is not inserted again.
                If lst.Exists(Function(c) c.ID = strImgID) Then Continue For
                Dim sk As New clsPatStory_Common_BL.SignNumSortKey(strImgID)
                Dim rngBefore As Word.Range = Nothing
                Dim rngi As clsPatStoryW_BL.ItemRangeInfo = Nothing
                Dim iIdxOfList As Integer = -1
                For i As Integer = 0 To lst.Count - 1
                    Dim rngItemCur As clsPatStoryW_BL.ItemRangeInfo = lst(i)
                    Dim strIDCur As String = rngItemCur.ID
                    '辞書順においてカレントアイテムの方がidxアイテムより後を判定
                    If sk.CompareTo(New clsPatStory_Common_BL.SignNumSortKey(strIDCur)) < 0 Then
                        iIdxOfList = i
                        ' A number that sorts before every existing item is placed right after the
                        ' FIGURE section's name range.
                        If i = 0 Then
                            rngBefore = rngNameFig
                        Else
                            Dim rngItemBefore As clsPatStoryW_BL.ItemRangeInfo = lst(i - 1)
                            rngBefore = rngItemBefore.ItemRange
                        End If
                        rngi = InsertFigureNoInNextRange(strFigNo, rngBefore)
                        Exit For
                    End If
                Next
                ' No existing item sorts after this number, so it goes after the last item, or
                ' after the section name when the list is empty.
                If rngBefore Is Nothing Then
                    iIdxOfList = lst.Count
                    If iIdxOfList = 0 Then
                        rngBefore = rngNameFig
                    Else
                        Dim rngItemLast As clsPatStoryW_BL.ItemRangeInfo = lst(lst.Count - 1)
                        rngBefore = rngItemLast.ItemRange
                    End If
                    rngi = InsertFigureNoInNextRange(strFigNo, rngBefore)
                End If
                ' Inserting at the same index keeps lst in document order for the numbers that
                ' follow.
                If rngi IsNot Nothing Then lst.Insert(iIdxOfList, rngi)
            Next

        End Sub

        ''' <summary>
        ''' Adds a new paragraph after rngBefore and writes strFigNo into it. The returned item is
        ''' built on the range holding the inserted text.
        ''' </summary>
        Private Function InsertFigureNoInNextRange(ByVal strFigNo As String, ByVal rngBefore As Word.Range) As clsPatStoryW_BL.ItemRangeInfo
            Dim posOrgEnd As Integer = rngBefore.End
            Dim rng As Word.Range = rngBefore.Duplicate
            rng.InsertParagraphAfter()
            rng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
            rng.Text = strFigNo
            Dim strImgID As String = GetImageID(strFigNo)
            Dim rngi As New clsPatStoryW_BL.ItemRangeInfo(strImgID, strFigNo, rng, -1)
            ' Resets rngBefore's end in case Word stretched that range over the inserted
            ' paragraph. The caller's item range therefore keeps its old extent.
            rngBefore.End = posOrgEnd
            Return rngi
        End Function

        ''' <summary>
        ''' Example: "【図2】" loses its 【図 and 】 and becomes "2" before clsUtil.ConvWideChar. Existing
        ''' and inserted figure IDs both pass through here, so they compare alike.
        ''' </summary>
        Private Function GetImageID(ByVal strFigNo As String) As String
            Dim strID As String = strFigNo
            strID = VB.Replace(strID, "【図", "")
            strID = VB.Replace(strID, "】", "")
            strID = clsUtil.ConvWideChar(strID)
            Return strID
        End Function

        ''' <summary>
        ''' Finds the first occurrence of strTitle at or after rngTarget's start and appends its
        ''' start position to lst. An empty title returns Nothing and adds nothing.
        ''' </summary>
        Private Function AddIndexList(ByVal strID As String, ByVal strTitle As String, ByVal rngTarget As Word.Range, ByVal lst As List(Of clsPatStoryW_BL.ItemIndexInfo), Optional ByVal intNumber As Integer = -1) As clsPatStoryW_BL.ItemIndexInfo
            Dim iii As clsPatStoryW_BL.ItemIndexInfo = Nothing
            If strTitle <> "" Then
                Dim sel As Word.Selection = m_oWin.Selection
                Dim app As Word.Application = m_oWin.Application

                Dim rngBackup As Word.Range = sel.Range
                rngBackup.Collapse(Word.WdCollapseDirection.wdCollapseStart)

                app.ScreenUpdating = False

                Try
                    Dim iStart As Integer = rngTarget.Start
                    Dim rng As Word.Range = rngTarget.Duplicate
                    rng.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                    rng.Select()

                    Dim sel2 As Word.Selection = m_oWin.Selection
                    Dim fnd As Word.Find = sel2.Find

                    fnd.MatchWildcards = False
                    fnd.Forward = True
                    fnd.Text = strTitle
                    ' Stopping at the document end keeps Find from wrapping back to text before
                    ' rngTarget.
                    fnd.Wrap = Word.WdFindWrap.wdFindStop

                    Dim rngFnd As Word.Range = Nothing
                    ' A hit before iStart repeats Find, which continues forward from that hit.
                    ' When rngTarget's text equals the title exactly, that range is used directly
                    ' and Find is skipped.
                    Do
                        rngFnd = Nothing
                        If rngTarget.Text = strTitle Then
                            rngFnd = rngTarget.Duplicate
                        Else
                            Dim bFound As Boolean = fnd.Execute()
                            If bFound Then
                                rngFnd = m_oWin.Selection.Range
                            End If
                        End If

                        If rngFnd IsNot Nothing Then
                            Dim iStartFnd As Integer = rngFnd.Start
                            If iStartFnd < iStart Then Continue Do
                        Else
                            rngFnd = Nothing
                        End If
                        Exit Do
                    Loop

                    If rngFnd IsNot Nothing Then
                        iii = New clsPatStoryW_BL.ItemIndexInfo(strID, strTitle, rngFnd.Start, intNumber)
                        lst.Add(iii)
                    End If
                Finally
                    rngBackup.Select()
                    app.ScreenUpdating = True
                End Try
            End If
            Return iii
        End Function

        ''' <summary>
        ''' Sorts a local copy by RangeIndex, so the caller's list keeps its order. Each item then
        ''' runs from its index to one before the next item's index, and the last runs to rngBase's
        ''' end. Example: indices 10 and 25 with a base ending at 40 give 10–24 and 25–40.
        ''' </summary>
        Private Sub AddRangeList(ByVal lstIdx As List(Of clsPatStoryW_BL.ItemIndexInfo), ByVal rngBase As Word.Range, ByVal lstRng As List(Of clsPatStoryW_BL.ItemRangeInfo))
            lstIdx = (From i As clsPatStoryW_BL.ItemIndexInfo In lstIdx Order By i.RangeIndex).ToList()

            For i As Integer = 0 To lstIdx.Count - 1
                Dim iii As clsPatStoryW_BL.ItemIndexInfo = lstIdx(i)
                Dim rng As Word.Range = rngBase.Duplicate
                Dim i1 As Integer = iii.RangeIndex
                Dim i2 As Integer = rng.End
                If i < lstIdx.Count - 1 Then
                    Dim iiiNext As clsPatStoryW_BL.ItemIndexInfo = lstIdx(i + 1)
                    i2 = iiiNext.RangeIndex - 1
                End If
                rng.SetRange(i1, i2)
                lstRng.Add(New clsPatStoryW_BL.ItemRangeInfo(iii.ID, iii.ItemName, rng, iii.Number))
            Next
        End Sub

    End Class

End Class

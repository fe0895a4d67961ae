' Helpers on the Word-side patent story class that edit an open Word document and prepare WinForms
' rich text boxes. The main routine renumbers the specification's 【ｎｎｎｎ】 paragraph numbers in two
' passes inside one custom undo record: it strips the existing numbers, then walks the description
' paragraphs and decides which need a fresh number. Keyword search collects matching ranges that
' SetRangeWdColor can shade and AddDocComment can annotate, and DeleteDocCommentsByAuthor removes
' annotations by author. Both selection-driven routines move the window's Selection to run Find,
' so they save the caret, switch ScreenUpdating off and restore both in Finally blocks.
Imports System.Text.RegularExpressions

Imports Microsoft.Office.Interop.Word


Imports VB = Microsoft.VisualBasic
Imports NUD = SuppWriter.clsNUD


Partial Public Class clsPatStoryW_BL


    ''' <summary>
    ''' 明細書の段落番号【ｎｎｎｎ】を振り直す
    ''' </summary>
    ''' <param name="oWin"></param>
    ''' <returns>振り直しを実施した場合True</returns>
    ''' <remarks></remarks>
    Public Shared Function ResetParagraphNo_Auto(oWin As Window) As Boolean

        ' Returns False with no edits when there is no window, when ExistUnavailableFields reports
        ' a problem, or when no SPECIFICATION range is found; it returns True only after both
        ' passes finish.
        If oWin Is Nothing Then Return False

        Dim oDoc As Document = oWin.Document
        If ExistUnavailableFields(oDoc) Then Return False

        ' All edits are grouped into one custom undo record, so a single Undo reverts the whole
        ' renumbering. EndCustomRecord sits in the outer Finally, so the record is closed even on
        ' an early Return.
        Dim oUndoRec As UndoRecord = oWin.Application.UndoRecord
        oUndoRec.StartCustomRecord("clsPatStoryW_BL.ResetParagraphNo_Auto")
        Try

            Dim pObj As New clsPatStoryW_BL.ParentObj

            ' Runs before the description range is taken, so the range and the paragraph walks
            ' below see the document after this replacement.
            ReplaceAutoParFmtToText(oWin)

            Dim oDocRangeInfo As New clsPatStoryW_BL.DocRange(oWin, False)

            Dim rngDescription As Range = oDocRangeInfo.GetDocRange("SPECIFICATION", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
            If rngDescription Is Nothing Then Return False

            Dim selOrg As Selection = oWin.Selection
            Dim rngOrg As Range = selOrg.FormattedText
            ' When the caret lies wholly outside the description, it is moved to the start of the
            ' SPECIFICATION name range. The caret captured next is therefore at or inside the
            ' description, and that is where it is put back afterwards.
            If rngOrg.End < rngDescription.Start OrElse rngOrg.Start > rngDescription.End Then
                Dim rngDescName As Range = oDocRangeInfo.GetDocRange("SPECIFICATION", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Name, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
                If Not rngDescName Is Nothing Then
                    rngDescName.Collapse(WdCollapseDirection.wdCollapseStart)
                    oWin.ScrollIntoView(rngDescName)
                    rngDescName.Select()
                End If
            End If

            Dim oApp As Application = oWin.Application
            Dim selOrig As Selection = oWin.Selection
            Dim rngOrig As Range = selOrig.Range
            rngOrig.Collapse(WdCollapseDirection.wdCollapseStart)
            ' ScreenUpdating is switched back on in the Finally, even if a Find or a delete
            ' throws.
            oApp.ScreenUpdating = False
            Try

                Dim oPara As Paragraph
                Dim rngPara As Range
                Dim strPara As String
                Dim m As Match
                Dim strMch As String
                Dim lstDelParaRng As New List(Of Range)

                ' First pass: strips the first 【digits】 number (four or more digits) from each
                ' paragraph. A paragraph holding nothing else, such as "【０００３】" alone, is queued
                ' for deletion instead.
                For Each oPara In rngDescription.Paragraphs
                    rngPara = oPara.Range
                    strPara = rngPara.Text
                    m = Regex.Match("" + strPara, "【\d{4,}】")
                    If m.Success Then
                        strMch = m.Value
                        If clsUtil.TrimMultiLine(Replace(strPara, strMch, "")) = "" Then
                            lstDelParaRng.Add(rngPara)
                            Continue For
                        End If

                        ' The number is removed by a Selection.Find that starts at the paragraph's
                        ' start, because the regex gives a string position, not a Word range. The
                        ' first hit from there is the number matched in this paragraph.
                        Dim rngSrtPara As Range = rngPara.Duplicate
                        rngSrtPara.Collapse(WdCollapseDirection.wdCollapseStart)
                        rngSrtPara.Select()

                        With oWin.Selection.Find
                            .MatchWildcards = False
                            .Forward = True
                            .Text = strMch
                            If .Execute Then
                                Dim rngRpl As Range = oWin.Selection.Range
                                rngRpl.Delete()
                            End If
                        End With

                    End If
                Next

                ' Number-only paragraphs are deleted after the loop, so the Paragraphs collection
                ' being enumerated does not shrink mid-walk.
                For Each rngDel As Range In lstDelParaRng
                    rngDel.Delete()
                Next

            Finally
                rngOrig.Select()

                oApp.ScreenUpdating = True
            End Try

            ' Each pair maps a section heading to a regex for the lines that follow it. After such
            ' a heading, only the first following line that matches gets a number, and the block
            ' ends at the first line that does not match. Example: under 【図面の簡単な説明】, 【図１】 is
            ' numbered but 【図２】 is not.
            Dim lstScaling As New List(Of KeyValuePair(Of String, String))
            lstScaling.Add(New KeyValuePair(Of String, String) _
               ("【特許文献】", "【特許文献.+】"))
            lstScaling.Add(New KeyValuePair(Of String, String) _
               ("【非特許文献】", "【非特許文献.+】"))
            lstScaling.Add(New KeyValuePair(Of String, String) _
               ("【図面の簡単な説明】", "【図.+】"))
            ' For 【符号の説明】 the block covers every following line that contains neither 【 nor 】.
            lstScaling.Add(New KeyValuePair(Of String, String) _
               ("【符号の説明】", "^[^【】]*$"))

            ' ptnSText holds the open block's regex, blnScalingStart marks that a block is open,
            ' and blnScalingAfter marks that its one number is still pending. intNewPNo counts the
            ' numbers issued, and strPrevPara_String holds the last plain text paragraph, or ""
            ' after anything else.
            Dim ptnSText As String = ""

            Dim intNewPNo As Integer = 0
            Dim blnScalingStart As Boolean = False

            Dim blnScalingAfter As Boolean = False

            Dim strPrevPara_String As String = ""

            ' EQ field results are collected into pObj.lstFormula before the walk, next to the
            ' per-paragraph state that pObj carries.
            pObj.lstFormula = New List(Of Range)
            pObj.lstFormula.AddRange(From item As Field In oDoc.Fields _
                                    Where item.Type = WdFieldType.wdFieldEmpty AndAlso _
                                    item.Code.Text.IndexOf("EQ ") > -1 _
                                    Select item.Result)

            ' Only tables whose rows may not break across pages are gathered. Paragraphs that
            ' pObj.ExistTable places in one of them are skipped and left unnumbered.
            Dim lstAreaTable As New List(Of Range)
            Dim lstTableRng As IEnumerable(Of Range) = From item As Table In oDoc.Tables _
                                    Where item.Rows.AllowBreakAcrossPages = False _
                                    Select item.Range
            lstAreaTable.AddRange(lstTableRng)

            Dim lstEmptyParaRng As New List(Of Range)

            ' Second pass: decides for each description paragraph whether a new number paragraph
            ' goes ahead of it.
            For Each oPara In rngDescription.Paragraphs

                Dim blnSetParaNo As Boolean = False
                pObj.blnStrList = False

                pObj.rngPara = oPara.Range
                ' The last paragraph can run past the description range, so its range is clipped
                ' to the description's end before its text is read.
                If pObj.rngPara.End > rngDescription.End Then
                    pObj.rngPara.End = rngDescription.End
                End If

                pObj.strPara_String = "" + pObj.rngPara.Text

                ' Blank paragraphs get no number and are queued for deletion after the walk; they
                ' leave strPrevPara_String unchanged.
                If clsUtil.TrimMultiLine(pObj.strPara_String) = "" Then
                    lstEmptyParaRng.Add(pObj.rngPara)
                    Continue For
                End If

                '表内段落
                If lstAreaTable.Exists(AddressOf pObj.ExistTable) Then
                    ' Resetting the previous text makes the next plain paragraph after a table
                    ' count as a fresh start, so it receives a number.
                    strPrevPara_String = ""
                    Continue For
                End If

                ' Display-math objects chosen by pObj.isMathBlock are sorted by position. When
                ' only whitespace lies before the first and after the last, the paragraph counts
                ' as a standalone equation: it is skipped and the previous text is reset.
                Dim lstMathOffRng As IEnumerable(Of Range) = From rngItem As OMath In pObj.rngPara.OMaths _
                                    Where pObj.isMathBlock(rngItem) _
                                    Order By rngItem.Range.Start _
                                    Select rngItem.Range

                If lstMathOffRng.Count > 0 Then
                    Dim rngBefore As Range = pObj.rngPara.Duplicate
                    Dim rngMathFirst As Range = lstMathOffRng.First
                    rngBefore.End = rngMathFirst.Start
                    If clsUtil.TrimMultiLine(rngBefore.Text) = "" Then
                        Dim rngAfter As Range = pObj.rngPara.Duplicate
                        Dim rngMathLast As Range = lstMathOffRng.Last
                        rngAfter.Start = rngMathLast.End
                        If clsUtil.TrimMultiLine(rngAfter.Text) = "" Then
                            strPrevPara_String = ""
                            Continue For
                        End If
                    End If
                End If

                ' Inside a block, a matching line is numbered only while the block's number is
                ' still pending. A non-matching line closes the block and is then judged by the
                ' normal rules in the same iteration.
                If blnScalingStart Then
                    If ptnSText <> "" AndAlso Regex.IsMatch(pObj.strPara_String, ptnSText) Then
                        If blnScalingAfter Then blnSetParaNo = True
                    Else
                        blnScalingStart = False
                    End If
                End If

                If Not blnScalingStart Then
                    ' When no block is open, the paragraph is tested against the headings via
                    ' pObj.PatMatch. A hit opens a block, and the heading line itself gets no
                    ' number.
                    Dim ksIdx As Integer = lstScaling.FindIndex(AddressOf pObj.PatMatch)
                    If ksIdx >= 0 Then
                        Dim kvItem As KeyValuePair(Of String, String) = lstScaling(ksIdx)
                        blnScalingStart = True
                        blnScalingAfter = True
                        ptnSText = kvItem.Value
                    Else

                        ' A paragraph containing any 【…】 tag is numbered only when the tag starts
                        ' with 表, 化 or 数 followed by a digit, as in 【表１】 or 【化２】; other bracketed
                        ' headings are not numbered.
                        Dim mFH As Match = Regex.Match(pObj.strPara_String, "【([^】]+)】")
                        If mFH.Success Then
                            Dim strHead As String = "" + mFH.Groups(1).Value
                            blnSetParaNo = Regex.IsMatch(strHead, "^[表化数]\d")

                        Else
                            ' Plain text is numbered when it is not just whitespace, U+0001 or
                            ' slashes, and the previous plain paragraph is absent, blank in that
                            ' sense, or ends with 。 or ｡, optionally followed by ) or ）. A line
                            ' that continues an unfinished sentence therefore gets no number.
                            blnSetParaNo = Not Regex.IsMatch(pObj.strPara_String, "^[\u0001\s/]*$") AndAlso _
                                (strPrevPara_String = "" OrElse _
                                 Regex.IsMatch(strPrevPara_String, "^[\u0001\s/]*$") OrElse _
                                 Regex.IsMatch(strPrevPara_String, "[。｡][\)）]?\s*$"))

                            ' Only plain text paragraphs are remembered as the previous text;
                            ' every other kind resets it to "".
                            pObj.blnStrList = True
                        End If

                    End If
                End If

                If pObj.blnStrList Then
                    strPrevPara_String = pObj.strPara_String
                Else
                    strPrevPara_String = ""
                End If

                If blnSetParaNo Then
                    ' A new paragraph is inserted ahead of the current one and the number is
                    ' written into it, so each number sits on its own line. Example: the 12th
                    ' number is "0012", passed through clsUtil.ConvWideChar and wrapped in 【】.
                    Dim rngNewNo As Range = pObj.rngPara.Duplicate
                    rngNewNo.InsertParagraphBefore()
                    rngNewNo.Move(WdUnits.wdParagraph, -1)
                    intNewPNo += 1
                    Dim strNewNo As String = clsUtil.GetStringFormat("【{0}】", clsUtil.ConvWideChar(intNewPNo.ToString("0000")))
                    rngNewNo.InsertAfter(strNewNo)
                    ' Clearing blnScalingAfter means an open block receives only this one number.
                    blnScalingAfter = False
                End If

            Next

            ' Blank paragraphs are deleted only after all numbers are inserted, so the walk over
            ' the description is not disturbed.
            For Each rngEmp As Range In lstEmptyParaRng
                rngEmp.Delete()
            Next

            Return True

        Finally
            oUndoRec.EndCustomRecord()
        End Try

    End Function

    ''' <summary>
    ''' RichTextBoxの初期設定
    ''' </summary>
    ''' <param name="txtRich"></param>
    ''' <param name="fntBase"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetRichTextInit(txtRich As System.Windows.Forms.RichTextBox, Optional fntBase As System.Drawing.Font = Nothing)
        ' ReadOnly is lifted so the font and RTF can be reset, and the original value is restored
        ' in the Finally.
        Dim blnReadOnly As Boolean
        Try
            blnReadOnly = txtRich.ReadOnly
            If fntBase Is Nothing Then
                ' The default font is MS Gothic at 10.5 pt with GDI character set 128.
                fntBase = New System.Drawing.Font("ＭＳ ゴシック", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
            End If
            txtRich.ReadOnly = False
            txtRich.Font = fntBase
            ' Clearing Rtf drops any earlier content and formatting, so the new base font applies
            ' to an empty box.
            txtRich.Rtf = ""
            txtRich.LanguageOption = System.Windows.Forms.RichTextBoxLanguageOptions.UIFonts
            txtRich.HideSelection = False
            txtRich.AllowDrop = True
        Finally
            txtRich.ReadOnly = blnReadOnly
        End Try
    End Sub

    ''' <summary>
    ''' &lt;sup&gt;&lt;sub&gt;タグを上付き・下付き文字に変換してセット
    ''' </summary>
    ''' <param name="txtRich"></param>
    ''' <param name="strText"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetSuPBFromTag(txtRich As System.Windows.Forms.RichTextBox, strText As String)
        ' HideSelection and ReadOnly are saved and restored, so the selection changes below stay
        ' hidden and also work on read-only boxes.
        Dim blnHideSel As Boolean = txtRich.HideSelection
        Dim blnReadOnly As Boolean = txtRich.ReadOnly
        Try
            txtRich.HideSelection = True
            txtRich.ReadOnly = False
            txtRich.Rtf = ""
            txtRich.Text = strText
            ' Two passes: <sup> pairs get a +5 character offset (raised), then <sub> pairs get -5
            ' (lowered). Each loop handles the first remaining pair and stops when either tag is
            ' missing or the end tag comes before the start tag.
            For intIdx As Integer = 0 To 1
                Dim intOffset As Integer
                Dim strPosE, strPosS, strEndTag, strStartTag As String
                If intIdx = 0 Then
                    intOffset = 5
                    strStartTag = "<sup>"
                    strEndTag = "</sup>"
                Else
                    intOffset = -5
                    strStartTag = "<sub>"
                    strEndTag = "</sub>"
                End If
                Do
                    strPosS = txtRich.Find(strStartTag)
                    strPosE = txtRich.Find(strEndTag)
                    If strPosS < 0 Then Exit Do
                    If strPosE < 0 Then Exit Do
                    If strPosE - strPosS - Len(strStartTag) < 0 Then Exit Do
                    ' The text between the tags is offset first; then the end tag is removed
                    ' before the start tag, so strPosS stays valid. Example: in "H<sub>2</sub>O"
                    ' the start tag is at 1 and the end tag at 7, so "2" at 6 is lowered and the
                    ' text becomes "H2O".
                    txtRich.SelectionStart = strPosS + Len(strStartTag)
                    txtRich.SelectionLength = strPosE - strPosS - Len(strStartTag)
                    txtRich.SelectionCharOffset = intOffset
                    txtRich.SelectionStart = strPosE
                    txtRich.SelectionLength = Len(strEndTag)
                    txtRich.SelectedText = ""
                    txtRich.SelectionStart = strPosS
                    txtRich.SelectionLength = Len(strStartTag)
                    txtRich.SelectedText = ""
                Loop
            Next
            ' The caret is put at the end with zero offset, so text typed afterwards sits on the
            ' baseline.
            txtRich.SelectionStart = txtRich.TextLength
            txtRich.SelectionCharOffset = 0
        Finally
            txtRich.HideSelection = blnHideSel
            txtRich.ReadOnly = blnReadOnly
        End Try
    End Sub

    Public Shared Function GetSuperLowListDic() As Dictionary(Of String, List(Of String))
        Return Nothing
    End Function

    ''' <summary>
    ''' 請求項番号を取得
    ''' </summary>
    ''' <param name="strClaimNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetClaimNo(strClaimNo As String) As Integer
        Dim intNo As Integer = 0
        ' Takes the digits at the end of the string, passes them through clsUtil.ConvNarrowChar
        ' and parses them; for example, "請求項12" yields 12. A value too large for Integer fails
        ' TryParse and yields 0.
        Dim strNo As String = clsUtil.ConvNarrowChar(Regex.Match("" + strClaimNo, "\d+$").Value)
        If Integer.TryParse(strNo, intNo) Then
            Return intNo
        End If
        Return 0
    End Function

    ''' <summary>
    ''' 対象範囲内のキーワードの範囲リストを取得
    ''' </summary>
    ''' <param name="lstKeyWord"></param>
    ''' <param name="lstTgtRange"></param>
    ''' <param name="blnMatchByte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetKeyWordsRangeList(lstKeyWord As List(Of String), lstTgtRange As List(Of Range), Optional blnMatchByte As Boolean = False) As List(Of Range)
        ' Returns an empty list when there are no target ranges. Otherwise it runs all Find calls
        ' in the active window of the first range's document.
        Dim lstRange As New List(Of Range)
        If lstTgtRange.Count > 0 Then
            Dim oWin As Window = lstTgtRange(0).Document.ActiveWindow
            Dim oApp As Application = oWin.Application
            Dim selOrig As Selection = oWin.Selection
            Dim rngOrig As Range = selOrig.Range
            rngOrig.Collapse(WdCollapseDirection.wdCollapseStart)
            oApp.ScreenUpdating = False
            Try
                For Each rngTgt As Range In lstTgtRange
                    For Each strKeyWordOrg As String In lstKeyWord
                        Dim rngSearch As Range = rngTgt.Duplicate
                        Dim strKeyWord As String = "" + strKeyWordOrg
                        Dim intOver As Integer = 0
                        ' Keywords longer than 200 characters are searched by their first 200
                        ' only. intOver records the cut, so each hit is stretched by that many
                        ' characters and then compared with the whole keyword. Example: a
                        ' 230-character keyword searches 200 characters and extends each hit by
                        ' 30.
                        If strKeyWord.Length > 200 Then
                            intOver = strKeyWord.Length - 200
                            strKeyWord = Left(strKeyWord, 200)
                        End If
                        Dim intEnd As Integer = rngSearch.End
                        Do
                            ' Before each search, the start moves back by half the keyword length,
                            ' rounded up, so a match that straddles the target start or overlaps
                            ' the previous hit can still be found; a 5-character keyword backs up
                            ' 3. Single characters and the half-width kana wildcard search are not
                            ' moved.
                            If strKeyWord.Length > 1 AndAlso Not (blnMatchByte AndAlso strKeyWordOrg = HALF_KANA_PTN) Then
                                rngSearch.MoveStart(WdUnits.wdCharacter, -Math.Ceiling(strKeyWord.Length / 2))
                            End If
                            Dim rngStart As Range = rngSearch.Duplicate
                            rngStart.Collapse(WdCollapseDirection.wdCollapseStart)
                            rngStart.Select()

                            Dim blnFound As Boolean
                            With oWin.Selection.Find
                                .Forward = True
                                .Wrap = WdFindWrap.wdFindStop
                                .MatchCase = True
                                .MatchWildcards = False
                                .MatchByte = blnMatchByte
                                ' The U+001E character in the keyword is replaced with
                                ' NON_BREAKING_HYPHEN_PTN in the find text.
                                strKeyWord = Replace(strKeyWord, ChrW(&H1E), NON_BREAKING_HYPHEN_PTN)
                                .Text = strKeyWord
                                .MatchPhrase = False
                                .MatchSoundsLike = False
                                .MatchAllWordForms = False
                                .MatchFuzzy = False
                                .MatchWildcards = False
                                ' Only the HALF_KANA_PTN keyword under MatchByte is searched as a
                                ' wildcard pattern; every other keyword is searched as literal
                                ' text.
                                If blnMatchByte AndAlso strKeyWordOrg = HALF_KANA_PTN Then
                                    .MatchWildcards = True
                                    .Replacement.Text = ""
                                Else
                                    .MatchWildcards = False
                                End If
                                blnFound = .Execute
                                If blnFound Then
                                    Dim rngFound As Range = oWin.Selection.Range
                                    ' The search runs to the end of the document, so a match
                                    ' starting at or past intEnd ends the loop for this keyword.
                                    If rngFound.Start >= intEnd Then
                                        blnFound = False
                                    Else
                                        rngSearch.Start = rngFound.End
                                        If intOver > 0 Then
                                            rngFound.MoveEnd(WdUnits.wdCharacter, intOver)
                                        End If
                                        ' A hit is kept only if its text equals the original
                                        ' keyword or matches a regex: HALF_KANA_PTN itself, or the
                                        ' pattern that clsUtil.GetWideNarrowPattern builds from
                                        ' the keyword.
                                        Dim strFound As String = "" + rngFound.Text
                                        Dim blnMatch As Boolean = (strFound = strKeyWordOrg)
                                        If Not blnMatch Then
                                            Dim strPtn As String = Nothing
                                            If strKeyWordOrg = HALF_KANA_PTN Then
                                                strPtn = strKeyWordOrg
                                            Else
                                                strPtn = clsUtil.GetWideNarrowPattern(strKeyWordOrg, True)
                                            End If
                                            blnMatch = Regex.IsMatch(strFound, strPtn)
                                        End If
                                        If blnMatch Then
                                            lstRange.Add(rngFound.Duplicate)
                                        End If
                                    End If
                                End If
                                ' MatchWildcards is reset after each search, so wildcard mode does
                                ' not carry into later Find use on this Selection.
                                .MatchWildcards = False
                            End With
                            If Not blnFound Then Exit Do
                        Loop
                    Next
                Next
            Finally
                rngOrig.Select()
                oApp.ScreenUpdating = True
            End Try
        End If
        Return lstRange
    End Function

    ''' <summary>
    ''' 範囲リストに背景色を設定
    ''' </summary>
    ''' <param name="lstWordRange"></param>
    ''' <param name="clr"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetRangeWdColor(lstWordRange As List(Of Range), clr As WdColor)
        Dim rng As Range
        For Each rng In lstWordRange
            ' Each range's highlight is cleared, so it cannot cover the shading that
            ' SetBackGroundPatternColor applies with clr.
            rng.HighlightColorIndex = WdColorIndex.wdAuto
            SetBackGroundPatternColor(rng, clr)
        Next
    End Sub

    ''' <summary>
    ''' 範囲にコメントを追加
    ''' </summary>
    ''' <param name="rng"></param>
    ''' <param name="strAuthor"></param>
    ''' <param name="strComment"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddDocComment(rng As Range, strAuthor As String, strComment As String)
        Dim oComment As Comment
        Dim wdMarkup As WdRevisionsMarkup
        Dim oDoc As Document = rng.Document
        Dim oWin As Window = oDoc.ActiveWindow
        ' If the view shows no markup, it is switched to simple markup before the comment is
        ' added, and it stays that way afterwards.
        wdMarkup = oWin.View.RevisionsFilter.Markup
        If wdMarkup = WdRevisionsMarkup.wdRevisionsMarkupNone Then
            oWin.View.RevisionsFilter.Markup = WdRevisionsMarkup.wdRevisionsMarkupSimple
        End If
        oComment = oDoc.Comments.Add(rng, strComment)
        ' The author is set after Add, replacing whatever name Word assigned.
        oComment.Author = strAuthor
    End Sub

    ''' <summary>
    ''' 指定した作成者のコメントを削除
    ''' </summary>
    ''' <param name="oDoc"></param>
    ''' <param name="strAuthor"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteDocCommentsByAuthor(oDoc As Document, strAuthor As String)
        ' Matching comments are collected first and deleted in a second loop, so the Comments
        ' collection is not changed while it is being enumerated.
        Dim lstDelComment As New List(Of Comment)
        Dim oComment, oDelComment As Comment
        For Each oComment In oDoc.Comments
            If oComment.Author = strAuthor Then
                lstDelComment.Add(oComment)
            End If
        Next
        For Each oDelComment In lstDelComment
            oDelComment.Delete()
        Next
    End Sub
End Class

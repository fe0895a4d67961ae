' Renumbers bracketed paragraph numbers and finds or removes paragraph indentation in a Word
' document through the Office interop API. ResetParagraphNo_Assigned first calls
' ReplaceAutoParFmtToText, then collects every 【nnnn】 token from the document text with a regex.
' It walks forward with Selection.Find, replacing each token in turn with a sequential full-width
' number, and uses AdjustFindRange to fit each found range to its token. GetMissingIndentParaList
' lists, per named range, the paragraphs that do not open with a full-width space. CheckIndent
' reports paragraphs carrying indent settings and can clear them, putting a leading full-width
' space in place of a positive first-line indent. The renumbering runs inside one custom undo
' record and restores the selection and screen updating on exit.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions

Partial Public Class clsPatStoryW_BL
    ''' <summary>
    ''' ﾊﾟﾗｸﾞﾗﾌ番号の再設定を行う
    ''' </summary>
    ''' <param name="oWin"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ResetParagraphNo_Assigned(ByVal oWin As Microsoft.Office.Interop.Word.Window) As Boolean
        '再表示が行われないため、自動番号を【0509】の様に文字列で入力したい番号にしてから、
        '再度選択してもう一度同じことして行くと全部のパラグラフに適用されます。
        '(VBA だとエラーになる時があります)
        If (oWin Is Nothing) Then
            ' A missing window means nothing is touched and the caller gets False.
            Return False
        End If

        Dim oDoc As Document = oWin.Document
        '使用不能フィールドがある場合、処理を続行しない
        If ExistUnavailableFields(oDoc) Then
            ' Returning here happens before the undo record is opened, so no empty undo entry is
            ' left behind.
            Return False
        End If

        Dim oUndo As Microsoft.Office.Interop.Word.UndoRecord
        Dim WkSelS As Microsoft.Office.Interop.Word.Range
        oUndo = oWin.Application.UndoRecord

        ' Every edit until EndCustomRecord is grouped, so one Undo in Word reverts the whole
        ' renumbering.
        oUndo.StartCustomRecord("clsPatStoryW_BL.ResetParagraphNo_Assigned")
        Try
            ' This runs before the document text is read, so whatever it changes is already in
            ' sDocText when the tokens are collected.
            Call ReplaceAutoParFmtToText(oWin)
            Dim oApp As Word.Application
            Dim oRng As Microsoft.Office.Interop.Word.Range
            Dim oWkRng As Microsoft.Office.Interop.Word.Range
            Dim oSel As Microsoft.Office.Interop.Word.Selection
            Dim strPatternReplace As String
            Dim wkFind As Find
            Dim intWkIdxi As Integer
            Dim oDocRng As Range = oDoc.Content()
            Dim sDocText As String = oDocRng.Text
            ' Matches tokens of four or more digits only, so 【123】 is left alone while 【0509】 and
            ' 【12345】 are renumbered.
            Dim pattern As String = "【\d{4,}】"
            Dim reg As Regex = New Regex(pattern)
            ' Concatenating with an empty string turns a Nothing text into an empty string, so
            ' Matches simply yields no tokens.
            Dim result As MatchCollection = reg.Matches("" & sDocText)
            Dim foundList As New List(Of String)
            ' Matches come in document order and duplicates are kept, so the same token appearing
            ' twice is searched and replaced twice in sequence.
            For Each m As Match In result
                foundList.Add(m.Value)
            Next
            intWkIdxi = 1
            ' The search cursor starts collapsed at the document start and is later moved to the
            ' end of each replacement, so each Find continues after the previous hit.
            oRng = oDocRng.Duplicate()
            oRng.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
            oApp = oWin.Application
            oSel = oWin.Selection
            ' The user's selection start is saved here and reselected in the inner Finally,
            ' because the loop moves the selection on every step.
            WkSelS = oSel.Range()
            WkSelS.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
            oApp.ScreenUpdating = False
            Try
                For Each SearchWork As String In foundList
                    oWkRng = oRng.Duplicate
                    oWkRng.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                    ' Find is taken from the Selection, so the collapsed cursor must be selected
                    ' for the search to start at that position.
                    oWkRng.Select()
                    wkFind = oWin.Selection.Find
                    wkFind.MatchWildcards = False
                    wkFind.Forward = True
                    wkFind.Text = SearchWork

                    ' The counter is padded to four digits and passed through
                    ' clsUtil.ConvWideChar, so the third token becomes 【0003】 in converted form;
                    ' above 9999 the padding adds nothing and five digits appear.
                    strPatternReplace = "【" + clsUtil.ConvWideChar(intWkIdxi.ToString("0000")) + "】"
                    If wkFind.Execute() Then
                        oRng = oWin.Selection.Range
                        ' The range returned by Find may not span exactly the token's characters,
                        ' so its end is corrected before the text is overwritten.
                        AdjustFindRange(oRng, SearchWork)
                        oRng.Text = strPatternReplace
                        oRng.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
                        oRng.Select()
                    End If
                    ' The counter advances even when Find fails, so a token that is not found
                    ' leaves a gap in the numbering instead of shifting later numbers.
                    intWkIdxi = intWkIdxi + 1
                Next
                ' True is returned whenever the loop completes, even if no token was found or
                ' replaced.
                Return True
            Finally
                WkSelS.Select()
                oApp.ScreenUpdating = True
            End Try
        Finally
            '深い階層のため、Finallyで保証する
            oUndo.EndCustomRecord()
        End Try



    End Function
    ''' <summary>
    ''' Extends or shrinks the range end by the difference between the search word length and the
    ''' range text length; a 6-character word against 5 characters of range text gives a difference
    ''' of 1 and moves the end one character right, and a negative difference pulls it left.
    ''' </summary>
    Public Shared Sub AdjustFindRange(ByVal rngTgt As Microsoft.Office.Interop.Word.Range, ByVal strSearchWord As String)
        Dim strWork As String = "" & rngTgt.Text
        Dim lngLenDiff As Integer = strSearchWord.Length - strWork.Length
        If lngLenDiff <> 0 Then
            rngTgt.MoveEnd(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, lngLenDiff)
        End If
    End Sub

    ''' <summary>
    ''' チェック対象範囲でインデントの効果を受けていないパラグラフをリストアップする
    ''' </summary>
    ''' <param name="dicDocRange"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMissingIndentParaList(ByVal dicDocRange As Dictionary(Of String, Microsoft.Office.Interop.Word.Range)) As Dictionary(Of String, List(Of Microsoft.Office.Interop.Word.Range))
        GetMissingIndentParaList = New Dictionary(Of String, List(Of Microsoft.Office.Interop.Word.Range))
        Dim lst As List(Of KeyValuePair(Of Integer, Integer))

        Dim wkWin As Microsoft.Office.Interop.Word.Window

        Dim wkDoc As Microsoft.Office.Interop.Word.Document
        Dim wkDocRng As Microsoft.Office.Interop.Word.Range

        Dim key As String

        Dim foundTbl As New List(Of KeyValuePair(Of Integer, Integer))
        Dim foundList As List(Of KeyValuePair(Of Integer, Integer))

        Dim newRng As Microsoft.Office.Interop.Word.Range
        Dim checkingString As String
        Dim strTrimClgParaWork As String

        Dim matchList As List(Of Microsoft.Office.Interop.Word.Range)
        wkWin = Nothing
        wkDoc = Nothing
        lst = New List(Of KeyValuePair(Of Integer, Integer))
        ' Each dictionary key is processed independently, and results are grouped under the same
        ' key; a key whose range is Nothing is skipped and produces no entry.
        For Each key In dicDocRange.Keys
            wkDocRng = dicDocRange(key)
            If wkDocRng Is Nothing Then
                Continue For
            End If
            '段落スタイルの「1行目の字下げ」,「ぶら下げインデント」が有効である領域を探索する
            If (wkDoc Is Nothing) Then
                ' The document is taken from the first non-null range and reused for all later
                ' keys.
                wkDoc = wkDocRng.Document
                wkWin = wkDoc.ActiveWindow
                lst.AddRange( _
                  From iss In ValidDocumentShapeList(wkDoc) _
                  Where False _
                  Select New KeyValuePair(Of Integer, Integer)(iss.Anchor.Start, iss.Anchor.End))
            End If
            '本来は、テーブル on テーブルも探索する必要がある
            '現段階ではテーブルはひとつの要素としてのみ認識する)
            foundTbl = New List(Of KeyValuePair(Of Integer, Integer))
            foundTbl.AddRange( _
                From wktbl As Microsoft.Office.Interop.Word.Table In _
                    (From tbl As Microsoft.Office.Interop.Word.Table In _
                     wkDocRng.Tables Select tbl) _
                Where False _
                Select New KeyValuePair(Of Integer, Integer)(wktbl.Range.Start, wktbl.Range.End))

            foundList = New List(Of KeyValuePair(Of Integer, Integer))
            foundList.AddRange(lst)
            foundList.AddRange( _
                From math As Microsoft.Office.Interop.Word.OMath In _
                    (From wkmath As Microsoft.Office.Interop.Word.OMath In _
                     wkDoc.OMaths Select wkmath) _
                Where False _
                Select New KeyValuePair(Of Integer, Integer)(math.Range.Start, math.Range.End))
            foundList.AddRange( _
                From wkishape As Microsoft.Office.Interop.Word.InlineShape In _
                    (From ishape As Microsoft.Office.Interop.Word.InlineShape In _
                     wkDoc.InlineShapes Select ishape) _
                Where False _
                Select New KeyValuePair(Of Integer, Integer)(wkishape.Range.Start, wkishape.Range.End))

            For Each wkPara As Microsoft.Office.Interop.Word.Paragraph In wkDocRng.Paragraphs
                newRng = wkPara.Range

                If foundTbl.Exists( _
                  Function(tbl As KeyValuePair(Of Integer, Integer)) newRng.Document.Range( _
                  tbl.Key, tbl.Value).InRange(newRng)) Then
                    'テーブル内はスキップする
                    Continue For
                End If

                '領域KeyValuePair内のパラグラフ
                Dim rngLast As KeyValuePair(Of Integer, Integer) = (From kvp In foundList Where _
                                                                    kvp.Key <= newRng.Start _
                                                                    Order By kvp.Key Descending, kvp.Value Descending).FirstOrDefault()

                If (rngLast.Key > 0 OrElse rngLast.Value > 0) Then
                    Dim wkHeadRng As Microsoft.Office.Interop.Word.Range = newRng.Duplicate()
                    wkHeadRng.End = rngLast.Key
                    If (clsUtil.TrimMultiLine(wkHeadRng.Text) = "") Then
                        Continue For
                    End If
                End If

                ' Leading paragraph, line, vertical-tab and form-feed breaks are removed before
                ' the checks, so a paragraph starting after a soft break is judged by its first
                ' visible character.
                checkingString = System.Text.RegularExpressions.Regex.Replace("" & newRng.Text, "^[\r\n\v\f]+", "")
                strTrimClgParaWork = clsUtil.TrimMultiLine(checkingString)
                ' Paragraphs that are empty after trimming are not reported.
                If (strTrimClgParaWork = "") Then
                    Continue For
                End If

                ' Paragraphs opening with 【, ［ or [ are treated as headings or labels and are
                ' exempt from the indent rule.
                If Regex.IsMatch("" & strTrimClgParaWork, "^[【［\[]") Then
                    Continue For
                End If

                Dim i As Integer = InStr(checkingString, "　")
                If i <> 1 Then
                    newRng = wkPara.Range
                    ' Trailing break characters are cut off the reported range so it covers only
                    ' the paragraph's visible text.
                    Dim match2 As Match = Regex.Match("" & newRng.Text, "[\r\n\v\f]+$")
                    If (match2.Success) Then
                        newRng.MoveEnd(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, -match2.Length)
                    End If

                    matchList = Nothing
                    ' A key gets a list only when it has at least one reported paragraph, so
                    ' callers should expect absent keys instead of empty lists.
                    If (GetMissingIndentParaList.ContainsKey(key)) Then
                        matchList = GetMissingIndentParaList.Item(key)
                    Else
                        matchList = New List(Of Microsoft.Office.Interop.Word.Range)
                        GetMissingIndentParaList.Add(key, matchList)
                    End If
                    matchList.Add(newRng)
                End If
            Next
        Next

        Return GetMissingIndentParaList
    End Function

    ''' <summary>
    ''' 行頭インデント該当段落のチェックをかけ、該当している場合は強制スペースを挿入する
    ''' </summary>
    ''' <param name="oWin"></param>
    ''' <param name="blnReplaceToSpace"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CheckIndent(ByVal oWin As Microsoft.Office.Interop.Word.Window, Optional blnReplaceToSpace As Boolean = True) As Boolean
        Dim oDoc As Document = oWin.Document
        ' Checks the whole document body by delegating to the range overload.
        Return CheckIndent(oDoc.Content, blnReplaceToSpace)
    End Function
    ''' <summary>
    ''' 行頭インデント該当段落のチェックをかけ、該当している場合は強制スペースを挿入する
    ''' </summary>
    ''' <param name="rngTarget"></param>
    ''' <param name="blnReplaceToSpace"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CheckIndent(ByVal rngTarget As Microsoft.Office.Interop.Word.Range, Optional blnReplaceToSpace As Boolean = True) As Boolean
        ' The result turns True once any checked paragraph carries a non-zero indent, whether or
        ' not the indent is removed.
        CheckIndent = False
        Dim oDoc As Document = rngTarget.Document

        '図は対象外とする
        Dim lstAnchor As List(Of Microsoft.Office.Interop.Word.Range) = New List(Of Microsoft.Office.Interop.Word.Range)
        ' Shape anchors are gathered so that paragraphs holding a shape anchor can be left
        ' unchanged below.
        For Each shp As Microsoft.Office.Interop.Word.Shape In ValidDocumentShapeList(oDoc)
            Dim rngAnchor As Range = shp.Anchor
            If (Not rngAnchor Is Nothing) Then
                lstAnchor.Add(rngAnchor)
            End If
        Next

        '本来は、テーブル on テーブルも探索する必要がある
        '現段階ではテーブルはひとつの要素としてのみ認識する)
        Dim foundTbl As New List(Of KeyValuePair(Of Integer, Integer))
        foundTbl.AddRange( _
            From wktbl As Microsoft.Office.Interop.Word.Table In _
                (From tbl As Microsoft.Office.Interop.Word.Table In _
                     oDoc.Tables Select tbl) _
            Where False _
            Select New KeyValuePair(Of Integer, Integer)(wktbl.Range.Start, wktbl.Range.End))

        '当該段落単独で「1行目の字下げ」を持っているケースもあり
        Dim rngParaTgt As Microsoft.Office.Interop.Word.Range
        ' Paragraphs are taken from rngTarget.
        For Each objParaW As Microsoft.Office.Interop.Word.Paragraph In rngTarget.Paragraphs
            rngParaTgt = objParaW.Range.Duplicate()
            ' Blank paragraphs fall through the empty branches and are neither checked nor
            ' changed.
            If clsUtil.TrimMultiLine(rngParaTgt.Text) = "" Then
            ElseIf lstAnchor.Exists(Function(r As Microsoft.Office.Interop.Word.Range)
                                        Return r.InRange(rngParaTgt)
                                    End Function) Then
            ElseIf (foundTbl.Exists( _
                  Function(tbl As KeyValuePair(Of Integer, Integer)) rngParaTgt.Document.Range( _
                      tbl.Key, tbl.Value).InRange(rngParaTgt))) Then
            Else
                ' Alignment is forced to left for every paragraph reaching this branch, even when
                ' blnReplaceToSpace is False.
                objParaW.Alignment = Word.WdParagraphAlignment.wdAlignParagraphLeft
                ' All four indent settings, in character units and in points, must be zero for the
                ' paragraph to count as unindented.
                If (((objParaW.CharacterUnitFirstLineIndent = 0.0F) _
                    AndAlso (objParaW.CharacterUnitLeftIndent = 0.0F) _
                    AndAlso (objParaW.FirstLineIndent = 0.0F) _
                    AndAlso (objParaW.LeftIndent = 0.0F))) Then
                Else
                    CheckIndent = True
                    If (blnReplaceToSpace = False) Then
                    Else
                        ' Only a positive first-line indent earns a replacement space; a hanging
                        ' indent (for example LeftIndent 21 with FirstLineIndent -21) or a plain
                        ' left indent is zeroed without inserting anything.
                        Dim blnTab As Boolean = (objParaW.CharacterUnitFirstLineIndent > 0.0F) OrElse (objParaW.FirstLineIndent > 0.0F)
                        objParaW.CharacterUnitFirstLineIndent = 0.0F
                        objParaW.CharacterUnitLeftIndent = 0.0F
                        objParaW.FirstLineIndent = 0.0F
                        objParaW.LeftIndent = 0.0F
                        If (blnTab) Then

                            ' The paragraph range is duplicated so that collapsing and inserting
                            ' do not disturb objParaW.Range itself.
                            Dim wddocWk = objParaW.Range.Duplicate()
                            Dim strWkClgPara As String = clsUtil.TrimMultiLine(wddocWk.Text)
                            If strWkClgPara = "" Then
                                'OK
                            Else
                                wddocWk.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                                ' InsertBefore on the collapsed range expands it to cover the
                                ' inserted space, so the following font reset applies to that
                                ' space.
                                wddocWk.InsertBefore("　") '全角スペースを挿入

                                If wddocWk.Font Is Nothing Then
                                Else
                                    With wddocWk.Font
                                        ' Resetting the font removes direct character formatting
                                        ' from the inserted space, leaving it in the paragraph
                                        ' style's font.
                                        .Reset()
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Function
End Class

' Finds the sections of a patent filing open in a Word window and can insert missing ones from
' template text. The constructor joins the document's non-table paragraphs into one string and
' parses it into application, specification, claim, summary and figure parts. It records a Word
' range for each part found in m_lstDocRng and merges the filing type of every part into m_typTJ.
' GetDocRange and GetSpecItemRange then look up a section, or a heading item inside the
' specification. When asked to add one, they insert template or keyword-table text after the
' nearest earlier section or item and repeat the lookup: GetDocRange re-sorts m_lstDocRng by
' position, and GetSpecItemRange clears the stored item range list first.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports SuppWriter.clsPatStory_DocCommon
Imports SuppWriter.SuppWriter001

Partial Public Class clsPatStoryW_BL


#Region " 共通データクラス "
    ''' <summary>
    ''' 文書の１項目分のｵﾌﾞｼﾞｪｸﾄ範囲を保持するクラス
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class DocRange

        ''' <summary>
        ''' Trimmed heading text of the figure part as parsed by the constructor; it stays empty
        ''' when the document has no figure text, and then no FIGURE range is recorded.
        ''' </summary>
        Private m_strFigureTitle As String = ""

        ''' <summary>
        ''' 文書のアイテム範囲リスト
        ''' </summary>
        ''' <remarks></remarks>
        Private m_lstDocRng As New List(Of ItemRangeInfo)

        ''' <summary>
        ''' 特実区分
        ''' </summary>
        ''' <remarks></remarks>
        Private m_typTJ As TOKU_JITSU_TYPE = TOKU_JITSU_TYPE.None

        ''' <summary>
        ''' 明細書の項目名リスト
        ''' </summary>
        ''' <remarks></remarks>
        Private m_lstSpecItems As New List(Of String)

        ''' <summary>
        ''' Builds the section range list once, from the document's current text; later edits are
        ''' only reflected through the lists kept by GetDocRange and GetSpecItemRange. The caret and
        ''' screen updating are restored in Finally, so they come back even when parsing throws.
        ''' </summary>
        Public Sub New(ByVal oWin As Word.Window, Optional ByVal blnReqCheck As Boolean = False)
            m_oWin = oWin
            m_blnReqCheck = blnReqCheck

            Dim objPSW2 As New SuspendShowCommentsEtc(m_oWin, "")
            Dim oSel As Word.Selection
            Dim oApp As Word.Application
            Dim oRng As Word.Range
            oSel = m_oWin.Selection
            oApp = m_oWin.Application
            oRng = oSel.Range

            ' The saved range is collapsed to the start of the selection, so the Finally block
            ' reselects an insertion point rather than the original extent.
            oRng.Collapse(Word.WdCollapseDirection.wdCollapseStart)
            oApp.ScreenUpdating = False
            Try
                Dim oDoc As Microsoft.Office.Interop.Word.Document
                Dim oRngDoc As Word.Range
                Dim strDoc As String
                Dim lstTb As List(Of Word.Table)

                oDoc = m_oWin.Document
                oRngDoc = oDoc.Content
                strDoc = ""
                lstTb = New List(Of Word.Table)

                ' The tables are listed once so that each paragraph can be tested against them
                ' without walking oDoc.Tables again.
                lstTb.AddRange((From aTb As Word.Table In oDoc.Tables Select aTb))

                '文書全体 -----------------------------------------------------------
                Dim oPgfs As Word.Paragraphs = oRngDoc.Paragraphs
                For Each oPgf As Word.Paragraph In oPgfs
                    Dim oPgfRng As Word.Range = oPgf.Range

                    ' Paragraphs lying inside any table are left out, so the parsed text contains
                    ' body text only. An empty table list keeps every paragraph.
                    If lstTb.Exists(Function(aTb As Word.Table) oPgfRng.InRange(aTb.Range)) = False Then
#Disable Warning BC42016 ' Null 許容型から Null 非許容型への暗黙的な型変換です。'
                        ' The list numbering string is prepended because automatic numbers are not
                        ' part of Range.Text. The paragraph text keeps its own paragraph mark, so
                        ' strDoc keeps one line per paragraph.
                        strDoc &= oPgfRng.ListFormat.ListString & oPgfRng.Text
#Enable Warning BC42016 ' Null 許容型から Null 非許容型への暗黙的な型変換です。'
                    End If
                Next

                '文書ﾀｲﾄﾙ毎にコピー -------------------------------------------------
                With m_lstSpecItems
                    ' These are the specification heading IDs in document order. GetSpecItemRange
                    ' uses this order to find the item that a new heading goes after, and an ID
                    ' missing from the list cannot be inserted.
                    .Add("PATENT_NAME")
                    .Add("FIELD")
                    .Add("BACKGROUND")
                    .Add("BIBLIOGRAPHY")
                    .Add("PATENT_DOC")
                    .Add("NOT_PATENT_DOC")
                    .Add("OUTLINE")

                    .Add("SUBJECT")
                    .Add("METHOD")
                    .Add("EFFECT")

                    .Add("FIGURE")
                    .Add("FORM")
                    .Add("SIGN")
                End With

                Dim lstIndex As New List(Of ItemIndexInfo)

                ' The parser object is disposed at the end of the Using block, after every part
                ' has been taken from it.
                Using objText As New clsDocText(False)
                    With objText
                        .GetDocDataFromText(strDoc, False)

                        '出願事項取得
                        Dim strApp As String = .ApplicationText(True)
                        If strApp <> "" Then
                            m_app = New clsPatStory_DocCommon.ApplicationData(strApp, True, m_blnReqCheck)
                            ' Each part found folds its own type into m_typTJ in turn:
                            ' application, then specification, claim and summary. GetDocTemplete
                            ' later uses the merged value as its default.
                            m_typTJ = MargeTokuJitsuType(m_typTJ, m_app.TokuJitsuType)

                            AddIndexList("APPLICATION", m_app.Title, oRngDoc, lstIndex, -1)
                        End If

                        '明細書ｺﾋﾟｰ
                        Dim strSpe As String = .SpecificationText(True)
                        If strSpe <> "" Then
                            m_spe = New clsPatStory_DocCommon.SpecificationData(strSpe, False, m_blnReqCheck, Nothing)
                            m_typTJ = MargeTokuJitsuType(m_typTJ, m_spe.TokuJitsuType)

                            AddIndexList("SPECIFICATION", m_spe.Title, oRngDoc, lstIndex, -1)
                        End If

                        'クレームコピー
                        Dim strClm As String = .ClaimText(True)
                        If strClm <> "" Then
                            m_clm = New clsPatStory_DocCommon.ClaimData(strClm, m_blnReqCheck, Nothing)
                            m_typTJ = MargeTokuJitsuType(m_typTJ, m_clm.TokuJitsuType)

                            AddIndexList("CLAIM", m_clm.Title, oRngDoc, lstIndex, -1)
                        End If

                        '概要コピー
                        Dim strSmr As String = .SummaryText(True)
                        If strSmr <> "" Then
                            m_smr = New clsPatStory_DocCommon.SummaryData(strSmr, m_blnReqCheck, Nothing)
                            m_typTJ = MargeTokuJitsuType(m_typTJ, m_smr.TokuJitsuType)

                            ' A summary part with no title falls back to the name of its first
                            ' named item, so it still has heading text to locate. If no item has a
                            ' name, the empty title is passed on.
                            Dim strTitle As String = m_smr.Title
                            If strTitle = "" Then
                                Dim objIt As clsPatStory_DocCommon.PSItemData =
                                    m_smr.SummaryList.Find(Function(aIt As clsPatStory_DocCommon.PSItemData) aIt.ItemName <> "")
                                If objIt IsNot Nothing Then
                                    strTitle = objIt.ItemName
                                End If
                            End If

                            AddIndexList("SUMMARY", strTitle, oRngDoc, lstIndex, -1)
                        End If

                        '図面ﾀｲﾄﾙ
                        m_strFigureTitle = clsUtil.TrimMultiLine(.FigureText)
                        ' An empty figure title means no figure part, so no FIGURE entry is
                        ' indexed.
                        If m_strFigureTitle <> "" Then
                            AddIndexList("FIGURE", m_strFigureTitle, oRngDoc, lstIndex, -1)
                        End If

                        ' The collected index entries are turned into item, name and text ranges
                        ' over the whole document and stored in m_lstDocRng.
                        AddRangeList(lstIndex, oDoc.Range, m_lstDocRng)

                    End With
                End Using

            Finally
                ' The caret is returned to where it was before the constructor ran.
                oRng.Select()

                oApp.ScreenUpdating = True
            End Try
        End Sub

        ''' <summary>
        ''' 指定ｱｲﾃﾑの範囲を取得する
        ''' </summary>
        ''' <param name="strDocID">ｱｲﾃﾑID</param>
        ''' <returns>ｱｲﾃﾑの範囲</returns>
        ''' <remarks></remarks>
        Public Function GetDocRange(ByVal strDocID As String, ByVal typ As ItemRangeInfo.RANGE_TYPE,
            Optional ByVal blnAddNewRange As Boolean = False, Optional ByVal blnAppTitleOnly As Boolean = False,
            Optional ByVal typTJ As TOKU_JITSU_TYPE = TOKU_JITSU_TYPE.None) As Word.Range
            ' Returns the existing range when the section was found. Otherwise, with
            ' blnAddNewRange set, template text is inserted and the lookup is repeated, so the
            ' result can still be Nothing if the new text is not matched.
            GetDocRange = GetItemRange(m_lstDocRng, strDocID, typ)

            If GetDocRange Is Nothing = True Then
                If blnAddNewRange = True Then
                    Dim strReplaceID As String = Nothing

                    Dim lstExistID As New List(Of String)

                    ' The sections are kept in the order APPLICATION, SPECIFICATION, CLAIM,
                    ' SUMMARY, FIGURE. For example, a missing CLAIM lists APPLICATION and
                    ' SPECIFICATION as the sections it may follow.
                    Select Case strDocID
                        Case "APPLICATION"
                        Case "SPECIFICATION"
                            lstExistID.Add("APPLICATION")
                        Case "CLAIM"
                            lstExistID.AddRange({"APPLICATION", "SPECIFICATION"})
                        Case "SUMMARY"
                            lstExistID.AddRange({"APPLICATION", "SPECIFICATION", "CLAIM"})
                        Case "FIGURE"
                            lstExistID.AddRange({"APPLICATION", "SPECIFICATION", "CLAIM", "SUMMARY"})
                    End Select

                    If lstExistID.Count > 0 Then
                        ' From the earlier sections that exist, the one whose text starts latest
                        ' is taken as the anchor. If only APPLICATION exists, a new CLAIM goes
                        ' after it.
                        strReplaceID = (From aRng As ItemRangeInfo In m_lstDocRng
                                             Where lstExistID.IndexOf(aRng.ID) >= 0
                                             Order By aRng.TextRange.Start Descending
                                             Select aRng.ID).FirstOrDefault
                    End If

                    ' The first line of the template, trimmed, becomes the title of the new entry.
                    Dim strNewText As String = GetDocTemplete(strDocID, blnAppTitleOnly, typTJ)
                    Dim strTitle As String = ""
                    Dim lstPtn As String() = Split(strNewText, vbCrLf)
                    If lstPtn.Length > 0 Then
                        strTitle = Trim(lstPtn(0))
                    End If

                    Dim objNew As ItemRangeInfo
                    Dim oRng As Word.Range
                    ' No earlier section exists (always the case for APPLICATION), so the text
                    ' goes in front of the first recorded section, or at the document start,
                    ' followed by a page break.
                    If strReplaceID Is Nothing = True Then
                        Dim objRep As ItemRangeInfo = Nothing
                        If m_lstDocRng.Count > 0 Then
                            objRep = m_lstDocRng(0)

                            oRng = objRep.ItemRange.Duplicate
                        Else
                            Dim oDoc As Word.Document = m_oWin.Document
                            oRng = oDoc.Range
                        End If

                        oRng.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                        ' Inserting the empty paragraph at the start of the first section's item
                        ' range would otherwise leave that section's ranges beginning on the new
                        ' paragraph.
                        oRng.InsertParagraphBefore()
                        oRng.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                        If objRep IsNot Nothing Then
                            Dim oRepRngOrg As Word.Range = oRng.Duplicate
                            ' The ranges of the section being pushed down are reset to start one
                            ' paragraph later, where its original text now begins. Their ends are
                            ' kept.
                            oRepRngOrg.Move(Word.WdUnits.wdParagraph)
                            objRep.ItemRange.SetRange(oRepRngOrg.Start, objRep.ItemRange.End)
                            objRep.NameRange.SetRange(oRepRngOrg.Start, objRep.NameRange.End)
                        End If

                        ' The collapsed range takes the template text and expands to cover it.
                        ' This range is what the new entry records.
                        oRng.Text = strNewText

                        objNew = New ItemRangeInfo(strDocID, strTitle, oRng, -1)

                        'ページを分離
                        Dim oCrlf As Word.Range = oRng.Duplicate
                        oCrlf.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                        ' A page break after the new text keeps the pushed-down section on its own
                        ' page.
                        oCrlf.InsertBreak(Word.WdBreakType.wdPageBreak)

                    Else
                        Dim objRepRng As ItemRangeInfo = Nothing
                        Dim intTRngE As Integer = 0
                        Dim intNRngE As Integer = 0
                        Dim intCRngE As Integer = 0

                        If m_lstDocRng.Count > 0 Then
                            ' The anchor section is looked up by ID; if it is not found, the last
                            ' entry of the list is used instead.
                            objRepRng = m_lstDocRng.Find(Function(aRng As ItemRangeInfo) aRng.ID = strReplaceID)
                            If objRepRng Is Nothing Then
                                objRepRng = m_lstDocRng(m_lstDocRng.Count - 1)
                            End If

                            oRng = objRepRng.ItemRange.Duplicate

                            ' The anchor's three range ends are saved first, because inserting at
                            ' its end can stretch those ranges over the new text.
                            intTRngE = objRepRng.ItemRange.End
                            intNRngE = objRepRng.NameRange.End
                            intCRngE = objRepRng.TextRange.End
                        Else
                            Dim oDoc As Word.Document = m_oWin.Document
                            oRng = oDoc.Range
                        End If

                        'ページを分離
                        oRng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                        ' The page break goes directly after the anchor, so the new section starts
                        ' on a page of its own.
                        oRng.InsertBreak(Word.WdBreakType.wdPageBreak)
                        oRng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                        If objRepRng IsNot Nothing Then
                            Dim oRepRngOrg As Word.Range = oRng.Duplicate

                            oRepRngOrg.Move(Word.WdUnits.wdParagraph)
                            ' The anchor's ranges are cut back to their saved ends, so they
                            ' exclude the break and the new text.
                            objRepRng.ItemRange.SetRange(objRepRng.ItemRange.Start, intTRngE)
                            objRepRng.NameRange.SetRange(objRepRng.NameRange.Start, intNRngE)
                            objRepRng.TextRange.SetRange(objRepRng.TextRange.Start, intCRngE)
                        End If

                        oRng.Text = strNewText

                        objNew = New ItemRangeInfo(strDocID, strTitle, oRng, -1)
                    End If

                    m_lstDocRng.Add(objNew)

                    ' The list is re-sorted by text start after each insertion, so the position
                    ' order used above holds for later calls.
                    m_lstDocRng = (From objRng As ItemRangeInfo In m_lstDocRng
                                   Order By objRng.TextRange.Start).ToList

                    Return GetItemRange(m_lstDocRng, strDocID, typ)

                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' 指定ｱｲﾃﾑの定型文を取得する
        ''' </summary>
        ''' <param name="strDocID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDocTemplete(ByVal strDocID As String, Optional ByVal blnAppTitleOnly As Boolean = False,
            Optional ByVal typTJ As TOKU_JITSU_TYPE = TOKU_JITSU_TYPE.None) As String
            ' When no filing type is given, the merged type from the constructor is used. A type
            ' of JitsuyoOnly turns off the tokkyo wording; every other value keeps it.
            If typTJ = TOKU_JITSU_TYPE.None Then
                typTJ = m_typTJ
            End If

            Dim blnShowTokkyo As Boolean =
                CBool(typTJ <> TOKU_JITSU_TYPE.JitsuyoOnly)

            Dim objDoc As New clsPatStory_DocCommon.DocData("", True, True, True, False, False, False, True)
            objDoc.ReplaceTokuJitsuKeyWord(blnShowTokkyo)

            Dim strID As String = strDocID
            ' FIGURE has no default body of its own. It borrows the SUMMARY body only to get the
            ' document name tag.
            If strID = "FIGURE" Then
                strID = "SUMMARY"
            End If

            ' The default body is HTML. It is decoded, source line breaks are dropped, p and br
            ' tags become CRLF, and the remaining tags are removed, leaving plain lines.
            Dim strDefault As String = Web.HttpUtility.HtmlDecode(objDoc.GetDefaultDocBody(strID))


            strDefault = Regex.Replace("" & strDefault, "[\r\n]", "")
            strDefault = Regex.Replace("" & strDefault, "<p(\s+[^>]*)?>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strDefault = Regex.Replace("" & strDefault, "<br(\s+[^>]*)?>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strDefault = Regex.Replace("" & strDefault, TAG_PTN, "")

            strDefault = clsUtil.TrimMultiLine(strDefault)

            Select Case strDocID
                Case "APPLICATION"
                    If blnAppTitleOnly = True Then
                        ' Only the document name line is kept. The whitespace after the tag
                        ' becomes seven full-width spaces: "【書類名】 特許願" turns into "【書類名】" followed
                        ' by seven full-width spaces and "特許願".
                        Dim mc As Match = Regex.Match("" & strDefault, "【書類名】.+")
                        If mc.Success = True Then
                            strDefault = Regex.Replace("" & mc.Value, "【書類名】\s+", "【書類名】" & clsUtil.RepeatString("　", 7))
                        End If
                    End If
                Case "FIGURE"
                    ' Only the tag and its trailing whitespace are kept from the summary body.
                    ' Without a match, a tag with one full-width space is used. In both cases "図面"
                    ' is appended.
                    Dim mc As Match = Regex.Match("" & strDefault, "【書類名】\s+")
                    If mc.Success = True Then
                        strDefault = mc.Value
                    Else
                        strDefault = "【書類名】　"
                    End If
                    strDefault &= "図面"

                Case "CLAIM", "SUMMARY"
                    ' Claim and summary templates are cut to their first line plus CRLF, so only
                    ' the document name heading is inserted.
                    Dim lstPtn As String() = Split(strDefault, vbCrLf)
                    If lstPtn.Length > 0 Then
                        strDefault = lstPtn(0) & vbCrLf
                    Else
                        strDefault = " "
                    End If
                Case "SPECIFICATION"
                    ' Figure description headings are removed from the specification template.
                    ' Non-breaking spaces are deleted, and full-width spaces that end a line are
                    ' dropped along with their line breaks. Runs of blank lines are collapsed into
                    ' single CRLFs.
                    strDefault = Regex.Replace("" & strDefault, "(【図\d+[^】]*】\s*)+", "")

                    strDefault = Regex.Replace("" & strDefault, "\u00A0", "")
                    strDefault = Regex.Replace("" & strDefault, "　[\r\n]+", vbCrLf)
                    strDefault = Regex.Replace("" & strDefault, "[\r\n]+", vbCrLf)
            End Select

            Return strDefault
        End Function

        ''' <summary>
        ''' 指定IDの範囲を取得する
        ''' </summary>
        ''' <param name="lst">対象範囲リスト</param>
        ''' <param name="strID">ID</param>
        ''' <returns>範囲</returns>
        ''' <remarks></remarks>
        Private Function GetItemRange(ByVal lst As List(Of ItemRangeInfo), ByVal strID As String,
            ByVal typ As ItemRangeInfo.RANGE_TYPE, Optional ByVal intLastEnd As Integer = -1) As Word.Range
            ' Returns the first entry with a matching ID whose name ends at or after
            ' intLastEnd. The default of -1 accepts any entry. Any type other than Name or Text
            ' returns the whole item range.
            Dim objRng As ItemRangeInfo = lst.Find(
                Function(aObj As ItemRangeInfo) aObj.ID = strID AndAlso aObj.NameRange.End >= intLastEnd)
            If objRng Is Nothing Then
                Return Nothing
            End If

            Select Case typ
                Case ItemRangeInfo.RANGE_TYPE.Name
                    Return objRng.NameRange
                Case ItemRangeInfo.RANGE_TYPE.Text
                    Return objRng.TextRange
            End Select

            Return objRng.ItemRange
        End Function

        ''' <summary>
        ''' A SPECIFICATION keyword row of item strID for this kind of document; a blank IS_TOKKYO
        ''' serves both kinds.
        ''' </summary>
        Private Shared Function IsItemNameRow(ByVal dr As DataRow, ByVal strID As String, ByVal blnIsTokkyo As Boolean) As Boolean
            ' Concatenating each cell with "" turns it into a string for comparison, so missing
            ' values compare as empty.
            Return "" & dr("DOC_ID") = "SPECIFICATION" AndAlso "" & dr("ID") = strID AndAlso
                ("" & dr("IS_TOKKYO") = "" OrElse "" & dr("IS_TOKKYO") = clsUtil.ConvBlnToStr(blnIsTokkyo))
        End Function

        ''' <summary>
        ''' Finds the range of one heading item inside the specification. With blnAddNewRange set, a
        ''' missing item's keyword heading is inserted after the nearest earlier item present and
        ''' the lookup is repeated without adding. An ID that is not among the listed specification
        ''' items, a missing keyword row, or a missing specification text range all return Nothing
        ''' and change nothing.
        ''' </summary>
        Public Function GetSpecItemRange(ByVal strItemID As String, ByVal typ As ItemRangeInfo.RANGE_TYPE,
            Optional ByVal blnAddNewRange As Boolean = False) As Word.Range
            Dim lstRng As List(Of ItemRangeInfo) = Me.SpecItemRangeList
            If lstRng Is Nothing = True Then
                Return Nothing
            End If

            Dim oRng As Word.Range = GetItemRange(lstRng, strItemID, typ)

            If oRng Is Nothing = True Then
                'クレーム項目を含む場合

                If blnAddNewRange = True Then
                    Dim strReplaceID As String = strItemID
                    Dim blnIsTokkyo As Boolean
                    Dim intCurIdx As Integer
                    Dim strNewText As String
                    Dim lstItem As List(Of PSItemData)
                    Dim oSpaceRngDef As Word.Range
                    Dim blnIsFirst As Boolean
                    Dim oRepItem As ItemRangeInfo

                    ' The range list names the invention title TITLE, but the order list uses
                    ' PATENT_NAME, so the ID is translated before its position is looked up.
                    If strReplaceID = "TITLE" Then
                        strReplaceID = "PATENT_NAME"
                    End If
                    intCurIdx = m_lstSpecItems.FindIndex(Function(aStr As String) aStr = strReplaceID)

                    If intCurIdx < 0 Then
                        Return Nothing
                    End If

                    If m_spe Is Nothing = True Then
                        ' An empty specification object stands in when none was parsed, so its
                        ' type can decide the tokkyo keyword and the new item can be added to its
                        ' list.
                        m_spe = New clsPatStory_DocCommon.SpecificationData("", False, False, Nothing)
                    End If
                    blnIsTokkyo = clsPatStory_DocCommon.IsTokkyoType(m_spe.TokuJitsuType)

                    ' The heading text is the first column of the first keyword row matching this
                    ' item and this filing type.
                    strNewText = (From dr As DataRow In m_dtDocKeyword.Rows
                                  Where IsItemNameRow(dr, strReplaceID, blnIsTokkyo)
                                    Select CStr(dr.Item(0))).FirstOrDefault

                    If strNewText Is Nothing Then
                        Return Nothing
                    End If

                    lstItem = New List(Of PSItemData)
                    lstItem.AddRange(m_spe.SpecificationItemList)

                    oRng = GetDocRange("SPECIFICATION", ItemRangeInfo.RANGE_TYPE.Text)
                    If oRng Is Nothing = True Then
                        Return Nothing
                    End If

                    blnIsFirst = True
                    ' Index 0 (the title) always goes at the start of the specification text.
                    If intCurIdx = 0 Then
                        '返し元：現在の対象ｱｲﾃﾑが明細書(ｸﾚｰﾑ項目含)の先頭の場合
                        oSpaceRngDef = oRng.Duplicate
                    Else
                        oRepItem = Nothing
                        ' The search walks back through the order list to the closest earlier item
                        ' present. For EFFECT it checks METHOD, then SUBJECT, then OUTLINE, and so
                        ' on. If none is present, the new heading goes at the start of the
                        ' specification text.
                        For intN As Integer = intCurIdx - 1 To 0 Step -1
                            '現在の対象項目の直前にある項目を検索
                            Dim objINfo As ItemRangeInfo
                            Dim strPrevID As String = m_lstSpecItems(intN)

                            If strPrevID = "PATENT_NAME" Then
                                strPrevID = "TITLE"
                            End If
                            objINfo = lstRng.Find(Function(aObj As ItemRangeInfo) aObj.ID = strPrevID)

                            If objINfo Is Nothing = False Then
                                '直前ｱｲﾃﾑが見つかった場合
                                oRepItem = objINfo
                                Exit For
                            End If
                        Next

                        If oRepItem Is Nothing = True Then
                            Dim oCrlRng As Word.Range = oRng.Duplicate

                            oSpaceRngDef = oCrlRng
                        Else
                            Dim oCrlRng As Word.Range = oRepItem.TextRange.Duplicate

                            blnIsFirst = False

                            'オリジナルは改行を追加しない
                            oSpaceRngDef = oCrlRng
                        End If
                    End If

                    ' At the start, an empty paragraph is opened before the text and the range
                    ' moves back onto it. After an item, the paragraph is opened after that item's
                    ' text and the range moves forward onto it. Either way, the keyword lands in a
                    ' paragraph of its own.
                    If blnIsFirst = True Then
                        oSpaceRngDef.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                        oSpaceRngDef.InsertParagraphBefore()
                        oSpaceRngDef.Move(Word.WdUnits.wdParagraph, -1)
                    Else
                        oSpaceRngDef.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                        oSpaceRngDef.InsertParagraphAfter()
                        oSpaceRngDef.Move(Word.WdUnits.wdParagraph)
                    End If

                    oSpaceRngDef.Text = strNewText

                    ' The stored item ranges are cleared after the insert. The recursive call
                    ' below then reads SpecItemRangeList again.
                    m_lstSpecItemRng = Nothing

                    ' The item is recorded under the caller's ID, TITLE stays TITLE, with the
                    ' inserted heading as its text.
                    Me.m_spe.SpecificationItemList.Add(
                        New clsPatStory_DocCommon.PSItemData("SPECIFICATION", strItemID, strNewText, "", ""))

                    ' The repeat lookup passes no add flag, so a failed match returns Nothing
                    ' instead of inserting again.
                    Return GetSpecItemRange(strItemID, typ)

                Else
                    Return Nothing
                End If
            Else
                Return oRng
            End If
        End Function

    End Class
#End Region

End Class

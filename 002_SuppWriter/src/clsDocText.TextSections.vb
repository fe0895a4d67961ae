' Cleans raw document text into a fixed markup, rewrites item headings into 【】 form, keeps a
' flattened copy in m_strOriginalText and, when m_blnReqEachDocText is set, splits the text into
' its application, claims, specification, summary and figure parts. Header detection runs step by
' step on one working buffer, and the split loop then parses the delimiter markers that must be in
' that buffer by then. Each part's title and body are cleaned, checked against keywords of other
' documents and stored in the matching m_str…Text field. Warnings go to m_dtc only when it is set.
Imports System.Text.RegularExpressions

Partial Public Class clsDocText
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' strText is the whole loaded document. The results are written to form fields
    ''' (m_strOriginalText, m_strPatentName, m_strDocumentNo, the per-document texts, m_fdc), not
    ''' returned.
    ''' </summary>
    Private Sub GetDataFromText(ByVal strText As String)

        Dim lstGetDataFromText As New List(Of KeyValuePair(Of String, String))
        ' Used as the flag argument of every fallback InsertDelimiter call and the title call.
        ' Dedicated-header calls get their own m_blnExist… flag instead.
        Dim blnSpecificationDocInserted As Boolean = False
        Dim strDocNo As String = ""
        Dim rowKeyword() As DataRow
        Dim arrText() As String
        Dim i As Integer
        Dim j2 As Integer
        Dim objImage As clsDocText.PSDocImage
        Dim kwno As Integer
        Dim docno As Integer
        Dim strKeyword As String
        Dim mcKeyword As Match
        Dim mcList As MatchCollection
        Dim strPattern As String
        Dim strPatternText As String
        Dim strBuf As String
        Dim blnChecked As Boolean
        Dim blnFirst As Boolean
        Dim blnGetDataOnly As Boolean
        Dim rowCurr As DataRow
        Dim rowMatch As DataRow
        Dim strDatabaseDocID As String
        Dim strFig As String
        Dim strFig1 As String
        Dim strText1 As String
        Dim lstFig As List(Of String)
        Dim strParam As String
        Dim lstPSDocImage As List(Of clsDocText.PSDocImage)
        Dim objPatentDocID As clsPatStory_Common_BL.PatentDocID
        Dim strTitleDocID As String
        Dim strPatternFigWord As String
        Dim strTitleKeyword As String
        Dim strBuf1 As String
        Dim strBuf2 As String
        Dim strBuf3 As String
        Dim checkFig As clsPatStory_DocCommon.FigureDocCheckForN
        Dim strItemNo As String
        Dim strPatternItemNoWord As String
        Dim lstPatternText As List(Of String)
        Dim strDBDocID As String
        Dim strDocID As String
        Dim strFigCheck As String
        Dim blnApp As Boolean

        strText = Regex.Replace(String.Concat("", strText), "[\f\u000e]", ControlChars.Lf)
        strText = Regex.Replace(String.Concat("", strText), "[－\-]{5,}", "")

        ' Underline, sup/sub and img tags are wrapped in dummy markers so the two tag-stripping
        ' patterns below leave them alone.
        strText = Regex.Replace(String.Concat("", strText), "<(/?u)>", DUMMY_HTML_OPEN_TAG & "$1" & DUMMY_HTML_CLOSE_TAG, RegexOptions.IgnoreCase)
        strText = Regex.Replace(String.Concat("", strText), "<(/?su[pb])>", DUMMY_HTML_OPEN_TAG & "$1" & DUMMY_HTML_CLOSE_TAG, RegexOptions.IgnoreCase)
        strText = Regex.Replace(String.Concat("", strText), "<(img[^>]*)>", DUMMY_HTML_OPEN_TAG & "$1" & DUMMY_HTML_CLOSE_TAG, RegexOptions.IgnoreCase)

        ' Removes closing tags and <!…> constructs, then opening tags made of letters and spaces
        ' with an optional =attribute part, e.g. "<p class=x>".
        strText = Regex.Replace(String.Concat("", strText), "<[/!][^>]+>", "")
        strText = Regex.Replace(String.Concat("", strText), "<[A-Za-z\s]+(=[^>]+)?>", "")

        ' Every < or > left over is escaped first, and only then are the dummy markers turned back
        ' into real brackets. Reversing the order would escape the protected tags too.
        strText = Replace(strText, "<", "&lt;")
        strText = Replace(strText, ">", "&gt;")
        strText = Replace(strText, DUMMY_HTML_OPEN_TAG, "<")
        strText = Replace(strText, DUMMY_HTML_CLOSE_TAG, ">")

        '明細書の場合、明細書全体の項目を処理する。
        If Regex.IsMatch(String.Concat("", strText), "(^|\n)\s*明細書\s*?(\n|$)") Then
            ' A bracketed claim number, or a bracketed number of four or more digits, with half-width
            ' or full-width brackets, becomes a 【】 heading followed by a line break, so later patterns see it at
            ' a line start.
            strText = Regex.Replace(String.Concat("", strText), "[\[［](?<NUM>(請求項\d+|\d{4,}))[\]］]", "【${NUM}】" & vbCrLf)
            ' Heading terms always include the three document names. Each SPECIFICATION, CLAIM or
            ' SUMMARY keyword written as 【…】 (FIGURE_NO excluded) adds its inner text, with a {0}
            ' placeholder turned into \d+, e.g. "【請求項{0}】" gives "請求項\d+".
            lstPatternText = New List(Of String)
            lstPatternText.Add("明細書")
            lstPatternText.Add("請求の範囲")
            lstPatternText.Add("要約書")
            For Each rowCurr In m_dtDocKeyword.Rows
                strDBDocID = "" & rowCurr("DOC_ID")
                Select Case strDBDocID
                    Case "SPECIFICATION", "CLAIM", "SUMMARY"
                    Case Else
                        Continue For
                End Select

                strKeyword = "" & rowCurr("ID")
                If strKeyword = "FIGURE_NO" Then
                    Continue For
                End If

                strItemNo = "" & rowCurr("KEYWORD")
                If Regex.IsMatch(String.Concat("", strItemNo), "^【.+】$") Then
                    strItemNo = Mid(strItemNo, 2, strItemNo.Length - 2)
                    strPatternText = strItemNo
                    If InStr(strItemNo, "{0}") > 0 Then
                        strPatternText = clsUtil.GetStringFormat(strPatternText, "\d+")
                    End If
                    lstPatternText.Add(strPatternText)
                End If
            Next
            ' Longest terms come first, so the regex alternation tries a longer term before a
            ' shorter one that is its prefix.
            lstPatternText = (From lstTerm In lstPatternText Order By lstTerm.Length Descending).ToList

            strPatternItemNoWord = ""
            For Each strItemNo In lstPatternText
                If Not strPatternItemNoWord = "" Then
                    strPatternItemNoWord &= "|"
                End If
                strPatternItemNoWord &= strItemNo
            Next

            ' First pass: a term alone on its line (optionally in [ ] or ［ ］, optionally followed
            ' by a colon) becomes a 【】 heading. The lookbehind limits it to line starts, and AFTER
            ' keeps the trailing line break.
            strPatternText = "(?<=(^|\n)\s*)(?<ITEM>[\[［]?(" & strPatternItemNoWord & ")[\]］]?)[:：]?(?<AFTER>\s*?(\n|$))"
            strText = Regex.Replace(String.Concat("", strText), strPatternText, "【${ITEM}】${AFTER}")

            ' Second pass: a term at a line start followed by a colon and more text on the same
            ' line. The colon is dropped and the following whitespace kept.
            strPatternText = "(?<=(^|\n)\s*)(?<ITEM>[\[［]?(" & strPatternItemNoWord & ")[\]］]?)[:：](?<AFTER>\s*)"
            strText = Regex.Replace(String.Concat("", strText), strPatternText, "【${ITEM}】${AFTER}")

            ' Bracketed figure/table/chemical/formula labels such as "[図1]" become "【図1】".
            strPatternText = "[\[［](?<ITEM>[図表化数]\d.*?)[\]］]"
            strText = Regex.Replace(String.Concat("", strText), strPatternText, "【${ITEM}】")
        End If

        If Not m_blnReqImages Then
            ' Without images, a run of figure headings followed only by whitespace or tags is
            ' removed up to the next 【 or the end, keeping that 【. For example,
            ' "【図1】<img…>\n【図2】\n【符号】" leaves "【符号】".
            strText = Regex.Replace(String.Concat("", strText), "(【図\d[^】]*】(\s|<[^>]+>)*)+(?<NEXT>【|$)", "${NEXT}")

        End If

        ' Calls run inside out: DUMMY_APP_ITEM is removed, CRLF becomes LF, then interval line
        ' breaks and per-line trimming are applied.
        m_strOriginalText = clsUtil.TrimMultiLine( _
                                clsPatStory_Common_BL.RemoveIntervalNewLine( _
                                    clsUtil.ConvCrLfToLf( _
                                        Replace(strText, DUMMY_APP_ITEM, ""))))

        ' Collects each distinct figure/table heading that contains a long-vowel mark (ー or ｰ).
        ' The same list is reused per part in the loop, where the warning says these marks become
        ' hyphens.
        lstFig = New List(Of String)
        strPatternFigWord = "【[図表化数]\d[^】]*】"
        mcList = Regex.Matches(String.Concat("", strText), strPatternFigWord)
        For Each mc As Match In mcList
            strFig = mc.Value
            If Regex.IsMatch(String.Concat("", strFig), "[ーｰ]") Then
                If Not lstFig.Contains(strFig) Then
                    lstFig.Add(strFig)
                End If
            End If
        Next
        For Each strFig In lstFig
            m_strOriginalText = Replace(m_strOriginalText, strFig, clsPatStory_DocCommon.PrepareImageNoHyphen(strFig))
        Next

        If m_blnReqEachDocText Then
            strText = Regex.Replace(String.Concat("", strText), "<img[^>]*>", "")

            strText = clsUtil.ConvCrLfToLf(strText)
            strText = Regex.Replace(String.Concat("", strText), "\(\d+\)[ 　\t]*【", "【")

            ' strBuf1 is a scratch copy that is overwritten right after, so the title
            ' InsertDelimiter call changes nothing in strBuf2.
            strBuf1 = strText

            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("SPECIFICATION", "TITLE") & ")(?<TITLE>[^【]*)"
            mcKeyword = Regex.Match(String.Concat("", strBuf1), strKeyword)
            If mcKeyword.Success Then
                ' The patent name is the text after the title keyword up to the next 【, with all
                ' whitespace removed.
                m_strPatentName = Regex.Replace(String.Concat("", mcKeyword.Groups("TITLE").Value), "\s", "")
                clsPatStory_DocCommon.InsertDelimiter("SPECIFICATION", "DOC_SPECIFICATION", mcKeyword.Groups(1).Value, , , strBuf1, blnSpecificationDocInserted)
            End If

            strBuf1 = strText
            ' The document number is the text after the DOCUMENT_NO keyword up to the next 【 or
            ' line end. It is only used after the loop.
            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("APPLICATION", "DOCUMENT_NO") & ")(?<TITLE>[^【\n]+)"
            mcKeyword = Regex.Match(String.Concat("", strBuf1), strKeyword)
            If mcKeyword.Success Then
                strDocNo = String.Concat("", mcKeyword.Groups("TITLE").Value)
            End If

            ' strBuf2 is the buffer that receives every document delimiter. blnChecked stays False
            ' until the first specification part has been processed in the loop.
            strBuf2 = strText
            blnChecked = False

            ' Each document type follows the same pattern: the dedicated DOC_ header is tried
            ' first, and if it is missing, the first keyword of that type gets a DOC_ delimiter
            ' instead.
            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("APPLICATION", "DOC_APPLICATION") & ")"
            mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
            If mcKeyword.Success Then
                clsPatStory_DocCommon.InsertDelimiter("APPLICATION", , mcKeyword.Value, , , strBuf2, m_blnExistApplicationDoc)
            Else
                strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("APPLICATION") & ")"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                If mcKeyword.Success Then
                    clsPatStory_DocCommon.InsertDelimiter("APPLICATION", , mcKeyword.Value, , , strBuf2, blnSpecificationDocInserted,
                    "DOC_APPLICATION")

                End If
            End If

            ' Claims follow the same pattern. The fallback keyword pattern depends on
            ' m_blnIgnoreClaimNoForHeader.
            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("CLAIM", "DOC_CLAIM") & ")"
            mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
            If mcKeyword.Success Then
                clsPatStory_DocCommon.InsertDelimiter("CLAIM", , mcKeyword.Value, , , strBuf2, m_blnExistClaimDoc)
            Else
                strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("CLAIM", , , m_blnIgnoreClaimNoForHeader) & ")"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                If mcKeyword.Success Then
                    clsPatStory_DocCommon.InsertDelimiter("CLAIM", , mcKeyword.Value, , , strBuf2, blnSpecificationDocInserted,
                    "DOC_CLAIM")

                End If
            End If

            strTitleKeyword = ""

            ' When m_blnExistClaimDoc is False at this point, the specification header and its
            ' trailing whitespace are cut from strBuf2 and kept in strTitleKeyword. It later
            ' becomes the first specification part's title or the fallback specification text.
            If Not m_blnExistClaimDoc Then
                strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("SPECIFICATION", "DOC_SPECIFICATION", True) & "\s*)"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                If mcKeyword.Success Then
                    strTitleKeyword = mcKeyword.Value
                    strBuf2 = Regex.Replace(String.Concat("", strBuf2), strKeyword, "")
                End If

            End If

            ' If a figure-info-only specification keyword appears before the dedicated header, a
            ' delimiter is also inserted there, so that earlier text forms its own specification
            ' part.
            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("SPECIFICATION", "DOC_SPECIFICATION") & ")"
            mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
            If mcKeyword.Success Then
                docno = mcKeyword.Index
                strBuf = mcKeyword.Value
                strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern(DOC_KEY_SPECIFICATION_ONLY_FIGINFO) & ")"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                If mcKeyword.Success AndAlso mcKeyword.Index < docno Then

                    clsPatStory_DocCommon.InsertDelimiter("SPECIFICATION", , mcKeyword.Value, , , strBuf2, blnSpecificationDocInserted,
                    "DOC_SPECIFICATION")

                End If
                clsPatStory_DocCommon.InsertDelimiter("SPECIFICATION", , strBuf, , , strBuf2, m_blnExistSpecificationDoc)
            Else
                ' In the fallback, a later keyword from the without-figure-info set also gets a
                ' delimiter. The first specification keyword then gets one as well.
                strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("SPECIFICATION") & ")"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                If mcKeyword.Success Then
                    docno = mcKeyword.Index
                    strBuf = mcKeyword.Value
                    strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern(DOC_KEY_SPECIFICATION_WITHOUT_FIGINFO) & ")"
                    mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                    If mcKeyword.Success AndAlso mcKeyword.Index > docno Then

                        clsPatStory_DocCommon.InsertDelimiter("SPECIFICATION", , mcKeyword.Value, , , strBuf2, blnSpecificationDocInserted,
                        "DOC_SPECIFICATION")

                    End If
                    clsPatStory_DocCommon.InsertDelimiter("SPECIFICATION", , strBuf, , , strBuf2, blnSpecificationDocInserted,
                        "DOC_SPECIFICATION")

                End If
            End If

            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("SUMMARY", "DOC_SUMMARY") & ")"
            mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
            If mcKeyword.Success Then
                clsPatStory_DocCommon.InsertDelimiter("SUMMARY", , mcKeyword.Value, , , strBuf2, m_blnExistSummaryDoc)
            Else
                strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("SUMMARY") & ")"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                If mcKeyword.Success Then
                    clsPatStory_DocCommon.InsertDelimiter("SUMMARY", , mcKeyword.Value, , , strBuf2, blnSpecificationDocInserted,
                    "DOC_SUMMARY")

                End If
            End If

            strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern("FIGURE", "DOC_FIGURE") & ")"
            mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
            If mcKeyword.Success Then
                clsPatStory_DocCommon.InsertDelimiter("FIGURE", , mcKeyword.Value, , , strBuf2, m_blnExistFigureDoc)
            Else
                ' Without a figure header, the first 【図n…】 or 【第n…図】 heading that is followed
                ' through tags or whitespace by an <img gets a synthesized 【図面】 line. Replace with
                ' count 1 touches only that occurrence.
                mcKeyword = Regex.Match(String.Concat("", strBuf2), "【(図\d+[^】]*|第\d+[^】図]*図)】(<[^>]*>|\s)*?<img", RegexOptions.IgnoreCase)
                If mcKeyword.Success Then
                    strBuf = mcKeyword.Value
                    strFig = "【図面】"
                    strBuf2 = Replace(strBuf2, strBuf, strFig & vbLf & strBuf, 1, 1)
                    clsPatStory_DocCommon.InsertDelimiter("FIGURE", , strFig, , , strBuf2, m_blnExistFigureDoc)
                End If
            End If

            ' blnFirst starts True and is ANDed with each processed part's IS_TOKKYO value, then
            ' passed to PatentDocID.
            blnFirst = True
            ' Only pieces that begin with the docID/item-number marker are parts. Text before the
            ' first delimiter has no such header and is skipped.
            arrText = Split(strBuf2, "＃＃＠DOCITEMDELIMITER＠＆＆")
            For i = 0 To arrText.Length - 1
                strBuf2 = arrText(i)
                strKeyword = "^(.+)＠＠＃ITEMIDDELIMITER＃％％.*?％％＆ITEMNODELIMITER＃＠＠"
                mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)

                If mcKeyword.Success Then
                    strDocID = mcKeyword.Groups(1).Value

                    strBuf2 = Regex.Replace(String.Concat("", strBuf2), strKeyword, "")

                    ' The title is the first line up to the title marker plus the whitespace after
                    ' it. "." does not cross a line break, so a title must sit on that first line.
                    strTitleDocID = Regex.Match(String.Concat("", strBuf2), "^.*" & Regex.Escape("＆＆％DOCTITLEDELIMITER＆＃＃") & "\s*").Value
                    If strTitleDocID = "" Then
                        strBuf1 = ""
                    Else
                        strBuf1 = Replace(strTitleDocID, "＆＆％DOCTITLEDELIMITER＆＃＃", "")
                        strBuf2 = Replace(strBuf2, strTitleDocID, "")
                    End If

                    ' Everything from the first 【手続補正n】 or 【誤訳訂正n】 heading to the end of the part
                    ' is dropped.
                    strBuf2 = Regex.Replace(String.Concat("", strBuf2), "【(手続補正|誤訳訂正)\d+】[\s\S]*$", "")
                    If strDocID = "DOC_SPECIFICATION" Then
                        If Not strTitleKeyword = "" AndAlso Not blnChecked Then
                            strBuf1 = strTitleKeyword
                        End If
                    End If

                    ' The trimmed original title is kept so that, in application mode, exactly
                    ' that text can be swapped for the registered title keyword.
                    strFigCheck = clsUtil.TrimMultiLine(strBuf1)
                    blnApp = True

                    ' IS_TOKKYO comes from the DOC_ID keyword row mapped to this part. A missing
                    ' row or a blank value leaves blnApp True.
                    rowMatch = (From row As DataRow In m_dtDocKeyword.Rows
                                Where String.Concat("", row("ID")) = "DOC_ID" AndAlso _
                                    strDocID = (clsPatStory_Common_BL.GetDocIDByDocTitleID(String.Concat("", row("KEYWORD"))))).FirstOrDefault
                    If Not rowMatch Is Nothing Then
                        strParam = "" & rowMatch("IS_TOKKYO")
                        If Not strParam = "" Then
                            blnApp = clsUtil.ConvStrToBln(strParam)
                        End If
                    End If

                    blnFirst = blnFirst AndAlso blnApp

                    If m_blnLoadAsApplication AndAlso Not clsUtil.TrimMultiLine(strBuf2) = "" Then
                        '出願モードの場合、書類名がないなら、書類文字列を【書類名】として挿入。
                        'strBuf1どうしで「書類名」があるかをチェックしてしまうと、明細書内で書類名が２つ以上出力されることがある。
                        If Not strDocID = "DOC_SPECIFICATION" OrElse Not blnChecked Then

                            If Not Regex.IsMatch(String.Concat("", strBuf1), "^\s*【書類名】") Then
                                ' With no m_dtc, no warning is raised, but the title is still
                                ' replaced below.
                                If Not m_dtc Is Nothing Then
                                    strBuf = "出願時の文書名が見つかりません。"
                                    If Not strDocID = "DOC_FIGURE" Then
                                        strBuf &= vbCrLf & "（文書名は自動的に挿入されます。）"
                                    End If
                                    m_dtc.AddWarn(clsPatStory_Common_BL.GetDocIDByDocTitleID(strDocID), "", "文書名", clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Format, _
                                                            clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                                                            clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, strBuf)
                                End If

                                ' The DOC_TITLE keyword for this part replaces the title. An empty
                                ' title becomes that keyword plus LF, and otherwise only the
                                ' trimmed title text inside strBuf1 is replaced.
                                rowMatch = (From row As DataRow In m_dtDocKeyword.Rows
                                            Where String.Concat("", row("ID")) = "DOC_TITLE" AndAlso _
                                                strDocID = (clsPatStory_Common_BL.GetDocIDByDocTitleID(String.Concat("", row("KEYWORD"))))).FirstOrDefault

                                If Not rowMatch Is Nothing Then
                                    strBuf = "" & rowMatch("KEYWORD")
                                    If strBuf1 = "" Then
                                        strBuf1 = strBuf & vbLf
                                    Else
                                        strBuf1 = Replace(strBuf1, strFigCheck, "" & rowMatch("KEYWORD"))
                                    End If
                                End If
                            End If

                        End If
                    End If

                    ' Claims get their own interval-newline handling. For every part except the
                    ' application, spaces or tabs before a heading are removed.
                    strBuf2 = clsPatStory_Common_BL.RemoveIntervalNewLine(strBuf2, strDocID = "DOC_CLAIM")
                    If Not strDocID = "DOC_APPLICATION" Then
                        strBuf2 = Regex.Replace(String.Concat("", strBuf2), "[ 　\t]+【", "【")
                    End If

                    strBuf1 = clsUtil.TrimMultiLine(strBuf1)


                    ' A non-empty title always ends in one LF, so strBuf1 & strBuf2 puts the body
                    ' on the next line.
                    If Not strBuf1 = "" Then strBuf1 &= vbLf

                    ' blnGetDataOnly is True when this document's text is already set. Exit For
                    ' then stops this part and every later one, including blnFirst updates and
                    ' warnings. Specification parts never stop the loop.
                    Select Case strDocID
                        Case "DOC_APPLICATION"
                            blnGetDataOnly = (Not m_strApplicationText = "")
                        Case "DOC_SPECIFICATION"
                            blnGetDataOnly = False
                            blnChecked = True
                        Case "DOC_CLAIM"
                            blnGetDataOnly = (Not m_strClaimText = "")
                        Case "DOC_SUMMARY"
                            blnGetDataOnly = (Not m_strSummaryText = "")
                        Case "DOC_FIGURE"
                            blnGetDataOnly = (Not m_strFigureText = "")
                        Case Else
                            blnGetDataOnly = False

                    End Select

                    If blnGetDataOnly Then
                        '出願時点の書類を読み込んでいる場合で、かつ明細書を読み込んでいない場合。
                        Exit For
                    End If

                    ' m_dtDocItem maps the part's ID to a database DOC_ID. Without a match, the
                    ' part is neither stored nor checked.
                    rowKeyword = m_dtDocItem.Select("ID " & clsUtil.ConvSQLChar_WhereEqual(strDocID))
                    If rowKeyword.Length > 0 Then
                        strDatabaseDocID = CStr(rowKeyword(0)("DOC_ID"))

                        ' The first query lists this document's own keywords, plus TITLE for the
                        ' application and 【請求項… keywords for the specification when claim numbers
                        ' are ignored. The second query, with the extra True argument in its
                        ' DOC_ID condition, excludes every listed keyword, so a shared keyword
                        ' never counts as foreign.
                        strBuf = "DOC_ID " & clsUtil.ConvSQLChar_WhereEqual(strDatabaseDocID)
                        If strDatabaseDocID = "APPLICATION" Then
                            strBuf &= " OR ID " & clsUtil.ConvSQLChar_WhereEqual("TITLE")
                        ElseIf strDatabaseDocID = "SPECIFICATION" Then
                            If m_blnIgnoreClaimNoForHeader Then
                                strBuf &= " OR KEYWORD LIKE '【請求項%'"
                            End If
                        End If
                        rowKeyword = m_dtDocKeyword.Select(strBuf)

                        strPattern = " NOT IN ("
                        For kwno = 0 To rowKeyword.Length - 1
                            If (kwno > 0) Then strPattern &= ","
                            strPattern &= clsUtil.ConvSQLChar("" & rowKeyword(kwno)("KEYWORD"))
                        Next kwno
                        strPattern &= ")"

                        rowKeyword = m_dtDocKeyword.Select("DOC_ID " & clsUtil.ConvSQLChar_WhereEqual(strDatabaseDocID, True) & " AND KEYWORD" & strPattern)

                        strKeyword = "(" & clsPatStory_DocCommon.GetKeyWordPattern(rowKeyword) & ")"
                        mcKeyword = Regex.Match(String.Concat("", strBuf2), strKeyword)
                        ' At the first foreign keyword, the body is cut off and the rest of the
                        ' part is discarded, with a warning naming that keyword.
                        If mcKeyword.Success Then
                            strBuf2 = Strings.Left(strBuf2, mcKeyword.Index)

                            If Not m_dtc Is Nothing Then
                                m_dtc.AddWarn(strDatabaseDocID, "", mcKeyword.Value, _
                                     clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Format, _
                                     clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                                     clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, _
                                     clsUtil.GetStringFormat("{0}は他の書類の項目のため、この項目以降の文章は無視されます。", mcKeyword.Value))
                            End If
                        End If

                        ' Only headings from the long-vowel list that occur in this part are
                        ' rewritten and warned about, once per distinct heading.
                        For Each strFig In lstFig
                            If InStr(strBuf2, strFig) > 0 Then
                                strFig1 = clsPatStory_DocCommon.PrepareImageNoHyphen(strFig)
                                strBuf2 = Replace(strBuf2, strFig, strFig1)
                                If Not m_dtc Is Nothing Then
                                    m_dtc.AddWarn(strDatabaseDocID, "", strFig, _
                                         clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Format, _
                                         clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                                         clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, _
                                         clsUtil.GetStringFormat("{0}の枝番に、長音記号「ー」が含まれています。" & vbCrLf & "（自動的にハイフン「－」に変更されます。）", strFig))
                                End If
                            End If
                        Next

                        ' If DUMMY_APP_ITEM occurs, everything up to and including it is dropped.
                        ' InStr is 1-based, so Mid starts just after the marker, e.g. "X" & marker
                        ' & "Y" gives "Y".
                        strBuf3 = strBuf1 & strBuf2
                        j2 = InStr(strBuf3, DUMMY_APP_ITEM)
                        If j2 > 0 Then
                            strBuf3 = Mid(strBuf3, j2 + Len(DUMMY_APP_ITEM))
                        End If

                        Select Case strDocID
                            Case "DOC_APPLICATION"
                                m_strApplicationText = strBuf3

                            ' Each new specification part is placed before the text stored so far,
                            ' with an LF between. Parts A then B yield "B" & vbLf & "A".
                            Case "DOC_SPECIFICATION"
                                If Not m_strSpecificationText = "" Then
                                    m_strSpecificationText = vbLf & m_strSpecificationText
                                End If
                                m_strSpecificationText = strBuf3 & m_strSpecificationText
                                SaveTableEtcImage("SPECIFICATION", strBuf2)

                            Case "DOC_CLAIM"
                                m_strClaimText = strBuf3
                                SaveTableEtcImage("CLAIM", strBuf2)
                            Case "DOC_SUMMARY"
                                m_strSummaryText = strBuf3
                                SaveTableEtcImage("SUMMARY", strBuf2)
                            Case "DOC_FIGURE"
                                ' Only the figure title is kept in m_strFigureText. The figure
                                ' check runs only when m_lstDocImg is empty (Exists with an
                                ' always-True predicate is True for any entry), and uses the body
                                ' with the title removed.
                                m_strFigureText = strBuf1
                                If m_blnCheckFigImgID Then
                                    '現在リンク切れで管理していない。
                                    If Not m_lstDocImg.Exists(Function(a) True) Then


                                        strBuf = Regex.Replace(String.Concat("", strBuf3), "^\s*" & Regex.Escape(strBuf1), "")

                                        checkFig = New clsPatStory_DocCommon.FigureDocCheckForN(strBuf, m_blnReqImages)
                                        If checkFig.ExistFigure Then
                                            ' m_fdc is only replaced when the check finds a
                                            ' figure, so an earlier value survives otherwise.
                                            m_fdc = checkFig
                                        End If
                                    End If
                                End If

                        End Select

                        ' Img tags are removed before the available-item check, which is skipped
                        ' for figure documents.
                        strBuf2 = Regex.Replace(String.Concat("", strBuf2), "<img[^>]*>", "", RegexOptions.IgnoreCase)

                        If Not strDatabaseDocID = "FIGURE" Then
                            clsPatStory_DocCommon.CheckAvailableItems(strDatabaseDocID, strDocID, , strBuf2)
                        End If
                    End If

                    lstGetDataFromText.Add(New KeyValuePair(Of String, String)(strDocID, strBuf2))
                End If

            Next i

            ' The document number is only resolved when the DOCUMENT_NO keyword matched. blnFirst
            ' reflects only parts processed before any Exit For.
            If Not strDocNo = "" Then


                objPatentDocID = New clsPatStory_Common_BL.PatentDocID(strDocNo, blnFirst)
                m_strDocumentNo = objPatentDocID.DocumentNo
            End If

            ' Specification text that has no 【】 heading once figure headings are removed counts as
            ' empty, e.g. text with only "【図1】".
            strText1 = Regex.Replace(String.Concat("", m_strSpecificationText), "【図\d[^】]*】", "")
            If Not Regex.IsMatch(String.Concat("", strText1), "【.+】") Then
                m_strSpecificationText = ""
            End If

            ' Every image registered under the SPECIFICATION document ID is passed to
            ' SaveFigureTempImage, whatever parts were found.
            lstPSDocImage = m_lstDocImg.FindAll(Function(o) o.DocID = "SPECIFICATION")
            For Each objImage In lstPSDocImage
                Call SaveFigureTempImage(objImage)
            Next

            ' If no specification body survived, the header cut earlier becomes the specification
            ' text.
            If m_strSpecificationText = "" AndAlso Not strTitleKeyword = "" Then
                m_strSpecificationText = strTitleKeyword
            End If
        End If

        ' Word comment and text box warnings are raised even when the per-document split was not
        ' requested, but only when m_dtc is set.
        If Not m_dtc Is Nothing Then
            If m_blnExistWordComment Then
                m_dtc.AddWarn("", "", "（文書内）", _
                                    clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Format, _
                                    clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                                    clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, "読込文書内にWordのコメントが存在します。" & vbCrLf & "（コメントは読込時に削除されます。）")
            End If
            If m_blnExistWordTextBox Then
                m_dtc.AddWarn("", "", "（文書内）", _
                                    clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Format, _
                                    clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                                    clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, _
                                    "読込文書内にテキストを含むWord図形が存在します。" & vbCrLf & "（テキスト情報は読込時に削除されます。）")
            End If
        End If
    End Sub

End Class

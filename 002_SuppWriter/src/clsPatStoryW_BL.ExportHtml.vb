' Exports the Word document shown in a window to simplified Shift_JIS HTML, with its pictures
' written as files to a "<name>.files" folder beside the output. The content is copied through the
' clipboard into a temporary work document, and each picture or OLE inline shape gets a numbered
' plain-text marker placed just before it. The work document is then saved as docx and unzipped,
' and the relationship table and document.xml are used to find the image part that follows each
' marker and copy it out. Word's filtered HTML output is then rewritten with regular expressions:
' markers become img tags, and p, span, font and div markup is flattened into br lines. Three
' dictionaries keyed by marker index carry data between the stages: xSHpos holds the shapes,
' xFlipMode the rotations and xImageTags the extracted file names. Oversized images can be shrunk
' at the end.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Drawing

Partial Public Class clsPatStoryW_BL


    Public Shared Sub ExportHtml(ByVal oWin As Microsoft.Office.Interop.Word.Window, ByVal blnRemoveBlankLine As Boolean)

        ' Wraps the Word window's handle so the message boxes and the wait form below are owned by
        ' the user's Word window.
        Dim hWin As New WordWindow(WordHanleUtility.GetHandleByWordWindow(oWin))

        ' When IsNotAutoCompressPictures returns False, the user is warned that images may come
        ' out reduced, and Cancel ends the export before anything is written.
        If IsNotAutoCompressPictures(oWin, False) = False Then
            If clsPatStory_Msg.ShowMsg(hWin, clsPatStory_Msg.MSG_TYPE.WQUERY, "確認", "この文書ではイメージの圧縮設定がなされているため、画像データが縮小されて出力される可能性があります。" & vbCrLf & "続けますか？") = DialogResult.Cancel Then
                Return
            End If
        End If

        Dim oDoc As Microsoft.Office.Interop.Word.Document = oWin.Document

        Dim strOutputFile As String = ""
        Dim strImgDir As String

        Using xfrmExport As New SaveFileDialog

            xfrmExport.Filter = "HTMLファイル(*.html,*.htm)|*.html;*.htm"
            xfrmExport.FilterIndex = 1

            ' The dialog is preset from the source document's folder and its name with an .html
            ' extension, so "report.docx" suggests "report.html".
            clsUtil.SetFileDlg_FileInfo(IO.Path.Combine(oDoc.Path, IO.Path.GetFileNameWithoutExtension(oDoc.Name) & ".html"), xfrmExport, True)

            If xfrmExport.ShowDialog = DialogResult.Cancel Then

                Return

            Else

                strOutputFile = xfrmExport.FileName

            End If

        End Using

        Dim xfrmWait As New frmWait(hWin)

        xfrmWait.ShowMsg("処理中．．．", False)
        xfrmWait.Update()

        Dim xApp As Microsoft.Office.Interop.Word.Application = oWin.Application

        Try

            Using xTempFolder As New clsUtil.TempFolder

                ' xSHpos maps a marker index to a picture or linked picture shape in the work
                ' document; OLE shapes get an index but are not stored here.
                Dim xSHpos As New Dictionary(Of Integer, Microsoft.Office.Interop.Word.InlineShape)

                ' xImageTags maps a marker index to the file name written into the image folder;
                ' only indexes whose image part was found and copied get an entry.
                Dim xImageTags As New Dictionary(Of Integer, String)

                Dim xFlipMode As New Dictionary(Of Integer, System.Drawing.RotateFlipType)

                ' For an output of C:\out\report.html the image folder is C:\out\report.files, and
                ' img tags refer to it relatively as "report.files/...".
                Dim strImgDirName As String = System.IO.Path.GetFileNameWithoutExtension(strOutputFile)
                strImgDirName = strImgDirName & ".files"

                strImgDir = IO.Path.Combine(IO.Path.GetDirectoryName(strOutputFile), strImgDirName)

                Dim FileWorkCopy As String = IO.Path.Combine(xTempFolder.CurrentPath, "WorkForExHtml.docx")
                ' All later deletions, marker insertions and saves act on this work copy rather
                ' than on oDoc.
                Dim doc As Microsoft.Office.Interop.Word.Document = GetWorkDocForHtml(xApp, FileWorkCopy)
                Try
                Dim win As Microsoft.Office.Interop.Word.Window = doc.ActiveWindow
                ' Both work documents and the user's window are set to print layout.
                win.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView

                ' The user's own selection is used for the copy, so its range is saved first and
                ' reselected after the paste to give the cursor back.
                Dim ssWork As Microsoft.Office.Interop.Word.Selection = oWin.Selection

                ' 選択開始位置を記憶
                Dim wTargetRng As Microsoft.Office.Interop.Word.Range = ssWork.Range

                ' 全選択
                ssWork.WholeStory()

                ' The whole story goes through the clipboard, and WaitForClipBoardCopy is called
                ' on both sides of Copy before Paste reads it into the work document.
                WaitForClipBoardCopy()
                ssWork.Copy()
                WaitForClipBoardCopy()

                Dim ss As Microsoft.Office.Interop.Word.Selection = win.Selection

                ss.Paste()

                ' 選択位置復元
                wTargetRng.Select()

                ' Turning off tracking keeps the frame deletions and marker insertions below from
                ' being recorded as revisions that AcceptAllRevisions would then act on.
                doc.TrackRevisions = False

                'Remove All Frames.
                Dim listFrame As New List(Of Microsoft.Office.Interop.Word.Frame)

                ' Frames are first gathered into a list and deleted afterwards, so the live Frames
                ' collection is not changed while it is being enumerated.
                For Each frames As Microsoft.Office.Interop.Word.Frame In doc.Frames

                    listFrame.Add(frames)

                Next

                For Each itemFrames In listFrame
                    itemFrames.Delete()
                Next

                ' Only embedded and linked pictures and OLE objects take part; the inner query
                ' turns the COM collection into objects so LINQ can filter it.
                Dim lstInlineShape = From shp As Microsoft.Office.Interop.Word.InlineShape In (From shp As Object In (doc.InlineShapes) Select shp) Where _
                    (shp.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapePicture) OrElse _
                (shp.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapeEmbeddedOLEObject) OrElse _
                (shp.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapeLinkedPicture) OrElse _
                (shp.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapeLinkedOLEObject)

                ' Numbering follows document order and includes OLE objects, so picture, OLE,
                ' picture gives markers 1, 2 and 3, while xSHpos holds only 1 and 3.
                Dim pnIndex As Integer = 1

                For Each shp As Microsoft.Office.Interop.Word.InlineShape In lstInlineShape

                    Select Case shp.Type

                        Case Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapePicture, _
                             Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapeLinkedPicture

                            xSHpos.Add(pnIndex, shp)

                    End Select

                    With shp.Range
                        ' 書式を反映しないテキストで挿入する
                        .Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                        ' Collapsing to the start puts the marker text directly before the shape,
                        ' where both the docx XML and the HTML can find it just ahead of that
                        ' image.
                        .Text = clsUtil.GetStringFormat("@@@IMG_NO_FMT@@{0}@@IMG_NO_FMT@@@", pnIndex.ToString)
                    End With
                    pnIndex += 1
                Next

                doc.AcceptAllRevisions()

                If (doc.Comments.Count > 0) Then
                    doc.DeleteAllComments()
                End If

                ' A second work document is given to NeedPicRotation for each picture, and only
                ' results other than RotateNoneFlipNone are kept in xFlipMode.
                Using xTempFolderForRotate As New clsUtil.TempFolder

                    Dim pd As String = IO.Path.Combine(xTempFolderForRotate.CurrentPath, "WorkForExHtml.docx")
                    Dim docWork As Microsoft.Office.Interop.Word.Document = GetWorkDocForHtml(xApp, pd)
                    Dim win2 As Microsoft.Office.Interop.Word.Window = docWork.ActiveWindow

                    Dim ssWork2 = New WordWindow(WordHanleUtility.GetHandleByWordWindow(win2))

                    Dim xWait As New frmWait(ssWork2)

                    xWait.ShowMsg("処理中．．．", False)
                    xWait.Update()

                    Try

                        For Each IdjustPicKey In xSHpos.Keys

                            Dim img As Microsoft.Office.Interop.Word.InlineShape = xSHpos(IdjustPicKey)
                            Dim RotateFlip = NeedPicRotation(img, docWork)
                            If RotateFlip <> System.Drawing.RotateFlipType.RotateNoneFlipNone Then
                                xFlipMode.Add(IdjustPicKey, RotateFlip)
                            End If

                        Next

                    Finally
                        xWait.Close()
                        ' The helper document is always closed unsaved, even if NeedPicRotation
                        ' throws.
                        If docWork IsNot Nothing Then
                            docWork.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                        End If
                    End Try

                End Using

                Using xTempFolder2 As New clsUtil.TempFolder

                    Dim WorkFolder As String = xTempFolder2.CurrentPath

                    'word/_rels/document.xml.rels 
                    Dim savedFileName As String = ""
                    Using xTempFile As New clsUtil.TempFile("", False)
                        Dim strTempFile As String = xTempFile.FileName
                        Using xTempFile2 As New clsUtil.TempFile("", False)
                            savedFileName = xTempFile2.FileName
                            ' A docx is a zip archive, so this saved copy is extracted below to
                            ' reach word/document.xml and word/_rels/document.xml.rels.
                            doc.SaveAs(savedFileName, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocument)
                            doc.SaveAs(strTempFile, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocument)

                            clsUtil.CreateDir(strImgDir)
                            System.IO.Compression.ZipFile.ExtractToDirectory(savedFileName, WorkFolder)
                        End Using

                        Dim ds As New DataSet
                        ' DataSet.ReadXml infers a "Relationship" table from the rels file, with
                        ' Id, Type and Target columns for each relationship.
                        ds.ReadXml(IO.Path.Combine(WorkFolder, "word\_rels\document.xml.rels"))

                        Dim relTable As DataTable = ds.Tables.Item("Relationship")

                        ' The Like pattern keeps only relationships whose Type ends in "/image".
                        Dim ary = relTable.Rows.Cast(Of DataRow)().Where(Function(x) x.Item("Type") Like "*/image").ToArray()

                        Dim hIds As New Dictionary(Of String, String)

                        For Each dr As DataRow In ary
                            Dim key As String = "" & dr("Id")
                            If hIds.ContainsKey(key) = False Then
                                ' Targets are relative to the word folder, so Id rId5 with Target
                                ' "media/image1.png" maps to "word\media\image1.png"; the first
                                ' row for an Id wins.
                                Dim path As String = IO.Path.Combine("word", Replace("" & dr("Target"), "/", "\"))
                                hIds.Add(key, path)
                            End If
                        Next

                        Dim strDocXml As String = Nothing
                        Using sr As New System.IO.StreamReader(IO.Path.Combine(WorkFolder, "word\document.xml"))
                            strDocXml = sr.ReadToEnd()
                        End Using
                        ' The opening tags of VML v:imagedata and DrawingML a:blip are reduced to
                        ' their attributes between full-width delimiter strings, so they survive
                        ' the tag stripping that follows.
                        strDocXml = Regex.Replace("" & strDocXml, "<v:imagedata\s+([^>]+)>", "＃＄％＆＃＄％＆$1＆＃％＄＆＃％＄", RegexOptions.IgnoreCase)
                        strDocXml = Regex.Replace("" & strDocXml, "<a:blip\s+([^>]+)>", "＃＄％＆＃＄％＆$1＆＃％＄＆＃％＄", RegexOptions.IgnoreCase)
                        ' The pattern at 217 allows only whitespace between a marker and the next
                        ' delimited image, so field instruction text, whatever TAG_PTN matches and
                        ' the line breaks are removed to bring the two together.
                        strDocXml = Regex.Replace("" & strDocXml, "<w:instrText(\s+([^>]+))?>[\s\S]*?</w:instrText>", "")
                        strDocXml = Regex.Replace("" & strDocXml, TAG_PTN, "", RegexOptions.IgnoreCase)
                        strDocXml = Replace(strDocXml, vbLf, "")
                        strDocXml = Replace(strDocXml, vbCr, "")

                        ' Group 1 is the index and group 2 the delimited attributes;
                        ' "@@@IMG_NO_FMT@@4@@IMG_NO_FMT@@@＃＄％＆＃＄％＆r:embed="rId7"…" gives index 4
                        ' and key rId7.
                        Dim ptn As String = clsUtil.GetStringFormat("@@@IMG_NO_FMT@@{0}@@IMG_NO_FMT@@@", "(\d+)") & "\s*(＃＄％＆＃＄％＆.+?＆＃％＄＆＃％＄)"

                        Dim xRelList As MatchCollection = Regex.Matches("" & strDocXml, ptn)
                        For Each m As Match In xRelList

                            Dim strIdx = m.Groups(1).Value
                            Dim idx As Integer = 0
                            If Integer.TryParse(strIdx, idx) Then
                                ' Only the first image match for an index is used.
                                If xImageTags.ContainsKey(idx) Then
                                    Continue For
                                End If
                                Dim xValue = m.Groups(2).Value
                                ' DrawingML images name their part with r:embed; when that fails,
                                ' the r:id attribute used by VML imagedata is tried below.
                                Dim mm = Regex.Match("" & xValue, "r:embed=""([^""]+)""")
                                Dim b As Boolean = False
                                If mm.Success Then

                                    Dim embedKey As String = mm.Groups(1).Value
                                    If hIds.ContainsKey(embedKey) Then
                                        Dim path As String = IO.Path.Combine(WorkFolder, hIds(embedKey))
                                        If System.IO.File.Exists(path) Then

                                            ' The copy is named by marker index with the part's
                                            ' extension, so index 4 from word\media\image1.png
                                            ' becomes img_file_4.png in the image folder.
                                            Dim imgFileNO As String = "img_file_" & idx.ToString & IO.Path.GetExtension(path)
                                            Dim hImg As String = IO.Path.Combine(strImgDir, imgFileNO)

                                            ' SaveHtmlImageFile gets the flip table and the index,
                                            ' so any rotation found earlier for this picture can
                                            ' be applied when the file is written.
                                            SaveHtmlImageFile(xFlipMode, idx, path, hImg)

                                            xImageTags.Add(idx, imgFileNO)
                                            b = True

                                        End If

                                    End If

                                End If

                                If Not b Then
                                    Dim mm2 = Regex.Match("" & xValue, "r:id=""([^""]+)""")
                                    If mm2.Success Then

                                        Dim xid As String = mm2.Groups(1).Value
                                        If hIds.ContainsKey(xid) Then
                                            Dim path As String = IO.Path.Combine(WorkFolder, hIds(xid))
                                            If System.IO.File.Exists(path) Then

                                                Dim imgFileNO As String = "img_file_" & idx.ToString & IO.Path.GetExtension(path)
                                                Dim hImg As String = IO.Path.Combine(strImgDir, imgFileNO)

                                                SaveHtmlImageFile(xFlipMode, idx, path, hImg)

                                                xImageTags.Add(idx, imgFileNO)

                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        Next

                        ' Only pictures whose image was extracted are deleted, leaving their
                        ' markers alone; OLE objects and unresolved pictures stay, and Word writes
                        ' its own img tags for them.
                        For Each nIdx As Integer In xSHpos.Keys

                            If xImageTags.ContainsKey(nIdx) Then
                                Dim c As Microsoft.Office.Interop.Word.InlineShape = xSHpos(nIdx)
                                c.Delete()
                            End If

                        Next

                        ' Setting doc to Nothing after closing stops the Finally block at 412 from
                        ' closing it a second time.
                        doc.SaveAs(strOutputFile, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatFilteredHTML)

                        win = doc.ActiveWindow
                        win.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
                        doc.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                        doc = Nothing
                        oWin.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
                    End Using

                    Dim html As String = ""
                    ' The filtered HTML is read as Shift_JIS and written back in the same encoding
                    ' at the end.
                    Using sr As New System.IO.StreamReader(strOutputFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
                        html = sr.ReadToEnd()
                    End Using

                    html = Regex.Replace("" & html, "<style(\s+[^>]*)?>[\s\S]*?</style>", "", RegexOptions.IgnoreCase)

                    Dim oList As New List(Of KeyValuePair(Of String, String))

                    ' Inside each paragraph, line breaks after a tag are dropped and a line break
                    ' after text becomes a space, so "abc\r\ndef" becomes "abc def"; changed
                    ' paragraphs are collected and applied afterwards with Replace, which replaces
                    ' every identical paragraph.
                    For Each mTag As Match In Regex.Matches("" & html, "(?<TAG_START><p(\s+[^>]*)?>)(?<TAG_INNER>[\s\S]*?)(?<TAG_END></p>)", RegexOptions.IgnoreCase)

                        Dim replaceKey As String = mTag.Value
                        Dim tagMid As String = mTag.Groups("TAG_INNER").Value
                        Dim tagMid2 As String = Regex.Replace("" & tagMid, "(<[^>]+>)[\r\n]+", "$1", RegexOptions.IgnoreCase)
                        If Regex.IsMatch("" & tagMid2, "(?<BEFORE_CHAR>[^>])\r\n") Then
                            tagMid2 = Regex.Replace("" & tagMid2, "(?<BEFORE_CHAR>[^>])\r\n", "${BEFORE_CHAR} ")
                        End If
                        If tagMid2 = tagMid Then
                            Continue For
                        End If

                        Dim tagStart As String = mTag.Groups("TAG_START").Value
                        Dim tagEnd As String = mTag.Groups("TAG_END").Value

                        oList.Add(New KeyValuePair(Of String, String)(replaceKey, tagStart & tagMid2 & tagEnd))

                    Next

                    For Each kvp As KeyValuePair(Of String, String) In oList
                        html = Replace(html, kvp.Key, kvp.Value)
                    Next

                    If blnRemoveBlankLine Then
                        ' First, runs of <br> separated only by spaces or &nbsp; collapse to one.
                        ' Then paragraphs holding nothing but spans, breaks, or spaces are
                        ' removed.
                        html = Regex.Replace("" & html, "(<br(\s+[^>]*)?/?>)((&nbsp;|\s)*<br(\s+[^>]*)?/?>)+", "$1", RegexOptions.IgnoreCase)
                        html = Regex.Replace("" & html, "\s*<p(\s+[^>]*)?>(</?span(\s+[^>]*)?>|<br(\s+[^>]*)?/?>|&nbsp;|\s)*</p>", "", RegexOptions.IgnoreCase)
                    End If

                    ' 書式を反映しないテキストでマーキングした箇所を検索する
                    Dim strMarkerText As String = clsUtil.GetStringFormat("@@@IMG_NO_FMT@@{0}@@IMG_NO_FMT@@@", vbLf)

                    Dim astrMarkerParts As String() = Split(strMarkerText, vbLf)

                    ' GetTextPtnInTag is given each marker part together with an optional-tags
                    ' pattern, and tags may also sit around the digits, so a marker can still be
                    ' found when Word's HTML has wrapped pieces of it in span or font tags.
                    Dim sptag As String = GetTextPtnInTag(astrMarkerParts(0), "(<[^>]+>)*") & "(<[^>]+>)*(?<MARK_IDX>\d+)(<[^>]+>)*" & GetTextPtnInTag(astrMarkerParts(1), "(<[^>]+>)*")
                    Dim xDict As New Dictionary(Of String, Integer)


                    ' Keys are the exact matched marker text, markup included, so each one can be
                    ' replaced literally below.
                    For Each m As Match In Regex.Matches("" & html, sptag)

                        Dim key As String = m.Value
                        Dim strMarkIdx As String = m.Groups("MARK_IDX").Value
                        Dim idx As Integer = 0
                        If Integer.TryParse(strMarkIdx, idx) Then
                            xDict.Add(key, idx)
                        End If

                    Next

                    '不要 画像表示ユニットを削除する
                    For Each str As String In xDict.Keys

                        Dim blnRemoveMarker As Boolean = True
                        Dim idx As Integer = xDict(str)
                        If xImageTags.ContainsKey(idx) Then
                            Dim f = xImageTags(idx)

                            Dim strMarkerPtn = Regex.Escape(str)

                            ' Markers without a shape in xSHpos belong to OLE objects that Word
                            ' rendered itself, so the search also takes the next img tag after the
                            ' marker and removes Word's image file for it.
                            Dim needSearch As Boolean = (xSHpos.ContainsKey(idx) = False)
                            If needSearch Then

                                strMarkerPtn = strMarkerPtn & "(\s|<[^>]+>)*?(?<OLD_TAG><img\s[^>]+>)"

                            End If
                            Dim m As Match = Regex.Match("" & html, strMarkerPtn)
                            If m.Success Then

                                Dim strMatched As String = m.Value
                                If needSearch Then
                                    Dim oldImgTag As String = m.Groups("OLD_TAG").Value
                                    Dim ptnSrcCap As String = "src=[""']?(?<OLD_SRC>[^\s""']+)[""']?"
                                    Dim mSrc As Match = Regex.Match("" & oldImgTag, ptnSrcCap)
                                    If mSrc.Success Then
                                        Dim oldSrc As String = mSrc.Groups("OLD_SRC").Value
                                        ' Word's src is relative, such as
                                        ' "report.files/image003.png"; the folder prefix is
                                        ' stripped and the rest is joined to strImgDir to find the
                                        ' file to delete.
                                        oldSrc = System.IO.Path.Combine(strImgDir, Regex.Replace("" & oldSrc, "^" & Regex.Escape(strImgDirName & "/"), ""))
                                        clsUtil.DeleteFile(oldSrc, False)
                                    End If

                                End If

                                Dim v As String = strImgDirName & "/" & f
                                ' Marker 2 becomes <img src="report.files/img_file_2.png">, and
                                ' Replace swaps every occurrence of the matched text.
                                Dim y As String = "<img src=" & """" & v & """" & ">"
                                html = Replace(html, strMatched, y)
                                blnRemoveMarker = False
                            End If
                        End If
                        ' A marker whose image could not be extracted is simply removed from the
                        ' HTML.
                        If blnRemoveMarker Then
                            html = Replace(html, str, "")
                        End If
                    Next

                    ' Flattening: font, div and span tags and p end tags are removed, each p start
                    ' becomes "<br>" and a new line, br tags right after body are dropped, line
                    ' breaks become CRLF, and spaces before br go; "<p
                    ' class=x><span>abc</span></p>" ends up as "<br>\r\nabc".
                    html = Regex.Replace("" & html, "</?font(\s+[^>]*)?>", "", RegexOptions.IgnoreCase)
                    html = Regex.Replace("" & html, "</?div(\s+[^>]*)?>", "", RegexOptions.IgnoreCase)
                    html = Regex.Replace("" & html, "</?span(\s+[^>]*)?>", "", RegexOptions.IgnoreCase)
                    html = Regex.Replace("" & html, "</p>", "", RegexOptions.IgnoreCase)
                    html = Regex.Replace("" & html, "\s*<p(\s+[^>]*)?>", "<br>" & vbCrLf, RegexOptions.IgnoreCase)
                    html = Regex.Replace("" & html, "(<body(\s+[^>]*)?>)(\s*<br>)+", "$1", RegexOptions.IgnoreCase)
                    html = Regex.Replace("" & html, "[\r\n]+", vbCrLf)
                    html = Regex.Replace("" & html, "(&nbsp;|\s)+<br>", "<br>", RegexOptions.IgnoreCase)

                    Using sw As New System.IO.StreamWriter(strOutputFile, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
                        sw.Write(html)
                    End Using

                End Using
                Finally
                    ' The work document is closed unsaved on every path where the HTML save was
                    ' not reached.
                    If doc IsNot Nothing Then
                        doc.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                    End If
                End Try

                ' An image folder left empty is removed, and any failure to delete it is ignored.
                If System.IO.Directory.EnumerateFileSystemEntries(strImgDir).Count() = 0 Then
                    Try
                        System.IO.Directory.Delete(strImgDir, True)
                    Catch ex As Exception

                    End Try
                Else

                    Dim fileNeedImgTuning As New List(Of String)

                    ' Only top-level files are checked, and a file that cannot be loaded as a
                    ' Bitmap is skipped by the empty Catch.
                    For Each f As String In clsUtil.GetFilesInDir(strImgDir, "*.*", System.IO.SearchOption.TopDirectoryOnly).Where(Function(x) True).Distinct()

                        Try
                            Using img1 As New Bitmap(f)

                                Dim sz = img1.Size
                                ' A file needs shrinking when either its width or its height is
                                ' over the common maximum; the message calls this the 400 dpi
                                ' equivalent.
                                If sz.Width > clsPatStory_Common_BL.IMAGE_MAX_WIDTH OrElse sz.Height > clsPatStory_Common_BL.IMAGE_MAX_HEIGHT Then
                                    fileNeedImgTuning.Add(f)
                                End If

                            End Using
                        Catch ex As Exception

                        End Try

                    Next

                    If fileNeedImgTuning.Count > 0 Then
                        ' Cancel here returns after the HTML and images are already written, so
                        ' the completion message is skipped while the Finally block still closes
                        ' the wait form.
                        If clsPatStory_Msg.ShowMsg(hWin, clsPatStory_Msg.MSG_TYPE.WQUERY, "確認", "サイズが400dpi換算を超える画像ファイルがあります。" & vbCrLf & "サイズ調整を行いますか？") = DialogResult.Cancel Then
                            Return
                        End If

                        Using xTempFolderForImgAdjust As New clsUtil.TempFolder

                            Dim strImgTempFolder As String = xTempFolderForImgAdjust.CurrentPath

                            For Each filePathImg In fileNeedImgTuning

                                Dim extName As String = LCase(IO.Path.GetExtension(filePathImg))
                                Dim fn As String = IO.Path.GetFileName(filePathImg)
                                Dim fp As String = IO.Path.Combine(strImgTempFolder, fn)
                                ' The Bitmap is loaded from a temporary copy, because GDI+ keeps
                                ' the file it loads from locked, and the original path is
                                ' overwritten below.
                                System.IO.File.Copy(filePathImg, fp, True)
                                Using imgw As New Bitmap(fp)
                                    Using img2 = clsPatStory_Common_BL.ShrinkImage(imgw, clsPatStory_Common_BL.IMAGE_MAX_WIDTH, clsPatStory_Common_BL.IMAGE_MAX_HEIGHT)
                                        Select Case extName
                                            ' JPEGs are shrunk and turned to grayscale with the
                                            ' default level and 400 by 400, and the stream is
                                            ' written over the original file, which
                                            ' FileMode.Create truncates first.
                                            Case ".jpg", ".jpeg"
                                                'グレースケール変換（JPEG系）
                                                Using msTemp = clsPatStory_Common_BL.ConvImageToGrayScale(img2, clsPatStory_Common_BL.IMAGE_DEFAULT_LEVEL_GRAYSCALE, 400, 400)
                                                    Using fs As New IO.FileStream(filePathImg, IO.FileMode.Create)
                                                        msTemp.WriteTo(fs)
                                                    End Using
                                                End Using
                                            Case Else
                                                ' The 1bpp check is made on the loaded original, not
                                                ' on the shrunk image, and such images are converted
                                                ' back to 1bpp with 0.6 and stored as PNG data under
                                                ' their own file name.
                                                If imgw.PixelFormat = Imaging.PixelFormat.Format1bppIndexed Then
                                                    ' 画像ファイルがモノクロの場合
                                                    Using msTemp = clsPatStory_Common_BL.ConvImageTo1bbpIndexed(img2, 0.6)
                                                        ' The stream is rewound so that the Bitmap reads it
                                                        ' from the start.
                                                        msTemp.Position = 0
                                                        Using bmpTemp As New Bitmap(msTemp)
                                                            bmpTemp.Save(filePathImg, System.Drawing.Imaging.ImageFormat.Png)
                                                        End Using
                                                    End Using
                                                Else
                                                    ' Other images keep BMP or GIF when their extension
                                                    ' says so; any other extension gets PNG data.
                                                    Dim fmt = System.Drawing.Imaging.ImageFormat.Png
                                                    Select Case extName
                                                        Case ".bmp"
                                                            fmt = System.Drawing.Imaging.ImageFormat.Bmp
                                                        Case ".gif"
                                                            fmt = System.Drawing.Imaging.ImageFormat.Gif
                                                    End Select
                                                    img2.Save(filePathImg, fmt)
                                                End If
                                        End Select
                                    End Using
                                End Using

                            Next

                        End Using

                    End If

                End If

            End Using

        Finally

            ' The wait form is closed on every exit from the Try, including the cancel return and
            ' exceptions.
            xfrmWait.Close()

        End Try

        ' Shown only when the export runs to the end, not after a cancel or an exception.
        clsPatStory_Msg.ShowMsg(hWin, clsPatStory_Msg.MSG_TYPE.INF, "完了", "HTML変換が完了しました。")


    End Sub

End Class

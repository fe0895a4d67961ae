' Converts the source document in m_strDocFile into an HTML file at m_strHtmlFile, using Word
' automation for Word documents and Ghostscript for PDFs, and stores any failure in m_exConvert
' instead of letting it escape. The Word path inserts a temporary copy into a new document,
' accepts revisions and drops comments. When images are requested, it puts a numbered marker
' before each embedded OLE object, saves a .docx copy and reads its zip package to find the
' preview picture behind each marker, then writes PNGs into OLE_IMG_PATH (SaveOLEImage renders EMF
' previews) before deleting the objects and saving HTML. The PDF path runs RunGhostscript once for
' the text and again for each page image it needs.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Word
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class clsDocText
    Inherits Form

    ''' <summary>
    ''' Works on a copy made in a temporary folder under the name tmpFolder.ID plus the original
    ''' extension. strNo records the last step reached so the logs show where a failure happened.
    ''' The inner Catch logs and rethrows, and the outer Catch stores the exception in m_exConvert,
    ''' so callers must check that field.
    ''' </summary>
    Private Sub ConvDocToHTML()
        Dim strNo As String = ""
        Try
            Using tmpFolder As clsUtil.TempFolder = New clsUtil.TempFolder
                Dim strTempDoc As String = tmpFolder.CopyFile(m_strDocFile,
                                                              tmpFolder.ID & Path.GetExtension(m_strDocFile))

                ' COM objects are late-bound and declared before the Try so the Finally block can
                ' release every one of them, including those left set when a step fails.
                Dim objWord As Object = Nothing
                Dim objDocs As Object = Nothing
                Dim objDoc As Object = Nothing
                Dim objSelection As Object = Nothing
                ' Set to True when closing a document fails in Finally, which makes Finally quit
                ' Word instead of leaving it running.
                Dim blnIsErr As Boolean = False
                Dim objContent As Object = Nothing
                Dim objFont As Object = Nothing
                Dim objComments As Object = Nothing
                Dim objIShapes As Object = Nothing
                Dim objIShape As Object = Nothing
                Dim objIRange As Object = Nothing
                Dim objWindow As Object = Nothing
                Dim objSelectionTemp As Object = Nothing
                Dim objDocTemp As Object = Nothing
                Dim objDsk As Object = Nothing
                Dim objView As Object = Nothing
                Dim objPane As Object = Nothing
                Dim objPaneView As Object = Nothing
                Dim objSelectionTemp2 As Object = Nothing
                Dim blnDocTempOpen As Boolean = False

                Try
                    objWord = clsPatStory_Common_BL.GetWordObject(blnIsErr)

                    ' Suppresses Word prompts so automation cannot stall; Finally sets it back to
                    ' True unless Word is quit.
                    objWord.DisplayAlerts = False

                    strNo = "1"
                    objDocs = objWord.Documents
                    strNo = "2"
                    objDoc = objDocs.Add
                    strNo = "3"
                    objSelection = objWord.Selection
                    strNo = "4"
                    ' The file is inserted into a new blank document, so every later edit happens
                    ' in an unsaved document.
                    objSelection.InsertFile(strTempDoc)

                    strNo = "5"
                    objContent = objDoc.Content
                    strNo = "6"
                    objFont = objContent.Font
                    strNo = "7"
                    ' Clears raised or lowered character positioning across the whole content.
                    objFont.Position = 0

                    strNo = "7.01"
                    ' Accepting revisions makes the HTML show the final text; existing comments
                    ' are deleted, and m_blnExistWordComment records that there were some.
                    objDoc.AcceptAllRevisions()

                    strNo = "7.02"
                    objComments = objDoc.Comments
                    If objComments.Count > 0 Then
                        objDoc.DeleteAllComments()
                        m_blnExistWordComment = True
                    End If


                    If m_blnReqImages Then

                        Dim dicSiz As Dictionary(Of Integer, System.Drawing.Size) = New Dictionary(Of Integer, Drawing.Size)
                        strNo = "7.1"
                        objIShapes = objContent.InlineShapes
                        Dim intOleId As Integer = 0
                        ' OLE objects are numbered 1, 2, 3… in the order of the collection, and
                        ' that number links the marker, dicSiz and the output file name.
                        For Each objIShape In objIShapes
                            ' Only embedded OLE objects are taken.
                            ' Pictures and other shapes are left alone.
                            If objIShape.Type = Word.WdInlineShapeType.wdInlineShapeEmbeddedOLEObject Then
                                intOleId += 1
                                objIRange = objIShape.Range
                                Dim sngWidth As Single = objIShape.Width
                                Dim sngHeight As Single = objIShape.Height
                                ' Example: a shape 100 pt high and 200 pt wide gives
                                ' 100*25.4/18360*4015 ≈ 555.4, floored to 555, and a width of
                                ' Floor(555*200/100) = 1110. A zero height makes the width NaN,
                                ' and converting it to Integer throws.
                                Dim intHeight As Integer = Math.Floor(sngHeight * 25.4 / 18360 * 4015)
                                Dim intWidth As Integer = Math.Floor(intHeight * sngWidth / sngHeight)

                                dicSiz.Add(intOleId, New Drawing.Size(intWidth, intHeight))

                                ' Collapsing to the start inserts the marker just before the shape
                                ' and leaves the shape in place, so the .docx saved later still
                                ' holds its preview image right after the marker.
                                objIRange.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                                objIRange.Text = clsUtil.GetStringFormat(OLE_MARK_FMT, intOleId.ToString)
                                clsUtil.MRComObject(objIRange)
                            End If
                            clsUtil.MRComObject(objIShape)
                        Next

                        strNo = "7.2"
                        If intOleId > 0 Then
                            m_blnExistOLE = True


                            ' Remembers the current selection so it can be restored after the
                            ' whole story is copied.
                            objSelectionTemp = objSelection.Range

                            ' The whole document goes through the clipboard into a second new
                            ' document, which is then saved as .docx; DoEvents gives Word and the
                            ' clipboard time to finish each step.
                            objSelection.WholeStory()
                            objSelection.Copy()

                            Application.DoEvents()

                            objDocTemp = objDocs.Add
                            ' Tells Finally whether the second document is still open and must be
                            ' closed.
                            blnDocTempOpen = True
                            objWindow = objDocTemp.ActiveWindow
                            ' Uses a fixed name in m_strWorkPath. ExtractToDirectory below does
                            ' not overwrite files, so the work path must not already hold an
                            ' extracted package.
                            Dim strTempDoc2 As String = IO.Path.Combine(m_strWorkPath, "test.docx")
                            objSelectionTemp2 = objWindow.Selection
                            objSelectionTemp2.Paste()
                            Application.DoEvents()

                            ' The .docx format is a zip package whose relationships and
                            ' document.xml can be read directly.
                            objDocTemp.SaveAs(FileName:=strTempDoc2, FileFormat:=Word.WdSaveFormat.wdFormatXMLDocument)

                            Application.DoEvents()

                            ' wdDoNotSaveChanges discards changes. The file was already saved just above.
                            objDocTemp.Close(Word.WdSaveOptions.wdDoNotSaveChanges)
                            blnDocTempOpen = False

                            objSelectionTemp.Select()

                            System.IO.Compression.ZipFile.ExtractToDirectory(strTempDoc2, m_strWorkPath)

                            Dim ds As DataSet = New DataSet()
                            ' ReadXml turns each Relationship element into a row of the
                            ' "Relationship" table, with Id, Type and Target columns.
                            ds.ReadXml(Path.Combine(m_strWorkPath, "word\_rels\document.xml.rels"))

                            Dim dt As DataTable = ds.Tables("Relationship")
                            Dim dras As DataRow()
                            ' Keeps only relationships whose Type ends in "/image"; the "" &
                            ' prefix turns DBNull into an empty string.
                            dras = (From r As DataRow In
                                dt.Rows.Cast(Of Object)()
                                Where "" & r("Type") Like "*/image"
                                Select r).ToArray()

                            Dim dicImgs As Dictionary(Of String, String) _
                                = New Dictionary(Of String, String)
                            ' Maps each relationship Id to a path under word, e.g. Target
                            ' "media/image1.emf" becomes word\media\image1.emf; if an Id repeats,
                            ' its first row is kept.
                            For Each dra As DataRow In dras
                                Dim strId As String = "" & dra("Id")
                                If Not dicImgs.ContainsKey(strId) Then
                                    Dim strPath As String = IO.Path.Combine("word",
                                                                            Replace("" & dra("Target"), "/", "\"))
                                    dicImgs.Add(strId, strPath)
                                End If
                            Next dra

                            Dim strWordXml As String = Nothing
                            Using srWord As StreamReader = New StreamReader(Path.Combine(m_strWorkPath, "word\document.xml"))
                                strWordXml = srWord.ReadToEnd()
                            End Using

                            ' Wraps the attributes of each v:imagedata tag in sentinel runs, so
                            ' they survive the tag stripping below and stay next to the marker
                            ' text.
                            strWordXml = Regex.Replace("" & strWordXml,
                                                       "<v:imagedata\s+([^>]+)>",
                                                       "＃＄％＆＃＄％＆$1＆＃％＄＆＃％＄",
                                                       RegexOptions.IgnoreCase)
                            ' Removes field instruction text so field codes cannot appear between
                            ' a marker and its image.
                            strWordXml = Regex.Replace("" & strWordXml,
                                                       "<w:instrText(\s+([^>]+))?>[\s\S]*?</w:instrText>",
                                                       "")
                            ' Strips every remaining tag, leaving only text and the wrapped image
                            ' attributes. Line breaks are removed next because .+? in the match
                            ' below does not cross a newline.
                            strWordXml = Regex.Replace("" & strWordXml,
                                                       "<[^>]+>",
                                                       "",
                                                       RegexOptions.IgnoreCase)
                            strWordXml = Replace(strWordXml, vbLf, "")
                            strWordXml = Replace(strWordXml, vbCr, "")

                            Dim strImageDir As String = Path.Combine(m_strWorkPath, OLE_IMG_PATH)
                            clsUtil.CreateDir(strImageDir)

                            ' Group 1 is the marker number and group 2 is the wrapped attributes
                            ' that follow it. An OLE object gets an image only if its preview tag
                            ' comes right after its marker.
                            Dim mas As MatchCollection = Regex.Matches("" & strWordXml,
                                                                       clsUtil.GetStringFormat(OLE_MARK_FMT, "([0-9]+)") &
                                                                       "\s*(＃＄％＆＃＄％＆.+?＆＃％＄＆＃％＄)")
                            For Each ma As Match In mas
                                Dim strOLEId As String = ma.Groups(1).Value
                                Dim intOleId2 As Integer = 0
                                If Integer.TryParse(strOLEId, intOleId2) Then
                                    If dicSiz.ContainsKey(intOleId2) Then
                                        Dim siz As System.Drawing.Size = dicSiz(intOleId2)
                                        Dim strImg As String = ma.Groups(2).Value

                                        ' The r:id attribute gives the relationship Id, and
                                        ' dicImgs turns it into the picture's path inside the
                                        ' extracted package.
                                        Dim maImg As Match = Regex.Match("" & strImg, "r:id=""([^""]+)""")
                                        If maImg.Success Then
                                            Dim strId As String = maImg.Groups(1).Value
                                            If dicImgs.ContainsKey(strId) Then
                                                Dim strImgPath As String = Path.Combine(m_strWorkPath, dicImgs(strId))

                                                If File.Exists(strImgPath) Then
                                                    ' EMF previews are drawn at the size recorded for
                                                    ' that marker. Other formats are copied under the
                                                    ' same .png name without conversion.
                                                    If LCase(Path.GetExtension(strImgPath)) = ".emf" Then
                                                        SaveOLEImage(strImgPath, strImageDir, intOleId2, siz)

                                                    Else
                                                        Dim strDescPath As String = Path.Combine(strImageDir, OLE_IMG_FILE_PRE & intOleId2.ToString() & ".png")
                                                        File.Copy(strImgPath, strDescPath, True)

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next ma


                            ' Deletes the OLE objects from the last to the first so a deletion
                            ' does not shift the index of items still to be visited; the markers
                            ' stay in the text.
                            For intIdx As Integer = objIShapes.Count To 1 Step -1
                                objIShape = objIShapes.Item(intIdx)
                                If objIShape.Type = Word.WdInlineShapeType.wdInlineShapeEmbeddedOLEObject Then
                                    objIShape.Delete()
                                End If

                                clsUtil.MRComObject(objIShape)
                            Next

                        End If


                    End If

                    Application.DoEvents()

                    strNo = "8"
                    ' Word writes the HTML, including the OLE markers, to m_strHtmlFile.
                    objDoc.SaveAs(FileName:=m_strHtmlFile, FileFormat:=Word.WdSaveFormat.wdFormatHTML)

                    Application.DoEvents()

                    strNo = "8.5"
                    objDsk = objWord.ActiveWindow
                    objView = objDsk.View
                    objPane = objDsk.ActivePane
                    objPaneView = objPane.View
                    ' SplitSpecial 0 (wdPaneNone) means the window is not split, so print view is
                    ' set on the active pane; otherwise it is set on the window's view.
                    If objView.SplitSpecial = 0 Then
                        objPaneView.Type = Word.WdViewType.wdPrintView
                    Else
                        objView.Type = Word.WdViewType.wdPrintView
                    End If

                Catch ex As Exception
                    clsLog.WriteLog("clsDocText.ConvDocToHTML(1)", clsLog.ERR_LEVEL.ERR,
                           ex.ToString & vbCrLf &
                           "No:" & strNo)
                    Throw ex

                Finally
                    ' Releases COM references roughly in reverse order of acquisition, and only if
                    ' a Word instance was obtained.
                    If Not objWord Is Nothing Then
                        clsUtil.MRComObject(objPaneView)
                        clsUtil.MRComObject(objPane)
                        clsUtil.MRComObject(objView)
                        clsUtil.MRComObject(objDsk)
                        clsUtil.MRComObject(objSelectionTemp2)
                        clsUtil.MRComObject(objWindow)
                        ' Closes the second document if an exception came between opening and
                        ' closing it.
                        If blnDocTempOpen Then
                            Try
                                objDocTemp.Close(Word.WdSaveOptions.wdDoNotSaveChanges)

                            Catch ex As Exception
                                blnIsErr = True
                                clsLog.WriteLog("clsDocText.ConvDocToHTML(2)", clsLog.ERR_LEVEL.ERR,
                                       ex.ToString & vbCrLf &
                                       "No:" & strNo)

                            End Try
                        End If
                        clsUtil.MRComObject(objDocTemp)
                        clsUtil.MRComObject(objSelectionTemp)
                        clsUtil.MRComObject(objIRange)
                        clsUtil.MRComObject(objIShape)
                        clsUtil.MRComObject(objIShapes)
                        clsUtil.MRComObject(objComments)
                        clsUtil.MRComObject(objFont)
                        clsUtil.MRComObject(objContent)

                        clsUtil.MRComObject(objSelection)

                        Application.DoEvents()

                        strNo = "9"
                        If Not objDoc Is Nothing Then
                            Try
                                strNo = "10"
                                ' False discards changes; the document's output has already been
                                ' saved as HTML.
                                objDoc.Close(False)

                            Catch ex As Exception
                                blnIsErr = True
                                clsLog.WriteLog("clsDocText.ConvDocToHTML(2)", clsLog.ERR_LEVEL.ERR,
                                       ex.ToString & vbCrLf &
                                       "No:" & strNo)

                            End Try
                        End If

                        strNo = "11"
                        clsUtil.MRComObject(objDoc)

                        strNo = "12"
                        clsUtil.MRComObject(objDocs)

                        ' After a failed close Word is quit; otherwise alerts are restored and the
                        ' instance is left running.
                        If blnIsErr Then
                            strNo = "13"
                            objWord.Quit()
                        Else
                            strNo = "14"
                            objWord.DisplayAlerts = True
                        End If

                        strNo = "15"
                        clsUtil.MRComObject(objWord)


                    End If
                End Try

            End Using

        Catch ex As Exception
            clsLog.WriteLog("clsDocText.ConvDocToHTML(3)", clsLog.ERR_LEVEL.ERR,
                                       ex.ToString & vbCrLf &
                                       "No:" & strNo)
            m_exConvert = ex

        End Try

    End Sub

    ''' <summary>
    ''' Turns the PDF m_strDocFile into text with Ghostscript (txtwrite, one file per page) and, in
    ''' m_strHtmlFile, HTML of that text in which a page ending with a figure or table heading
    ''' (such as 【図１】) is followed by the page rendered as an image. Failures are stored in
    ''' m_exConvert, as for ConvDocToHTML.
    ''' </summary>
    Private Sub ConvPdfToHTML()
        Try
            ' Checked first so a missing path gives a clear message instead of a process start
            ' failure.
            If m_strGSExePath = "" Then
                Throw New clsPatStory_Exception.FileNotAvailableException("PDFファイルの読込にはGhostscriptが必要です。")
            End If

            Dim strWorkPath As String = Path.GetDirectoryName(m_strHtmlFile)
            ' With page%d, txtwrite writes page1.txt, page2.txt and so on into the folder of
            ' m_strHtmlFile.
            RunGhostscript("-dSAFER -dBATCH -dNOPAUSE -sDEVICE=txtwrite -sOutputFile=""" & Path.Combine(strWorkPath, "page%d.txt") & """ """ & m_strDocFile & """")

            Dim sbText As New System.Text.StringBuilder
            Dim sbHtml As New System.Text.StringBuilder("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8""></head><body>")
            Dim intPage As Integer = 1
            ' Pages are read in sequence from 1 and the loop stops at the first missing page file.
            Do While File.Exists(Path.Combine(strWorkPath, "page" & intPage & ".txt"))
                Dim strPage As String = File.ReadAllText(Path.Combine(strWorkPath, "page" & intPage & ".txt"), System.Text.Encoding.UTF8)
                sbText.Append(strPage).Append(vbLf)
                ' Text is HTML-encoded before LF becomes <br>, so characters such as < in the PDF
                ' text show as text.
                sbHtml.Append(Replace(System.Web.HttpUtility.HtmlEncode(strPage), vbLf, "<br>"))
                ' Matches a page ending in a heading such as 【図１】 or 【表２】 plus optional
                ' whitespace; 【図】 does not match, since at least one character must follow the
                ' first one.
                If m_blnReqImages AndAlso Regex.IsMatch(strPage, "【[図表化数][^】]+】\s*$") Then
                    Dim strPng As String = Path.Combine(strWorkPath, "page" & intPage & ".png")
                    RunGhostscript(String.Format(GS_ARGUMENT, m_strDocFile, strPng, intPage))
                    sbHtml.Append("<img src=""" & New Uri(strPng).AbsoluteUri & """>")
                End If
                sbHtml.Append("<br>")
                intPage += 1
            Loop
            sbHtml.Append("</body></html>")

            ' The plain text of all pages, each followed by LF.
            m_strText = sbText.ToString
            File.WriteAllText(m_strHtmlFile, sbHtml.ToString, System.Text.Encoding.UTF8)

        Catch ex As Exception
            clsLog.WriteLog("clsDocText.ConvPdfToHTML", clsLog.ERR_LEVEL.ERR, ex.ToString)
            m_exConvert = ex
        End Try
    End Sub

    ''' <summary>Runs the Ghostscript console program with the arguments and waits for it.</summary>
    Private Sub RunGhostscript(ByVal strArguments As String)
        Dim psi As New ProcessStartInfo(m_strGSExePath, strArguments)
        ' UseShellExecute must be False for CreateNoWindow to take effect.
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using prc As Process = Process.Start(psi)
            ' Waits with no timeout. A nonzero exit code becomes a FileNotAvailableException that
            ' names the PDF.
            prc.WaitForExit()
            If prc.ExitCode <> 0 Then
                Throw New clsPatStory_Exception.FileNotAvailableException(clsUtil.GetStringFormat("PDFファイルを変換できません。" & vbCrLf & "（{0}）", m_strDocFile))
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draws the metafile scaled to siz on a white 24-bit bitmap and saves it as OLE_IMG_FILE_PRE
    ''' plus the id plus ".png", the same name the non-EMF branch copies to. A zero width or height
    ''' makes the Bitmap constructor throw.
    ''' </summary>
    Private Sub SaveOLEImage(ByVal strOLEFile As String,
                             ByVal strSavePath As String,
                             ByVal intOLEId As Integer,
                             ByVal siz As Drawing.Size)

        Dim intWidth As Integer = siz.Width
        Dim intHeight As Integer = siz.Height

        Using bmp As Drawing.Bitmap = New Drawing.Bitmap(intWidth, intHeight, Drawing.Imaging.PixelFormat.Format24bppRgb)
            Using gdi As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                gdi.Clear(Drawing.Color.White)
                Using img As Drawing.Imaging.Metafile = New Drawing.Imaging.Metafile(strOLEFile)
                    gdi.DrawImage(img, 0, 0, intWidth, intHeight)
                End Using
            End Using
            Dim strSaveFile As String = Path.Combine(strSavePath, OLE_IMG_FILE_PRE & intOLEId.ToString() & ".png")
            bmp.Save(strSaveFile, System.Drawing.Imaging.ImageFormat.Png)
        End Using


    End Sub

    Private Function AddPdfText(ByVal strDesc As String, ByVal strAdd As String) As String
        Dim strResult As String = strAdd
        If strDesc <> "" AndAlso strAdd <> "" Then
            Dim strLastFull As String = Microsoft.VisualBasic.Right(strDesc, 1)  '全角か半角
            If clsUtil.LenB(strLastFull) = 2 Then
                strResult = "　" & strResult
            Else
                strResult = " " & strResult
            End If
        End If

        Return strResult
    End Function

End Class

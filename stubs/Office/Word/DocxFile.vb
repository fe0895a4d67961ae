' Stand-in for Word's object model (Microsoft.Office.Interop.Word): reading and writing a
' document's text as a .docx (WordprocessingML, one w:p per paragraph), as text or as HTML.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml

Namespace Microsoft.Office.Interop.Word

    Friend Module DocxFile
        Private Const W As String = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"

        ''' <summary>The text of a .docx or text file, each paragraph ended by vbCr.</summary>
        Public Function Load(strFile As String) As String
            Dim bytes As Byte() = File.ReadAllBytes(strFile)
            Dim strText As String
            If bytes.Length >= 2 AndAlso bytes(0) = &H50 AndAlso bytes(1) = &H4B Then
                strText = ReadDocx(strFile)
            Else
                Try
                    strText = New UTF8Encoding(False, True).GetString(bytes).TrimStart(ChrW(&HFEFF))
                Catch ex As DecoderFallbackException
                    strText = Encoding.GetEncoding(932).GetString(bytes)
                End Try
                strText = strText.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            End If
            If Not strText.EndsWith(vbCr) Then strText &= vbCr
            Return strText
        End Function

        ''' <summary>Text of each w:p of word/document.xml (text boxes and deleted text left out).</summary>
        Private Function ReadDocx(strFile As String) As String
            Dim sb As New StringBuilder()
            Using zip As ZipArchive = ZipFile.OpenRead(strFile)
                Dim entry As ZipArchiveEntry = zip.GetEntry("word/document.xml")
                If entry Is Nothing Then Throw New IOException("word/document.xml is missing: " & strFile)
                Using rd As XmlReader = XmlReader.Create(entry.Open(), New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
                    Dim runDepth As Integer = 0
                    rd.Read()
                    While Not rd.EOF
                        If rd.NodeType = XmlNodeType.Element Then
                            Dim inW As Boolean = rd.NamespaceURI = W
                            Select Case If(inW, rd.LocalName, If(rd.LocalName = "Fallback", "Fallback", ""))
                                Case "Fallback", "txbxContent", "del"
                                    rd.Skip()
                                    Continue While
                                Case "p"
                                    If rd.IsEmptyElement Then sb.Append(vbCr)
                                Case "r"
                                    If Not rd.IsEmptyElement Then runDepth += 1
                                Case "t"
                                    If runDepth > 0 Then
                                        sb.Append(rd.ReadElementContentAsString())
                                        Continue While
                                    End If
                                Case "tab"
                                    If runDepth > 0 Then sb.Append(vbTab)
                                Case "br"
                                    If runDepth > 0 Then sb.Append(If(rd.GetAttribute("type", W) = "page", ChrW(12), ChrW(11)))
                                Case "cr"
                                    If runDepth > 0 Then sb.Append(ChrW(11))
                                Case "noBreakHyphen"
                                    If runDepth > 0 Then sb.Append(ChrW(30))
                                Case "sym"
                                    If runDepth > 0 Then sb.Append(ChrW(Convert.ToInt32(rd.GetAttribute("char", W), 16)))
                            End Select
                        ElseIf rd.NodeType = XmlNodeType.EndElement AndAlso rd.NamespaceURI = W Then
                            If rd.LocalName = "p" Then sb.Append(vbCr)
                            If rd.LocalName = "r" Then runDepth -= 1
                        End If
                        rd.Read()
                    End While
                End Using
            End Using
            Return sb.ToString()
        End Function

        ''' <summary>Writes the document's text in the given format.</summary>
        Public Sub Save(strFile As String, doc As _Document, fmt As WdSaveFormat)
            Dim strText As String = doc.GetText(0, doc.Length - 1)
            Select Case fmt
                Case WdSaveFormat.wdFormatText, WdSaveFormat.wdFormatUnicodeText
                    ' Both text formats are written as UTF-8 with a byte-order mark and CRLF line
                    ' ends. Word writes wdFormatText in the system code page by default and
                    ' wdFormatUnicodeText as UTF-16.
                    File.WriteAllText(strFile, strText.Replace(vbCr, vbCrLf), New UTF8Encoding(True))
                Case WdSaveFormat.wdFormatHTML, WdSaveFormat.wdFormatFilteredHTML
                    ' Each paragraph becomes a bare p element of encoded text with no formatting,
                    ' while Word's HTML formats keep fonts, colours and highlights.
                    Dim sb As New StringBuilder("<html><head><meta charset=""utf-8""></head><body>")
                    For Each strPara As String In strText.Split(CChar(vbCr))
                        sb.Append("<p>").Append(Net.WebUtility.HtmlEncode(strPara)).Append("</p>")
                    Next
                    File.WriteAllText(strFile, sb.Append("</body></html>").ToString(), New UTF8Encoding(False))
                ' Every other format, including wdFormatDocument (0) and wdFormatPDF (17), is
                ' written as this .docx package, where Word writes each in its own format.
                Case Else
                    If File.Exists(strFile) Then File.Delete(strFile)
                    Using zip As ZipArchive = ZipFile.Open(strFile, ZipArchiveMode.Create)
                        Put(zip, "[Content_Types].xml", "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>")
                        Put(zip, "_rels/.rels", "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>")
                        Put(zip, "word/document.xml", DocumentXml(strText))
                    End Using
            End Select
        End Sub

        Private Sub Put(zip As ZipArchive, name As String, xml As String)
            Using sw As New StreamWriter(zip.CreateEntry(name).Open(), New UTF8Encoding(False))
                sw.Write(xml)
            End Using
        End Sub

        ''' <summary>word/document.xml holding the text, one w:p per paragraph.</summary>
        Private Function DocumentXml(strText As String) As String
            Dim sb As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><w:document xmlns:w=""" & W & """><w:body>")
            For Each strPara As String In strText.Split(CChar(vbCr))
                sb.Append("<w:p><w:r>")
                Dim run As New StringBuilder()
                For Each c As Char In strPara
                    Dim strTag As String = Nothing
                    Select Case c
                        Case CChar(vbTab) : strTag = "<w:tab/>"
                        Case ChrW(11) : strTag = "<w:br/>"
                        Case ChrW(12) : strTag = "<w:br w:type=""page""/>"
                    End Select
                    If strTag Is Nothing Then
                        run.Append(c)
                    Else
                        FlushText(sb, run)
                        sb.Append(strTag)
                    End If
                Next
                FlushText(sb, run)
                sb.Append("</w:r></w:p>")
            Next
            Return sb.Append("</w:body></w:document>").ToString()
        End Function

        Private Sub FlushText(sb As StringBuilder, run As StringBuilder)
            If run.Length = 0 Then Exit Sub
            sb.Append("<w:t xml:space=""preserve"">").Append(Security.SecurityElement.Escape(run.ToString())).Append("</w:t>")
            run.Clear()
        End Sub

        ''' <summary>The text as a flat OPC package (pkg:package), as Range.WordOpenXML gives it.</summary>
        Public Function FlatXml(strText As String) As String
            If strText.EndsWith(vbCr) Then strText = strText.Substring(0, strText.Length - 1)
            Dim strDoc As String = DocumentXml(strText).Substring(DocumentXml("").IndexOf("<w:document"))
            ' Only the document.xml part is packaged, whereas Word's WordOpenXML also carries the
            ' package relationships, styles and other parts.
            Return "<?xml version=""1.0"" standalone=""yes""?><pkg:package xmlns:pkg=""http://schemas.microsoft.com/office/2006/xmlPackage""><pkg:part pkg:name=""/word/document.xml"" pkg:contentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""><pkg:xmlData>" & strDoc & "</pkg:xmlData></pkg:part></pkg:package>"
        End Function
    End Module

End Namespace

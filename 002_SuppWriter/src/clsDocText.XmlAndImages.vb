' Turns a document opened in the form's WebBrowser control into plain text that keeps only line
' breaks, a few formatting tags and img tags for its pictures. GetDataFromXml loads the file while
' pumping messages under a timer-driven timeout. It then calls GetImageListOnXML to turn TIFF
' links into image markers, strips the body HTML down to text and passes the result to
' GetDataFromText. GetImageList does similar image work for documents with IMG elements, and all
' found images go into m_lstDocImg as PSDocImage objects. GetPdfImageRect and GetPdfImageRectDic
' read "x,y,w,h" rectangles from img value attributes, and SaveTableEtcImage saves the table,
' chemical and math images referenced in a given HTML string.
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Packaging
Imports System.Text.RegularExpressions
Imports System.Linq

Partial Public Class clsDocText
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The tag-stripping regexes only look for ASCII angle brackets, so an img tag wrapped in these
    ''' full-width markers survives them; the markers are replaced by "&lt;" and "&gt;" as the last
    ''' step of each conversion.
    ''' </summary>
    Private Const DOC_IMAGE_START As String = "＠＠＃＃IMAGESTART＃＃＠＠"
    Private Const DOC_IMAGE_END As String = "＆＆％％IMAGEEND％％＆＆"

    ''' <summary>
    ''' Builds the document text from the file at strFile. The order matters: GetImageListOnXML must
    ''' edit the DOM before its outer HTML is read, and the image markers must be restored only
    ''' after every tag-removing regex has run.
    ''' </summary>
    Private Sub GetDataFromXml(ByVal strFile As String)
        Dim strDoc As String = ""
        Try
            ' The wait loops below end when m_blnTimeOut becomes true, so it is cleared first so
            ' that a value left from an earlier run cannot end the wait at once.
            m_blnTimeOut = False
            ' A wait form is created only when none exists yet; the Finally block closes it on
            ' both success and exception.
            If m_blnShowWaitMsg AndAlso m_frmWait Is Nothing Then
                m_frmWait = New frmWait(m_frmOwner)
                m_frmWait.ShowMsg("文書ファイルを変換しています．．．", False)
                m_frmWait.Update()
                If Not IsFormClosed(m_frmOwner) Then m_frmOwner.Update()
            End If
            Dim strHTML As String = ""
            ' The blank page gets only 3 seconds, and a timeout here just leaves the loop without
            ' error, unlike the real load below.
            tim.Interval = 3000
            tim.Start()
            wb.Navigate("about:blank")
            ' DoEvents lets the browser make progress and lets the timer tick while this method
            ' waits on the UI thread.
            Do While wb.ReadyState <> WebBrowserReadyState.Complete
                System.Windows.Forms.Application.DoEvents()
                If m_blnTimeOut Then
                    m_blnTimeOut = False
                    Exit Do
                End If
            Loop
            tim.Stop()

            ' The real file gets 60 seconds, and a timeout here is logged and thrown as
            ' FileNotAvailableException.
            tim.Interval = 60000
            tim.Start()
            wb.Navigate(strFile)
            Do While wb.ReadyState <> WebBrowserReadyState.Complete
                System.Windows.Forms.Application.DoEvents()
                If m_blnTimeOut Then
                    WriteLog("clsDocText.GetDataFromXml", ERR_LEVEL.ERR, "タイムアウトが発生しました。" & vbTab & strFile & vbTab & wb.ReadyState)
                    Throw New FileNotAvailableException("タイムアウトが発生しました。")
                End If
            Loop
            tim.Stop()
            Dim doc As HtmlDocument = wb.Document
            strHTML = ""
            ' Images are processed only when an HTML element exists; otherwise strHTML stays empty
            ' and the body check below ends in an empty document.
            If doc.GetElementsByTagName("HTML").Count > 0 Then
                'HTML中の画像を取得
                GetImageListOnXML(doc)
                strHTML = doc.GetElementsByTagName("HTML")(0).OuterHtml
            End If
            ' With no body tag, GetDataFromText is called with an empty string and the method
            ' returns early; the Finally block still runs.
            If Not Regex.IsMatch("" & strHTML, "<body[^>]*>", RegexOptions.IgnoreCase) Then
                GetDataFromText("")
                Exit Sub
            End If
            ' Lazy match up to the first opening body tag and greedy match from the closing body
            ' tag leave only the body content.
            strHTML = Regex.Replace("" & strHTML, "^[\s\S]*?<body(\s+[^>]*)?>", "", RegexOptions.IgnoreCase)
            strHTML = Regex.Replace("" & strHTML, "</body(\s+[^>]*)?>[\s\S]*$", "", RegexOptions.IgnoreCase)
            'div終了の後に改行を入れる
            strHTML = Regex.Replace("" & strHTML, "(</div(\s+[^>]*)?>)\s*", "$1" & vbLf, RegexOptions.IgnoreCase)
            '図面部分があれば先頭に挿入
            Dim strPattern As String = "<div(\s+[^>]*)?>\s*【図[^】]+】\s*(</?div(\s+[^>]*)?>\s*)*" & Regex.Escape(DOC_IMAGE_START)
            ' Finds a div that holds only a 【図…】 heading followed by an image marker. For example,
            ' "<div>【図1】</div>" followed by the marker becomes "【図面】<div>【図1】</div>…", and Replace
            ' prefixes every identical occurrence of that text.
            Dim ma As Match = Regex.Match("" & strHTML, strPattern, RegexOptions.IgnoreCase)
            If ma.Success Then
                Dim temp As String = ma.Value
                strHTML = Replace(strHTML, temp, "【図面】" & temp)
            End If
            '図面情報を削除
            strHTML = Regex.Replace("" & strHTML, "alt=""[^""]*""", "", RegexOptions.IgnoreCase)
            ' Removes HTML comments non-greedily, so text between two separate comments is kept.
            strHTML = Regex.Replace("" & strHTML, "<!\-\-[\s\S]*?\-\->", "")

            '図面情報を削除
            strHTML = Regex.Replace("" & strHTML, "alt=""[^""]*""", "", RegexOptions.IgnoreCase)
            strHTML = Regex.Replace("" & strHTML, "<!\-\-[\s\S]*?\-\->", "")
            '不要なテキストボックス定義を削除
            strHTML = Regex.Replace("" & strHTML, "<![\s\S]*?>", "")
            'アンカーは不要なのでタグを削除
            strHTML = Regex.Replace("" & strHTML, "</?A[^>]*>", "", RegexOptions.IgnoreCase)
            'タイトル部分を削除
            strHTML = Regex.Replace("" & strHTML, "<title>[\s\S]*?</title>", "", RegexOptions.IgnoreCase)
            'Sタグ内の情報は削除
            strHTML = Regex.Replace("" & strHTML, "<s(\s+[^>]*)?>[\s\S]*?</s>", "", RegexOptions.IgnoreCase)
            'STRIKEタグ内の情報は削除
            strHTML = Regex.Replace("" & strHTML, "<strike(\s+[^>]*)?>[\s\S]*?</strike>", "", RegexOptions.IgnoreCase)
            'DELタグ内の情報は削除
            strHTML = Regex.Replace("" & strHTML, "<del(\s+[^>]*)?>[\s\S]*?</del>", "", RegexOptions.IgnoreCase)
            '【】内のタグを削除
            Dim mcOL As MatchCollection = Regex.Matches("" & strHTML, "【[^】]*<[^>]*>[^】]*】")
            ' Strips tags inside full-width brackets; for example "【図<b>1</b>】" becomes "【図1】",
            ' and Replace rewrites every copy of the same bracket text.
            For Each ma In mcOL
                Dim strTarget As String = "" & ma.Value
                strHTML = Replace(strHTML, strTarget, Regex.Replace(strTarget, "<[^>]*>", "", RegexOptions.IgnoreCase))
            Next
            ' Protects sub, sup, hr, u and center tags from the generic tag strip by rewriting
            ' them to braces and dropping their attributes; for example "<SUB class=x>" becomes
            ' "{SUB}".
            strHTML = Regex.Replace("" & strHTML, "<((/?(su[bp]|hr|u|center))(\s+[^>]*)?)>", "{$2}", RegexOptions.IgnoreCase)
            strDoc = strHTML
            '改行タグ（<BR>）は改行に
            strDoc = Regex.Replace("" & strDoc, "<br(\s*[^>]*)?/?>", vbNewLine, RegexOptions.IgnoreCase)
            'タグは除く
            strDoc = Regex.Replace("" & strDoc, "<[^>]+>", "")

            ' Turns the braces back into tags. The case-insensitive Replace calls that follow
            ' rewrite any case variant, such as "<SUB>", to lower case.
            strDoc = Regex.Replace("" & strDoc, "\{(/?(su[bp]|hr|u|center))\}", "<$1>", RegexOptions.IgnoreCase)
            strDoc = Replace(strDoc, "<sub>", "<sub>", , , CompareMethod.Text)
            strDoc = Replace(strDoc, "</sub>", "</sub>", , , CompareMethod.Text)
            strDoc = Replace(strDoc, "<sup>", "<sup>", , , CompareMethod.Text)
            strDoc = Replace(strDoc, "</sup>", "</sup>", , , CompareMethod.Text)
            ' Drops sub/sup pairs that hold only ASCII or ideographic spaces.
            strDoc = Regex.Replace("" & strDoc, "<sub>(\s|　)*</sub>", "", RegexOptions.IgnoreCase)
            strDoc = Regex.Replace("" & strDoc, "<sup>(\s|　)*</sup>", "", RegexOptions.IgnoreCase)
            ' The image markers become angle brackets again, so the img tags inserted by the image
            ' routines appear in the final text.
            strDoc = Replace(strDoc, DOC_IMAGE_START, "<")
            strDoc = Replace(strDoc, DOC_IMAGE_END, ">")


            '改行を統一
            strDoc = Regex.Replace("" & strDoc, "[\r\n]+", vbLf)

            ' Every run of CR/LF characters has already been collapsed into one LF, so blank lines
            ' are gone before the text is handed on.
            GetDataFromText(strDoc)
        Finally
            ' Closes the wait form even when the load timed out and threw.
            If Not IsFormClosed(m_frmWait) Then m_frmWait.Close()
        End Try

    End Sub

    ''' <summary>
    ''' By default removes u tags, with or without attributes, and keeps their content; when
    ''' blnRemoveUnderLine is False the text is returned unchanged.
    ''' </summary>
    Private Function GetDocText(ByVal strText As String, Optional ByVal blnRemoveUnderLine As Boolean = True) As String
        If blnRemoveUnderLine Then
            strText = Regex.Replace("" & strText, "</?u(\s+[^>]*)?>", "", RegexOptions.IgnoreCase)
        End If
        Return strText
    End Function

    ''' <summary>
    ''' Finds the img tag whose id attribute equals intID and reads its value attribute as
    ''' "x,y,w,h". strImgTag gets the whole tag when found and an empty string otherwise.
    ''' RectangleF.Empty is returned when the tag or value is missing, when there are not exactly
    ''' four parts, or when any part fails to parse.
    ''' </summary>
    Private Function GetPdfImageRect(ByVal intID As Integer, ByVal strHtml As String, ByRef strImgTag As String) As RectangleF
        strImgTag = ""
        Dim ma As Match = Regex.Match("" & strHtml, "<img\s+([^>]*?id=""" & intID.ToString & """[^>]*)>", RegexOptions.IgnoreCase)
        If Not ma.Success Then Return RectangleF.Empty
        strImgTag = ma.Value
        Dim strTag As String = ma.Groups(1).Value
        ma = Regex.Match("" & strTag, "value=""([^""]+)""", RegexOptions.IgnoreCase)
        If Not ma.Success Then Return RectangleF.Empty
        Dim strValue As String = ma.Groups(1).Value
        Dim strElem() As String = Split(strValue, ",")
        If strElem.Length <> 4 Then Return RectangleF.Empty
        Dim d As Single
        If Single.TryParse(strElem(0), d) Then
            Dim x As Single = d
            If Single.TryParse(strElem(1), d) Then
                Dim y As Single = d
                If Single.TryParse(strElem(2), d) Then
                    Dim w As Single = d
                    If Single.TryParse(strElem(3), d) Then
                        Dim h As Single = d
                        ' CInt rounds each part to a whole number, so "10.6,20,30,40" gives X =
                        ' 11. The integer Rectangle then widens to the RectangleF return type.
                        Return New Rectangle(CInt(x), CInt(y), CInt(w), CInt(h))
                    End If
                End If
            End If
        End If
        Return RectangleF.Empty
    End Function

    'HTML中の画像位置情報を取り出す
    Private Function GetPdfImageRectDic(ByVal strHtml As String) As Dictionary(Of Integer, PDF_IMAGE_INFO)
        ' Collects every img tag that has an id and a value into a map keyed by integer id. Tags
        ' with a non-integer id, no value or a part count other than four are skipped. Unlike
        ' GetPdfImageRect, the fractional coordinates are kept.
        Dim dic As New Dictionary(Of Integer, PDF_IMAGE_INFO)
        Dim mcImg As MatchCollection = Regex.Matches("" & strHtml, "<img\s+([^>]*?id=""([^""]+)""[^>]*)>", RegexOptions.IgnoreCase)
        Dim ma As Match
        For Each ma In mcImg
            Dim strImgTag As String = ma.Value
            Dim strTag As String = "" & ma.Groups(1).Value
            Dim m As Match = Regex.Match(strTag, "value=""([^""]+)""", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim strValue As String = m.Groups(1).Value
                Dim strElem() As String = Split(strValue, ",")
                If strElem.Length = 4 Then
                    Dim h As Single
                    Dim w As Single
                    Dim x As Single
                    Dim y As Single
                    Dim strID As String = ma.Groups(2).Value
                    Dim intID As Integer

                    ' AndAlso stops at the first part that fails, so a partially parsed rectangle
                    ' is never added.
                    If Single.TryParse(strElem(0), x) AndAlso _
                        Single.TryParse(strElem(1), y) AndAlso _
                        Single.TryParse(strElem(2), w) AndAlso _
                        Single.TryParse(strElem(3), h) AndAlso _
                        Integer.TryParse(strID, intID) Then
                        ' When ids repeat, the first tag in document order wins.
                        If Not dic.ContainsKey(intID) Then
                            dic.Add(intID, New PDF_IMAGE_INFO(strImgTag, New RectangleF(x, y, w, h)))
                        End If
                    End If
                End If
            End If
        Next
        Return dic
    End Function

    ''' <summary>
    ''' Works in two passes over the IMG elements. The first resolves each src to a local path and
    ''' stores it in the element's value attribute. The second finds the heading before each image
    ''' in a tag-free copy of the body, builds a PSDocImage and appends a marker-wrapped img tag
    ''' after the element.
    ''' </summary>
    Private Sub GetImageList(ByVal doc As HtmlDocument)
        Dim intID As Integer = 0
        Dim bytNum As Integer = -1
        For Each cel As HtmlElement In doc.GetElementsByTagName("IMG")
            Dim uri As New Uri(cel.GetAttribute("src"))
            Dim strFile As String = uri.LocalPath
            ' When a required image is missing, both folder trees are walked up in step until the
            ' HTML file's folder is a prefix of the image path, and that prefix is swapped for the
            ' document's folder. Example: HTML in C:\t\x, document in D:\d, image C:\t\x\i\1.png
            ' gives D:\d\i\1.png. If a root is reached, GetParent returns Nothing, the exception
            ' is caught and the path becomes empty.
            If m_blnReqImages AndAlso Not File.Exists(strFile) Then
                If m_strDocFile <> "" AndAlso m_strHtmlFile <> "" Then
                    Try
                        Dim strDocPath As String = Path.GetDirectoryName(m_strDocFile)
                        Dim strXmlPath As String = Path.GetDirectoryName(m_strHtmlFile)
                        Do
                            Dim strPtn As String = "^" & Regex.Escape(strXmlPath)
                            If Regex.IsMatch("" & strFile, strPtn) Then
                                strFile = Regex.Replace("" & strFile, strPtn, strDocPath)
                                Exit Do
                            End If
                            strDocPath = Directory.GetParent(strDocPath).FullName
                            strXmlPath = Directory.GetParent(strXmlPath).FullName
                        Loop
                    Catch ex As Exception
                        strFile = ""
                    End Try
                Else
                    strFile = ""
                End If
            End If
            ' The second pass reads the resolved path back from this attribute.
            cel.SetAttribute("value", strFile)
        Next
        ' The result is body text where only img tags remain, because they were shielded by the
        ' markers while scripts and all other tags were removed.
        Dim strTarget As String = doc.Body.InnerHtml
        '画像位置に区切り記号を挿入
        strTarget = Regex.Replace("" & strTarget, "<(img[^>]*)>", DOC_IMAGE_START & "$1" & DOC_IMAGE_END, RegexOptions.IgnoreCase)
        '不要なタグを削除
        strTarget = Regex.Replace("" & strTarget, "<SCRIPT[\s\S]*?</SCRIPT>", "", RegexOptions.IgnoreCase)
        strTarget = Regex.Replace("" & strTarget, "<[^>]*>", "", RegexOptions.IgnoreCase)
        strTarget = Replace(strTarget, DOC_IMAGE_START, "<")
        strTarget = Replace(strTarget, DOC_IMAGE_END, ">")
        Dim lstImageInfo As New List(Of IMAGE_INFO)
        ' intID counts every IMG, including those that get no image, so file prefixes follow
        ' document position.
        For Each cel As HtmlElement In doc.GetElementsByTagName("IMG")
            intID += 1
            Dim strFile As String = cel.GetAttribute("value")
            ' Matches a heading such as 【図1】, [表2] or ［数3］ when only spaces, &nbsp;, tags or
            ' protected {sub}-style tags stand between it and this image.
            Dim strPattern As String = "[" & _
                "【\[［]" & "([図表化数])([^】\]］]+)[】\]］]" & _
                "(&nbsp;|\s|<[^>]*>|\{/?(su[pb]|hr|u|center)\})*?" & _
                "<IMG[^>]*" & Regex.Escape(strFile)
            Dim blnAdded As Boolean = False
            Dim contType As PSDocImage.IMAGE_TYPE = PSDocImage.IMAGE_TYPE.Unknown
            Dim strImageNo As String = ""
            Dim mcImg As MatchCollection = Regex.Matches("" & strTarget, strPattern, RegexOptions.IgnoreCase)
            ' Takes the first matching heading whose IMAGE_INFO is not yet in lstImageInfo, so a
            ' heading already claimed by an earlier image is passed over.
            For Each ma As Match In mcImg
                Dim strType As String = ma.Groups(1).Value
                ' The kanji maps to a type: 図 gives Figure, 表 gives Table, 化 gives Chem and 数
                ' gives Math.
                If strType = "図" Then
                    contType = PSDocImage.IMAGE_TYPE.Figure
                ElseIf strType = "表" Then
                    contType = PSDocImage.IMAGE_TYPE.Table
                ElseIf strType = "化" Then
                    contType = PSDocImage.IMAGE_TYPE.Chem
                ElseIf strType = "数" Then
                    contType = PSDocImage.IMAGE_TYPE.Math
                End If
                strImageNo = PrepareImageNoHyphen(Trim(ConvWideChar(ma.Groups(2).Value)))
                Dim ii As New IMAGE_INFO(contType, strImageNo, strFile)
                If Not lstImageInfo.Contains(ii) Then
                    lstImageInfo.Add(ii)
                    blnAdded = True
                    Exit For
                End If
            Next
            ' Falls back to the 【第N図】 heading form, which is always treated as a figure.
            If Not blnAdded Then
                strPattern = "【第([^図】]+)図】" & _
                "(\s|<[^>]*>|\{/?su[pb]\})*?" & _
                    "<IMG[^>]*" & Regex.Escape(strFile)
                mcImg = Regex.Matches("" & strTarget, strPattern, RegexOptions.IgnoreCase)
                For Each ma As Match In mcImg
                    contType = PSDocImage.IMAGE_TYPE.Figure
                    strImageNo = PrepareImageNoHyphen(Trim(ConvWideChar(ma.Groups(1).Value)))
                    Dim ii As New IMAGE_INFO(contType, strImageNo, strFile)
                    If Not lstImageInfo.Contains(ii) Then
                        lstImageInfo.Add(ii)
                        blnAdded = True
                        Exit For
                    End If
                Next
            End If

            ' Builds a four-digit prefix; intID 7 gives "img_0007".
            Dim strFilePref As String = "img_" & Format(intID, "0000")
            Dim pi As New PSDocImage(contType, strFilePref, strFile, strImageNo)
            ' Only images whose PSDocImage got a TempFile are registered and get the marker tag
            ' pointing at LocalFileName.
            If Not pi.TempFile Is Nothing Then
                m_lstDocImg.Add(pi)
                cel.OuterHtml = cel.OuterHtml & Replace(DOC_IMAGE_START & "IMG src=""##SOURCE##"" border=""0""" & DOC_IMAGE_END, "##SOURCE##", pi.LocalFileName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces each anchor that links to a .tif/.tiff file. The trailing number in the anchor text
    ''' picks a page from the TIFF's temp-file list (a number n takes entry n-1), and the 【…】
    ''' heading before that text in the body sets the type and number.
    ''' </summary>
    Private Sub GetImageListOnXML(ByVal doc As HtmlDocument)
        Dim intID As Integer = 0
        Dim intSize As Integer = Math.Max(clsPatStory_Common_BL.IMAGE_MAX_HEIGHT, clsPatStory_Common_BL.IMAGE_MAX_WIDTH)
        ' Caches: each TIFF path is split by GetTempImageFileList only once, and anchors with the
        ' same text reuse one temp-file number and one PSDocImage.
        Dim dicGotFile As New Dictionary(Of String, List(Of TempFile))
        Dim dicGotImage As New Dictionary(Of String, String)
        Dim dicGotPi As New Dictionary(Of String, PSDocImage)
        Dim strDoc As String = doc.Body.InnerText
        ' The heading form 【第3図】 is rewritten to 【図3】 in this text copy so that the heading
        ' pattern below also finds it.
        strDoc = Regex.Replace("" & strDoc, "【第([^図】]+)図】", "【図$1】")
        Dim strReplace As String = DOC_IMAGE_START & "IMG src=""##SOURCE##"" border=""0""" & DOC_IMAGE_END
        For Each cel As HtmlElement In doc.GetElementsByTagName("A")
            Dim strFileOrg As String = cel.GetAttribute("href")
            If strFileOrg = "" Then Continue For
            Dim uri As New Uri(strFileOrg)
            Dim strFile As String = uri.LocalPath
            Select Case LCase(Path.GetExtension(strFile))
                Case LCase(".tif"), LCase(".tiff")
                    Dim blnOK As Boolean = False
                    Dim strInner As String = cel.InnerText
                    If m_blnReqImages Then
                        Try
                            If File.Exists(strFile) Then
                                Dim pi As PSDocImage = Nothing
                                Dim lstFile As List(Of TempFile)
                                If dicGotFile.ContainsKey(strFile) Then
                                    lstFile = dicGotFile(strFile)
                                Else
                                    lstFile = GetTempImageFileList(strFile)
                                    dicGotFile.Add(strFile, lstFile)
                                End If
                                Dim tempFileNo As String = ""
                                If dicGotImage.ContainsKey(strInner) Then
                                    tempFileNo = dicGotImage(strInner)
                                    pi = dicGotPi(strInner)
                                Else
                                    ' For example, anchor text "ABC 2" gives int2 = 2 and so
                                    ' lstFile(1). A number of 0 or past the list's end makes the
                                    ' index throw; the Catch swallows it and the anchor is
                                    ' removed.
                                    Dim m As Match = Regex.Match("" & strInner, "(\d+)\s*$")
                                    If m.Success Then
                                        Dim s As String = m.Groups(1).Value
                                        Dim int2 As Integer
                                        If Integer.TryParse(s, int2) Then
                                            ' The heading must be followed directly, apart from
                                            ' whitespace, by the anchor's exact text.
                                            Dim p As String = "【([図表化数])([^】]+)】\s*" & Regex.Escape(strInner)
                                            Dim strImageNo As String = ""
                                            Dim contType As PSDocImage.IMAGE_TYPE = PSDocImage.IMAGE_TYPE.Unknown
                                            Dim m2 As Match = Regex.Match("" & strDoc, p, RegexOptions.IgnoreCase)
                                            If m2.Success Then
                                                Select Case m2.Groups(1).Value
                                                    Case "図"
                                                        contType = PSDocImage.IMAGE_TYPE.Figure
                                                    Case "表"
                                                        contType = PSDocImage.IMAGE_TYPE.Table
                                                    Case "化"
                                                        contType = PSDocImage.IMAGE_TYPE.Chem
                                                    Case "数"
                                                        contType = PSDocImage.IMAGE_TYPE.Math
                                                End Select
                                                strImageNo = m2.Groups(2).Value
                                                ' The number is taken before intID is incremented,
                                                ' so the first image here is img_0000. intID only
                                                ' advances when a heading is matched.
                                                tempFileNo = "img_" & Format(intID, "0000")
                                                Dim tf As TempFile = lstFile(int2 - 1)
                                                pi = New PSDocImage(contType, tempFileNo & ".png", tf, strImageNo)
                                                dicGotImage.Add(strInner, tempFileNo)
                                                dicGotPi.Add(strInner, pi)
                                                intID += 1
                                            End If
                                        End If
                                    End If
                                End If
                                If tempFileNo <> "" AndAlso Not pi.TempFile Is Nothing Then
                                    If Not m_lstDocImg.Contains(pi) Then m_lstDocImg.Add(pi)
                                    cel.OuterHtml = Replace(strReplace, "##SOURCE##", pi.LocalFileName)
                                    blnOK = True
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                        ' An anchor that yielded no image, including one that hit an exception, is
                        ' removed from the DOM.
                        If Not blnOK Then
                            cel.OuterHtml = ""
                        End If
                    Else
                        ' When images are not required, an anchor after a 【図…】 heading made of
                        ' ASCII or full-width letters, digits, hyphens, dots or parentheses
                        ' becomes a marker tag whose ##SOURCE## placeholder is left as is; other
                        ' anchors stay unchanged.
                        Dim p As String = "【" & "図" & _
                            "[\dＡ-Ｚａ-ｚA-Za-z\-\.\(\)]+" & "】" & _
                            "\s*" & _
                            Regex.Escape(strInner)
                        Dim m As Match = Regex.Match("" & strDoc, p, RegexOptions.IgnoreCase)
                        If m.Success Then
                            cel.OuterHtml = strReplace
                        End If
                    End If
            End Select
        Next
    End Sub


    ''' <summary>
    ''' For each registered image with a temp file whose local file name appears inside an img tag
    ''' in strHtml, calls SaveTableEtcTempImage with 0 for Table, 1 for Chem and 2 for Math; Figure
    ''' and Unknown images are not saved here.
    ''' </summary>
    Private Sub SaveTableEtcImage(ByVal strDoc As String, ByVal strHtml As String)
        Dim lstTemp As List(Of PSDocImage) = m_lstDocImg.FindAll(Function(pi As PSDocImage) pi.TempFile IsNot Nothing)
        For Each pi As PSDocImage In lstTemp
            Dim strTarget As String = pi.LocalFileName
            Dim p As String = "<img[^>]+" & Regex.Escape(strTarget) & "[^>]*>"
            If Regex.IsMatch("" & strHtml, p, RegexOptions.IgnoreCase) Then
                Select Case pi.ImageType
                    Case PSDocImage.IMAGE_TYPE.Table
                        SaveTableEtcTempImage(pi, strDoc, 0)
                    Case PSDocImage.IMAGE_TYPE.Chem
                        SaveTableEtcTempImage(pi, strDoc, 1)
                    Case PSDocImage.IMAGE_TYPE.Math
                        SaveTableEtcTempImage(pi, strDoc, 2)
                End Select
            End If
        Next
    End Sub

End Class

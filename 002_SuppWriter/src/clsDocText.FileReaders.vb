' Turns input files into plain text for GetDataFromText: text files are read directly, while Word
' and PDF files are first converted to HTML in a temporary work folder and then parsed by
' GetDataFromHtml. Conversion runs through ConvDocToHTML or ConvPdfToHTML, which take no
' arguments, so the callers pass m_strDocFile and m_strHtmlFile in fields and read any failure
' back from m_exConvert. The conversion runs on a background thread when the wait dialog is shown,
' and the caller joins that thread before reading the result. GetDataFromHtml loads pages into the
' wb browser control and polls its ready state, with the tim timer setting m_blnTimeOut. It
' rewrites the markup, reloads the cleaned page and flattens it to text, keeping
' sub/sup/u/hr/center as tags.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Imports System.Windows.Forms.webBrowser
Imports System.Windows.Forms.HtmlElement

Partial Public Class clsDocText
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans the subkeys of GS_REG_PATH_BASE under HKLM and sorts each non-empty GS_DLL_KEY value
    ''' by whether its GS_LIB_KEY value contains "kanji", ignoring case. When a class has several
    ''' matches, the last subkey read wins. A "kanji" entry is preferred over the other kind. The
    ''' executable is looked for beside the chosen DLL.
    ''' </summary>
    Private Sub ConfirmAvailablePDFPageToImg()
        Dim objReg As Microsoft.Win32.RegistryKey
        Dim objRegSub As Microsoft.Win32.RegistryKey
        Dim strValue As String
        Dim strGS As String = ""
        Dim strGPL As String = ""
        Dim strKey As String
        Dim strGSExePath As String = ""

        objReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(GS_REG_PATH_BASE)
        If Not objReg Is Nothing Then
            For Each strSub As String In objReg.GetSubKeyNames
                objRegSub = objReg.OpenSubKey(strSub)
                ' Prefixing with "" turns a missing (Nothing) value into an empty string, so
                ' absent values are skipped rather than compared as Nothing.
                strValue = "" & DirectCast(objRegSub.GetValue(GS_DLL_KEY), String)
                If strValue <> "" Then
                    strKey = "" & DirectCast(objRegSub.GetValue(GS_LIB_KEY), String)
                    If System.Text.RegularExpressions.Regex.IsMatch(strKey, "kanji", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                        strGS = strValue
                    Else
                        strGPL = strValue
                    End If
                End If
                objRegSub.Close()
            Next
            objReg.Close()
            If strGS <> "" Then
                strValue = strGS
            Else
                strValue = strGPL
            End If
            If strValue <> "" Then
                ' For example, a DLL value of C:\x\bin\a.dll gives C:\x\bin combined with
                ' GS_EXE_FILE_NAME. If that file is not there, the path falls back to empty.
                strGSExePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(strValue), GS_EXE_FILE_NAME)
                If Not System.IO.File.Exists(strGSExePath) Then
                    strGSExePath = ""
                End If
            End If
        End If
        ' Both fields are always written, even when the registry key is absent. An empty
        ' m_strGSExePath with the confirmed flag set means the check ran and found no usable
        ' executable.
        m_strGSExePath = strGSExePath
        m_blnConfirmedAvailablePDFPageToImg = True

    End Sub

    ''' <summary>
    ''' Reads the whole file as Shift_JIS and widens narrow &lt; and &gt; with
    ''' ConvNarrowGtLtCharToWide before handing the text to GetDataFromText.
    ''' </summary>
    Private Sub GetDataFromTextFile(ByVal strFile As String)
        Dim strContent As String
        Try
            Using sr As New System.IO.StreamReader(strFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
                strContent = sr.ReadToEnd()
            End Using
            strContent = ConvNarrowGtLtCharToWide(strContent)
            GetDataFromText(strContent)
        Catch ex As Exception
            ' Every exception, including one raised inside GetDataFromText, is reported as a
            ' FileNotAvailableException naming the file; the original exception is not attached.
            Throw New clsPatStory_Exception.FileNotAvailableException(clsUtil.GetStringFormat("ファイル形式が正しくありません。" & ControlChars.CrLf & "（{0}）", strFile))
        End Try
    End Sub

    '@@@20211026
    Private Sub GetDataFromDocFile(ByVal strFile As String)
        ' The thread is started only when the wait dialog is shown; otherwise the conversion runs
        ' inline on this thread.
        Dim thrdCvt As New System.Threading.Thread(AddressOf ConvDocToHTML)
        Try
            Using de As New clsUtil.TempFolder
                ' 待機中ダイアログの表示
                m_strWorkPath = de.GetTempFolder()
                ' These fields are the only input to ConvDocToHTML, so they must be set before the
                ' thread starts. Clearing m_exConvert keeps an error from an earlier call from
                ' being reported again.
                m_exConvert = Nothing
                m_strDocFile = strFile
                m_strHtmlFile = System.IO.Path.Combine(m_strWorkPath, "cvt1.htm")
                If m_blnShowWaitMsg Then
                    m_frmWait = New frmWait(m_frmOwner)
                    m_frmWait.ShowMsg("文書ファイルを変換しています．．．", False)
                    thrdCvt.IsBackground = True
                    thrdCvt.Start()
                    m_frmWait.Update()
                    If Not clsUtil.IsFormClosed(m_frmOwner) Then m_frmOwner.Update()
                    ' Join blocks the UI thread until conversion ends, so the dialog and owner are
                    ' refreshed with Update just before and after the wait.
                    thrdCvt.Join()
                    m_frmWait.Update()
                    If Not clsUtil.IsFormClosed(m_frmOwner) Then m_frmOwner.Update()
                Else
                    ConvDocToHTML()
                End If
                ' Conversion failures come back through m_exConvert rather than as thrown
                ' exceptions, because an exception on the worker thread would not reach this
                ' caller.
                If Not m_exConvert Is Nothing Then
                    Throw New clsPatStory_Exception.FileNotAvailableException(m_exConvert.Message.ToString)
                End If
                ' 文書をテキストデータに変換
                GetDataFromHtml(m_strHtmlFile, de)
            End Using
        Finally
            ' Closes the dialog on every exit path; IsFormClosed guards against closing it twice
            ' when GetDataFromHtml has already done so.
            If Not clsUtil.IsFormClosed(m_frmWait) Then
                m_frmWait.Close()
            End If
        End Try
    End Sub

    Private Sub GetDataFromPdfFile(ByVal strFile As String)
        Dim strPdfFile As String
        Dim thrdCvt As New System.Threading.Thread(AddressOf ConvPdfToHTML)
        Try
            Using de As New clsUtil.TempFolder
                ' 待機中ダイアログの表示
                strPdfFile = de.GetTempFolder()
                m_exConvert = Nothing
                m_strDocFile = strFile
                m_strHtmlFile = System.IO.Path.Combine(strPdfFile, "cvt1.htm")
                If m_blnShowWaitMsg Then
                    m_frmWait = New frmWait(m_frmOwner)
                    m_frmWait.ShowMsg("文書ファイルを変換しています．．．", False)
                    thrdCvt.IsBackground = True
                    thrdCvt.Start()
                    m_frmWait.Update()
                    If Not clsUtil.IsFormClosed(m_frmOwner) Then m_frmOwner.Update()
                    thrdCvt.Join()
                    m_frmWait.Update()
                    If Not clsUtil.IsFormClosed(m_frmOwner) Then m_frmOwner.Update()
                Else
                    ConvPdfToHTML()
                End If
                If Not m_exConvert Is Nothing Then
                    Throw New clsPatStory_Exception.FileNotAvailableException(m_exConvert.Message.ToString)
                End If
                ' When images are not needed, the HTML is not parsed at all. Instead, m_strText,
                ' as left after the conversion step, is passed straight to GetDataFromText.
                If m_blnReqImages Then
                    ' 文書をテキストデータに変換
                    GetDataFromHtml(m_strHtmlFile, de)
                Else
                    GetDataFromText(m_strText)
                End If
            End Using
        Finally
            If Not clsUtil.IsFormClosed(m_frmWait) Then
                m_frmWait.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads strFile into the browser control, rewrites its body markup, saves and reloads a
    ''' cleaned copy, and passes its text to GetDataFromText. When no work folder is given, it
    ''' creates one and disposes it in Finally; a folder supplied by the caller is left alone.
    ''' </summary>
    Private Sub GetDataFromHtml(ByVal strFile As String, Optional ByVal objTempPath As clsUtil.TempFolder = Nothing)
        Dim blnAttach As Boolean
        Dim objDoc As System.Windows.Forms.HtmlDocument
        Dim strOut As String = ""
        Dim itemimg As System.Windows.Forms.HtmlElement

        Dim dcNum As Decimal
        Dim strHtml As String
        Dim colHtml As System.Text.RegularExpressions.MatchCollection
        Dim mtchHtml As System.Text.RegularExpressions.Match
        Dim imgsHtml As List(Of String)     ' imagesフォルダUP o ".\images"格納
        Dim strTemp As String
        Dim strContent As String
        Dim strHtmlFile As String

        '↓↓@20180917
        Dim strHtmlImg As String        ' IMGのsrc絶対パス
        Dim strOfficeImg As String      ' v:imagedataのsrc相対パス
        Dim strTarget As String         ' <!--➀v:imagedataつきの画像の塊
        '↑↑@20180917

        '上付き・下付き、整形後の文字列用
        Dim subsup As String = ""
        Dim supsup As String = ""

        '上付き・下付き用文字列の宣言
        Dim strTempChar As String

        imgsHtml = New List(Of String)()

        blnAttach = False

        Try
            Dim strWorkPath As String

            ' The flag is reset so a timeout left over from an earlier load does not end the first
            ' wait at once.
            m_blnTimeOut = False

            ' 待機中ダイアログの表示
            If m_blnShowWaitMsg Then
                If m_frmWait Is Nothing Then
                    m_frmWait = New frmWait(m_frmOwner)
                    m_frmWait.ShowMsg("文書ファイルを変換しています．．．", False)
                    m_frmWait.Update()
                    If Not clsUtil.IsFormClosed(m_frmOwner) Then m_frmOwner.Update()
                End If
            End If

            If objTempPath Is Nothing Then
                blnAttach = True
                objTempPath = New clsUtil.TempFolder
                strWorkPath = objTempPath.GetTempFolder()
            Else
                strWorkPath = objTempPath.CurrentPath
            End If

            strHtmlFile = System.IO.Path.Combine(strWorkPath, "cvt2.htm")

            ' Blanking the browser first gets a 3-second limit. If it times out, the loop is
            ' simply left and loading continues. DoEvents pumps messages so the page can load and
            ' the timer can fire.
            Me.tim.Interval = 3000
            Me.tim.Start()
            Me.wb.Navigate("about:blank")
            Do Until Me.wb.ReadyState = WebBrowserReadyState.Complete
                System.Windows.Forms.Application.DoEvents()
                If m_blnTimeOut Then
                    m_blnTimeOut = False
                    Exit Do
                End If
            Loop

            Me.tim.Stop()
            ' The real file gets 60 seconds. A timeout here is logged with the ready state and
            ' raised as FileNotAvailableException.
            Me.tim.Interval = 60000
            Me.tim.Start()
            Me.wb.Navigate(strFile)
            Do Until Me.wb.ReadyState = WebBrowserReadyState.Complete
                System.Windows.Forms.Application.DoEvents()
                If m_blnTimeOut Then
                    clsLog.WriteLog("clsDocText.GetDataFromHtml", clsLog.ERR_LEVEL.ERR, "タイムアウトが発生しました。" & ControlChars.Tab & strFile & ControlChars.Tab & CInt(wb.ReadyState))
                    Throw New clsPatStory_Exception.FileNotAvailableException("タイムアウトが発生しました。")
                End If
            Loop
            Me.tim.Stop()

            objDoc = wb.Document()
            ' A missing body or a body with only blank text yields an empty result. Exiting here
            ' still runs the Finally cleanup.
            If objDoc.Body Is Nothing OrElse clsUtil.TrimMultiLine(objDoc.Body.InnerText) = "" Then
                GetDataFromText("")
                Exit Sub
            End If

            ' The raw file is read again with the encoding the browser detected, so the original
            ' markup is edited rather than the DOM's rebuilt form.
            Using sr As New System.IO.StreamReader(strFile, System.Text.Encoding.GetEncoding(objDoc.Encoding))
                strHtml = sr.ReadToEnd()
            End Using
            ' Keeps only the content of the body element, or of html when there is no body tag.
            ' For example, "<html><head>x</head><body id=a>ABC</body></html>" becomes "ABC". When
            ' neither tag is present, the result is empty.
            Dim strTag As String = "body"
            If Not System.Text.RegularExpressions.Regex.IsMatch("" & strHtml, "<" & strTag & "[^>]*>", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                strTag = "html"
                If Not System.Text.RegularExpressions.Regex.IsMatch("" & strHtml, "<" & strTag & "[^>]*>", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    GetDataFromText("")
                    Exit Sub
                End If
            End If
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "^[\s\S]*?<" & strTag & "[^>]*>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "</" & strTag & "[^>]*>[\s\S]*$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Text boxes become divs marked value="v:textbox" so the DOM pass further down can
            ' find and blank them. The opening-tag match is case-sensitive.
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<v:textbox(\s+[^>]*)?>", "<div value=""v:textbox"">")
            strHtml = Replace(strHtml, "</v:textbox>", "</div>")
            Dim strImgWork As String = strHtml
            ' Word2007以降の場合、v:imagedata推奨
            ' <!--[if gte vml 1]>          <v:imagedata src="img_mixi.files/image001.jpg"
            '            o:title=""/>      </v:imagedata>
            ' <!--[if !vml]-->             <img border="0" width="180" height="180"
            '                                      src="img_mixi.files/image002.jpg">
            ' <!--[endif]--> 
            '↓↓@20180919
            colHtml = System.Text.RegularExpressions.Regex.Matches("" & strImgWork, "<!--[^>]*>\s*(<[^>]*>\s*)*?<v:imagedata(?<OFFICE_ELM>[^>]+>)\s*(<[^>]*>\s*)+(?<HTML_ELM><img[^>]*>)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Each match runs from a conditional comment through v:imagedata to the fallback img.
            ' If the imagedata source ends in png, jpg, jpeg, bmp or gif, followed by a quote,
            ' space or >, the block becomes "<img " plus the imagedata attributes. Otherwise the
            ' fallback img is kept. For example, src="a.files/image001.jpg" becomes an img using
            ' that same src.
            For Each objMatch As Match In colHtml
                strTarget = "" & objMatch.Value
                strOfficeImg = "" & objMatch.Groups("OFFICE_ELM").Value
                strHtmlImg = "" & objMatch.Groups("HTML_ELM").Value
                If System.Text.RegularExpressions.Regex.IsMatch(strOfficeImg, "\.(png|jpg|jpeg|bmp|gif)[""\s>]", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    strHtml = Replace(strHtml, strTarget, "<img " & strOfficeImg)
                Else
                    strHtml = Replace(strHtml, strTarget, strHtmlImg)
                End If
            Next
            '↑↑@20180919

            '↑↑@20180917

            objDoc.Body.InnerHtml = strHtml
            ' Word Comment除去
            For Each itemdiv As System.Windows.Forms.HtmlElement In objDoc.Body.GetElementsByTagName("div")
                ' The class attribute is read under the name "classname", as the browser's DOM
                ' exposes it. Comment text is emptied, and m_blnExistWordComment records that
                ' comments were found.
                strTemp = itemdiv.GetAttribute("classname")
                If strTemp = "msocomtxt" Then
                    m_blnExistWordComment = True
                    itemdiv.InnerHtml = ""
                End If
            Next

            ' A comment-reference span is emptied only if it contains an msocomanchor link; other
            ' spans with that class are kept.
            For Each itemdiv As System.Windows.Forms.HtmlElement In objDoc.Body.GetElementsByTagName("span")
                strTemp = itemdiv.GetAttribute("classname")
                If strTemp = "MsoCommentReference" Then
                    Dim chk As Boolean
                    chk = False
                    For Each itema As System.Windows.Forms.HtmlElement In itemdiv.GetElementsByTagName("a")
                        strTemp = itema.GetAttribute("classname")
                        If strTemp = "msocomanchor" Then
                            chk = True
                            Exit For
                        End If
                    Next
                    If chk Then
                        m_blnExistWordComment = True
                        itemdiv.InnerHtml = ""
                    End If
                End If
            Next

            ' Any remaining comment anchors are emptied without setting the comment flag.
            For Each itema As System.Windows.Forms.HtmlElement In objDoc.Body.GetElementsByTagName("a")
                strTemp = itema.GetAttribute("classname")
                If strTemp = "msocomanchor" Then
                    itema.InnerHtml = ""
                End If
            Next

            For Each itemdiv As System.Windows.Forms.HtmlElement In objDoc.Body.GetElementsByTagName("div")
                strTemp = "" & itemdiv.GetAttribute("value")
                If strTemp = "v:textbox" Then
                    m_blnExistWordTextBox = True
                    itemdiv.InnerHtml = ""
                End If
            Next

            For Each itemimg In objDoc.GetElementsByTagName("IMG")
                itemimg.SetAttribute("src", New Uri(itemimg.GetAttribute("src")).LocalPath)
            Next

            strFile = System.IO.Path.Combine(strWorkPath, "work.htm")
            ' The edited body is wrapped in a minimal UTF-8 page, saved as work.htm and read back
            ' as text, so the regex passes below work on the DOM's serialized markup.
            strHtml = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8""></head>" & objDoc.Body.OuterHtml & "</html>"
            Dim utfEnc As Encoding = System.Text.Encoding.UTF8
            Using sw As New System.IO.StreamWriter(strFile, False, utfEnc)
                sw.Write(strHtml)
            End Using

            Using sr As New System.IO.StreamReader(strFile, utfEnc)
                strContent = sr.ReadToEnd()
            End Using
            ' Strips alt attributes, comments, other <!...> declarations and anchor tags, keeping
            ' the anchor text. Titles and struck or deleted text are removed together with their
            ' content, so "<s>old</s>new" becomes "new".
            strContent = System.Text.RegularExpressions.Regex.Replace("" & strContent, "alt=""[^""]*""", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strContent, "<!\-\-[\s\S]*?\-\->", "")
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<![\s\S]*?>", "") '外部CSS参照
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "</?A[^>]*>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<title>[\s\S]*?</title>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<s(\s+[^>]*)?>[\s\S]*?</s>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<strike(\s+[^>]*)?>[\s\S]*?</strike>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<del(\s+[^>]*)?>[\s\S]*?</del>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            '選択肢の中にSPANタグが入った場合の処理
            colHtml = System.Text.RegularExpressions.Regex.Matches("" & strHtml, "【[^】]*<[^>]*>[^】]*】")
            ' Tags inside full-width brackets are removed, so "【A<span>B</span>】" becomes "【AB】".
            For Each mtchHtml In colHtml
                strTempChar = "" & mtchHtml.Value
                strHtml = Replace(strHtml, strTempChar, System.Text.RegularExpressions.Regex.Replace(strTempChar, "<[^>]*>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase))
            Next
            strImgWork = strHtml
            ' Spans with mso-text-raise become superscript for a positive value and subscript for
            ' a negative one; zero keeps just the inner text. For example, mso-text-raise:-3.0pt
            ' captures -3.0 and wraps the content in <sub></sub>. Spans whose value does not parse
            ' are left unchanged.
            colHtml = System.Text.RegularExpressions.Regex.Matches("" & strImgWork, "<SPAN[^>]*?mso\-text\-raise\s*\:\s*([\-\d\.]+)[^>]*>([\s\S]+?)</SPAN>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            For Each mtchHtml In colHtml
                strTempChar = mtchHtml.Groups(1).Value
                If Decimal.TryParse(strTempChar, dcNum) Then
                    If dcNum > 0 Then
                        subsup = "<sup>"
                        supsup = "</sup>"
                    ElseIf dcNum < 0 Then
                        subsup = "<sub>"
                        supsup = "</sub>"
                    Else
                        subsup = ""
                        supsup = ""
                    End If
                    strHtml = Replace(strHtml, "" & mtchHtml.Value, subsup & "" & mtchHtml.Groups(2).Value & supsup)
                End If
            Next
            ' Sub, sup, hr, u and center tags, opening and closing, become brace markers without
            ' attributes, such as <u style="x"> becoming {u}. This lets them survive the InnerText
            ' flattening below.
            strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, "<((/?(su[bp]|hr|u|center))(\s+[^>]*)?)>", "{$2}", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            '' OLE使用時は、該当個所を画像に置き換える（簡易版）
            If m_blnExistOLE Then
                ' Each OLE mark whose number may be surrounded by tags and spaces is replaced by
                ' the OLE_IMG_SRC_PTN pattern.
                strHtml = System.Text.RegularExpressions.Regex.Replace("" & strHtml, clsUtil.GetStringFormat(OLE_MARK_FMT, "(\s*<[^>]+>)*\s*([0-9]+)(\s*<[^>]+>)*\s*"), OLE_IMG_SRC_PTN)
            End If

            ' htmlファイルで保存
            Using sw As New System.IO.StreamWriter(strHtmlFile, False, utfEnc)
                sw.Write(strHtml)
            End Using

            ' The cleaned page is reloaded; unlike the earlier loads, this wait has no timeout
            ' check.
            wb.Navigate(strHtmlFile)
            Do Until Me.wb.ReadyState = WebBrowserReadyState.Complete
                System.Windows.Forms.Application.DoEvents()
            Loop

            objDoc = wb.Document()
            ' The image list is built from the reloaded, cleaned document only when images are
            ' requested.
            If m_blnReqImages Then
                GetImageList(objDoc)
            End If

            ' テキスト化
            If objDoc.GetElementsByTagName("HTML").Count > 0 Then
                ' Text comes from the first HTML element. With no such element, the output stays
                ' empty.
                strOut = objDoc.GetElementsByTagName("HTML")(0).InnerText
            End If
            ' Turns the brace markers back into tags, so "{/sub}" becomes "</sub>".
            strOut = System.Text.RegularExpressions.Regex.Replace("" & strOut, "\{(/?(su[bp]|hr|u|center))\}", "<$1>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            strOut = Replace(strOut, "<sub>", "<sub>", , , CompareMethod.Text)
            strOut = Replace(strOut, "</sub>", "</sub>", , , CompareMethod.Text)
            strOut = Replace(strOut, "<sup>", "<sup>", , , CompareMethod.Text)
            strOut = Replace(strOut, "</sup>", "</sup>", , , CompareMethod.Text)

            ' Drops sub and sup pairs that hold only whitespace, including the full-width space.
            strOut = System.Text.RegularExpressions.Regex.Replace("" & strOut, "<sub>(\s|　)*</sub>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strOut = System.Text.RegularExpressions.Regex.Replace("" & strOut, "<sup>(\s|　)*</sup>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' テキストに書き込まれていた場合の後処理
            strOut = Replace(strOut, DOC_IMAGE_START, "<")
            strOut = Replace(strOut, DOC_IMAGE_END, ">")

            ' Line endings are unified to LF, and runs of line breaks are collapsed to one before
            ' CRLF is restored. For example, "a\r\n\r\n\r\nb" becomes "a\r\nb".
            strOut = clsUtil.ConvCrLfToLf(strOut)
            strOut = System.Text.RegularExpressions.Regex.Replace("" & strOut, "\n{2,}", ControlChars.Lf)
            strOut = clsUtil.ConvLfToCrLf(strOut)
            GetDataFromText(strOut)
        Catch exIO As System.IO.IOException
            ' Only IO exceptions are wrapped here; other exceptions pass to the caller unchanged.
            Throw New clsPatStory_Exception.FileNotAvailableException(exIO.Message)
        Finally
            ' Only a work folder created by this call is disposed here.
            If blnAttach AndAlso objTempPath IsNot Nothing Then
                ' 添付ファイルの場合は、作業フォルダの削除を行う（商品ファイル、サポータファイルの場合、クリアスクリプトによる中間ファイル/作業フォルダの削除に委ねる）
                objTempPath.Dispose()
            End If
            ' 待機中ダイアログがあれば閉じる
            If Not clsUtil.IsFormClosed(m_frmWait) Then
                ' Closes the wait dialog whether it was opened here or by the caller.
                m_frmWait.Close()
            End If
        End Try
    End Sub

End Class

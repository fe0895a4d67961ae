' Prepares Word documents for filing output: it converts a document to HTML through a temporary
' copy and a scratch document, maps document IDs to names, builds zoom-ratio combos and menus,
' finds an executable from registry entries, turns automatic numbering into literal text, and
' collects sign/name pairs from document items. SaveDocToHtml calls WordOpenCheck on the copy
' before inserting it, so a protected or unreadable file stops the conversion. The combo, the menu
' builder and the menu checker all use the list from GetFigureZoomRatioList, with ID 0 meaning
' automatic fitting. GetGsPath uses GetHKLM3264RegKey, which tries the 32-bit registry view first
' and then the 64-bit view.
Imports System.IO
Imports System.Text.RegularExpressions
Imports SuppWriter.PatStoryCommon
Imports SuppWriter.clsPatStory_Common_BL
Imports Microsoft.Win32
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class clsPatStoryW_BL

#Region "代理人提出ソフト作成支援用（一太郎形式，テキスト形式）"

    ''' <summary>
    ''' Wordをhtmlに保存する
    ''' </summary>
    ''' <param name="oWin">対象のWindowオブジェクト</param>
    ''' <returns>判定結果</returns>
    Public Shared Function SaveDocToHtml(ByVal oWin As Word.Window, ByVal strDocFile As String, ByVal strSaveHtml As String) As WORD_OPEN_CHECK
        ' Word alerts are turned off so that no dialog blocks the automated open and save. The
        ' outer Finally restores the old level, including on an early return or an exception.
        Dim oWordApp As Word.Application = oWin.Application
        Dim oldAlert As Word.WdAlertLevel = oWordApp.DisplayAlerts
        oWordApp.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone

        Try

            ' Disposing the temp folder at the end of the Using block is what removes the copied
            ' file.
            Using tf As New clsUtil.TempFolder
                '一時ファイルにコピーする（読み取り専用になることがあるため）
                Dim strTempOriginal As String = tf.CopyFile(strDocFile, tf.ID & Path.GetExtension(strDocFile))

                ' A new blank document receives the contents through InsertFile, so the original
                ' is never opened for saving. The inner Finally closes this scratch document
                ' without saving.
                Dim tmpDoc As Word.Document = oWordApp.Documents.Add

                Try
                    Dim oTmpWin As Word.Window = tmpDoc.ActiveWindow
                    Dim oTmpSel As Word.Selection = oTmpWin.Selection

                    ' The check runs on the temporary copy. The early return still runs both
                    ' Finally blocks: the scratch document is closed, the temp folder is disposed
                    ' and the alert level is restored.
                    Dim ck As WORD_OPEN_CHECK = WordOpenCheck(oWordApp, strTempOriginal)
                    If ck <> WORD_OPEN_CHECK.Ok Then
                        Return ck
                    End If
                    oTmpSel.InsertFile(strTempOriginal)
                    ' The character position (raise/lower) of the whole content is reset to 0
                    ' before the HTML save.
                    With tmpDoc.Content.Font
                        .Position = 0   '文字位置を上に出してしまう
                    End With
                    tmpDoc.SaveAs(strSaveHtml, Word.WdSaveFormat.wdFormatHTML)

                    ' After saving, the scratch window is switched to print view. When the window
                    ' is not split, the active pane's view is changed; otherwise the main window
                    ' view is changed.
                    Dim tmpMainView As Word.View = oTmpWin.View
                    Dim tmpPane As Word.Pane = oTmpWin.ActivePane
                    Dim tmpSubView As Word.View = tmpPane.View
                    If tmpMainView.SplitSpecial = Word.WdSpecialPane.wdPaneNone Then
                        tmpSubView.Type = Word.WdViewType.wdPrintView
                    Else
                        tmpMainView.Type = Word.WdViewType.wdPrintView
                    End If

                Finally
                    tmpDoc.Close(Word.WdSaveOptions.wdDoNotSaveChanges)
                End Try

            End Using

            ' Ok is reached only when the check passed and InsertFile and SaveAs did not throw.
            ' Their exceptions reach the caller after cleanup.
            Return WORD_OPEN_CHECK.Ok

        Finally
            oWordApp.DisplayAlerts = oldAlert

        End Try
    End Function

    ''' <summary>
    ''' Wordを開く際に問題がないか調べる
    ''' </summary>
    ''' <param name="app">対象のアプリケーション</param>
    ''' <param name="strFile">対象ファイル</param>
    ''' <returns>判定表</returns>
    Private Overloads Shared Function WordOpenCheck(ByVal app As Word.Application, ByVal strFile As String) As WORD_OPEN_CHECK
        Dim doc As Word.Document = Nothing

        Dim ret As WORD_OPEN_CHECK = WORD_OPEN_CHECK.Ok
        Try
            ' Because a password argument is supplied, Word does not prompt. A protected file
            ' whose password differs makes Open throw a COMException, which is handled below.
            doc = app.Documents.Open(strFile, PasswordDocument:=" ")
            ' If the file opens but still reports a password, the result is HasPassWord.
            If doc.HasPassword Then
                ret = WORD_OPEN_CHECK.HasPassWord
            End If

            Return ret

        Catch ex As System.Runtime.InteropServices.COMException
            ' パスワード付きファイルの場合エラー
            If ex.ErrorCode = -2146822880 Then
                Return WORD_OPEN_CHECK.HasPassWord
            Else
                Return WORD_OPEN_CHECK.OpenError
            End If

        Catch ex As Exception
            clsLog.WriteLog("HasDocPassWord", clsLog.ERR_LEVEL.ERR, ex.ToString)
            Return WORD_OPEN_CHECK.OpenError

        Finally
            ' Whatever the outcome, a document that Open returned is closed without saving, so the
            ' check leaves nothing open.
            If doc IsNot Nothing Then
                doc.Close(SaveChanges:=Word.WdSaveOptions.wdDoNotSaveChanges)
            End If
        End Try

    End Function

    ''' <summary>
    ''' 文書IDから文書名を返す
    ''' </summary>
    ''' <param name="strDocID">文書ID</param>
    ''' <returns>文書名</returns>
    Public Shared Function GetDocName(ByVal strDocID As String) As String
        Dim ret As String = ""
        ' Any ID not listed here, including Nothing, yields an empty string.
        Select Case strDocID
            Case "SPECIFICATION"
                ret = "明細書"
            Case "CLAIM"
                ret = "請求の範囲"
            Case "SUMMARY"
                ret = "要約書"
            Case "FIGURE"
                ret = "図面"
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' 図面ズーム設定コンボを作る
    ''' </summary>
    ''' <param name="cbo">対象コンボ</param>
    ''' <param name="intID">デフォルトのID</param>
    Public Shared Sub SetImageZoomCombo(ByVal cbo As ComboBox, Optional ByVal intID As Integer = -1)
        Dim dtb As New DataTable
        dtb.Columns.Add("ID", GetType(Integer))
        dtb.Columns.Add("TEXT", GetType(String))

        ' Row 0 is the automatic entry. Each ratio follows with its percentage as the ID; for
        ' example, 150 becomes ID 150 with text "150%".
        dtb.Rows.Add(0, "自動調整")
        Dim lstRatio As List(Of Integer) = GetFigureZoomRatioList()
        Dim i As Integer
        Dim idd As Integer
        For i = 0 To lstRatio.Count - 1
            idd = lstRatio(i)
            dtb.Rows.Add(idd, idd.ToString & "%")
        Next

        dtb.AcceptChanges()
        cbo.DataSource = dtb
        cbo.ValueMember = "ID"
        cbo.DisplayMember = "TEXT"
        ' With the default -1, the binding's own initial selection is kept. An ID that is not in
        ' the list, such as 30, matches no row, so the selection falls back to index 0, the
        ' automatic entry.
        If intID >= 0 Then
            cbo.SelectedValue = intID
            If cbo.SelectedIndex < 0 Then
                cbo.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    '''メニュー図面ズーム設定メニューの作成
    ''' </summary>
    ''' <param name="objParent">親のメニュー</param>
    ''' <param name="evh">イベントハンドラー</param>
    Public Shared Sub SetImageZoomMenu(ByVal objParent As Object, ByVal evh As EventHandler)
        Dim strText As String
        Dim i As Integer
        Dim intRatio As Integer
        Dim menuMain As PatStoryCommon.ExToolStripMenuItem = Nothing
        Dim menuContext As ContextMenuStrip = Nothing
        Dim lstRatio As List(Of Integer) = GetFigureZoomRatioList()

        ' Only these two parent types are accepted. Any other object returns silently and nothing
        ' is added.
        If TypeOf (objParent) Is PatStoryCommon.ExToolStripMenuItem Then
            menuMain = objParent
        ElseIf TypeOf (objParent) Is ContextMenuStrip Then
            menuContext = objParent
        Else
            Exit Sub
        End If

        ' The automatic item (Value 0) comes first, then a separator, then one item per ratio.
        ' Each item's Value uses the same IDs as the combo. Every call only appends, so calling it
        ' twice on the same parent duplicates the items.
        Dim menu As PatStoryCommon.ExToolStripMenuItem = New PatStoryCommon.ExToolStripMenuItem
        With menu
            .Text = "自動調整"
            .Value = 0
            If evh IsNot Nothing Then
                AddHandler .Click, evh
            End If
        End With
        If menuMain Is Nothing Then
            menuContext.Items.Add(menu)
            menuContext.Items.Add(New ToolStripSeparator)
        Else
            menuMain.DropDownItems.Add(menu)
            menuMain.DropDownItems.Add(New ToolStripSeparator)
        End If

        For i = 0 To lstRatio.Count - 1
            intRatio = lstRatio(i)
            strText = intRatio.ToString & "%"

            menu = New PatStoryCommon.ExToolStripMenuItem
            With menu
                .Text = strText
                .Value = intRatio
                If evh IsNot Nothing Then
                    AddHandler .Click, evh
                End If
            End With
            If menuMain Is Nothing Then
                menuContext.Items.Add(menu)
            Else
                menuMain.DropDownItems.Add(menu)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 指定された図面ズームにチェックをつける
    ''' </summary>
    ''' <param name="objParent">親のメニュー</param>
    ''' <param name="intRatio">図面ズーム（%）</param>
    Public Shared Sub SetImageZoomMenuChecked(ByVal objParent As Object, ByVal intRatio As Integer)
        Dim dpi As ToolStripItemCollection
        Dim menu As PatStoryCommon.ExToolStripMenuItem
        If TypeOf (objParent) Is PatStoryCommon.ExToolStripMenuItem Then
            dpi = CType(objParent, PatStoryCommon.ExToolStripMenuItem).DropDownItems
        ElseIf TypeOf (objParent) Is ContextMenuStrip Then
            dpi = CType(objParent, ContextMenuStrip).Items
        Else
            Exit Sub
        End If

        ' The exact-type check skips separators and any subclass of ExToolStripMenuItem. For
        ' example, intRatio 0 checks only the automatic item. A ratio that is not in the list,
        ' such as 30, leaves every item unchecked.
        For Each obj As Object In dpi
            If obj.GetType Is GetType(PatStoryCommon.ExToolStripMenuItem) Then
                menu = CType(obj, PatStoryCommon.ExToolStripMenuItem)
                If intRatio = menu.Value Then
                    menu.Checked = True
                Else
                    menu.Checked = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' ghostscriptのパスを返す。
    ''' </summary>
    ''' <returns>ghostscript実行プログラムのフルパス</returns>
    Private Shared Function GetGsPath() As String
        Dim strDllPath As String = ""      '＜変数＞DLLパス格納用
        Dim strKanjiPath As String = ""    '漢字対応GSの実行プログラムパス
        Dim strNoKanjiPath As String = ""  '漢字非対応GSの実行プログラムパス

        Dim rk As Microsoft.Win32.RegistryKey
        Dim rk2 As Microsoft.Win32.RegistryKey

        Dim strDllPath2 As String
        Dim strLibPath As String

        Dim strGsExeFullPath As String = ""

        ' If the base key is missing in both registry views, the method returns an empty string.
        rk = GetHKLM3264RegKey(GS_REG_PATH_BASE)
        '該当キーがない場合は以降の処理は行わない
        If rk IsNot Nothing Then

            'ほかのKeyを探す
            For Each strName As String In rk.GetSubKeyNames()
                ' Each subkey is one candidate install. A missing DLL value sends control to
                ' CONTINUE_FOR, which still closes the subkey.
                rk2 = rk.OpenSubKey(strName)

                'ghostscriptのDLLパスが含まれたレジストリ項目が必要
                strDllPath2 = "" & DirectCast(rk2.GetValue(GS_DLL_KEY), String)

                '値を取得できない場合は次のループに進む
                If strDllPath2 = "" Then
                    GoTo CONTINUE_FOR
                End If

                '漢字対応：[GhostScriptのパス]/*kanji*/に変更
                strLibPath = "" & DirectCast(rk2.GetValue(GS_LIB_KEY), String)


                '漢字対応のGhostscriptが含まれていることを確認し，漢字対応かを含めてパスを取得する
                If Regex.IsMatch(strLibPath, "kanji", RegexOptions.IgnoreCase) Then
                    strKanjiPath = strDllPath2
                Else
                    strNoKanjiPath = strDllPath2
                End If

CONTINUE_FOR:
                rk2.Close()
            Next
            rk.Close()

            '漢字あり優先
            If strKanjiPath <> "" Then
                strDllPath = strKanjiPath
            Else
                strDllPath = strNoKanjiPath
            End If

            '実行ファイルのパスを取得する
            If strDllPath <> "" Then
                ' The executable is expected in the same folder as the DLL. If it is missing, the
                ' result is an empty string, so callers only need to test for "".
                strGsExeFullPath = Path.Combine(Path.GetDirectoryName(strDllPath), GS_EXE_FILE_NAME)

                'exeファイルがあることを確認
                If Not File.Exists(strGsExeFullPath) Then
                    strGsExeFullPath = ""
                End If

            End If
        End If

        '実行パスの返却
        Return strGsExeFullPath
    End Function

    ''' <summary>
    ''' レジストリプローブで読み込めないキーを32か64に切り替えて読み込む
    ''' </summary>
    ''' <param name="strKeyName">キー名</param>
    ''' <returns>該当キーのレジストリキー</returns>
    Private Shared Function GetHKLM3264RegKey(ByVal strKeyName As String) As RegistryKey
        'サブキーを調べる（32Bit）
        Dim rkb32 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        ' The base key is closed right away and only the subkey is returned. The caller must close
        ' it, as GetGsPath does with rk. The result is Nothing when the key exists in neither
        ' view.
        Dim rk32 As RegistryKey = rkb32.OpenSubKey(strKeyName)
        rkb32.Close()

        If rk32 Is Nothing Then
            Using rkb64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                Return rkb64.OpenSubKey(strKeyName)
            End Using
        Else
            Return rk32
        End If
    End Function

    ''' <summary>
    ''' 図面ズーム比率の選択可能リスト
    ''' </summary>
    ''' <returns>図面ズーム比率の選択可能リスト</returns>
    Private Shared Function GetFigureZoomRatioList() As List(Of Integer)
        ' A new list is built on each call, so a caller that changes its copy does not affect
        ' other callers. The order here is the display order in both the combo and the menus.
        Dim lstRatio As New List(Of Integer)
        lstRatio.Add(25)
        lstRatio.Add(50)
        lstRatio.Add(75)
        lstRatio.Add(100)
        lstRatio.Add(150)
        lstRatio.Add(200)
        lstRatio.Add(400)
        Return lstRatio
    End Function

    ''' <summary>
    ''' Wordの自動全角スペース部分をテキストに置き換える
    ''' </summary>
    Public Shared Sub ReplaceAutoParFmtToText(ByVal oWin As Word.Window)
        Dim doc As Word.Document = oWin.Document
        With doc
            ' SEQ fields are unlinked, which replaces each one with its current result text. Other
            ' field types are left as they are.
            For Each fld As Word.Field In doc.Fields
                Dim FldRes As Word.Range
                FldRes = fld.Result
                If fld.Type = Word.WdFieldType.wdFieldSequence Then
                    fld.Unlink()
                End If
            Next
        End With
        '段落番号2
        For Each par As Word.Paragraph In doc.Paragraphs
            Dim strList As String = clsUtil.TrimMultiLine(par.Range.ListFormat.ListString)
            If strList <> "" Then
                Dim rng As Word.Range = par.Range
                Dim w As String = rng.Text
                Dim blnEnableInsert As Boolean = True
                If w.Length = 1 Then
                    Dim chr As Integer = AscW(w)
                    If chr = 12 Then '改ページ
                        blnEnableInsert = False
                    End If
                End If
                If blnEnableInsert Then
                    rng.InsertBefore(strList)
                End If
            End If
        Next
        '段落番号
        For Each par As Word.Paragraph In doc.Paragraphs
            Dim strList As String = clsUtil.TrimMultiLine(par.Range.ListFormat.ListString)
            If strList <> "" Then
                par.Range.ListFormat.RemoveNumbers()
            End If
        Next
        '■"】\s*?\v"を"】\r"に置き換え
        Dim strDocText As String = doc.Content.Text
        Dim cl As MatchCollection = Regex.Matches("" & strDocText, "(】[ 　\t]*?)\x0b")
        Dim lstRep As List(Of String) = New List(Of String)
        For Each ma As Match In cl
            lstRep.Add(ma.Groups(1).Value)
        Next
        lstRep = lstRep.Distinct.ToList
        For Each strRep As String In lstRep
            Dim rngContent As Word.Range = doc.Content
            Dim fnd As Word.Find = rngContent.Find
            ' The search is a plain text find, and ^l is Word's code for a manual line break. Each
            ' match is rewritten as the same prefix plus a paragraph mark.
            fnd.MatchWildcards = False
            With fnd
                'Find する文字列
                .Text = strRep & "^l"
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindStop

                'ワイルドカードを使うと置換できない
                While .Execute() = True
                    Dim rngS As Word.Range

                    rngS = rngContent.Duplicate
                    rngS.Text = strRep & vbCr
                End While
            End With
        Next
    End Sub

    ''' <summary>
    ''' 署名者と署名者名を取得する
    ''' </summary>
    ''' <param name="spe">明細書</param>
    ''' <param name="clm">請求項</param>
    ''' <param name="smr">要約書</param>
    ''' <param name="blnSignOn">署名者を含めることを指定</param>
    ''' <param name="twlAll">全文書のそれまでの文字列</param>
    ''' <param name="strSepSignName">署名者名と氏名の区切り</param>
    ''' <param name="strEachSignsSeparator">複数署名者の間の区切り</param>
    ''' <returns>署名者と署名者名</returns>
    Public Shared Function GetSignNameData(ByVal spe As clsPatStory_DocCommon.SpecificationData,
                                           ByVal clm As clsPatStory_DocCommon.ClaimData,
                                           ByVal smr As clsPatStory_DocCommon.SummaryData,
                                           ByVal blnSignOn As Boolean,
                                           Optional ByVal twlAll As clsPatStory_DocCommon.TextWordList = Nothing,
                                           Optional ByRef strSepSignName As String = "　",
                                           Optional ByRef strEachSignsSeparator As String = vbNewLine) As List(Of DocWordData)

        Dim lst As New List(Of DocWordData)
        Dim lstAll As New List(Of clsPatStory_DocCommon.PSItemData)
        ' Only STATEMENT items of the specification, every claim item and ABSTRACT items of the
        ' summary are scanned, in that order. Inputs that are Nothing are skipped.
        If spe IsNot Nothing Then lstAll.AddRange(spe.SpecificationItemList.FindAll(Function(ps) ps.ID = "STATEMENT"))
        If clm IsNot Nothing Then lstAll.AddRange(clm.ClaimList)
        If smr IsNot Nothing Then lstAll.AddRange(smr.SummaryList.FindAll(Function(ps) ps.ID = "ABSTRACT"))

        ' When signs are on, the first SIGN item is moved to the front, so its names are added to
        ' twlAllCln before any text items are parsed.
        If blnSignOn Then
            Dim psFirstSign As clsPatStory_DocCommon.PSItemData = lstAll.Find(Function(ps) ps.ID = "SIGN")

            If psFirstSign IsNot Nothing Then
                lstAll.Remove(psFirstSign)
                lstAll.Insert(0, psFirstSign)
            End If
        End If

        Dim lstSignNameInfo As New List(Of SignNameInfo)
        Dim twlAllCln As New List(Of String)
        ' Non-empty words from twlAll seed the word list that is passed to GetSignListFromDocText.
        ' Names read from SIGN items are appended to it as the loop runs.
        If twlAll IsNot Nothing Then twlAllCln.AddRange(twlAll.WordList.FindAll(Function(ps) ps <> ""))


        For Each ps As clsPatStory_DocCommon.PSItemData In lstAll
            Dim strDocID As String = ps.DocID
            Dim strID As String = ps.ID
            Dim strText As String = ps.TEXT

            Dim lstSign As List(Of SignWord) = Nothing
            ' A SIGN item is parsed from its item name and text joined by LF. Its separators go
            ' back to the caller through the ByRef parameters. If either separator is empty, both
            ' are reset to a full-width space and a newline.
            If strID = "SIGN" AndAlso blnSignOn Then
                lstSign = New List(Of SignWord)
                Dim sei As New clsPatStory_DocCommon.SignExplainInfo(ps.ItemName & vbLf & ps.TEXT, False)
                Dim lstSignNameInfo2 As List(Of KeyValuePair(Of String, String)) = sei.GetSignNameList(True)
                If lstSignNameInfo2.Count > 0 Then
                    strSepSignName = sei.SignNameSeparator
                    strEachSignsSeparator = sei.EachSignsSeparator()

                    If strSepSignName = "" OrElse strEachSignsSeparator = "" Then
                        strSepSignName = "　"
                        strEachSignsSeparator = vbNewLine
                    End If

                    For Each kvp As KeyValuePair(Of String, String) In lstSignNameInfo2
                        Dim key As String = kvp.Key
                        ' Trailing whitespace is trimmed from the name stored in the SignWord, but
                        ' the untrimmed value is what is added to the word list.
                        Dim value As String = Regex.Replace("" & kvp.Value, "\s+$", "")
                        lstSign.Add(New SignWord(value, key))
                        twlAllCln.Add(kvp.Value)
                    Next
                End If
            Else
                lstSign = clsPatStory_DocCommon.GetSignListFromDocText(New FirstSampleSignName,
                                                                       strText,
                                                                       twlAllCln,
                                                                       False,
                                                                       False)
            End If

            For Each sgn As SignWord In lstSign
                Dim blnFirst As Boolean = False

                Dim strSign As String = sgn.Sign
                Dim strName As String = sgn.Word
                If strName <> "" Then
                    ' A placeholder name is appended to the sign text so ListSignData can parse it
                    ' as a sign-name line. Each SignData without an error becomes its own
                    ' word/sign entry.
                    Dim li As New clsPatStory_DocCommon.ListSignData(strSign & "　ダミー", vbLf, "　", False)
                    For Each si As clsPatStory_DocCommon.SignData In li.List.Where(Function(p) Not p.Err)
                        Dim wd As New DocWordData(strName, sgn.Count, si.Sign)
                        ' Entries are merged on the (word, sign) pair, so lst holds one entry per
                        ' pair with the counts added up.
                        Dim dw As DocWordData = lst.Find(Function(pd) pd.Word = wd.Word AndAlso
                                                                      pd.Sign = wd.Sign)
                        If dw Is Nothing Then
                            lst.Add(wd)
                        Else
                            dw.AddCount(wd.WordCount)
                        End If

                        Dim strSign2 As String = si.Sign

                        AddSignName(lstSignNameInfo, ps.DocID, strSign2, strName, strSign)

                        blnFirst = blnFirst OrElse strSign2 = strSign
                    Next

                    ' If no parsed sign equals the original sign text, including when every parsed
                    ' entry had an error, the original sign is also recorded once.
                    If Not blnFirst Then
                        AddSignName(lstSignNameInfo, ps.DocID, strSign, strName, strSign)
                        Dim wd As New DocWordData(strName, sgn.Count, strSign)

                        Dim dw As DocWordData = lst.Find(Function(pd) pd.Word = wd.Word AndAlso
                                                                      pd.Sign = wd.Sign)
                        If dw Is Nothing Then
                            lst.Add(wd)
                        Else
                            dw.AddCount(wd.WordCount)
                        End If
                    End If
                End If
            Next
        Next

        Return lst
    End Function

    ''' <summary>
    ''' Entries are keyed by the (sign, name) pair. A new pair stores the name joined with the
    ''' original sign text, plus the document ID. A repeat pair appends both to the existing entry
    ''' instead of adding a duplicate.
    ''' </summary>
    Private Shared Sub AddSignName(ByVal lstSignNameInfo As List(Of SignNameInfo),
                                   ByVal strDocID As String,
                                   ByVal strSign As String,
                                   ByVal strName As String,
                                   ByVal strOriginalSignText As String)
        Dim strSign2 As String = strSign
        Dim strName2 As String = strName


        Dim sni As SignNameInfo = Nothing
        Dim sName As String = strName2 & strOriginalSignText
        sni = lstSignNameInfo.Find(Function(p) p.Sign = strSign2 AndAlso p.Name = strName2)
        If sni Is Nothing Then
            lstSignNameInfo.Add(New SignNameInfo(strSign2, strName2, sName, strDocID))
        Else
            sni.AddOriginalSignName(sName)
            sni.AddTargetDocID(strDocID)
        End If
    End Sub


#End Region

#Region "文字列置換条件"
    ''' <summary>
    ''' 貼り付けた位置の条件を設定する
    ''' </summary>
    ''' <param name="rng">対象のRange</param>
    ''' <param name="clr">色 既定値 = wdBlue</param>
    Public Shared Sub SetPasteRangeCond(ByVal rng As Word.Range, Optional ByVal clr As Word.WdColorIndex = Word.WdColorIndex.wdBlue)
        ' The pasted range is coloured (blue by default), then collapsed to its end and selected,
        ' so the cursor lands just after the pasted text.
        rng.Font.ColorIndex = clr
        rng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
        rng.Select()
    End Sub
#End Region

#Region "オートナンバーリング"
    ''' <summary>
    ''' Link解除できないフィールドコードが存在するか
    ''' </summary>
    Public Shared Function ExistUnavailableFields(ByVal oDoc As Word.Document) As Boolean
        ' The first AUTONUM, AUTONUMLGL or AUTONUMOUT field is selected before True is returned,
        ' so that field is highlighted in the document. The SEQ-only unlink in
        ' ReplaceAutoParFmtToText does not convert these types.
        For Each fld As Word.Field In oDoc.Fields
            Select Case fld.Type
                Case Word.WdFieldType.wdFieldAutoNum, _
                     Word.WdFieldType.wdFieldAutoNumLegal, _
                     Word.WdFieldType.wdFieldAutoNumOutline
                    fld.Select()
                    Return True
            End Select
        Next

        Return False
    End Function
    ''' <summary>
    ''' フィールドコードが存在するか
    ''' </summary>
    Public Shared Function ExistFields(ByVal rng As Word.Range) As Boolean
        ' The first field in the range, of any type, is selected and True is returned. A range
        ' without fields returns False.
        For Each fld As Word.Field In rng.Fields
            fld.Select()
            Return True
        Next

        Return False
    End Function

#End Region
End Class

' Serves a Word add-in with four jobs: finding which document item holds the caret, pasting HTML
' into Word through a hidden browser control and the clipboard, inserting application data items
' in a fixed order, and collecting images together with their labels. HTML pasting runs in three
' steps: PasteHtml fills the browser body, then the control's thread selects all, copies, waits
' for the clipboard, and pastes at a target item or at the selection. CreateApplicationDoc makes
' sure an APPLICATION section exists, then calls InsertAppData once per item inside a single undo
' record. Image collection saves a flattened copy of the document to a temp folder and parses its
' package XML.
Imports SuppWriter.clsPatStory_Common_BL
Imports SuppWriter.clsPatStoryW_BL
Imports SuppWriter.clsUtil
Imports SuppWriter.clsPatStory_DocCommon
Imports System.Threading
Imports SuppWriter.clsPatStory_Msg
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports SuppWriter.clsPatStoryW_BL.DocRange
Imports System.Web

Partial Public Class clsPatStoryW_BL
#Region "定数"
#End Region

#Region "Public関数"
#Region "カーソルのあるアイテムのID"
    ''' <summary>
    ''' Returns "CLAIM" when the caret lies in the claim range, otherwise the ID of the first
    ''' specification item that holds it, otherwise "". Claims are checked first, so they win if
    ''' ranges overlap.
    ''' </summary>
    Public Shared Function GetItemIDByCarret(oWin As Word.Window) As String
        Dim strID = ""
        Dim drTarget As DocRange = New DocRange(oWin, False)

        Dim oSel = oWin.Selection
        Dim rngCarret = oSel.Range
        ' Only the selection start is used, so a selection that spans items is credited to the
        ' item where it starts.
        Dim intStart = rngCarret.Start

        'クレームの確認
        Dim rngClaim = drTarget.GetDocRange("CLAIM",
                                               ItemRangeInfo.RANGE_TYPE.All,
                                               False,
                                               False,
                                               TOKU_JITSU_TYPE.None)
        If rngClaim IsNot Nothing Then
            If IsCarretInItem(rngClaim, intStart) = True Then
                '位置がクレーム内ならIDをCLAIMとする。
                strID = "CLAIM"
            End If
        End If

        If strID = "" Then
            '明細内なら、その明細のID
            Dim iriSpec = drTarget.SpecItemRangeList.Find(Function(iri) (IsCarretInItem(iri.ItemRange, intStart)))
            If iriSpec IsNot Nothing Then
                strID = iriSpec.ID
            End If
        End If

        Return strID
    End Function
#End Region

#Region "HTMLを貼り付け"
    ''' <summary>
    ''' With blnRemoveSign, each sign that follows its word is stripped from the HTML even when tags
    ''' split the characters. The HTML then goes into the browser body and is pasted through the
    ''' clipboard on the control's thread.
    ''' </summary>
    Public Shared Sub PasteHtml(oWin As Word.Window, wbWork As WebBrowser,
                                strHtml As String,
                                blnAddTargetItem As Boolean,
                                Optional strTargetID As String = "",
                                Optional blnRemoveSign As Boolean = False)
        If blnRemoveSign = True Then
            '符号の消去

            'テキストのみにする
            Dim strText = Regex.Replace("" & strHtml, TAG_PTN, "")

            '一番目に書き出されたワードを含む符号
            Dim lstSign As List(Of SignWord) = GetSignListFromDocText(New FirstSampleSignName(), strText, Nothing, True, False)

            '置換するワードとタグを除去したテキスト
            '一番目に書き出されたワードのKey:置換対象のワード, Value:タグを除去したテキスト
            Dim enumSign = (lstSign.Select(Function(s) New KeyValuePair(Of String, String)(s.Word, s.Sign)).Distinct())

            '長いもの順
            enumSign = enumSign.OrderByDescending(Function(kv) kv.Key.Length)

            '置換
            For Each kv As KeyValuePair(Of String, String) In enumSign
                Dim strBeforeText As String = kv.Key
                Dim strAfterText As String = kv.Value

                '置換対象のワード WORD(タグ)*
                Dim strTargtPtn = GetWordPtnIncludeTag(strBeforeText & strAfterText)

                'HTMLの置換
                strHtml = Regex.Replace("" & strHtml, strTargtPtn, strBeforeText)

            Next
        End If

        Dim bodyWork = wbWork.Document.Body
        ' The body must be set before the Invoke below, because SetHtmlToClipBoard selects and
        ' copies whatever the body holds.
        bodyWork.InnerHtml = strHtml

        'コントロールのスレッドで実行
        wbWork.Invoke(New Action(Of Word.Window, WebBrowser, Boolean, String)(AddressOf SetHtmlToClipBoard), oWin, wbWork, blnAddTargetItem, strTargetID)

    End Sub
#End Region

#Region "出願業務作業中文書を作成"
    ''' <summary>
    ''' Builds the application section from data text. It aborts with a warning if the data reports
    ''' an error, and it groups every insertion into one undo step.
    ''' </summary>
    Public Shared Sub CreateApplicationDoc(oWin As Word.Window, strDataText As String)

        'Nothingの場合は処理しない
        If oWin Is Nothing Then Return

        'メッセージ表示用のウィンドウ
        Dim wWin As WordWindow = New WordWindow(WordHanleUtility.GetHandleByWordWindow(oWin))

        'XMLを読み込む
        Dim appii As AppItemInfo = New AppItemInfo(strDataText)

        Dim strErr = appii.ErrMsg
        If strErr <> "" Then
            ShowMsg(wWin, MSG_TYPE.WAR, "中断", strErr)
            Return
        End If

        Dim docWork As DocRange = New DocRange(oWin, False)
        ' When the data carries no type, the type of the current document is used to create the
        ' section heading.
        If appii.TokuJitsuType = TOKU_JITSU_TYPE.None Then
            appii.TokuJitsuType = docWork.TokuJitsuType
        End If

        '１回のUndoにする
        Dim ur = oWin.Application.UndoRecord
        ' The custom undo record makes all insertions undo as one step. The Finally block closes
        ' it even if an insertion throws.
        ur.StartCustomRecord("clsPatStoryW_BL.CreateApplicationDoc")
        Try

            '出願を作成する範囲がない場合、作成
            Dim rngApp = docWork.GetDocRange("APPLICATION", ItemRangeInfo.RANGE_TYPE.All, False, False, TOKU_JITSU_TYPE.None)
            If rngApp Is Nothing Then
                ' The arguments differ from the lookup above. This call is expected to create the
                ' section heading, which is then marked with the blue working colour.
                rngApp = docWork.GetDocRange("APPLICATION", ItemRangeInfo.RANGE_TYPE.Name, True, True, appii.TokuJitsuType)
                SetPasteRangeCond(rngApp, Word.WdColorIndex.wdBlue)

                'ドキュメントの再取得
                docWork = New DocRange(oWin, False)
            End If

            'ドキュメントの再取得
            docWork = New DocRange(oWin, False)

            Dim strItemID As String = ""

            '整理番号
            strItemID = "SEIRI_NO"
            InsertAppData(oWin, appii, strItemID)

            '特殊記載事項
            strItemID = "SPECIAL_NOTE"
            InsertAppData(oWin, appii, strItemID)

            '提出日
            strItemID = "SUBMIT_DATE"
            InsertAppData(oWin, appii, strItemID)

            '提出先
            strItemID = "SUBMIT_ADDESSEE"
            InsertAppData(oWin, appii, strItemID)

            '国際の場合の原出願
            strItemID = "ORIGINAL_APPLICATION"
            InsertAppData(oWin, appii, strItemID)

            'IPC
            strItemID = "IPC"
            InsertAppData(oWin, appii, strItemID)

            '発明者
            strItemID = "INVENTOR"
            InsertAppData(oWin, appii, strItemID)

            '出願人
            strItemID = "APPLICANT"
            InsertAppData(oWin, appii, strItemID)

            '代理人
            strItemID = "AGENT"
            InsertAppData(oWin, appii, strItemID)

            '代理人選任日
            strItemID = "AGENT_APPOINT"
            InsertAppData(oWin, appii, strItemID)

            '優先権
            strItemID = "PRIORITY"
            InsertAppData(oWin, appii, strItemID)

            '優先権主張日
            strItemID = "PRIORITY_PARIS"
            InsertAppData(oWin, appii, strItemID)

            '手数料の表示
            strItemID = "FEE_PAYMENT"
            InsertAppData(oWin, appii, strItemID)

            '提出物件目録
            strItemID = "LETTER_NO"
            InsertAppData(oWin, appii, strItemID)

        Finally
            ur.EndCustomRecord()

        End Try

    End Sub
#End Region

#Region "２つの範囲が交わるかを返す"
    ''' <summary>
    ''' Returns False if either range is Nothing. Otherwise it compares the second range's bounds
    ''' against the first.
    ''' </summary>
    Public Shared Function IntersectRange(rng1 As Word.Range, rng2 As Word.Range) As Boolean
        If rng1 Is Nothing OrElse rng2 Is Nothing Then Return False
        Return IntersectRange(rng1, rng2.Start, rng2.End)
    End Function

    ''' <summary>
    ''' Treats ranges as half-open. [5,10) against [10,15) gives False because End 10 &lt;= start
    ''' 10. A zero-length point 7 against [5,10) gives True.
    ''' </summary>
    Public Shared Function IntersectRange(rng As Word.Range, intStart As Integer, intEnd As Integer) As Boolean
        If rng Is Nothing Then Return False

        If rng.End <= intStart OrElse intEnd <= rng.Start Then Return False

        Return True
    End Function
#End Region

#Region "２つの範囲が交わる範囲を返す"
    ''' <summary>
    ''' Duplicate leaves rng1 unchanged. For example, [5,12) and [8,20) return a new range [8,12).
    ''' The result is Nothing when the ranges do not overlap.
    ''' </summary>
    Public Shared Function GetIntersectRange(rng1 As Word.Range, rng2 As Word.Range) As Word.Range
        If IntersectRange(rng1, rng2) Then
            Dim rngReturn = rng1.Duplicate

            Dim intStart = Math.Max(rng1.Start, rng2.Start)
            Dim intEnd = Math.Min(rng1.End, rng2.End)

            rngReturn.SetRange(intStart, intEnd)

            Return rngReturn
        End If

        Return Nothing
    End Function
#End Region

#Region "クリップボードコピーが終わるまでカレントスレッドを停止"
    ''' <summary>
    ''' Blocks the calling thread for about 75 ms, with message pumping before and after, so
    ''' clipboard work queued by the OS can finish.
    ''' </summary>
    Public Shared Sub WaitForClipBoardCopy()
        '停止前にOSに処理をさせる為
        Application.DoEvents()

        '75ミリ秒停止
        Thread.Sleep(75)

        '停止後にOSに処理をさせる為
        Application.DoEvents()

    End Sub
#End Region

#End Region

#Region "Private関数"
#Region "単語 【WORD】 => 【WORD】(<[^>]+>)*"
    ''' <summary>
    ''' Escapes each character and follows it with zero or more tags. "ab" becomes a(TAG)*b(TAG)*,
    ''' so tags after the last character are matched and removed too. Mid is 1-based, which is why
    ''' the loop runs from 1 to Length.
    ''' </summary>
    Private Shared Function GetWordPtnIncludeTag(strText As String) As String
        Dim strReturn = ""

        For intIdx = 1 To strText.Length
            strReturn &= Regex.Escape(Mid(strText, intIdx, 1)) & "(" & TAG_PTN & ")*"
        Next

        Return strReturn
    End Function
#End Region

#Region "クリップボードにHtmlをコピーしてからペースト"
    ''' <summary>
    ''' Must run on the browser control's thread. The waits around Copy let the selection settle and
    ''' the clipboard fill before Word reads it.
    ''' </summary>
    Private Shared Sub SetHtmlToClipBoard(oWin As Word.Window, wbWork As WebBrowser, blnAddTargetItem As Boolean, strTargetID As String)
        '全て選択
        wbWork.Document.ExecCommand("SelectAll", False, Nothing)

        '１度クリップボードにコピー OSに任せる
        WaitForClipBoardCopy()
        wbWork.Document.ExecCommand("Copy", False, Nothing)

        WaitForClipBoardCopy()

        '貼り付き処理
        PasteClipBoardHtml(oWin, blnAddTargetItem, strTargetID)

    End Sub
#End Region

#Region "クリップボードのHtmlをWordにペースト"
    ''' <summary>
    ''' Pastes clipboard HTML either after a named target item or at the current selection. A
    ''' full-width space is added first when the caret is at a paragraph start. The pasted span is
    ''' then marked blue and scrolled into view, all as one undo step.
    ''' </summary>
    Private Shared Sub PasteClipBoardHtml(oWin As Word.Window, blnAddTargetItem As Boolean, Optional strTargetID As String = "")

        '１回のUndoにする
        Dim ur = oWin.Application.UndoRecord
        ur.StartCustomRecord("clsPatStoryW_BL.PasteClipBoardHtml")
        Try
            '貼り付け先の項目を指定された場合、その項目の後に追加する
            If blnAddTargetItem = True Then
                Dim drTarget As DocRange = New DocRange(oWin, False)

                Dim rngTarget As Word.Range = Nothing

                Select Case strTargetID
                    Case ""
                        ' An empty target ID with blnAddTargetItem set returns without pasting.
                        ' The Finally block still closes the undo record.
                        Return
                    Case "CLAIM" 'クレーム一覧

                        '貼り付ける項目にレンジを取得
                        rngTarget = drTarget.GetDocRange("CLAIM",
                                                         ItemRangeInfo.RANGE_TYPE.All,
                                                         True,
                                                         False,
                                                         TOKU_JITSU_TYPE.None)
                        ' The True argument lets the lookup supply the claim range. Its result is
                        ' also the anchor that the paste position is taken from.
                        If rngTarget Is Nothing Then Return

                        'ドキュメントの再取得
                        drTarget = New DocRange(oWin, False)

                        Dim rngClaim = drTarget.GetDocRange("CLAIM",
                                                            ItemRangeInfo.RANGE_TYPE.Text,
                                                            False,
                                                            False,
                                                            TOKU_JITSU_TYPE.None)

                        'クレーム一覧の範囲が取得できて、さらに最後が改行でない場合
                        If rngClaim IsNot Nothing AndAlso
                            Regex.IsMatch("" & rngClaim.Text, "\r+$") = False Then
                            rngTarget.InsertParagraphAfter()
                            rngTarget.Move(Word.WdUnits.wdParagraph)

                        End If

                    Case Else
                        '貼り付ける項目にレンジを取得
                        Dim rngSpec = drTarget.GetDocRange("SPECIFICATION",
                                                           ItemRangeInfo.RANGE_TYPE.All,
                                                           True,
                                                           False,
                                                           TOKU_JITSU_TYPE.None)
                        If rngSpec Is Nothing Then Return

                        'ドキュメントの再取得
                        drTarget = New DocRange(oWin, False)

                        ' First tries with True. If that yields nothing, the item list is rebuilt
                        ' and an existing item is looked up with False.
                        rngTarget = drTarget.GetSpecItemRange(strTargetID,
                                                              ItemRangeInfo.RANGE_TYPE.All,
                                                              True)
                        If rngTarget Is Nothing Then
                            drTarget = New DocRange(oWin, False)
                            '作成できない場合、既存の項目を取得する
                            rngTarget = drTarget.GetSpecItemRange(strTargetID,
                                                                  ItemRangeInfo.RANGE_TYPE.All,
                                                                  False)
                            If rngTarget Is Nothing Then Return

                        End If

                        ' The paste always goes into a new paragraph after the specification item.
                        rngTarget.InsertParagraphAfter()
                        rngTarget.Move(Word.WdUnits.wdParagraph)

                End Select


                '貼り付け範囲に書き込み
                Dim rngCursol = rngTarget.Duplicate
                ' Collapsing to the end and selecting it routes the paste below through the
                ' Selection.
                rngCursol.Collapse(Word.WdCollapseDirection.wdCollapseEnd)

                rngCursol.Select()

            End If

            Dim oSel = oWin.Selection

            'Wordへ貼り付け
            Dim rng = oSel.Range
            Dim leParas = oSel.Paragraphs

            Dim blnNotLast As Boolean = False
            ' Only the first paragraph is examined. The range from its start to the caret is empty
            ' exactly when the caret sits at the paragraph start. Both branches leave the loop
            ' after one pass.
            For Each para As Word.Paragraph In leParas
                Dim rngTarget = para.Range
                rngTarget.End = rng.Start

                If rngTarget.Text = "" Then
                    Exit For
                End If

                blnNotLast = True

                Exit For
            Next

            '段落の先頭の場合、全角スペースを入れる
            If blnNotLast = False Then
                ' The space is written before intStart is taken, so it stays outside the range
                ' marked as pasted.
                rng.Text = "　"
                rng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                rng.Select()

            End If

            '貼り付け
            Dim oSelPaste = oWin.Selection

            ' Word leaves the caret after pasted content, so the span from the recorded start to
            ' the new caret start is the pasted text.
            Dim intStart = oSelPaste.Start
            oSelPaste.PasteAndFormat(Word.WdRecoveryType.wdFormatSurroundingFormattingWithEmphasis)

            Dim oSelEnd = oWin.Selection

            Dim intEnd = oSelEnd.Start
            Dim rngPaste = oSelEnd.Range
            rngPaste.SetRange(intStart, intEnd)

            'ソフト拡張属性（作業中カラー）指定
            SetPasteRangeCond(rngPaste, Word.WdColorIndex.wdBlue)

            '画面がずれないようにスクロール
            oWin.ScrollIntoView(rngPaste)

        Finally
            'Undo記録終了
            ur.EndCustomRecord()
        End Try

    End Sub
#End Region

#Region "キャレットがアイテム内にあるか"
    ''' <summary>
    ''' Widens the item's end one character at a time while TrimMultiLine still gives the same text.
    ''' This absorbs trailing blanks and breaks, and stops when Word refuses to grow End. For
    ''' example, an item [100,120) followed by two blanks gets intEnd 122, so caret 121 counts as
    ''' inside and caret 122 does not.
    ''' </summary>
    Private Shared Function IsCarretInItem(rngTarget As Word.Range, intStart As Integer) As Boolean
        If rngTarget Is Nothing Then Return False

        Dim strText As String = clsUtil.TrimMultiLine(rngTarget.Text)

        '末尾の空白を含めた範囲の終了位置
        Dim rngWork = rngTarget.Duplicate
        Dim intEnd = rngWork.End
        Do
            rngWork.End = intEnd + 1
            If clsUtil.TrimMultiLine(rngWork.Text) <> strText OrElse
                rngWork.End < intEnd + 1 Then Exit Do

            intEnd += 1
        Loop

        '範囲外なら
        If rngTarget.Start > intStart OrElse
            intEnd <= intStart Then
            Return False
        End If

        Return True

    End Function
#End Region

#Region "出願データを挿入"
    ''' <summary>
    ''' Inserts one data item. It does nothing when the key is missing, the text is blank, or the
    ''' item is SUBMIT_ADDESSEE and already present. LETTER_NO is looked up in the document under
    ''' the ID DOC_LIST.
    ''' </summary>
    Private Shared Sub InsertAppData(oWin As Word.Window, aii As AppItemInfo, strItemID As String)
        Dim dicItemText = aii.ItemTextDic

        If Not dicItemText.ContainsKey(strItemID) Then Return

        '該当箇所にデータを挿入
        Dim strText As String = dicItemText(strItemID)

        '空文字の場合、追加しない
        If clsUtil.TrimMultiLine(strText) = "" Then Return

        Dim strApplyType As String = strItemID

        If strItemID = "LETTER_NO" Then
            strApplyType = "DOC_LIST"
        End If

        Dim lstItemID As List(Of String) = aii.ItemOrderList
        Dim drTarget As DocRange = New DocRange(oWin, False)

        Dim lstApp = drTarget.AppItemRangeList

        '指定アイテムが既にある場合
        Dim iriApp = lstApp.Find(Function(iri) (iri.ID = strApplyType))

        Dim strInsert As String = strText
        Dim rngAppend As Word.Range = Nothing
        If iriApp Is Nothing Then
            Dim rngForward As Word.Range = Nothing

            '無い場合、挿入位置を検索
            Dim IdxSelf = lstItemID.FindIndex(Function(s As String) (s = strApplyType))
            If IdxSelf >= 0 Then
                '前にあるアイテムを降順に検索
                For idxForward = IdxSelf To 0 Step -1
                    Dim strForward = lstItemID(idxForward)

                    '同じタイプがある場合
                    Dim iriExist = lstApp.Find(Function(iri) (iri.ID = strForward))
                    If iriExist IsNot Nothing Then
                        rngForward = iriExist.ItemRange
                        Exit For
                    End If
                Next
            End If

            If rngForward Is Nothing Then
                '前にない場合見出しの後
                rngForward = drTarget.GetDocRange("APPLICATION", ItemRangeInfo.RANGE_TYPE.Name, False, False, TOKU_JITSU_TYPE.None)
            End If

            '提出物件の目録の場合、テンプレートの見出しを付ける
            If strItemID = "LETTER_NO" Then
                ' A new LETTER_NO block gets its heading from the template text, from 【提出物件の目録】 to
                ' the end with trailing whitespace trimmed, followed by a newline. If the template
                ' lacks that heading, nothing is inserted.
                Dim strTemplate As String = drTarget.GetDocTemplete("APPLICATION", False, aii.TokuJitsuType)
                Dim mtch As Match = Regex.Match("" & strTemplate, "【提出物件の目録】[\S\s]+$")

                If mtch.Success = False Then
                    'テンプレートから失敗
                    Return
                End If

                strInsert = Regex.Replace("" & mtch.Value, "\s+$", "") & vbNewLine & strInsert
            End If

            '見出しの次の段落の後
            rngAppend = rngForward.Duplicate
            ' A new paragraph after the anchor keeps the anchor item's text intact. Move places
            ' the range inside the new paragraph.
            rngAppend.InsertParagraphAfter()
            rngAppend.Move(Word.WdUnits.wdParagraph)

        Else
            If strItemID = "SUBMIT_ADDESSEE" Then
                '提出先の場合、挿入しない
                Return

            ElseIf strItemID = "LETTER_NO" Then
                '提出物件の目録
                rngAppend = iriApp.ItemRange.Duplicate
                rngAppend.InsertParagraphAfter()
                rngAppend.Move(Word.WdUnits.wdParagraph)

            Else
                '項目の配置を取得
                Dim drItem = modSuppWriter.m_dtDocItem.AsEnumerable().Where(Function(r) r("ITEM_TYPE").ToString() Like strApplyType).FirstOrDefault()
                If drItem Is Nothing Then Return

                Dim strAlign As String = CStr(drItem("DATA_ALIGN"))

                rngAppend = iriApp.NameRange.Duplicate

                ' For a heading-only layout, the text goes right after the existing heading, and
                ' its own leading 【…】 heading is removed so it does not appear twice.
                If strAlign = 2 Then
                    '見出しのみのタイプなら
                    '見出しの後
                    rngAppend.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                    strInsert = Regex.Replace("" & strInsert, "^【[^】]+】", "")

                Else
                    '見出しの前にコピー
                    rngAppend.InsertParagraphBefore()
                    ' Otherwise the text goes into a new paragraph before the existing item's
                    ' heading, so it precedes the old content.
                    rngAppend.Move(Word.WdUnits.wdParagraph, -1)  'Wordのデフォルト設定だとInsertParagraphBeforeは前段落にスタイル、書式がコピーされる為、終了位置に移動させる

                End If

            End If

        End If

        'テキストの挿入
        rngAppend.Text = strInsert

        '挿入範囲に拡張属性与える
        SetPasteRangeCond(rngAppend, Word.WdColorIndex.wdBlue)

    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Collects images of one kind (figure, table, math or chemical) whose bracketed label, such as
    ''' 【図1】, is directly followed by an image in the chosen section texts. It returns each image's
    ''' item ID, label suffix and file path in the temp folder.
    ''' </summary>
    Public Shared Function GetImageListInDoc(oWin As Microsoft.Office.Interop.Word.Window,
                                             typ As IMAGE_TYPE) As List(Of ImageInDoc)
        Dim lstReturn As New List(Of ImageInDoc)

        '対象の画像の拡張子
        Dim strTargetExt As String = "(jpeg|jpg|png|gif|bmp|emf|tiff|tif)"

        '図表数式の形式と図番号の関連を示す文字列求める
        Dim strTerm As String = ""
        ' The term is the label prefix matched later. Chemical images are limited to emf files. An
        ' unknown type returns an empty list.
        Select Case typ
            Case IMAGE_TYPE.Figure
                strTerm = "図"
            Case IMAGE_TYPE.Table
                strTerm = "表"
            Case IMAGE_TYPE.Math
                strTerm = "数"
            Case IMAGE_TYPE.Chem
                strTargetExt = "emf"
                strTerm = "化"
            Case Else
                Return lstReturn
        End Select

        '一時的なフォルダに文章を保存してそのフォルダに接続
        Using tf = New TempFolder
            Dim strTempPath = tf.CurrentPath

            'ユーザーの選択を保存
            Dim oSel = oWin.Selection
            ' Saved because Documents.Add activates the new window. The selection is restored
            ' after the copy closes.
            Dim rngStart = oSel.Range

            '新規文章を作成
            Dim docRet = oWin.Application.Documents.Add()
            Dim winRet = docRet.ActiveWindow
            Dim selRet = winRet.Selection

            Dim rngDest = docRet.Content
            Dim docSrc = oWin.Document
            Dim rngSource = docSrc.Content
            ' FormattedText copies content with formatting and revisions into a scratch document,
            ' so the user's document is not altered.
            rngDest.FormattedText = rngSource

            '変更をすべて承諾
            winRet.View.ShowRevisionsAndComments = False
            ' Accepting all revisions and turning tracking off makes the saved XML hold the final
            ' text, without separate inserted or deleted runs.
            docRet.AcceptAllRevisions()

            docRet.TrackRevisions = False


            For Each img As Word.InlineShape In docRet.InlineShapes
                If img.Type = Word.WdInlineShapeType.wdInlineShapeLinkedPicture Then
                    'リンク画像を文章に保存する
                    Try
                        ' Making a linked picture save with the document puts its file in the
                        ' package. Failures are ignored, and such images then have no file to
                        ' resolve.
                        img.LinkFormat.SavePictureWithDocument = True

                    Catch ex As Exception

                    End Try
                End If
            Next

            '新規作成した文章を一時フォルダに保存
            Dim strDocPath As String = Path.Combine(strTempPath, "test.docx")
            ' Saved as .docx, which is a zip package, and closed without prompting. The package is
            ' unpacked below.
            docRet.SaveAs(strDocPath, Word.WdSaveFormat.wdFormatXMLDocument)
            docRet.Close(Word.WdSaveOptions.wdDoNotSaveChanges)

            'ユーザーの選択を元に戻す
            rngStart.Select()

            '文章を一時フォルダに解凍
            ZipFile.ExtractToDirectory(strDocPath, strTempPath)

            '画像id↔パス関連を取得
            Dim dsRLink As New DataSet

            dsRLink.ReadXml(Path.Combine(strTempPath, "word\_rels\document.xml.rels"))
            Dim dtRRelationship As DataTable = dsRLink.Tables("Relationship")

            ' Only relationships whose Target ends in an accepted extension are kept. For example,
            ' Target media/image1.png becomes word\media\image1.png. When an Id repeats, the first
            ' entry is kept.
            Dim rowsLinks = From rrRow As DataRow In dtRRelationship.Rows
                            Where Regex.IsMatch("" & rrRow("Target"), "\." & strTargetExt & "$", RegexOptions.IgnoreCase)

            Dim dicLink As New Dictionary(Of String, String)

            For Each rrRow As DataRow In rowsLinks.ToArray
                Dim strID As String = "" & rrRow("Id")

                If dicLink.ContainsKey(strID) = False Then
                    Dim strPath As String = Path.Combine("word", Replace("" & rrRow("Target"), "/", "\"))
                    dicLink.Add(strID, strPath)
                End If
            Next

            'document.xmlを取得して画像をマーク
            Dim strDocument As String = Nothing
            Using sr As New StreamReader(Path.Combine(strTempPath, "word\document.xml"))
                strDocument = sr.ReadToEnd
            End Using

            ' The attributes of each image tag are wrapped in marker strings. This lets the
            ' relationship ID survive the tag stripping below and stay next to the label text.
            strDocument = Regex.Replace("" & strDocument,
                                        "<(v:imagedata|a:blip)\s+(?<ATTR>[^>]+)>",
                                        "＃＄％＆＃＄％＆${ATTR}＆＃％＄＆＃％＄",
                                        RegexOptions.IgnoreCase)

            'フィールドコードを除去し、文章をテキストに変換
            strDocument = Regex.Replace("" & strDocument, "<w:instrText(\s+([^>]+))?>[\s\S]*?</w:instrText>", "")

            strDocument = Regex.Replace("" & strDocument, TAG_PTN, "", RegexOptions.IgnoreCase)
            ' Removing line breaks keeps each label and its marker on one line, because the
            ' non-greedy .+? in the match pattern does not cross newlines.
            strDocument = Replace(strDocument, vbLf, "")
            strDocument = Replace(strDocument, vbCr, "")

            Dim dicTexts = New Dictionary(Of String, String)
            ' Splits the plain text into sections. Tables search the specification. Math and
            ' chemical images also search the claims and summary.
            Using ddt As New clsDocText(False)
                ddt.GetDocDataFromText(strDocument, False)

                Select Case typ
                    Case IMAGE_TYPE.Table
                        '明細テキスト取得
                        dicTexts.Add("SPECIFICATION", ddt.SpecificationText(True))
                    Case IMAGE_TYPE.Chem, IMAGE_TYPE.Math
                        '明細テキスト取得
                        dicTexts.Add("SPECIFICATION", ddt.SpecificationText(True))

                        'クレーム取得
                        dicTexts.Add("CLAIM", ddt.ClaimText(True))

                        '要約取得
                        dicTexts.Add("SUMMARY", ddt.SummaryText(True))
                    Case IMAGE_TYPE.Figure
                        Dim strFigName As String = TrimMultiLine(ddt.FigureText)

                        Dim mtchFigName = Regex.Match("" & strDocument, Regex.Escape(strFigName))
                        If mtchFigName.Success Then
                            ' Mid is 1-based, so this starts at the character right after the
                            ' figure text. FIGURE then holds that text plus the rest of the
                            ' document.
                            Dim strFigText = Mid(strDocument, mtchFigName.Index + mtchFigName.Length + 1)
                            dicTexts.Add("FIGURE", strFigName & strFigText)
                        End If
                End Select

            End Using

            For Each strID As String In dicTexts.Keys
                Dim strText As String = dicTexts(strID)
                ' The groups are: opening bracket (1), term, digit and label (2), closing bracket
                ' (3), and marked image (4). Whitespace may separate the label from the image.
                Dim mtchs = Regex.Matches("" & strText,
                                         "([【\[［])(" & strTerm & "\d[^】\]］]*)([】\]］])\s*(＃＄％＆＃＄％＆.+?＆＃％＄＆＃％＄)")

                For Each mtch As Match In mtchs
                    Dim strBracketPre = mtch.Groups(1).Value
                    Dim strBracketAfter = mtch.Groups(3).Value

                    ' Pairs that AvailableBracket rejects for this item ID are skipped.
                    If AvailableBracket(strID, strBracketPre, strBracketAfter) = False Then Continue For

                    ' Strips the term. For example, 図3 gives the comment "3".
                    Dim strComment As String = Regex.Replace("" & mtch.Groups(2).Value,
                                                             "^" & strTerm, "")
                    Dim strImgTag As String = mtch.Groups(4).Value
                    ' The r:embed or r:id value is resolved through dicLink. An image is added
                    ' only if its file exists in the extracted package.
                    Dim srIn = Regex.Match("" & strImgTag, "r:(embed|id)=""(?<ATTR>[^""]+)""")
                    If srIn.Success Then
                        Dim strLinkID As String = srIn.Groups("ATTR").Value
                        If dicLink.ContainsKey(strLinkID) = True Then
                            '画像パス取得
                            Dim strImgPath = Path.Combine(strTempPath, dicLink(strLinkID))

                            If File.Exists(strImgPath) Then
                                Dim iimg = New ImageInDoc(strID, typ, strComment, strImgPath)
                                lstReturn.Add(iimg)
                            End If
                        End If
                    End If
                Next


            Next

        End Using

        Return lstReturn

    End Function

End Class

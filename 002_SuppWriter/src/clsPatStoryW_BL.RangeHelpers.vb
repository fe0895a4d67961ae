' Helpers that work on a Word document through Office interop. They check bracket characters,
' split sections into page ranges, read the picture-compression setting from the document's XML,
' search text, undo highlights, convert Word colours, build exclusion regex patterns and renumber
' table, chemical-formula and math markers. Range-based helpers work on Duplicate copies, because
' Find.Execute moves the range it runs on to each match. Both highlight removers take a dictionary
' of range to previous highlight colour and clear shading through SetBackGroundPatternColor.
' InsertFigNoInDrawing and ResetAssignedNo both build a DocRange over the window, and
' ResetAssignedNo groups all of its edits into one undo record.
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop
Imports SuppWriter.clsPatStory_Common_BL

Partial Public Class clsPatStoryW_BL

    '****************************************************************
    '機能    :可能であれば枠内開始終了文字を返す
    '検証    :
    '返り値  :True:枠内開始終了文字がある False:ない
    '
    '機能説明:
    '引数    :strDocID ドキュメントID
    '         strBStart 枠内開始文字
    '         strBEnd   枠内終了文字
    '履歴    :2015/11/26
    '****************************************************************
    Public Shared Function AvailableBracket(strDocID As String, strBStart As String, strBEnd As String) As Boolean
        ' Start and end must each be exactly one character. For SUMMARY that is an ASCII or
        ' full-width square bracket; for any other document ID it is 【 and 】.
        Dim strS As String
        Dim strE As String
        Select Case strDocID
            Case "SUMMARY"
                strS = "[\[［]"
                strE = "[\]］]"
            Case Else
                strS = "【"
                strE = "】"
        End Select
        ' Concatenating with "" turns a Nothing argument into an empty string, which fails the
        ' anchored match, so the result is False.
        If Not Regex.IsMatch("" & strBStart, "^" & strS & "$") OrElse Not Regex.IsMatch("" & strBEnd, "^" & strE & "$") Then Return False
        Return True
    End Function

    '****************************************************************
    '機能    :図面内に図面番号を挿入する
    '検証    :
    '返り値  :
    '機能説明:
    '引数    : oWin  Window
    '          enmFigNo 指定番号一覧
    '履歴    :2015/02/20
    '****************************************************************
    Public Shared Sub InsertFigNoInDrawing(ByVal oWin As Word.Window,
                                           Optional enmFigNo As IEnumerable(Of String) = Nothing)
        Dim oDoc As Word.Document = oWin.Document
        ' The work is delegated to a DocRange built over the window; enmFigNo is passed on
        ' unchanged, so Nothing reaches DocRange.InsertFigNoInDrawing as Nothing.
        Dim tmp As New SuppWriter.clsPatStoryW_BL.DocRange(oWin, False)

        tmp.InsertFigNoInDrawing(enmFigNo)
    End Sub

    '****************************************************************
    '機能    :セクションごとの範囲リストを返す
    '検証    :
    '返り値  :
    '機能説明:
    '引数    :オブジェクト
    '履歴    :2013/02/15   新規作成
    '****************************************************************
    Public Shared Function GetSectionRanges(oDoc As Word.Document) As List(Of Word.Range)
        ' Each section is cut at manual page breaks (^m) into consecutive ranges. The rest after
        ' the last break is added if it has non-blank text, cut short at a section break (^b)
        ' found inside the section. Example: a section reading A, page break, B, section break
        ' yields ranges A and B.
        Dim rngSections As New List(Of Word.Range)
        Dim oSects As Word.Sections = oDoc.Sections
        Dim [oF] As Word.Find
        For Each oSect As Word.Section In oSects
            Dim rng As Word.Range = oSect.Range
            ' The section end is captured before searching because Find can run past the section,
            ' and a match starting at or beyond it ends the loop.
            Dim intEnd As Integer = rng.End
            Dim rngS As Word.Range = rng.Duplicate
            Dim rngT As Word.Range = rng.Duplicate
            [oF] = rngT.Find
            With [oF]
                .MatchWildcards = False
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindStop
                .Text = "^m"
                .MatchFuzzy = False
                Do While [oF].Execute
                    If rngT.Start >= intEnd Then Exit Do
                    ' Each piece runs from the current start up to the break, excluding the break,
                    ' and the next piece starts just after it. Pieces before a break are added
                    ' even when empty.
                    Dim rngW As Word.Range = rngS.Duplicate
                    rngW.End = rngT.Start
                    rngS.Start = rngT.End
                    '範囲を登録
                    rngSections.Add(rngW)
                Loop
            End With
            ' A remainder holding only whitespace and line breaks is dropped, so a trailing page
            ' break adds no empty last range.
            If clsUtil.TrimMultiLine(rngS.Text) <> "" Then
                Dim rngC As Word.Range = rngS.Duplicate
                [oF] = rngC.Find
                With [oF]
                    .MatchWildcards = False
                    .Forward = True
                    .Wrap = Word.WdFindWrap.wdFindStop
                    .Text = "^b"
                    .MatchFuzzy = False
                End With
                ' Only a section break found before the section end shortens the remainder;
                ' otherwise it keeps its full extent.
                If [oF].Execute AndAlso rngC.Start < intEnd Then
                    rngS.SetRange(rngS.Start, rngC.Start)
                End If
                rngSections.Add(rngS)
            End If
        Next
        For Each r As Word.Range In rngSections

            Dim rngText As String = r.Text
            Dim match As Match = Regex.Match("" & rngText, "^[\r\n\v\f\u000e]+")
            If match.Success Then
                r.MoveStart(Word.WdUnits.wdCharacter, match.Length)
            End If
        Next
        Return rngSections
    End Function

    '****************************************************************
    '機能    :WordファイルがWordのイメージ自動圧縮設定を見て条件を満たしているか返す
    '検証    :docxのみ
    '返り値  :　条件を満たしていればtrue
    '機能説明:
    '引数    :oWin ドキュメントウィンドウ
    '       　blnShowMsg  メッセージを表示するか
    '履歴    :2016/08/05  新規作成
    '****************************************************************
    Public Shared Function IsNotAutoCompressPictures(ByVal oWin As Word.Window, Optional blnShowMsg As Boolean = True) As Boolean


        ' ret becomes True only when w:doNotAutoCompressPictures appears anywhere in the first
        ' pkg:package element of the document's flat XML. .doc files also return True; a missing
        ' element or a read failure returns False.
        Dim ret As Boolean = False

        Dim oDoc As Word.Document
        oDoc = oWin.Document
        'docの場合はイメージ自動圧縮不可なのでチェックから外します。
        If LCase(Path.GetExtension(oDoc.Name)) = LCase(".doc") Then
            Return True
        End If

        'スプラッシュ表示
        Dim owndWait As New WordWindow(WordHanleUtility.GetHandleByWordWindow(oWin))
        ' The wait form and messages are parented to the Word window handle. The Finally closes
        ' the form on every path, including the Return False in the Catch.
        Dim fWait As New frmWait(owndWait)
        fWait.ShowMsg("処理中．．．", False)
        fWait.Update()
        Try

            Try
                Dim wordDoc As Word.Document
                wordDoc = oWin.Document
                Dim rngDoc As Word.Range
                rngDoc = wordDoc.Content
                rngDoc.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                Dim xmlText As String
                xmlText = rngDoc.WordOpenXML
                Using sr As New StringReader(xmlText)
                    Dim xml As New XmlDocument()
                    ' Setting XmlResolver to Nothing stops XmlDocument from resolving external
                    ' resources while loading.
                    xml.XmlResolver = Nothing
                    xml.Load(sr)
                    ' XmlElement 取得
                    Dim pkgList As XmlNodeList = xml.GetElementsByTagName("pkg:package")
                    Dim pkg As XmlElement
                    If pkgList.Count > 0 Then
                        pkg = DirectCast(pkgList.Item(0), XmlElement)
                        Dim docnotCompress As XmlNodeList = pkg.GetElementsByTagName("w:doNotAutoCompressPictures")
                        If docnotCompress.Count > 0 Then
                            ret = True
                        End If
                    End If

                End Using
            Catch ex As Exception
                ' Any failure while reading or parsing is logged and reported, and the method
                ' returns False without also showing the compression warning below.
                clsLog.WriteLog("clsPatStoryW_BL.IsNotAutoCompressPictures", clsLog.ERR_LEVEL.ERR, ex.ToString)
                '起動時なので情報取得エラーでも進める。
                clsPatStory_Msg.ShowMsg(owndWait, clsPatStory_Msg.MSG_TYPE.WAR, "中断", "このWordのバージョンではこのWordファイル内の設定情報を読み取れません。" & vbNewLine & "処理を中断します。")
                Return False
            End Try
        Finally
            fWait.Close()
        End Try

        ' The compression warning is shown only when the element is missing and blnShowMsg is
        ' True; the .doc and error paths never reach it.
        If Not ret Then
            If blnShowMsg Then
                clsPatStory_Msg.ShowMsg(owndWait, clsPatStory_Msg.MSG_TYPE.WAR, "中断", "このファイル内のイメージが圧縮されるように設定されています。" & vbNewLine & "ファイル内のイメージを圧縮しないよう設定してください。")
            End If
        End If
        Return ret
    End Function


    '****************************************************************
    '機能    :andまたはorの位置を返す
    '検証    :
    '返り値  :最後のwordのrange
    '機能説明:Wordの検索に問題があるので暫定対応で取得。
    '引数    :rngTarget     : 検索対象範囲
    '         intS          : 検索開始位置
    '         intE          : 検索終了位置
    '         strWord       : 検索文字列
    '履歴    :2013/05/17 新規作成
    '****************************************************************
    Public Shared Function CharSearch(ByVal rngTarget As Word.Range, ByVal intS As Integer, ByVal intE As Integer, ByVal strWord As String) As Word.Range

        Dim findR As Word.Find
        Dim rngRes As Word.Range = Nothing
        ' Duplicate keeps rngTarget unchanged, since Execute redefines the range it runs on to
        ' each match. intS and intE are document positions, not offsets within rngTarget.
        Dim rngDoc As Word.Range = rngTarget.Duplicate()
        rngDoc.SetRange(intS, intE)
        findR = rngDoc.Find
        With findR
            .MatchWildcards = False
            .Forward = True
            .Text = strWord

            Do While .Execute()
                ' Find can continue past the range it started on, so a match starting at or after
                ' intE ends the loop; the range returned is the last match, or Nothing when there is
                ' none.
                If rngDoc.Start >= intE Then Exit Do
                ' A duplicate is stored because rngDoc moves again on the next Execute.
                rngRes = rngDoc.Duplicate
            Loop
        End With
        Return rngRes

    End Function

    '****************************************************************
    '機能    :ハイライトを消す
    '検証    :
    '返り値  :
    '機能説明:開いたときに消している処理だが、特殊処理をしたときにも利用する
    '引数    :dicOldHighlight 現在の処理中のハイライトを消す
    '履歴    :2013/04/13 新規作成
    '****************************************************************
    Public Shared Sub subDelHighlight(ByVal dicOldHighlight As Dictionary(Of Word.Range, Word.WdColorIndex))
        ' Each range's previous highlight is restored from the dictionary and its shading set to
        ' automatic, then the dictionary is emptied. A COMException ends the loop silently and
        ' leaves the dictionary uncleared.
        Try
            For Each r As Word.Range In dicOldHighlight.Keys

                ' A stored value equal to 9999999 acts as a marker, not a colour, and resets the
                ' highlight to wdAuto. VB converts between the enum and the string for the
                ' comparison.
                If dicOldHighlight(r) = "9999999" Then
                    r.HighlightColorIndex = Word.WdColorIndex.wdAuto
                Else
                    r.HighlightColorIndex = dicOldHighlight(r)
                End If
                SetBackGroundPatternColor(r, Word.WdColor.wdColorAutomatic)


            Next
            dicOldHighlight.Clear()
        Catch ex As System.Runtime.InteropServices.COMException

        End Try
    End Sub


    '****************************************************************
    '機能    :ハイライトを消す
    '検証    :
    '返り値  :
    '機能説明:項目名を与えてハイライトを消す
    '引数    :dicOldHighlight 現在の処理中のハイライト strWord 消す言葉
    '履歴    :2016/05/23 新規作成
    '****************************************************************
    Public Shared Sub subDelHighlight(ByVal dicOldHighlight As Dictionary(Of Word.Range, Word.WdColorIndex), ByVal strWord As String)
        ' Only ranges whose text equals strWord are restored, or every range when strWord is
        ' empty. Matching ranges are removed only after the loop, because removing keys while
        ' enumerating Keys throws. COM errors are not caught in this overload.
        Dim lstRng As New List(Of Word.Range)
        For Each r As Word.Range In dicOldHighlight.Keys
            If strWord = "" OrElse r.Text = strWord Then
                If dicOldHighlight(r) = "9999999" Then
                    r.HighlightColorIndex = Word.WdColorIndex.wdAuto
                Else
                    r.HighlightColorIndex = dicOldHighlight(r)
                End If
                lstRng.Add(r)
                SetBackGroundPatternColor(r, Word.WdColor.wdColorAutomatic)
            End If
        Next
        For Each rr As Word.Range In lstRng
            dicOldHighlight.Remove(rr)
        Next
    End Sub

    '****************************************************************
    '機能    :背景色を設定する
    '検証    :
    '返り値  :
    '機能説明:
    '引数    :rngTgt 対象 wdColor 色
    '履歴    :2014/05/01 新規作成
    '****************************************************************
    Public Shared Sub SetBackGroundPatternColor(ByVal rngTgt As Word.Range, ByVal wdColor As Word.WdColor)
        '枠の中のものは除外する
        For Each iShape As Word.InlineShape In rngTgt.InlineShapes
            Dim rng As Word.Range = iShape.Range
            ' When an inline shape covers exactly the target range, the range is the shape itself
            ' and no shading is set. A shape covering only part of the range does not block
            ' shading.
            If rng.Start = rngTgt.Start AndAlso rng.End = rngTgt.End Then
                Exit Sub
            End If
        Next
        rngTgt.Shading.BackgroundPatternColor = wdColor
    End Sub
    '****************************************************************
    '機能    :色を16進数に変換する
    '検証    :
    '返り値  :色
    '機能説明:Word赤：255 青：16711680 緑:65280
    '       　#BBGGRR16進数に変換しないと正しい色が出ない
    '引数    :wdColor　word上に設定している色
    '履歴    :2013/08/12 新規作成
    '****************************************************************
    Public Shared Function GetColorValue(ByVal wdColor As Word.WdColor) As System.Drawing.Color

        ' WdColor holds red in the low byte and blue in the high byte. The three bytes are split
        ' out with Mod and integer division, then put back together as RRGGBB for an HTML colour
        ' string.
        Dim r As Integer = (wdColor) Mod &H100

        Dim g As Integer = Int(wdColor / &H100) Mod &H100

        Dim b As Integer = Int(wdColor / &H100 / &H100)

        ' Example: Word blue 16711680 (&HFF0000) gives r=0, g=0, b=255, iRGB=255 and "#0000ff".
        ' Word red 255 gives r=255, iR=16711680 and "#ff0000".
        Dim iR As Integer = r * 65536

        Dim iG As Integer = g * 256

        Dim iB As Integer = b

        Dim iRGB As Integer = iB + iG + iR

        ' x6 pads to six lowercase hex digits, which ColorTranslator.FromHtml reads as #RRGGBB.
        Dim strColor As String = "#" + iRGB.ToString("x6")
        Return ColorTranslator.FromHtml(strColor)


    End Function

    '****************************************************************
    '機能    :除外ワードの条件を追加する（()で囲う）
    '検証    :
    '返り値  :追加する正規表現の文字列「^あ$|^い$」
    '機能説明:
    '引数    :objCWInfo,除外ワード情報
    '履歴    :2013/05/28   新規作成
    '       　2016/06/03   「一致」追加に伴い、判定を正規表現ではなく文字列連結。
    '****************************************************************
    Public Shared Function GetExceptAllPtn(ByVal objCWInfo As ClaimWordsInfo) As String
        ' One alternation is built from all non-Num exclusion rows. Equal pieces are anchored at
        ' both ends, Start at the beginning and Finish at the end; Include is left unanchored.
        Dim strExcept As String = ""

        If objCWInfo Is Nothing Then Return strExcept

        Dim rows2 = From dr As DataRow In objCWInfo.dtExcept.Rows
                    Where UCase(dr.Item(KEY_EXCEPT_TYPE)) <> ClaimWordsInfo.EXCEPT_TYPE.Num
        Dim arrRows2() As DataRow = rows2.ToArray()

        Dim strExcept0 As String = clsPatStory_DocCommon.GetExceptWordPtn(arrRows2, ClaimWordsInfo.EXCEPT_TYPE.Equal)
        Dim strExcept1 As String = clsPatStory_DocCommon.GetExceptWordPtn(arrRows2, ClaimWordsInfo.EXCEPT_TYPE.Start)
        Dim strExcept2 As String = clsPatStory_DocCommon.GetExceptWordPtn(arrRows2, ClaimWordsInfo.EXCEPT_TYPE.Finish)
        Dim strExcept3 As String = clsPatStory_DocCommon.GetExceptWordPtn(arrRows2, ClaimWordsInfo.EXCEPT_TYPE.Include)

        ' Example: an Equal piece あ and a Start piece い, with the others empty, give
        ' "(^あ$)|(^い)|", which the trim below cuts to "(^あ$)|(^い)". All four empty give "".
        If strExcept0 <> "" Then strExcept = "(^" & strExcept0 & "$)|"

        If strExcept1 <> "" Then strExcept = strExcept & "(^" & strExcept1 & ")|"

        If strExcept2 <> "" Then strExcept = strExcept & "(" & strExcept2 & "$)|"

        If strExcept3 <> "" Then strExcept = strExcept & strExcept3

        ' The trailing bar must go, because an empty last alternative would match every string.
        If Right(strExcept, 1) = "|" Then
            strExcept = Mid(strExcept, 1, strExcept.Length - 1)
        End If


        Return strExcept
    End Function

    '****************************************************************
    '機能    :除外ワードの条件を追加する（()で囲う）
    '検証    :
    '返り値  :追加する正規表現の文字列「(あ[a-z])|(あ[a-z],[a-c])|」
    '機能説明:
    '引数    :objCWInfo,除外ワード情報
    '履歴    :2013/06/04   新規作成
    '       　2016/06/03   「一致」追加に伴い、判定を正規表現ではなく文字列連結。
    '****************************************************************
    Public Shared Function GetExceptNumPtn(ByVal objCWInfo As ClaimWordsInfo) As String
        ' Only Num rows and only their Equal and Finish pieces are used, and no ^ or $ anchors are
        ' added. Each piece must be followed by a sign of half- or full-width Latin letters, Greek
        ' letters, digits, apostrophes or hyphens, optionally a list joined by 、､,，～.
        Dim strExcept As String = ""

        If objCWInfo Is Nothing Then Return strExcept

        Dim rows2 = From dr As DataRow In objCWInfo.dtExcept.Rows
                    Where UCase(dr.Item(KEY_EXCEPT_TYPE)) = ClaimWordsInfo.EXCEPT_TYPE.Num

        Dim arrRows2() As DataRow = rows2.ToArray()
        Dim strExcept0 As String = clsPatStory_DocCommon.GetExceptWordPtn(arrRows2, ClaimWordsInfo.EXCEPT_TYPE.Equal)
        Dim strExcept2 As String = clsPatStory_DocCommon.GetExceptWordPtn(arrRows2, ClaimWordsInfo.EXCEPT_TYPE.Finish)

        ' Example: with piece 図 this alternative matches 図1a and 図1、2 but not 図 alone, since at
        ' least one sign character is required.
        If strExcept0 <> "" Then strExcept = "(" & strExcept0 & "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d'’\-－]+([、､,，～][ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d'’\-－]+)*)|"

        If strExcept2 <> "" Then strExcept = strExcept & "(" & strExcept2 & "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d'’\-－]+([、､,，～][ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d'’\-－]+)*)|"

        If Right(strExcept, 1) = "|" Then
            strExcept = Mid(strExcept, 1, strExcept.Length - 1)
        End If

        Return strExcept
    End Function


    '****************************************************************
    '機能    :割り当て番号をy番号にリセットする
    '検証    :
    '返り値  :成功 or 失敗
    '機能説明:【●】と【Ｙ】、【●】と【y】がある場合に混在する可能性があるため
    '引数    :
    '履歴    :2014/05/16   新規作成
    '       　2016/06/01   修正：Y番号削除だったのをＹ1で上書きに変更
    '****************************************************************
    Public Shared Function ResetAssignedNo(ByVal oWin As Word.Window) As Boolean
        ' Table, chemical-formula and math markers of the form 【name…】 are renumbered in each part
        ' except APPLICATION. Returns False only for a missing window or when
        ' ExistUnavailableFields is True; otherwise True after renumbering.
        If oWin Is Nothing Then Return False
        '処理中ウィンドウのドキュメントを処理する
        Dim oDoc As Word.Document = oWin.Document
        'x付き図面番号「●」など全角半角スペースがある場合は失敗扱い
        'xスペースがある場合は失敗扱い
        If ExistUnavailableFields(oDoc) Then Return False
        Dim rngSections As New List(Of Word.Range)
        Dim oRange As New SuppWriter.clsPatStoryW_BL.DocRange(oWin, False)
        ' Each GetDocRange call can return Nothing when that part is absent, and only found parts
        ' are listed.
        Dim rngTokkyu As Word.Range = oRange.GetDocRange("APPLICATION", ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        If rngTokkyu IsNot Nothing Then
            rngSections.Add(rngTokkyu)
        End If

        Dim rngDesc As Word.Range = oRange.GetDocRange("SPECIFICATION", ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        If rngDesc IsNot Nothing Then
            rngSections.Add(rngDesc)
        End If
        Dim rngCW As Word.Range = oRange.GetDocRange("CLAIM", ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        If rngCW IsNot Nothing Then
            rngSections.Add(rngCW)
        End If

        Dim rngSum As Word.Range = oRange.GetDocRange("SUMMARY", ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        If rngSum IsNot Nothing Then
            rngSections.Add(rngSum)
        End If

        Dim rngFig As Word.Range = oRange.GetDocRange("FIGURE", ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        If rngFig IsNot Nothing Then
            rngSections.Add(rngFig)
        End If

        Dim lstOtherRanges As New List(Of Word.Range)
        ' Sorting by start is required by the gap loop below, which treats each range as following
        ' the previous one.
        rngSections = rngSections.OrderBy(Function(r) r.Start).ToList()
        Dim intSectionCount As Integer = rngSections.Count
        '図面以外の場合(ヘッダー、フッター、脚注)の範囲を追加する
        Dim rngC As Word.Range = oDoc.Content
        ' The loop runs intSectionCount + 1 times, covering text before the first part, between
        ' neighbours and after the last. Example: with two parts the gaps are 0..first.Start,
        ' first.End..second.Start and second.End..content end.
        For k = 0 To intSectionCount
            Dim intS As Integer = 0
            If k > 0 Then intS = rngSections(k - 1).End
            Dim intE As Integer
            If k = intSectionCount Then intE = rngC.End Else intE = rngSections(k).Start

            '文末脚注も検索されるように本文範囲を調整
            Dim rngOther As Word.Range = rngC.Duplicate
            rngOther.End = intE
            rngOther.Start = intS

            '空文字でないならば、そのセクションをrngSectionsに追加
            Dim strSecText = Regex.Replace("" & rngOther.Text, "[\f\u000e]", vbLf)
            If clsUtil.TrimMultiLine(strSecText) <> "" Then
                lstOtherRanges.Add(rngOther)
            End If
        Next
        rngSections.AddRange(lstOtherRanges)
        rngSections = rngSections.OrderBy(Function(r) r.Start).ToList()

        '特許のみリセット対象から除外
        rngSections.Remove(rngTokkyu)

        'Undo1回にする
        Dim ur As Word.UndoRecord = oWin.Application.UndoRecord
        ' All replacements form one Undo step, and the Finally ends the record even when an error
        ' escapes.
        ur.StartCustomRecord("clsPatStoryW_BL.ResetAssignedNo")

        Try

            '使用されるテーブル枠、化学式、数式
            Dim lstImageTypes As New List(Of IMAGE_TYPE)
            With lstImageTypes
                .Add(IMAGE_TYPE.Table)
                .Add(IMAGE_TYPE.Chem)
                .Add(IMAGE_TYPE.Math)
            End With

            Dim strImageName As String
            Dim strShapeRegex As String
            ' 実体について
            For Each enmImageType As IMAGE_TYPE In lstImageTypes
                ' An empty image name skips that type entirely.
                strImageName = GetImageName(enmImageType, False)
                If Not strImageName = "" Then '聴診器などの場合は文字取得できずブランク。
                    ' This matches 【name】, and 【name followed by ●, a digit or a Latin letter and
                    ' anything up to 】. A marker whose first character after the name is anything
                    ' else is left alone.
                    strShapeRegex = clsUtil.GetStringFormat("【{0}((●|[\dA-Za-zＡ-Ｚａ-ｚ])[^】]*)?】", strImageName)

                    For Each rngVW As Word.Range In rngSections
                        Dim strText As String = rngVW.Text
                        Dim regexColl As MatchCollection
                        '本来、[]内の●、Ａ...Ｚ、[ｽ]、ａ...ｚは不要だが他システム（先行技術検索）にて未使用かどうかをここで確認しているため存在チェックに利用したほうが効率が良い。
                        regexColl = Regex.Matches("" & strText, strShapeRegex)

                        ' Every match is kept in document order, duplicates included, so each
                        ' occurrence gets its own number.
                        Dim dupCheck As New List(Of String)
                        For Each macth As Match In regexColl
                            dupCheck.Add(macth.Value)
                        Next

                        '連続番号とりセット
                        Dim i As Integer = 1
                        Dim rngT As Word.Range = rngVW.Duplicate

                        ' rngT marks where the next search starts: first the part's start, then
                        ' the end of the last replacement, so repeated identical texts are found
                        ' one after another.
                        rngT.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                        Dim app As Word.Application = oWin.Application
                        Dim sel As Word.Selection = oWin.Selection
                        ' The user's selection is saved because the search runs through
                        ' Selection.Find, which moves the selection; it is restored in the
                        ' Finally.
                        Dim rngCurrentSelect As Word.Range = sel.Range
                        rngCurrentSelect.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                        app.ScreenUpdating = False
                        Try
                            '２．数字は連番に置き換える
                            For Each t As String In dupCheck
                                Dim r2 As Word.Range = rngT.Duplicate
                                r2.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                                r2.Select()
                                Dim selTMP As Word.Selection = oWin.Selection
                                With selTMP.Find
                                    .MatchWildcards = False
                                    .Forward = True
                                    .Text = t
                                    ' Example: the second entry in a part is replaced by 【, the
                                    ' image name, clsUtil.ConvWideChar of "2", then 】.
                                    Dim replace As String = "【" & strImageName & clsUtil.ConvWideChar(i.ToString) & "】"
                                    If .Execute() Then
                                        rngT = oWin.Selection.Range
                                        AdjustFindRange(rngT, t)
                                        rngT.Text = replace
                                        rngT.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                                        rngT.Select()
                                    End If
                                End With
                                ' i advances even when the text is not found, which leaves a gap
                                ' in the numbers.
                                i = i + 1
                            Next
                        Finally
                            rngCurrentSelect.Select()
                            'ソート時に呼ばれるため、再描画などを再設定。
                            app.ScreenUpdating = True
                        End Try
                    Next
                End If
            Next


        Finally
            ur.EndCustomRecord()
        End Try


        ' No per-replacement result is reported; reaching this line means every listed part was
        ' processed.
        Return True
    End Function

End Class

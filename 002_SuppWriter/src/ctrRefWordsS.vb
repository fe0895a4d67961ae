Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Word
Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports SuppWriter.clsUtil
Imports SuppWriter.clsLog
Imports SuppWriter.clsPatStory_Msg
Imports SuppWriter.clsPatStoryW_BL
Imports SuppWriter.clsPatStory_DocCommon
Imports SuppWriter.clsPatStory_Common_BL
Imports SuppWriter.modSuppWriter

''' <summary>
''' The constructor needs a SelectedRangeWords: its window decides which document the pane docks to,
''' and its names fill the grid before any key or document handler is attached.
''' </summary>
Public Class ctrRefWordsS
    ''' <summary>
    ''' Set True only as the last step of SetInit, so the checkbox handlers, which test it, neither
    ''' save settings nor move focus while SetInit restores the saved checkbox states.
    ''' </summary>
    Private m_blnLoaded As Boolean = False

    ''' <summary>
    ''' Window whose Selection every search, insertion and highlight reads and moves; RefreshList
    ''' can switch it to the window of a newer SelectedRangeWords.
    ''' </summary>
    Private m_oWin As Microsoft.Office.Interop.Word.Window = Nothing   '文書画面

    ''' <summary>
    ''' VSTO wrapper of m_oWin's document, obtained in SetInit only to subscribe to Shutdown and
    ''' SelectionChange.
    ''' </summary>
    Private m_doc As Microsoft.Office.Tools.Word.Document = Nothing
    ''' <summary>
    ''' Task pane hosting this control; AllowInsertWord reads its visibility, and doc_Shutdown
    ''' removes it from the add-in's pane collection.
    ''' </summary>
    Private m_cp As Microsoft.Office.Tools.CustomTaskPane = Nothing

    ''' <summary>
    ''' Full name list in grid order. m_lstName_Filter holds the subset that passes
    ''' IsMatchFilterCond; it is what the grid rows show and what completion searches, so renames,
    ''' deletions and additions update both lists and the grid.
    ''' </summary>
    Private m_lstName As List(Of String) = New List(Of String)
    Private m_lstName_Filter As List(Of String) = New List(Of String)

    '候補検索
    Private m_rngInputStart As Range = Nothing                  '開始位置レンジ
    ''' <summary>
    ''' Collapsed range one character after m_rngInputStart, which is the collapsed position where
    ''' the current run of typing began. WatchCursorPos moves this marker to one past the caret
    ''' while the caret advances a character at a time and resets both when the caret jumps; it is
    ''' Nothing when no position exists after the start.
    ''' </summary>
    Private m_rngNextStart As Range = Nothing                   '開始位置レンジ後

    ''' <summary>
    ''' True from ShowCDList until the candidate popup closes; InsertKeyWord and the Enter handler
    ''' return at once while it is set, so one popup cannot start another.
    ''' </summary>
    Private m_blnEnterEditing As Boolean = False                '貼付編集中
    ''' <summary>
    ''' Starts True, is set True again by ResetPara and the insert-word checkbox, and is cleared
    ''' only when an input key is typed, so an Enter pressed before any typing since the last reset
    ''' does not open the completion popup.
    ''' </summary>
    Private m_blnEnterPrevious As Boolean = True
    ''' <summary>
    ''' Candidate popup of the current completion; its handlers are removed when it reports a
    ''' selected word or closes.
    ''' </summary>
    Private m_frmContext As frmContext = Nothing                '自動入力、コンテキストメニュー
    ''' <summary>
    ''' Copy of m_rngBuffer that SearchLastPartWord collapses to the caret; PasteRefWord reads its
    ''' text after inserting the chosen word.
    ''' </summary>
    Private m_rngTgt As Range = Nothing                         '検証レンジ
    ''' <summary>
    ''' Spans from the start of the caret's paragraph to the caret, rebuilt by each InsertKeyWord
    ''' call; it is also the text EditParagraphInfo samples.
    ''' </summary>
    Private m_rngBuffer As Range = Nothing                      '一時レンジ
    ''' <summary>
    ''' Collapsed caret position at the time candidates were found; the popup is placed under it and
    ''' PasteRefWord overwrites the KeyLength characters before it.
    ''' </summary>
    Private m_rngInsPos As Range = Nothing                      '入力位置

    ''' <summary>
    ''' True while a text cell is in edit mode; IsKeyPressedEventAvailable then ignores document
    ''' keys.
    ''' </summary>
    Private m_blnGridEditing As Boolean = False
    ''' <summary>
    ''' Starts True and is True whenever code fills or edits the grid; CellValueChanged and the
    ''' rename in CellValidating do nothing while it is set, so only user edits highlight or rename.
    ''' SetGrid clears it after the first fill.
    ''' </summary>
    Private m_blnGridSetting As Boolean = True

    Private m_blnHitInsTarget As Boolean = False                '挿入位置レンジテキストに該当部分をもつ場合、True

    Private m_blnIsSignNameInsMode As Boolean = False

    ''' <summary>
    ''' True from the moment a popup is shown until timWait's tick; while set, SelectionChange and
    ''' dirty-cell events skip WatchCursorPos, so caret moves made while completing do not reset the
    ''' input start.
    ''' </summary>
    Private m_blnLastPartWordTesting As Boolean = False         '末尾キーワード検証中

    '名称サンプリング
    Private m_epi As EditParagraphInfo = Nothing

    '指定範囲
    Private m_rngSelected As Range = Nothing

    'ハイライト色
    Private m_ARY_COLOR2 As WdColor() = {WdColor.wdColorYellow, _
                                         WdColor.wdColorTurquoise, _
                                         WdColor.wdColorPaleBlue, _
                                         WdColor.wdColorAqua, _
                                         WdColor.wdColorLightTurquoise, _
                                         WdColor.wdColorLightOrange, _
                                         WdColor.wdColorPlum, _
                                         WdColor.wdColorRed, _
                                         WdColor.wdColorPink, _
                                         WdColor.wdColorLavender, _
                                         WdColor.wdColorLime, _
                                         WdColor.wdColorLightGreen, _
                                         WdColor.wdColorSeaGreen, _
                                         WdColor.wdColorGray40}
    ''' <summary>
    ''' Index of the next colour in m_ARY_COLOR2 for a newly highlighted name; it wraps to 0 on
    ''' reaching the array length, so with 14 colours the 15th distinct name gets yellow again.
    ''' </summary>
    Private m_intColorIndex As Integer = 0
    ''' <summary>
    ''' Maps a range to the highlight colour index it had before being highlighted here. Keys are
    ''' Range objects, and two Range objects over the same text are different keys, so lookups
    ''' compare Start and End rather than using ContainsKey.
    ''' </summary>
    Private m_dicOldHighlight As New Dictionary(Of Range, WdColorIndex)
    ''' <summary>
    ''' Maps a name to its assigned colour, so turning a name's highlight off and on again reuses
    ''' the same colour. The value is a WdColor cast to WdColorIndex and cast back when read.
    ''' </summary>
    Private m_dicWordColor As New Dictionary(Of String, WdColorIndex)

    ''' <summary>
    ''' While False, WriteDebugLog writes nothing and the memo-log button is hidden.
    ''' </summary>
    Private m_blnDebugMode As Boolean = False


    ''' <summary>
    ''' Snapshot of the user's selection, or of the whole document when nothing is selected,
    ''' together with the names found in it. Everything is computed in the constructor; ReplaceWord
    ''' later works on that same snapshot.
    ''' </summary>
    Public Class SelectedRangeWords
        Private m_oWin As Microsoft.Office.Interop.Word.Window = Nothing
        Private m_lstTargetRange As List(Of Range) = New List(Of Range)
        Private m_lstExceptRange As List(Of Range) = New List(Of Range)
        Private m_lstName As List(Of String) = New List(Of String)
        Private m_blnSelected As Boolean = False

        Public Sub New(oWin As Microsoft.Office.Interop.Word.Window, Optional lstAcceptWord As List(Of String) = Nothing)
            SetInit(oWin, lstAcceptWord)
        End Sub

        Public ReadOnly Property WordWindow As Microsoft.Office.Interop.Word.Window
            Get
                Return m_oWin
            End Get
        End Property

        ''' <summary>
        ''' ユーザーが選択している範囲を返す
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SelectedRange As Range
            Get
                ' Returns the first target only when the snapshot came from a real selection, and
                ' Nothing when the whole document was scanned, which is how callers tell the two
                ' cases apart.
                Dim rng As Range = Nothing
                If m_blnSelected AndAlso m_lstTargetRange.Count > 0 Then
                    rng = m_lstTargetRange(0)
                End If
                Return rng
            End Get
        End Property

        Public ReadOnly Property TargetRangeList As List(Of Range)
            Get
                Return m_lstTargetRange
            End Get
        End Property

        Public ReadOnly Property ExistName As Boolean
            Get
                Return (m_lstName.Count > 0)
            End Get
        End Property

        Public ReadOnly Property NameList As List(Of String)
            Get
                Return m_lstName
            End Get
        End Property

        Public ReadOnly Property ExceptRangeList As List(Of Range)
            Get
                Return m_lstExceptRange
            End Get
        End Property

        ''' <summary>
        ''' Reselects the target only when it came from a selection; a whole-document snapshot
        ''' leaves the selection alone.
        ''' </summary>
        Public Sub SelectTargetRange()
            If m_blnSelected AndAlso m_lstTargetRange.Count > 0 Then
                Dim rng As Range = m_lstTargetRange(0)
                rng.Select()
            End If
        End Sub

        ''' <summary>
        ''' Builds m_lstName in two passes. First the words from GetTextWordList are matched back
        ''' into the text, so each distinct matched string becomes a candidate; then candidates are
        ''' blanked out of a working copy longest first, and only those still found at their turn
        ''' are kept and re-matched in the original text, which fills m_lstName in order of first
        ''' occurrence.
        ''' </summary>
        Private Sub SetInit(oWin As Microsoft.Office.Interop.Word.Window, lstAcceptWord As List(Of String))
            m_oWin = oWin
            Dim oSel As Microsoft.Office.Interop.Word.Selection = oWin.Selection
            Dim rng As Range = oSel.Range
            m_blnSelected = False
            If rng IsNot Nothing Then
                ' A selection whose text TrimMultiLine reduces to empty counts as no selection, so
                ' the whole document is scanned.
                m_blnSelected = (TrimMultiLine(rng.Text) <> "")
            End If

            Dim rngTgt As Range = Nothing
            If m_blnSelected Then
                rngTgt = rng
            Else
                rngTgt = m_oWin.Document.Content
            End If
            ' Only this one range is ever added, so the target list holds a single range.
            m_lstTargetRange.Add(rngTgt)

            '-------------------------------------------------------------
            Dim strRngText As String = rngTgt.Text

            ' A caller-supplied list is used as is, so matched words appended to it below are
            ' visible to the caller afterwards.
            If lstAcceptWord Is Nothing Then
                lstAcceptWord = New List(Of String)
            End If

            '文書中の名称
            Dim lstName As New List(Of String)
            Dim ttls As TextWordList = clsPatStory_DocCommon.GetTextWordList(strRngText, True, True, lstAcceptWord)

            Dim strOrBuf As String = ""
            ' Longest words first: .NET regex alternation takes the first alternative that matches
            ' at a position, so with words "ABC" and "AB" the text "ABCD" yields the match "ABC",
            ' not "AB".
            Dim lstWord As IEnumerable(Of String) = ttls.WordList.OrderByDescending(Function(c) c.Length).Select(Function(c) c).Distinct

            '略号のリスト作成
            For Each strWord As String In lstWord
                If strOrBuf <> "" Then
                    strOrBuf &= "|"
                End If
                strOrBuf &= GetWideNarrowPattern(strWord, True)
            Next

            '追加した略号を本文から取得し、そこから名称をサンプリング
            If strOrBuf <> "" Then
                '略号を含む文字列を取り出す
                Dim htNewWord As New Dictionary(Of String, String)
                strOrBuf = "(" & strOrBuf & ")"
                Dim mtsAllRefWord As MatchCollection = Regex.Matches(strRngText, strOrBuf)
                For Each mt As System.Text.RegularExpressions.Match In mtsAllRefWord
                    Dim strC3Code As String = mt.Value
                    ' Each distinct matched string becomes a candidate once.
                    If Not htNewWord.ContainsKey(strC3Code) Then
                        htNewWord.Add(strC3Code, "")
                        ' Matched strings containing any character outside katakana and CJK
                        ' ideographs are appended to lstAcceptWord unless already there.
                        If Regex.IsMatch(strC3Code, "[^\p{IsKatakana}\p{IsCJKUnifiedIdeographs}]") AndAlso Not lstAcceptWord.Contains(strC3Code) Then
                            lstAcceptWord.Add(strC3Code)
                        End If
                    End If
                Next
                lstName.AddRange(htNewWord.Select(Function(kvp) kvp.Key))
            End If

            Dim strBuf As String = strRngText
            Dim lstNameInCancel As New List(Of String)
            ' Longest-first order lets longer names consume their text before the shorter names
            ' inside them are tested.
            Dim lstNameOutLn As IEnumerable(Of String) = lstName.OrderByDescending(Function(c) c.Length).Distinct

            For Each name As String In lstNameOutLn
                Dim strName As String = Regex.Escape("" & name)
                Dim strPat As String = "(?<NAME>" & strName & ")"
                Dim mt As Match = Regex.Match("" & strBuf, strPat)
                If mt.Success Then
                    Dim strMsg As String = mt.Value
                    Dim strNameBuf As String = mt.Value
                    '本文中にキーワードを含む場合
                    If Not lstNameInCancel.Contains(strNameBuf) Then
                        lstNameInCancel.Add(strNameBuf)
                    End If

                    ' Every occurrence of the found name becomes a line feed, so a shorter name
                    ' appearing only inside longer names already processed is no longer found and
                    ' is dropped. Example: blanking "ABC" in "ABC AB" leaves a line feed and "
                    ' AB", so "AB" is still found and kept; in "ABC x" nothing of "AB" would
                    ' remain.
                    strBuf = Replace(strBuf, strMsg, vbLf)
                End If
            Next

            If lstNameInCancel.Count > 0 Then
                lstNameOutLn = lstNameInCancel.OrderByDescending(Function(c) c.Length).Distinct
                Dim strOrBufCanceled As String = ""
                Dim dicCancelName As New Dictionary(Of String, String)
                For Each name As String In lstNameOutLn
                    If Not dicCancelName.ContainsKey(name) Then
                        dicCancelName.Add(name, name)
                    End If
                    If strOrBufCanceled <> "" Then
                        strOrBufCanceled &= "|"
                    End If
                    strOrBufCanceled &= Regex.Escape(name)
                Next
                ' Kept names, longest first and escaped, form one alternation matched against the
                ' untouched text; AddNameList takes them in match order, so names are listed by
                ' first occurrence and a name inside a longer kept name is not matched there.
                strOrBufCanceled = "(" & strOrBufCanceled & ")"
                Dim dicNameBuf As New Dictionary(Of String, String)
                Dim mtsCancelName As MatchCollection = Regex.Matches("" & strRngText, strOrBufCanceled)
                For Each mt As System.Text.RegularExpressions.Match In mtsCancelName
                    Dim strC3Code As String = mt.Value
                    If dicCancelName.ContainsKey(strC3Code) AndAlso strC3Code <> "" Then
                        AddNameList(strC3Code, dicNameBuf)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' 指定範囲の名称を置き換える
        ''' </summary>
        ''' <param name="strWord">対象名称</param>
        ''' <param name="strRpl">置換え名称</param>
        ''' <param name="dicOldHighlight">置換え前のハイライト情報</param>
        ''' <remarks></remarks>
        Public Sub ReplaceWord(strWord As String, strRpl As String, dicOldHighlight As Dictionary(Of Range, WdColorIndex))
            ' Replaces strWord with strRpl in the snapshot's target, except where a hit overlaps
            ' an occurrence of a longer listed name containing it or a range in ExceptRangeList.
            ' All hits are collected before any text changes, so a replacement cannot create or
            ' shift a hit; equal words need no work.
            If strWord = strRpl Then
                Exit Sub
            End If

            Dim oApp As Microsoft.Office.Interop.Word.Application = m_oWin.Application
            Dim oSel As Selection = m_oWin.Selection
            Dim rngSave As Range = oSel.Range
            ' The caret start is saved because the searches below move the Selection; the Finally
            ' block puts it back and turns screen updating on again even if a search throws.
            rngSave.Collapse(WdCollapseDirection.wdCollapseStart)

            oApp.ScreenUpdating = False
            Dim lstFind As New List(Of KeyValuePair(Of Range, List(Of Range)))
            Dim rngScroll As Range = Nothing        '挿入ポイント検索用退避レンジ
            Dim lstAddRange As New List(Of Range)   '置換え対象のレンジリスト
            Try
                Dim strCnvWord As String = ConvWideChar(strWord)
                ' Names whose ConvWideChar form contains the converted word, longest first; this
                ' includes strWord itself, which the loop below skips. Both sides pass through
                ' ConvWideChar before InStr compares them.
                Dim lstName As IEnumerable(Of String) = Me.m_lstName.Where(Function(c) InStr(ConvWideChar(c), strCnvWord) > 0).OrderByDescending(Function(c) c.Length)

                For Each rngTgt As Range In m_lstTargetRange
                    Dim lstAddRangeOneRow As New List(Of Range)
                    '置換え対象外のデータのレンジを特定する
                    For Each strName As String In lstName
                        If strName <> strWord Then
                            lstAddRangeOneRow.AddRange(m_lstExceptRange)
                            Dim rngFind As Range = rngTgt.Duplicate
                            rngFind.Collapse(WdCollapseDirection.wdCollapseStart)
                            ' Searching starts by selecting the collapsed start of the target,
                            ' because Find runs on the Selection, which moves to each hit.
                            rngFind.Select()

                            Dim oFind As Microsoft.Office.Interop.Word.Find
                            oSel = m_oWin.Selection
                            oFind = oSel.Find

                            With oFind
                                .MatchWildcards = False
                                .Text = strName
                                ' wdFindStop keeps the search from wrapping, but Find still runs
                                ' past the target to the document end, so a hit starting at or
                                ' after the target end ends the loop.
                                .Wrap = WdFindWrap.wdFindStop
                                .Forward = True
                                .MatchCase = True
                                ' MatchCase and MatchByte make the search exact in letter case and
                                ' in full- versus half-width characters.
                                .MatchByte = True

                                Do While .Execute()
                                    Dim rngTmp As Range = m_oWin.Selection.Range
                                    If rngTmp.Start >= rngTgt.[End] Then
                                        Exit Do
                                    End If
                                    lstAddRangeOneRow.Add(rngTmp.Duplicate)
                                Loop
                            End With
                        End If
                    Next

                    ' Each target is paired with its own ranges to avoid, so the second phase
                    ' checks only that target's list.
                    lstFind.Add(New KeyValuePair(Of Range, List(Of Range))(rngTgt, lstAddRangeOneRow))
                Next

                For Each kvp As KeyValuePair(Of Range, List(Of Range)) In lstFind
                    Dim rngTgtRow As Range = kvp.Key
                    Dim lstAddInf As List(Of Range) = kvp.Value

                    Dim rngFind As Range = rngTgtRow.Duplicate
                    rngFind.Collapse(WdCollapseDirection.wdCollapseStart)
                    rngFind.Select()

                    Dim oFind As Microsoft.Office.Interop.Word.Find
                    oSel = m_oWin.Selection
                    oFind = oSel.Find

                    With oFind
                        .MatchWildcards = False
                        .Text = strWord
                        .Wrap = WdFindWrap.wdFindStop
                        .Forward = True
                        .MatchCase = True
                        .MatchByte = True

                        Do While .Execute()
                            Dim rngHit As Range = m_oWin.Selection.Range
                            If rngHit.Start >= rngTgtRow.[End] Then
                                Exit Do
                            End If

                            ' Hits that IntersectRange reports as overlapping any avoided range
                            ' are skipped; e.g. with names "AB" and "ABC", the "AB" inside "ABC"
                            ' is left alone while a separate "AB" is replaced.
                            If Not lstAddInf.Exists(Function(x) IntersectRange(x, rngHit)) Then
                                Dim rngFound As Range = rngHit.Duplicate
                                lstAddRange.Add(rngFound)
                                ' The earliest replacement is remembered so the window can scroll
                                ' to it afterwards.
                                If rngScroll Is Nothing OrElse rngFound.Start < rngScroll.Start Then
                                    rngScroll = rngFound.Duplicate
                                End If
                            End If
                        Loop
                    End With
                Next

            Finally
                '選択範囲をリセット
                rngSave.Select()
                oApp.ScreenUpdating = True
            End Try

            '置換え
            For Each rng As Range In lstAddRange
                ' Replacement happens after both search phases, on the collected ranges; Word
                ' ranges shift as earlier text changes, so later ranges still cover their words.
                rng.Text = strRpl
                SetPasteRangeCond(rng.Duplicate, WdColorIndex.wdBlue) '置換えテキストに貼付け書式を設定
                If dicOldHighlight IsNot Nothing Then
                    '置換え対象レンジの古いハイライト設定のキーを置換え後レンジへ変更
                    Dim rngOldHighlight As Range = dicOldHighlight.Keys.Where(Function(r) r.Start = rng.Start AndAlso r.Text Is Nothing).FirstOrDefault
                    If rngOldHighlight IsNot Nothing Then
                        Dim typColor As WdColorIndex = dicOldHighlight(rngOldHighlight)
                        dicOldHighlight.Remove(rngOldHighlight)
                        If Not dicOldHighlight.ContainsKey(rng) Then
                            dicOldHighlight.Add(rng, typColor)
                        End If
                    End If
                End If
            Next

            '選択範囲をリセット
            If m_blnSelected AndAlso m_lstTargetRange.Count > 0 Then
                Dim rngTarget As Range = m_lstTargetRange(0)
                rngTarget.Select()
            End If

            '変更を加えたレンジが表示されるようにスクロール
            If rngScroll IsNot Nothing Then
                m_oWin.ScrollIntoView(rngScroll)
            End If
        End Sub

        ''' <summary>
        ''' dicBuf filters repeats within one pass, and the Contains check keeps m_lstName free of
        ''' duplicates across passes.
        ''' </summary>
        Private Sub AddNameList(strName As String, dicBuf As Dictionary(Of String, String))
            If Not dicBuf.ContainsKey(strName) Then
                If Not m_lstName.Contains(strName) Then
                    m_lstName.Add(strName)
                End If
                dicBuf.Add(strName, strName)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Modeless processing form owned by the Word window, shown from the constructor and closed by
    ''' Close. A text box with IME mode on is added below the form's visible height and anchored
    ''' bottom-left, and it receives focus just before the Word window is reactivated and the form
    ''' closed.
    ''' </summary>
    Private Class WaitMessage
        Private m_frmWait As frmWait = Nothing
        Private m_txtDmy As TextBox = Nothing
        Private m_oWin As Microsoft.Office.Interop.Word.Window = Nothing

        Public Sub New(oWin As Microsoft.Office.Interop.Word.Window, strMsg As String, Optional blnWaitForFewMinutes As Boolean = False)
            m_oWin = oWin
            m_frmWait = New frmWait(New WordWindow(WordHanleUtility.GetHandleByWordWindow(oWin)))
            m_txtDmy = New TextBox
            m_txtDmy.ImeMode = ImeMode.[On]
            m_frmWait.Controls.Add(m_txtDmy)
            m_txtDmy.Location = New System.Drawing.Point(m_txtDmy.Location.X, m_frmWait.Height + 10)
            m_txtDmy.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
            m_frmWait.ShowMsg(strMsg, blnWaitForFewMinutes)
            m_frmWait.Update()
        End Sub

        Public Sub Close()
            ' Close does nothing if the form is already closed; the Finally closes the form even
            ' when reactivating the Word window fails.
            If Not IsFormClosed(m_frmWait) Then
                m_txtDmy.ImeMode = ImeMode.[On]
                m_txtDmy.Focus()
                Try
                    WordHanleUtility.ActiveWordWindow(m_oWin)
                Finally
                    m_frmWait.Close()
                End Try
            End If
        End Sub
    End Class

    ''' <summary>
    ''' データグリッドビューソート用比較クラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RefDocWordsDgvSortComparer
        Implements System.Collections.IComparer

        Public Enum SORT_TYPE
            Word
            Count
        End Enum

        Private m_comp As System.Collections.Comparer = _
            New System.Collections.Comparer(System.Globalization.CultureInfo.CurrentCulture)
        Private m_typSort As SORT_TYPE
        Private m_blnSortWordAsLength As Boolean
        Private m_intColWordIdx As Integer
        Private m_intColCntIdx As Integer

        Public Sub New(typSort As SORT_TYPE, blnSortWordAsLength As Boolean, intColWordIdx As Integer, Optional intColCntIdx As Integer = -1)
            m_typSort = typSort
            m_blnSortWordAsLength = blnSortWordAsLength
            m_intColWordIdx = intColWordIdx
            m_intColCntIdx = intColCntIdx
        End Sub

        ''' <summary>
        ''' Compares two grid rows. Word sort orders by length (longest first) and then name when
        ''' m_blnSortWordAsLength is set, otherwise by name, with ties broken by count; Count sort
        ''' orders by count, then length, then name. Without a count column both counts are 0, so
        ''' count never decides.
        ''' </summary>
        Public Function Compare(r1 As Object, r2 As Object) As Integer Implements IComparer.Compare
            Dim row1 As System.Windows.Forms.DataGridViewRow = CType(r1, System.Windows.Forms.DataGridViewRow)
            Dim row2 As System.Windows.Forms.DataGridViewRow = CType(r2, System.Windows.Forms.DataGridViewRow)

            ' Concatenating with "" turns a Nothing cell value into an empty string.
            Dim strWord1 As String = "" & row1.Cells(m_intColWordIdx).Value
            Dim strWord2 As String = "" & row2.Cells(m_intColWordIdx).Value

            Dim intCnt1 As Integer = 0
            Dim intCnt2 As Integer = 0
            If m_intColCntIdx >= 0 Then
                intCnt1 = NullToZero(row1.Cells(m_intColCntIdx).Value)
                intCnt2 = NullToZero(row2.Cells(m_intColCntIdx).Value)
            End If

            Dim intRet As Integer = 0

            Select Case m_typSort
                Case SORT_TYPE.Word
                    If m_blnSortWordAsLength Then
                        intRet = CompareWordLength(strWord1, strWord2)
                    Else
                        intRet = CompareWord(strWord1, strWord2)
                    End If

                    If intRet = 0 Then
                        intRet = CompareCount(intCnt1, intCnt2)
                    End If

                Case SORT_TYPE.Count
                    intRet = CompareCount(intCnt1, intCnt2)
                    If intRet = 0 Then
                        intRet = CompareWordLength(strWord1, strWord2)
                    End If
            End Select

            Return intRet
        End Function

        Private Function CompareSign(strSign1 As String, strSign2 As String) As Integer
            Dim objSignNumSortKey As SignNameSortKey = _
                New SignNameSortKey(SignNameSortKey.SORT_TYPE.Sign, strSign1)
            Return objSignNumSortKey.CompareTo(New SignNameSortKey(SignNameSortKey.SORT_TYPE.Sign, strSign2))
        End Function

        ''' <summary>
        ''' Equal counts tie; a zero count sorts before any non-zero count; otherwise larger counts
        ''' come first. Example: counts 3, 0, 7 sort as 0, 7, 3.
        ''' </summary>
        Private Function CompareCount(intCnt1 As Integer, intCnt2 As Integer) As Integer
            If intCnt1 = intCnt2 Then
                Return 0
            End If

            If intCnt1 = 0 OrElse intCnt2 = 0 Then
                If intCnt1 = 0 Then
                    Return -1
                Else
                    Return 1
                End If
            End If

            Dim intRet As Integer = 0
            If intCnt1 > intCnt2 Then
                intRet = -1
            ElseIf intCnt1 < intCnt2 Then
                intRet = 1
            End If

            Return intRet

        End Function

        ''' <summary>
        ''' Longer words first, so "ABCD" precedes "ABC"; equal lengths fall back to CompareWord.
        ''' </summary>
        Private Function CompareWordLength(strWord1 As String, strWord2 As String) As Integer
            Dim int1 As Integer = strWord1.Length
            Dim int2 As Integer = strWord2.Length

            If int1 > int2 Then
                Return -1
            ElseIf int1 < int2 Then
                Return 1
            End If

            Return CompareWord(strWord1, strWord2)
        End Function

        ''' <summary>
        ''' Delegates to SignNameSortKey in Name mode, so grid sorting and SortNameList order names
        ''' the same way.
        ''' </summary>
        Private Function CompareWord(strWord1 As String, strWord2 As String) As Integer
            Dim objSignNumSortKey As SignNameSortKey = _
                New SignNameSortKey(SignNameSortKey.SORT_TYPE.Name, strWord1)
            Return objSignNumSortKey.CompareTo(New SignNameSortKey(SignNameSortKey.SORT_TYPE.Name, strWord2))
        End Function

    End Class

    ''' <summary>
    '''   比較可能な氏名型のキーオブジェクトを作成します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SignNameSortKey : Implements IComparable

        ''' <summary>
        ''' Sign mode compares sign strings, empty signs last, through SignNumSortKey; Name mode
        ''' compares with plain string operators.
        ''' </summary>
        Public Enum SORT_TYPE
            Sign
            Name
        End Enum

        Private m_typSort As SORT_TYPE
        Private m_strVal As String

        ''' <summary>
        '''   新しい instance を取得します。
        ''' </summary>
        ''' <param name="typSort">ソートタイプ</param>
        ''' <param name="strVal">ソートキー値（符号または名称）</param>
        ''' <remarks></remarks>
        Public Sub New(typSort As SORT_TYPE, strVal As String)
            m_typSort = typSort
            m_strVal = strVal
        End Sub

        ''' <summary>
        '''   キーの値を取得します。
        ''' </summary>
        ''' <value>キーの値。</value>
        ''' <remarks></remarks>
        Public ReadOnly Property Value As String
            Get
                Return m_strVal
            End Get
        End Property

        ''' <summary>
        '''   オブジェクトを比較します。
        ''' </summary>
        ''' <param name="obj">比較するNameSortKey</param>
        ''' <returns>ソート順（Xの値 と Yの値を比較し、XがYより前にあるか後にあるか、同じか 
        '''   ゼロより小さい場合、X は Y より前 
        '''   ゼロの場合、X と Y の順は同じ 
        '''   ゼロより大きい場合、Y は X より前 (いずれも X と Y の順は異なる) される)</returns>
        ''' <remarks></remarks>
        Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
            ' obj must be a SignNameSortKey or the cast throws; the mode of this key, not of obj,
            ' chooses the comparison.
            Dim intRet As Integer = 0

            Dim objToBeCompared As SignNameSortKey = CType(obj, SignNameSortKey)
            Dim objToBeComparedValue As String = objToBeCompared.Value
            Select Case m_typSort
                Case SORT_TYPE.Sign
                    intRet = CompareSign(m_strVal, objToBeComparedValue)
                Case SORT_TYPE.Name
                    intRet = CompareName(m_strVal, objToBeComparedValue)
            End Select

            Return intRet
        End Function

        ''' <summary>
        ''' Equal strings tie, an empty sign sorts after any non-empty one, and other pairs are
        ''' ordered by SignNumSortKey.
        ''' </summary>
        Private Function CompareSign(strSign1 As String, strSign2 As String) As Integer
            If strSign1 = strSign2 Then
                Return 0
            End If

            If strSign1 = "" Then
                Return 1
            End If

            If strSign2 = "" Then
                Return -1
            End If

            Dim objSignNumSortKey As SignNumSortKey = New SignNumSortKey(strSign1)
            Return objSignNumSortKey.CompareTo(New SignNumSortKey(strSign2))
        End Function

        ''' <summary>
        ''' Uses VB's string &gt; and &lt; operators, whose behaviour follows the file's Option
        ''' Compare setting.
        ''' </summary>
        Private Function CompareName(strName1 As String, strName2 As String) As Integer
            If strName1 > strName2 Then
                Return 1
            ElseIf strName1 < strName2 Then
                Return -1
            End If
            Return 0
        End Function

    End Class

    ''' <summary>
    ''' テキストへの名称編集に関する一連のデータを保持する
    ''' </summary>
    ''' <remarks></remarks>
    Private Class EditParagraphInfo
        'テキストのサンプリングの範囲
        Private m_rngSample As Range = Nothing
        '名称編集の対象範囲
        Private m_rngTarget As Range = Nothing
        'サンプリングした名称リスト
        Private m_lstName As New List(Of String)
        '新規入力名称
        Private m_lstNewName As New List(Of String)
        '削除名称
        Private m_lstDeletedName As New List(Of String)
        '存在フラグ（未使用）
        Private m_blnExistRange As Boolean = False

        ''' <summary>
        ''' 入力支援フォーム開始時に、名称を取得する対象テキストと、その時点の名称リストを設定する
        ''' </summary>
        ''' <param name="rngTarget"></param>
        ''' <param name="lstNameInDoc"></param>
        ''' <remarks></remarks>
        Public Sub New(rngTarget As Range, lstNameInDoc As List(Of String))
            ' Copies the document name list, so later changes to the caller's list do not affect
            ' this object. With no target the sample stays Nothing and ParagraphStart reports -1.
            NameListInDoc = New List(Of String)
            NameListInDoc.AddRange(lstNameInDoc)
            If rngTarget Is Nothing Then
                Exit Sub
            End If

            Dim rngBuf As Range = rngTarget.Duplicate
            SetTargetRange(rngTarget)
            Dim strText As String = "" & rngBuf.Text
            ' Leading whitespace is skipped so the first paragraph is the one holding the first
            ' visible character.
            Dim mt As Match = Regex.Match(strText, "^\s+")
            If mt.Success Then
                rngBuf.Start = rngBuf.Start + mt.Length
            End If

            'サンプリングの範囲は先頭段落の最後のセンテンス
            Dim rngLastSentence As Range = Nothing
            Dim parms As Paragraphs = rngBuf.Paragraphs
            If parms IsNot Nothing Then
                Dim pr As Paragraph = parms.First
                Dim rngLastParagraph As Range = pr.Range.Duplicate
                ' The first paragraph is cut at the target end, so its last sentence is the one
                ' containing the target's end, normally the caret; that sentence becomes the
                ' sampling range and its start identifies it through ParagraphStart.
                rngLastParagraph.End = rngBuf.End
                Dim srs As Sentences = rngLastParagraph.Sentences
                rngLastSentence = rngLastParagraph
                If srs IsNot Nothing AndAlso srs.Count > 0 Then
                    rngLastSentence = srs.Last
                End If
                m_rngSample = rngLastSentence.Duplicate
            End If
        End Sub

        Public Property NameListInDoc As List(Of String)

        Public ReadOnly Property ExistRange As Boolean
            Get
                Return m_blnExistRange
            End Get
        End Property

        ''' <summary>
        ''' -1 means nothing to sample; SampleSignNameInEnteredText compares this value between
        ''' instances to decide whether typing is still in the same sentence.
        ''' </summary>
        Public ReadOnly Property ParagraphStart As Integer
            Get
                If m_rngSample Is Nothing Then
                    Return -1
                End If
                Return m_rngSample.Start
            End Get
        End Property

        Public ReadOnly Property NameList As List(Of String)
            Get
                Return m_lstName
            End Get
        End Property

        Public ReadOnly Property NewNameList As List(Of String)
            Get
                Return m_lstNewName
            End Get
        End Property

        Public ReadOnly Property DeletedNameList As List(Of String)
            Get
                Return m_lstDeletedName
            End Get
        End Property

        ''' <summary>
        ''' 実際に挿入する範囲を設定する
        ''' </summary>
        ''' <param name="rngTarget"></param>
        ''' <remarks></remarks>
        Public Sub SetTargetRange(rngTarget As Range)
            m_rngTarget = rngTarget.Duplicate()
        End Sub

        ''' <summary>
        ''' テキストから名称を取得し、署名として入力するべき名称の一部を新規入力名称、それ以外は入力内容から削除された名称とする
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SampleName()
            ' Re-reads the sampled sentence, extended to the end of the sentence holding the
            ' current selection, and compares its words with the previous sampling. Names sampled
            ' before but now absent go to DeletedNameList; words not in NameListInDoc whose match
            ' overlaps the typed part go to NewNameList.
            If m_rngSample Is Nothing Then
                Exit Sub
            End If

            Dim rngBuf As Range = m_rngSample.Duplicate
            Dim doc As Microsoft.Office.Interop.Word.Document = rngBuf.Document
            Dim win As Microsoft.Office.Interop.Word.Window = doc.ActiveWindow
            Dim sel As Selection = win.Selection
            Dim rng As Range = sel.Range
            Dim rngDummySentence As Range = rng.Duplicate
            Dim ses As Sentences = rng.Sentences
            If ses.Count > 0 Then
                rngDummySentence = ses.Last
            End If
            rngBuf.[End] = rngDummySentence.End
            Dim intSentenceStart As Integer = rngBuf.Start
            Dim intStart As Integer = m_rngTarget.Start
            ' The typed part starts no earlier than the sentence.
            If intStart < intSentenceStart Then
                intStart = intSentenceStart
            End If

            Dim intSelEnd As Integer = rng.End

            Dim rngBefore As Range = m_rngTarget.Duplicate()
            rngBefore.SetRange(intSentenceStart, intStart)

            Dim strBefore As String = "" & rngBefore.Text
            ' intLenBefore and intLenAfter are lengths from the sentence start to the input start
            ' and to the selection end, used as offsets into the sentence text to locate the typed
            ' part.
            Dim intLenBefore As Integer = strBefore.Length

            Dim rngAfter As Range = m_rngTarget.Duplicate()
            rngAfter.SetRange(intSentenceStart, intSelEnd)

            Dim strAfter As String = "" & rngAfter.Text
            Dim intLenAfter As Integer = strAfter.Length

            Dim strSentence As String = rngBuf.Text

            ' The listed conjunctions (forms of "and" and "or") become line feeds so they split
            ' the sentence into separate words.
            strSentence = Regex.Replace(String.Concat("", strSentence), "(および|及び|または|又は|もしくは|若しくは|あるいは|或いは|或は)", vbLf)
            Dim lstWord As New List(Of String)
            Dim lstWordBuf As TextWordList = clsPatStory_DocCommon.GetTextWordList(strSentence, True, True, Nothing)
            lstWord.AddRange(lstWordBuf.WordList)
            ' Computed before the filter below, so a name counts as deleted only if it no longer
            ' appears in the sentence at all.
            m_lstDeletedName = m_lstName.FindAll(Function(x) Not lstWord.Contains(x))
            '文書中の名称リストにある名称は対象外
            lstWord = lstWord.FindAll(Function(x) Not NameListInDoc.Contains(x))
            Dim lstName As New List(Of String)
            ' Longest first so the alternation below prefers long words at a shared position.
            Dim lstNamesBySeq As IEnumerable(Of String) = lstWord.OrderByDescending(Function(x) String.Concat("", x).Length)
            If lstNamesBySeq.Count > 0 Then
                Dim strOrNames As String = ""
                Dim htBuf As New Dictionary(Of String, String)
                For Each strName As String In lstNamesBySeq
                    If Not htBuf.ContainsKey(strName) Then
                        htBuf.Add(strName, strName)
                    End If
                    If strOrNames <> "" Then
                        strOrNames &= "|"
                    End If
                    strOrNames &= Regex.Escape(String.Concat("", strName))
                Next
                strOrNames = "(" & strOrNames & ")"
                Dim mtsAllRefWord As MatchCollection = Regex.Matches(String.Concat("", strSentence), strOrNames)
                For Each mt As Match In mtsAllRefWord
                    Dim header As Integer = (mt.Index)
                    Dim tail As Integer = mt.Index + mt.Length
                    ' A match is taken when its span, widened by one character on each side,
                    ' overlaps the typed part. Example: lenBefore 5, lenAfter 12; a match at index
                    ' 3 of length 4 (tail 7) qualifies since 12 >= 2 and 5 <= 8, while a match at
                    ' index 20 (tail 24) fails and, as 12 < 24, ends the loop because later
                    ' matches lie further right.
                    If intLenAfter >= (header - 1) AndAlso intLenBefore <= (tail + 1) Then
                        Dim strWord As String = mt.Value
                        If htBuf.ContainsKey(strWord) Then
                            '入力範囲にある名称の場合のみリストに追加
                            lstName.Add(strWord)
                        End If
                    Else
                        If intLenAfter < tail Then
                            Exit For
                        End If
                    End If

                Next
            End If

            ' m_lstName becomes every eligible word of the sentence, not just the new ones, so the
            ' next call detects deletions against it.
            m_lstNewName = lstName
            m_lstName = lstWord

        End Sub

    End Class

    Public Sub New(ByVal wds As SelectedRangeWords)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        SetInit(wds)
    End Sub

    ''' <summary>
    ''' Completion and cursor tracking run only while the pane exists, is visible, and the
    ''' insert-word checkbox is checked.
    ''' </summary>
    Public ReadOnly Property AllowInsertWord As Boolean
        Get

            If m_cp Is Nothing OrElse (Not m_cp.Visible) OrElse Not chkUseInsertWord.Checked Then
                Return False
            End If

            Return True

        End Get
    End Property

    Public ReadOnly Property NameList As List(Of String)
        Get
            Return m_lstName
        End Get
    End Property

    ''' <summary>
    ''' Returns (sign text, name) pairs for each sign found by GetSignListFromDocText. Notations
    ''' come from parsing the sign, a full-width space and a fixed word with ListSignData and taking
    ''' each non-error entry's Sign; the bare sign is added if not among them, and original
    ''' notations equal to the sign in half- or full-width parentheses are added last. Example: sign
    ''' "10" whose original list holds "（10）" also yields ("（10）", name).
    ''' </summary>
    Public Shared Function GetSignNameListFromText(strText As String, Optional lstAcceptWord As List(Of String) = Nothing) As List(Of KeyValuePair(Of String, String))
        Dim lstRet As New List(Of KeyValuePair(Of String, String))
        Dim lstSignWord As List(Of SignWord)
        lstSignWord = clsPatStory_DocCommon.GetSignListFromDocText(New FirstSampleSignName, strText, lstAcceptWord, False, False)

        For Each sgw As SignWord In lstSignWord
            Dim strName As String = sgw.Word
            Dim blnHasItself As Boolean = False
            Dim strSign As String = sgw.Sign
            Dim strPattern As String = "^[\(（]" & Regex.Escape(strSign) & "[\)）]$"
            Dim lstOrigin As List(Of String) = sgw.OriginalSignList.FindAll(Function(x) Regex.IsMatch(String.Concat("", x), strPattern))

            Dim dmyData As New ListSignData(strSign & "　ダミー", vbLf, "　", False)
            For Each sgd As SignData In dmyData.List.Where(Function(c) Not c.Err)
                Dim strImg As String = sgd.Sign
                Dim kvp As KeyValuePair(Of String, String) = New KeyValuePair(Of String, String)(strImg, strName)
                ' A pair already returned, for this sign or an earlier one, is not added again in
                ' this loop.
                If Not lstRet.Contains(kvp) Then
                    lstRet.Add(kvp)
                    '符号自体がリストにある場合
                    blnHasItself = blnHasItself OrElse strImg = strSign
                End If
            Next
            '符号自体がリストにない場合：符号のデータを追加
            If Not blnHasItself Then
                lstRet.Add(New KeyValuePair(Of String, String)(strSign, strName))
            End If
            '該当名称の元の符号表記をリストへ追加
            For Each strPattern2 As String In lstOrigin
                lstRet.Add(New KeyValuePair(Of String, String)(strPattern2, strName))
            Next
        Next

        Return lstRet
    End Function

    ''' <summary>
    ''' Public entry that runs the same completion as Enter, subject to the same availability
    ''' checks.
    ''' </summary>
    Public Sub InsertNameByEnteredChar()
        If Not IsKeyPressedEventAvailable() Then
            Exit Sub
        End If

        InsertKeyWord()

    End Sub

    ''' <summary>
    ''' Skipped while a popup completion is in progress, so its caret moves do not reset the input
    ''' start.
    ''' </summary>
    Private Sub doc_SelectionChange(sender As Object, e As SelectionEventArgs)
        If AllowInsertWord Then
            WriteDebugLog("doc_SelectionChange", "カーソル位置確認")
            If Not m_blnLastPartWordTesting Then
                WatchCursorPos()
            End If
        End If
    End Sub

    Private Sub ctrRefWordsS_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try
            ' m_doc is assigned only late in SetInit, so removing its handler can throw; the error
            ' is ignored.
            RemoveHandler m_doc.SelectionChange, AddressOf doc_SelectionChange
        Catch ex As Exception

        End Try
        RemoveHandler InterceptKeys.EnterKeyPressed, AddressOf app_EnterKeyPressed
        RemoveHandler InterceptKeys.OtherKeyPressed, AddressOf app_OtherKeyPressed

    End Sub

    ''' <summary>
    ''' Detaches every handler and removes this pane from the add-in's panes when the document shuts
    ''' down; all errors are swallowed.
    ''' </summary>
    Private Sub doc_Shutdown()

        Try

            Try
                RemoveHandler m_doc.SelectionChange, AddressOf doc_SelectionChange
            Catch ex As Exception

            End Try
            RemoveHandler InterceptKeys.EnterKeyPressed, AddressOf app_EnterKeyPressed
            RemoveHandler InterceptKeys.OtherKeyPressed, AddressOf app_OtherKeyPressed

            Dim appSuppWriter As ThisAddIn_Spw = Globals.ThisAddIn_Spw
            appSuppWriter.CustomTaskPanes.Remove(m_cp)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cp_VisibleChanged(sender As Object, e As System.EventArgs)
        Try
            ' Any visibility change abandons a completion in progress; the highlight check is
            ' queued with BeginInvoke so it runs after this event returns.
            ResetPara()
            BeginInvoke(New Action(AddressOf CheckTaskPaneStat))
        Catch ex As Exception
            ShowErr("ctrRefWordsS.cp_VisibleChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the pane is hidden, saved highlights are restored unless keep-highlight is checked;
    ''' either way the saved entries are forgotten, so showing the pane again starts with none.
    ''' </summary>
    Private Sub CheckTaskPaneStat()
        If Not m_cp.Visible AndAlso Not m_cp.Visible Then
            'キープとなっていない場合
            If Not chkKeepHilight.Checked Then
                subDelHighlight(m_dicOldHighlight)
            End If
            m_dicOldHighlight.Clear()
        End If
    End Sub

    Private Sub cmdShowSelRange_Click(sender As Object, e As EventArgs) Handles cmdShowSelRange.Click
        Try
            ' Reselects and scrolls to the range remembered from the last snapshot taken with a
            ' selection.
            If m_rngSelected IsNot Nothing Then
                m_rngSelected.Select()

                m_oWin.ScrollIntoView(m_rngSelected)
            End If
        Catch ex As Exception
            ShowErr("ctrRefWordsS.cmdShowSelRange_Click", ex)
        End Try
    End Sub

    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click, cmdAdd.Click
        Try
            ' Refresh replaces the list with the current target's names; Add, which shares this
            ' handler, appends them.
            RefreshList(sender.Equals(cmdAdd))
        Catch ex As Exception
            ShowErr("ctrRefWordsS.cmdRefresh_Click", ex)
        End Try
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        Try
            ' Clears only m_lstName; FilterGridData rebuilds the filtered list and the grid from
            ' it.
            m_lstName.Clear()
            FilterGridData()
        Catch ex As Exception
            ShowErr("ctrRefWordsS.cmdClear_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the use-selected-range box is checked and nothing is selected now, the remembered range
    ''' is selected first so the snapshot covers it instead of the whole document. A snapshot
    ''' returned here also updates the remembered range and the range panel.
    ''' </summary>
    Private Function GetTargetRangeWords(Optional lstRefWord As List(Of String) = Nothing, Optional blnShowWarn As Boolean = True, Optional blnShowWaitMsg As Boolean = True) As SelectedRangeWords
        Dim oSel As Microsoft.Office.Interop.Word.Selection = m_oWin.Selection
        If m_rngSelected IsNot Nothing AndAlso chkUseSelRange.Checked Then
            Dim rng As Range = oSel.Range
            If TrimMultiLine(rng.Text) = "" Then
                m_rngSelected.Select()
            End If
        End If

        Dim wds As SelectedRangeWords = GetSelectedRangeWords(m_oWin, lstRefWord, blnShowWarn, blnShowWaitMsg)
        If wds IsNot Nothing Then SetSelectedRange(wds)
        Return wds

    End Function

    Private Sub SetSelectedRange(wds As SelectedRangeWords)
        ' 指定範囲の取得
        Dim rng As Range = wds.SelectedRange
        ' The checkbox and the range panel follow whether the new snapshot came from a selection;
        ' a whole-document snapshot forgets the remembered range.
        Dim blnEnabled As Boolean = (rng IsNot Nothing)

        If blnEnabled Then
            m_rngSelected = rng
        Else
            m_rngSelected = Nothing
        End If

        chkUseSelRange.Checked = blnEnabled

        ' 該当するレンジがある場合
        pnlSelRangeInfo.Enabled = Not m_rngSelected Is Nothing

    End Sub

    ''' <summary>
    ''' Builds a snapshot for a window, passing as accepted words only those reference words
    ''' containing a character outside katakana and CJK ideographs. With no names found it warns and
    ''' returns Nothing when blnShowWarn is set, and otherwise returns the empty snapshot, so
    ''' callers passing False get an object unless an exception is thrown; the wait form is closed
    ''' in Finally.
    ''' </summary>
    Public Shared Function GetSelectedRangeWords(oWin As Microsoft.Office.Interop.Word.Window, Optional lstRefWord As List(Of String) = Nothing, Optional blnShowWarn As Boolean = True, Optional blnShowWaitMsg As Boolean = True) As SelectedRangeWords

        Dim objWait As WaitMessage = Nothing
        If blnShowWaitMsg Then
            objWait = New WaitMessage(oWin, "処理中．．．")
        End If
        Try
            Dim lstAcceptWord As List(Of String) = Nothing
            If lstRefWord IsNot Nothing Then
                lstAcceptWord = lstRefWord.FindAll(Function(x) Regex.IsMatch(String.Concat("", x), "[^\p{IsKatakana}\p{IsCJKUnifiedIdeographs}]"))
            End If
            Dim objSrcRngWds As New SelectedRangeWords(oWin, lstAcceptWord)
            ' An empty name list is the only case that produces the warning.
            If objSrcRngWds.NameList.Count = 0 Then
                If blnShowWarn Then
                    Dim strWarn As String = ""
                    strWarn = "抽出したい名称を含む本文テキストを選択してください。"
                    ShowMsg(New WordWindow(WordHanleUtility.GetHandleByWordWindow(oWin)), MSG_TYPE.WAR, "確認", strWarn)
                    Return Nothing
                End If
            End If
            Return objSrcRngWds
        Finally
            If objWait IsNot Nothing Then
                objWait.Close()
            End If
        End Try
    End Function

    Private Sub cmdMemoLog_Click(sender As Object, e As EventArgs) Handles cmdMemoLog.Click
        WriteDebugLog("cmdMemoLog_Click", "dlgMemoLog表示")
        Using frm As New dlgMemoLog
            frm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub chkUseInsertWord_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseInsertWord.CheckedChanged
        Try
            If m_blnLoaded Then
                ' Toggling resets the Enter state, refocuses the document with a fresh input
                ' start, then saves the setting.
                m_blnEnterEditing = False
                m_blnEnterPrevious = True
                SelectWordDoc(True)
                m_htParaUser("USE_INSERT_WORD") = ConvBlnToStr(chkUseInsertWord.Checked)
                SaveAppUserPara(m_htParaUser)
            End If
        Catch ex As Exception
            ShowErr("ctrRefWordsS.chkUseInsertWord_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub chkKeepHilight_CheckedChanged(sender As Object, e As EventArgs) Handles chkKeepHilight.CheckedChanged
        Try
            If m_blnLoaded Then
                m_htParaUser("REF_WORDS_KEEP_HILIGHT") = ConvBlnToStr(chkKeepHilight.Checked)
                SaveAppUserPara(m_htParaUser)
            End If
        Catch ex As Exception
            ShowErr("ctrRefWordsS.chkUseInsertWord_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub chkFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkIgnoreShortWord.CheckedChanged
        Try
            If Not m_blnLoaded Then
                Exit Sub
            End If

            ' Refiltering is queued with BeginInvoke and runs after this handler; the setting is
            ' saved immediately.
            BeginInvoke(New Action(AddressOf FilterGridData))

            m_htParaUser("IGNORE_SHORT_NAME") = ConvBlnToStr(chkIgnoreShortWord.Checked)
            SaveAppUserPara(m_htParaUser)
        Catch ex As Exception
            ShowErr("ctrRefWordsS.chkFilter_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub chkListUpNew_CheckedChanged(sender As Object, e As EventArgs) Handles chkListUpNewName.CheckedChanged
        Try
            If Not m_blnLoaded Then
                Exit Sub
            End If

            ' Refocuses the document and resets the input start before saving.
            SelectWordDoc(True)

            m_htParaUser("LIST_UP_NEW_NAME") = ConvBlnToStr(chkListUpNewName.Checked)
            SaveAppUserPara(m_htParaUser)
        Catch ex As Exception
            ShowErr("ctrRefWordsS.chkListUpNew_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub app_EnterKeyPressed(sender As Object, e As EventArgs)
        Try
            If Not IsKeyPressedEventAvailable() Then
                Exit Sub
            End If

            ' Enter is ignored while a popup is open or before any input key has been typed since
            ' the last reset.
            If m_blnEnterEditing OrElse m_blnEnterPrevious Then
                WriteDebugLog("app_EnterKeyPressed", "m_blnEnterEditing=" & m_blnEnterEditing.ToString & vbTab & "m_blnEnterPrevious" & m_blnEnterPrevious.ToString)
                Exit Sub
            End If

            WriteDebugLog("app_EnterKeyPressed", "Enter押下")
            InsertKeyWord()
        Catch ex As Exception
            ShowErr("ctrRefWordsS.app_EnterKeyPressed", ex)
        End Try

    End Sub

    Private Sub app_OtherKeyPressed(sender As Object, e As InterceptKeys.DocKeyPressedEventArgs)
        Try
            If Not IsKeyPressedEventAvailable() Then
                Exit Sub
            End If

            Dim typKey As System.Windows.Forms.Keys = e.PressedKey
            WriteDebugLog("app_OtherKeyPressed", typKey.ToString() & "(" & CInt(typKey) & ")")
            ' An input key clears the Enter guard and lets WatchCursorPos keep or reset the input
            ' start.
            If IsDocInputKey(typKey) Then
                WriteDebugLog("app_OtherKeyPressed", "IsDocInputKey=True")
                If m_blnEnterPrevious Then
                    m_blnEnterPrevious = False
                End If

                WatchCursorPos()
            End If
            ' Back and Delete can remove names from the sentence being typed, so sampling runs
            ' again to drop them from the lists.
            If typKey = Keys.Back OrElse typKey = Keys.Delete Then
                SampleSignNameInEnteredText()
            End If

        Catch ex As Exception
            ShowErr("ctrRefWordsS.app_OtherKeyPressed", ex)
        End Try
    End Sub

    Private Sub frmContext_TargetWordSelected(sender As Object, e As frmContext.TargetWordSelectedEventArgs)
        Try
            ' Unsubscribing first makes one popup paste at most once.
            RemoveHandler m_frmContext.TargetWordSelected, AddressOf frmContext_TargetWordSelected

            PasteRefWord(e.SelectedWordInfo)

        Catch ex As Exception
            ShowErr("ctrRefWordsS.frmContext_TargetWordSelected", ex)
        End Try
    End Sub

    Private Sub frmContext_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs)
        Try
            RemoveHandler m_frmContext.FormClosed, AddressOf frmContext_FormClosed

            m_blnEnterEditing = False

            ' Handlers are reattached by timWait about 100 ms later rather than here.
            timWait.Interval = 100
            timWait.Start()

        Catch ex As Exception
            ShowErr("ctrRefWordsS.frmContext_FormClosed", ex)
        End Try
    End Sub

    Private Sub timWait_Tick(sender As Object, e As System.EventArgs) Handles timWait.Tick
        timWait.Stop()

        ' Removing before adding keeps each handler subscribed once, since VB ignores removing a
        ' handler that is not attached; the hook and testing flags are then cleared, ending the
        ' popup cycle.
        RemoveHandler InterceptKeys.EnterKeyPressed, AddressOf app_EnterKeyPressed
        RemoveHandler InterceptKeys.OtherKeyPressed, AddressOf app_OtherKeyPressed
        RemoveHandler m_doc.SelectionChange, AddressOf doc_SelectionChange
        AddHandler InterceptKeys.EnterKeyPressed, AddressOf app_EnterKeyPressed
        AddHandler InterceptKeys.OtherKeyPressed, AddressOf app_OtherKeyPressed
        AddHandler m_doc.SelectionChange, AddressOf doc_SelectionChange
        InterceptKeys.AllHook = False
        m_blnLastPartWordTesting = False

    End Sub

    Private Sub dgvWord_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvWord.CellBeginEdit
        Try
            ' Only text cells hook document mouse clicks, so clicking into the document ends that
            ' edit.
            If TypeOf dgvWord.Columns(e.ColumnIndex) Is DataGridViewTextBoxColumn Then
                m_blnGridEditing = True

                AddHandler InterceptKeys.DocMouseHook, AddressOf app_DocMouseHook
            End If

        Catch ex As Exception
            ShowErr("ctrRefWordsS.dgvWord_CellBeginEdit", ex)
        End Try
    End Sub

    Private Sub dgvWord_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvWord.CellEnter
        ' Moving between cells re-anchors the input start at the current caret.
        ResetInputPos()

    End Sub

    ''' <summary>
    ''' Some grids toggle a check box cell without marking it dirty, so the handler below never
    ''' commits it. The click commits a toggled value that is not committed yet.
    ''' </summary>
    Private Sub dgvWord_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvWord.CellContentClick
        Dim cel As DataGridViewCell = dgvWord.CurrentCell
        ' Only highlight-column cells whose shown state differs from their stored value are
        ' committed.
        If e.ColumnIndex = COL_HILIGHT.Index AndAlso cel IsNot Nothing AndAlso CBool(cel.EditedFormattedValue) <> CBool(cel.Value) Then
            dgvWord.EndEdit()
        End If
    End Sub

    Private Sub dgvWord_CurrentCellDirtyStateChanged(sender As Object, e As System.EventArgs) Handles dgvWord.CurrentCellDirtyStateChanged
        If dgvWord.IsCurrentCellDirty Then

            ' Check box edits are committed at once so CellValueChanged runs HilightWord on the
            ' click itself.
            If TypeOf dgvWord.Columns(dgvWord.CurrentCell.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                dgvWord.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

            If AllowInsertWord Then
                WriteDebugLog("dgvWord_CurrentCellDirtyStateChanged", "カーソル位置確認")
                If Not m_blnLastPartWordTesting Then
                    WatchCursorPos()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' データグリッドビューの各行のCOL_HILIGHTの値が変更された場合に発生するイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvWord_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvWord.CellValueChanged
        If m_blnGridSetting Then
            Exit Sub
        End If
        If e.ColumnIndex = COL_HILIGHT.Index Then
            ' Update repaints before HilightWord is queued with BeginInvoke.
            Update()
            BeginInvoke(New Action(Of Integer)(AddressOf HilightWord), e.RowIndex)
        End If
    End Sub

    ''' <summary>
    ''' 該当名称を本文内でハイライトする
    ''' </summary>
    ''' <param name="intRow">抽出名称を含むデータグリッドビューの行インデックス</param>
    ''' <remarks></remarks>
    Private Sub HilightWord(intRow As Integer, Optional blnSearchSameNameRows As Boolean = True)
        'ハイライトする場合True、解除する場合False
        Dim cel As DataGridViewCell = dgvWord(COL_HILIGHT.Index, intRow)
        ' Highlights or clears every occurrence of the row's name in the target, skipping spots
        ' inside longer listed names that contain it. With blnSearchSameNameRows False only
        ' occurrences whose exact span is already in m_dicOldHighlight are touched, no wait form
        ' is shown, and no scrolling or not-found warning happens; original colours are saved
        ' before highlighting and handed to subDelHighlight when clearing.
        Dim blnHilight As Boolean = CBool(cel.Value)
        Dim strName As String = "" & dgvWord(COL_NAME.Index, intRow).Value  '該当名称
        Dim lstOK As New List(Of Range)    '対象範囲内の該当名称の位置
        Dim rngFOk As Range = Nothing      '挿入ポイント検索用レンジ
        Dim dicHLColor As New Dictionary(Of Range, WdColorIndex)

        Dim oSel As Selection = m_oWin.Selection
        Dim oApp As Microsoft.Office.Interop.Word.Application = m_oWin.Application
        Dim rngSave As Range = oSel.Range
        rngSave.Collapse(WdCollapseDirection.wdCollapseStart)

        oApp.ScreenUpdating = False
        Try
            'データグリッドビューの該当行にある名称を持つ検索レンジを全件抽出する
            Dim cls As SelectedRangeWords = GetTargetRangeWords(NameList, False, blnSearchSameNameRows)
            Dim lstTgt As List(Of Range) = cls.TargetRangeList

            Dim dicRangeNames As New List(Of KeyValuePair(Of Range, List(Of Range)))
            '該当名称を一部に含む他の名称を全件抽出する
            Dim lstContainName As IEnumerable(Of String) = cls.NameList.Where(Function(k) k <> strName AndAlso InStr(k, strName) > 0).OrderByDescending(Function(k) k.Length)

            '対象外とするレンジを特定する
            For Each rngTgt As Range In lstTgt
                Dim lstC03OneRow As New List(Of Range)
                For Each strC03 As String In lstContainName
                    If strC03 <> strName Then

                        lstC03OneRow.AddRange(cls.ExceptRangeList)
                        Dim rngFind As Range = rngTgt.Duplicate
                        rngFind.Collapse(WdCollapseDirection.wdCollapseStart)
                        rngFind.Select()

                        Dim oFind As Microsoft.Office.Interop.Word.Find
                        oSel = m_oWin.Selection
                        oFind = oSel.Find

                        With oFind
                            .MatchWildcards = False
                            .Text = strC03
                            .Wrap = WdFindWrap.wdFindStop
                            .Forward = True
                            .MatchCase = True
                            .MatchByte = True

                            Do While .Execute()
                                Dim rngTmp As Range = m_oWin.Selection.Range
                                If rngTmp.Start >= rngTgt.[End] Then
                                    Exit Do
                                End If
                                lstC03OneRow.Add(rngTmp.Duplicate)
                            Loop
                        End With
                    End If
                Next

                dicRangeNames.Add(New KeyValuePair(Of Range, List(Of Range))(rngTgt, lstC03OneRow))

            Next

            '該当名称のレンジを"lstOK"に追加する
            For Each pr As KeyValuePair(Of Range, List(Of Range)) In dicRangeNames
                Dim rngTgtRow As Range = pr.Key
                Dim lstC03OneRow As List(Of Range) = pr.Value
                Dim rngFind As Range = rngTgtRow.Duplicate
                rngFind.Collapse(WdCollapseDirection.wdCollapseStart)
                rngFind.Select()

                Dim oFind As Microsoft.Office.Interop.Word.Find
                oSel = m_oWin.Selection
                oFind = oSel.Find

                With oFind
                    .MatchWildcards = False
                    .Text = strName
                    .Wrap = WdFindWrap.wdFindStop
                    .Forward = True
                    .MatchCase = True
                    .MatchByte = True

                    Do While .Execute()

                        Dim rngHit As Range = m_oWin.Selection.Range
                        If rngHit.Start >= rngTgtRow.[End] Then
                            Exit Do
                        End If

                        If Not lstC03OneRow.Exists(Function(x) IntersectRange(x, rngHit)) Then
                            Dim blnTarget As Boolean = True
                            If Not blnSearchSameNameRows Then
                                ' In restricted mode a hit counts only if its exact span was
                                ' highlighted before.
                                blnTarget = (m_dicOldHighlight.Keys.Where(Function(r) (r.Start = rngHit.Start) AndAlso (r.End = rngHit.End)).Count > 0)
                            End If

                            If blnTarget Then
                                ' Looks for a saved key with the same span, since a fresh Range
                                ' over the same text is a different key.
                                Dim rngT As Range = m_dicOldHighlight.Where(Function(c) (c.Key.Start = rngHit.Start AndAlso c.Key.[End] = rngHit.[End])).Select(Function(c) c.Key).FirstOrDefault

                                If rngT Is Nothing Then
                                    rngT = rngHit.Duplicate
                                    If blnHilight Then
                                        ' The existing highlight colour is recorded only when
                                        ' first highlighting a span.
                                        m_dicOldHighlight.Add(rngT, rngT.HighlightColorIndex)
                                    End If
                                ElseIf Not blnHilight Then
                                    'ハイライト消去の場合
                                    If Not dicHLColor.ContainsKey(rngT) Then
                                        ' When clearing, the saved colour moves to dicHLColor for
                                        ' restoring and its entry is dropped.
                                        dicHLColor.Add(rngT, m_dicOldHighlight(rngT))
                                    End If
                                    m_dicOldHighlight.Remove(rngT)
                                End If

                                lstOK.Add(rngT)
                                If blnHilight Then
                                    '先頭位置処理
                                    If rngFOk Is Nothing OrElse (rngT.Start < rngFOk.Start) Then
                                        rngFOk = rngT.Duplicate
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End With
            Next

        Finally
            '選択範囲をリセット
            rngSave.Select()
            oApp.ScreenUpdating = True
        End Try

        Dim colGrid As Color = SystemColors.Window
        If blnSearchSameNameRows Then

            If blnHilight AndAlso rngFOk IsNot Nothing Then
                rngFOk.Collapse(WdCollapseDirection.wdCollapseStart)
                rngFOk.Select()

                m_oWin.ScrollIntoView(rngFOk)
            End If

            If lstOK.Count = 0 Then
                Dim strWarnName As String = strName
                ShowMsg(New WordWindow(WordHanleUtility.GetHandleByWordWindow(m_oWin)), MSG_TYPE.WAR, "確認", "対象範囲には「{0}」が見つかりませんでした。", strWarnName)
                If blnHilight Then
                    ' The checkbox is unchecked with m_blnGridSetting set, so CellValueChanged
                    ' does not run HilightWord again.
                    m_blnGridSetting = True
                    Try
                        cel.Value = False
                        dgvWord.EndEdit()
                    Finally
                        m_blnGridSetting = False
                    End Try
                End If
                cel.Style.BackColor = colGrid
                cel.Style.SelectionBackColor = colGrid
                Exit Sub
            End If
        End If

        Dim colC03 As WdColor
        If blnHilight Then
            colC03 = WdColor.wdColorRed

            If m_dicWordColor.ContainsKey(strName) Then
                colC03 = CType(m_dicWordColor(strName), WdColor)
            Else
                ' Wraps the palette index before reading it; see m_intColorIndex.
                If m_intColorIndex >= m_ARY_COLOR2.Count Then
                    m_intColorIndex = 0
                End If
                colC03 = m_ARY_COLOR2(m_intColorIndex)
                m_dicWordColor.Add(strName, CType(colC03, WdColorIndex))
                m_intColorIndex += 1
            End If

            colGrid = GetColorValue(colC03)
            '検出レンジをハイライト
            For Each rng As Range In lstOK
                ' The highlight index is set to automatic and the colour is applied as background
                ' shading by SetBackGroundPatternColor; the colour saved earlier in
                ' m_dicOldHighlight is what clearing passes back.
                rng.HighlightColorIndex = WdColorIndex.wdAuto
                SetBackGroundPatternColor(rng, colC03)
            Next
        Else
            ' Only ranges found in this call are handed to subDelHighlight, with their saved
            ' colours.
            subDelHighlight(dicHLColor, strName)
        End If
        'セルの色を設定
        cel.Style.BackColor = colGrid
        cel.Style.SelectionBackColor = colGrid
    End Sub


    Private Sub app_DocMouseHook(sender As Object, e As InterceptKeys.DocMouseHookEventArgs)
        Select Case e.Message
            Case InterceptKeys.MOUSE_MESSAGE.LDown, InterceptKeys.MOUSE_MESSAGE.RDown
                ' A click outside this control's screen rectangle ends the grid edit: Validate
                ' raises validation for the edited cell, then focus returns to the document.
                If Not RectangleToScreen(ClientRectangle).Contains(e.Location) Then
                    RemoveHandler InterceptKeys.DocMouseHook, AddressOf app_DocMouseHook

                    Validate()
                    SelectWordDoc(True)

                End If
        End Select
    End Sub

    Private Sub dgvWord_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvWord.CellEndEdit
        Try
            m_blnGridEditing = False

            RemoveHandler InterceptKeys.DocMouseHook, AddressOf app_DocMouseHook
        Catch ex As Exception
            ShowErr("ctrRefWordsS.dgvWord_CellEndEdit", ex)
        End Try
    End Sub

    Private Sub dgvWord_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvWord.ColumnHeaderMouseClick
        Try
            Dim tsKey As RefDocWordsDgvSortComparer.SORT_TYPE

            ' Only the name column header sorts.
            Select Case e.ColumnIndex
                Case COL_NAME.Index
                    tsKey = RefDocWordsDgvSortComparer.SORT_TYPE.Word
                Case Else
                    Exit Sub
            End Select

            SortGrid(tsKey)
            SelectWordDoc(False)

        Catch ex As Exception
            ShowErr("ctrRefWordsS.dgvWord_ColumnHeaderMouseClick", ex)
        End Try
    End Sub

    Private Sub cmiPasteWord_Click(sender As Object, e As EventArgs) Handles cmiPasteWord.Click
        Try
            ' Types the selected row's name at the Word selection, then refocuses the document and
            ' resets the input start.
            Dim intR As Integer = SelectedGridRowIndex()
            If intR < 0 Then
                Exit Sub
            End If

            Dim strName As String = dgvWord(COL_NAME.Index, intR).Value

            Dim objDoc As Microsoft.Office.Interop.Word.Document = m_oWin.Document
            Dim oSel As Microsoft.Office.Interop.Word.Selection = m_oWin.Selection
            oSel.TypeText(strName)
            SelectWordDoc(True)

        Catch ex As Exception
            ShowErr("ctrRefWordsS.cmiPasteWord_Click", ex)
        End Try
    End Sub

    Private Sub cmn_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmn.Opening
        Try

            Dim index As Integer = SelectedGridRowIndex()
            ' The menu opens only for an existing row that is not the new-row placeholder.
            If index < 0 Then
                e.Cancel = True
                Exit Sub
            End If

            Dim cel As DataGridViewRow = dgvWord.Rows(index)
            If cel.IsNewRow Then
                e.Cancel = True
            End If

        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub

    Private Sub cmiAddExceptWord_Click(sender As Object, e As EventArgs) Handles cmiAddExceptWord.Click
        Try
            ' Deletes the row and also saves the name as an excluded word.
            DeleteRow(True)
        Catch ex As Exception
            ShowErr("ctrRefWordsS.cmiAddExceptWord_Click", ex)
        End Try
    End Sub

    Private Sub cmiDeleteRow_Click(sender As Object, e As EventArgs) Handles cmiDeleteRow.Click
        Try
            DeleteRow()
        Catch ex As Exception
            ShowErr("ctrRefWordsS.cmiDeleteRow_Click", ex)
        End Try
    End Sub

    Private Sub dgvWord_CellMouseDown(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvWord.CellMouseDown
        Try
            If e.RowIndex < 0 Then
                Exit Sub
            End If

            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                ' Right-click selects the clicked cell unless it is already selected, so the
                ' context menu acts on the row under the mouse.
                dgvWord.Focus()

                Dim cel As DataGridViewCell = dgvWord(e.ColumnIndex, e.RowIndex)

                If Not cel.Selected Then
                    dgvWord.ClearSelection()
                    cel.Selected = True
                End If
            End If

        Catch ex As Exception
            ShowErr("ctrRefWordsS.dgvWord_CellMouseDown", ex)
        End Try
    End Sub

    Private Sub dgvWord_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvWord.CellValidating
        Dim cel As DataGridViewCell
        Try
            Dim intR As Integer = e.RowIndex
            Dim intC As Integer = e.ColumnIndex
            Dim rw As DataGridViewRow = dgvWord.Rows(intR)
            cel = dgvWord(intC, intR)
            If rw.IsNewRow Then
                Exit Sub
            End If

            Dim strOrgName As String
            Dim strCurName As String = Nothing

            Select Case intC
                Case COL_NAME.Index
                    '名称列の場合
                    strOrgName = "" & cel.Value
                    ' Only the name column is handled; the trimmed new text is compared with the
                    ' stored value.
                    strCurName = Trim("" & e.FormattedValue)

                Case Else
                    Exit Sub
            End Select

            '名称が空にされた場合
            If strOrgName <> "" AndAlso strCurName = "" Then
                ' Clearing a non-empty name cancels the edit and restores the old name.
                dgvWord.CancelEdit()
                Exit Sub
            End If

            If strOrgName <> strCurName Then
                ' Both lists lose the old name and get the new one appended, keeping them
                ' consistent with the grid.
                EditNameList(m_lstName, strOrgName, strCurName)
                EditNameList(m_lstName_Filter, strOrgName, strCurName)
            End If
            ' Renaming in the document is queued only for user edits that change a non-empty name
            ' to another non-empty name; typing into an empty cell only updates the lists.
            ' BeginInvoke moves the document change out of the validating event.
            If (strOrgName <> "" OrElse strCurName = "") Then
                'エラー防止のため、同一セル中でのcell.IsCurrentCellDirtyに対する処理をバックグラウンドへ
                If Not m_blnGridSetting Then
                    'データグリッドビュー更新を伴わない場合に処理
                    If strCurName <> "" AndAlso strCurName <> strOrgName Then
                        BeginInvoke(New Action(Of String, String)(AddressOf ReplaceEditedWord), strOrgName, strCurName)
                    End If
                End If
            End If

        Catch ex As Exception
            ShowErr("ctrRefWordsS.dgvWord_CellValidating", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the old name with the new one throughout the current target as one custom undo
    ''' record, closed in Finally even on error. The old name is put back into m_lstName, which
    ''' NameList returns, so it is passed as an accepted word when the snapshot is rebuilt; the
    ''' replacement runs only if that snapshot still finds the old name, and otherwise a warning is
    ''' shown.
    ''' </summary>
    Private Sub ReplaceEditedWord(strOrgName As String, strNewName As String)
        Dim appSpw As ThisAddIn_Spw = Globals.ThisAddIn_Spw
        Dim rcrUndo As UndoRecord = appSpw.Application.UndoRecord
        rcrUndo.StartCustomRecord("dgvWord_CellValidating")
        Try
            Dim lstName As List(Of String) = Me.NameList
            If Not lstName.Contains(strOrgName) Then
                lstName.Add(strOrgName)
            End If

            Dim cls As SelectedRangeWords = GetTargetRangeWords(lstName, False, False)

            If cls.NameList.Contains(strOrgName) Then
                cls.ReplaceWord(strOrgName, strNewName, m_dicOldHighlight)
            Else
                ShowMsg(New WordWindow(WordHanleUtility.GetHandleByWordWindow(m_oWin)), MSG_TYPE.WAR, "確認", "対象範囲には変更前の「{0}」が見つかりませんでした。", strOrgName)
            End If
        Finally
            rcrUndo.EndCustomRecord()
        End Try
    End Sub

#Region " 内部処理 "
    ''' <summary>
    ''' 参考キーワード一覧作成用パネルを表示する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetInit(wds As SelectedRangeWords)

        'ToolTip設定
        tip.SetToolTip(Me.cmdClear, "名称リストをクリアします。")
        tip.SetToolTip(Me.cmdAdd, "名称リストに対象範囲の内容を追加します。")
        tip.SetToolTip(Me.cmdRefresh, "名称リストを対象範囲の内容に更新します。")

        ' Registers the pane on the snapshot's window, restores saved checkbox states, fills the
        ' grid, and only then subscribes to key, visibility and document events and sets
        ' m_blnLoaded, so restoring settings does not re-save them.
        ResetPara()

        m_oWin = wds.WordWindow

        'パネル表示
        Visible = False

        Dim appSuppWriter As ThisAddIn_Spw = Globals.ThisAddIn_Spw
        ' The pane is tied to this window, so it appears only there.
        m_cp = appSuppWriter.CustomTaskPanes.Add(Me, "本文から抽出したキーワード一覧", m_oWin)

        m_cp.DockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
        cmdMemoLog.Visible = m_blnDebugMode

        m_cp.Visible = True '★パネル表示
        Visible = True

        'パネルサイズ
        m_cp.Width = Width + 30
        m_cp.DockPositionRestrict = MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoHorizontal

        SetGridElementSizeByDpi(dgvWord)

        Dim strInsertWord As String
        ' An empty saved value leaves the designer's default checked state.
        strInsertWord = "" & m_htParaUser("USE_INSERT_WORD")
        If strInsertWord <> "" Then
            chkUseInsertWord.Checked = ConvStrToBln(strInsertWord)
        End If


        Const KEEP_HILIGHT As String = "REF_WORDS_KEEP_HILIGHT"
        Dim strKeepHilight As String
        strKeepHilight = "" & m_htParaUser(KEEP_HILIGHT)
        If strKeepHilight <> "" Then
            chkKeepHilight.Checked = ConvStrToBln(strKeepHilight)
        End If

        Const IGNORE_SHORT_NAME = "IGNORE_SHORT_NAME"
        Dim strIgnoreShortName As String
        strIgnoreShortName = "" & m_htParaUser(IGNORE_SHORT_NAME)
        If strIgnoreShortName <> "" Then
            chkIgnoreShortWord.Checked = ConvStrToBln(strIgnoreShortName)
        End If

        Const LIST_UP_NEW_NAME = "LIST_UP_NEW_NAME"
        Dim strListUpNewName As String = "" & m_htParaUser(LIST_UP_NEW_NAME)
        If strListUpNewName <> "" Then
            chkListUpNewName.Checked = ConvStrToBln(strListUpNewName)
        End If

        SetGridData(wds)

        AddHandler InterceptKeys.EnterKeyPressed, AddressOf app_EnterKeyPressed
        AddHandler InterceptKeys.OtherKeyPressed, AddressOf app_OtherKeyPressed
        AddHandler m_cp.VisibleChanged, AddressOf cp_VisibleChanged

        Dim objDoc As Microsoft.Office.Interop.Word.Document = m_oWin.Document
        m_doc = Globals.Factory.GetVstoObject(objDoc)
        AddHandler m_doc.Shutdown, AddressOf doc_Shutdown
        AddHandler m_doc.SelectionChange, AddressOf doc_SelectionChange

        ' Anchors the input start at the current caret before any key event arrives.
        WatchCursorPos()
        m_blnLoaded = True
    End Sub

    ''' <summary>
    ''' Puts completion back to idle: hook flag off, no popup in progress, Enter guard on, no input
    ''' ranges. Called on load and whenever the pane's visibility changes.
    ''' </summary>
    Private Sub ResetPara()
        InterceptKeys.AllHook = False

        m_blnLastPartWordTesting = False

        '貼付編集中
        m_blnEnterEditing = False
        m_blnEnterPrevious = True
        m_rngInputStart = Nothing
        m_rngNextStart = Nothing
        m_rngTgt = Nothing
        m_rngBuffer = Nothing

        m_rngInsPos = Nothing

        m_blnGridEditing = False
        m_blnHitInsTarget = False
        m_blnIsSignNameInsMode = False

    End Sub

    ''' <summary>
    ''' 候補編集中に、該当段落内の名称を名前リストへ反映する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SampleSignNameInEnteredText()
        ' Keeps one EditParagraphInfo for the sentence being typed. A new instance for the same
        ' sentence start only updates the old one's target; a different sentence first finalises
        ' the old one, then replaces it. The current one is then sampled, or dropped if it has
        ' nothing to sample; all of this runs only with the list-up-new-names box checked.
        Dim blnSampleInsertWord As Boolean = chkListUpNewName.Checked
        If Not blnSampleInsertWord Then
            Exit Sub
        End If

        Dim cls As New EditParagraphInfo(m_rngBuffer, m_lstName_Filter)
        If m_epi Is Nothing Then
            WriteDebugLog("SampleSignNameInEnteredText", "前の自動入力なし")
            m_epi = cls
        Else
            WriteDebugLog("SampleSignNameInEnteredText", "前の自動入力あり")
            Dim intParaSts As Integer = m_epi.ParagraphStart
            If intParaSts = cls.ParagraphStart Then
                m_epi.SetTargetRange(m_rngBuffer)
            Else
                SetSentenceName(m_epi, blnSampleInsertWord)
                ' The replacement now shares the live filtered list instead of the copy made by
                ' its constructor.
                cls.NameListInDoc = m_lstName_Filter
                m_epi = cls
            End If
        End If
        If m_epi.ParagraphStart >= 0 Then
            SetSentenceName(m_epi, blnSampleInsertWord)
        Else
            m_epi = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Applies a sampling to the lists and grid: deleted names leave both lists and every matching
    ''' row, and new names not yet listed are appended to m_lstName and, if they pass the filter, to
    ''' m_lstName_Filter and the grid. m_blnGridSetting keeps these row changes from triggering the
    ''' highlight or rename handlers.
    ''' </summary>
    Private Sub SetSentenceName(epi As EditParagraphInfo, blnSampleName As Boolean)
        If epi Is Nothing Then
            Exit Sub
        End If

        'テキストからの名前のサンプリングが必要な場合
        If Not blnSampleName Then
            Exit Sub
        End If

        epi.SampleName()

        Dim rw As DataGridViewRow
        '段落から消えた名前は、データグリッドビュー、リストデータから削除する
        m_blnGridSetting = True
        Try
            '削除された(消された)名称をリストなどから削除
            For Each strDeletedName As String In epi.DeletedNameList
                m_lstName.Remove(strDeletedName)
                m_lstName_Filter.Remove(strDeletedName)

                '削除する行を決定
                Dim rwsRmv() As DataGridViewRow = (From r As DataGridViewRow In dgvWord.Rows
                                                   Where Not r.IsNewRow AndAlso "" & r.Cells(COL_NAME.Index).Value = strDeletedName).ToArray

                For Each rw In rwsRmv
                    dgvWord.Rows.Remove(rw)
                Next
            Next

            '入力続行中の名称があれば、データグリッドビューに追加
            For Each strSampleName As String In epi.NewNameList
                'まだ存在しない場合
                If Not m_lstName.Contains(strSampleName) Then
                    m_lstName.Add(strSampleName)
                    If IsMatchFilterCond(strSampleName) Then
                        m_lstName_Filter.Add(strSampleName)
                        dgvWord.Rows.Add(strSampleName, False)
                    End If
                End If
            Next
        Finally
            m_blnGridSetting = False
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected name from both lists and the grid. With blnAddExceptWord set, the
    ''' trimmed non-empty name is also added as an excluded word through ClaimWordsInfo and saved;
    ''' focus then returns to the document.
    ''' </summary>
    Private Sub DeleteRow(Optional blnAddExceptWord As Boolean = False)
        Dim intR As Integer = SelectedGridRowIndex()
        If intR < 0 Then
            Exit Sub
        End If
        '候補リスト、データグリッドビューから当該名称を削除
        Dim strName As String = "" & dgvWord(COL_NAME.Index, intR).Value

        m_lstName.Remove(strName)
        m_lstName_Filter.Remove(strName)

        dgvWord.Rows.RemoveAt(intR)

        strName = Trim(strName)

        If blnAddExceptWord AndAlso strName <> "" Then
            Dim cls As New ClaimWordsInfo(True)
            cls.AddExceptWord(strName, CStr(0), True, False)
            cls.SaveClaimWordsInfo()
        End If

        SelectWordDoc(True)

    End Sub

    ''' <summary>
    ''' 選択されているデータグリッドビューの行を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectedGridRowIndex() As Integer
        ' Row of the first selected cell, or -1 with no selection; callers return when it is
        ' negative.
        Dim selOfCels As DataGridViewSelectedCellCollection = dgvWord.SelectedCells
        If selOfCels.Count = 0 Then
            Return -1
        End If
        Dim cel As DataGridViewCell = selOfCels(0)
        Return cel.RowIndex
    End Function
#End Region

#Region " データグリッドビュー設定 "
    ''' <summary>
    ''' データグリッドビューをセットする
    ''' </summary>
    ''' <param name="wds">データソース</param>
    ''' <remarks></remarks>
    Private Sub SetGridData(wds As SelectedRangeWords, Optional blnAppend As Boolean = False)
        ' Replace mode swaps m_lstName for the snapshot's names. Append mode removes each snapshot
        ' name and re-adds it, so re-found names move to the end without duplicates, and then
        ' scrolls so those rows show first. Example: 30 rows in the grid with 5 appended names
        ' passing the filter makes row 25 the first displayed.
        Dim lstName As List(Of String) = wds.NameList

        If blnAppend Then
            For Each strName As String In lstName
                m_lstName.Remove(strName)
                m_lstName.Add(strName)
            Next
        Else
            m_lstName.Clear()
            m_lstName.AddRange(lstName)
        End If

        FilterGridData()

        If blnAppend Then
            Dim lstData As List(Of String) = GetFilterData(lstName)
            Dim intCnt As Integer = lstData.Count
            Dim intCntOfGrid As Integer = (From r As DataGridViewRow In dgvWord.Rows Where Not r.IsNewRow).Count
            ' Scrolling happens only when the grid has at least as many rows as appended names.
            If intCnt > 0 AndAlso intCntOfGrid >= intCnt Then
                dgvWord.FirstDisplayedScrollingRowIndex = intCntOfGrid - intCnt
            End If
        End If

        SetSelectedRange(wds)

    End Sub

    ''' <summary>
    ''' フィルタリング後の名称群がデータグリッドビューにセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetGrid()
        ' Rebuilds the grid from m_lstName_Filter with every highlight box unchecked and selects
        ' the first cell; m_blnGridSetting keeps CellValueChanged from reacting to the new rows.
        m_blnGridSetting = True
        Try
            dgvWord.Rows.Clear()
            For Each strName As String In m_lstName_Filter
                dgvWord.Rows.Add(strName, False)
            Next
            If m_lstName_Filter.Count > 0 Then
                dgvWord.Rows(0).Cells(0).Selected = True
            End If
        Finally
            m_blnGridSetting = False
        End Try
    End Sub

    Private Sub FilterGridData()
        ' Refiltering always rebuilds the grid, which drops checkbox states and cell colours.
        m_lstName_Filter = GetFilterData(m_lstName)
        SetGrid()
    End Sub

    Private Function GetFilterData(lst As List(Of String)) As List(Of String)
        Dim lstRet As New List(Of String)
        lstRet.AddRange(lst.Where(Function(c) IsMatchFilterCond(c)))
        Return lstRet
    End Function

    Private Function IsMatchFilterCond(strName As String) As Boolean
        Dim blnRet As Boolean = True
        If chkIgnoreShortWord.Checked Then
            ' With the box checked, names shorter than four characters are hidden from grid and
            ' completion but stay in m_lstName; e.g. "ABC" is hidden, "ABCD" shown.
            blnRet = (strName.Length >= 4)
        End If

        Return blnRet
    End Function


    ''' <summary>
    ''' データグリッドビューのカラムタイプとソート順に基づいてソートする
    ''' </summary>
    ''' <param name="typSort">カラムタイプ</param>
    ''' <remarks></remarks>
    Private Sub SortGrid(typSort As RefDocWordsDgvSortComparer.SORT_TYPE)
        ' Sorts rows by name with the comparer (length not considered, since False is passed),
        ' shows an ascending glyph on the name column only, and sorts both lists the same way so
        ' later rebuilds keep that order. Other sort types do nothing.
        Dim colNm As DataGridViewColumn = Nothing
        Dim ordBuf As SortOrder = SortOrder.None

        'ソートを実行
        Select Case typSort
            Case RefDocWordsDgvSortComparer.SORT_TYPE.Word
                colNm = COL_NAME
                ordBuf = SortOrder.Ascending
                Me.dgvWord.Sort(New RefDocWordsDgvSortComparer(typSort, False, COL_NAME.Index))

                For Each cell As DataGridViewColumn In dgvWord.Columns
                    If Not cell.Equals(colNm) Then
                        'SORTできる列かどうか
                        If cell.SortMode <> DataGridViewColumnSortMode.NotSortable Then
                            cell.HeaderCell.SortGlyphDirection = SortOrder.None
                        End If
                    End If
                Next

                If colNm IsNot Nothing Then
                    colNm.HeaderCell.SortGlyphDirection = ordBuf
                    m_lstName = SortNameList(m_lstName, typSort)
                    m_lstName_Filter = SortNameList(m_lstName_Filter, typSort)
                End If
        End Select
    End Sub

    Private Function SortNameList(lst As List(Of String), typSort As RefDocWordsDgvSortComparer.SORT_TYPE) As List(Of String)
        Dim lstRet As List(Of String) = Nothing
        If lst IsNot Nothing Then
            lstRet = New List(Of String)
            Select Case typSort
                Case RefDocWordsDgvSortComparer.SORT_TYPE.Word
                    ' OrderBy uses SignNameSortKey's IComparable, matching the grid comparer's
                    ' CompareWord.
                    lstRet.AddRange(lst.OrderBy(Function(c) New SignNameSortKey(SignNameSortKey.SORT_TYPE.Name, c)))
                Case Else
                    ' Other types return the same list object, not a copy.
                    lstRet = lst
            End Select
        End If

        Return lstRet
    End Function

    ''' <summary>
    ''' The old name is removed and the new name appended at the end; an empty new name only
    ''' removes.
    ''' </summary>
    Private Sub EditNameList(lst As List(Of String), strRmv As String, strAdd As String)
        lst.Remove(strRmv)
        If strAdd <> "" Then
            lst.Add(strAdd)
        End If
    End Sub

    Public Sub RefreshList(Optional blnAppend As Boolean = False)
        ' Shows the warning and wait form; nothing changes when the target holds no names.
        Dim cls As SelectedRangeWords = GetTargetRangeWords(NameList, True)
        If cls IsNot Nothing Then
            RefreshList(cls, blnAppend:=blnAppend)
        End If
    End Sub

    Public Sub RefreshList(wds As SelectedRangeWords, Optional blnAppend As Boolean = False)
        ' Adopts the snapshot's window before filling the grid, then refocuses it.
        m_oWin = wds.WordWindow
        SetGridData(wds, blnAppend:=blnAppend)
        SelectWordDoc(True)

    End Sub

    Private Sub SelectWordDoc(Optional blnResetPos As Boolean = False)
        ' Clears the hook flag and gives focus to Word; with blnResetPos the input start moves to
        ' the caret.
        InterceptKeys.AllHook = False
        If m_oWin IsNot Nothing Then
            m_oWin.SetFocus()
            If blnResetPos Then
                ResetInputPos()
            End If
        End If
    End Sub

#End Region

#Region " 任意位置への候補挿入 "
    Private Function IsKeyPressedEventAvailable() As Boolean
        Try
            ' A COMException while reading Word state, such as a window no longer available, means
            ' keys are not handled.
            Return (Globals.ThisAddIn_Spw.AllowUse_SpwZ AndAlso m_oWin.Active AndAlso AllowInsertWord AndAlso (Not m_blnGridEditing))
        Catch com As System.Runtime.InteropServices.COMException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Anchors the input start at the collapsed start of the selection and leaves insert mode;
    ''' MoveAfterStartRange places the marker one character further.
    ''' </summary>
    Private Sub ResetInputPos()
        m_blnIsSignNameInsMode = False
        Dim sel As Microsoft.Office.Interop.Word.Selection = m_oWin.Selection
        m_rngInputStart = sel.Range
        m_rngInputStart.Collapse(WdCollapseDirection.wdCollapseStart)
        m_rngNextStart = m_rngInputStart.Duplicate
        MoveAfterStartRange()

        Dim intNextStart As Integer = -1
        If m_rngNextStart IsNot Nothing Then
            intNextStart = m_rngNextStart.Start
        End If
        WriteDebugLog("ResetInputPos", "開始位置リセット" & vbTab & "選択レンジStart=" & m_rngInputStart.Start & vbTab & "次レンジStart=" & intNextStart)
    End Sub

    Private Sub MoveAfterStartRange()
        If m_rngInputStart Is Nothing Then
            Exit Sub
        End If

        Dim intNext As Integer = m_rngInputStart.Start + 1
        ' If Word cannot place the range one character further, as at the document end, Start
        ' differs and the marker becomes Nothing.
        m_rngNextStart.SetRange(intNext, intNext)
        If m_rngNextStart.Start <> intNext Then
            m_rngNextStart = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the caret is still continuing the current input. It resets when there is no
    ''' start, the caret moved before the start, or it jumped more than one character past the
    ''' marker; otherwise the marker follows to one past the caret. Example: start 100, marker 101;
    ''' caret 101 moves the marker to 102, caret 102 to 103, but a jump to 110 exceeds 104 and
    ''' resets. Errors are logged, not shown.
    ''' </summary>
    Private Sub WatchCursorPos()
        Try

            Dim doc As Microsoft.Office.Interop.Word.Document = m_oWin.Document
            Dim sel As Selection = m_oWin.Selection
            Dim rng As Range = sel.Range
            Dim strBuf As String = rng.Text

            Dim intStartStart As Integer = -1
            If m_rngInputStart IsNot Nothing Then
                intStartStart = m_rngInputStart.Start
            End If
            Dim intStartNext As Integer = -1
            If m_rngNextStart IsNot Nothing Then
                intStartNext = m_rngNextStart.Start
            End If

            Dim intSelStart As Integer = rng.Start
            Dim blnResetPos As Boolean = False

            If m_rngInputStart Is Nothing OrElse intSelStart < intStartStart Then
                blnResetPos = True
            ElseIf intStartNext >= 0 AndAlso intSelStart > intStartNext + 1 Then
                blnResetPos = True
            Else
                If m_rngNextStart IsNot Nothing Then
                    m_rngNextStart.SetRange(intSelStart + 1, intSelStart + 1)
                    WriteDebugLog("WatchCursorPos", "次位置調整" & vbTab & "選択レンジStart=" & intSelStart & vbTab & "選択レンジEnd=" & rng.End & vbTab & "選択レンジの内容=" & rng.Text & vbTab & "m_rngInputStart Is Nothing =" & (m_rngInputStart Is Nothing) & vbTab & "m_rngInputStart.Start=" & intStartStart & vbTab & "m_rngNextStart Is Nothing =" & (m_rngNextStart Is Nothing) & vbTab & "m_rngNextStart.Start=" & m_rngNextStart.Start)
                End If
            End If

            If blnResetPos Then
                Dim strRngBuf As String = ""
                If m_rngInputStart IsNot Nothing Then
                    Dim rngBuf As Range = m_rngInputStart.Duplicate
                    rngBuf.End = rng.End
                    strRngBuf = rngBuf.Text
                End If
                WriteDebugLog("WatchCursorPos", "開始位置再セット" & vbTab & "選択レンジStart=" & intSelStart & vbTab & "選択レンジEnd=" & rng.End & vbTab & "選択レンジの内容=" & rng.Text & vbTab & "m_rngInputStart Is Nothing =" & (m_rngInputStart Is Nothing) & vbTab & "m_rngInputStart.Start=" & intStartStart & vbTab & "m_rngNextStart Is Nothing =" & (m_rngNextStart Is Nothing) & vbTab & "m_rngNextStart.Start=" & intStartNext & vbTab & "Start～選択レンジEnd=" & strRngBuf)
                ResetInputPos()

                Exit Sub
            End If

            ' The span from input start to caret is only logged.
            Dim rngRange As Range = m_rngInputStart.Duplicate
            rngRange.End = rng.End
            WriteDebugLog("WatchCursorPos", vbCrLf & "候補処理中：" & m_blnEnterEditing & vbCrLf & "カーソル位置：" & intSelStart & vbCrLf & "基準位置：" & intStartStart & vbCrLf & "範囲：" & rngRange.Start & "～" & rngRange.End & vbCrLf & "テキスト：" & rngRange.Text & vbCrLf & "次位置：" & intStartNext)

        Catch ex As Exception
            WriteLog("ctrRefWordsS.WatchCursorPos", ERR_LEVEL.ERR, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' 現在のカーソルポイント（レンジの末尾）で入力された単語を参考キーワード一覧で補充（リアルタイム文字入力版）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InsertKeyWord()
        ' Starts completion at the caret. The selection collapses to its end, m_rngBuffer spans
        ' from the input start to the caret and typed names are sampled, then the buffer start
        ' moves back to its first paragraph's start and SearchLastPartWord runs. Nothing happens
        ' while a popup is open or with no input start.
        Try
            '挿入位置特定中
            If m_blnEnterEditing Then
                Exit Sub
            End If

            If m_rngInputStart Is Nothing Then
                Exit Sub
            End If

            Dim objDoc As Microsoft.Office.Interop.Word.Document = m_oWin.Document

            Dim oSel As Selection = m_oWin.Selection
            Dim rng As Range = oSel.Range
            rng.Collapse(WdCollapseDirection.wdCollapseEnd)
            rng.Select()

            m_rngBuffer = rng.Duplicate()
            m_blnHitInsTarget = False   '挿入位置レンジテキストに該当部分をもつ場合、True

            Dim intPosEnd As Integer = m_rngBuffer.End
            ' If the caret is before the input start, the buffer stays collapsed at the caret and
            ' no sampling runs.
            If intPosEnd >= m_rngInputStart.Start Then
                m_rngBuffer.SetRange(m_rngInputStart.Start, intPosEnd)

                '入力中のテキストから名称を反映
                SampleSignNameInEnteredText()

            End If

            '基本設定
            Dim parms As Paragraphs = m_rngBuffer.Paragraphs
            Dim rngBuf As Range
            For Each pr As Paragraph In parms
                rngBuf = pr.Range
                ' Only the first paragraph is used; Exit For stops after it.
                m_rngBuffer.Start = rngBuf.Start
                Exit For
            Next

            '対象範囲を特定（末尾単語を元に作成）
            SearchLastPartWord() '★入力支援開始

        Catch ex As Exception
            WriteLog("ctrRefWordsS.InsertKeyWord", ERR_LEVEL.ERR, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' 現在のカーソルポイント（レンジの末尾）で入力された単語を参考キーワード一覧で補充（リアルタイム文字入力版）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SearchLastPartWord()
        ' Finds list names that could complete the text just before the caret. Ever longer endings
        ' of the current line are tried, starting with the whole trailing token; for each ending,
        ' names longer than it that match its GetWideNarrowPattern pattern at their start are
        ' candidates, except names the ending plus the text after the caret already spells.
        ' Candidates go to the popup with the longest matched ending as the key.
        Try
            '参考キーワード一覧が空の場合
            If m_lstName_Filter.Count = 0 Then
                Exit Sub
            End If


            WriteDebugLog("SearchLastPartWord", "末尾検証")

            m_rngTgt = m_rngBuffer.Duplicate

            Dim lstTgtWord As New List(Of KeyValuePair(Of String, Integer))
            Dim strTpWord As String = ""    '候補に一致した入力末尾の文字列

            ' Leading whitespace is dropped before the text is cut to its last line.
            Dim strTmp As String = Regex.Replace("" & m_rngTgt.Text, "^\s+", "")
            WriteDebugLog("SearchLastPartWord", "末尾検証テキスト：「" & strTmp & "」")

            strTmp = "" & ReplaceReservedNumWordToWideSpace(strTmp, False)
            '必ず、改行後の文字列を抽出
            strTmp = "" & Regex.Replace(strTmp, "^[\S\s]*[\r\n]+", "")

            Dim strLowerBuf As String = ""
            Dim rngMoveStart As Range = m_rngTgt.Duplicate
            ' strLowerBuf is the text from the caret to the end of its paragraph, used to skip
            ' names already written out after the caret.
            rngMoveStart.Collapse(WdCollapseDirection.wdCollapseEnd)
            '段落の末尾までのテキスト
            Dim ppCol As Paragraphs = rngMoveStart.Paragraphs
            If ppCol IsNot Nothing AndAlso ppCol.Count > 0 Then
                Dim pp As Paragraph = ppCol.First
                Dim rngPara As Range = pp.Range
                rngMoveStart.End = rngPara.End
                strLowerBuf = rngMoveStart.Text
            End If
            WriteDebugLog("SearchLastPartWord", "変換後テキスト：「" & strTmp & "」")

            '空白文字で、そこまでは入力強制と判断
            If Regex.IsMatch(strTmp, "\s$") Then
                Exit Sub
            End If

            '最も長い名称レングス
            Dim intMaxLength As Integer = (Me.m_lstName_Filter.Select(Function(c) c.Length)).Max

            'タグ候補作成（逐次長くして候補を洗い出す）
            Dim intStart As Integer = 1
            '最後の文字列を取得
            Dim mt As Match = Regex.Match(String.Concat("", strTmp), "[ａ-ｚＡ-Ｚa-zA-Z\d\-－_＿'’]+$")
            If mt.Success Then
                intStart = mt.Length
            Else
                Dim mt2 As Match = Regex.Match(String.Concat("", strTmp), "\p{IsKatakana}+$")
                If mt2.Success Then
                    intStart = mt2.Length
                End If
            End If

            WriteDebugLog("SearchLastPartWord", "検証開始位置：" & intStart.ToString)

            Dim intLen As Integer
            Dim strTgtTmp As String

            For intLen = intStart To strTmp.Length
                Dim intCurLen As Integer = intLen
                strTgtTmp = Microsoft.VisualBasic.Right(strTmp, intLen)
                Dim strPat As String = "^" & GetWideNarrowPattern(strTgtTmp, True)

                ' A name qualifies only if longer than the ending, so an ending equal to a whole
                ' name offers nothing for that name.
                Dim lstNames As List(Of String) = Me.m_lstName_Filter.FindAll(Function(x) x.Length > intCurLen AndAlso Regex.IsMatch(String.Concat("", x), strPat))
                ' strTpWord keeps the longest ending that found any name; the popup receives it.
                If lstNames.Count > 0 AndAlso strTgtTmp.Length > strTpWord.Length Then
                    strTpWord = strTgtTmp
                End If

                Dim strTmp2 As String = "" & strTgtTmp & strLowerBuf
                For Each strName As String In lstNames
                    ' If the ending followed by the text after the caret already begins with the
                    ' name, the name is complete and is not offered.
                    If Not Regex.IsMatch(strTmp2, "^" & GetWideNarrowPattern(strName, True)) Then
                        AddWordInfList(lstTgtWord, strName, intLen)
                    End If
                Next

                ' Names no longer than the ending never qualify, so the loop stops once the ending
                ' reaches the longest name's length.
                If intLen = intMaxLength Then
                    '最大文字数に達した場合
                    Exit For
                End If

            Next

            m_rngTgt.Collapse(WdCollapseDirection.wdCollapseEnd)

            m_rngTgt.Select()
            ' The caret is placed at the end of the text and remembered as the insertion point.
            m_rngInsPos = m_rngTgt.Duplicate
            If lstTgtWord.Count = 0 Then
                WriteDebugLog("SearchLastPartWord", "変換対象なし")
                Exit Sub
            End If

            m_blnLastPartWordTesting = True
            ' Longest names first, then by name.
            lstTgtWord = lstTgtWord.OrderByDescending(Function(c) c.Key.Length).ThenBy(Function(c) c.Key).ToList

            WriteDebugLog("SearchLastPartWord", "部分キーワード：" & strTpWord)
            ShowCDList(lstTgtWord, strTpWord)
            InterceptKeys.AllHook = False

        Catch ex As Exception
            WriteLog("ctrRefWordsS.SearchLastPartWord", ERR_LEVEL.ERR, ex.ToString)
            InterceptKeys.AllHook = False
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one entry per name with the largest ending length: entries for the same name with a
    ''' value not above intVal are replaced. Because SearchLastPartWord calls it with increasing
    ''' lengths, each name ends up with the longest ending that matched it.
    ''' </summary>
    Private Sub AddWordInfList(lst As List(Of KeyValuePair(Of String, Integer)), strKey As String, intVal As Integer)
        Dim lstTgt As List(Of KeyValuePair(Of String, Integer)) = lst.FindAll(Function(x) x.Key = strKey AndAlso x.Value <= intVal)
        For Each skvp As KeyValuePair(Of String, Integer) In lstTgt
            lst.Remove(skvp)
        Next

        lst.Add(New KeyValuePair(Of String, Integer)(strKey, intVal))
    End Sub


    ''' <summary>
    ''' Opens the candidate popup under the insertion point: the hook flag is set, document key and
    ''' selection handlers are detached and m_blnEnterEditing set, so typing in the popup does not
    ''' restart completion. If opening fails, the editing flag is cleared and timWait restores the
    ''' handlers as it would after a close.
    ''' </summary>
    Private Sub ShowCDList(lstWordInf As List(Of KeyValuePair(Of String, Integer)), strPart As String)
        InterceptKeys.AllHook = True

        Try
            RemoveHandler InterceptKeys.EnterKeyPressed, AddressOf app_EnterKeyPressed
            RemoveHandler InterceptKeys.OtherKeyPressed, AddressOf app_OtherKeyPressed
            RemoveHandler m_doc.SelectionChange, AddressOf doc_SelectionChange

            m_blnEnterEditing = True

            Dim intLeft As Integer = 0
            Dim intTop As Integer = 0
            Dim intWidth As Integer = 0
            Dim intHeight As Integer = 0
            ' GetPoint fills the screen rectangle of the insertion point; the popup goes 10 pixels
            ' right of it and three font sizes below its top.
            m_oWin.GetPoint(intLeft, intTop, intWidth, intHeight, m_rngInsPos)

            '入力候補一覧（コンテキストメニュー）を生成する
            m_frmContext = New frmContext(strPart, lstWordInf)
            m_frmContext.Location = New Point(intLeft + 10, CInt(intTop + m_rngInsPos.Font.Size * 3))
            AddHandler m_frmContext.TargetWordSelected, AddressOf frmContext_TargetWordSelected
            AddHandler m_frmContext.FormClosed, AddressOf frmContext_FormClosed

            '自動入力候補フォームを表示
            m_frmContext.Show(Me.Parent)

        Catch ex As Exception
            WriteLog("ctrRefWordsS.ShowCDList", ERR_LEVEL.ERR, ex.ToString)
            m_blnEnterEditing = False
            timWait.Interval = 100
            timWait.Start()
        End Try

    End Sub


    ''' <summary>
    ''' Replaces the typed key with the chosen word: the KeyLength characters before the insertion
    ''' point are selected and overwritten with TypeText. Example: typed "AB", chosen "ABCD" with
    ''' KeyLength 2 gives "ABCD" rather than "ABABCD".
    ''' </summary>
    Private Sub PasteRefWord(inf As frmContext.PasteTargetWordInfo)

        Try
            Dim objDoc As Microsoft.Office.Interop.Word.Document = m_oWin.Document
            Dim strF As String = "" & m_rngTgt.Text
            Dim intLenF As Integer = strF.Length

            '検索候補対象部分を削除
            m_rngInsPos.Collapse(WdCollapseDirection.wdCollapseEnd)
            ' MoveStart with a negative count extends the collapsed insertion point backwards over
            ' the typed key.
            m_rngInsPos.MoveStart(WdUnits.wdCharacter, 0 - inf.KeyLength)
            m_rngInsPos.Select()

            '選択した候補を記入
            Dim oSel As Microsoft.Office.Interop.Word.Selection = m_oWin.Selection
            oSel.TypeText(inf.SelectedWord)

            '挿入位置レンジテキストに該当部分をもつ場合、候補を削除し挿入レンジに再定義
            If m_blnHitInsTarget Then
                ' When set, m_rngTgt's start moves forward by how much its text grew since before
                ' the paste.
                Dim strChg As String = "" & m_rngTgt.Text
                Dim intLenChg As Integer = strChg.Length
                If intLenChg > intLenF Then
                    m_rngTgt.MoveStart(WdUnits.wdCharacter, intLenChg - intLenF)
                End If
            End If
            ' When m_rngTgt holds no text, the popup's AdditionalChar is sent as a keystroke after
            ' the inserted word.
            If m_rngTgt.Text = "" Then
                Dim chrC As Char = inf.AdditionalChar
                System.Windows.Forms.SendKeys.Send(chrC)
            End If

        Catch ex As Exception
            WriteLog("ctrRefWordsS.PasteRefWord", ERR_LEVEL.ERR, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Input keys are the key codes from D0 to Z, NumPad0 to Divide, Oem1 to OemBackslash, and
    ''' Space; arrows, Enter, Back, Delete and function keys are not input.
    ''' </summary>
    Private Function IsDocInputKey(key As System.Windows.Forms.Keys) As Boolean
        If key >= Keys.D0 AndAlso key <= Keys.Z Then
            Return True
        ElseIf key >= Keys.NumPad0 AndAlso key <= Keys.Divide Then
            Return True
        ElseIf key >= Keys.Oem1 AndAlso key <= Keys.OemBackslash Then
            Return True
        ElseIf key = Keys.Space Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Logs only in debug mode.
    ''' </summary>
    Private Sub WriteDebugLog(strFuncName As String, strMsg As String)
        If m_blnDebugMode Then
            WriteLog(strFuncName, ERR_LEVEL.DBG, strMsg)
        End If
    End Sub
#End Region

End Class

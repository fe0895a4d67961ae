' Fills the dialog's grids for terms, spelling variants (異表記), repeated text and units, and
' computes the variant pairs they show. SetFluctuationList compares each term with later terms
' through GetLCSMatrix. GetLCSMatrix builds a longest-common-subsequence table, grows match paths
' with GetNearestMatrix and moves each path to a later occurrence with GetCompressedPos. It then
' keeps the path with the fewest points among those IsFluctuated accepts. SetdgvFluctuation
' filters the resulting m_lstSimilarWord by the dialog options and records shaded runs in
' m_dicSimBaseWordInfo. SetRepeatList and SetUnitList fill m_lstRepeat and m_lstUnitValue from the
' text, and those lists must be filled before SetdgvRepeat and SetdgvUnit draw them.
Imports System.Text.RegularExpressions

Partial Public Class dlgCheckDocWordsS
    Inherits System.Windows.Forms.Form



    ''' <summary>========================================================================
    ''' 機能      : データグリッド（dgvWordsSpec）に用語をセットする
    ''' </summary>
    Private Sub SetdgvWords()
        ' The True argument goes to the ClaimWordsInfo constructor; here the object only serves to
        ' check whether the accepted English-term table has rows before the E-word filter runs.
        Dim objClaimWI As New clsPatStory_Common_BL.ClaimWordsInfo(True)

        Dim strCondition As String
        Dim dicLen_Cnt As New Dictionary(Of String, Integer)
        Dim dicE_Word As New Dictionary(Of String, Integer)
        Dim strMsg As String = ""

        lblMsg_Words.Visible = False
        ' Update repaints at once, so an old message label disappears before the grid is rebuilt.
        Me.Update()

        '抽出条件の取得
        strCondition = "" & cboCondition.SelectedValue

        dgvWordsSpec.Rows.Clear()

        '抽出条件に従い用語の一覧抽出
        Dim lstWGD As New List(Of WordGridData)
        ' Copying into a new list leaves m_lstWordData unchanged while the Where filters below
        ' replace lstWGD.
        lstWGD.AddRange(m_lstWordData)

        ' Any other condition value, including the empty string produced when nothing is selected,
        ' keeps the full list.
        Select Case strCondition
            Case KEY_COND_KATAKANA
                lstWGD = lstWGD.Where(Function(w) w.IsKatakana).ToList
            Case KEY_COND_CJK
                lstWGD = lstWGD.Where(Function(w) w.IsContainsKanji).ToList
            Case KEY_COND_E_WORD
                ' When the accepted English-term table is empty, no rows are added and a message
                ' naming the condition and the setup button's caption is shown instead.
                If objClaimWI.dtAccept(False).Rows.Count = 0 Then
                    ' 英字用語登録データが存在しない場合は、エラーとする
                    strMsg = clsUtil.GetStringFormat(TEXT_LABEL_MSG_NO_REG_DATA, DISP_COND_E_WORD, cmdSetUp.Text)
                Else
                    lstWGD = lstWGD.Where(Function(w) w.IsE_Word).ToList
                End If
        End Select
        'データグリッドへの用語一覧セット
        ' エラーメッセージがない時
        If strMsg = "" Then
            lblMsg_Words.Visible = False

            For intCnt As Integer = 0 To lstWGD.Count - 1

                Dim wgdTemp As WordGridData = lstWGD(intCnt)

                ' Each row holds the word and its count; background colors and sorting are applied
                ' only after all rows exist.
                dgvWordsSpec.Rows.Add(wgdTemp.Word, wgdTemp.WordCount)
            Next

            '行背景色設定
            SetGridRowBackColor()
            SortWordsSpecGrid()
        Else
            ' エラーメッセージがある時は、メッセージを表示する
            lblMsg_Words.Text = strMsg
            ' The label is centered over the grid from its own size, so its Text is set first.
            lblMsg_Words.Location = New Point(CInt((dgvWordsSpec.Width - lblMsg_Words.Width) / 2),
                                              CInt((dgvWordsSpec.Height - lblMsg_Words.Height) / 2))
            lblMsg_Words.Visible = True
        End If
    End Sub

    ''' <summary>========================================================================
    ''' 機能      : データグリッド(dgvFluctuation)に異表記チェック結果を設定する
    ''' </summary>
    Private Sub SetdgvFluctuation()
        Dim blnContinued As Boolean
        Dim blnShadeFlg As Boolean
        Dim blnIsInclusion As Boolean
        Dim lstFluctuation As New List(Of KeyValuePair(Of String, List(Of SimilarWord)))

        ' Words shorter than this value are left out of the variant list.
        Dim intMinForCheckFluctuation As Integer = CInt(numFilterMinLength.Value)
        ' While 漢字・カタカナのみ is ticked, limits the check to kanji, katakana or both. The anchored
        ' pattern built below requires the whole word to be in those blocks.
        Dim strLength As String = IIf(rdoOnlyKanji.Checked, "\p{IsCJKUnifiedIdeographs}",
                            IIf(rdoOnlyKatakana.Checked, "\p{IsKatakana}", "\p{IsCJKUnifiedIdeographs}\p{IsKatakana}"))

        ' With 'only highlighted' ticked, only base words that fall in a shaded run are shown
        ' further down.
        blnIsInclusion = Not chkOnlyHilight.Checked

        ' Example: with kanji only, the pattern becomes ^[\p{IsCJKUnifiedIdeographs}]+$, so 部材
        ' passes and 部材A does not.
        strLength = clsUtil.GetStringFormat("^[{0}]+$", strLength)

        'オプション条件を満たす類似リスト一覧を抽出し、LinqのOrderBy()を使用してソートする
        Dim lstSW As List(Of SimilarWordInfo) = (From sw As SimilarWordInfo In m_lstSimilarWord
                                                 Where (Not chkOnlyKanjiKatakana.Checked OrElse Regex.IsMatch(sw.Word, strLength)) AndAlso
                                                      sw.Word.Length >= intMinForCheckFluctuation
                                                 Order By New FluctuationWordSortKey(sw.Word, cboSort_Fluctuation.SelectedValue)
                                                 ).ToList

        For i As Integer = 0 To lstSW.Count - 1
            Dim sw As SimilarWordInfo = lstSW.Item(i)
            ' Kept entries pass the option filters of the dialog (symbol-only differences, length
            ' difference, unmatched count and part), and their reference word neither begins nor
            ' ends with a symbol.
            Dim lstSimilarWordList As List(Of SimilarWord) = (From smw As SimilarWord In sw.SimilarWordList
                                                              Where Not (chkIgnoreUnmatchSymbol.Checked AndAlso SameWithoutSymbol(smw)) AndAlso
                                                                    (Not chkShowWordLengthDiff.Checked OrElse smw.WordLengthDiff <= numFilterLengthDiff.Value) AndAlso
                                                                    smw.UnMatchCount() <= numFilterMaxUnmatch.Value AndAlso
                                                                    (Not chkUnmatchPart.Checked OrElse (rdoUnmatchFirst.Checked AndAlso smw.UnmatchFirst) OrElse
                                                                     (rdoUnmatchMiddle.Checked AndAlso smw.UnmatchMiddle) OrElse (rdoUnmatchLast.Checked AndAlso smw.UnmatchLast)) AndAlso
                                                                    Not (IsSymbol(smw.RefWord.Substring(0, 1))) AndAlso
                                                                    Not (IsSymbol(smw.RefWord.Substring(smw.RefWord.Length - 1, 1)))
                                                              Order By smw.ToString.Length
                                                              , smw.RefWord
                                                              ).ToList

            ' Base words whose variants were all filtered out are dropped, so the run detection
            ' below only sees words that will get rows.
            If lstSimilarWordList.Count > 0 Then
                lstFluctuation.Add(New KeyValuePair(Of String, List(Of SimilarWord))(sw.Word, lstSimilarWordList))
            End If
        Next

        ' The loop groups neighbouring base words where each lists the next as a variant, and
        ' gives each group the opposite flag of the previous group. Example: keys A, B, C, D where
        ' A lists B, B lists C and C does not list D store A, B and C with True, and the next run
        ' gets False. The loop stops one short of the end because each step reads the following
        ' entry.
        blnContinued = False
        blnShadeFlg = False
        m_dicSimBaseWordInfo.Clear()
        For i As Integer = 0 To lstFluctuation.Count - 2

            Dim kvTarget As KeyValuePair(Of String, List(Of SimilarWord)) = lstFluctuation.Item(i)
            Dim lstSmw As List(Of SimilarWord) = kvTarget.Value
            Dim strSimBaseWord As String = kvTarget.Key

            '連続する同じ単語があるところは類似単語から削除
            Dim strSimplify As String = lstFluctuation.Item(i + 1).Key
            ' The next key is compared with the variants' ToString text.
            If lstSmw.Exists(Function(w) w.ToString.Equals(strSimplify)) Then
                If blnContinued = False Then
                    blnShadeFlg = Not blnShadeFlg
                    m_dicSimBaseWordInfo.Add(strSimBaseWord, blnShadeFlg)
                    blnContinued = True
                End If
                m_dicSimBaseWordInfo.Add(strSimplify, blnShadeFlg)
            Else
                blnContinued = False
            End If
        Next

        '今回分のグリッドをクリアする
        dgvFluctuation.Rows.Clear()
        ' The marked cells belonged to the cleared rows.
        m_lstSelectedCell.Clear()

        For i As Integer = 0 To lstFluctuation.Count - 1

            Dim kvTarget As KeyValuePair(Of String, List(Of SimilarWord)) = lstFluctuation.Item(i)
            Dim strSimBaseWord As String = kvTarget.Key

            '包含・共起チェックによって、Key（基になる単語）がグリッドに表示してよいかどうか
            If blnIsInclusion OrElse m_dicSimBaseWordInfo.ContainsKey(strSimBaseWord) Then

                Dim lstSmw As List(Of SimilarWord) = kvTarget.Value

                For j As Integer = 0 To lstSmw.Count - 1
                    Dim smwTemp As SimilarWord = lstSmw.Item(j)

                    ' The SimilarWord object itself goes into the second cell, not a string.
                    dgvFluctuation.Rows.Add(strSimBaseWord, smwTemp)
                Next
            End If

        Next

        ' 一覧出力がある時は、選択状態をなくす
        ' メモ：前の行が選択されて表示されている不自然さを避ける為
        If Me.dgvFluctuation.Rows.Count > 0 Then
            ' Clearing first and then selecting the top-left cell keeps a previous selection from
            ' staying visible.
            Me.dgvFluctuation.ClearSelection()
            Me.dgvFluctuation(0, 0).Selected = True
        End If
    End Sub

    ''' <summary>========================================================================
    ''' 機能      : 類似用語から記号だけ異なるものを削除する
    ''' 戻り  値  : True/False （True:記号だけ異なる）
    ''' </summary>
    ''' <param name="smw">類似用語オブジェクト</param>
    Private Function SameWithoutSymbol(ByVal smw As SimilarWord) As Boolean
        Dim intCnt As Integer
        Dim strWord As String            'このアプリのメインの用語
        Dim strRefWord As String        '類似する用語

        strWord = smw.ToString
        strRefWord = smw.RefWord

        '一致位置の取得
        Dim lstPos As List(Of Point) = smw.PosList

        ' Only words of equal length can differ by symbols alone, so a symbol that is added or
        ' dropped gives False.
        If strWord.Length <> strRefWord.Length Then
            Return False
        End If

        '記号で仮名が変わったかを検証
        If lstPos.Exists(Function(p) p.X = 0 OrElse p.Y = 0) Then
            Return False
        End If

        ' Each 1-based position missing from the X coordinates must hold a symbol in both words.
        ' Example: 部材１ and 部材２ match at (1,1) and (2,2); position 3 holds １ and ２, which IsSymbol
        ' counts as symbols, so the result is True.
        For intCnt = 1 To strWord.Length
            If Not lstPos.Exists(Function(p) p.X = intCnt) Then
                If (Not IsSymbol(Mid(strWord, intCnt, 1))) OrElse (Not IsSymbol(Mid(strRefWord, intCnt, 1))) Then
                    Return False
                End If
            End If
        Next

        ' Reached only when every unmatched position holds symbols in both words.
        Return True

    End Function



    ''' <summary>========================================================================
    ''' 機能      : 異表記リストのセット
    ''' </summary>
    ''' <param name="lstWgd">対象のリスト</param>
    ''' <remarks>
    ''' 改修履歴  : [2015.12.09] チェック用語の数値（データグリッド用）を追加してリストに保管
    ''' </remarks>
    Private Sub SetFluctuationList(lstWgd As List(Of WordGridData))
        Dim blnAdd As Boolean

        '一覧テーブルの初期化
        m_lstSimilarWord.Clear()

        ' Each pair is compared once, with the earlier word as str1. The last word has no later
        ' partner, but it can still get an entry through the reverse registration below.
        For intCnt As Integer = 0 To lstWgd.Count - 2
            Dim wgTemp As WordGridData = lstWgd(intCnt)
            'チェックする語 変換
            Dim strWord As String = wgTemp.Word
            ' A word may already have an entry, created when it was a later partner of an earlier
            ' word; its new variants then go into that entry, and the entry is not added again.
            Dim swTemp As SimilarWordInfo = m_lstSimilarWord.Find(Function(w) w.Word = strWord)
            blnAdd = (swTemp Is Nothing)

            If blnAdd Then
                swTemp = New SimilarWordInfo(strWord, wgTemp.WordCount)
            End If

            For intCnt2 As Integer = intCnt + 1 To lstWgd.Count - 1
                Dim wgTemp2 As WordGridData = lstWgd(intCnt2)
                'チェックする語 変換
                Dim strWordToCheck As String = wgTemp2.Word

                ' The inner loop stops at the first later word that is more than twice as long as
                ' strWord, and no word after it is compared with strWord.
                If strWordToCheck.Length > (strWord.Length * 2) Then
                    Exit For
                End If

                ' Nothing means the words share no character or no path passed IsFluctuated.
                Dim lstLCSPos As List(Of Point) = GetLCSMatrix(strWord, strWordToCheck)
                If lstLCSPos IsNot Nothing Then
                    swTemp.AddSimilarWord(strWordToCheck, wgTemp2.WordCount, lstLCSPos)

                    '対象の座標を反転する
                    Dim lstLCSPos_Inv As New List(Of Point)

                    For intCnt3 As Integer = 0 To lstLCSPos.Count - 1
                        Dim pT As Point = lstLCSPos(intCnt3)
                        lstLCSPos_Inv.Add(New Point(pT.Y, pT.X))
                    Next

                    Dim swtmpCheck As SimilarWordInfo = m_lstSimilarWord.Find(Function(w) w.Word = strWordToCheck)

                    If swtmpCheck Is Nothing Then
                        swtmpCheck = New SimilarWordInfo(strWordToCheck, 0)
                        m_lstSimilarWord.Add(swtmpCheck)
                    End If

                    swtmpCheck.AddSimilarWord(strWord, 0, lstLCSPos_Inv)
                End If
            Next

            ' Entries without any variant are not kept.
            If blnAdd AndAlso swTemp.SimilarWordList.Count > 0 Then
                m_lstSimilarWord.Add(swTemp)
            End If
        Next
    End Sub

    ''' <summary>========================================================================
    ''' 機能      : 文字が記号かどうかをチェックする
    ''' 戻り  値  : True/False
    ''' </summary>
    ''' <param name="strChr">チェック対象の文字</param>
    Private Function IsSymbol(ByVal strChr As String) As Boolean
        ' True only for a non-empty string whose every character lies outside the Hiragana,
        ' Katakana and CJK Unified Ideographs blocks, so Latin letters, digits, full-width digits
        ' and most punctuation count; ・ and ー fall in the Katakana block and do not. Nothing
        ' becomes "" and gives False.
        IsSymbol = (Regex.IsMatch("" & strChr, "^[^\p{IsHiragana}\p{IsKatakana}\p{IsCJKUnifiedIdeographs}]+$"))

    End Function

    ''' <summary>========================================================================
    ''' 機能      : 繰り返しチェックのセット
    ''' </summary>
    Private Sub SetdgvRepeat()
        Dim lstRep As List(Of String)
        ' チェック条件が設定されている時は、条件に合致するものを抽出する
        '   → チェック条件の入力がない場合、追加条件なしとする
        If chkIgnore1ChrRepeat.Checked Then
            ' An entry holds both copies, so a one-character repeat (ああ) is two characters long.
            lstRep = m_lstRepeat.Where(Function(r) r.Length > 2).ToList
        Else
            ' Without the option the shared list itself is shown.
            lstRep = m_lstRepeat
        End If

        dgvKanjiRepeat.Rows.Clear()

        For Each strKanjiRepeat As String In lstRep
            dgvKanjiRepeat.Rows.Add(strKanjiRepeat)
        Next

    End Sub

    ''' <summary>========================================================================
    ''' 機能      : 単位チェックのセット
    ''' </summary>
    Private Sub SetdgvUnit()
        Dim rowUnit As DataGridViewRow
        ' Starting from a single space makes the first unit count as a change, so the first group
        ' is LightCyan unless its unit is a single space.
        Dim strUnitPrev As String = " "
        Dim blChange As Boolean = False
        Dim intRowIdx As Integer
        Dim clrBack As System.Drawing.Color
        Dim lstUniVal As List(Of clsPatStory_Common_BL.UnitTextInfo)

        ' チェック条件が設定されている時は、条件に合致するものを抽出する
        '   → チェック条件の入力がない場合、追加条件なしとする
        If chkIgnore1ChrUnit.Checked Then
            ' One-character units are skipped when the option is ticked; Where keeps the sorted
            ' order.
            lstUniVal = m_lstUnitValue.Where(Function(r) r.Unit.Length > 1).ToList
        Else
            lstUniVal = m_lstUnitValue
        End If

        dgvUnit.Rows.Clear()

        For Each uiTemp As clsPatStory_Common_BL.UnitTextInfo In lstUniVal

            Dim strUnit As String = uiTemp.Unit

            ' Rows.Add returns the new row's index, which is used to color that row.
            intRowIdx = dgvUnit.Rows.Add(uiTemp.Value & uiTemp.Unit, uiTemp.Sample)

            ' Colors alternate per run of equal units; because SetUnitList sorts by Unit, each
            ' unit forms one run.
            If strUnit <> strUnitPrev Then
                blChange = Not blChange
            End If

            If blChange Then
                clrBack = System.Drawing.Color.LightCyan
            Else
                clrBack = System.Drawing.Color.LightGoldenrodYellow
            End If

            rowUnit = dgvUnit.Rows(intRowIdx)
            rowUnit.DefaultCellStyle.BackColor = clrBack

            strUnitPrev = strUnit

        Next

    End Sub

    ''' <summary>========================================================================
    ''' 機能      : 繰り替えしリストのセット
    ''' </summary>
    ''' <param name="lstWgd">対象のリスト</param>
    ''' <param name="strText">原稿の文 </param>
    Private Sub SetRepeatList(lstWgd As List(Of WordGridData), strText As String)
        Dim matches As MatchCollection

        'リストの初期化
        m_lstRepeat.Clear()

        '名詞のリストから一覧を作る
        If lstWgd IsNot Nothing Then
            ' Words with both StartChangeChr and EndChangeChr set are listed before the text is
            ' scanned.
            m_lstRepeat.AddRange(
                From wgTmp As WordGridData In lstWgd
                Where wgTmp.StartChangeChr AndAlso wgTmp.EndChangeChr
                Select wgTmp.Word)
        End If

        '原稿の繰り返しを取得する
        matches = Regex.Matches("" & strText, "([^\dA-Za-zＡ-Ｚａ-ｚ・\s][^\s]{0,100}|[^\s]{0,100}[^\dA-Za-zＡ-Ｚａ-ｚ・\s])\1")

        ' The pattern captures a run of 1 to 101 non-space characters that starts or ends with a
        ' character other than a digit, a Latin letter (half or full width), ・ or whitespace, and
        ' requires the same run right after it. Example: in そのその group 1 is その, so そのその is listed;
        ' 1212 and ABAB never match. Matches do not overlap.
        For Each mtcRep As Match In matches
            Dim strRep As String = mtcRep.Value

            '一覧になければ追加する
            If Not m_lstRepeat.Exists(Function(r) r = strRep) Then
                m_lstRepeat.Add(strRep)
            End If
        Next

        ' The final list is sorted with the default string comparer.
        m_lstRepeat = m_lstRepeat.OrderBy(Function(x) x).ToList

    End Sub

    ''' <summary>========================================================================
    ''' 機能      : 単位の一覧チェック
    ''' </summary>
    ''' <param name="strText">原稿のテキスト</param>
    Private Sub SetUnitList(strText As String)
        ' 既に単位一覧がある場合は、処理を行わない
        If m_lstUnitValue IsNot Nothing Then
            ' The list is built once. While m_lstUnitValue is set, later calls return at once
            ' whatever strText holds. Otherwise units from the text are sorted by unit text, then
            ' by numeric value.
            Exit Sub
        End If

        ' 文書内の単位一覧を設定
        ' とりあえず単位の文字昇順、単位の小数の昇順でソート
        m_lstUnitValue = clsPatStory_Common_BL.GetUnitInDoc(strText).OrderBy(Function(ut) ut.Unit).ThenBy(Function(ut) ut.GetNumericValue()).ToList

    End Sub

    ''' <summary> 指定された2文字列をMatrixに変換し、更に文字を比較し、最長一致部分文字列の座標を設定する
    ''' </summary>
    ''' <param name="str1">文字列１</param>
    ''' <param name="str2">文字列２</param>
    Private Function GetLCSMatrix(ByVal str1 As String, ByVal str2 As String) As List(Of Point)
        ' 文字列をcharに変換します。
        Dim chrStr1 As Char() = str1.ToCharArray()

        ' The second coordinate (Y) of every point refers to this array; the first (X) refers to
        ' chrStr1.
        Dim chrStr3 As Char() = str2.ToCharArray()
        Dim intUnmached1() As Integer
        Dim intUnmached3() As Integer

        ' 文字列をDBテーブルの行と列(次元はstr1.Length×str2.Length)
        Dim arr_int_tb_val(,) As Integer

        Dim lstLCSPos As List(Of LCSPos)
        Dim lstLCSMatrix As New List(Of LCSMatrix)
        Dim lstMatrix_Match As New List(Of List(Of Point))
        Dim lstMatrix_NonMatchChange As New List(Of List(Of Point))

        Dim lstMatrix_NonMatchCharFirst As List(Of Point) = Nothing

        'str1 と str2 の文字が一つでも一致している位置を検索する
        If chrStr1.ToList.Exists(Function(c) chrStr3.Contains(c)) = False Then
            ' With no shared character there can be no match path, so Nothing marks the pair as
            ' not similar.
            Return Nothing
        End If

        ' TBレイアウト用の要素を設定
        ReDim arr_int_tb_val(chrStr1.Length, chrStr3.Length)

        ' テーブルの上部レイアウト要素
        ' 先頭の列は0を設定
        For i As Integer = 0 To chrStr1.Length
            ' Row 0 and column 0 stay 0 as the base for the i-1 and k-1 reads below.
            For k As Integer = 0 To chrStr3.Length
                arr_int_tb_val(i, k) = 0
            Next
        Next

        ' データを設定していきます。
        For i As Integer = 1 To chrStr1.Length
            ' Cell (i,k) ends up holding the length of the longest common subsequence of the first
            ' i characters of str1 and the first k of str2. Example: アイウ and アウ give 2 at (3,2).
            For k As Integer = 1 To chrStr3.Length
                ' 文字列１と文字列３の文字が同じ時
                If chrStr1(i - 1) = chrStr3(k - 1) Then
                    ' 左上の値に+1をする
                    arr_int_tb_val(i, k) = arr_int_tb_val(i - 1, k - 1) + 1
                Else
                    ' 文字が異なっていたのであれば、
                    ' 上の値と左の値のうち大きい方を取る
                    arr_int_tb_val(i, k) = Math.Max(arr_int_tb_val(i - 1, k), _
                                                        arr_int_tb_val(i, k - 1))
                End If
            Next
        Next

        For i As Integer = 1 To chrStr1.Length
            For k As Integer = 1 To chrStr3.Length
                ' Every cell outside row and column 0 becomes a candidate holding its 1-based
                ' coordinates and table value, and GetNearestMatrix searches this flat list.
                lstLCSMatrix.Add(New LCSMatrix(i, k, arr_int_tb_val(i, k)))
            Next
        Next

        '最長一致部分列を探す
        Dim lstMatchPoint = GetNearestMatrix(lstLCSMatrix, 0, New LCSPos())
        ' Only the ends of the paths (nodes without children) give whole match patterns; the root
        ' at (0,0) always has a child here, since the words share a character.
        lstLCSPos = (From p In lstMatchPoint Where p IsNot Nothing AndAlso p.ChildList.Count = 0).ToList

        ' Each leaf of the path tree gives one match pattern as a list of points.
        For Each nstLCSPos As LCSPos In lstLCSPos
            Dim lstMatchMtx As New List(Of Point)
            Dim curMatchPos As LCSPos = nstLCSPos

            ' Walking Parent links back and inserting at the front gives the points in
            ' start-to-end order.
            Do While curMatchPos IsNot Nothing AndAlso curMatchPos.Pos <> New Point(0, 0)
                lstMatchMtx.Insert(0, curMatchPos.Pos)
                curMatchPos = curMatchPos.Parent
            Loop

            lstMatrix_Match.Add(lstMatchMtx)
        Next

        ' 各一致パターンから、異表記と判定するものを抽出する
        For Each lstMatchMtx As List(Of Point) In lstMatrix_Match
            ' 圧縮された座標を取得
            intUnmached1 = GetCompressedPos(chrStr1, (From p As Point In lstMatchMtx Select p.X).ToArray)
            ' Both coordinate lists are moved to a later occurrence of the same characters, so
            ' repeated characters lead to one placement.
            intUnmached3 = GetCompressedPos(chrStr3, (From p As Point In lstMatchMtx Select p.Y).ToArray)

            ' IsFluctuated decides which patterns count as variants; only those are kept, as pairs
            ' of the moved positions.
            If IsFluctuated(chrStr1, chrStr3, intUnmached1, intUnmached3) Then
                Dim lstTmpMtx As New List(Of Point)

                For i = 0 To intUnmached1.Length - 1
                    lstTmpMtx.Add(New Point(intUnmached1(i), intUnmached3(i)))
                Next

                lstMatrix_NonMatchChange.Add(lstTmpMtx)
            End If
        Next

        '異表記と判定された最長一致パターンの中から最小の物を抽出する
        lstMatrix_NonMatchCharFirst = (From list As List(Of Point)
                                       In lstMatrix_NonMatchChange
                                       Order By list.Count).FirstOrDefault

        ' 見つかった場合は、それが全ての一致座標となっている手前の表記に修正をおこなう
        ' （あとから一致した表記に占有されている表記がある場合、めんどくさいので）
        If lstMatrix_NonMatchCharFirst IsNot Nothing Then
            ' 探した座標を見て、異表記かどうかの判定を行う
            For i As Integer = 1 To lstMatrix_NonMatchCharFirst.Count - 2
                ' The loop skips the first and last points, so each inner point has both a
                ' previous and a next neighbour.
                Dim ptCur As Point = lstMatrix_NonMatchCharFirst(i)
                Dim ptPrv As Point = lstMatrix_NonMatchCharFirst(i - 1)
                Dim intXDif As Integer = ptCur.X - ptPrv.X      '※RefWord 側の変化量
                Dim intYDif As Integer = ptCur.Y - ptPrv.Y      '※このアプリケーション設定値 側の変化量

                ' One side advancing exactly one step further than the other means a character was
                ' skipped there. If the side that is not skipping has the same character twice in
                ' a row, the point moves onto the second copy. Example: str1 アイイウ, str2 アエイウ,
                ' points (1,1),(2,3),(4,4). The X step is 1 and the Y step is 2, and positions 2
                ' and 3 of str1 are both イ, so the point becomes (3,3).
                If (intXDif <> intYDif AndAlso Math.Abs(intXDif - intYDif) = 1) Then
                    Dim ptNex As Point = lstMatrix_NonMatchCharFirst(i + 1)

                    If intXDif < intYDif Then
                        'RefWord 側の文字の重複がある間、座標をずらす
                        Dim intXCur As Integer = ptCur.X
                        Dim intXNex As Integer = ptNex.X
                        Dim strChality As String = Mid(str1, intXCur, 1)
                        Dim strChalityNext As String = Mid(str1, intXCur + 1, 1)

                        ' The check against the next point keeps the moved point strictly before
                        ' it.
                        If strChality = strChalityNext AndAlso intXCur < intXNex - 1 Then
                            '座標をずらす
                            ptCur.X = intXCur + 1
                            ' Point is a structure, so the changed copy must be written back into
                            ' the list.
                            lstMatrix_NonMatchCharFirst(i) = ptCur
                        End If
                    Else
                        'このアプリケーション設定値 側の文字の重複がある間、座標をずらす
                        Dim intYCur As Integer = ptCur.Y
                        Dim intYNex As Integer = ptNex.Y
                        Dim strChality As String = Mid(str2, intYCur, 1)
                        Dim strChalityNext As String = Mid(str2, intYCur + 1, 1)

                        If strChality = strChalityNext AndAlso intYCur < intYNex - 1 Then
                            '座標をずらす
                            ptCur.Y = intYCur + 1
                            lstMatrix_NonMatchCharFirst(i) = ptCur
                        End If
                    End If

                End If

            Next

        End If

        ' Nothing when no pattern was accepted; otherwise the accepted pattern with the fewest
        ' points, the earliest one among equal counts, since OrderBy is stable.
        Return lstMatrix_NonMatchCharFirst
    End Function

    ''' <summary>========================================================================
    ''' 機能      : 指定された値の一致部分文字列の座標のリストを返す
    ''' 引数      : lstMtx : 未ソート一致座標一覧 
    '''             intCurVal : ループしているX座標
    '''             pParent : ループしている座標（LCSPos)
    ''' </summary>
    ''' <param name="lstMtx">未ソート一致座標一覧 </param>
    ''' <param name="intCurVal">ループしているX座標</param>
    ''' <param name="pParent">ループしている座標（LCSPos)</param>
    Private Function GetNearestMatrix(
                                    lstMtx As List(Of LCSMatrix),
                                    intCurVal As Integer,
                                    pParent As LCSPos) _
                                        As List(Of LCSPos)
        Dim intMinDistance As Integer
        Dim lstNearestLCSMatrix As List(Of LCSMatrix)
        Dim lstNearestLCSPos As New List(Of LCSPos)

        ' The parent comes first, so the returned list is the whole subtree flattened, with
        ' parents before their descendants.
        lstNearestLCSPos.Add(pParent)

        ' 候補を取得する
        lstNearestLCSMatrix = (From lcsMtx As LCSMatrix
                               In lstMtx
                               Where lcsMtx.Pos.X >= pParent.Pos.X AndAlso
                                     lcsMtx.Pos.Y >= pParent.Pos.Y AndAlso
                                     lcsMtx.Value > intCurVal
                               Order By lcsMtx.Value
                                ).ToList

        ' Candidates lie at or beyond the parent on both axes and have a higher table value, and
        ' they are sorted by that value.
        intMinDistance = 0
        For i As Integer = 0 To lstNearestLCSMatrix.Count - 1
            ' 最短で判定
            ' 仮測定値を探す
            Dim lcsMtx As LCSMatrix = lstNearestLCSMatrix(i)

            ' The first candidate's distance to the parent sets the limit. Candidates are then
            ' followed in value order until one lies farther than that, so every candidate reached
            ' within the limit becomes a branch.
            If i = 0 Then
                ' 一番小さい値が1つあることを想定し、その値を仮設定値とする
                intMinDistance = lcsMtx.GetDistance(pParent.Pos)
            Else
                If lcsMtx.GetDistance(pParent.Pos) > intMinDistance Then
                    Exit For
                End If
            End If

            ' 再帰する
            Dim lcsPosNext As New LCSPos(lcsMtx.Pos, pParent)

            ' Recursing with the child's value as the new floor makes values rise strictly along a
            ' path, so a path has no more points than the table's largest value, and the recursion
            ' ends.
            lstNearestLCSPos.AddRange(GetNearestMatrix(lstMtx, lcsMtx.Value, lcsPosNext))

        Next

        Return lstNearestLCSPos

    End Function

    ''' <summary>
    ''' 指定された一致座標に該当する座標を圧縮してから返す
    ''' </summary>
    ''' <remarks>2014.03.03 追加</remarks>
    Private Function GetCompressedPos(achr() As Char, aintPos() As Integer) As Integer()
        Dim strRegBasePat As String = ""
        Dim strTarget As String = New String(achr)
        Dim intCutOffset As Integer = 0
        Dim mtcLast As Match = Nothing

        ' 基本となる正規表現を作成する
        For Each intPos As Integer In aintPos
            ' Builds a pattern such as (あ).*?(い): each matched character is escaped and captured,
            ' with lazy gaps between them; aintPos holds 1-based positions.
            If strRegBasePat <> "" Then
                strRegBasePat &= ".*?"
            End If
            strRegBasePat &= "(" & Regex.Escape(achr(intPos - 1)) & ")"
        Next

        Dim strTmp As String = strTarget
        '座標変更
        Dim mtcCur As Match

        Do
            mtcCur = Regex.Match("" & strTmp, strRegBasePat)

            If Not mtcCur.Success Then
                Exit Do
            End If

            ' Mid is 1-based, so Index + 2 drops everything up to and including the first
            ' character of this match, and the next search finds an occurrence that starts later.
            strTmp = Mid(strTmp, mtcCur.Index + 2)
            If mtcLast IsNot Nothing Then
                ' Adding the cut made after the previous match keeps intCutOffset equal to the
                ' number of characters removed before the string in which mtcLast was found.
                intCutOffset += mtcLast.Index + 1
            End If

            mtcLast = mtcCur
        Loop

        ' Positions are returned unchanged only when the pattern never matched.
        If mtcLast Is Nothing Then
            Return aintPos
        End If

        Dim lstAdjResult As New List(Of Integer)

        For i As Integer = 1 To mtcLast.Groups.Count - 1
            Dim gTmp As Group = mtcLast.Groups(i)
            ' Each group index is turned back into a 1-based position in the full string. Example:
            ' ああい with positions 1 and 3 uses (あ).*?(い). It matches at 0 in ああい, then again at 0
            ' in あい with offset 1, then fails on い, giving positions 2 and 3.
            lstAdjResult.Add(gTmp.Index + intCutOffset + 1)
        Next

        Return lstAdjResult.ToArray
    End Function

End Class

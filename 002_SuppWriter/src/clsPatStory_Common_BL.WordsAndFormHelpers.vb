' Extracts candidate terms and number-with-unit expressions from Japanese patent text using
' regular expressions, and also supplies small WinForms helpers. GetTextWordList builds one
' pattern from the accepted words of a ClaimWordsInfo plus runs of katakana and kanji, collects
' unique matches in order of appearance, drops or splits them by the rows of dtExcept, and can
' re-scan the text to attach trailing alphanumeric signs. GetEWordsAfterOrdinalNo and
' GetWordWithoutOrdinal handle words that follow an ordinal prefix such as 第2の. GetUnitInDoc masks
' figure, claim and subscript numbers before it matches numbers followed by units. The image, DPI,
' font, printer and combo-box helpers work only on the objects passed to them and share no state.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions

Partial Public Class clsPatStory_Common_BL

    '要素のDataTableの列名定数

    ''' <summary>
    ''' GetEWordsAfterOrdinalNo strips except words shorter than this (one character) from the end
    ''' of a word.
    ''' </summary>
    Private Const WORD_MAX_LEN As Integer = 2

    'DB保存時にエスケープするブラケット文字列

    ''' <summary>
    ''' 指定文字列に含まれる単語のリストを取得する
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <param name="blnIncludeSign">True=単語に続く符号を含む文字列、False=単語のみ</param>
    ''' <param name="blnIncludeOrdinal">True=序数を含む文字列として抽出、False=序数を含めない</param>
    ''' <param name="strTargetPtn">抽出する文字列のパターン（正規表現）</param>
    ''' <returns></returns>
    Public Shared Function GetTextWordList(ByVal strText As String, _
                                           Optional ByVal blnIncludeSign As Boolean = True, _
                                           Optional ByVal blnIncludeOrdinal As Boolean = False, _
                                           Optional ByVal strTargetPtn As String = "", _
                                           Optional ByVal objCWInfo As ClaimWordsInfo = Nothing, _
                                           Optional ByVal lstAddAcceptWord As List(Of String) = Nothing) As List(Of String)

        ' lstResult is the output; lstWord holds distinct candidates in first-appearance order and
        ' keeps growing while the exclusion loop below walks it.
        Dim lstResult As New List(Of String)
        Dim lstWord As New List(Of String)

        Dim mcText As MatchCollection
        Dim mText As Match
        Dim strWord As String
        Dim strTargetWord As String
        Dim strKeyOrdinal As String = ""
        Dim strMainWord As String
        Dim strOrg As String
        Dim strText_ShokisoRemove As String
        Dim dtExcept As DataTable

        '請求項ラベルオプション用の準備
        If objCWInfo Is Nothing Then objCWInfo = New ClaimWordsInfo(True)
        ' The exclusion rows are read from a copy of dtExcept, so the queries below work on a
        ' snapshot of that table.
        dtExcept = objCWInfo.dtExcept.Copy

        strOrg = strText
        ' All whitespace is removed, so a term broken across a line, such as 第1 and の部材 on
        ' separate lines, still matches; sign matching later runs on this same stripped text.
        strOrg = Regex.Replace("" & strOrg, "\s", "")

        '初期値
        strText_ShokisoRemove = strOrg

        If blnIncludeOrdinal Then
            ' The optional ordinal is 第 followed by digits or one kanji numeral from 一 to 十, then
            ' an optional の, as in 第2の or 第三.
            strKeyOrdinal = "(第(\d+|[一二三四五六七八九十])の?)?"
        End If

        '追加で許容する単語
        Dim lstKeyWord As List(Of String) = _
            (From objRow In objCWInfo(True).Rows
             Select dr = DirectCast(objRow, DataRow)
             Select CStr(dr.Item(KEY_WORD))).ToList
        ' Extra accepted words are appended here; the query that follows removes any duplicates.
        If lstAddAcceptWord IsNot Nothing Then lstKeyWord.AddRange(lstAddAcceptWord)

        '単語の包含関係を考慮し、長い単語を先に処理するようにソートする
        lstKeyWord = (From p In lstKeyWord
                      Order By p.Length Descending
                      Distinct).ToList

        ' Longest words come first in the alternation so the regex prefers them over a shorter
        ' word they contain; the trailing "|" after each word joins onto the character class added
        ' next.
        strMainWord = ""
        For Each strWord In lstKeyWord

            If strWord <> "" Then
                strMainWord = strMainWord & clsUtil.GetWideNarrowPattern(strWord, True) & "|"
            End If

        Next

        ' Full pattern: optional ordinal, then one or more repetitions of an accepted word or a
        ' katakana/kanji run. For 第1の回転軸を with ordinals enabled, the match is 第1の回転軸, stopping at
        ' the hiragana を. The same string is reused further down, anchored with "$", to test split
        ' fragments.
        strKeyOrdinal = strKeyOrdinal & "(" & strMainWord & "[\p{IsKatakana}\p{IsCJKUnifiedIdeographs}]+)+"

        '出現順を保持して一致単語を抽出
        mcText = Regex.Matches("" & strOrg, strKeyOrdinal)
        For Each mText In mcText
            strWord = "" & mText.Value
            ' Repeated occurrences are skipped, so lstWord keeps each word once, in the order it
            ' first appears.
            If Not lstWord.Contains(strWord) Then
                '抽出対象パターンに合致するもののみ
                If strTargetPtn = "" OrElse _
                    Regex.IsMatch("" & strWord, strTargetPtn) Then
                    lstWord.Add(strWord)
                End If

            End If  '一致単語が初出でない場合は処理しない

        Next

        '抽出単語ごとに除外条件を確認
        If lstWord.Count > 0 Then

            Dim fCheckExcept As Boolean
            Dim idxWd As Integer
            Dim drList As DataRow
            Dim strSubWord As String
            Dim strAfter As String
            Dim arrAfter() As String
            Dim strExcept As String
            Dim strEscWord As String
            Dim drExcept() As DataRow

            '漢字の場合は前後の文字と連結して新規の抽出単語として扱わないように、許容する単語は文字数の長い順に処理
            drExcept = (From objRow In dtExcept.Rows
                        Select dr = DirectCast(objRow, DataRow)
                        Where Regex.IsMatch("" & dr.Item(KEY_WORD), "[\p{IsCJKUnifiedIdeographs}]+") AndAlso clsUtil.ConvStrToBln(dr.Item(KEY_USE))
                        Order By CStr(dr.Item(KEY_WORD)).Length Descending).ToArray

            ' drExcept holds only rows whose word contains kanji and whose KEY_USE is true,
            ' longest first, so the first row hit below (each branch exits the For) is the longest
            ' one. The loop body runs at least once, which is why the Count > 0 guard is needed.
            ' Loop While re-reads Count on each pass, so fragments appended during the loop are
            ' checked in later passes too.
            idxWd = 0
            Do
                ' A word that is exactly one katakana character is skipped entirely: it is neither
                ' checked against exclusions nor output.
                If Not Regex.IsMatch("" & lstWord(idxWd), "^\p{IsKatakana}$") Then
                    fCheckExcept = False

                    For Each drList In drExcept
                        strSubWord = "" & drList.Item(KEY_WORD)
                        strExcept = "" & drList.Item(KEY_EXCEPT_TYPE)
                        strEscWord = Regex.Escape("" & strSubWord)
                        If strSubWord <> "" Then
                            ' Type "0" excludes only an exact whole-word match, and nothing is
                            ' derived from it.
                            If strExcept = "0" AndAlso Regex.IsMatch("" & lstWord(idxWd), "^" & strEscWord & "$") Then
                                fCheckExcept = True : Exit For
                            ElseIf strExcept = "1" AndAlso Regex.IsMatch("" & lstWord(idxWd), "^" & strEscWord) Then
                                ' Type "1" is a prefix rule. The prefix is removed, and the
                                ' remainder is queued as a new candidate only if its end still
                                ' matches the word pattern; for a prefix 上記, 上記部材 yields 部材.
                                fCheckExcept = True : strAfter = _
                                    Regex.Replace("" & lstWord(idxWd), "^" & strEscWord, "")
                                If Regex.IsMatch("" & strAfter, strKeyOrdinal & "$") Then
                                    lstWord.Add(strAfter)
                                End If
                                Exit For
                            ElseIf strExcept = "2" AndAlso Regex.IsMatch("" & lstWord(idxWd), strEscWord & "$") Then
                                ' Type "2" is a suffix rule. Any non-empty remainder is queued
                                ' without a pattern check; for a suffix 等, 部材等 yields 部材.
                                fCheckExcept = True
                                strAfter = Regex.Replace("" & lstWord(idxWd), strEscWord & "$", "")
                                If "" & strAfter <> "" Then
                                    lstWord.Add(strAfter)
                                End If
                                Exit For
                            ElseIf strExcept = "3" AndAlso Regex.IsMatch("" & lstWord(idxWd), strEscWord) Then
                                ' Type "3" matches anywhere. Each occurrence becomes a full-width
                                ' space and the word is split there; for an except word 兼, 軸兼板
                                ' splits into 軸 and 板. Empty pieces fail the pattern test and are
                                ' not queued.
                                fCheckExcept = True

                                '除外語で分割し、単語として成立する部分を要素として返却させる
                                strAfter = Regex.Replace("" & lstWord(idxWd), strEscWord, "　")
                                arrAfter = Split(strAfter, "　")

                                For i As Integer = 0 To arrAfter.Length - 1
                                    If Regex.IsMatch("" & arrAfter(i), strKeyOrdinal & "$") Then
                                        lstWord.Add(arrAfter(i))
                                    End If
                                Next

                                Exit For
                            End If
                        End If
                    Next

                    ' A word caught by any exclusion row is never output itself; only fragments
                    ' derived from it can be.
                    If Not fCheckExcept Then
                        strTargetWord = lstWord(idxWd)
                        If blnIncludeSign Then
                            ' The word may be followed by letters, Greek letters or digits,
                            ' optionally chained with connectors such as hyphens, 、, 及び or から. For
                            ' example, 部材10a、10b is captured as one string. The atomic group stops
                            ' backtracking inside the connector runs.
                            strMainWord = _
                                Regex.Escape(strTargetWord) & "([ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d]+(?>([\-－_＿,、，・～'’]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から)*[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d'’])*)?"
                            ' Each distinct word-plus-sign string found anywhere in the stripped
                            ' text is added once, so one word can yield several entries, such as
                            ' 部材10 and 部材20.
                            mcText = Regex.Matches("" & strText_ShokisoRemove, strMainWord)
                            For Each mText In mcText
                                strWord = mText.Value
                                If Not lstResult.Contains(strWord) Then
                                    lstResult.Add(strWord)
                                End If
                            Next
                        Else
                            ' Without signs the bare word is added directly.
                            lstResult.Add(strTargetWord)
                        End If
                    End If
                End If
                idxWd += 1
            Loop While idxWd <= lstWord.Count - 1
        End If

        Return lstResult
    End Function

    ''' <summary>
    ''' 請求項番号を除く文字列同士の連結文字列のリストを取得する
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <param name="objCWInfo"></param>
    ''' <returns></returns>
    Public Shared Function GetEWordsAfterOrdinalNo(ByVal strText As String, ByVal objCWInfo As ClaimWordsInfo, Optional ByVal blnConvWide As Boolean = True) As List(Of String)
        Dim lstResult As New List(Of String)
        Dim mcText As MatchCollection
        Dim mText As Match
        Dim strNoCJKWord As String
        Dim strCJK As String
        Dim blnHitNoBeforeIsAgreeWithKey As Boolean
        Dim lstKeyWord As List(Of String)
        Dim strMain As String
        Dim strWord As String

        ' Captures an ordinal, then E_WORD (a Latin letter followed by letters or digits), then
        ' K_CJK (any kanji/katakana run). For 第1のA部材, E_WORD is A and K_CJK is 部材.
        mcText = Regex.Matches("" & strText, "(第(\d+|[一二三四五六七八九十])の?)(?<E_WORD>[Ａ-Ｚａ-ｚA-Za-z]+[\dＡ-Ｚａ-ｚA-Za-z]*)(?<K_CJK>[\p{IsCJKUnifiedIdeographs}\p{IsKatakana}]*)")

        '該当するマッチがない場合は終了
        If mcText.Count <= 0 Then
            ' With no ordinal-plus-letter match, an empty list is returned.
            Return lstResult
        End If

        '追加で許容する単語（請求項ラベルオプション）、つなげないアルファベットを除き、接続する文字列をパターン化
        '単語の包含関係を考慮し、長い単語を先に処理するようにソートする
        lstKeyWord = (From objRow In objCWInfo.dtExcept.Rows
                      Select dr = DirectCast(objRow, DataRow)
                      Where dr.Item(KEY_EXCEPT_TYPE) = 1 OrElse
                            WORD_MAX_LEN > CStr(dr.Item(KEY_WORD)).Length
                      Order By CStr(dr.Item(KEY_WORD)).Length Descending
                      Select CStr(dr.Item(KEY_WORD))).ToList

        ' lstKeyWord holds the except rows of type 1 plus every word shorter than WORD_MAX_LEN,
        ' longest first. strMain becomes "(w1|w2)$", so only a trailing occurrence is stripped
        ' from the CJK part.
        strMain = ""
        For Each strWord In lstKeyWord
            If strMain <> "" Then strMain = strMain & "|"
            strMain = strMain & clsUtil.GetWideNarrowPattern(strWord, True)
        Next

        If strMain <> "" Then strMain = "(" & strMain & ")$"

        For Each mText In mcText

            Dim strEWord As String
            ' An E_WORD that equals any word in objCWInfo(True) is skipped completely.
            strEWord = mText.Groups("E_WORD").Value

            '許容する単語と一致しない場合
            If (From objRow In objCWInfo(True).Rows
                Select dr = DirectCast(objRow, DataRow)
                Where "" & dr.Item(KEY_WORD) = strEWord).Count <= 0 Then

                '請求項番号を除く文字列を設定
                strCJK = mText.Groups("K_CJK").Value

                '後続文字列がなく、アルファベット1文字のみの場合は対象外
                If strCJK <> "" OrElse strEWord.Length >= 2 Then
                    ' The condition above skips a single letter with nothing after it. The flag
                    ' starts True and stays True only if E_WORD has no trailing digits.
                    blnHitNoBeforeIsAgreeWithKey = True
                    ' Removes trailing digits plus at most one letter: AB10a becomes AB and the
                    ' flag turns False; A stays A and the flag stays True.
                    strNoCJKWord = Regex.Replace("" & strEWord, "\d+[Ａ-Ｚａ-ｚA-Za-z]?$", "")
                    If strNoCJKWord <> "" Then
                        blnHitNoBeforeIsAgreeWithKey = strEWord = strNoCJKWord
                        strEWord = strNoCJKWord
                    End If

                    ' Width conversion happens after the comparison above, so that comparison sees
                    ' the raw text.
                    If blnConvWide Then strEWord = clsUtil.ConvWideChar(strEWord)

                    '接続文字列が設定されている場合
                    If blnHitNoBeforeIsAgreeWithKey AndAlso _
                       strCJK <> "" AndAlso Not Regex.IsMatch("" & strCJK, "^(乃至|又|及|若|或|・)") Then '接続文字を除く

                        '追加で許容する単語を除く
                        If strMain <> "" Then strCJK = Regex.Replace("" & strCJK, strMain, "")
                        ' The CJK tail is appended only when E_WORD had no trailing number and the
                        ' tail does not start with a connector (乃至, 又, 及, 若, 或, ・). So 第1のA部材
                        ' gives A plus 部材, while 第2のB10部材 gives only B.
                        strEWord = strEWord & strCJK

                    End If

                    ' One entry is added per match, in text order, and repeats are kept.
                    lstResult.Add(strEWord)
                End If
            End If

        Next

        Return lstResult

    End Function

    ''' <summary>
    ''' 符号リストから文字列の先頭あるいは末尾に単独の符号である要素を削除
    ''' </summary>
    ''' <param name="lstSign"></param>
    ''' <param name="lstImg"></param>
    ''' <remarks></remarks>
    Public Shared Sub CleanSignList(ByVal lstSign As List(Of PatentDocSign), ByVal lstImg As List(Of PatentDocImage))

        ' Matching signs are collected first and removed afterwards, which avoids changing lstSign
        ' while FindAll scans it; the caller's list is modified in place.
        Dim lstHiraganaSign As List(Of PatentDocSign) = _
            lstSign.FindAll(Function(pdsItem) pdsItem.IsDeleteSign(lstImg))
        For Each pds As PatentDocSign In lstHiraganaSign
            lstSign.Remove(pds)
        Next

    End Sub


    ''' <summary>
    ''' 符号をハイフンで区切って要素のリストにする
    ''' </summary>
    ''' <param name="strSign"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SeparateSignByHyphen(ByVal strSign As String) As List(Of String)

        Dim lstResult As New List(Of String)

        ' Runs of any dash variant collapse into a single "-", so 10－－a splits into 10 and a;
        ' blank pieces are dropped, so -5- yields only 5.
        strSign = Regex.Replace("" & strSign, "[‐－―\-]+", "-")

        Dim lstSign() As String = Split(strSign, "-")
        Dim strRest As String

        For Each strTmpSign As String In lstSign
            strRest = Trim(strTmpSign)
            If strRest <> "" Then
                lstResult.Add(strRest)
            End If
        Next

        Return lstResult

    End Function

    ''' <summary>
    ''' 文書中の単位要素、出現文字列、次に続く文字列を取得する
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUnitInDoc(ByVal strText As String) As List(Of UnitTextInfo)
        Dim lstResult As New List(Of UnitTextInfo)
        Dim strUnit As String
        Dim strMainText As String
        Dim strFollowText As String

        Dim mMain As Match
        Dim mFollow As Match

        '<sub>タグを{{sub}}に変換して、タグ除去の対象外にする
        strText = Regex.Replace("" & strText, "<(/?sub)>", "{{$1}}", RegexOptions.IgnoreCase)

        'HTMLタグをすべて除去
        strText = Regex.Replace("" & strText, "<[^>]*>", "")

        '符号単位の置換対象候補を取得
        strMainText = "" & strText
        ' After the tag stripping above, this finds alphanumeric runs that carry sub markers, so
        ' subscripted formula parts can be neutralised before unit matching.
        Dim mc As MatchCollection = Regex.Matches(strMainText, "([\dA-Za-zＡ-Ｚａ-ｚ]+" & Regex.Escape(BRACKET_ESCAPE_START) & "(/?sub)" & Regex.Escape(BRACKET_ESCAPE_END) & ")+", RegexOptions.IgnoreCase)
        Dim idx As Integer = 0

        Dim strWord As String
        Dim strOrg As String

        Dim lstOrg As New List(Of String)

        For Each mMain In mc
            lstOrg.Add(mMain.Value)
        Next
        ' Distinct and longest first, so replacing a shorter string cannot break a longer one that
        ' contains it.
        lstOrg = (From s In lstOrg
                  Order By s.Length Descending
                  Distinct).ToList

        For Each strOrg In lstOrg
            strMainText = Regex.Replace("" & strOrg, Regex.Escape(BRACKET_ESCAPE_START) & "(/?sub)" & Regex.Escape(BRACKET_ESCAPE_END), "", RegexOptions.IgnoreCase)
            strWord = ""
            For idx = 1 To strMainText.Length
                ' Every character is wrapped separately in BRACKET_ESCAPE_START/END, so the
                ' characters of a subscripted run are no longer adjacent and cannot form a number
                ' followed by a unit.
                strWord = strWord & BRACKET_ESCAPE_START & Mid(strMainText, idx, 1) & BRACKET_ESCAPE_END
            Next
            ' Replace rewrites every occurrence in the text, not only the matched position.
            strText = Replace(strText, strOrg, strWord)
        Next

        '図番号、実施例番号、請求項番号の後に、数の単位要素があるような勘違いを避けるため置換
        strText = Regex.Replace("" & strText, "(請求項|実施例|([NnＮｎ][OoＯｏ][.．]?)|図|表|化|数|第)\d+((および|及び|から|[～‐－―\-]|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から)\d+)?", "{{$&}}")

        '引用の場合、数字の後に、項目名と助詞がないと条件にマッチしないため、その場合は数字のみを置換する
        strText = Regex.Replace("" & strText, "(\d+)(号公報|参照|記載)", "{{$1}}$2")

        'テキスト内の単位要素を抽出
        lstResult.Clear()
        ' The number part is either magnitude kanji alone (十百千万億兆) or an optionally negative
        ' decimal or fraction with an optional magnitude. UNIT is a run of %, ℃, Å, kanji or
        ' katakana (excluding ・), or letters with one optional digit, which may be chained with ・
        ' or /. Numbers already wrapped in {{ }} above are cut off by the braces. For example,
        ' 25℃で gives UNIT ℃.
        mc = Regex.Matches("" & strText, "([十百千万億兆]+|[\-－]?\d+([\.．,，/／]+\d+)?([十百千万億兆]+)?)(?<UNIT>([%％℃Å\p{IsCJKUnifiedIdeographs}\p{IsKatakana}-[・]]+|[A-Za-zＡ-Ｚａ-ｚΑ-Ωα-ω]+\d?)(([・･／/]\d*)?([%％℃Å\p{IsCJKUnifiedIdeographs}\p{IsKatakana}-[・]]+|[A-Za-zＡ-Ｚａ-ｚΑ-Ωα-ω]+\d?))*)")
        For Each mMain In mc
            strUnit = clsUtil.ConvWideChar(mMain.Groups(TABLE_UNIT).Value)
            ' Removes everything up to the first magnitude run, so 万円 becomes 円.
            strUnit = Regex.Replace("" & strUnit, "^.*?[十百千万億兆]+", "")
            ' Cuts the unit at the first listed qualifier kanji, so 個以上 becomes 個 and mm程度 becomes
            ' mm.
            strUnit = Regex.Replace("" & strUnit, "(次|程|超|側|並|及|又|以|未|上|中|下|追|加|充|投|間|秤|測|計|当|等|有|前|後|含).*$", "")
            strUnit = Regex.Replace("" & strUnit, "[・･]+$", "")
            If strUnit <> "" Then

                ' Despite its name, strFollowText holds the matched text with the unit and
                ' everything after it removed, i.e. the number: 25℃ gives 25.
                strFollowText = Regex.Replace("" & clsUtil.ConvWideChar(mMain.Value), "" & Regex.Escape(strUnit) & ".*$", "")
                If strFollowText <> "" Then

                    '同じ単位と前置文字列の組合せが未登録の場合
                    If Not lstResult.Exists(Function(uti) uti.Unit = strUnit AndAlso uti.Value = strFollowText) Then
                        ' Mid is 1-based, hence Index + 1. The context runs from the number to the
                        ' first whitespace or 。, including trailing 。 characters: 25℃で加熱する。次に
                        ' gives 25℃で加熱する。.
                        strMainText = Mid(strText, mMain.Index + 1)
                        mFollow = Regex.Match("" & strMainText, "[^。\s]*。*")
                        If mFollow.Success Then
                            strMainText = mFollow.Value
                            strMainText = Replace(strMainText, BRACKET_ESCAPE_START, "")
                            strMainText = Replace(strMainText, BRACKET_ESCAPE_END, "")
                            lstResult.Add(New UnitTextInfo(strUnit, strFollowText, strMainText))
                        End If

                    End If
                End If
            End If
        Next

        Return lstResult
    End Function

    ''' <summary>
    ''' WebBrowser内の画像の幅を枠内におさめるサイズに変える
    ''' </summary>
    ''' <param name="wb_"></param>
    ''' <param name="blnExistImage"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetImageSize(ByVal wb_ As WebBrowser, ByRef blnExistImage As Boolean, ByRef blnShrink As Boolean)
        Dim blnShrinkCurrent As Boolean
        Dim strCuriImgPath As String

        ' Both flags are reset. blnExistImage ends True if any IMG exists; blnShrink ends True if
        ' at least one image was scaled down.
        blnExistImage = False
        blnShrink = False

        Dim sizCuriImg As Size

        For Each tmpElement As HtmlElement In wb_.Document.Body.GetElementsByTagName("IMG")
            blnExistImage = True
            ' The src URI is turned into a local file path; when that file does not exist,
            ' Size.Empty comes back and the element keeps its attributes.
            strCuriImgPath = New System.Uri(tmpElement.GetAttribute("src")).LocalPath
            sizCuriImg = GetImageSizeFitInWB(wb_.Width, strCuriImgPath, blnShrinkCurrent)
            If sizCuriImg <> Size.Empty Then
                blnShrink = blnShrink Or blnShrinkCurrent
                tmpElement.SetAttribute("width", sizCuriImg.Width)
                tmpElement.SetAttribute("height", sizCuriImg.Height)
            End If
        Next

    End Sub

    ''' <summary>
    ''' WebBrowser内の画像の幅を枠内におさめる幅を返す
    ''' </summary>
    ''' <param name="intWbWidth"></param>
    ''' <param name="strImgFile"></param>
    ''' <param name="blnShrink"></param>
    ''' <remarks></remarks>
    Public Shared Function GetImageSizeFitInWB(ByVal intWbWidth As Integer, ByVal strImgFile As String, ByRef blnShrink As Boolean) As Size
        Dim iHeight As Integer
        Dim iWidth As Integer
        Dim dbRatio As Double
        Dim intSVBW As Integer = SystemInformation.VerticalScrollBarWidth
        ' Usable width is the browser width minus 10 and minus the vertical scrollbar width; for
        ' example, 800 − 10 − 17 = 773.
        Dim intAllowedImgWidth As Integer = intWbWidth - 10 - intSVBW
        Dim strOrgImagefilePath As String

        'image要素の幅を取得
        strOrgImagefilePath = strImgFile
        If strOrgImagefilePath <> "" AndAlso IO.File.Exists(strOrgImagefilePath) Then
            Using iiOrgImage As Image = Image.FromFile(strOrgImagefilePath)

                If iiOrgImage.Width > intAllowedImgWidth Then
                    blnShrink = True
                    ' Only wider images are scaled, keeping the aspect ratio: a 1546×1000 image at
                    ' 773 allowed gets ratio 0.5 and becomes 773×500, with both sides floored.
                    dbRatio = intAllowedImgWidth / iiOrgImage.Width
                Else
                    blnShrink = False
                    dbRatio = 1
                End If
                iWidth = CInt(Math.Floor(iiOrgImage.Width * dbRatio))
                iHeight = CInt(Math.Floor(iiOrgImage.Height * dbRatio))

            End Using
            Return New Size(iWidth, iHeight)
        Else
            ' blnShrink is left unassigned on this path; SetImageSize reads it only when the size
            ' is not empty.
            Return Size.Empty
        End If

    End Function

    ''' <summary>
    ''' 単語が一致するとみなせる場合True
    ''' </summary>
    ''' <param name="strWord"></param>
    ''' <param name="strWordRef">PatStory_Element_Word_WordSet.KEYに含まれる情報</param>
    ''' <returns></returns>
    Public Shared Function IsMatchWord(ByVal strWord As String, ByVal strWordRef As String, _
                                      ByVal pmp As PartialMatchPara) As Boolean
        Dim strLongWord As String
        Dim strShortWord As String
        Dim strPtn As String
        Dim strHeadPtn As String
        Dim strFootPtn As String

        ' Without partial-match settings, or when the lengths are equal, both words are compared
        ' after ConvWideChar.
        If pmp Is Nothing OrElse (strWord.Length = strWordRef.Length) Then

            '単語長一致の場合の処理
            Return (clsUtil.ConvWideChar(strWord) = clsUtil.ConvWideChar(strWordRef))

        Else
            '単語長が異なる場合の処理
            If strWord.Length > strWordRef.Length Then
                strLongWord = strWord
                strShortWord = strWordRef
            Else
                strLongWord = strWordRef
                strShortWord = strWord
            End If

            ' An empty shorter word never matches.
            If strShortWord = "" Then Return False

            ' Without ReqUnmatchWordLength, the pattern built from the shorter word may match
            ' anywhere inside the longer one.
            strPtn = clsUtil.GetWideNarrowPattern(strShortWord, True)

            ' With it, the pattern is anchored, allowing up to AllowUnmatchTopWordLength
            ' characters before and AllowUnmatchEndWordLength after. With 1 and 2,
            ' ^.{0,1}?部材.{0,2}$ accepts 主部材片 but rejects 第一主部材, which has three leading
            ' characters.
            If pmp.ReqUnmatchWordLength Then
                strHeadPtn = "^"
                If pmp.AllowUnmatchTopWordLength > 0 Then
                    strHeadPtn = strHeadPtn & ".{0," & pmp.AllowUnmatchTopWordLength.ToString & "}?"
                End If
                strFootPtn = "$"
                If pmp.AllowUnmatchEndWordLength > 0 Then
                    strFootPtn = ".{0," & pmp.AllowUnmatchEndWordLength.ToString & "}" & strFootPtn
                End If
                strPtn = strHeadPtn & strPtn & strFootPtn
            End If

            Return Regex.IsMatch("" & strLongWord, strPtn)

        End If

    End Function

#Region "フォーム拡張メソッド"

    ''' <summary>
    ''' DPI Set Value If DPI is more big
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetGridElementSizeByDpi(ByVal dgv As DataGridView)
        Dim tDpi As Double

        Using tGraphics As Graphics = dgv.CreateGraphics
            ' The factor is horizontal DPI over 96: at 144 DPI it is 1.5, so a 23-pixel header
            ' becomes Ceiling(34.5) = 35. Current sizes are multiplied, so repeated calls
            ' compound.
            tDpi = tGraphics.DpiX / 96
        End Using

        dgv.ColumnHeadersHeight = CInt(Math.Ceiling(dgv.ColumnHeadersHeight * tDpi))
        dgv.RowTemplate.Height = CInt(Math.Ceiling(dgv.RowTemplate.Height * tDpi))

        For Each dgvc As DataGridViewColumn In dgv.Columns
            dgvc.Width = CInt(Math.Ceiling(dgvc.Width * tDpi))
        Next

    End Sub

#End Region

    ''' <summary>
    ''' 単語から序数部分を除いた単語を返す
    ''' </summary>
    ''' <param name="strWord"></param>
    ''' <param name="strOrdinal"></param>
    ''' <returns></returns>
    Public Shared Function GetWordWithoutOrdinal(ByVal strWord As String, ByRef strOrdinal As String) As String

        Const DIC_WORD_KEY_ORDINAL As String = "ORDINAL"

        Dim strRet As String = strWord
        Dim mtWordOrd As Match

        strOrdinal = ""

        ' WORD needs at least one character, so 第2の部材 splits into 第2の and the rest; when there is
        ' no match, the input is returned and strOrdinal stays empty.
        mtWordOrd = Regex.Match("" & strWord, "^(?<ORDINAL>第(\d+|[一二三四五六七八九十])の?)(?<WORD>.+)$")
        If mtWordOrd.Success Then
            strOrdinal = mtWordOrd.Groups(DIC_WORD_KEY_ORDINAL).Value
            strRet = mtWordOrd.Groups(KEY_WORD).Value
        End If

        Return strRet
    End Function

    ''' <summary>
    ''' OCR用にネットの参照符号候補を取得
    ''' </summary>
    ''' <param name="lstRefSign"></param>
    ''' <param name="tfcSample"></param>
    ''' <returns></returns>
    Public Shared Function GetNetRefSignListForOCR(ByVal lstRefSign As List(Of String), _
                                                   Optional ByVal tfcSample As SIGN_SAMPLE_TARGET_FIRST_CHAR = SIGN_SAMPLE_TARGET_FIRST_CHAR.NumberOnly)

        Dim strKeyPtn As String = ""

        ' Any other enum value leaves the pattern empty, which matches every sign.
        Select Case tfcSample
            Case SIGN_SAMPLE_TARGET_FIRST_CHAR.NumberOnly : strKeyPtn = "^\d"
            Case SIGN_SAMPLE_TARGET_FIRST_CHAR.UpperOnly : strKeyPtn = "^[A-ZＡ-Ｚ]"
            Case SIGN_SAMPLE_TARGET_FIRST_CHAR.NumberOrUpper : strKeyPtn = "^[\dA-ZＡ-Ｚ]"
        End Select

        '先頭文字のパターンに合致する参照符号を取得
        Dim lstWord As List(Of String) = (From strSign In lstRefSign Where _
                                               Regex.IsMatch(strSign, strKeyPtn) Select strSign).ToList

        ' The filtered signs keep their input order.
        Return lstWord


    End Function

    ''' <summary>
    ''' フォント種類コンボボックスに値をセット
    ''' </summary>
    ''' <param name="cbo"></param>
    ''' <param name="strDefaultName"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetFontNameComboBox(ByVal cbo As ComboBox, Optional ByVal strDefaultName As String = "")
        ' Family names are copied into a list before the collection is disposed; the list is bound
        ' as DataSource, and the default name is selected only if it is installed.
        Dim fontsCollection As New Drawing.Text.InstalledFontCollection()
        Dim lstFonts As List(Of String) = _
            (From ffFam As FontFamily In fontsCollection.Families Select ffFam.Name).ToList
        fontsCollection.Dispose()

        cbo.DataSource = lstFonts
        If strDefaultName <> "" AndAlso lstFonts.Contains(strDefaultName) Then
            cbo.SelectedItem = strDefaultName
        End If

    End Sub

    ''' <summary>
    ''' 印字領域が狭すぎないかチェック
    ''' </summary>
    ''' <param name="pd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsAvailablePrintingWidth(ByVal pd As System.Drawing.Printing.PrintDocument, ByVal frmOwner As Form) As Boolean
        Try
            Dim ps As Printing.PageSettings = pd.DefaultPageSettings
            ' PageSettings measure in hundredths of an inch, so the 500 threshold is 5 inches of
            ' width between the side margins.
            Dim intPageWidth As Integer = ps.Bounds.Width - ps.Margins.Left - ps.Margins.Right
            If intPageWidth < 500 Then
                clsPatStory_Msg.ShowMsg(frmOwner, clsPatStory_Msg.MSG_TYPE.WAR, "確認", "プリンタの印字領域が足りません。" & vbCrLf & "（A4以上を推奨）")
                Return False
            End If
            ps = Nothing
        Catch ex As Printing.InvalidPrinterException
            ' When no valid printer exists, False is returned with no message.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' メッセージボックス（解除可能）を表示する
    ''' </summary>
    ''' <param name="strKey"></param>
    ''' <param name="msgType"></param>
    ''' <param name="strTitle"></param>
    ''' <param name="strMsg"></param>
    ''' <param name="args"></param>
    ''' <returns></returns>
    Public Shared Function ShowRejectableMsg(ByVal wOwner As IWin32Window, ByVal strKey As String, ByVal msgType As clsPatStory_Msg.MSG_TYPE, _
                                             ByVal strTitle As String, ByVal strMsg As String, _
                                             ParamArray args() As String) As DialogResult
        ' Cancel is the result if the dialog returns nothing else; the dialog is disposed once it
        ' closes.
        Dim drResult As DialogResult = Windows.Forms.DialogResult.Cancel

        Using dlg As New dlgExMsgBox
            drResult = dlg.ShowMsg(wOwner, strKey, msgType, strTitle, strMsg, args)
        End Using

        Return drResult

    End Function

    ''' <summary>
    ''' タイトル（文章etc.）をコンボボックスの要素に追加する
    ''' </summary>
    ''' <param name="cbo"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddComboTextToItem(ByVal cbo As ComboBox)
        Dim strTitle As String

        ' Only the editable DropDown style is handled; other styles are left alone.
        If cbo.DropDownStyle <> ComboBoxStyle.DropDown Then Exit Sub

        strTitle = "" & cbo.Text

        'コンボボックス要素に設定がない場合
        If (From item In cbo.Items Where item.Equals(strTitle)).Count = 0 Then
            ' Tag records text that was newly added and is cleared to Nothing when the text
            ' already existed, so callers can tell the two cases apart.
            cbo.Items.Add(strTitle)
            cbo.Tag = strTitle
        Else
            cbo.Tag = Nothing
        End If

    End Sub

End Class

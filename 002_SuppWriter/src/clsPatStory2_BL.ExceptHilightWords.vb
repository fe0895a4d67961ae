' Collects, for one claim, the words to exclude from highlighting. A standalone back-reference
' word uses the claim's dependency info, and any other keyword uses the claim's own word list.
' Nothing means there is nothing to exclude.
Imports System.Text.RegularExpressions

Partial Public Class clsPatStory2_BL

    Partial Public Class ClaimCheck

        '|
        '|  Summary   :例外キーワードから除くべきキーワード配列を返却する。
        '|  Arguments :intClaimNo : In Argument. 引用符号付き項番号
        '|              strKeyWord : In Argument. キーワード
        '|  Returns   :キーワード配列(全半角)
        '|
        Public Function GetExceptHilightWords(ByVal intClaimNo As Integer, ByVal strKeyWord As String) As String()
            Dim strRtnWords() As String = Nothing

            ' Concatenating with an empty string turns a Nothing keyword into an empty string, and
            ' the anchors require the whole keyword to be one listed word.
            If Regex.IsMatch("" & strKeyWord, "^(?<ABOVE>前記|上記|前述|上述|当該|該)$") Then
                Dim ciLast As ClaimDependInfo = m_lstClaimDependInfo.Find(
                    Function(ci As ClaimDependInfo) ci.ClaimNo = intClaimNo)
                If (ciLast IsNot Nothing) Then
                    ' If no entry has this claim number, the result stays Nothing.
                    strRtnWords = ciLast.GetExceptWordsForIllegalAboveWord().ToArray()
                End If
            Else
                Dim cwObj As clsPatStory_Common_BL.ClaimWords = m_lstClaimWords.Find(
                    Function(cw As clsPatStory_Common_BL.ClaimWords) cw.ClaimNo = intClaimNo)

                If cwObj IsNot Nothing Then
                    Dim strWideStr As String = clsUtil.ConvWideChar(strKeyWord)
                    Dim strWideNarrowPtn As String = clsUtil.GetWideNarrowPattern(strKeyWord, True)

                    ' Comparing after wide conversion lets words that differ only in character
                    ' width match, and each word must also satisfy the pattern.
                    strRtnWords = (From wci As clsPatStory_Common_BL.WordCountInfo In cwObj.WordsList Where strWideStr = clsUtil.ConvWideChar(wci.Word) _
                                AndAlso Regex.IsMatch("" & wci.Word, strWideNarrowPtn)).Select(Function(wci As clsPatStory_Common_BL.WordCountInfo) wci.Word).ToArray()

                    ' An empty result becomes Nothing, the same as an unknown claim.
                    If strRtnWords.Length = 0 Then
                        strRtnWords = Nothing
                    End If
                End If
            End If
            Return strRtnWords
        End Function

    End Class

End Class

' Builds regular-expression patterns for comparing claim words and follows claim dependencies
' upward. IsMatchWord splits a word group with GetOrdinalNameList and tries each word through the
' local antecedent pattern and then the shared matcher. GetNoAboveWordParents recurses through
' direct parents using the instance's m_lstClaimDependInfo list.
Option Explicit On

Imports System.Text.RegularExpressions
Imports I = SuppWriter.clsPatStory2_InterFace

Partial Public Class clsPatStory2_BL
    Partial Public Class ClaimCheck
        'インスタンス内で共通して利用する各種情報を保持

#Region "文字列操作"
        '文字列から文字単位でカンマを含んだワイルドカードパターンを作成する
        '例：text →t*e*x*t　と　te*x*t all　該当する
        '引数：文字列
        Private Function GetTextPtnWithComma(ByVal strText As String) As String
            ' The separator is added only between characters, so the pattern never starts or ends
            ' with one. For "ab" the result is pattern(a), then [、､，,]*, then pattern(b).
            Dim strPattern As String = ""
            For i As Integer = 1 To strText.Length
                If strPattern <> "" Then
                    strPattern &= "[、､，,]*"
                End If
                Dim str As String = Mid(strText, i, 1)
                strPattern &= clsUtil.GetWideNarrowPattern(str, True)
            Next
            Return strPattern
        End Function

        '語群のいずれかの語が参照語と一致するか
        Private Function IsMatchWord(ByVal strWordGrp As String, ByVal strWordRef As String, ByVal pmp As clsPatStory_Common_BL.PartialMatchPara) As Boolean
            Dim lstWord As List(Of String) = clsPatStory_DocCommon.GetOrdinalNameList(strWordGrp)
            For Each strWord As String In lstWord
                ' The argument order is swapped here. The pattern is built from strWordRef and
                ' tested against each group word.
                If CompareAboveWord(strWordRef, strWord) OrElse clsPatStory_Common_BL.IsMatchWord(strWordRef, strWord, pmp) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function CompareAboveWord(ByVal strWord As String, ByVal strWordRef As String) As Boolean
            Dim strPattern As String = GetAboveWordComparePttern(strWord)
            Return CompareWordPattern(strPattern, strWordRef)
        End Function

        Private Function CompareWordPattern(ByVal strWordPtn As String, ByVal strWordRef As String) As Boolean
            ' Concatenating with "" turns Nothing into an empty string before it is passed to
            ' Regex.IsMatch.
            Return Regex.IsMatch("" & strWordRef, strWordPtn)
        End Function

        Private Function GetAboveWordComparePttern(ByVal strWord As String) As String
            ' The word must end the compared text and be preceded either by the start of the text
            ' or by a hiragana character.
            Return "(^|\p{IsHiragana})" & clsUtil.GetWideNarrowPattern(strWord, True) & "$"
        End Function
#End Region

        '先行詞のない親請求項をたどって取得する
        Private Function GetNoAboveWordParents(ByVal intParentClaimNo As Integer, ByVal lstNoAbove As List(Of Integer), ByVal lstNoAboveAggregated As List(Of Integer)) As Integer()
            Dim info As ClaimDependInfo
            Dim lstChild As List(Of Integer)
            Dim lstParent As List(Of Integer)
            Dim lstResult As New List(Of Integer)
            ' An aggregated claim stops the walk and is returned as itself.
            If lstNoAboveAggregated.Contains(intParentClaimNo) Then
                lstResult.Add(intParentClaimNo)
            ElseIf lstNoAbove.Contains(intParentClaimNo) Then
                info = m_lstClaimDependInfo.Find(Function(x) x.ClaimNo = intParentClaimNo)
                If info Is Nothing Then
                    lstResult.Add(intParentClaimNo)
                Else
                    ' Only direct owners are followed, in ascending claim order. If a claim has no
                    ' dependency info or no direct owners, it ends the walk and is returned as
                    ' itself.
                    lstParent = info.ParentList.Where(Function(c) c.IsDirectOwner).OrderBy(Function(c) c.ClaimNo).Select(Function(c) c.ClaimNo).ToList()
                    If lstParent.Count = 0 Then
                        lstResult.Add(intParentClaimNo)
                    Else
                        For k As Integer = 0 To lstParent.Count - 1
                            lstChild = GetNoAboveWordParents(lstParent(k), lstNoAbove, lstNoAboveAggregated).ToList()
                            lstResult.AddRange(lstChild)
                        Next
                    End If
                End If
            End If
            ' Sorting and Distinct merge repeats from shared ancestors. For example, claim 3 with
            ' aggregated direct parents 1 and 2 yields {1, 2}.
            Return lstResult.OrderBy(Function(c) c).Distinct().ToArray()
        End Function
    End Class
End Class

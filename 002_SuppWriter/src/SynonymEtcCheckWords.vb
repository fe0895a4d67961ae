''' <summary>
''' Holds one keyword group, identified by GroupID with system-default and use flags, keeping
''' keywords trimmed, non-blank, unique and in insertion order. Every add goes through AddKeyWords,
''' so both constructors and AddKeyWord share its filtering. The group reads as deleted once empty,
''' compares to another by exact ordered contents, and tests whether its keywords match any given
''' search word.
''' </summary>
Public Class SynonymEtcCheckWords

    Public Sub New()
        GroupID = ""
        SystemDefault = False
        Use = True
    End Sub

    Public Sub New(strGroupID As String, blnSystemDefault As Boolean, blnUse As Boolean, Optional lstKeyWord As IEnumerable(Of String) = Nothing)
        GroupID = strGroupID
        SystemDefault = blnSystemDefault
        Use = blnUse
        AddKeyWords(lstKeyWord)

    End Sub

    Private m_lstKeyWord As New List(Of String)

    Private m_intGroupNo As Integer = -1

    Property GroupID As String
    Property SystemDefault As Boolean
    Property Use As Boolean

    ReadOnly Property KeyWords As String()
        Get
            Return m_lstKeyWord.ToArray
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Join(m_lstKeyWord.ToArray, "，")
    End Function

    ReadOnly Property GroupNo As Integer
        Get
            ' Parses GroupID after its first character, so "G12" gives 12; the number is cached
            ' once parsed, while an empty or unparsable ID leaves -1 and is retried on each read.
            If m_intGroupNo < 0 AndAlso GroupID <> "" Then
                Dim s = Mid(GroupID, 2)
                Dim i = 0
                If Integer.TryParse(s, i) Then
                    m_intGroupNo = i
                End If
            End If
            Return m_intGroupNo
        End Get
    End Property

    ReadOnly Property Deleted As Boolean
        Get
            Return m_lstKeyWord.Count = 0
        End Get
    End Property
    Sub ClearKeyWord()
        m_lstKeyWord.Clear()
    End Sub

    Sub AddKeyWord(strKeyWord As String)
        AddKeyWords(New String() {strKeyWord})
    End Sub
    ''' <summary>
    ''' Nothing is ignored; entries are trimmed, and blanks or exact duplicates are skipped, so
    ''' adding " a " after "a" changes nothing.
    ''' </summary>
    Sub AddKeyWords(lstKeyWord As IEnumerable(Of String))
        If Not (lstKeyWord Is Nothing) Then
            For Each s In lstKeyWord
                Dim strLine = Trim(s)
                If strLine <> "" AndAlso Not (m_lstKeyWord.Contains(strLine)) Then
                    m_lstKeyWord.Add(strLine)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Order counts: ["a","b"] and ["b","a"] differ; Nothing gives False.
    ''' </summary>
    Function IsSameKeyWords(secRef As SynonymEtcCheckWords) As Boolean
        If secRef Is Nothing Then
            Return False
        End If
        Dim vec = secRef.KeyWords
        If m_lstKeyWord.Count = vec.Length Then
            For i = 0 To m_lstKeyWord.Count - 1
                If Not m_lstKeyWord(i) = vec(i) Then
                    Return False
                End If
            Next
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    '''文面がいずれかのキーワードを含んでいるか判定
    ''' </summary>
    ''' <param name="astrKeyWords"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IncludeKeyWords(astrKeyWords As String()) As Boolean
        If astrKeyWords Is Nothing OrElse astrKeyWords.Length = 0 Then
            Return False
        End If
        ' Keywords joined by line feeds form one text; the first search word whose pattern matches
        ' it returns True.
        Dim stText = "" & Join(m_lstKeyWord.ToArray, vbLf)
        For Each strWord In astrKeyWords
            If Text.RegularExpressions.Regex.IsMatch(stText, clsUtil.GetWideNarrowPattern(strWord, True)) Then
                Return True
            End If
        Next
        Return False

    End Function

End Class

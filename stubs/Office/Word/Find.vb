' Stand-in for Word's object model (Microsoft.Office.Interop.Word): Find and Replacement, searching
' the document's text (literal text with Word's ^ codes, or Word wildcards) from a Range or the
' Selection, which becomes the hit.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Word

    Public Class Replacement
        Public Property Text As String = ""
    End Class

    Public Class Find
        Private ReadOnly m_rng As Range
        ''' <summary>Where the last hit of this Find lay: the next Execute from there goes on after it.</summary>
        Private m_lastHit As Integer() = Nothing

        Friend Sub New(rng As Range)
            m_rng = rng
        End Sub

        Public Property Text As String = ""
        Public ReadOnly Property Replacement As New Replacement()
        Public Property Forward As Boolean = True
        Public Property Wrap As WdFindWrap = WdFindWrap.wdFindStop
        ''' <summary>
        ''' Format and Font are kept but never read by Execute, so a search by formatting here
        ''' matches the text alone, where Word also requires the formatting.
        ''' </summary>
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        ''' <summary>
        ''' MatchSoundsLike, MatchAllWordForms, MatchFuzzy and MatchPhrase are stored but never
        ''' read, and Execute ignores its MatchSoundsLike and MatchAllWordForms arguments, so none
        ''' of them widens a search as in Word.
        ''' </summary>
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean
        Public Property MatchByte As Boolean
        Public Property MatchFuzzy As Boolean
        Public Property MatchPhrase As Boolean
        Public ReadOnly Property Font As New Font()

        ''' <summary>
        ''' Only Format is cleared and the Font settings stay, where Word drops every formatting
        ''' criterion of the Find.
        ''' </summary>
        Public Sub ClearFormatting()
            Format = False
        End Sub

        ''' <summary>
        ''' Searches the range (a collapsed one, or one that holds this Find's last hit: from there to
        ''' the document's end, or start when backward; wdFindContinue wraps around). On a hit the
        ''' Range/Selection becomes the hit, is replaced when asked, and True is returned.
        ''' </summary>
        Public Function Execute(Optional ByRef FindText As Object = Nothing, Optional ByRef MatchCase As Object = Nothing, Optional ByRef MatchWholeWord As Object = Nothing, Optional ByRef MatchWildcards As Object = Nothing, Optional ByRef MatchSoundsLike As Object = Nothing, Optional ByRef MatchAllWordForms As Object = Nothing, Optional ByRef Forward As Object = Nothing, Optional ByRef Wrap As Object = Nothing, Optional ByRef Format As Object = Nothing, Optional ByRef ReplaceWith As Object = Nothing, Optional ByRef Replace As Object = Nothing, Optional ByRef MatchKashida As Object = Nothing, Optional ByRef MatchDiacritics As Object = Nothing, Optional ByRef MatchAlefHamza As Object = Nothing, Optional ByRef MatchControl As Object = Nothing) As Boolean
            If FindText IsNot Nothing Then Me.Text = CStr(FindText)
            If MatchCase IsNot Nothing Then Me.MatchCase = CBool(MatchCase)
            If MatchWholeWord IsNot Nothing Then Me.MatchWholeWord = CBool(MatchWholeWord)
            If MatchWildcards IsNot Nothing Then Me.MatchWildcards = CBool(MatchWildcards)
            If Forward IsNot Nothing Then Me.Forward = CBool(Forward)
            If Wrap IsNot Nothing Then Me.Wrap = CType(CInt(Wrap), WdFindWrap)
            If ReplaceWith IsNot Nothing Then Me.Replacement.Text = CStr(ReplaceWith)
            Dim rep As WdReplace = If(Replace Is Nothing, WdReplace.wdReplaceNone, CType(CInt(Replace), WdReplace))

            Dim doc As _Document = m_rng.m_doc
            Dim rx As Regex = BuildRegex()
            Dim strDoc As String = doc.GetText(0, doc.Length)
            If Not Me.MatchByte AndAlso Not Me.MatchWildcards Then strDoc = FoldWidth(strDoc)

            Dim s As Integer = m_rng.m_start, e As Integer = m_rng.m_end
            Dim fromHit As Boolean = m_lastHit IsNot Nothing AndAlso m_lastHit(0) = s AndAlso m_lastHit(1) = e
            If s = e OrElse fromHit Then
                If Me.Forward Then
                    s = e : e = doc.Length
                Else
                    e = s : s = 0
                End If
            End If

            If rep = WdReplace.wdReplaceAll Then
                Dim found As Boolean = False
                Dim hits As List(Of Match) = Matches(rx, strDoc, s, e)
                Dim strRep As String = ReplacementText()
                For i As Integer = hits.Count - 1 To 0 Step -1
                    doc.Replace(hits(i).Index, hits(i).Index + hits(i).Length, strRep)
                    found = True
                Next
                m_lastHit = Nothing
                Return found
            End If

            Dim m As Match = FirstHit(rx, strDoc, s, e)
            If m Is Nothing AndAlso Me.Wrap = WdFindWrap.wdFindContinue Then
                m = FirstHit(rx, strDoc, 0, doc.Length)
            End If
            If m Is Nothing Then
                m_lastHit = Nothing
                Return False
            End If
            If rep = WdReplace.wdReplaceOne Then
                Dim se As Integer() = doc.Replace(m.Index, m.Index + m.Length, ReplacementText())
                m_rng.SetBounds(se(0), se(1))
            Else
                m_rng.SetBounds(m.Index, m.Index + m.Length)
            End If
            m_lastHit = {m_rng.m_start, m_rng.m_end}
            Return True
        End Function

        Private Function Matches(rx As Regex, strDoc As String, s As Integer, e As Integer) As List(Of Match)
            Dim lst As New List(Of Match)
            Dim m As Match = rx.Match(strDoc, s, e - s)
            While m.Success
                If m.Length > 0 Then lst.Add(m)
                Dim p As Integer = m.Index + Math.Max(1, m.Length)
                If p > e Then Exit While
                m = rx.Match(strDoc, p, e - p)
            End While
            Return lst
        End Function

        Private Function FirstHit(rx As Regex, strDoc As String, s As Integer, e As Integer) As Match
            If Forward Then
                Dim m As Match = rx.Match(strDoc, s, e - s)
                While m.Success AndAlso m.Length = 0
                    m = m.NextMatch()
                End While
                Return If(m.Success, m, Nothing)
            End If
            Dim lst As List(Of Match) = Matches(rx, strDoc, s, e)
            If lst.Count = 0 Then Return Nothing
            Return lst(lst.Count - 1)
        End Function

        ''' <summary>The replacement text with the one ^ code the add-in replaces with (^p).</summary>
        Private Function ReplacementText() As String
            ' Only ^p becomes a paragraph mark. Other codes, such as ^t and ^&, and \1 to \9
            ' groups in wildcard mode, stay as literal characters here, where Word expands them.
            Return Replacement.Text.Replace("^p", vbCr)
        End Function

        ''' <summary>Half-width katakana and its voicing marks (U+FF61 to U+FF9F) in full width, one for one.</summary>
        Private Const KANA_FULL As String = "。「」、・ヲァィゥェォャュョッーアイウエオカキクケコサシスセソタチツテトナニヌネノハヒフヘホマミムメモヤユヨラリルレロワン゛゜"

        ''' <summary>
        ''' Full-width ASCII and the ideographic space read as their half-width forms, half-width katakana
        ''' as full width (MatchByte off).
        ''' </summary>
        Private Shared Function FoldWidth(str As String) As String
            Dim a As Char() = str.ToCharArray()
            For i As Integer = 0 To a.Length - 1
                Dim c As Integer = AscW(a(i))
                If c >= &HFF01 AndAlso c <= &HFF5E Then
                    a(i) = ChrW(c - &HFEE0)
                ElseIf c = &H3000 Then
                    a(i) = " "c
                ElseIf c >= &HFF61 AndAlso c <= &HFF9F Then
                    a(i) = KANA_FULL(c - &HFF61)
                End If
            Next
            Return New String(a)
        End Function

        ''' <summary>A voiced katakana of the pattern also matches its letter and voicing mark, as folded half-width text holds it.</summary>
        Private Shared Function VoicedEither(pat As String) As String
            Return Regex.Replace(pat, "[ガ-ヴ]", Function(m)
                                                     Dim d As String = m.Value.Normalize(NormalizationForm.FormD)
                                                     If d.Length <> 2 Then Return m.Value
                                                     Return "(?:" & m.Value & "|" & d(0) & If(d(1) = ChrW(&H3099), "゛", "゜") & ")"
                                                 End Function)
        End Function

        Private Function BuildRegex() As Regex
            Dim opt As RegexOptions = RegexOptions.CultureInvariant
            Dim pat As String
            If MatchWildcards Then
                pat = WildcardToRegex(Text)
            Else
                If Not MatchCase Then opt = opt Or RegexOptions.IgnoreCase
                pat = If(MatchByte, LiteralToRegex(Text), VoicedEither(LiteralToRegex(FoldWidth(Text))))
                If MatchWholeWord Then pat = "\b" & pat & "\b"
            End If
            Return New Regex(pat, opt)
        End Function

        ''' <summary>
        ''' Literal text with the ^ codes the add-in searches for (^p ^l ^m ^~). Any other code is searched
        ''' as its own text; ^b (a section break) is one of them, as a document here has no section break.
        ''' </summary>
        Private Shared Function LiteralToRegex(str As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < str.Length
                Dim c As Char = str(i)
                If c = "^"c AndAlso i + 1 < str.Length Then
                    Dim d As Char = str(i + 1)
                    i += 2
                    Select Case d
                        Case "p"c : sb.Append("\r")
                        Case "l"c : sb.Append("\v")
                        Case "~"c : sb.Append("\x1E")
                        Case "m"c : sb.Append("\f")
                        ' Codes such as ^t (tab), ^? (any character) or ^# (any digit) are
                        ' searched as their two characters here, where Word treats them as
                        ' special.
                        Case Else : sb.Append(Regex.Escape("^" & d))
                    End Select
                Else
                    sb.Append(Regex.Escape(c.ToString()))
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        ''' <summary>Word wildcards: [..] [!..] ? * @ {n,m} &lt; &gt; ( ) and \x.</summary>
        Private Shared Function WildcardToRegex(str As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < str.Length
                Dim c As Char = str(i)
                Select Case c
                    Case "["c
                        Dim j As Integer = str.IndexOf("]"c, i + 1)
                        If j < 0 Then j = str.Length
                        Dim body As String = str.Substring(i + 1, Math.Max(0, j - i - 1))
                        Dim neg As Boolean = body.StartsWith("!")
                        If neg Then body = body.Substring(1)
                        sb.Append("[").Append(If(neg, "^", ""))
                        For Each ch As Char In body
                            sb.Append(If(ch = "-"c, "-", Regex.Escape(ch.ToString()).Replace("]", "\]")))
                        Next
                        sb.Append("]")
                        i = j + 1
                        Continue While
                    Case "?"c : sb.Append(".")
                    Case "*"c : sb.Append("[\s\S]*?")
                    Case "@"c : sb.Append("+")
                    Case "<"c : sb.Append("\b(?=\w)")
                    Case ">"c : sb.Append("(?<=\w)\b")
                    Case "("c, ")"c : sb.Append(c)
                    Case "{"c
                        Dim j As Integer = str.IndexOf("}"c, i)
                        If j < 0 Then j = str.Length - 1
                        sb.Append(str.Substring(i, j - i + 1))
                        i = j + 1
                        Continue While
                    Case "\"c
                        If i + 1 < str.Length Then
                            i += 1
                            sb.Append(Regex.Escape(str(i).ToString()))
                        End If
                    Case "^"c
                        If i + 1 < str.Length Then
                            i += 1
                            sb.Append(LiteralToRegex("^" & str(i)))
                        End If
                    Case Else : sb.Append(Regex.Escape(c.ToString()))
                End Select
                i += 1
            End While
            Return sb.ToString()
        End Function
    End Class

End Namespace

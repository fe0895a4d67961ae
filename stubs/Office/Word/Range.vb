' Stand-in for Word's object model (Microsoft.Office.Interop.Word): Range, a stretch of a
' document's text (Start..End) that stays in place across edits, with the formatting the add-in
' sets and reads back (highlight, shading, font colour).
Namespace Microsoft.Office.Interop.Word

    Public Class Range
        Friend ReadOnly m_doc As _Document
        Friend m_start As Integer
        Friend m_end As Integer
        Private m_find As Find
        ''' <summary>Set when this range is a Selection's: moving it is a change of that selection.</summary>
        Friend m_sel As Selection

        Friend Sub New(doc As _Document, s As Integer, e As Integer)
            m_doc = doc
            m_start = doc.Clamp(Math.Min(s, e))
            m_end = doc.Clamp(Math.Max(s, e))
            doc.Track(Me)
        End Sub

        Friend Sub SetBounds(s As Integer, e As Integer)
            s = m_doc.Clamp(s) : e = m_doc.Clamp(e)
            If s = m_start AndAlso e = m_end Then Exit Sub
            m_start = s : m_end = Math.Max(s, e)
            If m_sel IsNot Nothing Then m_sel.OnMoved()
        End Sub

        Public Property Start As Integer
            Get
                Return m_start
            End Get
            Set(value As Integer)
                SetBounds(value, Math.Max(value, m_end))
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return m_end
            End Get
            Set(value As Integer)
                SetBounds(Math.Min(m_start, value), value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return m_doc.GetText(m_start, m_end)
            End Get
            Set(value As String)
                Dim se As Integer() = m_doc.Replace(m_start, m_end, value)
                m_start = se(0) : m_end = se(1)
                If m_sel IsNot Nothing Then m_sel.OnMoved()
            End Set
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return CType(m_doc, Document)
            End Get
        End Property

        Public ReadOnly Property Duplicate As Range
            Get
                Return New Range(m_doc, m_start, m_end)
            End Get
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            SetBounds(Math.Min(Start, [End]), Math.Max(Start, [End]))
        End Sub

        Public Sub Collapse(Optional ByRef Direction As Object = Nothing)
            If Direction IsNot Nothing AndAlso CInt(Direction) = WdCollapseDirection.wdCollapseEnd Then
                SetBounds(m_end, m_end)
            Else
                SetBounds(m_start, m_start)
            End If
        End Sub

        ''' <summary>The position count units (characters, paragraphs, sentences or the story) away from p; moved holds the units actually moved.</summary>
        Private Function Walk(p As Integer, unit As Object, count As Integer, ByRef moved As Integer) As Integer
            Dim u As WdUnits = If(unit Is Nothing, WdUnits.wdCharacter, CType(CInt(unit), WdUnits))
            moved = 0
            ' wdWord and wdLine move by single characters here, as wdCharacter does, whereas Word
            ' moves by whole words or lines; units other than paragraph and sentence walk only to
            ' the story's start or end.
            If u = WdUnits.wdCharacter OrElse u = WdUnits.wdWord OrElse u = WdUnits.wdLine Then
                Dim q As Integer = m_doc.Clamp(p + count)
                moved = q - p
                Return q
            End If
            Dim bounds As List(Of Integer)
            Select Case u
                Case WdUnits.wdParagraph : bounds = m_doc.ParagraphBounds()
                Case WdUnits.wdSentence : bounds = m_doc.SentenceBounds()
                Case Else : bounds = New List(Of Integer) From {0, m_doc.Length}
            End Select
            If bounds(bounds.Count - 1) <> m_doc.Length Then bounds.Add(m_doc.Length)
            While moved <> count
                Dim q As Integer
                If count > 0 Then
                    q = bounds.Where(Function(b) b > p).DefaultIfEmpty(-1).First()
                Else
                    q = bounds.Where(Function(b) b < p).DefaultIfEmpty(-1).Last()
                End If
                If q < 0 Then Exit While
                p = q
                moved += Math.Sign(count)
            End While
            Return p
        End Function

        Public Function Move(Optional ByRef Unit As Object = Nothing, Optional ByRef Count As Object = Nothing) As Integer
            Dim n As Integer = If(Count Is Nothing, 1, CInt(Count))
            Dim moved As Integer
            Dim p As Integer = Walk(If(n > 0, m_end, m_start), Unit, n, moved)
            SetBounds(p, p)
            Return moved
        End Function

        Public Function MoveStart(Optional ByRef Unit As Object = Nothing, Optional ByRef Count As Object = Nothing) As Integer
            Dim moved As Integer
            Dim p As Integer = Walk(m_start, Unit, If(Count Is Nothing, 1, CInt(Count)), moved)
            SetBounds(p, Math.Max(p, m_end))
            Return moved
        End Function

        Public Function MoveEnd(Optional ByRef Unit As Object = Nothing, Optional ByRef Count As Object = Nothing) As Integer
            Dim moved As Integer
            Dim p As Integer = Walk(m_end, Unit, If(Count Is Nothing, 1, CInt(Count)), moved)
            SetBounds(Math.Min(m_start, p), p)
            Return moved
        End Function

        ''' <summary>Makes this stretch the selection of the document's window.</summary>
        Public Sub [Select]()
            m_doc.ActiveWindow.Selection.SetRange(m_start, m_end)
        End Sub

        Public Function InRange(ByRef Range As Range) As Boolean
            Return Range IsNot Nothing AndAlso Range.m_doc Is m_doc AndAlso Range.m_start <= m_start AndAlso m_end <= Range.m_end
        End Function

        Public Sub InsertBefore(Text As String)
            Dim e As Integer = m_end
            Dim se As Integer() = m_doc.Replace(m_start, m_start, Text)
            SetBounds(se(0), e + (se(1) - se(0)))
        End Sub

        Public Sub InsertAfter(Text As String)
            Dim s As Integer = m_start
            Dim se As Integer() = m_doc.Replace(m_end, m_end, Text)
            SetBounds(Math.Min(s, se(0)), se(1))
        End Sub

        Public Sub InsertParagraphAfter()
            InsertAfter(vbCr)
        End Sub

        Public Sub InsertParagraphBefore()
            InsertBefore(vbCr)
        End Sub

        ''' <summary>A page break is the form-feed character in Word's text.</summary>
        Public Sub InsertBreak(Optional ByRef Type As Object = Nothing)
            Dim t As WdBreakType = If(Type Is Nothing, WdBreakType.wdPageBreak, CType(CInt(Type), WdBreakType))
            ' Any break type but a line break becomes a form feed here, so section and column
            ' breaks go in as page breaks, unlike Word.
            Text = If(t = WdBreakType.wdLineBreak, ChrW(11), ChrW(12))
            Collapse(WdCollapseDirection.wdCollapseEnd)
        End Sub

        ''' <summary>Deletes the stretch, or Count characters after (before, if negative) a collapsed range. Returns the units deleted.</summary>
        Public Function Delete(Optional ByRef Unit As Object = Nothing, Optional ByRef Count As Object = Nothing) As Integer
            Dim s As Integer = m_start, e As Integer = m_end
            If s = e Then
                Dim n As Integer = If(Count Is Nothing, 1, CInt(Count))
                Dim moved As Integer
                Dim p As Integer = Walk(s, Unit, n, moved)
                s = Math.Min(s, p) : e = Math.Max(e, p)
            End If
            If e <= s Then Return 0
            Dim len As Integer = m_doc.Length
            m_doc.Replace(s, e, "")
            ' Returns 1 whenever anything was deleted, not the number of units Word reports.
            Return If(len - m_doc.Length > 0, 1, 0)
        End Function

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(m_doc.Pieces(m_doc.ParagraphBounds(), m_start, m_end).Select(Function(r) New Paragraph(r)))
            End Get
        End Property

        Public ReadOnly Property Sentences As Sentences
            Get
                Return New Sentences(m_doc.Pieces(m_doc.SentenceBounds(), m_start, m_end))
            End Get
        End Property

        Public ReadOnly Property Characters As Characters
            Get
                Dim lst As New List(Of Range)
                For i As Integer = m_start To m_end - 1
                    lst.Add(New Range(m_doc, i, i + 1))
                Next
                Return New Characters(lst)
            End Get
        End Property

        ''' <summary>Such a document has a single section, the whole document.</summary>
        Public ReadOnly Property Sections As Sections
            Get
                ' Always one section covering the whole document, whatever the text holds; Word
                ' counts its section breaks.
                Return New Sections({New Section(m_doc.Content)})
            End Get
        End Property

        Public ReadOnly Property Find As Find
            Get
                If m_find Is Nothing Then m_find = New Find(Me)
                Return m_find
            End Get
        End Property

#Region "formatting"
        ''' <summary>The value all characters share, or wdUndefined when they differ.</summary>
        Friend Function GetFormat(Of T)(pick As Func(Of CharFormat, T), undefined As T) As T
            Dim s As Integer = m_start, e As Integer = m_end
            If s = e Then
                If s > 0 Then s -= 1 Else e = Math.Min(1, m_doc.Length)
            End If
            Dim v As T = pick(m_doc.m_fmt(s))
            For i As Integer = s + 1 To e - 1
                If Not pick(m_doc.m_fmt(i)).Equals(v) Then Return undefined
            Next
            Return v
        End Function

        Friend Sub SetFormat(apply As Func(Of CharFormat, CharFormat))
            For i As Integer = m_start To m_end - 1
                m_doc.m_fmt(i) = apply(m_doc.m_fmt(i))
            Next
            If m_end > m_start Then m_doc.OnChanged()
        End Sub

        Public Property HighlightColorIndex As WdColorIndex
            Get
                Return GetFormat(Function(f) f.Highlight, WdColorIndex.wdUndefined)
            End Get
            Set(value As WdColorIndex)
                SetFormat(Function(f)
                              f.Highlight = value
                              Return f
                          End Function)
            End Set
        End Property

        Public ReadOnly Property Shading As Shading
            Get
                Return New Shading(Me)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property
#End Region

        ''' <summary>The text of the stretch (formatting is carried only by the text here).</summary>
        Public Property FormattedText As Range
            Get
                Return Duplicate
            End Get
            Set(value As Range)
                ' Only the text is copied; Word would carry the source's formatting as well.
                Text = value.Text
            End Set
        End Property

        ''' <summary>The stretch as a minimal WordprocessingML package (flat OPC).</summary>
        Public ReadOnly Property WordOpenXML As String
            Get
                ' Only the text goes into the package, without the formatting Word includes.
                Return DocxFile.FlatXml(Text)
            End Get
        End Property

        Public ReadOnly Property ListFormat As ListFormat
            Get
                ' Always a list format with no numbering, so ListString is empty and RemoveNumbers
                ' does nothing, unlike Word for numbered paragraphs.
                Return New ListFormat()
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                ' Fields, inline shapes, equations, revisions and tables are always empty
                ' collections here, whatever the text holds, unlike Word.
                Return New Fields()
            End Get
        End Property
        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes()
            End Get
        End Property
        Public ReadOnly Property OMaths As OMaths
            Get
                Return New OMaths()
            End Get
        End Property
        Public ReadOnly Property Revisions As Revisions
            Get
                Return New Revisions()
            End Get
        End Property
        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables()
            End Get
        End Property
    End Class

    ''' <summary>Shading of a range: the background colour of its characters.</summary>
    Public Class Shading
        Private ReadOnly m_rng As Range
        Friend Sub New(rng As Range)
            m_rng = rng
        End Sub
        Public Property BackgroundPatternColor As WdColor
            Get
                Return m_rng.GetFormat(Function(f) f.Shading, WdColor.wdUndefined)
            End Get
            Set(value As WdColor)
                m_rng.SetFormat(Function(f)
                                    f.Shading = value
                                    Return f
                                End Function)
            End Set
        End Property
    End Class

    ''' <summary>Font of a range: the colour index is kept per character; the other values are held.</summary>
    Public Class Font
        Private ReadOnly m_rng As Range
        Friend Sub New(Optional rng As Range = Nothing)
            m_rng = rng
        End Sub
        Public Property ColorIndex As WdColorIndex
            Get
                ' A Font without a range reads wdAuto and ignores a new colour index.
                If m_rng Is Nothing Then Return WdColorIndex.wdAuto
                Return m_rng.GetFormat(Function(f) f.FontColor, WdColorIndex.wdUndefined)
            End Get
            Set(value As WdColorIndex)
                If m_rng Is Nothing Then Exit Property
                m_rng.SetFormat(Function(f)
                                    f.FontColor = value
                                    Return f
                                End Function)
            End Set
        End Property
        Public Sub Reset()
            ColorIndex = WdColorIndex.wdAuto
        End Sub
        ''' <summary>
        ''' These values are held by this Font object only, neither stored per character nor shown,
        ''' so a new Font from the same range starts again at the defaults, unlike Word.
        ''' </summary>
        Public Property Hidden As Integer
        Public Property Position As Integer
        Public Property Size As Single = 10.5!
        Public Property Subscript As Integer
        Public Property Superscript As Integer
    End Class

    ''' <summary>List numbering of a paragraph; such a document has none.</summary>
    Public Class ListFormat
        Public ReadOnly Property ListString As String
            Get
                Return ""
            End Get
        End Property
        Public Sub RemoveNumbers(Optional ByRef NumberType As Object = Nothing)
        End Sub
    End Class

End Namespace

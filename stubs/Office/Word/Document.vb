' Stand-in for Word's object model (Microsoft.Office.Interop.Word): the document. It holds the
' document's text (paragraphs ended by vbCr, the last paragraph mark never removed), the
' per-character formatting the add-in sets and reads back, and keeps every live Range in place
' across edits as Word does.
Imports System.ComponentModel

Namespace Microsoft.Office.Interop.Word

    ''' <summary>Formatting of one character.</summary>
    Friend Structure CharFormat
        Public Highlight As WdColorIndex
        Public Shading As WdColor
        Public FontColor As WdColorIndex
        Public Shared ReadOnly Plain As New CharFormat With {.Highlight = WdColorIndex.wdNoHighlight, .Shading = WdColor.wdColorAutomatic, .FontColor = WdColorIndex.wdAuto}
    End Structure

    Public MustInherit Class _Document
        Friend ReadOnly m_app As Application
        Friend ReadOnly m_text As New System.Text.StringBuilder(vbCr)
        Friend ReadOnly m_fmt As New List(Of CharFormat) From {CharFormat.Plain}
        Private ReadOnly m_ranges As New List(Of WeakReference)
        Private m_pruneAt As Integer = 64
        Private m_fullName As String
        Private m_window As Window
        Private m_closed As Boolean
        Private ReadOnly m_comments As New Comments()
        Private ReadOnly m_customXml As New Microsoft.Office.Core.CustomXMLParts()

        ''' <summary>Raised when the Selection of one of its windows changes (by code or by the person).</summary>
        Public Event SelectionChanged As EventHandler
        ''' <summary>Raised by Close before closing; Cancel stops it.</summary>
        Public Event Closing As CancelEventHandler
        ''' <summary>Raised after the document and its window closed.</summary>
        Public Event Closed As EventHandler
        ''' <summary>Raised after the text or formatting changed.</summary>
        Friend Event Changed As EventHandler

        Friend Sub New(app As Application, fullName As String, text As String)
            m_app = app
            m_fullName = fullName
            If text.EndsWith(vbCr) Then text = text.Substring(0, text.Length - 1)
            If text <> "" Then Replace(0, 0, text)
        End Sub

        Friend Sub AttachWindow(win As Window)
            m_window = win
        End Sub

        Friend Sub OnSelectionChanged()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

#Region "text store"
        Friend ReadOnly Property Length As Integer
            Get
                Return m_text.Length
            End Get
        End Property

        Friend Function GetText(s As Integer, e As Integer) As String
            s = Clamp(s) : e = Clamp(e)
            If e <= s Then Return ""
            Return m_text.ToString(s, e - s)
        End Function

        Friend Function Clamp(p As Integer) As Integer
            Return Math.Max(0, Math.Min(p, m_text.Length))
        End Function

        Friend Sub Track(rng As Range)
            m_ranges.Add(New WeakReference(rng))
            If m_ranges.Count > m_pruneAt Then
                m_ranges.RemoveAll(Function(w) Not w.IsAlive)
                m_pruneAt = Math.Max(64, m_ranges.Count * 2)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the characters s..e with strNew; the final paragraph mark stays. New characters
        ''' take the formatting of the first replaced character, or of the one before. Every live
        ''' range is moved as Word moves it. Returns the start and end of the new text.
        ''' </summary>
        Friend Function Replace(s As Integer, e As Integer, strNew As String) As Integer()
            strNew = If(strNew, "")
            Dim last As Integer = m_text.Length - 1
            s = Math.Min(Clamp(s), last) : e = Math.Min(Math.Max(Clamp(e), s), last)
            Dim n As Integer = strNew.Length
            Dim f As CharFormat = If(e > s, m_fmt(s), If(s > 0, m_fmt(s - 1), m_fmt(s)))
            m_text.Remove(s, e - s).Insert(s, strNew)
            m_fmt.RemoveRange(s, e - s)
            m_fmt.InsertRange(s, Enumerable.Repeat(f, n))
            Dim delta As Integer = n - (e - s)
            For Each w As WeakReference In m_ranges
                Dim r As Range = TryCast(w.Target, Range)
                If r Is Nothing Then Continue For
                Dim a As Integer = r.m_start, b As Integer = r.m_end
                If a > s OrElse (a = s AndAlso e = s) Then a = If(a >= e, a + delta, s)
                If b > e OrElse (b = e AndAlso e > s) Then
                    b += delta
                ElseIf b > s Then
                    b = s + n
                End If
                r.m_start = a : r.m_end = Math.Max(a, b)
            Next
            OnChanged()
            Return {s, s + n}
        End Function

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Positions where a paragraph starts (0 and after every vbCr), the document end included.</summary>
        Friend Function ParagraphBounds() As List(Of Integer)
            Dim lst As New List(Of Integer) From {0}
            For i As Integer = 0 To m_text.Length - 1
                If m_text(i) = vbCr Then lst.Add(i + 1)
            Next
            Return lst
        End Function

        ''' <summary>Sentence ends: after 。．.!?！？ (and the spaces after them) and after each vbCr.</summary>
        Friend Function SentenceBounds() As List(Of Integer)
            Dim lst As New List(Of Integer) From {0}
            Dim i As Integer = 0
            While i < m_text.Length
                Dim c As Char = m_text(i)
                i += 1
                If "。．.!?！？".IndexOf(c) >= 0 Then
                    While i < m_text.Length AndAlso (m_text(i) = " "c OrElse m_text(i) = "　"c)
                        i += 1
                    End While
                    If i < m_text.Length AndAlso m_text(i) = vbCr Then i += 1
                    lst.Add(i)
                ElseIf c = vbCr Then
                    lst.Add(i)
                End If
            End While
            If lst(lst.Count - 1) <> m_text.Length Then lst.Add(m_text.Length)
            Return lst.Distinct().ToList()
        End Function

        ''' <summary>The pieces (between consecutive bounds) that the stretch s..e touches; a collapsed stretch touches the piece holding it.</summary>
        Friend Function Pieces(bounds As List(Of Integer), s As Integer, e As Integer) As List(Of Range)
            Dim lst As New List(Of Range)
            For i As Integer = 0 To bounds.Count - 2
                Dim a As Integer = bounds(i), b As Integer = bounds(i + 1)
                If (a < e AndAlso b > s) OrElse (s = e AndAlso a <= s AndAlso (s < b OrElse (b = m_text.Length AndAlso s = b))) Then
                    lst.Add(New Range(Me, a, b))
                End If
            Next
            Return lst
        End Function
#End Region

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me, 0, m_text.Length)
            End Get
        End Property

        Public Function Range(Optional ByRef Start As Object = Nothing, Optional ByRef [End] As Object = Nothing) As Range
            Dim s As Integer = If(Start Is Nothing, 0, CInt(Start))
            Dim e As Integer = If([End] Is Nothing, m_text.Length, CInt([End]))
            Return New Range(Me, s, e)
        End Function

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return Content.Paragraphs
            End Get
        End Property

        Public ReadOnly Property Sections As Sections
            Get
                Return Content.Sections
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(m_fullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                If Not IO.Path.IsPathRooted(m_fullName) Then Return ""
                Return IO.Path.GetDirectoryName(m_fullName)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return m_fullName
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return m_window
            End Get
        End Property

        Public Sub Activate()
            m_window.Activate()
        End Sub

        ''' <summary>
        ''' Setting this changes nothing else here, because Replace edits the text directly. In
        ''' Word, each edit made while it is on is kept as a revision.
        ''' </summary>
        Public Property TrackRevisions As Boolean
        ''' <summary>
        ''' Always False here, whatever text was loaded; Word gives True for a document that needs a
        ''' password to open.
        ''' </summary>
        Public ReadOnly Property HasPassword As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' OriginalFormat and RouteDocument are ignored, and only wdSaveChanges saves, and only
        ''' when the document already has a rooted path. An omitted argument or
        ''' wdPromptToSaveChanges closes without asking, where Word asks the user whether to save
        ''' changed text.
        ''' </summary>
        Public Sub Close(Optional ByRef SaveChanges As Object = Nothing, Optional ByRef OriginalFormat As Object = Nothing, Optional ByRef RouteDocument As Object = Nothing)
            If m_closed Then Exit Sub
            Dim e As New CancelEventArgs()
            RaiseEvent Closing(Me, e)
            If e.Cancel Then Exit Sub
            If SaveChanges IsNot Nothing AndAlso CInt(SaveChanges) = WdSaveOptions.wdSaveChanges AndAlso Path <> "" Then
                SaveAs(CObj(m_fullName))
            End If
            m_closed = True
            m_app.Documents.Remove(CType(Me, Document))
            m_window.CloseForm()
            RaiseEvent Closed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Writes the text as a .docx (one w:p per paragraph), or as plain text for other names.</summary>
        Public Sub SaveAs(Optional ByRef FileName As Object = Nothing, Optional ByRef FileFormat As Object = Nothing, Optional ByRef LockComments As Object = Nothing, Optional ByRef Password As Object = Nothing, Optional ByRef AddToRecentFiles As Object = Nothing, Optional ByRef WritePassword As Object = Nothing, Optional ByRef ReadOnlyRecommended As Object = Nothing, Optional ByRef EmbedTrueTypeFonts As Object = Nothing, Optional ByRef SaveNativePictureFormat As Object = Nothing, Optional ByRef SaveFormsData As Object = Nothing, Optional ByRef SaveAsAOCELetter As Object = Nothing, Optional ByRef Encoding As Object = Nothing, Optional ByRef InsertLineBreaks As Object = Nothing, Optional ByRef AllowSubstitutions As Object = Nothing, Optional ByRef LineEnding As Object = Nothing, Optional ByRef AddBiDiMarks As Object = Nothing)
            ' Only FileName and FileFormat are read; the other arguments, such as Password,
            ' Encoding and LineEnding, are ignored here, though Word applies them.
            Dim strFile As String = If(FileName Is Nothing, m_fullName, CStr(FileName))
            Dim fmt As WdSaveFormat = If(FileFormat Is Nothing, If(strFile.EndsWith(".docx", StringComparison.OrdinalIgnoreCase), WdSaveFormat.wdFormatXMLDocument, WdSaveFormat.wdFormatText), CType(CInt(FileFormat), WdSaveFormat))
            ' Only the text is written, so the highlight, shading and font colour kept in m_fmt
            ' are lost on save, whereas Word saves formatting with the document.
            DocxFile.Save(strFile, Me, fmt)
            m_fullName = IO.Path.GetFullPath(strFile)
            If m_window IsNot Nothing Then m_window.UpdateCaption()
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields()
            End Get
        End Property
        Public ReadOnly Property Comments As Comments
            Get
                Return m_comments
            End Get
        End Property
        Public Sub DeleteAllComments()
            m_comments.m_items.Clear()
        End Sub
        ''' <summary>
        ''' Empty in this stub: nothing changes, where Word accepts every tracked insertion and
        ''' deletion.
        ''' </summary>
        Public Sub AcceptAllRevisions()
        End Sub
        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes()
            End Get
        End Property
        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes()
            End Get
        End Property
        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables()
            End Get
        End Property
        Public ReadOnly Property Revisions As Revisions
            Get
                Return New Revisions()
            End Get
        End Property
        Public ReadOnly Property Bookmarks As Bookmarks
            Get
                Return New Bookmarks()
            End Get
        End Property
        Public ReadOnly Property ContentControls As ContentControls
            Get
                Return New ContentControls()
            End Get
        End Property
        Public ReadOnly Property CustomXMLParts As Microsoft.Office.Core.CustomXMLParts
            Get
                Return m_customXml
            End Get
        End Property
        Public ReadOnly Property Frames As Frames
            Get
                Return New Frames()
            End Get
        End Property
        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks()
            End Get
        End Property
        Public ReadOnly Property OMaths As OMaths
            Get
                Return New OMaths()
            End Get
        End Property
    End Class

    ''' <summary>A Word document (its members are those of _Document, as in Word).</summary>
    Public NotInheritable Class Document
        Inherits _Document
        Friend Sub New(app As Application, fullName As String, text As String)
            MyBase.New(app, fullName, text)
        End Sub
    End Class

End Namespace

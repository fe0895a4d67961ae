' Stand-in for Word's object model (Microsoft.Office.Interop.Word): Selection, the selected stretch
' (or caret) of a window; typing goes in at it.
Namespace Microsoft.Office.Interop.Word

    Public Class Selection
        Private ReadOnly m_win As Window
        Friend ReadOnly m_rng As Range

        Friend Sub New(win As Window, doc As _Document)
            m_win = win
            m_rng = New Range(doc, 0, 0) With {.m_sel = Me}
        End Sub

        ''' <summary>Called whenever the selection moved (by code or by the person).</summary>
        Friend Sub OnMoved()
            m_win.OnSelectionMoved()
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return m_rng.Duplicate
            End Get
        End Property

        Public Property Start As Integer
            Get
                Return m_rng.Start
            End Get
            Set(value As Integer)
                m_rng.Start = value
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return m_rng.End
            End Get
            Set(value As Integer)
                m_rng.End = value
            End Set
        End Property

        Public ReadOnly Property Find As Find
            Get
                Return m_rng.Find
            End Get
        End Property

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return m_rng.Paragraphs
            End Get
        End Property

        Public Property FormattedText As Range
            Get
                Return m_rng.FormattedText
            End Get
            Set(value As Range)
                m_rng.FormattedText = value
            End Set
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            m_rng.SetRange(Start, [End])
        End Sub

        ''' <summary>Replaces the selection with the text; the caret ends after it.</summary>
        Public Sub TypeText(Text As String)
            m_rng.Text = Text
            m_rng.Collapse(WdCollapseDirection.wdCollapseEnd)
        End Sub

        Public Sub WholeStory()
            m_rng.SetRange(0, m_rng.m_doc.Length)
        End Sub

        Public Function Delete(Optional ByRef Unit As Object = Nothing, Optional ByRef Count As Object = Nothing) As Integer
            Return m_rng.Delete(Unit, Count)
        End Function

        Public Sub Copy()
            If m_rng.Text <> "" Then Clipboard.SetText(m_rng.Text.Replace(vbCr, vbCrLf))
        End Sub

        Public Sub Paste()
            ' Only plain text comes from the clipboard; Word would also paste formatting.
            TypeText(Clipboard.GetText().Replace(vbCrLf, vbCr).Replace(vbLf, vbCr))
        End Sub

        Public Sub PasteAndFormat(Type As WdRecoveryType)
            ' Type is ignored, so this is always a plain-text paste.
            Paste()
        End Sub

        ''' <summary>Inserts the text of a .docx or text file at the selection.</summary>
        Public Sub InsertFile(FileName As String, Optional ByRef Range As Object = Nothing, Optional ByRef ConfirmConversions As Object = Nothing, Optional ByRef Link As Object = Nothing, Optional ByRef Attachment As Object = Nothing)
            ' Range, ConfirmConversions, Link and Attachment are ignored, and only the file's text
            ' goes in, without its formatting; a final paragraph mark is dropped.
            Dim strText As String = DocxFile.Load(FileName)
            If strText.EndsWith(vbCr) Then strText = strText.Substring(0, strText.Length - 1)
            m_rng.Text = strText
        End Sub
    End Class

End Namespace

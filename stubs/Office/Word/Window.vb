' Stand-in for Word's object model (Microsoft.Office.Interop.Word): Window, View and Pane. The
' window is a real WinForms window showing the document's text with the highlight, shading and
' font colours the document holds; what the person selects there is the window's Selection and
' what they type goes into the document.
Namespace Microsoft.Office.Interop.Word

    Public Class RevisionsFilter
        Public Property Markup As WdRevisionsMarkup = WdRevisionsMarkup.wdRevisionsMarkupAll
    End Class

    Public Class View
        Public Property ShowRevisionsAndComments As Boolean = True
        Public Property ShowHiddenText As Boolean
        Public Property Type As WdViewType = WdViewType.wdPrintView
        Public Property SplitSpecial As WdSpecialPane = WdSpecialPane.wdPaneNone
        Public ReadOnly Property RevisionsFilter As New RevisionsFilter()
    End Class

    Public Class Pane
        Friend Sub New(view As View)
            Me.View = view
        End Sub
        Public ReadOnly Property View As View
    End Class

    Public Class Window
        Private ReadOnly m_app As Application
        Private ReadOnly m_doc As Document
        Private ReadOnly m_sel As Selection
        Private ReadOnly m_view As New View()
        Private ReadOnly m_pane As Pane
        Private ReadOnly m_rtb As New DocBox()
        ''' <summary>The real window; created with the Window, shown by whoever hosts it.</summary>
        Public ReadOnly Property Form As New Form()
        ''' <summary>Docked at the top of Form, for the ribbon.</summary>
        Public ReadOnly Property RibbonHost As New Panel()
        ''' <summary>Docked at the right of Form, for the task panes (no width until some are put in).</summary>
        Public ReadOnly Property TaskPaneHost As New Panel()
        ''' <summary>Text now in the text box (Word's text with vbCr shown as vbLf).</summary>
        Private m_shown As String = ""
        Private m_busy As Boolean
        Private m_pending As Boolean
        Private m_closing As Boolean
        Private m_inFormClosing As Boolean
        ''' <summary>The document changed since the text box was last filled.</summary>
        Private m_stale As Boolean = True

        Friend Sub New(app As Application, doc As Document)
            m_app = app
            m_doc = doc
            m_pane = New Pane(m_view)
            m_sel = New Selection(Me, doc)
            doc.AttachWindow(Me)
            m_rtb.Dock = DockStyle.Fill
            m_rtb.HideSelection = False
            m_rtb.DetectUrls = False
            m_rtb.WordWrap = True
            m_rtb.Font = New System.Drawing.Font(JapaneseFont(), 11.0!)
            RibbonHost.Dock = DockStyle.Top
            RibbonHost.AutoSize = True
            RibbonHost.AutoSizeMode = AutoSizeMode.GrowAndShrink
            TaskPaneHost.Dock = DockStyle.Right
            TaskPaneHost.Width = 0
            Form.Controls.Add(m_rtb)
            Form.Controls.Add(TaskPaneHost)
            Form.Controls.Add(RibbonHost)
            Form.Size = New System.Drawing.Size(900, 700)
            UpdateCaption()
            AddHandler doc.Changed, AddressOf OnDocChanged
            AddHandler m_rtb.SelectionChanged, AddressOf OnUserSelect
            AddHandler m_rtb.TextChanged, AddressOf OnUserEdit
            AddHandler Form.HandleCreated, Sub() RefreshView()
            AddHandler Form.Activated, Sub() m_app.SetActiveWindow(Me)
            AddHandler Form.FormClosing, AddressOf OnFormClosing
        End Sub

        ''' <summary>The first installed font family of a few that hold Japanese (half-width kana too).</summary>
        Private Shared Function JapaneseFont() As System.Drawing.FontFamily
            Dim names As String() = {"MS Gothic", "Yu Gothic", "Noto Sans CJK JP", "IPAGothic", "TakaoGothic", "VL Gothic", "Droid Sans Fallback"}
            Using fonts As New System.Drawing.Text.InstalledFontCollection()
                For Each strName As String In names
                    Dim fam = fonts.Families.FirstOrDefault(Function(f) f.Name = strName)
                    If fam IsNot Nothing Then Return fam
                Next
            End Using
            Return System.Drawing.FontFamily.GenericSansSerif
        End Function

        Public ReadOnly Property Handle As IntPtr
            Get
                Return Form.Handle
            End Get
        End Property

        ''' <summary>As in Word, a closed window's document can no longer be reached.</summary>
        Public ReadOnly Property Document As Document
            Get
                If m_closing Then Throw New System.Runtime.InteropServices.COMException("This window is closed.")
                Return m_doc
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return m_app
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return m_sel
            End Get
        End Property

        Public ReadOnly Property View As View
            Get
                Return m_view
            End Get
        End Property

        Public ReadOnly Property ActivePane As Pane
            Get
                Return m_pane
            End Get
        End Property

        Public ReadOnly Property Active As Boolean
            Get
                Return m_app.ActiveWindowOrNothing Is Me
            End Get
        End Property

        Friend Sub UpdateCaption()
            Form.Text = m_doc.Name
        End Sub

        Public Sub Activate()
            m_app.SetActiveWindow(Me)
            If Form.Visible Then Form.Activate()
        End Sub

        Public Sub SetFocus()
            Activate()
            If Form.Visible Then m_rtb.Focus()
        End Sub

        ''' <summary>The range a Range, Selection, Shape, Field or InlineShape stands for.</summary>
        Private Shared Function RangeOf(obj As Object) As Range
            If TypeOf obj Is Range Then Return DirectCast(obj, Range)
            If TypeOf obj Is Selection Then Return DirectCast(obj, Selection).Range
            If TypeOf obj Is Shape Then Return DirectCast(obj, Shape).Anchor
            If TypeOf obj Is InlineShape Then Return DirectCast(obj, InlineShape).Range
            If TypeOf obj Is Field Then Return DirectCast(obj, Field).Result
            Return Nothing
        End Function

        ''' <summary>Scrolls the window so that the start of the range shows.</summary>
        Public Sub ScrollIntoView(obj As Object, Optional ByRef Start As Object = Nothing)
            Dim rng As Range = RangeOf(obj)
            If rng Is Nothing Then Exit Sub
            RefreshView()
            m_busy = True
            Try
                m_rtb.Select(If(Start Is Nothing OrElse CBool(Start), rng.Start, rng.End), 0)
                m_rtb.ScrollToCaret()
                ShowSelection()
            Finally
                m_busy = False
            End Try
        End Sub

        ''' <summary>Screen position and size of the range's first character to its last on that line.</summary>
        Public Sub GetPoint(ByRef ScreenPixelsLeft As Integer, ByRef ScreenPixelsTop As Integer, ByRef ScreenPixelsWidth As Integer, ByRef ScreenPixelsHeight As Integer, obj As Object)
            Dim rng As Range = RangeOf(obj)
            If rng Is Nothing Then Exit Sub
            RefreshView()
            Dim p1 As System.Drawing.Point = m_rtb.GetPositionFromCharIndex(rng.Start)
            Dim p2 As System.Drawing.Point = m_rtb.GetPositionFromCharIndex(rng.End)
            Dim sp As System.Drawing.Point = m_rtb.PointToScreen(p1)
            ScreenPixelsLeft = sp.X
            ScreenPixelsTop = sp.Y
            ScreenPixelsWidth = If(p2.Y = p1.Y, Math.Max(0, p2.X - p1.X), 0)
            ScreenPixelsHeight = m_rtb.Font.Height
        End Sub

#Region "the real window"
        Friend Sub OnSelectionMoved()
            If Not m_busy AndAlso m_rtb.IsHandleCreated Then
                m_busy = True
                Try
                    ShowSelection()
                Finally
                    m_busy = False
                End Try
            End If
            m_doc.OnSelectionChanged()
        End Sub

        Private Sub ShowSelection()
            Dim s As Integer = Math.Min(m_sel.Start, m_shown.Length)
            m_rtb.Select(s, Math.Min(m_sel.End, m_shown.Length) - s)
        End Sub

        Private Sub OnDocChanged(sender As Object, e As EventArgs)
            m_stale = True
            If m_pending OrElse Not Form.IsHandleCreated OrElse Not m_app.ScreenUpdating Then Exit Sub
            m_pending = True
            Form.BeginInvoke(New MethodInvoker(AddressOf RefreshView))
        End Sub

        ''' <summary>Shows the document's text and its colours in the text box, and the selection.</summary>
        Friend Sub RefreshView()
            m_pending = False
            If Not Form.IsHandleCreated OrElse m_busy Then Exit Sub
            m_busy = True
            Try
                Dim strText As String = DisplayText()
                If strText <> m_shown Then
                    m_rtb.Text = strText
                    m_shown = strText
                End If
                m_stale = False
                m_rtb.Backs.Clear()
                Dim fmt As List(Of CharFormat) = m_doc.m_fmt
                Dim i As Integer = 0
                While i < m_shown.Length
                    Dim j As Integer = i + 1
                    While j < m_shown.Length AndAlso fmt(j).Equals(fmt(i))
                        j += 1
                    End While
                    Dim back As System.Drawing.Color = BackColorOf(fmt(i))
                    If Not back.IsEmpty OrElse fmt(i).FontColor <> WdColorIndex.wdAuto Then
                        m_rtb.Backs.Add(Tuple.Create(i, j - i, If(back.IsEmpty, m_rtb.BackColor, back), ColorOfIndex(fmt(i).FontColor, m_rtb.ForeColor)))
                    End If
                    i = j
                End While
                ShowSelection()
                m_rtb.Invalidate()
            Finally
                m_busy = False
            End Try
        End Sub

        ''' <summary>The text as shown, one character for each of the document's: paragraph marks and line
        ''' breaks as line feeds, a tab as a wide space (some text boxes measure what follows a tab wrongly).</summary>
        Private Function DisplayText() As String
            Dim a As Char() = m_doc.GetText(0, m_doc.Length).ToCharArray()
            For k As Integer = 0 To a.Length - 1
                If a(k) = vbCr OrElse a(k) = ChrW(11) Then
                    a(k) = ControlChars.Lf
                ElseIf a(k) = vbTab Then
                    a(k) = "　"c
                ElseIf AscW(a(k)) < 32 Then
                    a(k) = " "c
                End If
            Next
            Return New String(a)
        End Function

        ''' <summary>The highlight, else the shading, of a character; Empty for none.</summary>
        Private Shared Function BackColorOf(f As CharFormat) As System.Drawing.Color
            If f.Highlight <> WdColorIndex.wdNoHighlight Then Return ColorOfIndex(f.Highlight, System.Drawing.Color.Empty)
            If f.Shading = WdColor.wdColorAutomatic OrElse f.Shading = WdColor.wdUndefined Then Return System.Drawing.Color.Empty
            Dim v As Integer = f.Shading
            Return System.Drawing.Color.FromArgb(v And &HFF, (v >> 8) And &HFF, (v >> 16) And &HFF)
        End Function

        Private Shared ReadOnly s_palette As String() = {"", "Black", "Blue", "Cyan", "Lime", "Magenta", "Red", "Yellow", "White", "Navy", "Teal", "Green", "Purple", "Maroon", "Olive", "Gray", "Silver"}

        Private Shared Function ColorOfIndex(idx As WdColorIndex, auto As System.Drawing.Color) As System.Drawing.Color
            If idx <= 0 OrElse idx >= s_palette.Length Then Return auto
            Return System.Drawing.Color.FromName(s_palette(idx))
        End Function

        ''' <summary>
        ''' The person moved the caret or the selection in the text box. Read again once the events
        ''' are handled, as some text boxes tell of a new start before its length is set.
        ''' </summary>
        Private Sub OnUserSelect(sender As Object, e As EventArgs)
            If m_busy OrElse m_stale Then Exit Sub
            If sender IsNot Nothing AndAlso m_rtb.IsHandleCreated Then m_rtb.BeginInvoke(New EventHandler(AddressOf OnUserSelect), Nothing, EventArgs.Empty)
            m_busy = True
            Try
                m_sel.SetRange(m_rtb.SelectionStart, m_rtb.SelectionStart + m_rtb.SelectionLength)
            Finally
                m_busy = False
            End Try
        End Sub

        ''' <summary>The person edited the text box: the changed stretch goes into the document.</summary>
        Private Sub OnUserEdit(sender As Object, e As EventArgs)
            If m_busy Then Exit Sub
            Dim strNew As String = m_rtb.Text
            Dim p As Integer = 0
            Dim n As Integer = Math.Min(strNew.Length, m_shown.Length)
            While p < n AndAlso strNew(p) = m_shown(p)
                p += 1
            End While
            Dim q As Integer = 0
            While q < n - p AndAlso strNew(strNew.Length - 1 - q) = m_shown(m_shown.Length - 1 - q)
                q += 1
            End While
            Dim strIns As String = strNew.Substring(p, strNew.Length - q - p).Replace(ControlChars.Lf, vbCr)
            m_busy = True
            Try
                m_doc.Replace(p, m_shown.Length - q, strIns)
                m_shown = strNew
                m_sel.SetRange(m_rtb.SelectionStart, m_rtb.SelectionStart + m_rtb.SelectionLength)
            Finally
                m_busy = False
            End Try
        End Sub

        ''' <summary>The person closes the window: the document closes (its Closing handlers may refuse).</summary>
        Private Sub OnFormClosing(sender As Object, e As FormClosingEventArgs)
            If m_closing Then Exit Sub
            m_inFormClosing = True
            Try
                m_doc.Close()
            Finally
                m_inFormClosing = False
            End Try
            e.Cancel = Not m_closing
        End Sub

        ''' <summary>Closes the real window (the document is closing).</summary>
        Friend Sub CloseForm()
            m_closing = True
            RemoveHandler m_doc.Changed, AddressOf OnDocChanged
            m_app.OnWindowClosed(Me)
            If m_inFormClosing Then Exit Sub
            Form.Close()
            Form.Dispose()
        End Sub
#End Region

        ''' <summary>The text box; it paints the coloured characters itself (not every text box can colour them).</summary>
        Private Class DocBox
            Inherits RichTextBox
            ''' <summary>Runs of coloured characters: start, length, background, font colour.</summary>
            Friend ReadOnly Backs As New List(Of Tuple(Of Integer, Integer, System.Drawing.Color, System.Drawing.Color))

            Protected Overrides Sub WndProc(ByRef m As Message)
                MyBase.WndProc(m)
                If m.Msg = &HF AndAlso Backs.Count > 0 Then PaintBacks()
            End Sub

            Private Sub PaintBacks()
                Dim strText As String = Text
                Dim first As Integer = GetCharIndexFromPosition(System.Drawing.Point.Empty)
                Dim last As Integer = GetCharIndexFromPosition(New System.Drawing.Point(ClientSize.Width, ClientSize.Height)) + 1
                Dim selS As Integer = SelectionStart, selE As Integer = SelectionStart + SelectionLength
                Using g As System.Drawing.Graphics = CreateGraphics(), sf As New System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic)
                    sf.FormatFlags = sf.FormatFlags Or System.Drawing.StringFormatFlags.MeasureTrailingSpaces Or System.Drawing.StringFormatFlags.NoClip
                    For Each b In Backs
                        Using back As New System.Drawing.SolidBrush(b.Item3), fore As New System.Drawing.SolidBrush(b.Item4)
                            For i As Integer = Math.Max(b.Item1, first) To Math.Min(b.Item1 + b.Item2, Math.Min(last, strText.Length)) - 1
                                If (i >= selS AndAlso i < selE) OrElse strText(i) = ControlChars.Lf Then Continue For
                                Dim p As System.Drawing.Point = GetPositionFromCharIndex(i)
                                Dim p2 As System.Drawing.Point = GetPositionFromCharIndex(i + 1)
                                Dim w As Single = If(p2.Y = p.Y AndAlso p2.X > p.X, p2.X - p.X, g.MeasureString(strText(i), Font, System.Drawing.PointF.Empty, sf).Width)
                                g.FillRectangle(back, p.X, p.Y, w, Font.Height)
                                g.DrawString(strText(i), Font, fore, p.X, p.Y, sf)
                            Next
                        End Using
                    Next
                End Using
            End Sub
        End Class
    End Class

End Namespace

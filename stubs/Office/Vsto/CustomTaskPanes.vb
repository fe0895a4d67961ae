' Stand-in for the VSTO runtime (Microsoft.Office.Tools), which can't be had here: the add-in's task
' panes, each shown with its title in the task-pane area of a stand-in Word window, and its (empty)
' smart-tag collection.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools

    Public NotInheritable Class CustomTaskPaneCollection
        Implements IEnumerable(Of CustomTaskPane), IDisposable

        Private ReadOnly m_panes As New List(Of CustomTaskPane)

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Puts control, under title, in the task-pane area of window (a Word window). The pane stays hidden
        ''' until Visible is set.
        ''' </summary>
        Public Function Add(control As UserControl, title As String, window As Object) As CustomTaskPane
            Dim pane As New CustomTaskPane(control, title, DirectCast(window, Global.Microsoft.Office.Interop.Word.Window))
            m_panes.Add(pane)
            Return pane
        End Function

        ''' <summary>
        ''' Takes the pane out of its window and disposes it with its control.
        ''' </summary>
        Public Function Remove(pane As CustomTaskPane) As Boolean
            If Not m_panes.Remove(pane) Then Return False
            pane.Dispose()
            Return True
        End Function

        ' Panes are shown as they are added, so the bracket has nothing to hold back.
        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each pane In m_panes
                pane.Dispose()
            Next
            m_panes.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CustomTaskPane) Implements IEnumerable(Of CustomTaskPane).GetEnumerator
            Return m_panes.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' One pane: a frame (title bar with a close button, the control below) docked at the right of the Word
    ''' window's task-pane area, which is as wide as its visible panes.
    ''' </summary>
    Public NotInheritable Class CustomTaskPane
        Implements IDisposable

        Private ReadOnly m_frame As New Panel With {.Dock = DockStyle.Right, .Visible = False}
        Private ReadOnly m_area As Panel
        Private m_visible As Boolean = False

        Public Event VisibleChanged As EventHandler

        Public ReadOnly Property Control As UserControl
        Public ReadOnly Property Window As Object
        Public Property DockPosition As MsoCTPDockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
        Public Property DockPositionRestrict As MsoCTPDockPositionRestrict

        Friend Sub New(control As UserControl, title As String, window As Global.Microsoft.Office.Interop.Word.Window)
            Me.Control = control
            Me.Window = window
            m_area = window.TaskPaneHost

            Dim bar As New Panel With {.Dock = DockStyle.Top, .Height = 24}
            Dim cmdClose As New Button With {.Text = "×", .Dock = DockStyle.Right, .Width = 24, .FlatStyle = FlatStyle.Flat}
            AddHandler cmdClose.Click, Sub() Visible = False
            bar.Controls.Add(New Label With {.Text = title, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft})
            bar.Controls.Add(cmdClose)

            control.Dock = DockStyle.Fill
            m_frame.Controls.Add(control)
            m_frame.Controls.Add(bar)
            m_frame.Width = control.Width
            m_frame.Tag = Me
            m_area.Controls.Add(m_frame)
        End Sub

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                If value = m_visible Then Return
                m_visible = value
                m_frame.Visible = value
                FitArea()
                RaiseEvent VisibleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_frame.Width
            End Get
            Set(value As Integer)
                m_frame.Width = value
                FitArea()
            End Set
        End Property

        Private Sub FitArea()
            Dim shown = m_area.Controls.Cast(Of Global.System.Windows.Forms.Control)().Select(Function(c) TryCast(c.Tag, CustomTaskPane)).Where(Function(p) p IsNot Nothing AndAlso p.Visible).ToList()
            m_area.Width = shown.Sum(Function(p) p.Width)
            m_area.Visible = shown.Count > 0
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The frame is gone already when its window was closed first.
            If m_frame.IsDisposed Then Return
            m_area.Controls.Remove(m_frame)
            m_frame.Dispose()
            FitArea()
        End Sub
    End Class

    ''' <summary>
    ''' The add-in's smart tags: it declares none, so there is nothing to hold or release.
    ''' </summary>
    Public NotInheritable Class SmartTagCollection
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

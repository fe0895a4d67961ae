''' <summary>
''' Runs steps from a timer while the code under test waits in a modal dialog: a step gets the modal
''' form on top and returns True once it acted on it. Clicks are posted, so a click that opens another
''' modal dialog does not hold the timer. When the steps run out or time is up, any modal form left is closed.
''' </summary>
Friend Class Driver
    Implements IDisposable
    Private ReadOnly m_timer As New Timer With {.Interval = 100}
    Private ReadOnly m_steps As New Queue(Of Func(Of Form, Boolean))
    Private ReadOnly m_deadline As Date = Now.AddSeconds(30)
    Public ReadOnly Log As New List(Of String)

    Public Sub New(ParamArray steps As Func(Of Form, Boolean)())
        For Each s In steps
            m_steps.Enqueue(s)
        Next
        AddHandler m_timer.Tick, AddressOf Tick
        m_timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If top Is Nothing Then Return
        If m_steps.Count = 0 OrElse Now > m_deadline Then
            Log.Add("left open: " & top.Text)
            top.Close()
        ElseIf m_steps.Peek()(top) Then
            m_steps.Dequeue()
        End If
    End Sub

    Public ReadOnly Property Done As Boolean
        Get
            Return m_steps.Count = 0
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class

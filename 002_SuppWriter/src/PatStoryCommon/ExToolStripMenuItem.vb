' A menu item that carries an arbitrary caller-supplied value and ties its children's visibility
' to its own enabled state. Disabling it hides every child, yet it still reports a submenu while
' disabled.
Namespace PatStoryCommon
	Public Class ExToolStripMenuItem
		Inherits System.Windows.Forms.ToolStripMenuItem

		Private m_objVal As Object

		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal strText As String)
			MyBase.New(strText)
		End Sub

		Public Property Value() As Object
			Get
				Return (m_objVal)
			End Get
			Set(value As Object)
				m_objVal = value
			End Set
		End Property

		Public Overrides Property Enabled() As Boolean
			Get
				Return (MyBase.Enabled)
			End Get
			Set(value As Boolean)
				MyBase.Enabled = value
				For Each item As ToolStripItem In Me.DropDownItems.OfType(Of ToolStripItem)()
					item.Available = value
				Next
			End Set
		End Property

		Public Overrides ReadOnly Property HasDropDownItems() As Boolean
			Get
				If Me.Enabled Then
					Return (MyBase.HasDropDownItems)
				Else
					' While disabled, the children were made unavailable by Enabled, so this
					' reports any child as present.
					Return (Me.DropDownItems.Count > 0)
				End If
			End Get
		End Property

	End Class
End Namespace

' Holds a display text and value pair for combo box entries; ToString returns the text, so a combo
' box with no display member set shows it.
Imports System

''' <summary>コンボボックスに投入するための項目を保持する
''' </summary>
Public Class ComboBoxItem
   Public Property Value As String
   Public Property Text As String

   ''' <summary>コンストラクタ
   ''' </summary>
   ''' <param name="strText">表示名</param>
   ''' <param name="strValue">値</param>
   Public Sub New(ByVal strText As String, ByVal strValue As String)
      Me.Text = strText
      Me.Value = strValue
   End Sub

   ''' <summary>表示名を返す
   ''' </summary>
   Public Overrides Function ToString() As String
      Return Me.Text
   End Function

End Class

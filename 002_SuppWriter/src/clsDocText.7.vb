Partial Public Class clsDocText
  Inherits System.Windows.Forms.Form

End Class

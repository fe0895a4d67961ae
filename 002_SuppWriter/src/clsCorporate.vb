''' <summary>
''' Declares one Boolean constant, IS_CORPORATE, fixed at False at compile time.
''' </summary>
Public Class clsCorporate
    Public Const IS_CORPORATE As Boolean = False
End Class

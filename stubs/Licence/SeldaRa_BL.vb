' Stand-in for the maker's licence library SeldaRa_BL (not available here). It can't check a
' product key, so it always refuses, whatever it is given.
Public NotInheritable Class SeldaRa_BL
    Public Enum STATUS
        OK
        InvalidKey
    End Enum

    Private Sub New()
    End Sub

    Public Shared Function AuthPara(strProductID As String, strProductKey As String, strOption As String) As STATUS
        Return STATUS.InvalidKey
    End Function
End Class

' Stand-in for the few members of Microsoft Office's shared library (office.dll,
' Microsoft.Office.Core) that the add-in uses: the task pane dock enums and CustomXMLParts.
Namespace Microsoft.Office.Core

    Public Enum MsoCTPDockPosition
        msoCTPDockPositionRight = 2
    End Enum

    Public Enum MsoCTPDockPositionRestrict
        msoCTPDockPositionRestrictNoHorizontal = 2
    End Enum

    ''' <summary>The custom XML parts of a document; a plain-text document holds none.</summary>
    Public Class CustomXMLParts
        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property
    End Class

End Namespace

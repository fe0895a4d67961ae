' Stand-in for the maker's licence library DRALARAAddin_BL (not available here): the answer that
' SeldaRa.exe writes back for the add-in, exchanged as a plain XML file.
Imports System.Xml

Namespace DRALARAAddin_BL
    Public Class UserInfo
        Public Property Available As Boolean = False
        Public Property ProductID As String = ""
        ''' <summary>"" (no expiry) or a date.</summary>
        Public Property Limit As String = ""

        Public Sub New()
        End Sub

        ''' <summary>Reads the answer file that SaveXml wrote (the add-in's side).</summary>
        Public Sub New(strResultPath As String)
            Dim doc As New XmlDocument
            doc.Load(strResultPath)
            Dim root As XmlElement = doc.DocumentElement
            Available = Boolean.Parse(root.GetAttribute("Available"))
            ProductID = root.GetAttribute("ProductID")
            Limit = root.GetAttribute("Limit")
        End Sub

        Public Sub SaveXml(strResultPath As String)
            Dim doc As New XmlDocument
            Dim root As XmlElement = doc.CreateElement("UserInfo")
            root.SetAttribute("Available", Available.ToString())
            root.SetAttribute("ProductID", ProductID)
            root.SetAttribute("Limit", Limit)
            doc.AppendChild(root)
            doc.Save(strResultPath)
        End Sub
    End Class
End Namespace

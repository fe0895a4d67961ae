' Stand-in for the maker's licence library DRALARAAddin_BL (not available here): the request that
' the add-in hands to SeldaRa.exe, exchanged as a plain XML file.
Imports System.Xml

Namespace DRALARAAddin_BL
    Public Class ParaInfo
        Public Enum REQ_TYPE
            Status
            Regist
        End Enum
        Public Enum LANG_TYPE
            JP
            EN
            CN
        End Enum

        Public Property ReqType As REQ_TYPE = REQ_TYPE.Status
        Public Property Language As LANG_TYPE = LANG_TYPE.JP
        Public Property Series As String = ""
        Public Property OwnerHandle As IntPtr = IntPtr.Zero
        Public Property ResultPath As String = ""

        Public Sub New()
        End Sub

        ''' <summary>Reads a request written by SaveXml (SeldaRa's side).</summary>
        Public Sub New(strPath As String)
            Dim doc As New XmlDocument
            doc.Load(strPath)
            Dim root As XmlElement = doc.DocumentElement
            ReqType = CType([Enum].Parse(GetType(REQ_TYPE), root.GetAttribute("ReqType")), REQ_TYPE)
            Language = CType([Enum].Parse(GetType(LANG_TYPE), root.GetAttribute("Language")), LANG_TYPE)
            Series = root.GetAttribute("Series")
            OwnerHandle = New IntPtr(CLng(root.GetAttribute("OwnerHandle")))
            ResultPath = root.GetAttribute("ResultPath")
        End Sub

        Public Sub SaveXml(strPath As String)
            Dim doc As New XmlDocument
            Dim root As XmlElement = doc.CreateElement("ParaInfo")
            root.SetAttribute("ReqType", ReqType.ToString())
            root.SetAttribute("Language", Language.ToString())
            root.SetAttribute("Series", Series)
            root.SetAttribute("OwnerHandle", OwnerHandle.ToInt64().ToString())
            root.SetAttribute("ResultPath", ResultPath)
            doc.AppendChild(root)
            doc.Save(strPath)
        End Sub
    End Class
End Namespace

Imports Microsoft.Win32

''' <summary>
''' SeldaRa.exe's start. The add-in runs it with the path of a ParaInfo file, waits for it, and
''' reads the UserInfo written to ParaInfo.ResultPath when the exit code is 0.
''' </summary>
Module modMain
    Private Const REG_KEY_BASE As String = "Software\SeldaRa\"

    ''' <summary>The table of DRALARAAddInProduct.tmp that dlgInputProductInfo lists (the series).</summary>
    Friend m_strSeries As String = ""
    ''' <summary>The HKCU subkey of the series, where dlgInputProductInfo stores Product_ID and Product_Key.</summary>
    Friend m_strRegKey As String = ""

    Public Function Main(ByVal args() As String) As Integer
        Dim objPara As New DRALARAAddin_BL.ParaInfo(args(0))
        m_strSeries = objPara.Series
        m_strRegKey = REG_KEY_BASE & objPara.Series

        Dim strProductID As String = ""
        Dim strPKey As String = ""
        GetRegProductKey(strProductID, strPKey)

        If objPara.ReqType = DRALARAAddin_BL.ParaInfo.REQ_TYPE.Regist Then
            Application.EnableVisualStyles()
            Using dlg As New dlgInputProductInfo(strProductID, strPKey, objPara.Language)
                dlg.ShowDialog(GetOwner(objPara.OwnerHandle))
            End Using
            GetRegProductKey(strProductID, strPKey)
        End If

        Dim objUser As New DRALARAAddin_BL.UserInfo
        objUser.ProductID = strProductID
        objUser.Available = (SeldaRa_BL.AuthPara(strProductID, strPKey, "") = SeldaRa_BL.STATUS.OK)
        objUser.SaveXml(objPara.ResultPath)
        Return 0
    End Function

    Private Sub GetRegProductKey(ByRef strProductID As String, ByRef strPKey As String)
        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(m_strRegKey)
            If regKey IsNot Nothing Then
                strProductID = CStr(regKey.GetValue("Product_ID", ""))
                strPKey = CStr(regKey.GetValue("Product_Key", ""))
            End If
        End Using
    End Sub

    ''' <summary>The caller's window, when it belongs to this process; a window of another process can't own the dialog here.</summary>
    Private Function GetOwner(hWnd As IntPtr) As IWin32Window
        Return Control.FromHandle(hWnd)
    End Function
End Module

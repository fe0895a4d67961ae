''' <summary>
''' Word のウィンドウのハンドル。ダイアログのオーナー（clsPatStoryW_BL.WordWindow）に使う。
''' </summary>
Public Class WordHanleUtility

    ''' <summary>Word ウィンドウのハンドル</summary>
    Public Shared Function GetHandleByWordWindow(ByVal oWin As Microsoft.Office.Interop.Word.Window) As IntPtr
        Return oWin.Handle
    End Function

    ''' <summary>Word ウィンドウを前面に出してアクティブにする</summary>
    Public Shared Sub ActiveWordWindow(ByVal oWin As Microsoft.Office.Interop.Word.Window)
        Dim ctl As Control = Control.FromHandle(GetHandleByWordWindow(oWin))
        If ctl IsNot Nothing Then
            Dim frm As Form = ctl.FindForm()
            If frm IsNot Nothing AndAlso frm.Visible Then frm.Activate()
        End If
    End Sub

End Class

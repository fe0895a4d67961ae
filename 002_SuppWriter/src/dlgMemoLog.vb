''' <summary>
''' Writes the memo text to the log at debug level, confirms with an information message, and closes
''' the form. The Finally block closes it even when writing fails.
''' </summary>
Public Class dlgMemoLog

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            clsLog.WriteLog("dlgMemoLog.cmdOK_Click", clsLog.ERR_LEVEL.DBG, txtMemo.Text)

            clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.INF, "完了", "メモをログに書き込みました。")

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgMemoLog.cmdOK_Click", ex)
        Finally
            Me.Close()

        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

End Class

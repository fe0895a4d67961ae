''' <summary>
''' Dialog for editing a list of keywords of a named type, one per line, which returns them as an
''' array when OK is accepted. The constructor substitutes the type name into the caption and label,
''' then fills the text box from the supplied words. cmdOK_Click closes the dialog only if
''' CheckWords accepts the text, and CheckWords is the only place m_astrWords is set, so Words stays
''' Nothing after Cancel or a rejected entry. The context-menu handlers forward to the text box's
''' clipboard and selection commands.
''' </summary>
Public Class dlgEditSynonymEtcWords

    Private m_strTypeName As String
    Private m_astrWords() As String


    Public Sub New(ByVal strTypeName As String, Optional ByVal lstWord As IEnumerable(Of String) = Nothing)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        m_strTypeName = strTypeName
        ' The caption and label text set in the designer are each passed with the type name to
        ' clsUtil.GetStringFormat.
        Me.Text = clsUtil.GetStringFormat(Me.Text, m_strTypeName)
        Me.lblWords.Text = clsUtil.GetStringFormat(Me.lblWords.Text, m_strTypeName)
        Dim strJoin As String = ""
        If lstWord IsNot Nothing Then
            ' Joining with CRLF puts each word on its own line; a Nothing list leaves the box
            ' empty.
            strJoin = Join(lstWord.ToArray, vbCrLf)
        End If
        Me.txtWords.Clear()
        Me.txtWords.AppendText(strJoin)
    End Sub


    ''' <summary>
    ''' Returns Nothing until CheckWords has accepted the input, so read it only after a
    ''' DialogResult of OK.
    ''' </summary>
    Public ReadOnly Property Words() As String()
        Get
            Words = m_astrWords
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Try
            ' When CheckWords rejects the input, the dialog stays open so the user can correct the
            ' words.
            If (Me.CheckWords()) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmdOK_Click", ex)

        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmdCancel_Click", ex)

        End Try
    End Sub

    Private Sub cmn_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmn.Opening
        Try
            ' Cut and Copy are enabled only while text is selected; Paste and Select All keep
            ' their designer state.
            Dim fEnable As Boolean = (txtWords.SelectionLength > 0)
            cmiCut.Enabled = fEnable
            cmiCopy.Enabled = fEnable

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmn_Opening", ex)

        End Try
    End Sub

    Private Sub cmiCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiCopy.Click
        Try
            txtWords.Copy()

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmiCopy_Click", ex)

        End Try
    End Sub

    Private Sub cmiCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiCut.Click
        Try
            txtWords.Cut()

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmiCut_Click", ex)

        End Try
    End Sub

    Private Sub cmiPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiPaste.Click
        Try
            txtWords.Paste()

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmiPaste_Click", ex)

        End Try
    End Sub

    Private Sub cmiSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiSelectAll.Click
        Try
            txtWords.SelectAll()
            txtWords.Focus()

        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.cmiSelectAll_Click", ex)

        End Try
    End Sub

    Private Sub txtWords_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtWords.MouseDown
        Try
            ' A right-click with no selection sends a left-button press at the current mouse
            ' position through clsSendInput.DoMouse.
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso txtWords.SelectionLength = 0 Then
                'コマンド側で右クリックすると走る
                Call SuppWriter.clsSendInput.DoMouse(SuppWriter.clsSendInput.MOUSEEVENTF.LEFTDOWN, System.Windows.Forms.Control.MousePosition)
            End If
        Catch ex As Exception
            SuppWriter.clsPatStory_Msg.ShowErr(Me, "dlgEditSynonymEtcWords.txtWords_MouseDown", ex)

        End Try
    End Sub

    Private Function CheckWords() As Boolean
        Dim strWords As String = clsUtil.TrimMultiLine(Me.txtWords.Text)
        '複数の空白を1つの改行にする
        strWords = System.Text.RegularExpressions.Regex.Replace("" & strWords, "\s+", vbLf)
        Dim astrWords = Split(strWords, vbLf)
        ' A single word such as "cat" gives a length of 1, so it is rejected with a warning naming
        ' the type.
        If astrWords.Length < 2 Then
            clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.WAR, "確認", "少なくとも2つ以上の{0}キーワードを入力してください。", m_strTypeName)
            Return (False)
        End If
        m_astrWords = astrWords
        Return (True)
    End Function

End Class

''' <summary>
''' Shows a custom message box whose buttons, icon and size follow the message type, and can be
''' skipped once the user has ticked the checkbox to suppress it. ShowMsg first checks the user
''' setting stored under the message key, then formats the text, calls SetInit to lay out the form,
''' and shows it modally. A button click writes the checkbox state back under the same key and saves
''' the user settings, so the choice carries over to later calls.
''' </summary>
Public Class dlgExMsgBox
    Private m_strKey As String
    Private m_msgType As clsPatStory_Msg.MSG_TYPE
    Private m_strMsg As String

    Public Function ShowMsg(ByVal wOwner As IWin32Window, ByVal strKey As String, ByVal msgType As clsPatStory_Msg.MSG_TYPE, ByVal strTitle As String, ByVal strMsg As String, ByVal ParamArray args() As String) As System.Windows.Forms.DialogResult

        Me.Font = SystemFonts.MessageBoxFont

        m_strKey = strKey
        m_msgType = msgType
        ' When the setting saved under this key reads as true, the dialog is never displayed. The
        ' positive answer is returned instead: Yes for the yes/no types and OK for every other
        ' type.
        If clsUtil.ConvStrToBln(CStr(m_htParaUser(strKey))) = True Then
            Select Case msgType
                Case clsPatStory_Msg.MSG_TYPE.QUERY_YN, clsPatStory_Msg.MSG_TYPE.QUERY_YNC
                    Return Windows.Forms.DialogResult.Yes
                Case Else
                    Return Windows.Forms.DialogResult.OK
            End Select
        End If

        Me.Text = strTitle

        m_strMsg = clsUtil.GetStringFormat(strMsg, args)

        SetInit()

        ' A closed or hidden owner form is dropped. The dialog then opens without an owner and
        ' appears in the taskbar, so the user can still find it.
        Dim wOwner2 As IWin32Window = wOwner
        If TypeOf (wOwner) Is Form Then
            Dim f As Form = CType(wOwner, Form)
            If clsUtil.IsFormClosed(f) OrElse f.Visible = False Then
                wOwner2 = Nothing
            End If
        End If

        If wOwner2 Is Nothing Then
            Me.ShowInTaskbar = True
        End If
        Return Me.ShowDialog(wOwner2)

    End Function

    Private Sub dlgExMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' SetInit enables only the buttons the message type uses, so only those buttons are
            ' shown.
            cmdButton1.Visible = cmdButton1.Enabled
            cmdButton2.Visible = cmdButton2.Enabled
            cmdButton3.Visible = cmdButton3.Enabled

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgExMsgBox.dlgExMsgBox_Load", ex)
        End Try

    End Sub

    Private Sub cmdButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdButton3.Click, cmdButton2.Click, cmdButton1.Click
        Try

            ' The Tag holds the DialogResult that SetButtonPara assigned to this button.
            Me.DialogResult = CType(CType(sender, Button).Tag, Windows.Forms.DialogResult)
            ' Stores the checkbox state under this message's key and saves the settings. If it is
            ' ticked, later ShowMsg calls with the same key return without showing the dialog.
            m_htParaUser(m_strKey) = clsUtil.ConvBlnToStr(chkRejectMsg.Checked)
            clsUtil.SaveAppUserPara(m_htParaUser)

            Me.Close()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgExMsgBox.cmdButton_Click", ex)
        End Try
    End Sub

    Private Sub SetInit()
        Dim dbl As Integer
        Dim lngPrevWidth, lngPrevHeight As Integer

        lngPrevWidth = Me.Width
        lngPrevHeight = Me.Height

        lblMsg.Text = m_strMsg
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Select Case m_msgType
            Case clsPatStory_Msg.MSG_TYPE.ERR
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.OK)
                pic.Image = Bitmap.FromHicon(SystemIcons.Error.Handle)
            Case clsPatStory_Msg.MSG_TYPE.INF
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.OK)
                pic.Image = Bitmap.FromHicon(SystemIcons.Information.Handle)
            Case clsPatStory_Msg.MSG_TYPE.WAR
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.OK)
                pic.Image = Bitmap.FromHicon(SystemIcons.Exclamation.Handle)
            Case clsPatStory_Msg.MSG_TYPE.QUERY
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.OK)
                SetButtonPara(cmdButton2, Windows.Forms.DialogResult.Cancel)
                pic.Image = Bitmap.FromHicon(SystemIcons.Question.Handle)
            Case clsPatStory_Msg.MSG_TYPE.QUERY_YN
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.Yes)
                SetButtonPara(cmdButton2, Windows.Forms.DialogResult.No)
                pic.Image = Bitmap.FromHicon(SystemIcons.Question.Handle)
            Case clsPatStory_Msg.MSG_TYPE.QUERY_YNC
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.Yes)
                SetButtonPara(cmdButton2, Windows.Forms.DialogResult.No)
                SetButtonPara(cmdButton3, Windows.Forms.DialogResult.Cancel)
                pic.Image = Bitmap.FromHicon(SystemIcons.Question.Handle)
            Case clsPatStory_Msg.MSG_TYPE.WQUERY
                SetButtonPara(cmdButton1, Windows.Forms.DialogResult.OK)
                SetButtonPara(cmdButton2, Windows.Forms.DialogResult.Cancel)
                pic.Image = Bitmap.FromHicon(SystemIcons.Exclamation.Handle)
        End Select

        ' An unused third button moves buttons 1 and 2 one slot right and narrows the form by one
        ' slot gap. For example, with buttons at X=100, 200 and 300, button 1 moves to 200 and
        ' button 2 to 300, and the width drops by 100.
        If cmdButton3.Enabled = False Then
            cmdButton1.Location = New Point(cmdButton2.Location.X, cmdButton2.Location.Y)
            cmdButton2.Location = New Point(cmdButton3.Location.X, cmdButton3.Location.Y)
            Me.Width = Me.Width - (cmdButton2.Location.X - cmdButton1.Location.X)
        End If
        If cmdButton2.Enabled = False Then
            ' The width is reduced before button 1 moves, so the gap is still measured between the
            ' two slots. Continuing the example, the width drops another 100 and button 1 ends at
            ' X=300.
            Me.Width = Me.Width - (cmdButton2.Location.X - cmdButton1.Location.X)

            cmdButton1.Location = New Point(cmdButton2.Location.X, cmdButton2.Location.Y)
        End If

        Dim sizeText As SizeF
        Using canvas = New Bitmap(lblMsg.Width, 1000),
                        g = Graphics.FromImage(canvas)
            ' Measures the wrapped text at the label's width, allowing a height of up to 1000. The
            ' form then changes height by the difference from the label. For example, a label 120
            ' high with text measuring 45.3 gives 120 - 46 = 74, so the form shrinks by 74. Text
            ' taller than the label makes the result negative, and the form grows instead.
            sizeText = g.MeasureString(m_strMsg, lblMsg.Font, New SizeF(lblMsg.Width, 1000))
            dbl = CType(lblMsg.Height - Math.Ceiling(sizeText.Height), Integer)

            Me.Height = Me.Height - dbl
        End Using

    End Sub

    Private Sub SetButtonPara(ByVal cmd As Button, ByVal res As DialogResult)

        With cmd
            ' Cancel becomes the form's CancelButton, so Esc triggers it. OK and any other
            ' unlisted result become the AcceptButton, so Enter triggers it. Yes and No are bound
            ' to neither key.
            .Tag = res
            .Enabled = True
            Select Case res
                Case Windows.Forms.DialogResult.Cancel
                    .Text = "キャンセル"
                    Me.CancelButton = cmd
                Case Windows.Forms.DialogResult.Yes
                    .Text = "はい"
                Case Windows.Forms.DialogResult.No
                    .Text = "いいえ"
                Case Else
                    .Text = "OK"
                    Me.AcceptButton = cmd
            End Select
        End With

    End Sub
End Class

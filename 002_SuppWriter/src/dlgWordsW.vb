' A modal dialog collects a list of words, typed one per line or separated by full-width spaces,
' and returns them through Words after OK. The caller passes a title, optional prefill text that a
' paste button can load, and an optional example shown in the prompt. A context menu gives cut,
' copy, paste and select-all on the text box. Words stays Nothing until OK succeeds, so callers
' should check DialogResult first. A separate ContextMenuStrip subclass closes itself on Escape,
' Left or Right.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class dlgWordsW
    Private m_strWords As String
    ''' <summary>
    ''' Filled only by cmdOK_Click; Nothing after Cancel or closing the window.
    ''' </summary>
    Private m_astrWords() As String
    Public Sub New(ByVal strTitle As String, Optional ByVal strWords As String = "", Optional ByVal strExample As String = "")
        InitializeComponent()
        ' Mono's text box shows its own menu unless this is cleared, so cmn would never open.
        txtWords.ContextMenu = Nothing

        Dim strMessage As String
        If strExample = "" Then
            strMessage = strTitle
        Else
            strMessage = strTitle & "　（例：" & strExample & "など）"
        End If
        m_strWords = strWords

        Me.Text = clsUtil.GetStringFormat(Me.Text, strTitle)
        lblWords.Text = clsUtil.GetStringFormat(lblWords.Text, strMessage)
        ' With no prefill text there is nothing to paste, so the button is hidden.
        cmdPasteUnMatchWords.Visible = (strWords <> "")
    End Sub

    Public ReadOnly Property Words() As String()
        Get
            Return (m_astrWords)
        End Get
    End Property

    Private Sub cmdPasteUnMatchWords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPasteUnMatchWords.Click
        Try
            ' Replaces the whole box content rather than inserting at the caret.
            txtWords.Text = m_strWords
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmdPasteUnMatchWords_Click", ex)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim strReturns As String
            ' VB Trim strips only half-width spaces; full-width ones are turned into separators
            ' below.
            strReturns = Trim(txtWords.Text)
            strReturns = clsUtil.ConvCrLfToLf(strReturns)
            strReturns = clsUtil.ConvWideChar(strReturns)
            strReturns = Replace(strReturns, "　", vbLf)
            strReturns = Regex.Replace("" & strReturns, "\n+", vbLf)
            strReturns = Regex.Replace("" & strReturns, "^\n+", "")
            strReturns = Regex.Replace("" & strReturns, "\n+$", "")
            ' VB Split on an empty string yields one empty element, so blank input returns {""},
            ' not an empty array.
            m_astrWords = Split(strReturns, vbLf)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmdOK_Click", ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmdCancel_Click", ex)
        End Try
    End Sub

    Private Sub cmn_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmn.Opening
        Try
            ' Paste and Select All stay as they are; only Cut and Copy need a selection.
            Dim fEna As Boolean = txtWords.SelectionLength > 0
            cmiCut.Enabled = fEna
            cmiCopy.Enabled = fEna
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmn_Opening", ex)
        End Try
    End Sub

    Private Sub cmiCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCopy.Click
        Try
            txtWords.Copy()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmiCopy_Click", ex)
        End Try
    End Sub

    Private Sub cmiCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCut.Click
        Try
            txtWords.Cut()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmiCut_Click", ex)
        End Try
    End Sub

    Private Sub cmiPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiPaste.Click
        Try
            txtWords.Paste()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmiPaste_Click", ex)
        End Try
    End Sub

    Private Sub cmiSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiSelectAll.Click
        Try
            txtWords.SelectAll()
            txtWords.Focus()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.cmiSelectAll_Click", ex)
        End Try
    End Sub

    Private Sub txtWords_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtWords.MouseDown
        Try
            ' Runs only for a right click with no selection; a selection is left intact so Cut and
            ' Copy can act on it.
            If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso txtWords.SelectionLength = 0 Then
                clsSendInput.DoMouse(clsSendInput.MOUSEEVENTF.LEFTDOWN, MousePosition)
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgWordsW.txtWords_MouseDown", ex)
        End Try
    End Sub

End Class

Public Class DocContextMenuStrip
    Inherits ContextMenuStrip

    ''' <summary>
    ''' Returning True marks the key as handled, so the base strip never sees Escape, or Left/Right
    ''' while shown.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return (True)

        ElseIf Me.Visible AndAlso (keyData = Keys.Left OrElse keyData = Keys.Right) Then
            Me.Close()
            Return (True)

        Else
            Return (MyBase.ProcessDialogKey(keyData))

        End If
    End Function

End Class

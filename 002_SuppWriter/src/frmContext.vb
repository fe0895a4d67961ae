' Shows a popup menu of candidate words and reports the user's choice through TargetWordSelected,
' carrying a PasteTargetWordInfo. Showing the form turns InterceptKeys.AllHook off and opens the
' menu with its first item selected. Closing the menu turns the flag back on and closes the form.
' Space moves the selection. Delete or Back return the typed keyword part. Any other character
' returns the keyword part with that character attached. CancelSelect returns an empty word unless
' closing has already begun.
Imports System.ComponentModel

Public Class frmContext

    Public Class TargetWordSelectedEventArgs
        Inherits EventArgs
        Public ReadOnly Property SelectedWordInfo As PasteTargetWordInfo
            Get
                Return m_inf
            End Get
        End Property

        Private m_inf As PasteTargetWordInfo

        Public Sub New(ByVal inf As PasteTargetWordInfo)
            m_inf = inf
        End Sub
    End Class

    Public Class PasteTargetWordInfo

        ''' <summary>
        ''' Nothing gives the zero character, meaning no extra typed character goes with the word.
        ''' </summary>
        Public Property AdditionalChar As Char = Nothing

        Public Sub New(ByVal strWord As String, ByVal intKeyLength As Integer)
            m_strWord = strWord
            m_intKeyLength = intKeyLength
        End Sub

        Public ReadOnly Property SelectedWord As String
            Get
                Return m_strWord
            End Get
        End Property

        Public ReadOnly Property KeyLength As Integer
            Get
                Return m_intKeyLength
            End Get
        End Property

        Private m_strWord As String
        Private m_intKeyLength As Integer
    End Class

    Public Event TargetWordSelected(ByVal sender As Object, ByVal e As TargetWordSelectedEventArgs)

    Private Sub cmn_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles cmn.Closed
        InterceptKeys.AllHook = True
        CloseForm()
    End Sub

    ''' <summary>
    ''' Set by CloseForm so that CancelSelect raises no further event once closing has started.
    ''' </summary>
    Private m_blnClosing As Boolean = False

    ''' <summary>
    ''' Each pair gives a menu item's text and the number kept as KeyLength. The info object is
    ''' stored in the item's Tag so cmi_Click can return it.
    ''' </summary>
    Public Sub New(ByVal strKeyWordPart As String, ByVal lstWord As List(Of KeyValuePair(Of String, Integer)))
        InitializeComponent()

        m_strKeyWordPart = strKeyWordPart

        Dim cmi As ToolStripMenuItem
        Dim tgt As PasteTargetWordInfo
        For Each kvp In lstWord
            Dim strWord As String = kvp.Key
            Dim intPos As Integer = kvp.Value
            tgt = New PasteTargetWordInfo(strWord, intPos)

            cmi = New ToolStripMenuItem(strWord)
            cmi.Tag = tgt
            cmn.Items.Add(cmi)

            AddHandler cmi.Click, AddressOf cmi_Click
        Next
    End Sub

    Private m_keyPrev As Keys = Keys.None
    Private m_strKeyWordPart As String

    Private Sub frmContext_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        InterceptKeys.AllHook = False

        txtDmy.Focus()
        cmn.Show(Me, 0, 0)
        cmn.[Select]()
        cmn.Items(0).[Select]()
    End Sub

    Private Sub cmn_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles cmn.KeyPress
        Dim c As Char = e.KeyChar

        If CStr(c) = " " Then
            'Space : 選択項目移動
            Dim selItem As ToolStripMenuItem = Nothing

            ' Starts at item 0 and moves to the item after the selected one. The loop stops one
            ' short of the end, so with the last item selected, or none, the selection wraps to
            ' item 0. For example, with three items, item 1 goes to 2 and item 2 goes to 0. An
            ' empty menu leaves selItem Nothing.
            If 0 < cmn.Items.Count Then
                selItem = CType(cmn.Items(0), ToolStripMenuItem)
            End If

            For intIdx As Integer = 0 To cmn.Items.Count - 2
                Dim tsmi As ToolStripMenuItem = CType(cmn.Items(intIdx), ToolStripMenuItem)
                If tsmi.Selected Then
                    selItem = CType(cmn.Items(intIdx + 1), ToolStripMenuItem)
                    Exit For
                End If
            Next
            If selItem IsNot Nothing Then
                selItem.[Select]()
            End If
            Return
        End If

        'キーワード入力だからとりあえずカーソル移動なし
        Dim tgt As New PasteTargetWordInfo(m_strKeyWordPart, m_strKeyWordPart.Length)
        ' Returns the whole keyword typed so far, with its length as KeyLength, plus the pressed
        ' character.
        tgt.AdditionalChar = e.KeyChar
        RaiseEvent TargetWordSelected(Me, New TargetWordSelectedEventArgs(tgt))

        cmn.Close()
    End Sub

    Private Sub cmi_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim tsmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim strWord As String = tsmi.Text
        Dim tgt As PasteTargetWordInfo = CType(tsmi.Tag, PasteTargetWordInfo)

        RaiseEvent TargetWordSelected(Me, New TargetWordSelectedEventArgs(tgt))
    End Sub

    Private Sub cmn_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles cmn.PreviewKeyDown
        Dim key As Keys = e.KeyData

        ' A key equal to the previous one is skipped and the memory cleared, so only every other
        ' event in a run of identical keys reaches the Select.
        If key = m_keyPrev Then
            'キーリピート：無視(M)
            m_keyPrev = Keys.None
            Return
        End If

        Select Case key
            Case Keys.Delete, Keys.Back
                Dim tgt As New PasteTargetWordInfo(m_strKeyWordPart, m_strKeyWordPart.Length)
                RaiseEvent TargetWordSelected(Me, New TargetWordSelectedEventArgs(tgt))
                cmn.Close()
        End Select
        m_keyPrev = key
    End Sub

    Public Sub CancelSelect()
        If m_blnClosing Then
            Return
        End If

        ' Reports an empty word with KeyLength 0.
        Dim tgt As New PasteTargetWordInfo("", 0)
        RaiseEvent TargetWordSelected(Me, New TargetWordSelectedEventArgs(tgt))

        CloseForm()
    End Sub

    Private Sub CloseForm()
        m_blnClosing = True
        txtDmy.ImeMode = Windows.Forms.ImeMode.[On]
        txtDmy.Focus()

        ' Close is posted through BeginInvoke so it runs after the current menu or key handler has
        ' returned.
        BeginInvoke(New Action(AddressOf Me.Close))
    End Sub
End Class

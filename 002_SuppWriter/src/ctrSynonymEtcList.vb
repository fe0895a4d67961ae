' A user control that shows check-word groups in a grid and lets the user add, edit, delete,
' filter and switch groups on or off. SetCheckWords takes a list, builds a working copy without
' deleted groups and fills the grid from it. Every edit updates the grid row, the working copy and
' a list of pending changes that holds one entry per GroupID. UpdateBaseList writes the pending
' changes back into the list it was given and rebuilds the working state. SetCheckWords must run
' before UpdateBaseList, because the merge reads that list.
Imports System.Text.RegularExpressions

Public Class ctrSynonymEtcList
    Private Const TITLE_FMT As String = "【{0}の登録内容】"

    'チェックワードリスト（登録・修正中）
    Private m_lstChkWordsBase As List(Of SynonymEtcCheckWords)

    'チェックワードリスト
    Private m_lstChkWords_Grid As New List(Of SynonymEtcCheckWords)

    'チェックワードリスト
    Private m_lstChkWords_Mod As New List(Of SynonymEtcCheckWords)
    ''' <summary>
    ''' Stays True while code fills or changes grid rows, so CellValueChanged ignores those changes.
    ''' It only turns False after the first SetGrid.
    ''' </summary>
    Private m_blnGridSetting As Boolean = True
    ''' <summary>
    ''' Number handed to the next new user group. ResetEditing sets it to one past the highest
    ''' GroupNo among groups that are not system defaults, or to 0 when there are none.
    ''' </summary>
    Private m_intNextGrpIdx As Integer = 0
    Private m_strTypeName As String = ""
    ''' <summary>
    ''' Set when a Use checkbox changes. Switching Use on a row records no pending change, so
    ''' Modified needs this flag as well.
    ''' </summary>
    Private m_blnUseChanged As Boolean = False

    Public Property KeyWordType As SynonymEtcChecker.KEYWORD_TYPE = SynonymEtcChecker.KEYWORD_TYPE.Synonym

    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        SetInit()
    End Sub

    Public Property TypeName As String
        Get
            Return m_strTypeName
        End Get
        Set(value As String)
            m_strTypeName = value
            lblTitle.Text = clsUtil.GetStringFormat(TITLE_FMT, m_strTypeName)
        End Set
    End Property

    ''' <summary>
    ''' True after any Use toggle or while any add, edit or delete is still pending since the last
    ''' load or UpdateBaseList.
    ''' </summary>
    Public ReadOnly Property Modified As Boolean
        Get
            If Not m_blnUseChanged AndAlso m_lstChkWords_Mod.Count <= 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The list is kept by reference, so UpdateBaseList later edits the caller's list in place.
    ''' </summary>
    Public Sub SetCheckWords(ByVal lstChkWords As List(Of SynonymEtcCheckWords))
        m_lstChkWordsBase = lstChkWords
        ResetEditing()
        ClearSearchText()
        SetGrid()
    End Sub

    Private Sub ResetEditing()
        m_lstChkWords_Grid.Clear()
        m_lstChkWords_Mod.Clear()
        m_blnUseChanged = False

        ' Deleted groups stay in the base list but never reach the grid.
        m_lstChkWords_Grid.AddRange(m_lstChkWordsBase.FindAll(Function(x) Not x.Deleted))

        ' Example: user groups with GroupNo 0 and 3 give a next index of 4.
        Dim grpIndexes = From c In m_lstChkWordsBase Where Not c.SystemDefault Select c.GroupNo
        If grpIndexes.Count = 0 Then
            m_intNextGrpIdx = 0
            Exit Sub
        End If

        m_intNextGrpIdx = grpIndexes.Max + 1
    End Sub

    ''' <summary>
    ''' Each pending entry replaces the base entry that has the same GroupID and SystemDefault. An
    ''' entry with no match is simply added. A deleted user group is dropped. A deleted system
    ''' default is kept, marked as deleted.
    ''' </summary>
    Public Sub UpdateBaseList()
        Dim lstTmp As New List(Of SynonymEtcCheckWords)
        Dim lstDel As New List(Of SynonymEtcCheckWords)
        For Each x In m_lstChkWords_Mod
            Dim mdlTmp = x
            Dim y = m_lstChkWordsBase.Find(Function(z) z.GroupID = mdlTmp.GroupID AndAlso z.SystemDefault = mdlTmp.SystemDefault)

            If y Is Nothing Then
                lstTmp.Add(mdlTmp)
                Continue For
            End If

            lstDel.Add(y)

            If mdlTmp.SystemDefault OrElse Not mdlTmp.Deleted Then
                lstTmp.Add(mdlTmp)
            End If
        Next

        ' Removals wait until the loop ends, so the Find calls inside the loop always search the
        ' unchanged base list.
        For Each d In lstDel
            m_lstChkWordsBase.Remove(d)
        Next

        m_lstChkWordsBase.AddRange(lstTmp)

        ResetEditing()
        m_blnUseChanged = False
    End Sub

    ''' <summary>
    ''' Both buttons refill the grid; the clear button empties the filter text first.
    ''' </summary>
    Private Sub cmdSearch_Click(sender As System.Object, e As System.EventArgs) Handles cmdClearSearch.Click, cmdSearch.Click
        If sender.Equals(cmdClearSearch) Then
            ClearSearchText()
        End If
        SetGrid()
    End Sub

    Private Sub dgvKeyWordList_CellDoubleClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvKeyWordList.CellDoubleClick
        ' RowIndex -1 is the header row.
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        EditWords()
    End Sub

    Private Sub dgvKeyWordList_CellMouseDown(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvKeyWordList.CellMouseDown
        If e.RowIndex < 0 Then
            Exit Sub
        End If

        ' A right-click selects the row under the pointer, so the context menu's edit and delete
        ' act on that row.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            dgvKeyWordList.ClearSelection()
            dgvKeyWordList.Rows(e.RowIndex).Selected = True
        End If
    End Sub

    Private Sub dgvKeyWordList_CellValueChanged(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvKeyWordList.CellValueChanged
        If m_blnGridSetting Then
            Exit Sub
        End If

        ' Only the Use checkbox column is written back. Its new value goes straight onto the group
        ' object held in the keyword cell.
        If e.ColumnIndex <> COL_USE.Index Then
            Exit Sub
        End If

        Dim blnUse = CType(dgvKeyWordList(e.ColumnIndex, e.RowIndex).Value(), Boolean)

        Dim wdsTarget = CType(dgvKeyWordList(COL_KEYWORDS.Index, e.RowIndex).Value(), SynonymEtcCheckWords)
        wdsTarget.Use = blnUse
        m_blnUseChanged = True
    End Sub

    ''' <summary>
    ''' Commits a checkbox click at once, so CellValueChanged fires on the click rather than when
    ''' the cell loses focus.
    ''' </summary>
    Private Sub dgvKeyWordList_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvKeyWordList.CurrentCellDirtyStateChanged
        If Not dgvKeyWordList.IsCurrentCellDirty Then
            Exit Sub
        End If

        Dim objColumn = dgvKeyWordList.Columns(dgvKeyWordList.CurrentCell.ColumnIndex)
        If Not TypeOf (objColumn) Is DataGridViewCheckBoxColumn Then
            Exit Sub
        End If

        dgvKeyWordList.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub SetInit()
        clsPatStory_Common_BL.SetGridElementSizeByDpi(dgvKeyWordList)
    End Sub

    Private Sub SetGrid()
        m_blnGridSetting = True

        dgvKeyWordList.Rows.Clear()
        ' Finally makes sure the guard flag is cleared even when adding a row throws.
        Try
            For Each mdlTmp In GetFilteredCheckWordsList()
                dgvKeyWordList.Rows.Add(mdlTmp.Use, mdlTmp)
            Next
        Finally
            m_blnGridSetting = False
        End Try
    End Sub

    Private Sub ClearSearchText()
        txtSearch.Text = ""
    End Sub

    ''' <summary>
    ''' Returns an ID for the current counter and then moves the counter on. Example: with the
    ''' counter at 4, it returns CreateUserGroupID(4) and leaves 5.
    ''' </summary>
    Private Function CreateGroupID() As String
        Dim blnSynonym As Boolean = (KeyWordType = SynonymEtcChecker.KEYWORD_TYPE.Synonym)
        ' Each group added before the next save takes a number of its own.
        m_intNextGrpIdx += 1
        Return SynonymEtcChecker.CreateUserGroupID(m_intNextGrpIdx - 1)
    End Function

    Private Function GetFilteredCheckWordsList() As List(Of SynonymEtcCheckWords)
        Dim strSearch = clsUtil.TrimMultiLine(txtSearch.Text)
        ' With no filter, the method returns a copy of the whole working list.
        If strSearch = "" Then
            Dim lstTmp As New List(Of SynonymEtcCheckWords)
            lstTmp.AddRange(m_lstChkWords_Grid)

            Return lstTmp
        End If

        ' Any run of whitespace, line breaks included, becomes a single separator. Example: "a  b"
        ' then a new line and "c" gives the keywords a, b and c. Which groups match is decided by
        ' IncludeKeyWords.
        strSearch = Regex.Replace("" & strSearch, "\s+", vbLf)
        Dim aryKeyWords = Split(strSearch, vbLf)

        Return m_lstChkWords_Grid.FindAll(Function(x) x.IncludeKeyWords(aryKeyWords))
    End Function

    Private Sub cmdDel_Click(sender As System.Object, e As System.EventArgs) Handles cmdDel.Click, cmiDel.Click
        DeleteRow()
    End Sub

    Private Sub DeleteRow()
        Dim RowColl = dgvKeyWordList.SelectedRows
        If RowColl.Count = 0 Then
            Exit Sub
        End If

        Dim intIdx = RowColl(0).Index
        If intIdx < 0 Then
            Exit Sub
        End If

        Dim wdsTarget = CType(dgvKeyWordList(COL_KEYWORDS.Index, intIdx).Value(), SynonymEtcCheckWords)
        With wdsTarget
            AddModWordsData(New SynonymEtcCheckWords(.GroupID, .SystemDefault, .Use, Nothing), intIdx)
        End With
    End Sub

    ''' <summary>
    ''' A row index below 0 means a new group. Otherwise the index names the grid row to replace or
    ''' remove.
    ''' </summary>
    Private Sub AddModWordsData(ByVal wdsNew As SynonymEtcCheckWords, Optional ByVal intGridRowIdx As Integer = -1)
        Dim blnDel = wdsNew.Deleted
        Dim strGrpID = wdsNew.GroupID

        ' The guard covers the grid edits, so writing the Use cell here does not set
        ' m_blnUseChanged.
        m_blnGridSetting = True

        If intGridRowIdx < 0 Then
            If Not blnDel Then
                Dim intAddedIdx = dgvKeyWordList.Rows.Add(wdsNew.Use, wdsNew)
                dgvKeyWordList.Rows(intAddedIdx).Selected = True
                dgvKeyWordList.FirstDisplayedScrollingRowIndex = intAddedIdx
            End If
        Else
            If blnDel Then
                dgvKeyWordList.Rows.RemoveAt(intGridRowIdx)
            Else
                dgvKeyWordList(COL_KEYWORDS.Index, intGridRowIdx).Value = wdsNew
                dgvKeyWordList(COL_USE.Index, intGridRowIdx).Value = wdsNew.Use
            End If
        End If

        m_blnGridSetting = False

        ' The working list is matched by GroupID alone, while UpdateBaseList also compares
        ' SystemDefault.
        Dim index = m_lstChkWords_Grid.FindIndex(Function(x) x.GroupID = strGrpID)
        If index < 0 Then
            If Not blnDel Then
                m_lstChkWords_Grid.Add(wdsNew)
            End If
        Else
            If blnDel Then
                m_lstChkWords_Grid.RemoveAt(index)
            Else
                m_lstChkWords_Grid(index) = wdsNew
            End If
        End If

        ' Older pending entries for the same group are dropped, so only the latest change per
        ' GroupID is merged.
        Dim lstTmp = m_lstChkWords_Mod.FindAll(Function(x) x.GroupID = strGrpID)
        For Each w In lstTmp
            m_lstChkWords_Mod.Remove(w)
        Next

        m_lstChkWords_Mod.Add(wdsNew)
    End Sub

    Private Sub cmdEdit_Click(sender As System.Object, e As System.EventArgs) Handles cmdEdit.Click, cmdAdd.Click, cmiEdit.Click
        EditWords(sender.Equals(cmdAdd))
    End Sub

    ''' <summary>
    ''' When blnAdd is False, the selected row is edited and its words are copied so the dialog does
    ''' not change the original list.
    ''' </summary>
    Private Sub EditWords(Optional ByVal blnAdd As Boolean = False)
        Dim lstWords As List(Of String) = Nothing
        Dim mdlTmp As SynonymEtcCheckWords = Nothing
        Dim intGridRowIdx = -1

        If Not blnAdd Then
            Dim RowColl = dgvKeyWordList.SelectedRows
            If RowColl.Count = 0 Then
                Exit Sub
            End If

            intGridRowIdx = RowColl(0).Index
            If intGridRowIdx < 0 Then
                Exit Sub
            End If

            mdlTmp = CType(dgvKeyWordList(COL_KEYWORDS.Index, intGridRowIdx).Value(), SynonymEtcCheckWords)

            lstWords = New List(Of String)
            lstWords.AddRange(mdlTmp.KeyWords)
        End If

        Using dropDown As New dlgEditSynonymEtcWords(TypeName, lstWords)
            If dropDown.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            Dim aryWords = dropDown.Words

            ' A new group is a user group that starts switched on. An edited group keeps its ID,
            ' default flag and Use value.
            Dim blnSystemDefault As Boolean = False
            Dim blnUse = True

            Dim strGroupID As String
            If mdlTmp Is Nothing Then
                strGroupID = CreateGroupID()
            Else
                With mdlTmp
                    strGroupID = .GroupID
                    blnSystemDefault = .SystemDefault
                    blnUse = .Use
                End With
            End If

            Dim wdsNew As New SynonymEtcCheckWords(strGroupID, blnSystemDefault, blnUse, aryWords)

            ' If the words are unchanged, no pending change is recorded.
            If wdsNew.IsSameKeyWords(mdlTmp) Then
                Exit Sub
            End If

            AddModWordsData(wdsNew, intGridRowIdx)
        End Using
    End Sub

    ''' <summary>
    ''' The context menu does not open when no row is selected.
    ''' </summary>
    Private Sub cmn_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmn.Opening
        Dim RowColl = dgvKeyWordList.SelectedRows
        If RowColl.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub
End Class

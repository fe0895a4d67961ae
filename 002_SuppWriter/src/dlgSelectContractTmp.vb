''' <summary>
''' Shows the template documents of one group in a grid and lets the user save a copy of one as a
''' .docx file. The constructor runs SetInit, which loads the group name and document rows from a
''' ContractDocTemp instance. Selecting rows enables the use button. The button or a double-click
''' goes to SaveSelectedDocFile, which asks for a path, saves the file, remembers the folder in the
''' user parameters and closes with OK. Callers read SavedDocFile only after an OK result.
''' m_blnLoaded stops selection events from acting while rows are still being filled.
''' </summary>
Public Class dlgSelectContractTmp

#Region " 定数 "

    ''' <summary>
    ''' A single filter entry, so FilterIndex 1 in SaveSelectedDocFile selects it.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_SAVE_DOCX As String = "Word文書ファイル(*.docx)|*.docx"

    '区分名が未設定の場合の表示名
    Private Const NAME_UNKNOWN As String = "（不明）"

    'ひな型リスト取得エラー時のメッセージ
    Private Const TMP_LIST_ERR_MSG As String = "ひな型リストが取得できません。"

#End Region

#Region " 変数 "

    'ひな型管理情報
    Private m_tmp As ContractDocTemp

    '選択された文書保存ファイル名（フルパス）
    Private m_strSavedDocFile As String

    'ロード完了フラグ
    Private m_blnLoaded As Boolean

#End Region

    ''' <summary>
    ''' SetInit must run after InitializeComponent because it fills the grid and label created
    ''' there.
    ''' </summary>
    Public Sub New(ByVal strGrpID As String)

        'この呼び出しはデザイナーで必要です。
        InitializeComponent()

        '初期設定
        Call SetInit(strGrpID)
    End Sub

    ''' <summary>
    ''' 選択された文書保存ファイル名を返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SavedDocFile As String
        Get
            ' Stays Nothing unless a save succeeded, so check for DialogResult OK before reading
            ' it.
            Return m_strSavedDocFile
        End Get
    End Property

    ''' <summary>
    ''' [選択したひな型を使用]ボタン クリック
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub cmdOpenTempDoc_Click(sender As Object, e As EventArgs) Handles cmdOpenTempDoc.Click
        Try
            Dim dgvSelectedRowCol As DataGridViewSelectedRowCollection = dgvDocList.SelectedRows
            ' Only the first selected row is used; with no selection nothing happens, though the
            ' button is then disabled anyway.
            If dgvSelectedRowCol.Count > 0 Then
                Dim dgvrRow As DataGridViewRow = dgvSelectedRowCol(0)
                Call SaveSelectedDocFile(dgvrRow.Index)
            End If
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectContractTmp.cmdOpenTempDoc_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' [閉じる]ボタン クリック
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectContractTmp.cmdClose_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 文書一覧ダブルクリック
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub dgvDocList_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvDocList.CellMouseDoubleClick
        Try
            ' A double-click on the header gives RowIndex -1, which SaveSelectedDocFile ignores.
            Call SaveSelectedDocFile(e.RowIndex)
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectContractTmp.dgvDocList_CellMouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' グリッド マウスダウン
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub dgvDocList_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvDocList.CellMouseDown
        Try
            '背景クリック時は、処理を抜ける
            If e.RowIndex < 0 Then
                Return
            End If

            ' マウスボタンの判定
            If e.Button = MouseButtons.Right Then
                '右クリックの場合、選択された行をクリア後、マウス位置の行のみ選択する
                dgvDocList.ClearSelection()
                ' Makes a right-click act on the row under the pointer rather than an earlier
                ' selection.
                dgvDocList.Rows(e.RowIndex).Selected = True
            End If
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectContractTmp.dgvDocList_CellMouseDown", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 行選択／解除時に実行
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub dgvDocList_SelectionChanged(sender As Object, e As EventArgs) Handles dgvDocList.SelectionChanged
        'ロード時は実行しない
        If m_blnLoaded = False Then
            ' Rows.Add in SetInit raises this event, so it is skipped until loading ends;
            ' SetInit's Finally sets the final button state.
            Return
        End If

        Call SetSaveBtnEnabled()

    End Sub

    ''' <summary>
    ''' 初期設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetInit(ByVal strGrpID As String)

        ' Cancel is the default, so any close other than a successful save reports cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Call clsPatStory_Common_BL.SetGridElementSizeByDpi(dgvDocList)

        Try
            dgvDocList.Rows.Clear()

            m_tmp = New ContractDocTemp
            ' Returning here leaves the grid empty and m_blnLoaded False; Finally still disables
            ' the button and the Shown handler reports the error.
            If m_tmp.Ready = False Then
                Return
            End If
            Dim strGrpName As String = m_tmp.GetGroupName(strGrpID)
            ' Concatenating with "" turns Nothing into "", so both a missing and an empty name
            ' show NAME_UNKNOWN.
            If ("" & strGrpName) = "" Then
                strGrpName = NAME_UNKNOWN
            End If
            lblGroup.Text = strGrpName

            Dim lstDoc As List(Of ContractDocTemp.TempDocInfo) = m_tmp.GetGroupTempDocList(strGrpID)
            If lstDoc IsNot Nothing Then
                For Each tmp As ContractDocTemp.TempDocInfo In lstDoc
                    Dim strDocID As String = tmp.DocID
                    Dim strDocName As String = tmp.DocName
                    ' Values are placed by position, so the first two columns must be the ID and
                    ' name columns that SaveSelectedDocFile reads back.
                    dgvDocList.Rows.Add(strDocID, strDocName)
                Next
            End If

            'ロード完了
            m_blnLoaded = True
        Finally
            ' Runs on the early Return and on exceptions; there is no Catch, so errors from
            ' loading reach whoever constructs the dialog.
            Call SetSaveBtnEnabled()
        End Try
    End Sub

    ''' <summary>
    ''' 選択された文書保存処理
    ''' </summary>
    ''' <param name="intRow">選択されたグリッドの行</param>
    ''' <remarks></remarks>
    Private Sub SaveSelectedDocFile(ByVal intRow As Integer)
        If intRow < 0 Then
            Return
        End If

        Dim strDocID As String = CStr(dgvDocList.Item(Me.COL_DOC_ID.Index, intRow).Value)
        Dim strDocName As String = CStr(dgvDocList.Item(Me.COL_DOC_NAME.Index, intRow).Value)

        Dim strFileName As String = Nothing
        Using dlgSave As New SaveFileDialog
            dlgSave.Filter = FILE_DIALOG_FILTER_SAVE_DOCX
            dlgSave.FilterIndex = 1
            ' A missing key gives Nothing, which becomes ""; an empty or deleted folder falls back
            ' to the user's Personal folder.
            Dim strInitDir As String = CStr("" & m_htParaUser("LATEST_SAVE_TMP_PATH"))
            If strInitDir = "" OrElse System.IO.Directory.Exists(strInitDir) = False Then
                strInitDir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If
            dlgSave.InitialDirectory = strInitDir
            ' Suggests the document name as the file name, e.g. a name "NDA" gives "NDA.docx".
            dlgSave.FileName = strDocName & ".docx"

            ' Any result other than Cancel is taken as a chosen path.
            If dlgSave.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                Return
            Else
                strFileName = dlgSave.FileName
            End If
        End Using

        ' On failure a warning shows ErrorMessage and the dialog stays open with DialogResult
        ' still Cancel, so the user can try again.
        If m_tmp.SaveDocFile(strDocID, strFileName) = False Then
            clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.WAR, "中断", m_tmp.ErrorMessage)
            Return
        Else
            m_strSavedDocFile = strFileName
            ' Stores only the folder, e.g. C:\Work\a.docx gives C:\Work, so the next save dialog
            ' opens there.
            m_htParaUser("LATEST_SAVE_TMP_PATH") = System.IO.Path.GetDirectoryName(m_strSavedDocFile)
            '入力内容を保存
            Call clsUtil.SaveAppUserPara(m_htParaUser)
            ' DialogResult is set before Close so the caller sees OK.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' 行選択の有無に応じて[選択したひな型を使用]ボタンの使用を切り替える
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSaveBtnEnabled()

        'リストの状態を調査
        Dim blnIsSelected As Boolean = (dgvDocList.SelectedRows.Count > 0)

        'ボタン活性設定
        cmdOpenTempDoc.Enabled = blnIsSelected

    End Sub

    Private Sub dlgSelectContractTmp_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' An empty grid covers a failed load, a Nothing list and a group without documents.
        If dgvDocList.Rows.Count = 0 Then
            clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.ERR, "エラー", TMP_LIST_ERR_MSG)
        End If
    End Sub
End Class

' Shows a dialog that lists quantity units found in a reference text, leaves out units the caller
' passes in, and lets the user tick units to add and edit their text. The constructor fills the
' grid through SetForm and sets NoData when nothing was found. Clicking OK runs CheckdgvUnits,
' which trims every unit cell and unticks blank ones. The dialog closes with OK only if at least
' one row stays ticked. The caller then reads Units, which is built from the grid as it stands at
' that moment.
Option Explicit On

Public Class dlgSelectUnitsW

    Private Const TIP_ALL_CHECK As String = "すべての抽出単位を追加対象として選択します。"
    Private Const TIP_ALL_UNCHECK As String = "追加対象とした抽出単位の選択を解除します。"
    Private Const TIP_DOUBLE_CLICK_EDIT As String = "ダブルクリックで内容を編集できます。"

    ''' <summary>データなしフラグ</summary>
    Private m_blnNoData As Boolean = False

    ''' <summary>
    ''' 編集対象となったデータがあるか？
    ''' </summary>
    Public ReadOnly Property NoData As Boolean
        Get
            ' This is set only by SetForm during construction, so it can be read before the dialog
            ' is shown.
            Return m_blnNoData
        End Get
    End Property

    ''' <summary>
    ''' 追加する数量単位を取得する（重複一掃）
    ''' </summary>
    Public ReadOnly Property Units As String()
        Get
            Dim strUnitTemp As String
            Dim aryUnits As New List(Of String)
            ' Rows are read in grid order, so the first row holding a given unit decides its place
            ' in the result.
            For Each drw As DataGridViewRow In dgvUnits.Rows
                If CBool(drw.Cells(COL_ADD.Index).Value) Then
                    ' Concatenating with "" turns a Nothing cell value into an empty string before
                    ' the comparison.
                    strUnitTemp = "" & drw.Cells(COL_UNIT.Index).Value
                    If strUnitTemp <> "" Then
                        ' Unit cells are editable, so two rows can end up with the same text; for
                        ' example, ticked rows "個", "本" and "個" give {"個", "本"}.
                        If Not aryUnits.Exists(Function(x As String) x = strUnitTemp) Then
                            aryUnits.Add(strUnitTemp)
                        End If
                    End If
                End If
            Next
            Return aryUnits.ToArray
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New(ByVal strRef As String, _
                   ByVal ParamArray astrUnits As String())
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        tip.SetToolTip(cmdAllCheck, TIP_ALL_CHECK)                      ' ヒントを設定
        tip.SetToolTip(cmdAllUnCheck, TIP_ALL_UNCHECK)                  ' ヒントを設定
        tip.SetToolTip(cmdOK, "入力内容を保存し、この画面を閉じます。")
        tip.SetToolTip(cmdCancel, "入力内容を破棄し、この画面を閉じます。")

        ' DPIに合わせてフォント、グリッドのサイズなどを再計算
        Call clsPatStory_Common_BL.SetGridElementSizeByDpi(dgvUnits)
        ' SetForm runs inside the constructor, so its no-data message box appears before the
        ' dialog itself is shown.
        Call SetForm(strRef, astrUnits)
    End Sub

    ''' <summary>
    ''' 　すべて選択ボタン押下処理
    ''' </summary>
    Private Sub cmdAllCheck_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles cmdAllCheck.Click
        Try
            Call SetAllCheck(True)
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectUnitsW.cmdAllCheck_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 　すべて解除ボタン押下処理
    ''' </summary>
    Private Sub cmdAllUnCheck_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles cmdAllUnCheck.Click
        Try
            Call SetAllCheck(False)
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectUnitsW.cmdAllUnCheck_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 　OKボタン押下
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If CheckdgvUnits() Then
                ' This is reached only when CheckdgvUnits finds at least one ticked row; otherwise
                ' the dialog stays open.
                Me.DialogResult = DialogResult.OK   ' OKを返して戻る
                Me.Close()
            End If
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectUnitsW.cmdOK_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 変更されたデータを保持する(CheckBoxは値の更新時即確定。それ以外はフォーカス移動時にコミット)
    ''' </summary>
    Private Sub dgvUnits_CurrentCellDirtyStateChanged(ByVal sender As System.Object, _
                                                          ByVal e As System.EventArgs) Handles dgvUnits.CurrentCellDirtyStateChanged
        Try
            ' A checkbox edit would otherwise stay uncommitted until the current cell changes, so
            ' the cell's Value would still hold the old state.
            If dgvUnits.IsCurrentCellDirty Then
                If TypeOf (dgvUnits.Columns(dgvUnits.CurrentCell.ColumnIndex)) Is DataGridViewCheckBoxColumn Then
                    dgvUnits.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            End If
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgSelectUnitsW.dgvUnits_CurrentCellDirtyStateChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 　フォーム設定
    ''' </summary>
    Private Sub SetForm(ByVal strRef As String, _
                        ByVal ParamArray astrUnits As String())
        Dim listUnit As List(Of clsPatStory_Common_BL.UnitTextInfo)
        Dim intIdx As Integer
        Dim strRefTemp As String = ""

        dgvUnits.Rows.Clear()

        ' 数量単位のデータ作成
        strRefTemp = strRef
        ' Every 【…】 segment, brackets included, is removed before units are extracted; for
        ' example, "5個【注】" becomes "5個".
        strRefTemp = System.Text.RegularExpressions.Regex.Replace("" & strRefTemp, _
                                  "【[^】]*】", "")
        ' Units the caller already has are filtered out, and the rest are sorted by unit text.
        listUnit = (From x In clsPatStory_Common_BL.GetUnitInDoc(strRefTemp) _
                   Where Not astrUnits.Contains(x.Unit) _
                   Order By x.Unit).ToList
        For intIdx = 0 To listUnit.Count - 1
            With listUnit(intIdx)
                ' Values go into the columns in grid order: the add flag starts unticked, then the
                ' unit, then the sample.
                dgvUnits.Rows.Add(False, .Unit, .Sample)
                With dgvUnits.Rows(dgvUnits.Rows.Count - 1)
                    .Cells(COL_UNIT.Index).ToolTipText = TIP_DOUBLE_CLICK_EDIT
                    .Cells(COL_SAMPLE.Index).ToolTipText = ""
                End With
            End With
        Next

        If dgvUnits.Rows.Count = 0 Then                 ' データなしの場合
            Call clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.INF, _
                                         "確認", _
                                         "{0}を抽出できませんでした。", _
                                         "数量単位")
            Me.m_blnNoData = True
        End If

    End Sub

    ''' <summary>
    ''' 　全チェック関連処理
    ''' </summary>
    ''' <param name="blnVal">設定するチェック状態</param>
    Private Sub SetAllCheck(ByVal blnVal As Boolean)
        Dim intIndex As Integer
        For intIndex = 0 To dgvUnits.Rows.Count - 1
            ' Only the add column is changed; unit text is left as it is.
            dgvUnits.Rows(intIndex).Cells(COL_ADD.Index).Value = blnVal
        Next
    End Sub

    ''' <summary>
    ''' 　入力チェックデータなし
    ''' </summary>
    ''' <returns>True:データあり</returns>
    Private Function CheckdgvUnits() As Boolean
        Dim blnHaveData As Boolean = False
        Dim strUnit As String

        For Each drw As DataGridViewRow In dgvUnits.Rows
            ' The trimmed text is written back, so Units later sees, for example, "本" rather than
            ' " 本 ".
            strUnit = Trim("" & drw.Cells(COL_UNIT.Index).Value)
            drw.Cells(COL_UNIT.Index).Value = strUnit
            ' A row whose unit is blank after trimming is unticked, so it cannot count toward
            ' blnHaveData.
            If strUnit = "" Then
                drw.Cells(COL_ADD.Index).Value = False
            End If
            ' OrElse keeps the flag True once a ticked row is found, but the loop still runs to
            ' the end so every row gets trimmed.
            blnHaveData = blnHaveData OrElse CBool(drw.Cells(COL_ADD.Index).Value)
        Next
        If Not blnHaveData Then
            ' The message names the add column by its current header text.
            Call clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.INF, _
                                         "入力エラー", _
                                         "「{0}」を選択してください。", _
                                         COL_ADD.HeaderText)
        End If

        Return blnHaveData
    End Function
End Class

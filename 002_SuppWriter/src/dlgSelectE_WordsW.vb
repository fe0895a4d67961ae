' Lists Latin-letter terms found in a document's text in a grid, each with an "add" checkbox and
' an editable word cell, and exposes the checked words. The constructor calls SetForm once, and
' SetForm builds the whole list: it strips angle-bracket tags and 【】 segments, masks excluded and
' multi-word runs with "＠", extracts what is left, drops known words, then sorts the rest. NoData
' becomes True when nothing was extracted. The OK handler validates through CheckdgvWords and
' closes with DialogResult.OK only if at least one row is checked; Words then reads the checked
' rows.
Imports System.Text.RegularExpressions

Public Class dlgSelectE_WordsW

#Region "メンバー定数"
    ''' <summary>[ボタン(全てチェック)]ツールチップ</summary>
    Private Const TIP_ALL_CHECK As String = "すべての抽出語句を追加対象として選択します。"
    ''' <summary>[ボタン(全てチェック解除)]ツールチップ</summary>
    Private Const TIP_ALL_UNCHECK As String = "追加対象とした抽出語句の選択を解除します。"
    ''' <summary>[ダブルクリックで編集]ツールチップ</summary>
    Private Const TIP_DOUBLE_CLICK_EDIT As String = "ダブルクリックで内容を編集できます。"
#End Region

#Region "メンバー変数"
    ''' <summary>該当データがあるかを保持</summary>
    ''' <remarks>True :データが見つからなかった場合、
    '''          False:データが見つかった場合、</remarks>
    Private m_blnNoData As Boolean = False
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="strRef">データ生成元の文字列(Word文書の内容)</param>
    ''' <param name="astrWords">抽出対象とする単語配列</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strRef As String, ByVal ParamArray astrWords() As String)
        'デザイナー上で作成されたコントロールの初期化 
        InitializeComponent()

        '----------------------------------------------------------------------------------------
        '   コントロールの初期設定を行います
        '     １）ToolTipの設定
        '     ２）DataGridViewのDPI比率によるフォントサイズの再設定
        '----------------------------------------------------------------------------------------
        '   １）ToolTipの設定
        Me.tip.SetToolTip(Me.cmdAllCheck, TIP_ALL_CHECK)
        Me.tip.SetToolTip(Me.cmdAllUnCheck, TIP_ALL_UNCHECK)
        Me.tip.SetToolTip(Me.cmdOK, "入力内容を保存し、この画面を閉じます。")
        Me.tip.SetToolTip(Me.cmdCancel, "入力内容を破棄し、この画面を閉じます。")

        '   ２）DataGridViewのDPI比率によるフォントサイズの再設定
        clsPatStory_Common_BL.SetGridElementSizeByDpi(Me.dgvWords)

        '----------------------------------------------------------------------------------------
        '   英字略語を抽出し、該当データを表示します
        '----------------------------------------------------------------------------------------
        Me.SetForm(strRef, astrWords)

    End Sub
#End Region

#Region "公開変数(Property)"
    ''' <summary>
    ''' 該当データが無かったかを参照するためのReadOnlyプロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NoData() As Boolean
        Get
            Return Me.m_blnNoData
        End Get
    End Property

    ''' <summary>
    ''' 追加チェックONの単語リストを返すReadOnlyプロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Words() As String()
        Get
            Dim strWord As String
            Dim listStrResult As New List(Of String)

            ' Walks the rows in grid order and keeps the checked, non-empty words once each. Edits
            ' can create duplicates: two checked rows both reading "ABC" plus a checked blank row
            ' yield just {"ABC"}.
            For r As Integer = 0 To Me.dgvWords.Rows.Count - 1
                With Me.dgvWords.Rows(r)
                    If CType(.Cells(COL_ADD.Index).Value, Boolean) Then
                        ' Prefixing "" turns a Nothing cell value into an empty string, so the
                        ' blank check below also covers cells that were never set.
                        strWord = "" & .Cells(COL_WORD.Index).Value

                        If strWord <> "" Then
                            If Not listStrResult.Exists(Function(x) x = strWord) Then
                                listStrResult.Add(strWord)
                            End If
                        End If
                    End If
                End With
            Next r

            Return listStrResult.ToArray
        End Get
    End Property
#End Region

#Region "イベント処理(self)"
    ''' <summary>
    ''' 全てを選択状態にします
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdAllCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllCheck.Click

        Try
            Me.SetAllCheck(True)

        Catch ex As Exception
            ShowErr(Me, "dlgSelectE_WordsW.cmdAllCheck_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 全てを非選択状態にします
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdAllUnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllUnCheck.Click

        Try
            Me.SetAllCheck(False)

        Catch ex As Exception
            ShowErr(Me, "dlgSelectE_WordsW.cmdAllUnCheck_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' [追加ボタン]押下時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            ' When no row is checked, CheckdgvWords shows its own message and returns False, so
            ' the dialog stays open.
            If Me.CheckdgvWords Then
                '追加対象が１件以上の場合、
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            ShowErr(Me, "dlgSelectE_WordsW.cmdOK_Click", ex)
        End Try

    End Sub

    Private Sub dgvWords_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvWords.CurrentCellDirtyStateChanged

        ' A checkbox change otherwise stays uncommitted until the cell loses focus, so committing
        ' at once keeps the cell value current for the check-all buttons, CheckdgvWords and Words.
        Try
            'CheckBoxセルのみを使用するので、こちらで処理を行う
            If Me.dgvWords.IsCurrentCellDirty AndAlso _
               TypeOf (Me.dgvWords.Columns(Me.dgvWords.CurrentCell.ColumnIndex)) Is DataGridViewCheckBoxColumn Then
                'コミットします。
                Me.dgvWords.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

        Catch ex As Exception
            ShowErr(Me, "dlgSelectE_WordsW.dgvWords_CurrentCellDirtyStateChanged", ex)
        End Try

    End Sub
#End Region

#Region "private method"
    ''' <summary>
    ''' 検索された英字単語を抽出し、表示する
    ''' </summary>
    ''' <param name="strRef">データ生成元の文字列(Word文書の内容)</param>
    ''' <param name="astrWords">抽出対象とする単語配列</param>
    ''' <remarks></remarks>
    Private Sub SetForm(ByVal strRef As String, ByVal ParamArray astrWords() As String)
        Dim c As New clsPatStory_Common_BL.ClaimWordsInfo(True)
        Dim dt As DataTable
        Dim li As New List(Of String)
        Dim liAnother As List(Of String)
        Dim strReplace As String
        Dim strWord As String
        Dim matches As MatchCollection
        Dim strPattern As String

        Me.dgvWords.Rows.Clear()

        strReplace = strRef
        ' Removes everything from "<" to the next ">", and then (next line) any 【…】 segment with
        ' its contents, so neither is searched for terms.
        strReplace = System.Text.RegularExpressions.Regex.Replace("" & strReplace, "<[^>]*>", "")
        strReplace = System.Text.RegularExpressions.Regex.Replace("" & strReplace, "【[^】]*】", "")

        li.Clear()
        '----------------------------------------------------------------------
        'クレームワーズマスタの英字略語を判定基準値ある場合、
        'その値と一致する文字でヒットする記載を削除する。
        '----------------------------------------------------------------------
        '検索対象値取得
        If astrWords.Length = 0 Then
            liAnother = New List(Of String)
            '保持ワーズマスタから取得
            dt = c.dtAccept(False)
            For r As Integer = 0 To dt.Rows.Count - 1
                liAnother.Add(CType(dt.Rows(r)!WORD, String))
            Next r
        Else
            liAnother = astrWords.ToList
        End If

        ' Only dtExcept rows whose USE converts to True contribute, and empty WORD values are
        ' skipped.
        For Each r As DataRow In (From x As DataRow In c.dtExcept.Rows Where ConvStrToBln(x!USE))
            With r
                strWord = "" & .Item("WORD")
                If strWord <> "" Then li.Add(strWord)
            End With
        Next
        '長さの降順でソート
        li = li.OrderByDescending(Function(s) s.Length).ToList()
        '単語削除
        For r As Integer = 0 To li.Count - 1
            strWord = li(r)
            ' The list was sorted longest first so a longer word is masked before a shorter word
            ' inside it. With "AB" and "ABCD" in the other order, "ABCD" would become "＠CD" and
            ' "CD" would still be extracted. "＠" matches no letter class, so it also splits the
            ' text around the masked word.
            strReplace = Replace(strReplace, strWord, "＠", 1, , CompareMethod.Binary)
        Next r
        '連続する複数語は対象外(HALO USER INTERFACEが該当)
        strReplace = System.Text.RegularExpressions.Regex.Replace("" & strReplace, "[A-Za-zＡ-Ｚａ-ｚ][A-Za-zＡ-Ｚａ-ｚ\-－ 　]{3,}[A-Za-zＡ-Ｚａ-ｚ\-－][A-Za-zＡ-Ｚａ-ｚ]", "＠")
        ' "・" lies in the Unicode Katakana block, so without this step the trailing katakana class
        ' of the extraction pattern would absorb it into a match.
        strReplace = System.Text.RegularExpressions.Regex.Replace("" & strReplace, "[・…]", "＠")

        li.Clear()
        ' Matches a letter-led run of letters, "/" and hyphens, followed by any katakana or CJK
        ' ideographs. For example "TCP/IP" and "CPU用" are each taken whole.
        strPattern = "([A-Za-zＡ-Ｚａ-ｚ][A-Za-zＡ-Ｚａ-ｚ/／\-－]*[A-Za-zＡ-Ｚａ-ｚ]*)+[\p{IsKatakana}\p{IsCJKUnifiedIdeographs}]*"

        '英字抽出
        matches = System.Text.RegularExpressions.Regex.Matches("" & strReplace, strPattern)
        For Each it As Match In matches
            strWord = Trim(it.Value)
            ' Trimmed matches of length 1 are dropped, as are repeats and words in liAnother.
            If strWord.Length > 1 AndAlso Not li.Exists(Function(x) x = strWord) AndAlso Not liAnother.Exists(Function(x) x = strWord) Then
                li.Add(strWord)
            End If

        Next

        ' Sorts the candidates with the default string comparer before display, so the grid order
        ' does not follow the order of appearance in the text.
        li = li.OrderBy(Function(s) s).ToList()
        '一覧へ表示
        For r As Integer = 0 To li.Count - 1
            strWord = li(r)
            With Me.dgvWords.Rows
                ' Each candidate starts unchecked, and the user chooses which ones to add.
                .Add(False, strWord)
                Me.dgvWords.Rows(Me.dgvWords.Rows.Count - 1).Cells(Me.COL_WORD.Index).ToolTipText = TIP_DOUBLE_CLICK_EDIT
            End With
        Next r

        '一件もデータ無しの場合、
        If Me.dgvWords.Rows.Count = 0 Then
            ' The dialog is still fully constructed here, and the caller can read NoData to learn
            ' that the list is empty.
            ShowMsg(Me, MSG_TYPE.INF, "確認", _
                    "{0}を抽出できませんでした。", "英字略語")
            Me.m_blnNoData = True
        End If

    End Sub

    ''' <summary>
    ''' 全て選択状態、全て未選択状態を変更します
    ''' </summary>
    ''' <param name="blnVal">[追加]チェックの設定値
    ''' True  →  全てにチェックを入れる
    ''' False →　全てのチェックをクリアする</param>
    ''' <remarks></remarks>
    Private Sub SetAllCheck(ByVal blnVal As Boolean)
        ' Sets the flag on every row, including rows whose word was edited to blank; CheckdgvWords
        ' later unchecks those.
        For r As Integer = 0 To Me.dgvWords.Rows.Count - 1
            With Me.dgvWords.Rows(r)
                .Cells(COL_ADD.Index).Value = blnVal
            End With
        Next r
    End Sub

    ''' <summary>
    ''' グリッドの内容をチェックします
    ''' </summary>
    ''' <returns>True      →　問題がない場合
    '''          False     →　問題がある場合</returns>
    ''' <remarks></remarks>
    Private Function CheckdgvWords() As Boolean
        Dim blnResult As Boolean = False
        Dim strWord As String

        For r As Integer = 0 To Me.dgvWords.Rows.Count - 1
            With Me.dgvWords.Rows(r)
                ' Writes the trimmed word back so that Words returns trimmed text. A row that is
                ' blank after trimming is unchecked, so it cannot satisfy the check below.
                strWord = Trim("" & .Cells(COL_WORD.Index).Value)
                .Cells(COL_WORD.Index).Value = strWord
                If strWord = "" Then .Cells(COL_ADD.Index).Value = False

                'ひとつでも追加対象があるかをチェック
                blnResult = blnResult OrElse CBool(.Cells(COL_ADD.Index).Value)
            End With
        Next r

        '追加対象が一件もない場合、
        If blnResult = False Then
            ' The message names the add column by its header text, so it follows any change to
            ' that header.
            ShowMsg(Me, MSG_TYPE.INF, "入力エラー", "「{0}」を選択してください。", Me.COL_ADD.HeaderText)
        End If

        Return blnResult
    End Function
#End Region

End Class

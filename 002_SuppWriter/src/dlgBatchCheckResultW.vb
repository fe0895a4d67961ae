' Shows the warnings collected in a DataCheck in a modeless grid beside a Word window, and lets
' the user jump to, highlight, print or export them to CSV. SetInit stores the window, section
' ranges and prepared warning ranges, and Load fills the grid through SetForm. Opening a row
' builds a SearchWarnTargets object from the row's hidden cells. That object colours every hit in
' the document and then steps through the hits in document order with the Prev and Next buttons.
' The original highlight of every coloured range is kept in m_dicOldHighlight, which every
' navigator shares, and it is handed back when the dialog closes. Printing runs through pdcWarn:
' the first PrintPage call of each run wraps the checked rows into WarnPrintData and counts the
' pages, and the later calls carry on from the shared row and page counters.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word
Imports Range = Microsoft.Office.Interop.Word.Range
Imports WdColorIndex = Microsoft.Office.Interop.Word.WdColorIndex
Imports WdCollapseDirection = Microsoft.Office.Interop.Word.WdCollapseDirection

Public Class dlgBatchCheckResultW
    ''' <summary>
    ''' Number of pages already emitted in the current print run. Zero marks the first PrintPage
    ''' call of a run, which triggers building m_wpd and counting pages. BeginPrint and EndPrint
    ''' reset it through SetWarnPrintInit.
    ''' </summary>
    Dim m_intWarnPrintPageCnt As Integer = 0
    ''' <summary>
    ''' Index of the next row of m_wpd.WarnPrintRowList to draw. It persists between PrintPage
    ''' calls, so each page resumes exactly where the previous page stopped.
    ''' </summary>
    Dim m_intWarnPrintIndex As Integer = 0
    ''' <summary>
    ''' Total page count, computed once on the first page of a run and printed as the denominator of
    ''' the page label.
    ''' </summary>
    Dim m_intWarnPrintMaxPage As Integer
    Dim m_wpd As WarnPrintData                  '印刷データ
    Dim m_dtc As clsPatStory_DocCommon.DataCheck
    Const TIP_ALL_CHECK As String = "すべての警告メッセージを出力対象として選択します。"
    Const TIP_ALL_UNCHECK As String = "出力対象とした警告メッセージの選択を解除します。"
    Const TIP_EXPORT_WARN_CSV As String = "警告メッセージ一覧の印刷・CSV出力を行います。"
    Const TIP_DOUBLE_CLICK_EDIT As String = "ダブルクリックで該当箇所を表示します。"
    Const TIP_CHECK_ORIGINAL As String = "読込文書をご確認ください。"
    ''' <summary>
    ''' {0} is filled with digits, for example "####WARN_RANGE_3####". A Para value of exactly this
    ''' shape makes SearchWarnTargets take its ranges from m_dicWarnRangeList instead of searching
    ''' the text.
    ''' </summary>
    Const WARN_RANGE_LIST_KEY_FMT As String = "####WARN_RANGE_{0}####"
    ''' <summary>
    ''' A Para value equal to this key switches navigation from text ranges to the document's
    ''' shapes.
    ''' </summary>
    Const WARN_SHAPE_KEY As String = "####WARN_SHAPE####"
    ''' <summary>
    ''' Inset of cell text from the cell border. MARGIN2 is twice this value; it is added to every
    ''' printed row height and subtracted from each column's wrap width, so wrapped text stays
    ''' inside both insets.
    ''' </summary>
    Const WARN_ROW_CELL_MARGIN As Integer = 2
    Const WARN_ROW_CELL_MARGIN2 As Integer = 4
    ''' <summary>
    ''' Word wildcard character range for half-width katakana. With byte matching on, any keyword
    ''' made only of such characters is replaced by this pattern, and GetKeyWordsRange turns
    ''' wildcards on for this exact string only.
    ''' </summary>
    Const HALF_KANA_PTN As String = "[･-ﾟ]"
    Const WARN_MSG_HIDDEN_WORD As String = "この文書内に隠し文字が含まれています。確認してください。"
    Const WARN_MSG_FIELD_WORD As String = "この文書内にフィールドが含まれています。確認してください。"
    Const WARN_MSG_COMMENT_WORD As String = "この文書内にコメントが含まれています。確認してください。"
    Const WARN_MSG_OUTLINE_SHAPES_WORD As String = "この文書内にイメージとして認識できない、または行内に配置されていない図形が含まれています。確認してください。"
    Const WARN_MSG_TEXT_TABLE As String = "この文書内にWord形式の表が含まれています。確認してください。"
    '図番号にキーワードが含まれているのに図形が存在しない場合の警告
    Const WARN_MSG_NO_IMAGE As String = "この番号の直下に図形等イメージが存在しません。"
    Const WARN_MSG_NO_IMAGE_NO As String = "この図形の直上に図表番号が記載されていません。"

    Dim m_dlgPrintPreview As New dlgPrintPreview_W      '印刷プレビュー
    ''' <summary>
    ''' Prepared ranges keyed by WARN_RANGE keys. The caller supplies them and this dialog only
    ''' reads them.
    ''' </summary>
    Dim m_dicWarnRangeList As New Dictionary(Of String, List(Of Range))
    Dim m_mdc As clsPatStoryW_BL.ModelessDlgIMECtrl
    ''' <summary>
    ''' Navigator for the most recently opened row. ShowWarnDoc replaces it each time, and while it
    ''' is Nothing the Prev and Next buttons do nothing.
    ''' </summary>
    Dim m_swt As SearchWarnTargets
    ''' <summary>
    ''' Maps a document or section ID to its range. When the caller passes Nothing, SetForm replaces
    ''' it with a single entry keyed by an empty string that holds the whole document content.
    ''' </summary>
    Dim m_dicSecRange As New Dictionary(Of String, Range)

    ''' <summary>
    ''' Normal shows the check column and the output buttons. Synonym and Antonym change the label
    ''' texts in SetForm and hide those columns and buttons in SetInit.
    ''' </summary>
    Public Enum CHECK_TYPE
        Normal
        Synonym     '表記ゆれ
        Antonym     '対義語
    End Enum

    ''' <summary>
    ''' Constructor for ordinary checks. SetInit's optional type parameter is left at its default,
    ''' so the dialog runs as Normal.
    ''' </summary>
    Sub New(ByVal oWin As Word.Window, _
            ByVal dicSecRange As Dictionary(Of String, Range), _
            ByVal dtc As clsPatStory_DocCommon.DataCheck, _
            ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)))
        InitializeComponent()
        SetInit(oWin, dicSecRange, dtc, dicWarnRangeList)
    End Sub

    Private m_typCheck As CHECK_TYPE = CHECK_TYPE.Normal
    ''' <summary>
    ''' Constructor for synonym and antonym results. No section map or prepared ranges are supplied,
    ''' so the section map falls back to the whole document when SetForm runs.
    ''' </summary>
    Sub New(ByVal oWin As Word.Window, _
            ByVal dtc As clsPatStory_DocCommon.DataCheck, _
            ByVal typChk As CHECK_TYPE)
        InitializeComponent()
        m_typCheck = typChk
        SetInit(oWin, Nothing, dtc, Nothing, typChk)
    End Sub

    Private m_oWin As Word.Window = Nothing
    Private m_wWin As clsPatStoryW_BL.WordWindow = Nothing
    Private m_doc As Microsoft.Office.Tools.Word.Document = Nothing
    Public ReadOnly Property WordWindow() As Word.Window
        Get
            Return m_oWin
        End Get
    End Property

    ''' <summary>
    ''' データとフィールドコードを設定する
    ''' </summary>
    ''' <param name="dicSecRange"></param>
    ''' <param name="dtc"></param>
    ''' <remarks></remarks>
    Public Sub SetForm( _
        ByVal dicSecRange As Dictionary(Of String, Range), _
        ByVal dtc As clsPatStory_DocCommon.DataCheck, _
        ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)))

        ' Rebuilds the grid from scratch; Load calls it with the values SetInit stored.
        m_dicSecRange = dicSecRange

        ' Without a section map, navigation searches the whole document under the empty-string
        ' key.
        If m_dicSecRange Is Nothing Then
            Dim doc As Word.Document = m_oWin.Document
            m_dicSecRange = New Dictionary(Of String, Range)
            m_dicSecRange.Add("", doc.Content)
        End If
        m_dtc = dtc
        m_dicWarnRangeList = dicWarnRangeList
        dgvMsg.Rows.Clear()
        Dim strSucMsg As String = "警告メッセージがあります。以下の内容を確認してください。"
        Dim strNoDataMsg As String = "警告メッセージはありません。"

        Select Case m_typCheck
            Case CHECK_TYPE.Synonym
                strSucMsg = "以下の表記ゆらぎが本文より検出されました。確認してください。"
                strNoDataMsg = "検出された表記ゆらぎはありません。"
            Case CHECK_TYPE.Antonym
                strSucMsg = "以下の対義語が本文より検出されました。"
                strNoDataMsg = "検出された対義語はありません。"
        End Select

        Dim strTipDoubleClick As String = TIP_DOUBLE_CLICK_EDIT

        ' Each warning becomes exactly one grid row, in WarnList order.
        For Each wd As clsPatStory_DocCommon.DataCheckWarn In m_dtc.WarnList
            ' DocID may hold several IDs separated by tabs. Each ID is turned into a display name,
            ' and the names are stacked on separate lines; for example "A<tab>B" gives two names
            ' joined by LF.
            Dim arySubject() As String = Split(wd.DocID, vbTab)
            Dim strDocName As String = ""
            For Each subject As String In arySubject
                If strDocName <> "" Then
                    strDocName &= vbLf
                End If
                strDocName &= clsPatStory_Common_BL.GetSimpleDocName(subject)
            Next
            ' The placeholder is shown only when every ID yields an empty display name.
            If strDocName = "" Then strDocName = "（全文）"

            'ワードチェックにパラメータを設定する
            Dim strWords As String = ""
            ' Exception words are joined with tabs here and split again on tabs by
            ' SearchWarnTargets, so the words themselves must not contain tabs.
            If wd.ExceptHilightWords IsNot Nothing Then
                strWords = Join(wd.ExceptHilightWords, vbTab)
            End If

            ' The values are placed by position, so their order must follow the grid's column
            ' order. Para is stored as an object, so GetOutputGridRowMsg can later test its type
            ' and ShowWarnDoc can use its text as the search keywords.
            Dim intRow As Integer = dgvMsg.Rows.Add(True, _
                        wd.DocID, _
                        wd.ItemID, _
                        strDocName, _
                            wd.ItemName, _
                            wd.Message, wd.Para, _
                            strWords)
            With dgvMsg.Rows(intRow)
                For Each oCell As DataGridViewCell In .Cells
                    oCell.ToolTipText = strTipDoubleClick
                Next
            End With
        Next
        pnlPrevNextRow.Visible = False
        ' With an empty list the grid is hidden and the check and export commands are disabled, so
        ' they cannot act on nothing.
        If dgvMsg.Rows.Count = 0 Then
            dgvMsg.Visible = False
            cmdAllCheck.Enabled = False
            cmdAllUnCheck.Enabled = False
            lblMsg.Text = strNoDataMsg
            cmiExportWarnCSV.Enabled = False
        Else
            dgvMsg.Visible = True
            cmdAllCheck.Enabled = True
            cmdAllUnCheck.Enabled = True
            lblMsg.Text = strSucMsg
            cmiExportWarnCSV.Enabled = True
        End If
        ' Syncs the row buttons with the current selection; their panel stays hidden until a row
        ' is opened.
        SetPrevNextBtnEnabled()
    End Sub

    ''対象となる範囲の中で、キーワードにマッチするものを返す
    ''半角カナに限り、ワイルドカード検索
    Public Shared Function GetKeyWordsRange(rngTarget As Range, _
         ByVal lstKeyWord As IEnumerable(Of String), _
         Optional ByVal blnMatchByte As Boolean = False) As List(Of Range)
        ' Returns an empty list for a Nothing target. Each keyword is searched on its own and its
        ' hits are appended in keyword order, so hits of different keywords may overlap.
        Dim lstRange As New List(Of Range)
        If rngTarget Is Nothing Then
            Return lstRange
        End If

        For Each strKeyWord As String In lstKeyWord
            '検索実行
            Dim oFind As Word.Find
            ' Each keyword searches its own duplicate, so Find moves the copy and never the
            ' caller's range.
            Dim oRng As Range = rngTarget.Duplicate
            Dim lngEndMax As Integer = rngTarget.End
            Dim lngOffset As Integer = 0

            oRng = rngTarget.Duplicate
            oFind = oRng.Find
            With oFind
                .Forward = True
                ' Matching is case-sensitive. MatchByte makes full-width and half-width forms
                ' count as different characters when the caller asks for it.
                .MatchCase = True
                .MatchByte = blnMatchByte
                .Text = strKeyWord
                If blnMatchByte AndAlso strKeyWord = HALF_KANA_PTN Then
                    .MatchWildcards = True
                    .Replacement.Text = ""
                Else
                    .MatchWildcards = False
                End If
            End With
            ' Each successful Execute moves oRng onto the match, and the next Execute continues
            ' after it. A match that starts at or past the original end stops the loop, so hits
            ' outside the target are not returned. A duplicate is stored because oRng keeps
            ' moving.
            Do While oFind.Execute
                If oRng.Start >= lngEndMax Then
                    Exit Do
                End If
                lstRange.Add(oRng.Duplicate)
            Loop
        Next
        Return lstRange
    End Function

    ''' <summary>
    ''' Fills the grid from the values the constructor stored through SetInit.
    ''' </summary>
    Private Sub dlgBatchCheckResultW_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        SetForm(m_dicSecRange, m_dtc, m_dicWarnRangeList)
    End Sub

    ''' <summary>
    ''' The BeforeClose handler is removed first, so a later document close no longer calls into
    ''' this closed dialog. The field codes are then hidden, and the recorded original highlights
    ''' are handed to subDelHighlight.
    ''' </summary>
    Private Sub mdc_FormClosing(sender As Object, ByVal e As EventArgs)
        RemoveHandler m_doc.BeforeClose, AddressOf doc_BeforeClose
        HideAllFieldCodes()

        'ハイライト解除
        If m_dicOldHighlight.Count > 0 Then
            clsPatStoryW_BL.subDelHighlight(m_dicOldHighlight)
        End If
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed so that hiding field codes can never interrupt Word's document
    ''' close.
    ''' </summary>
    Private Sub doc_BeforeClose(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            HideAllFieldCodes()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        Try
            ' Closing goes through the modeless controller, which raises the FormClosing event
            ' handled by mdc_FormClosing.
            m_mdc.Close()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmdClose_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' メッセージ一覧の出力ボタン押下時の処理（メニューを開く）
    ''' </summary>
    Private Sub cmdOutputWarn_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdOutputWarn.MouseClick
        Try
            ' Opens the print/CSV menu at the mouse pointer instead of under the button.
            cmnOutputWarn.Show(Cursor.Position)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmdOutputWarn_MouseClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' すべてチェック/すべてのチェック解除
    ''' </summary>
    Private Sub cmdAllCheck_Click(sender As Object, e As EventArgs) Handles cmdAllCheck.Click, cmdAllUnCheck.Click
        Try
            ' One handler serves both buttons; the sender decides whether every box is ticked or
            ' cleared.
            SetWarnAllCheck(sender.Equals(cmdAllCheck))
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmdAllCheck_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 前の警告箇所/次の警告箇所
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdPrevNext_Click(sender As Object, e As EventArgs) Handles cmdPrev.Click, cmdNext.Click
        Try
            ' Before any row has been opened there are no targets to step through.
            If m_swt Is Nothing Then Exit Sub
            Dim blnIsPrev As Boolean = sender.Equals(cmdPrev)
            ' Skip wraps around, so Next on the last hit goes back to the first hit.
            m_swt.Skip(blnIsPrev)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmdPrevNextRow_Click", ex)
        End Try

    End Sub

    Private Sub cmdPrevNextRow_Click(sender As Object, e As EventArgs) Handles cmdPrevRow.Click, cmdNextRow.Click
        Try
            ' Moves the selection to the neighbouring row and opens it. For example, with row 0
            ' selected, Prev computes -1 and does nothing.
            Dim intMaxRow As Integer = dgvMsg.Rows.Count
            Dim intIdx As Integer = 0
            If dgvMsg.SelectedRows.Count > 0 Then
                intIdx = dgvMsg.SelectedRows(0).Index
                Dim intVal As Integer = 1
                If sender.Equals(cmdPrevRow) Then intVal = -1
                intIdx += intVal
                ' Past either end nothing happens; SetPrevNextBtnEnabled normally disables the
                ' button in these cases anyway.
                If intIdx < 0 OrElse intIdx >= intMaxRow Then Exit Sub
            End If
            ' Making one cell current selects its whole row, and only it, because of FullRowSelect
            ' (setting the cell's Selected leaves the row unselected on some runtimes). With no
            ' selection, either button opens the first row.
            dgvMsg.CurrentCell = dgvMsg.Rows(intIdx).Cells(COL_MSG.Index)
            ShowWarnDoc(intIdx)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmdPrevNextRow_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' メッセージ一覧のコンテキストメニューを開く前の処理
    ''' </summary>
    Private Sub cmnWarn_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmnWarn.Opening
        Try
            ' The menu opens only when a row is selected, and a selected row never has an index
            ' below zero.
            If dgvMsg.SelectedRows.Count > 0 Then
                Dim intIdx As Integer = dgvMsg.SelectedRows(0).Index
                If intIdx < 0 Then
                    '右クリックメニューを表示しない
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmnWarn_Opening", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 警告メッセージの箇所を表示する（メニュー）
    ''' </summary>
    Private Sub cmiShowWarnForm_Click(sender As Object, e As System.EventArgs) Handles cmiShowWarnForm.Click
        Try
            ' Acts on the right-clicked row, because CellMouseDown selected that row before the
            ' menu opened.
            If dgvMsg.SelectedRows.Count > 0 Then
                Dim intIdx As Integer = dgvMsg.SelectedRows(0).Index
                If intIdx < 0 Then Exit Sub
                ShowWarnDoc(intIdx)
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmiShowWarnForm_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 警告メッセージ一覧をCSVに出力する
    ''' </summary>
    Private Sub cmiExportWarnCSV_Click(sender As Object, e As EventArgs) Handles cmiExportWarnCSV.Click
        Try
            ExportWarnCSV()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmiExportWarnCSV_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 警告メッセージ一覧を印刷する
    ''' </summary>
    Private Sub cmiPrintWarn_Click(sender As Object, e As EventArgs) Handles cmiPrintWarn.Click
        Try
            PrintWarn()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.cmiPrintWarn_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' チェックボックスのクリック時にコミットする
    ''' </summary>
    Private Sub dgvMsg_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvMsg.CurrentCellDirtyStateChanged
        Try
            ' Check-box clicks are committed at once, so a cell's Value reflects the tick before
            ' printing or export reads it. Without this, the last click would stay in edit mode
            ' and be ignored.
            If dgvMsg.IsCurrentCellDirty AndAlso TypeOf dgvMsg.Columns(dgvMsg.CurrentCell.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                dgvMsg.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.dgvMsg_CurrentCellDirtyStateChanged", ex)
        End Try

    End Sub

    Private Sub dgvMsg_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMsg.CellMouseDoubleClick
        Try
            ' A double-click on the header row gives RowIndex -1, and ShowWarnDoc returns early
            ' for it.
            ShowWarnDoc(e.RowIndex)
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.dgvMsg_CellMouseDoubleClick", ex)
        End Try
    End Sub

    Private Sub dgvMsg_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMsg.CellMouseDown
        Try
            ' Header-row clicks are ignored.
            If e.RowIndex < 0 Then Exit Sub
            '右クリックだったらセルを選択状態に変える
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' Clearing the selection first leaves only the right-clicked row selected, so the
                ' context menu commands target that row.
                dgvMsg.ClearSelection()
                dgvMsg.CurrentCell = dgvMsg.Rows(e.RowIndex).Cells(COL_MSG.Index)
            End If
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.dgvMsg_CellMouseDown", ex)
        End Try
    End Sub

    Private Sub dgvMsg_SelectionChanged(sender As Object, e As EventArgs) Handles dgvMsg.SelectionChanged
        Try
            SetPrevNextBtnEnabled()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.dgvMsg_SelectionChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 印刷開始時の処理
    ''' </summary>
    Private Sub pdcWarn_BeginPrint(sender As Object, e As PrintEventArgs) Handles pdcWarn.BeginPrint
        Try
            ' If the page is too narrow to print, the job is cancelled and the preview dialog is
            ' told it was cancelled.
            If Not clsPatStory_Common_BL.IsAvailablePrintingWidth(pdcWarn, m_dlgPrintPreview) Then
                e.Cancel = True
                m_dlgPrintPreview.PrintCancelled = True
                Exit Sub
            End If
            ' Resets the counters so every run starts at page 0 and row 0, which also makes the
            ' next PrintPage rebuild m_wpd.
            SetWarnPrintInit()
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.pdcWarn_BeginPrint", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 印刷対象ページ到達時の処理
    ''' </summary>
    Private Sub pdcWarn_PrintPage(sender As Object, e As PrintPageEventArgs) Handles pdcWarn.PrintPage
        Try
            ' With Display units on a printer, drawing uses hundredths of an inch, the same unit
            ' as MarginBounds, so the column widths below are in that unit.
            e.Graphics.PageUnit = GraphicsUnit.Display
            Using fnt As New Font("ＭＳ Ｐゴシック", 10.0!), fntBold As New Font(fnt, FontStyle.Bold)
            Dim intCellHeight As Integer = CInt(fnt.GetHeight(e.Graphics))
            Dim intWidthNo As Integer = 110
            Dim intWidthId As Integer = 180
            ' For example, a margin width of 650 gives the message column 360. The cap below
            ' limits the three columns together to 827, so the message column never exceeds 537.
            Dim intWidthMsg As Integer = e.MarginBounds.Width - (intWidthNo + intWidthId)

            '印刷可能な最大の値は横 827 、縦 1,357 
            If intWidthNo + intWidthId + intWidthMsg > 827 Then intWidthMsg = 827 - intWidthNo - intWidthId

            Dim strUnderTitle As String = ""

            Dim strHeader As String

            Dim strSumnaryTitle As String = "チェック項目："
            ' The width of the longest summary label becomes the indent for every value in the
            ' summary block.
            Dim intSumnaryTitlePosX As String = e.Graphics.MeasureString(strSumnaryTitle, fnt).Width
            ' The comment is measured wrapped to the width left of the label indent. Its height is
            ' reserved on every page, both in the page count and in the drawing.
            Dim szfComment As SizeF = e.Graphics.MeasureString(m_dtc.Comment, fnt, CInt(e.MarginBounds.Width - intSumnaryTitlePosX))

            '印刷オブジェクトの生成
            If m_intWarnPrintPageCnt = 0 Then
                ' Wrap widths are the column widths minus MARGIN2, leaving the inset on both sides
                ' of the text.
                m_wpd = New WarnPrintData(intWidthNo - WARN_ROW_CELL_MARGIN2, intWidthId - WARN_ROW_CELL_MARGIN2, intWidthMsg - WARN_ROW_CELL_MARGIN2, fnt, e.Graphics)
                For i As Integer = 0 To dgvMsg.Rows.Count - 1
                    Dim rowDG As DataGridViewRow = dgvMsg.Rows(i)
                    ' Only ticked rows are printed. The message goes through GetOutputGridRowMsg,
                    ' so it may gain a quoted-word prefix line.
                    If CBool(rowDG.Cells(DGV_CHECK.Index).Value) Then
                        m_wpd.AddRowData("" & rowDG.Cells(COL_DOC_NAME.Index).Value, _
                                    "" & rowDG.Cells(COL_ITEM_NAME.Index).Value, _
                                    "" & GetOutputGridRowMsg(i))
                    End If
                Next
                m_intWarnPrintMaxPage = 1
                Dim intTop As Integer = e.MarginBounds.Top
                For intRowIdx As Integer = 0 To m_wpd.WarnPrintRowList.Count - 1
                    Dim pdr As WarnPrintDataRow = m_wpd.WarnPrintRowList(intRowIdx)
                    Dim intCellTextHeight As Integer = intCellHeight * pdr.MaxRow + WARN_ROW_CELL_MARGIN2
                    '現在のRowのフォームNoのTopが下限以上だったらページを加算する
                    '下限は、縦地の用紙だったら下マージンの座標。横地だったら上位ヘッダー１行目で作成した箇所まで印刷して下端
                    If intTop + intCellTextHeight > e.MarginBounds.Bottom Then
                        m_intWarnPrintMaxPage += 1
                        intTop = e.MarginBounds.Top
                    End If
                    ' Every page start reserves the summary block: the page label, target and
                    ' file-name lines, the comment, and the column header row. For example, with a
                    ' line height of 14 and a comment 28 high, 14*2+4 + 14*2 + 28 = 88 is
                    ' reserved.
                    If intTop = e.MarginBounds.Top Then
                        ' When only some pages are printed, this remembers the first row of
                        ' FromPage, so drawing starts there without drawing the pages before it.
                        If e.PageSettings.PrinterSettings.PrintRange = PrintRange.SomePages AndAlso m_intWarnPrintMaxPage = e.PageSettings.PrinterSettings.FromPage Then
                            m_intWarnPrintIndex = intRowIdx
                        End If
                        '印刷対象日の前にスペースがあるため4、2行分の高さだから*2
                        intTop += (intCellHeight * 2 + WARN_ROW_CELL_MARGIN2)
                        intTop += intCellHeight * 2


                        intTop = CInt(intTop + Math.Ceiling(szfComment.Height))

                    End If
                    intTop += intCellTextHeight
                Next
            End If
            ' The page counter starts at FromPage-1, so the label shows the real page number; for
            ' example, FromPage 3 of 5 prints "（3 / 5）" first.
            If m_intWarnPrintPageCnt = 0 AndAlso e.PageSettings.PrinterSettings.PrintRange = PrintRange.SomePages Then
                m_intWarnPrintPageCnt = e.PageSettings.PrinterSettings.FromPage - 1
            End If


            Dim intTop2 As Integer = e.MarginBounds.Top

            ' The label is right-aligned on the first line inside the margins.
            Dim strPageHeader As String = clsUtil.GetStringFormat("（{0} / {1}）", (m_intWarnPrintPageCnt + 1).ToString, m_intWarnPrintMaxPage.ToString)
            e.Graphics.DrawString(strPageHeader, _
                             fnt, Brushes.Black, e.MarginBounds.Right - e.Graphics.MeasureString(strPageHeader, fnt).Width, intTop2)
            intTop2 += intCellHeight
            e.Graphics.DrawString("対象文書：", fnt, Brushes.Black, e.MarginBounds.Left, intTop2)
            e.Graphics.DrawString(m_dtc.CheckDocs, fnt, Brushes.Black, e.MarginBounds.Left + intSumnaryTitlePosX, intTop2)
            Dim strDocDate As String = "出力日：" & Today.ToString("yyyy/MM/dd")

            e.Graphics.DrawString(strDocDate, fnt, Brushes.Black, e.MarginBounds.Right - e.Graphics.MeasureString(strDocDate, fnt).Width, intTop2)
            intTop2 += intCellHeight
            e.Graphics.DrawString("ファイル名：", fnt, Brushes.Black, e.MarginBounds.Left, intTop2)
            e.Graphics.DrawString(m_oWin.Document.Name, fnt, Brushes.Black, e.MarginBounds.Left + intSumnaryTitlePosX, intTop2)
            intTop2 += intCellHeight

            e.Graphics.DrawString(strSumnaryTitle, fnt, Brushes.Black, e.MarginBounds.Left, intTop2)
            e.Graphics.DrawString(m_dtc.Comment, fnt, Brushes.Black, New RectangleF(e.MarginBounds.Left + intSumnaryTitlePosX, intTop2, CInt(Math.Ceiling(szfComment.Width)), CInt(Math.Ceiling(szfComment.Height))))
            intTop2 += CInt(Math.Ceiling(szfComment.Height))
            ' The header row is one line plus MARGIN2 high. Each label is centred using its width
            ' measured in the bold font.
            strHeader = COL_DOC_NAME.HeaderText

            Dim intLeft As Integer = e.MarginBounds.Left

            e.Graphics.DrawString(strHeader, fnt, Brushes.Black, intLeft + (intWidthNo - e.Graphics.MeasureString(strHeader, fntBold).Width) / 2, intTop2 + WARN_ROW_CELL_MARGIN)
            e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthNo, intCellHeight + WARN_ROW_CELL_MARGIN2)

            strHeader = COL_ITEM_NAME.HeaderText

            intLeft += intWidthNo

            e.Graphics.DrawString(strHeader, fnt, Brushes.Black, intLeft + (intWidthId - e.Graphics.MeasureString(strHeader, fntBold).Width) / 2, intTop2 + WARN_ROW_CELL_MARGIN)

            e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthId, intCellHeight + WARN_ROW_CELL_MARGIN2)

            strHeader = COL_MSG.HeaderText

            intLeft += intWidthId

            e.Graphics.DrawString(strHeader, fnt, Brushes.Black, intLeft + (intWidthMsg - e.Graphics.MeasureString(strHeader, fntBold).Width) / 2, intTop2 + WARN_ROW_CELL_MARGIN)

            e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthMsg, intCellHeight + WARN_ROW_CELL_MARGIN2)

            intTop2 += intCellHeight + WARN_ROW_CELL_MARGIN2

            ' With no grid rows at all, a single placeholder row spanning all three columns is
            ' drawn.
            If dgvMsg.Rows.Count = 0 Then
                intLeft = e.MarginBounds.Left
                DrawWarnCellText(New String() {"警告メッセージはありません。"}.ToList(), e.Graphics, intLeft + WARN_ROW_CELL_MARGIN, intTop2 + WARN_ROW_CELL_MARGIN, fnt)
                e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthNo + intWidthId + intWidthMsg, intCellHeight + WARN_ROW_CELL_MARGIN2)
            Else
                ' Rows are drawn until the next one no longer fits. The index persists, so the
                ' next PrintPage call continues from that row.
                While m_intWarnPrintIndex < m_wpd.WarnPrintRowList.Count
                    Dim pdr As WarnPrintDataRow = m_wpd.WarnPrintRowList(m_intWarnPrintIndex)
                    Dim intCellTextHeight As Integer = intCellHeight * pdr.MaxRow + WARN_ROW_CELL_MARGIN2
                    If intTop2 + intCellTextHeight > e.MarginBounds.Bottom Then Exit While
                    intLeft = e.MarginBounds.Left
                    DrawWarnCellText(pdr.DocNameLineList, e.Graphics, intLeft + WARN_ROW_CELL_MARGIN, intTop2 + WARN_ROW_CELL_MARGIN, fnt)
                    e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthNo, intCellTextHeight)
                    intLeft += intWidthNo
                    DrawWarnCellText(pdr.FormNameLineList, e.Graphics, intLeft + WARN_ROW_CELL_MARGIN, intTop2 + WARN_ROW_CELL_MARGIN, fnt)
                    e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthId, intCellTextHeight)
                    intLeft += intWidthId
                    DrawWarnCellText(pdr.MessageLineList, e.Graphics, intLeft + WARN_ROW_CELL_MARGIN, intTop2 + WARN_ROW_CELL_MARGIN, fnt)
                    e.Graphics.DrawRectangle(Pens.Black, intLeft, intTop2, intWidthMsg, intCellTextHeight)
                    intTop2 += intCellTextHeight
                    m_intWarnPrintIndex += 1
                End While
            End If

            m_intWarnPrintPageCnt += 1
            ' The run stops after the last row, or, for a page range, once the page counter
            ' reaches ToPage.
            e.HasMorePages = Not ((m_intWarnPrintIndex >= m_wpd.WarnPrintRowList.Count) OrElse _
                       (e.PageSettings.PrinterSettings.PrintRange = System.Drawing.Printing.PrintRange.SomePages AndAlso _
                       m_intWarnPrintPageCnt >= e.PageSettings.PrinterSettings.ToPage) _
                         )
            End Using
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.pdcWarn_PrintPage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 印刷終了時の処理
    ''' </summary>
    Private Sub pdcWarn_EndPrint(sender As Object, e As PrintEventArgs) Handles pdcWarn.EndPrint
        Try
            ' Restoring AllPages means a page range chosen for one print does not limit the next
            ' preview or print.
            SetWarnPrintInit()
            pdcWarn.PrinterSettings.PrintRange = PrintRange.AllPages
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgBatchCheckResultW.pdcWarn_EndPrint", ex)
        End Try

    End Sub

    Private Sub SetInit(ByVal oWin As Word.Window, _
                        ByVal dicSecRange As Dictionary(Of String, Range), _
                        ByVal dtc As clsPatStory_DocCommon.DataCheck, _
                        ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)), _
                        Optional typChk As CHECK_TYPE = CHECK_TYPE.Normal)
        m_oWin = oWin
        ' Wraps the native handle of the Word window in a WordWindow object.
        m_wWin = New clsPatStoryW_BL.WordWindow(WordHanleUtility.GetHandleByWordWindow(m_oWin))
        m_dicSecRange = dicSecRange
        m_dtc = dtc
        m_dicWarnRangeList = dicWarnRangeList

        m_typCheck = typChk

        clsPatStory_Common_BL.SetGridElementSizeByDpi(dgvMsg)


        '印刷設定
        With pdcWarn
            .DocumentName = "警告メッセージリスト"
            ' Sets 15 mm margins on all four sides.
            .DefaultPageSettings.Margins = New Margins(clsPatStory_Common_BL.PRINT_MARGIN_INCH_BY_15MM, clsPatStory_Common_BL.PRINT_MARGIN_INCH_BY_15MM, clsPatStory_Common_BL.PRINT_MARGIN_INCH_BY_15MM, clsPatStory_Common_BL.PRINT_MARGIN_INCH_BY_15MM)
            ' The first A4 size the printer offers becomes the default; if it offers none, or no
            ' printer is installed (PaperSizes would throw), the default paper stays.
            If .PrinterSettings.IsValid Then
                For Each ps As System.Drawing.Printing.PaperSize In .PrinterSettings.PaperSizes
                    If ps.Kind = Drawing.Printing.PaperKind.A4 Then
                        .DefaultPageSettings.PaperSize = ps
                        Exit For
                    End If
                Next
            End If
        End With

        ' The modeless controller receives the form, the dummy text box and the Word window. Its
        ' FormClosing event is where highlights and field codes are cleaned up.
        m_mdc = New clsPatStoryW_BL.ModelessDlgIMECtrl(Me, txtDmy, m_oWin)
        AddHandler m_mdc.FormClosing, AddressOf mdc_FormClosing

        Dim doc As Word.Document = m_oWin.Document
        ' The VSTO host document is needed because it exposes BeforeClose with a CancelEventArgs;
        ' the interop document is cast to _Document for the factory.
        m_doc = Globals.Factory.GetVstoObject(CType(doc, Word._Document))
        AddHandler m_doc.BeforeClose, AddressOf doc_BeforeClose

        Select Case m_typCheck
            Case CHECK_TYPE.Synonym, CHECK_TYPE.Antonym
                ' In synonym and antonym mode the three leading columns are hidden and their width
                ' is given to the message column; for example, widths 30+100+120 widen it by 250.
                Dim intWidthSpase As Integer = DGV_CHECK.Width + COL_DOC_NAME.Width + COL_ITEM_NAME.Width
                DGV_CHECK.Visible = False
                COL_DOC_NAME.Visible = False
                COL_ITEM_NAME.Visible = False

                COL_MSG.Width += intWidthSpase


                ' Output and check-all commands are hidden in these modes, since the check column
                ' they act on is hidden.
                cmdOutputWarn.Visible = False
                cmdAllCheck.Visible = False
                cmdAllUnCheck.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Prev is enabled only when the selected row is not the first, and Next only when it is not
    ''' the last. With no selection the whole panel is disabled.
    ''' </summary>
    Private Sub SetPrevNextBtnEnabled()
        If dgvMsg.SelectedRows.Count = 0 Then
            pnlPrevNextRow.Enabled = False
        Else
            Dim intRow As Integer = dgvMsg.SelectedRows(0).Index
            pnlPrevNextRow.Enabled = True
            cmdPrevRow.Enabled = intRow > 0
            cmdNextRow.Enabled = intRow < dgvMsg.Rows.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Builds a new navigator from the row's hidden cells. Its constructor clears earlier
    ''' highlights, colours the new targets and jumps to the first one, after which the Prev/Next
    ''' panels become visible.
    ''' </summary>
    Private Sub ShowWarnDoc(intRow As Integer)
        If intRow < 0 Then Exit Sub
        Dim rowCurr As DataGridViewRow = dgvMsg.Rows(intRow)
        m_swt = New SearchWarnTargets(m_oWin, m_dicSecRange, _
                                      "" & rowCurr.Cells(COL_DOC_ID.Index).Value, _
                                      "" & rowCurr.Cells(COL_ITEM_ID.Index).Value, _
                                      "" & rowCurr.Cells(COL_PARA.Index).Value, _
                                      "" & rowCurr.Cells(COL_ITEM_NAME.Index).Value, _
                                      "" & rowCurr.Cells(COL_EXACT.Index).Value, _
                                      "" & rowCurr.Cells(COL_MSG.Index).Value, _
                                      m_dicWarnRangeList, m_dicOldHighlight, m_ARY_COLOR2)
        pnlPrevNext.Visible = True
        pnlPrevNextRow.Visible = True
    End Sub

    ''' <summary>
    ''' Background colours for hits: one colour per keyword line of a row, wrapping back to the
    ''' first after 14 lines.
    ''' </summary>
    Private m_ARY_COLOR2() As Word.WdColor = { _
        Word.WdColor.wdColorYellow, _
        Word.WdColor.wdColorTurquoise, _
        Word.WdColor.wdColorPaleBlue, _
        Word.WdColor.wdColorAqua, _
        Word.WdColor.wdColorLightTurquoise, _
        Word.WdColor.wdColorLightOrange, _
        Word.WdColor.wdColorPlum, _
        Word.WdColor.wdColorRed, _
        Word.WdColor.wdColorPink, _
        Word.WdColor.wdColorLavender, _
        Word.WdColor.wdColorLime, _
        Word.WdColor.wdColorLightGreen, _
        Word.WdColor.wdColorSeaGreen, _
        Word.WdColor.wdColorGray40}
    ''' <summary>
    ''' Maps each recoloured range to its highlight index from before the first recolouring. It is
    ''' shared with every navigator, so closing the dialog can hand all of them back at once.
    ''' </summary>
    Private m_dicOldHighlight As New Dictionary(Of Word.Range, Word.WdColorIndex)

    Private m_intColorIndex As Integer = 0

    Private Sub SetWarnAllCheck(ByVal blnVal As Boolean)
        For i As Integer = 0 To dgvMsg.Rows.Count - 1
            dgvMsg.Rows(i).Cells(DGV_CHECK.Index).Value = blnVal
        Next
    End Sub

    Private Sub ExportWarnCSV()
        ' Without any ticked row, a warning is shown and no file dialog opens.
        If Not IsSelectedWarnList() Then Exit Sub
        Dim rowDG As DataGridViewRow
        Dim i As Integer
        Dim strFilename As String
        Dim strData As String
        Using sf As New SaveFileDialog
            With sf
                .Filter = "CSV形式(*.csv)|*.csv"
                .FilterIndex = 1

                If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

                strFilename = .FileName
            End With
        End Using

        Try
            ' Writes Shift_JIS text and overwrites an existing file.
            Using sw As New System.IO.StreamWriter(strFilename, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
                ' The three summary lines each form one quoted field, passed through
                ' ConvEscDoubleQuot before quoting.
                sw.WriteLine("""" & clsUtil.ConvEscDoubleQuot("対象文書：" & m_dtc.CheckDocs) & """")
                sw.WriteLine("""" & clsUtil.ConvEscDoubleQuot("ファイル名：" & m_oWin.Document.Name) & """")
                sw.WriteLine("""" & clsUtil.ConvEscDoubleQuot("チェック項目：" & m_dtc.Comment) & """")
                Dim lstHeader As New List(Of DataGridViewColumn)
                lstHeader.Add(COL_DOC_NAME)
                lstHeader.Add(COL_ITEM_NAME)
                lstHeader.Add(COL_MSG)

                ' Columns hidden in synonym and antonym mode are left out of the header and of
                ' every data row.
                lstHeader = lstHeader.FindAll(Function(x) x.Visible)


                strData = ""
                For Each col As DataGridViewColumn In lstHeader
                    If strData <> "" Then strData &= ","
                    strData &= """" & clsUtil.ConvEscDoubleQuot(col.HeaderText) & """"
                Next
                sw.WriteLine(strData)
                For i = 0 To dgvMsg.Rows.Count - 1
                    rowDG = dgvMsg.Rows(i)
                    ' Only ticked rows are written. The message cell is written as it stands,
                    ' without the 『…』について prefix that printing adds.
                    If CBool(rowDG.Cells(DGV_CHECK.Index).Value) Then
                        strData = ""
                        For Each col As DataGridViewColumn In lstHeader
                            If strData <> "" Then strData &= ","
                            strData &= """" & clsUtil.ConvEscDoubleQuot(rowDG.Cells(col.Index).Value) & """"
                        Next
                        sw.WriteLine(strData)
                    End If
                Next
            End Using
        Catch ex As Exception
            ' Any failure to write is rethrown as FileUsingOtherProcessException carrying the
            ' original message, so the completion notice below is skipped.
            Throw New clsPatStory_Exception.FileUsingOtherProcessException(ex.Message)
        End Try

        clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.INF, "完了", "{0}を出力しました。", "警告メッセージ一覧")
    End Sub

    ''' <summary>
    ''' When the Para cell holds a SequentialWordColors with non-empty Text, a prefix line is added;
    ''' for example, Text "装置" gives "『装置』について", then CrLf, then the message. Otherwise the message
    ''' is returned unchanged.
    ''' </summary>
    Private Function GetOutputGridRowMsg(ByVal intRow As Integer) As String
        Dim objSWC As Object
        Dim rowDG As DataGridViewRow

        Dim strText As String = ""

        rowDG = dgvMsg.Rows(intRow)
        objSWC = rowDG.Cells(COL_PARA.Index).Value
        If objSWC IsNot Nothing Then
            If TypeOf objSWC Is clsPatStory_DocCommon.SequentialWordColors Then
                Dim strWrd As String
                Dim pswc As clsPatStory_DocCommon.SequentialWordColors = CType(objSWC, clsPatStory_DocCommon.SequentialWordColors)
                strWrd = pswc.Text
                If strWrd <> "" Then
                    strText = "『" & strWrd & "』について" & vbCrLf
                End If
            End If
        End If

        Return strText & rowDG.Cells(COL_MSG.Index).Value

    End Function

    Private Sub PrintWarn()
        ' With no rows the preview is still shown, so the placeholder row prints. Otherwise at
        ' least one row must be ticked.
        If dgvMsg.Rows.Count = 0 OrElse IsSelectedWarnList() Then
            m_dlgPrintPreview.ShowPrintPreview(Me.pdcWarn, Me)
        End If
    End Sub

    Private Function IsSelectedWarnList() As Boolean

        ' Counts the ticked rows and shows a warning when there are none.
        If (From row As DataGridViewRow In dgvMsg.Rows.Cast(Of Object) Where CBool(row.Cells(DGV_CHECK.Index).Value)).Count = 0 Then
            clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.WAR, "確認", "警告メッセージが選択されていません。")
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub SetWarnPrintInit()
        m_intWarnPrintPageCnt = 0
        m_intWarnPrintIndex = 0
    End Sub

    ''' <summary>
    ''' Draws each line one font height below the previous one. No wrapping or clipping happens
    ''' here, because AddItemData already fitted the lines to the column.
    ''' </summary>
    Private Sub DrawWarnCellText(lst As List(Of String), ByVal g As Graphics, intX As Integer, intY As Integer, fnt As Font)
        '１行分の高さはフォントの大きさ
        Dim intHeight As Integer = CInt(fnt.GetHeight(g))

        For i As Integer = 0 To lst.Count - 1
            Dim strRow As String = lst(i)
            g.DrawString(strRow, fnt, Brushes.Black, intX, intY + intHeight * i)
        Next
    End Sub

    '句点チェック
    Private Sub CheckJPeriod(ByVal strDocID As String, ByVal lstPsi As List(Of clsPatStory_DocCommon.PSItemData))
        Dim strContentText As String = ""
        Dim strHeaderText As String = ""
        Dim lstPat As List(Of clsPatStory_DocCommon.PSItemData)
        ' Only leaf items, which have no child items, contribute text.
        lstPat = lstPsi.FindAll(Function(x) x.ChildItemList.Count = 0)
        For Each pat As clsPatStory_DocCommon.PSItemData In lstPat
            Select Case pat.ID
                ' These IDs are left out of the end-of-line check only. Their text still goes into
                ' strHeaderText, which the double-period check and the parameter search below
                ' read.
                Case "TITLE", "BIBLIOGRAPHY", "PATENT_DOC", "NOT_PATENT_DOC"
                Case "PATENT_DOC_NO", "NOT_PATENT_DOC_NO", "SIGN"
                Case "SELECT_FIGURE"
                Case Else
                    strContentText &= pat.Text & vbLf
            End Select
            strHeaderText &= pat.Text & vbLf
        Next
        Dim lstPeriodStr As New List(Of String)
        '2つ以上の句点
        Dim ms As MatchCollection = Regex.Matches("" & strHeaderText, "[。｡]{2,}")
        For Each m As Match In ms
            Dim strWarningTrgt As String = m.Value

            If Not lstPeriodStr.Contains(strWarningTrgt) Then
                lstPeriodStr.Add(strWarningTrgt)
            End If
        Next
        '2つ以上のものがある場合のみ
        If lstPeriodStr.Count > 0 Then
            Dim strParam As String = Join(lstPeriodStr.ToArray(), vbTab)
            m_dtc.AddWarn(strDocID, strDocID, "（文書内）", _
                          clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Others, _
                          clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                          clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, _
                          "句点「。」が連続しています。", _
                          strParam, Nothing, False)
        End If
        '次は行頭と行末のチェック
        strContentText = clsUtil.TrimMultiLine(strContentText)
        ' CR and vertical-tab breaks become LF, so the split below yields one entry per visual
        ' line.
        strContentText = Replace(strContentText, vbCr, vbLf)
        strContentText = Replace(strContentText, vbVerticalTab, vbLf)
        Dim strAry() As String = Split(strContentText, vbLf)

        Const PTN As String = "^\s+"
        Dim lstHeadNG As New List(Of String)
        For Each str As String In strAry
            ' Leading whitespace is stripped and blank lines are skipped.
            Dim strTrgt As String = Regex.Replace("" & str, PTN, "")
            If strTrgt <> "" Then
                ' A line whose last non-space character is kana or a CJK ideograph is flagged as
                ' not ending with a period; for example, "装置である" is flagged and "装置である。" is not.
                If Regex.IsMatch("" & strTrgt, "[\p{IsKatakana}\p{IsHiragana}\p{IsCJKUnifiedIdeographs}]\s*$") Then
                    Dim strNG As String = strTrgt
                    ' Long lines are reduced to their last 100 characters, which is the part that
                    ' shows the missing period.
                    If strNG.Length > 100 Then
                        strNG = Strings.Right(strNG, 100)
                    End If

                    If Not lstHeadNG.Contains(strNG) Then
                        lstHeadNG.Add(strNG)
                    End If
                End If
            End If
        Next
        If lstHeadNG.Count > 0 Then
            Dim strParam As String = Join(lstHeadNG.ToArray(), vbTab)
            Dim lstParams As New List(Of String)
            For Each strHead As String In lstHeadNG
                ' Matches the escaped flagged text followed by one character that is not a line
                ' break, collecting the places where that text continues on the same line in
                ' strHeaderText.
                Dim strPattern As String = Regex.Escape(strHead) & "[^\r\n\v]"
                Dim msHead As MatchCollection = Regex.Matches(strHeaderText, strPattern)
                For Each mHead As Match In msHead
                    Dim strMatch As String = mHead.Value
                    If Not lstParams.Contains(strMatch) Then
                        lstParams.Add(strMatch)
                    End If
                Next
            Next
            ' One warning carries the tab-joined flagged lines, with the distinct continuations as
            ' its extra parameters.
            m_dtc.AddWarn(strDocID, strDocID, "（文書内）", _
                              clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Others, _
                                        clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both, _
                                        clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, _
                                        "文章が句点「。」で終わっていません。", _
                                        strParam, lstParams.ToArray(), False)
        End If
    End Sub


    ''' <summary>
    ''' Turns off the code view of every field in the document. Errors are ignored because the
    ''' document may already be closing.
    ''' </summary>
    Private Sub HideAllFieldCodes()
        Try

            Dim doc As Word.Document = m_oWin.Document
            Dim field As Word.Field     ' Field の宣言
            '各フィールドを非表示にする
            For Each field In doc.Fields
                field.ShowCodes = False
            Next field
        Catch ex As Exception
            ' 処理なし
        End Try
    End Sub

    ''' <summary>
    ''' Holds an ID with three file paths; the constructor leaves Text unset.
    ''' </summary>
    Private Structure DOC_FILE_INFO
        Public ID As String
        Public BaseHTML As String
        Public HTMLFile As String
        Public DocFile As String
        Public Text As String
        Sub New(ByVal strID As String, _
                ByVal strBaseHTML As String, _
                ByVal strHTMLFile As String, _
                ByVal strDocFile As String)
            ID = strID
            BaseHTML = strBaseHTML
            HTMLFile = strHTMLFile
            DocFile = strDocFile
        End Sub
    End Structure

    ''' <summary>
    ''' Wraps each printed cell's text into lines that fit its column, measured with the Graphics
    ''' and font passed in, and produces one WarnPrintDataRow per grid row. AddRowData must run
    ''' while that Graphics is still usable, as it is inside the first PrintPage call.
    ''' </summary>
    Private Class WarnPrintData
        ''' <summary>
        ''' Matches a single character that must not begin a line, such as closing brackets,
        ''' punctuation, small kana and the long-vowel mark.
        ''' </summary>
        Private Const J_HYPHENATION_PATTERN_TOP As String = "^[!！%％\),\.:;?\]\}￠°’""””‰′″℃、。々〉》」』】〕）ぁぃぅぇぉっゃゅょゎ゛゜ゝゞァィゥェォッャュョヮヵヶ・ーヽヾ，．：]$"
        ''' <summary>
        ''' Matches a single character that must not end a line, such as opening brackets and
        ''' currency signs.
        ''' </summary>
        Private Const J_HYPHENATION_PATTERN_BOTTOM As String = "^[$\(\[\\\{￡‘““〈《「『【〔＄（［｛｢￡￥]$"

        Private m_intWidth_DocName As Integer
        Private m_intWidth_FormName As Integer
        Private m_intWidth_Message As Integer

        Private m_lstWarnPrintRow As New List(Of WarnPrintDataRow)

        Private m_fnt As Font
        Private m_g As Graphics

        Sub New(ByVal intWidth_DocName As Integer, _
                ByVal intWidth_FormName As Integer, _
                ByVal intWidth_Message As Integer, _
                ByVal fnt As Font, ByVal g As Graphics)
            m_intWidth_DocName = intWidth_DocName
            m_intWidth_FormName = intWidth_FormName
            m_intWidth_Message = intWidth_Message
            m_fnt = fnt
            m_g = g
        End Sub

        Public ReadOnly Property DocNameWidth() As Integer
            Get
                Return m_intWidth_DocName
            End Get
        End Property
        Public ReadOnly Property FormNameWidth() As Integer
            Get
                Return m_intWidth_FormName
            End Get
        End Property
        Public ReadOnly Property MessageWidth() As Integer
            Get
                Return m_intWidth_Message
            End Get
        End Property

        Public ReadOnly Property WarnPrintRowList() As List(Of WarnPrintDataRow)
            Get
                Return m_lstWarnPrintRow
            End Get
        End Property
        Public ReadOnly Property Font() As Font
            Get
                Return m_fnt
            End Get
        End Property

        ''' <summary>
        ''' Each of the three texts is wrapped to its own column width, and the row height later
        ''' follows the tallest of them.
        ''' </summary>
        Public Sub AddRowData(ByVal strDocName As String, _
                              ByVal strFormName As String, _
                              ByVal strMessage As String)
            Dim wprd As New WarnPrintDataRow
            AddItemData(wprd.DocNameLineList, strDocName, m_intWidth_DocName)
            AddItemData(wprd.FormNameLineList, strFormName, m_intWidth_FormName)
            AddItemData(wprd.MessageLineList, strMessage, m_intWidth_Message)
            WarnPrintRowList.Add(wprd)

        End Sub

        ''' <summary>
        ''' Worked example: the text "ABCD" in a column where "ABC" is too wide overflows at i=2. If
        ''' "B" is an opening bracket or "C" must not start a line, the line becomes "A" and the
        ''' next line starts at "B"; otherwise it becomes "AB" and the next line starts at "C".
        ''' </summary>
        Private Sub AddItemData(lstLine As List(Of String), _
                                ByVal strText As String, _
                                ByVal intWidth As Integer)
            Dim i As Integer = 0
            strText = clsUtil.ConvCrLfToLf(strText)
            ' Each pass of the outer loop produces one line. An empty text produces no lines, and
            ' a trailing LF adds no extra line.
            While i < strText.Length
                Dim strLine As String = ""
                Dim strLetter As String
                While i < strText.Length
                    ' An LF ends the line and is consumed, so two consecutive LFs produce an empty
                    ' line between them.
                    If CStr(strText(i)) = vbLf Then
                        i += 1
                        Exit While
                    End If
                    strLetter = CStr(strText(i))
                    strLine &= strLetter
                    ' Width is measured after each added character, so the overflowing character
                    ' is always the last one in strLine.
                    If m_g.MeasureString(strLine, m_fnt).Width > intWidth Then
                        '折り返し時、行頭禁則（閉じ括弧や句読点、長音、中黒や'%'などを行頭に持ってこない）
                        '行末禁則（開き括弧類を行末に持ってこない）を行う。
                        If i > 0 Then
                            If Regex.IsMatch("" & CStr(strText(i - 1)), J_HYPHENATION_PATTERN_BOTTOM) _
                                            OrElse Regex.IsMatch("" & strLetter, J_HYPHENATION_PATTERN_TOP) _
                            Then
                                ' Removes the last two characters and moves i back one, so the
                                ' previous character and the overflowing one start the next line
                                ' together.
                                strLine = strLine.Substring(0, strLine.Length - 2)
                                i -= 1
                                Exit While
                            End If
                        End If
                        ' Removes only the overflowing character; i is not advanced, so that
                        ' character begins the next line.
                        strLine = strLine.Substring(0, strLine.Length - 1)
                        Exit While
                    End If
                    i += 1
                End While
                lstLine.Add(strLine)
            End While
        End Sub
    End Class

    ''' <summary>
    ''' Wrapped lines of one printed row, one list per column.
    ''' </summary>
    Private Class WarnPrintDataRow
        Private m_lstLine_DocName As List(Of String)
        Private m_lstLine_FormName As List(Of String)
        Private m_lstLine_Message As List(Of String)
        Sub New()
            m_lstLine_DocName = New List(Of String)
            m_lstLine_FormName = New List(Of String)
            m_lstLine_Message = New List(Of String)
        End Sub

        Public ReadOnly Property DocNameLineList() As List(Of String)
            Get
                Return m_lstLine_DocName
            End Get
        End Property
        Public ReadOnly Property FormNameLineList() As List(Of String)
            Get
                Return m_lstLine_FormName
            End Get
        End Property
        Public ReadOnly Property MessageLineList() As List(Of String)
            Get
                Return m_lstLine_Message
            End Get
        End Property

        Public ReadOnly Property MaxRow() As Integer
            Get
                ' For example, 1 document-name line, 2 item lines and 3 message lines give 3; at a
                ' line height of 14 the row is 14*3+4 = 46 high.
                Return Math.Max(Math.Max(m_lstLine_DocName.Count, m_lstLine_FormName.Count), m_lstLine_Message.Count)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Collects every target for one grid row and colours the text hits. Skip then moves through
    ''' the targets in a circle, scrolling Word to each one.
    ''' </summary>
    Private Class SearchWarnTargets
        Private m_oWin As Word.Window = Nothing
        Private m_dicSecRange As New Dictionary(Of String, Range)
        'ここで管理されているカーソルのはDuplicateであること
        Private m_lstTarget As List(Of Object) = New List(Of Object)
        ''' <summary>
        ''' Starts at -1, so the first Skip lands on index 0.
        ''' </summary>
        Private m_intIdx As Integer = -1
        Private m_typObj As OBJ_TYPE = OBJ_TYPE.Range

        Private Enum OBJ_TYPE
            Range
            Shape
        End Enum
        Sub New(ByVal oWin As Word.Window, _
                ByVal dicSecRange As Dictionary(Of String, Range), _
                ByVal strDocIDs As String, _
                ByVal strItemIDs As String, _
                ByVal strKeyWords As String, _
                ByVal strTarget As String, _
                ByVal strExeptWords As String, _
                ByVal strMsg As String, _
                ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)), _
                ByVal dicOldHighlight As Dictionary(Of Word.Range, WdColorIndex), _
                ByVal clrs() As Word.WdColor)
            SetInit(oWin, dicSecRange, strDocIDs, strItemIDs, strKeyWords, strTarget, strExeptWords, strMsg, dicWarnRangeList, dicOldHighlight, clrs)
        End Sub

        Private Sub SetInit(ByVal oWin As Word.Window, _
                ByVal dicSecRange As Dictionary(Of String, Range), _
                ByVal strDocIDs As String, _
                ByVal strItemIDs As String, _
                ByVal strKeyWords As String, _
                ByVal strTarget As String, _
                ByVal strExeptWords As String, _
                ByVal strMsg As String, _
                ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)), _
                ByVal dicOldHighlight As Dictionary(Of Word.Range, WdColorIndex), _
                ByVal clrs() As Word.WdColor)

            m_oWin = oWin
            m_dicSecRange = dicSecRange

            ' The tab-separated document IDs also serve as keys into the section map.
            Dim aryID() As String = Split(strDocIDs, vbTab)
            If aryID.Length = 0 Then Exit Sub

            '既存のハイライトを解除
            If dicOldHighlight.Count > 0 Then
                clsPatStoryW_BL.subDelHighlight(dicOldHighlight)
            End If

            Dim lstItem As List(Of String) = Split(strItemIDs, vbTab).ToList()
            If lstItem.Contains("UNKNOWN") Then lstItem.Clear()
            Dim intIdx As Integer = 0
            ' Three modes: prepared ranges under a WARN_RANGE key, floating shapes, or a keyword
            ' search.
            If Regex.IsMatch("" & strKeyWords, "^" & clsUtil.GetStringFormat(WARN_RANGE_LIST_KEY_FMT, "[0-9]+") & "$") Then
                'strKeyWordsの値にはWARN_RANGE_LIST_KEY_FMTの形式のキーを持っている。
                'キーに対応する値が既に検索済の物であればその値をそのまま使う
                'キーに対応する値自体が存在しなければ、キーに対応する行による出力予定の警告メッセージは対象なしであるため何もしない
                If dicWarnRangeList.ContainsKey(strKeyWords) Then
                    Dim lstWarnRange As List(Of Range) = dicWarnRangeList(strKeyWords)
                    '見た目の段落位置の順に
                    Dim orderdLwr = From r In lstWarnRange Order By r.Start
                    Dim clr As Word.WdColor = clrs(intIdx)
                    For Each rngOne As Range In orderdLwr
                        ' Only the first recorded original highlight of a range is kept, so a
                        ' range coloured twice still returns to its real original.
                        If Not dicOldHighlight.ContainsKey(rngOne) Then
                            dicOldHighlight.Add(rngOne, rngOne.HighlightColorIndex)
                        End If
                        ' The highlight is cleared and a background colour is applied in its
                        ' place.
                        rngOne.HighlightColorIndex = WdColorIndex.wdAuto
                        clsPatStoryW_BL.SetBackGroundPatternColor(rngOne, clr)
                        m_lstTarget.Add(rngOne.Duplicate)
                    Next
                End If
            ElseIf strKeyWords = WARN_SHAPE_KEY Then

                Dim doc As Word.Document = m_oWin.Document
                m_typObj = OBJ_TYPE.Shape
                ' Shapes are kept in the order the Shapes collection returns them and are not
                ' sorted.
                For Each oShp As Word.Shape In doc.Shapes
                    'インライン図形は対象外
                    If TypeOf oShp Is Word.InlineShape Then Continue For
                    'Range単位とは異なり、重複データはないと仮定する
                    m_lstTarget.Add(oShp)
                Next
            Else
                Const WARN_MSG_FMT As String = "特許庁規定外文字が入力されています。" & vbCrLf & "（{0}）"

                ' With no keywords, the row's item name is searched instead.
                If strKeyWords = "" Then strKeyWords = strTarget
                strKeyWords = clsUtil.TrimMultiLine(strKeyWords)

                Dim aryExcept() As String = Nothing
                ' Empty entries are dropped; if none remain, no exception ranges are collected.
                aryExcept = Split(strExeptWords, vbTab).Where(Function(c) c <> "").ToArray()
                If aryExcept.Length = 0 Then
                    aryExcept = Nothing
                End If
                ' Byte matching is used only when the message starts with the part of WARN_MSG_FMT
                ' before its first whitespace.
                Dim blnMatchByte As Boolean = Regex.IsMatch("" & strMsg, "^" & Regex.Replace(WARN_MSG_FMT, "\s[\s\S]+$", ""))


                Dim lstExcept As New List(Of Range)

                ' Occurrences of the exception words are gathered from each listed section and
                ' checked against every hit below.
                If aryExcept IsNot Nothing Then
                    For Each strDocID As String In aryID
                        Dim rngSec As Range = m_dicSecRange(strDocID)
                        lstExcept.AddRange(GetKeyWordsRange(rngSec, aryExcept, blnMatchByte))
                    Next
                End If
                Dim lstAlloTarget As New List(Of Range)

                Dim dicTargets As New Dictionary(Of String, List(Of Range))
                ' Each line of the keywords forms one colour group, and tabs separate the keywords
                ' within a line.
                Dim aryLine() As String = Split(strKeyWords, vbLf)


                Dim lstKeywordChild As New List(Of List(Of String))
                'まず、キーワードを行と行の中にあるタブに分ける。その個々に対するRangeのリストをディクショナリーにする
                'その後、行ごとの空き文字のリストに仕分ける
                For Each strKeyLine As String In aryLine
                    Dim lstParents As New List(Of String)
                    lstKeywordChild.Add(lstParents)
                    Dim aryKeyword() As String = Split(Trim(strKeyLine), vbTab)
                    For Each strKeyword As String In aryKeyword
                        Dim strOne As String = strKeyword
                        '半角カナに限り、ワイルドカードで検索するように変更
                        If blnMatchByte AndAlso Regex.IsMatch("" & strOne, "^[･-ﾟ]+$") Then
                            strOne = HALF_KANA_PTN
                        End If

                        ' A keyword appearing in several lines is kept only under the first of
                        ' them and takes that line's colour; empty keywords are skipped.
                        If strOne <> "" AndAlso Not dicTargets.ContainsKey(strOne) Then
                            lstParents.Add(strOne)
                            dicTargets.Add(strOne, New List(Of Range))
                        End If
                    Next
                Next
                '除外キーワード以外、キャプション※以外を対象としたアウトラインジャンプ

                Dim lstUnique As IEnumerable(Of String) = From key In (From sca In dicTargets Order By sca.Key.Length Descending) Select key.Key
                'キャプション名が無いときなど、数秒待たせることが多いので、レスポンスが劣化する可能性がある
                Dim dicSectionRange As Dictionary(Of String, Range) = m_dicSecRange

                For Each strKeyword As String In lstUnique

                    For Each strDocID As String In aryID

                        If dicSectionRange.ContainsKey(strDocID) Then
                            Dim rngSection As Range = dicSectionRange(strDocID)
                            'この文書ページの範囲から取り出す
                            For Each rngOne As Range In GetKeyWordsRange(rngSection, New String() {strKeyword}, blnMatchByte)
                                Dim strCode As String = "" & rngOne.Text

                                ' A hit is rejected when it lies inside an exception occurrence
                                ' whose text differs from the hit, or inside an already accepted
                                ' hit. For example, once "ABC" at 10-13 is accepted, "B" at 11-12
                                ' is skipped.
                                If Not lstExcept.Exists(Function(x) Not (strCode = "" & x.Text OrElse rngOne.Start < x.Start OrElse rngOne.End > x.End)) _
                                    AndAlso Not lstAlloTarget.Exists(Function(x) Not (rngOne.Start < x.Start OrElse rngOne.End > x.End)) _
                                Then
                                    lstAlloTarget.Add(rngOne)
                                    Dim lstDicSameKey As List(Of Range) = dicTargets(strKeyword)
                                    'ここで重複なし
                                    lstDicSameKey.Add(rngOne)
                                End If
                            Next
                        End If
                    Next
                Next
                '1行中で親キーワードがある物とない物があった場合の正確な色付けができない
                For Each lstChild As List(Of String) In lstKeywordChild

                    If lstChild.Count > 0 Then
                        ' Wraps back to the first colour after the last.
                        If intIdx >= clrs.Length Then intIdx = 0
                        Dim clr As Word.WdColor = clrs(intIdx)

                        For Each strKeyword As String In lstChild
                            Dim lstHighlight As List(Of Range) = dicTargets(strKeyword)
                            For Each rngOne As Range In lstHighlight

                                If Not dicOldHighlight.ContainsKey(rngOne) Then
                                    dicOldHighlight.Add(rngOne, rngOne.HighlightColorIndex)
                                End If

                                rngOne.HighlightColorIndex = WdColorIndex.wdAuto
                                clsPatStoryW_BL.SetBackGroundPatternColor(rngOne, clr)

                                m_lstTarget.Add(rngOne)
                            Next
                        Next
                        intIdx += 1
                    End If
                Next
                ' When nothing is found, the start of each listed section becomes a target, so the
                ' jump still lands somewhere.
                If m_lstTarget.Count = 0 Then
                    'キーワード検索でヒットしない場合『対象なし』になってしまうため、
                    '対象範囲の最初でにカーソルをおく
                    For Each strDocID As String In aryID
                        If dicSectionRange.ContainsKey(strDocID) Then
                            Dim rngSection As Range = dicSectionRange(strDocID)
                            If rngSection IsNot Nothing Then
                                Dim rngEntry As Range = rngSection.Duplicate()
                                rngEntry.Collapse(WdCollapseDirection.wdCollapseStart)
                                m_lstTarget.Add(rngEntry)
                            End If
                        End If
                    Next
                End If
            End If
            ' Range targets are sorted by start, so Prev and Next follow document order. The first
            ' Skip then moves to the first target.
            If m_lstTarget.Count > 0 Then
                m_intIdx = -1
                If m_typObj = OBJ_TYPE.Range Then
                    Dim newLstTarget As New List(Of Object)
                    newLstTarget.AddRange((From r As Range In m_lstTarget Order By r.Start))
                    m_lstTarget = newLstTarget
                End If

                Skip()
            End If

        End Sub

        ''' <summary>
        ''' Moves forward or backward one target, wrapping at both ends: backward from index 0 goes
        ''' to the last target, forward from the last goes to 0.
        ''' </summary>
        Public Sub Skip(Optional ByVal blnBackWard As Boolean = False)
            If m_lstTarget.Count = 0 Then Exit Sub
            Dim intIdx As Integer

            Dim intMaxIdx As Integer = m_lstTarget.Count - 1
            intIdx = m_intIdx

            If blnBackWard Then
                '後方検索
                intIdx -= 1
                If intIdx < 0 Then
                    intIdx = intMaxIdx
                End If
            Else
                intIdx += 1

                If intIdx > intMaxIdx Then
                    intIdx = 0
                End If
            End If
            m_intIdx = intIdx

            Dim objTarget As Object = m_lstTarget(m_intIdx)
            If m_typObj = OBJ_TYPE.Shape Then
                Dim oShp As Word.Shape = CType(objTarget, Word.Shape)
                ' A shape is scrolled into view and selected as a whole.
                m_oWin.ScrollIntoView(oShp)
                oShp.Select()
            ElseIf m_typObj = OBJ_TYPE.Range Then
                ' A collapsed copy places the caret at the start of the hit, leaving the stored
                ' range and its colouring unchanged.
                Dim rngEntry As Range = CType(objTarget, Range).Duplicate()
                rngEntry.Collapse(WdCollapseDirection.wdCollapseStart)
                m_oWin.ScrollIntoView(rngEntry)
                rngEntry.Select()
            End If
        End Sub
    End Class
End Class

' Scans the text of a Word document window and shows word counts, variant spellings, repeats and
' units in grids on a modeless dialog. The constructor keeps the window, builds a highlight
' skipper for it, initialises and calls SetForm. SetForm shows a wait form and calls
' SetFormFluctuation, which reads the whole text once, fills every list from it and then binds
' each grid. Control events check m_blnLoaded, which only the Shown event sets, so they do nothing
' until the dialog is on screen. Closing goes through the IME controller m_mdc, not through the
' form directly.
Imports System.Windows.Forms
Imports WordApp = Microsoft.Office.Interop.Word.Application
Imports Microsoft.Office.Interop.Word
Imports System.ComponentModel

Partial Public Class dlgCheckDocWordsS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created together with the dialog, so a single preview dialog instance goes with each check
    ''' dialog.
    ''' </summary>
    Dim m_dlgPrintPreview As New dlgPrintPreview_W
    Dim m_blnCloseWithTree As Boolean = True
    ''' <summary>
    ''' CurrentDependRootList hands out this same list object, so callers read and change the
    ''' dialog's own list.
    ''' </summary>
    Dim m_lstCurrentDependRoot As List(Of Integer) = New List(Of Integer)
    Dim m_blnDoubleClick As Boolean = False
    Dim m_intScrollPos As Integer = 0
    ''' <summary>
    ''' Set only in the Shown handler; the control event handlers exit while it is False.
    ''' </summary>
    Dim m_blnLoaded As Boolean = False
    Dim m_blnRequireAutoScroll As Boolean = False
    Dim m_intTreePrintPageCnt As Integer = 0
    Dim m_lstPrintPageInfo As New List(Of TreePrintPageInfo)
    Dim m_intWarnPrintPageCnt As Integer = 0
    Dim m_intWarnPrintIndex As Integer = 0
    ''' <summary>
    ''' True only while SetForm's Try block runs; the Finally block resets it even when an exception
    ''' escapes.
    ''' </summary>
    Dim m_blnLoading As Boolean = False

#Region " Windows フォーム デザイナで生成されたコード "

    ' メモ  変更には次のプロシージャが必要です
    ' : Windows フォーム デザイナを使用して変更できます。 
    ' その手順には、コード エディタを使わないでください。

    Public Sub New(ByVal oWin As Window)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ' Set window
        m_oWin = oWin
        ' The Prev and Next buttons move through highlighted ranges of this same window with this
        ' skipper.
        m_skp = New HilightRangeSkipper(m_oWin)
        SetInit()
        ' If SetForm reports failure, the constructor returns here, so Ready stays False and m_mdc
        ' is never created.
        If SetForm() = False Then
            Exit Sub
        End If
        m_blnReady = True

        ' * テキスト・ボックスのＩＭＥ制御を行うカスタムコントローラー 2015.05.22
        m_mdc = New clsPatStoryW_BL.ModelessDlgIMECtrl(Me, txtDmy, m_oWin)
        ' The IME controller wraps this form and txtDmy, and the form's closing is handled through
        ' its FormClosing event.
        AddHandler m_mdc.FormClosing, AddressOf mdc_FormClosing

    End Sub

#End Region

    ''' <summary>
    ''' Set to True only after SetForm succeeds in the constructor; the Ready property exposes it.
    ''' </summary>
    Dim m_blnReady As Boolean = False

    ''' <summary>
    ''' Returns the live list, not a copy.
    ''' </summary>
    Public ReadOnly Property CurrentDependRootList() As List(Of Integer)
        Get
            Return m_lstCurrentDependRoot
        End Get
    End Property


    Public ReadOnly Property Ready() As Boolean
        Get
            Return m_blnReady
        End Get
    End Property

    Public ReadOnly Property FormPosInfoExist() As Boolean
        Get
            Return m_blnFormPosInfoExist
        End Get
    End Property

    Public ReadOnly Property WordWindow() As Window
        Get
            Return m_oWin
        End Get
    End Property
    ''' <summary>
    ''' Cleared and rebuilt on every SetFormFluctuation call, ordered by count from highest to
    ''' lowest.
    ''' </summary>
    Dim m_lstWordData As New List(Of WordGridData)
    Dim m_lstRepeat As New List(Of String)
    Dim m_lstSimilarWord As New List(Of SimilarWordInfo)
    Dim m_dicSimBaseWordInfo As New Dictionary(Of String, Boolean)
    Dim m_lstSelectedCell As New List(Of DataGridViewCell)
    ''' <summary>
    ''' Starts at 0; nothing in this file changes it.
    ''' </summary>
    Dim m_intEllipsisWidth As Integer = 0

    ''' <summary>
    ''' Set whole form.
    ''' </summary>
    Public Function SetForm() As Boolean
        ' Hilight
        ClearHilight()

        '# 347
        m_oWin.View.ShowRevisionsAndComments = False

        'frmProgress
        Dim frm As frmWait = Nothing

        ' The wait form gets this dialog as its owner and is painted at once, because the scan
        ' that follows keeps the UI thread busy.
        frm = New frmWait(Me)
        frm.ShowMsg("処理中．．．", False)
        frm.Update()

        ' There is no Catch block, so an exception goes up to the caller, such as cmdSetUp_Click,
        ' whose handler shows it; the wait form is still closed.
        Try
            m_blnLoading = True

            'Unit
            m_lstUnitValue = Nothing

            'get data
            Dim blnNotAllMatched As Boolean 'True if there are more than two unmatched fluctuation and all matched check is not checked
            Dim blnSpecialMode As Boolean = False 'True if special search mode

            'Not AllMatched
            blnNotAllMatched = False

            'Variants
            SetFormFluctuation()

            Return True

        Finally
            ' Closes the wait form only if it is still open, so Close is not called on a form that
            ' is already closed.
            If clsUtil.IsFormClosed(frm) = False Then
                frm.Close()
            End If
            ' Gives focus back to the dialog once the wait form goes away.
            Me.Activate()
            m_blnLoading = False
        End Try

    End Function

    Public Sub SetFormFluctuation()

        ' Repaints the dialog before the long text scan starts.
        Me.Update()

        '# 33
        m_lstWordData.Clear()

        Dim lstWF As List(Of WordGridData)
        Dim lstFluct As List(Of WordGridData)

        ' The full text is read once and passed on to both the repeat search and the unit search.
        Dim strAllText As String = m_oWin.Document.Content.Text
        Dim rslt As clsPatStory_DocCommon.TextWordList = clsPatStory_DocCommon.GetTextWordList(strAllText, True, True, Nothing)
        ' The counts are sorted from highest to lowest; for example, if a word appears 5 times and
        ' another 2 times, the first is placed ahead of the second.
        m_lstWordData.AddRange((From C As clsPatStory_Common_BL.WordCountInfo In rslt.WordCountList Order By C.Count Descending Select New WordGridData(C.Word, C.Count)).ToList)

        ' Only words longer than one character and without an ordinal prefix (第1の…) are searched
        ' for repeats and variants.
        lstWF = m_lstWordData.FindAll(Function(x) x.Word.Length > 1 AndAlso x.WordWithoutOrdinal = x.Word)

        'repeat
        SetRepeatList(lstWF, strAllText)

        'Fluctuation
        lstFluct = (From W As WordGridData In lstWF Where W.Fluctuation > 1 Order By W.Fluctuation).ToList
        ' Only words of the checked length are kept, shortest first.
        SetFluctuationList(lstFluct)

        'Unit
        SetUnitList(strAllText)

        'Bind data to grid
        'Words
        SetdgvWords()

        'Fluctuation.
        SetdgvFluctuation()

        'Repeat
        SetdgvRepeat()

        'Unit
        SetdgvUnit()

    End Sub

#Region " control events "

    ''' <summary>
    ''' Only reads the add-in global; an exception from that read is shown to the user rather than
    ''' stopping the load.
    ''' </summary>
    Private Sub dlgCheckClaim_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim addIn As ThisAddIn_Spw = Globals.ThisAddIn_Spw
        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.dlgCheckClaim_Load", ex)

        End Try
    End Sub

    ''' <summary>
    ''' From this point on, changes to combos, check boxes and radio buttons rebuild the grids.
    ''' </summary>
    Private Sub dlgCheckClaim_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            m_blnLoaded = True

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.dlgCheckClaim_Shown", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the current document text to the search-settings dialog; only an OK result rescans
    ''' and rebuilds every list, and the Using block disposes the modal dialog.
    ''' </summary>
    Private Sub cmdSetUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetUp.Click
        Try
            'Return
            If m_blnLoaded = False Then Exit Sub

            'Get all text
            Dim strAllText As String = m_oWin.Document.Content.Text

            'Show dialog
            Using dlg As New dlgSearchWordsInfoS(strAllText)
                If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    SetForm()
                End If
            End Using


        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.cmdSetUp_Click", ex)

        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both buttons; the sender tells which way to move (cmdPrev goes back), and
    ''' nothing happens if no skipper exists.
    ''' </summary>
    Private Sub cmdPrevNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click, cmdNext.Click
        Try
            If (m_skp Is Nothing) = False Then
                Dim blnPrevious As Boolean = sender.Equals(cmdPrev)
                m_skp.Skip(blnPrevious)
            End If

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.cmdPrevNext_Click", ex)

        End Try

    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Try
            'Apply
            RefreshForm()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.cmdRefresh_Click", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Closing through the IME controller lets it run its own FormClosing handling before the form
    ''' goes away.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            m_mdc.Close()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.cmdClose_Click", ex)

        End Try
    End Sub

    ''' <summary>
    ''' A right-click clears the selection and selects the first cell of the clicked row, so later
    ''' actions apply to that row; clicks on the header (row -1) are ignored.
    ''' </summary>
    Private Sub dgvWords_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        Dim dgv As DataGridView = CType(sender, DataGridView)
        Try
            If e.RowIndex < 0 Then Return

            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                dgv.ClearSelection()
                dgv.Rows(e.RowIndex).Cells(0).Selected = True

            End If

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckClaim.dgvWords_CellMouseDown", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Changing the condition rebinds only the words grid; the other grids stay as they are.
    ''' </summary>
    Private Sub cboTarget_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCondition.SelectedIndexChanged
        Try
            If m_blnLoaded = False Then Exit Sub

            SetdgvWords()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cboTarget_SelectedIndexChanged", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Only sorts the words grid again; the data is not rebuilt.
    ''' </summary>
    Private Sub cboSort_WordsSpec_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSort_WordsSpec.SelectedIndexChanged
        Try
            If m_blnLoaded = False Then Exit Sub

            SortWordsSpecGrid()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cboSort_WordsSpec_SelectedIndexChanged", ex)

        End Try
    End Sub

    ''' <summary>
    ''' The sort order is applied by rebinding the fluctuation grid.
    ''' </summary>
    Private Sub cboSort_Fluctuation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSort_Fluctuation.SelectedIndexChanged
        Try
            If m_blnLoaded = False Then Exit Sub

            SetdgvFluctuation()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.cboSort_Fluctuation_SelectedIndexChanged", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the highlight controls first, then recolours the grid rows to match the
    ''' new state.
    ''' </summary>
    Private Sub chkHilight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHilight.CheckedChanged
        Try
            If m_blnLoaded = False Then Exit Sub

            'Apply
            SetHilightCtrlEnabled()

            SetGridRowBackColor()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.chkHilight_CheckedChanged", ex)

        End Try
    End Sub

    ''' <summary>
    ''' A shared handler for five filter check boxes; turning on chkUnmatchPart first clears the
    ''' difference-search options, then every dependent control's enabled state is refreshed before
    ''' the grid is rebound.
    ''' </summary>
    Private Sub chkFluctuation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUnmatchPart.CheckedChanged, chkOnlyKanjiKatakana.CheckedChanged, chkIgnoreUnmatchSymbol.CheckedChanged, chkShowWordLengthDiff.CheckedChanged, chkOnlyHilight.CheckedChanged
        Try
            If m_blnLoaded = False Then Exit Sub

            Dim chk As System.Windows.Forms.CheckBox = CType(sender, System.Windows.Forms.CheckBox)
            If chk.Equals(chkUnmatchPart) AndAlso chk.Checked = True Then
                UncheckDiffSearchItems()
            End If
            'Apply
            SetLengthDiffCtrlEnabled()
            SetUnmatchPartCtrlEnabled()
            SetOnlyKanjiKatakanaCtrlEnabled()

            SetdgvFluctuation()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.chkFluctuation_CheckedChanged", ex)

        End Try
    End Sub
    ''' <summary>
    ''' Each radio switch raises CheckedChanged for both the button turned off and the one turned
    ''' on, so the grid can be rebound twice; nothing happens while the parent check box is off.
    ''' </summary>
    Private Sub rdoKanjiKatakana_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoKanjiKatakana.CheckedChanged, rdoOnlyKanji.CheckedChanged, rdoOnlyKatakana.CheckedChanged
        Try
            If m_blnLoaded = False OrElse chkOnlyKanjiKatakana.Checked = False Then Exit Sub

            SetdgvFluctuation()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.rdoKanjiKatakana_CheckedChanged", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the Kanji/Katakana radios: it only takes effect while chkUnmatchPart is
    ''' checked.
    ''' </summary>
    Private Sub rdoUnmatchPart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoUnmatchLast.CheckedChanged, rdoUnmatchFirst.CheckedChanged, rdoUnmatchMiddle.CheckedChanged
        Try
            If m_blnLoaded = False OrElse chkUnmatchPart.Checked = False Then Exit Sub

            SetdgvFluctuation()

        Catch ex As Exception
            clsPatStory_Msg.ShowErr(Me, "dlgCheckSpecWord.rdoUnmatchPart_CheckedChanged", ex)

        End Try
    End Sub

#End Region

    'HilightMax, Color
    Dim m_ARY_COLOR2() As WdColor = New WdColor() { _
                            WdColor.wdColorYellow, _
                            WdColor.wdColorTurquoise, _
                            WdColor.wdColorPaleBlue, _
                            WdColor.wdColorAqua, _
                            WdColor.wdColorLightTurquoise, _
                            WdColor.wdColorLightOrange, _
                            WdColor.wdColorPlum, _
                            WdColor.wdColorRed, _
                            WdColor.wdColorPink, _
                            WdColor.wdColorLavender, _
                            WdColor.wdColorLime, _
                            WdColor.wdColorLightGreen, _
                            WdColor.wdColorSeaGreen, _
                            WdColor.wdColorGray40}

    ''' <summary>
    ''' Read through FormPosInfoExist; nothing in this file sets it, so it keeps its starting value
    ''' of False here.
    ''' </summary>
    Dim m_blnFormPosInfoExist As Boolean = False
End Class

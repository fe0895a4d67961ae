' Holds helper types the outer class uses to locate items and claims in a Word document, to turn
' bracket-labelled application data into formatted per-item text blocks, and to tie a modeless
' dialog to a Word window. ItemRangeInfo splits an item's range into a name part and a trimmed
' text part by running Word's Find from the range start. AppItemInfo parses each line into an
' AppItemRow, uses AppSubItemInfo to check that each ID's sub-items repeat in one fixed cycle, and
' then builds column-aligned text per ID. ModelessDlgIMECtrl turns the IME on for a control
' whenever its form is deactivated, and closes the form through one path that raises its own
' FormClosing, whether the user or the document's shutdown starts it. CommentEtcControl keeps
' per-window SuspendShowCommentsEtc entries and calls Resume only when a window's last entry is
' removed.
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class clsPatStoryW_BL


    ''' <summary>
    ''' Read-only holder pairing a claim number with the Word ranges of its title and its text; the
    ''' ranges are stored as passed, not duplicated.
    ''' </summary>
    Class ClaimNoRange
        Private m_intClaimNo As Integer
        Private m_rngTitle As Word.Range
        Private m_rngText As Word.Range
        Public Sub New(ByVal intClaimNo As Integer, _
                       ByVal rngTitle As Word.Range, _
                       ByVal rngText As Word.Range)
            m_intClaimNo = intClaimNo
            m_rngTitle = rngTitle
            m_rngText = rngText
        End Sub
        Public ReadOnly Property ClaimNo() As Integer
            Get
                Return m_intClaimNo
            End Get
        End Property
        Public ReadOnly Property TitleRange() As Word.Range
            Get
                Return m_rngTitle
            End Get
        End Property
        Public ReadOnly Property TextRange() As Word.Range
            Get
                Return m_rngText
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Read-only record of an item's ID, name, range index and number; Number stays -1 when the
    ''' caller gives none.
    ''' </summary>
    Class ItemIndexInfo
        Private m_strID As String
        Private m_strItemName As String
        Private m_intIdx As Integer
        Private m_intNumber As Integer
        Public Sub New(ByVal strID As String, _
                       ByVal strItemName As String, _
                       ByVal intIdx As Integer, _
                       Optional ByVal intNumber As Integer = -1)
            m_strID = strID
            m_strItemName = strItemName
            m_intIdx = intIdx
            m_intNumber = intNumber
        End Sub
        Public ReadOnly Property ID() As String
            Get
                Return m_strID
            End Get
        End Property
        Public ReadOnly Property ItemName() As String
            Get
                Return m_strItemName
            End Get
        End Property
        Public ReadOnly Property RangeIndex() As Integer
            Get
                Return m_intIdx
            End Get
        End Property
        Public ReadOnly Property Number() As Integer
            Get
                Return m_intNumber
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Splits an item's range into the name and the text after it. With an empty ID the whole range
    ''' becomes TextRange and ItemRange and NameRange are Nothing. Otherwise, when the name is not
    ''' found inside the range, NameRange and TextRange are Nothing and ItemRange stays as passed.
    ''' </summary>
    Class ItemRangeInfo
        Public Enum RANGE_TYPE As Integer
            All = 0
            Name = 1
            Text = 2
        End Enum

        Private m_strID As String
        Private m_strItemName As String
        Private m_intNumber As Integer
        Private m_rngItem As Word.Range
        Private m_rngName As Word.Range
        Private m_rngText As Word.Range

        Public Sub New(ByVal strID As String, _
                       ByVal strItemName As String, _
                       ByVal rngItem As Word.Range, _
                       Optional ByVal intNumber As Integer = -1)
            m_strID = strID
            m_strItemName = strItemName
            ' This branch never touches the selection, and Number is not set here, so it reads 0
            ' rather than -1.
            If m_strID = "" Then
                m_rngName = Nothing
                m_rngItem = Nothing
                m_rngText = rngItem.Duplicate
            Else
                m_rngItem = rngItem
                m_intNumber = intNumber
                Dim win As Word.Window = m_rngItem.Document.ActiveWindow
                Dim app As Word.Application = win.Application
                Dim sel As Word.Selection = win.Selection
                Dim wkRng As Word.Range = sel.Range
                Dim rngTmp As Word.Range
                ' Only the start of the user's selection is kept; Finally selects this collapsed
                ' range, so a selection that had length comes back as a caret at its start.
                wkRng.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                ' Screen updating stays off while the selection jumps around and is switched back
                ' on in Finally even if Find throws.
                app.ScreenUpdating = False
                Try
                    rngTmp = m_rngItem.Duplicate
                    ' Find starts at the item start and searches forward as literal text without
                    ' wrapping, so the first occurrence of the name at or after that point is
                    ' taken.
                    rngTmp.Collapse(Word.WdCollapseDirection.wdCollapseStart)
                    rngTmp.Select()
                    ' Find works on win.Selection, and a successful Execute moves that selection
                    ' onto the hit, which is why win.Selection.Range is read as the name range.
                    Dim findObject As Word.Find = win.Selection.Find
                    findObject.MatchWildcards = False
                    findObject.Wrap = Word.WdFindWrap.wdFindStop
                    findObject.Forward = True
                    findObject.Text = m_strItemName
                    m_rngName = Nothing
                    ' When the whole item is just the name, Find is skipped; TextRange then ends
                    ' up empty at the item end.
                    If m_rngItem.Text = m_strItemName Then
                        m_rngName = m_rngItem.Duplicate
                    Else
                        ' A hit that runs past the item end belongs to later text and is ignored,
                        ' leaving NameRange Nothing.
                        If findObject.Execute AndAlso win.Selection.Range.End <= m_rngItem.End Then
                            m_rngName = win.Selection.Range
                        End If
                    End If
                    If m_rngName IsNot Nothing Then
                        '項目名称の下まで選択
                        m_rngText = m_rngItem.Duplicate
                        m_rngText.SetRange(m_rngName.End, m_rngItem.End)
                        Dim strText As String
                        Dim m As Match
                        Dim m1 As Match
                        Dim intCount As Integer
                        strText = m_rngText.Text
                        ' Leading and trailing white space is trimmed by counting it in the text
                        ' and moving the range ends. A full-width space directly before a
                        ' non-space character is first swapped for a marker so it counts as text
                        ' and survives as an indent. For CR, two full-width spaces and X, the
                        ' marker replaces the second space, the leading run is CR plus one space,
                        ' and the start moves by 2.
                        strText = Regex.Replace("" & strText, "　([^\s])", "＠＄＃＆％＃＆％＄＃＠$1")
                        m1 = Regex.Match("" & strText, "^\s+")
                        If m1.Success Then
                            intCount = m1.Length
                            m_rngText.SetRange(m_rngText.Start + intCount, m_rngText.End)
                        End If
                        ' Markers become full-width spaces again before the trailing count, so
                        ' that count is measured on the original characters and matches the range.
                        strText = Replace(strText, "＠＄＃＆％＃＆％＄＃＠", "　")
                        m = Regex.Match("" & strText, "\s+$")
                        If m.Success Then
                            intCount = m.Length
                            m_rngText.SetRange(m_rngText.Start, m_rngText.End - intCount)
                        End If
                        ' The item range is narrowed to run from the name start to the trimmed
                        ' text end, dropping anything before the name and the trailing white
                        ' space.
                        m_rngItem.SetRange(m_rngName.Start, m_rngText.End)
                    End If
                Finally
                    wkRng.Select()
                    app.ScreenUpdating = True
                End Try
            End If
        End Sub
        Public ReadOnly Property ID() As String
            Get
                Return m_strID
            End Get
        End Property
        Public ReadOnly Property ItemName() As String
            Get
                Return m_strItemName
            End Get
        End Property
        Public ReadOnly Property Number() As Integer
            Get
                Return m_intNumber
            End Get
        End Property
        Public ReadOnly Property ItemRange() As Word.Range
            Get
                Return m_rngItem
            End Get
        End Property
        Public ReadOnly Property NameRange() As Word.Range
            Get
                Return m_rngName
            End Get
        End Property
        Public ReadOnly Property TextRange() As Word.Range
            Get
                Return m_rngText
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Parses application data, one 【name】【sub-name】value entry per line, into text blocks keyed by
    ''' item ID. On the first line that fails, ErrMsg gets that line and the constructor returns at
    ''' once, so ItemTextDic and ItemOrderList stay empty; check ErrMsg first.
    ''' </summary>
    Class AppItemInfo
        Private m_dicItemText As New Dictionary(Of String, String)
        Private m_strErrMsg As String = ""
        Private m_lstItemOrder As New List(Of String)
        ''' <summary>
        ''' Starts at None and is merged with each valid row's type through MargeTokuJitsuType
        ''' during parsing.
        ''' </summary>
        Private m_typTJ As clsPatStory_DocCommon.TOKU_JITSU_TYPE = clsPatStory_DocCommon.TOKU_JITSU_TYPE.None
        Public Property TokuJitsuType() As clsPatStory_DocCommon.TOKU_JITSU_TYPE
            Get
                Return m_typTJ
            End Get
            Set(ByVal value As clsPatStory_DocCommon.TOKU_JITSU_TYPE)
                m_typTJ = value
            End Set
        End Property
        Public Sub New(ByVal strDataText As String)
            Dim strTrimText As String = clsUtil.TrimMultiLine(strDataText)
            Dim cのメンバrow As AppItemRow
            Dim varData() As String
            Dim dicAppItem As New Dictionary(Of String, List(Of AppItemRow))
            Dim lstSubInfo As New List(Of AppSubItemInfo)
            ' A missing addressee or fee line gets a default appended, so these items are parsed
            ' even when the input omits them.
            If InStr(strTrimText, "【あて先】") = 0 Then
                strTrimText = strTrimText & vbCrLf & "【あて先】特許庁長官殿"
            End If
            If InStr(strTrimText, "【納付金額】") = 0 Then
                strTrimText = strTrimText & vbCrLf & "【手数料の表示】【納付金額】14000"
            End If
            strTrimText = clsUtil.ConvCrLfToLf(strTrimText)
            varData = Split(strTrimText, vbLf)

            Dim strIDBefore As String = ""
            Dim strLine As String
            Dim intIdx As Integer = 0
            Dim strTrim As String
            For Each strLine In varData
                strTrim = Trim(strLine)
                ' Blank lines are skipped and do not break an ID's run.
                If strTrim = "" Then
                    Continue For
                End If
                cのメンバrow = New AppItemRow(strTrim)
                If cのメンバrow.Available = True Then
                    Dim strID As String = cのメンバrow.ID
                    Dim strSubName As String = cのメンバrow.SubName
                    ' intIdx is the position expected next in the ID's sub-item cycle; it restarts
                    ' at 0 whenever the ID differs from the previous line, so each run of one ID
                    ' must begin with its first sub-item.
                    If strID <> strIDBefore Then
                        intIdx = 0
                    End If
                    ' AppSubItemInfo learns each ID's sub-item sequence from its first lines:
                    ' sub-names are appended until one repeats or an empty one appears, which sets
                    ' Fill. After that the list is fixed and every row must match it in cycle.
                    Dim cのメンバsub As AppSubItemInfo _
                            = lstSubInfo.Find(Function(x As AppSubItemInfo) _
                                                  x.ID = strID)
                    If cのメンバsub Is Nothing Then
                        cのメンバsub = New AppSubItemInfo(strID)
                        lstSubInfo.Add(cのメンバsub)
                    End If
                    Dim lstSubItem As List(Of String) = cのメンバsub.SubItemList
                    ' Once the sequence is fixed, a sub-name outside it is an error.
                    If cのメンバsub.Fill = True Then
                        If Not (lstSubItem.Contains(strSubName)) Then
                            m_strErrMsg = clsUtil.GetStringFormat("不正なデータがあります。" & vbCrLf & "{0}", _
                                                                  strLine)
                            Exit Sub
                        End If
                    Else
                        ' A repeated sub-name ends the learning phase. With sub-names A, B, A the
                        ' list becomes [A, B]; the third row sets Fill, matches position 0 and
                        ' moves intIdx to 1. A, B, B instead fails, since the repeat must restart
                        ' at A.
                        If lstSubItem.Contains(strSubName) Then
                            cのメンバsub.Fill = True
                        Else
                            lstSubItem.Add(strSubName)
                            ' An empty sub-name means the ID has no sub-items, so its list is [""]
                            ' at once and every row forms its own group.
                            If strSubName = "" Then
                                cのメンバsub.Fill = True
                            End If
                        End If
                    End If
                    If cのメンバsub.Fill = True Then
                        ' Past the end of the list the cycle starts over at position 0, so one ID
                        ' can hold several full groups.
                        If intIdx >= lstSubItem.Count Then
                            intIdx = 0
                        End If
                        If strSubName <> lstSubItem.Item(intIdx) Then
                            m_strErrMsg = clsUtil.GetStringFormat("不正なデータがあります。" & vbCrLf & "{0}", _
                                                                  strLine)
                            Exit Sub
                        End If
                        intIdx = intIdx + 1
                    End If
                    ' Rows are grouped by ID in input order; lines of one ID need not be adjacent.
                    Dim lstAppItem As List(Of AppItemRow)
                    If dicAppItem.ContainsKey(strID) Then
                        lstAppItem = dicAppItem.Item(strID)
                    Else
                        lstAppItem = New List(Of AppItemRow)
                        dicAppItem.Add(strID, lstAppItem)
                    End If
                    lstAppItem.Add(cのメンバrow)
                    m_typTJ = clsPatStory_DocCommon.MargeTokuJitsuType(Me.TokuJitsuType, cのメンバrow.TokuJitsuType)
                    strIDBefore = strID
                Else
                    m_strErrMsg = clsUtil.GetStringFormat("不正なデータがあります。" & vbCrLf & "{0}", _
                                                          strLine)
                    Exit Sub
                End If
            Next
            Dim strID1 As String
            ' Builds one text block per ID. Rows are taken in groups of SubItemList.Count; a group
            ' starts with the item name, adds a line per row, and is kept only if at least one of
            ' its values is non-empty. A last group with fewer rows than the list is never
            ' appended.
            For Each strID1 In dicAppItem.Keys
                Dim lstAppItem As List(Of AppItemRow) = dicAppItem.Item(strID1)
                Dim cのメンバsub As AppSubItemInfo _
                         = lstSubInfo.Find(Function(x As AppSubItemInfo) _
                                               x.ID = strID1)
                Dim lstSubItem As List(Of String) = cのメンバsub.SubItemList
                Dim intCountMax As Integer = lstSubItem.Count - 1
                Dim strText As String = ""
                Dim strText1 As String = ""
                Dim blnData As Boolean = False
                Dim intCount As Integer = 0
                For Each row As AppItemRow In lstAppItem
                    Dim strName As String = row.Name
                    Dim strSubName As String = row.SubName
                    ' At a group's first row the header starts with the item name (indented by a
                    ' full-width space for LETTER_NO); with sub-items the name stands on its own
                    ' line.
                    If intCount = 0 Then
                        If strID1 = "LETTER_NO" Then
                            strText1 = strText1 & "　"
                        End If
                        strText1 = strText1 & strName
                        If row.SubName <> "" Then
                            strText1 = strText1 & vbCrLf
                        End If
                    End If

                    Dim strValue As String = row.Value
                    Dim blnValue As Boolean
                    ' blnData turns True at the first non-empty value and stays True for the rest
                    ' of the group; the Integers 0 and 1 convert to False and True.
                    If blnData = False AndAlso strValue = "" Then
                        blnValue = 0
                    Else
                        blnValue = 1
                    End If
                    blnData = blnValue
                    Dim strText2 As String = strName
                    ' With a sub-item, that sub-name becomes the row's label on its own line,
                    ' indented by a full-width space; otherwise the value follows the item name on
                    ' the header line.
                    If strSubName <> "" Then
                        strText1 = strText1 & "　" & strSubName
                        strText2 = strSubName
                    End If
                    ' Labels ending in 日】 hold dates and are reformatted by clsUtil.GetFormatDate
                    ' and widened: ggy年M月d日 by default, yyyy年M月d日 with blnEngraved False for
                    ' PRIORITY_PARIS.
                    If Microsoft.VisualBasic.Right(strText2, 2) = "日】" Then
                        Dim blnEngraved As Boolean = True
                        Dim strFormat As String = "ggy年M月d日"
                        If strID1 = "PRIORITY_PARIS" Then
                            strFormat = "yyyy年M月d日"
                            blnEngraved = False
                        End If
                        strValue = clsUtil.ConvWideChar(clsUtil.GetFormatDate(strValue, strFormat, True, blnEngraved))
                    End If
                    ' Values are aligned at column 12: '.+$' matches the last line of strText1,
                    ' which is padded with full-width spaces to 12 characters. 【あて先】 is 5
                    ' characters, so 7 spaces are added; a label of 12 or more gets none.
                    Dim m1 As Match = Regex.Match("" & strText1, ".+$")
                    If m1.Success Then
                        Dim intLen As Integer = 12 - m1.Length
                        If intLen > 0 Then
                            strText1 = strText1 & clsUtil.RepeatString("　", intLen)
                        End If
                    End If
                    strText1 = strText1 & strValue & vbCrLf
                    intCount = intCount + 1
                    ' A group is complete after SubItemList.Count rows; its text is kept or
                    ' dropped and the per-group state is reset.
                    If intCount > intCountMax Then
                        If blnData = True Then
                            strText = strText & strText1
                        End If
                        strText1 = ""
                        blnData = 0
                        intCount = 0
                    End If
                Next
                ' Trailing white space of the block is removed; an ID whose groups all had empty
                ' values maps to an empty string.
                Dim strText0 As String = Regex.Replace("" & strText, "\s+$", "")
                m_dicItemText.Add(strID1, strText0)

            Next
            ' Fixed ID order for walking ItemTextDic; an ID in this list need not have a
            ' dictionary entry, so lookups should check the key.
            m_lstItemOrder.Add("SEIRI_NO")
            m_lstItemOrder.Add("SPECIAL_NOTE")
            m_lstItemOrder.Add("SUBMIT_DATE")
            m_lstItemOrder.Add("SUBMIT_ADDESSEE")
            m_lstItemOrder.Add("ORIGINAL_APPLICATION")
            m_lstItemOrder.Add("IPC")
            m_lstItemOrder.Add("INVENTOR")
            m_lstItemOrder.Add("APPLICANT")
            m_lstItemOrder.Add("AGENT")
            m_lstItemOrder.Add("AGENT_APPOINT")
            m_lstItemOrder.Add("PRIORITY")
            m_lstItemOrder.Add("PRIORITY_PARIS")
            m_lstItemOrder.Add("FEE_PAYMENT")
            m_lstItemOrder.Add("DOC_LIST")

        End Sub
        Public ReadOnly Property ItemTextDic() As Dictionary(Of String, String)
            Get
                Return m_dicItemText
            End Get
        End Property
        Public ReadOnly Property ErrMsg() As String
            Get
                Return m_strErrMsg
            End Get
        End Property
        Public ReadOnly Property ItemOrderList() As List(Of String)
            Get
                Return m_lstItemOrder
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Parses one line into name, optional sub-name and value, then looks the name up in
    ''' m_dtDocKeyword. Available is True only when a row has DOC_ID APPLICATION, KEYWORD equal to
    ''' the name and APP_ITEM 1.
    ''' </summary>
    Private Class AppItemRow
        Private m_strID As String = ""
        Private m_strName As String = ""
        Private m_strSubName As String = ""
        Private m_strValue As String = ""
        Private m_blnAvailable As Boolean = False
        Private m_typTJ As clsPatStory_DocCommon.TOKU_JITSU_TYPE = clsPatStory_DocCommon.TOKU_JITSU_TYPE.None
        Public Sub New(ByVal strLine As String)
            Dim strTrim As String = Trim(strLine)
            ' NAME is the first bracketed label; SUBNAME is greedy, so when a second label follows
            ' directly it runs to the last 】 on the line. 【発明者】【氏名】X gives 【発明者】, 【氏名】 and X.
            Dim m As Match = Regex.Match("" & strTrim, "^(?<NAME>【[^】]+】)(?<SUBNAME>【.+】)?(?<VALUE>.*)$")
            If m.Success Then
                m_strName = "" & m.Groups("NAME").Value
                m_strSubName = "" & m.Groups("SUBNAME").Value
                m_strValue = "" & m.Groups("VALUE").Value
                ' Not (a <> x OrElse ...) holds only when all three columns equal the wanted
                ' values; the first such row is used.
                Dim r As DataRow = m_dtDocKeyword.AsEnumerable().Where( _
                                             Function(r1 As DataRow) _
                                                    Not (r1("DOC_ID") <> "APPLICATION" _
                                                         OrElse r1("KEYWORD") <> m_strName _
                                                         OrElse r1("APP_ITEM") <> "1")).FirstOrDefault
                If r IsNot Nothing Then
                    m_strID = r("ID")
                    m_blnAvailable = True
                    Dim strTokJit As String = "" & r("IS_TOKKYO")
                    ' IS_TOKKYO 0 and 1 set the row's type; any other value leaves None.
                    Select Case strTokJit
                        Case "0"
                            Me.m_typTJ = clsPatStory_DocCommon.TOKU_JITSU_TYPE.JitsuyoOnly
                        Case "1"
                            Me.m_typTJ = clsPatStory_DocCommon.TOKU_JITSU_TYPE.TokkyoOnly
                    End Select


                End If
            End If
        End Sub
        Public ReadOnly Property Available() As Boolean
            Get
                Return m_blnAvailable
            End Get
        End Property
        Public ReadOnly Property ID() As String
            Get
                Return m_strID
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return m_strName
            End Get
        End Property
        Public ReadOnly Property SubName() As String
            Get
                Return m_strSubName
            End Get
        End Property
        Public ReadOnly Property Value() As String
            Get
                Return m_strValue
            End Get
        End Property
        Public ReadOnly Property TokuJitsuType() As clsPatStory_DocCommon.TOKU_JITSU_TYPE
            Get
                Return m_typTJ
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Per-ID sub-item sequence learned by AppItemInfo; Fill turns True once the sequence is
    ''' complete and fixed.
    ''' </summary>
    Private Class AppSubItemInfo
        Private m_strID As String
        Private m_lstSubItem As New List(Of String)
        Public Sub New(ByVal strID As String)
            m_strID = strID
        End Sub
        Public ReadOnly Property ID() As String
            Get
                Return m_strID
            End Get
        End Property
        Public ReadOnly Property SubItemList() As List(Of String)
            Get
                Return m_lstSubItem
            End Get
        End Property
        Public Property Fill() As Boolean = False

    End Class
    ''' <summary>
    ''' Wraps a raw window handle as IWin32Window, the type WinForms accepts as an owner window.
    ''' </summary>
    Public Class WordWindow
        Implements IWin32Window
        Private m_hWnd As IntPtr
        Public Sub New(ByVal hWnd As IntPtr)
            m_hWnd = hWnd
        End Sub
        Public ReadOnly Property Handle As System.IntPtr Implements IWin32Window.Handle
            Get
                Return m_hWnd
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Watches a modeless form shown over a Word window. SetInit attaches the document's Shutdown
    ''' and the form's Deactivate, FormClosing and FormClosed handlers; CloseForm detaches Shutdown
    ''' and dlg_FormClosed detaches the rest and drops the references.
    ''' </summary>
    Public Class ModelessDlgIMECtrl
        Private m_dlg As Form = Nothing
        Private m_ctrIMECtrl As Control = Nothing
        Private m_oWin As Word.Window = Nothing
        Private m_app As Word.Application = Nothing
        Private m_doc As Microsoft.Office.Tools.Word.Document = Nothing
        ''' <summary>
        ''' m_blnDeactivating blocks re-entry while SetOnWinIME runs inside Deactivate; m_blnClosing
        ''' marks a close started by CloseForm.
        ''' </summary>
        Private m_blnDeactivating As Boolean = False
        Private m_blnClosing As Boolean = False
        'フォームが閉じられたことを表すイベント
        Public Event FormClosing(ByVal sender As Object, ByVal e As EventArgs)
        Public Sub New(ByVal dlg As Form, ByVal ctrIMECtrl As Control, ByVal oWin As Word.Window)
            SetInit(dlg, ctrIMECtrl, oWin)
        End Sub
        Public Sub Close()
            CloseForm()
        End Sub
        Private Sub dlg_Deactivate(ByVal sender As Object, ByVal e As EventArgs)
            If m_blnDeactivating = True Then
                Exit Sub
            End If
            m_blnDeactivating = True
            Try
                SetOnWinIME()
            Finally
                m_blnDeactivating = False
            End Try
        End Sub
        Private Sub dlg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
            ' A user close is cancelled and routed through CloseForm, which sets m_blnClosing and
            ' closes again once this close has ended (a form closed again from its own FormClosing
            ' may be disposed without raising it again). Only that second pass raises FormClosing
            ' to listeners.
            If m_blnClosing = True Then
                RaiseEvent FormClosing(Me, e)
            Else
                e.Cancel = True
                m_dlg.BeginInvoke(New MethodInvoker(AddressOf CloseForm))
            End If
        End Sub
        Private Sub dlg_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
            ' Detaching every form handler here keeps the closed form from calling back into this
            ' object.
            RemoveHandler m_dlg.Deactivate, AddressOf dlg_Deactivate
            RemoveHandler m_dlg.FormClosing, AddressOf dlg_FormClosing
            RemoveHandler m_dlg.FormClosed, AddressOf dlg_FormClosed
            m_dlg = Nothing
            m_ctrIMECtrl = Nothing
            m_oWin = Nothing
        End Sub
        ''' <summary>
        ''' Closing the document closes the form too.
        ''' </summary>
        Private Sub doc_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs)
            CloseForm()
        End Sub
        Private Sub SetInit(ByVal dlg As Form, ByVal ctrIMECtrl As Control, ByVal oWin As Word.Window)
            m_dlg = dlg
            m_ctrIMECtrl = ctrIMECtrl
            m_oWin = oWin
            m_app = m_oWin.Application
            ' Globals.Factory.GetVstoObject gives the VSTO host object for the window's document
            ' so its Shutdown event can be handled.
            m_doc = Globals.Factory.GetVstoObject(CType(m_oWin.Document, Word._Document))
            AddHandler m_doc.Shutdown, AddressOf doc_Shutdown
            AddHandler m_dlg.Deactivate, AddressOf dlg_Deactivate
            AddHandler m_dlg.FormClosing, AddressOf dlg_FormClosing
            AddHandler m_dlg.FormClosed, AddressOf dlg_FormClosed
        End Sub
        Private Sub SetOnWinIME()
            m_ctrIMECtrl.ImeMode = System.Windows.Forms.ImeMode.On
            m_ctrIMECtrl.Focus()
            ' Any error getting Word's active window or passing it to
            ' WordHanleUtility.ActiveWordWindow is ignored; the IME and focus change already made
            ' still stand.
            Try
                Dim win0 As Word.Window = m_app.ActiveWindow
                WordHanleUtility.ActiveWordWindow(win0)
            Catch ex As System.Exception
            End Try
        End Sub
        Private Sub CloseForm()
            ' Any error while detaching Shutdown is ignored so the form still closes.
            Try
                If m_doc IsNot Nothing Then
                    RemoveHandler m_doc.Shutdown, AddressOf doc_Shutdown
                End If
            Catch ex As System.Exception
            End Try
            ' The flag must be set before Close so dlg_FormClosing lets this close through and
            ' raises FormClosing instead of cancelling and posting CloseForm again.
            m_blnClosing = True
            ' Close runs only when clsUtil.IsFormClosed reports the form still open, and the IME
            ' is switched on just before it.
            If clsUtil.IsFormClosed(m_dlg) = False Then
                SetOnWinIME()
                m_dlg.Close()
            End If
        End Sub
    End Class

    Partial Public Class CommentEtcControl
        Private Const ID_TEMP As String = "TEMP_ID"

        ''' <summary>
        ''' One entry per registered target; a window may have several, told apart by name.
        ''' </summary>
        Private m_lstSsc As List(Of SuspendShowCommentsEtc)

        Public Sub New()
            m_lstSsc = New List(Of SuspendShowCommentsEtc)
        End Sub

        ' While a window has any registered target, its revisions and comments stay hidden. Every
        ' entry of a window carries the setting from before the first one, so whichever entry goes
        ' last puts it back.
        Public Sub AddTargetContent(ByVal oWin As Word.Window, ByVal strName As String)
            Dim sscFirst As SuspendShowCommentsEtc = m_lstSsc.Find(Function(x) x.Window.Equals(oWin))
            Dim ssc As New SuspendShowCommentsEtc(oWin, strName)
            If sscFirst IsNot Nothing Then ssc.ShowRevisionsAndComments = sscFirst.ShowRevisionsAndComments
            m_lstSsc.Add(ssc)
        End Sub

        Public Sub RemoveTargetContent(ByVal oWin As Word.Window, ByVal strName As String)
            ' Only the first entry with this window and name is removed; an unknown name does
            ' nothing.
            Dim ssc As SuspendShowCommentsEtc = m_lstSsc.Find(Function(x) x.Window.Equals(oWin) AndAlso x.Name = strName)
            If ssc Is Nothing Then Return
            m_lstSsc.Remove(ssc)
            ' Resume is called on the removed entry only when it was the window's last one;
            ' earlier removals leave the window's display as it is.
            If Not m_lstSsc.Exists(Function(x) x.Window.Equals(oWin)) Then ssc.Resume()
        End Sub

    End Class

End Class

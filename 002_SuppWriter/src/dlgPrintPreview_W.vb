' Shows a maximized modal print preview of a PrintDocument, with page setup, page navigation, zoom
' selection and printing. ShowPrintPreview binds one document to ppc and psd, and the Shown
' handler then calls SetPreview to apply the zoom and go to the first page. The zoom choice lives
' only in the Checked flags of the cmn menu items that SetInit builds: cmiRatio_Click keeps one
' item checked, and SetZoom reads that item back through GetZoomRatio. numPage holds a one-based
' page number and ppc.StartPage holds the matching zero-based index. Printing copies the previewed
' page range into ptd and closes the dialog with OK only when Print ends without cancellation or a
' Win32Exception.
Imports System.Drawing.Printing

''' <summary>
''' 印刷プレビュー･ダイアログ
''' </summary>
Public Class dlgPrintPreview_W
    '----------------------------------------------------------------------------------------------------<Const_C>
    '   定数宣言
    '----------------------------------------------------------------------------------------------------</Const_C>
    Private Const TIP_EXEC_PRINT As String = "印刷を実行します。"       '印刷実行
    Private Const TIP_SET_UP_PAGE As String = "ページ設定を行います。"   'ページ設定実行
    Private Const TIP_SET_RATIO As String = "表示倍率を変更します。"       '表示比率変更

    '----------------------------------------------------------------------------------------------------<Prop_P>
    '   変数宣言（プライベート）
    '----------------------------------------------------------------------------------------------------</Prop_P>
    Private m_pd As PrintDocument = Nothing

    '----------------------------------------------------------------------------------------------------<Prop_P>
    '   変数宣言（publicプロパティ）
    '----------------------------------------------------------------------------------------------------</Prop_P>
    Property PrintCancelled As Boolean = False

    '----------------------------------------------------------------------------------------------------<Method_S>
    '   Publicメソッド
    '----------------------------------------------------------------------------------------------------</Method_S>
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '変数初期化
        Call Me.SetInit()
    End Sub

    ''' <summary>
    ''' プロパティ：印刷ドキュメント
    ''' </summary>
    Property Document() As PrintDocument
        Set(ByVal Value As PrintDocument)
            ' This setter only stores the document for the print button. It does not rebind ppc or
            ' psd, so use ShowPrintPreview when the preview must follow the new document.
            Me.m_pd = Value
        End Set
        Get
            Return Me.m_pd
        End Get
    End Property

    ''' <summary>
    ''' プレビュー画面の表示
    ''' </summary>
    Public Sub ShowPrintPreview(ByVal pd As PrintDocument, _
                                Optional ByVal frmOwner As IWin32Window = Nothing)
        ' The same instance goes to ppc and psd so that page settings changed in psd are what the
        ' next SetPreview redraws.
        Me.m_pd = pd
        Me.ppc.Document = Me.m_pd
        Me.psd.Document = Me.m_pd
        Me.WindowState = FormWindowState.Maximized

        ' Both branches block until the form closes, so DialogResult is readable right after this
        ' call returns.
        If frmOwner Is Nothing Then
            Me.ShowDialog()
        Else
            Me.ShowDialog(frmOwner)
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------<Method_S>
    '   Private（イベントハンドル）
    '----------------------------------------------------------------------------------------------------</Method_S>

    ''' <summary>
    ''' 画面が開いた時
    ''' </summary>
    Private Sub dlgPrintPreview_Shown(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' SetPreview runs on Shown, not in the constructor, because the document is only
            ' attached by ShowPrintPreview.
            Call Me.SetPreview()
        Catch ex As Exception
            ' Failures are reported with this method's name as the location, and the dialog stays
            ' open.
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.dlgPrintPreview_Shown", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 印刷クリック
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdPrint.Click
        Try

            '印刷キャンセルのリセット
            Me.PrintCancelled = False

            With Me.ptd
                .Document = Me.m_pd
                .AllowSomePages = True
                ' Setting an out-of-range start page and reading it back yields the highest index
                ' ppc accepts. For a 5-page preview, StartPage comes back as 4.
                Me.ppc.StartPage = Integer.MaxValue
                Dim numMax As Integer = Me.ppc.StartPage
                ' This returns the preview to the page numPage shows, because the probe above
                ' moved it to the last page.
                Me.ppc.StartPage = Me.numPage.Value - 1
                .PrinterSettings.MinimumPage = 1
                ' The index is turned back into a page count. With the 5-page example, MaximumPage
                ' is 4 + 1 = 5, and the default range is pages 1 to 5.
                .PrinterSettings.MaximumPage = numMax + 1
                .PrinterSettings.FromPage = .PrinterSettings.MinimumPage
                .PrinterSettings.ToPage = .PrinterSettings.MaximumPage
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                    Try
                        Call Me.m_pd.Print()
                        ' If PrintCancelled became True while Print ran, the dialog stays open and
                        ' DialogResult is left unset.
                        If Me.PrintCancelled Then Exit Sub      '印刷がキャンセルされた
                        '印刷エラー（プリンタが中断した。）
                    Catch ex As System.ComponentModel.Win32Exception
                        ' The exception is swallowed so that the preview stays open for another
                        ' attempt, instead of going to the general handler below.
                        Exit Sub
                    End Try

                    ' Setting DialogResult and closing makes ShowDialog in ShowPrintPreview return
                    ' OK to the caller.
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End With

        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.cmdPrint_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' ページ設定クリック
    ''' </summary>
    Private Sub cmdSetUp_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdSetUp.Click

        Try
            ' The preview is rebuilt only when page setup is confirmed. SetPreview also resets the
            ' view to page 1.
            If Me.psd.ShowDialog(Me) = DialogResult.OK Then
                Call Me.SetPreview()
            End If
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.cmdSetUp_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' メニュークリック時
    ''' </summary>
    Private Sub cmiRatio_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs)
        ' This handler is wired with AddHandler in SetInit for every zoom item, not through
        ' Handles.
        Try
            Dim obj As Object
            Dim ex As PatStoryCommon.ExToolStripMenuItem

            For Each obj In Me.cmn.Items
                ' Only items of exactly this type are zoom choices, so the separator and any other
                ' item types are skipped.
                If obj.GetType Is GetType(PatStoryCommon.ExToolStripMenuItem) Then
                    ex = obj
                    ' Only the clicked item stays checked, which keeps the single checked item
                    ' that GetZoomRatio relies on.
                    ex.Checked = ex.Equals(sender)
                End If
            Next
            Call Me.SetZoom()
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.cmiRatio_Click", ex)
        End Try
    End Sub

    '--------------------------------------------------------------------------------<EH_S>
    '   次の頁へ
    '--------------------------------------------------------------------------------</EH_S>
    ''' <summary>
    ''' ページ数表示は変更された
    ''' </summary>
    Private Sub numPage_ValueChanged(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles numPage.ValueChanged
        Try

            ' numPage is one-based and ppc.StartPage is zero-based.
            Dim idx As Integer = Me.numPage.Value - 1

            ' This guard ends the re-entry caused by the write-back below, and the call from
            ' SetPreview when the page is already 0.
            If Me.ppc.StartPage = idx Then Exit Sub

            '印刷結果開始頁
            Me.ppc.StartPage = idx

            ' ppc may adjust an out-of-range index. For example, with 3 pages an entry of 7 gives
            ' idx 6, ppc keeps 2, and numPage is reset to 3. That raises this event again, and the
            ' guard above then exits.
            If Me.ppc.StartPage <> idx Then
                Me.numPage.Value = Me.ppc.StartPage + 1
            End If
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.numPage_ValueChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' フォーカスを失った
    ''' </summary>
    Private Sub numPage_LostFocus(ByVal sender As Object, _
                                  ByVal e As System.EventArgs) Handles numPage.LostFocus
        Try
            ' Text that does not parse as a number is replaced with the last accepted Value, so
            ' the box never keeps showing invalid input.
            If IsNumeric(Me.numPage.Text) = False Then
                Me.numPage.Text = Me.numPage.Value
            End If

        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.numPage_LostFocus", ex)
        End Try
    End Sub

    '--------------------------------------------------------------------------------<EH_S>
    '   表示倍率クリック時
    '--------------------------------------------------------------------------------</EH_S>
    Private Sub cmdRatio_MouseClick(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdRatio.MouseClick
        Try
            ' The zoom menu opens at the current mouse position, not at a fixed point under the
            ' button.
            Me.cmn.Show(System.Windows.Forms.Cursor.Position)
        Catch ex As Exception
            Call clsPatStory_Msg.ShowErr(Me, "dlgPrintPreview.cmdRatio_MouseClick", ex)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------<Method_S>
    '   Privateメソッド
    '----------------------------------------------------------------------------------------------------</Method_S>
    ''' <summary>
    ''' 初期化処理
    ''' </summary>
    Private Sub SetInit()
        '拡張表示倍率
        Dim exList As New List(Of Integer)

        '印刷実行
        Me.tip.SetToolTip(Me.cmdPrint, dlgPrintPreview_W.TIP_EXEC_PRINT)

        'ページ設定
        Me.tip.SetToolTip(Me.cmdSetUp, dlgPrintPreview_W.TIP_SET_UP_PAGE)

        '表示倍率
        Me.tip.SetToolTip(Me.cmdRatio, dlgPrintPreview_W.TIP_SET_RATIO)

        '閉じる
        Me.tip.SetToolTip(Me.cmdClose, "この画面を閉じます。")

        'ズーム拡張は25％から400％まで設定
        exList.Add(25)
        ' Each percentage becomes one menu item. Its Value is later divided by 100 in SetZoom, so
        ' 150 gives a zoom of 1.5.
        exList.Add(50)
        exList.Add(75)
        exList.Add(100)
        exList.Add(150)
        exList.Add(200)
        exList.Add(400)

        Dim ex As PatStoryCommon.ExToolStripMenuItem
        ex = New PatStoryCommon.ExToolStripMenuItem()
        ' Value 0 marks the automatic fit choice, which SetZoom turns into AutoZoom. It starts
        ' checked so that the first SetPreview fits the page.
        ex.Text = "自動調整"
        ex.Value = 0
        ex.Checked = True
        AddHandler ex.Click, AddressOf cmiRatio_Click
        Me.cmn.Items.Add(ex)
        ' The separator is not an ExToolStripMenuItem, so the type checks in cmiRatio_Click and
        ' GetZoomRatio ignore it.
        Me.cmn.Items.Add(New System.Windows.Forms.ToolStripSeparator)

        Dim i As Integer
        For i = 0 To exList.Count - 1
            ex = New PatStoryCommon.ExToolStripMenuItem()

            Dim value As Integer = exList.Item(i)

            ex.Text = value.ToString() + "%"
            ex.Value = value
            ' Each item shares the same handler, which tells them apart by sender.
            AddHandler ex.Click, AddressOf cmiRatio_Click
            Me.cmn.Items.Add(ex)
        Next
    End Sub

    ''' <summary>
    ''' プレビュー内容の更新
    ''' </summary>
    Private Sub SetPreview()
        '開始頁
        Dim idx As Integer = 0

        '倍率にしたがう倍率設定
        Call Me.SetZoom()

        '開始頁
        Me.ppc.StartPage = idx

        '表示更新
        Me.ppc.InvalidatePreview()

        ' Setting numPage to 1 raises ValueChanged, but StartPage already equals 0, so that
        ' handler exits at once.
        Me.numPage.Value = idx + 1

        ' Update repaints the form at once, instead of waiting for the message loop.
        Me.Update()
    End Sub

    ''' <summary>
    ''' 倍率設定
    ''' </summary>
    Private Sub SetZoom()
        Dim value As Integer = Me.GetZoomRatio()

        ' A value of 0 means automatic fit. It is returned both for the automatic item and when no
        ' item is checked.
        If value = 0 Then
            Me.ppc.AutoZoom = True
        Else
            Me.ppc.AutoZoom = False
            ' Using / gives a Double, so 75 becomes 0.75 rather than being truncated to 0.
            Me.ppc.Zoom = value / 100
        End If
    End Sub
    Private Function GetZoomRatio() As Integer
        Dim obj As Object
        Dim result As New Integer
        Dim ex As PatStoryCommon.ExToolStripMenuItem

        result = 0
        ' The first checked zoom item wins. If none is checked, result stays 0 and the preview
        ' falls back to automatic fit.
        For Each obj In Me.cmn.Items
            If obj.GetType Is GetType(PatStoryCommon.ExToolStripMenuItem) Then
                ex = obj

                If ex.Checked = True Then
                    result = ex.Value
                    Exit For
                End If
            End If
        Next
        Return result
    End Function

End Class

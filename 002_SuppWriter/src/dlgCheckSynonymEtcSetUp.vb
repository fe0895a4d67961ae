' Provides a dialog for creating, opening, editing and saving a .scfg settings file holding a
' synonym list and an antonym list, each edited in its own list control on a tab. The current
' lists and their file path live in one SynonymEtcChecker held in m_ckr, and each time it is
' replaced, SetCheckWords refreshes the file label, the Save button and both list controls from
' it. AllowCancelEdit runs before replacing it or closing, and asks for confirmation when either
' list control reports changes. The last opened path is kept under the "SYNONYM_ETC_DATA_PATH" key
' of m_htParaUser, persisted with clsUtil.SaveAppUserPara, and gives the starting folder of both
' file dialogs.
Option Explicit On 
Option Strict On

Imports System.IO

Public Class dlgCheckSynonymEtcSetUp

    ' 新規状態のファイル名
    Private Const FILE_NAME_FOR_CREATE_NEW = ""

    ''' <summary>
    ''' Checker whose lists and DataFile the dialog shows; create-new and file selection replace it,
    ''' and the save buttons write it.
    ''' </summary>
    Private m_ckr As SynonymEtcChecker = Nothing

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        SetInit()

    End Sub

    Private Sub cmdCreateNew_Click(sender As Object, e As EventArgs) Handles cmdCreateNew.Click
        If Not AllowCancelEdit() Then Exit Sub

        ' An empty path gives a checker with no file, and removing the remembered key makes
        ' GetInitialDir return "", so later dialogs get no initial folder.
        m_ckr = New SynonymEtcChecker("")
        SetCheckWords()
        m_htParaUser.Remove("SYNONYM_ETC_DATA_PATH")
        clsUtil.SaveAppUserPara(m_htParaUser)
    End Sub

    Private Sub cmdSelectFile_Click(sender As Object, e As EventArgs) Handles cmdSelectFile.Click
        If Not AllowCancelEdit() Then Exit Sub

        Dim strSetFileFullName As String

        ' ファイル選択
        Using setFile As New OpenFileDialog
            ' フィルタの設定
            setFile.Filter = "指定語句設定ファイル(*.scfg)|*.scfg"
            ' 複数選択禁止
            setFile.Multiselect = False
            ' ディレクトリの指定があればディレクトリを設定
            Dim strInitial = GetInitialDir()
            If strInitial <> "" Then
                setFile.InitialDirectory = strInitial
            End If
            ' デフォルト設定（拡張子は .scfg ）
            setFile.FilterIndex = 1

            ' ダイアログ表示
            If setFile.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                strSetFileFullName = setFile.FileName
            End If
        End Using

        m_ckr = New SynonymEtcChecker(strSetFileFullName)
        SetCheckWords()
        ' The checker's DataFile is tested rather than the chosen name, so the path is remembered
        ' only when the loaded checker reports a file; otherwise the key is removed.
        If m_ckr.DataFile = "" Then
            m_htParaUser.Remove("SYNONYM_ETC_DATA_PATH")
        Else
            m_htParaUser("SYNONYM_ETC_DATA_PATH") = strSetFileFullName
        End If
        clsUtil.SaveAppUserPara(m_htParaUser)

    End Sub

    ''' <summary>
    ''' Serves both save buttons: Save As, or Save with an empty DataFile, asks for a name first,
    ''' and cancelling that prompt leaves the dialog open with nothing written.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSaveAs.Click, cmdSave.Click

        ' 名前を付けて保存の場合はTrue
        Dim bSaveAsFlg As Boolean = sender.Equals(cmdSaveAs)

        ' 「上書き保存」の場合のファイル名
        Dim strSaveFullName As String = m_ckr.DataFile

        ' 「名前を付けて保存」またはファイル名が設定されていない場合
        If sender.Equals(cmdSaveAs) OrElse strSaveFullName = "" Then
            Using dlg As New SaveFileDialog
                Dim strDefPath As String = GetInitialDir()
                ' 初期ディレクトリの設定
                If strDefPath <> "" Then
                    dlg.InitialDirectory = strDefPath
                End If

                ' デフォルトファイル名
                dlg.FileName = "（無題）.scfg"
                ' フィルタの設定
                dlg.Filter = "指定語句設定ファイル(*.scfg)|*.scfg"
                ' デフォルト設定（拡張子は .scfg）
                dlg.FilterIndex = 1

                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                Else
                    strSaveFullName = dlg.FileName
                End If
            End Using
        End If

        ' Both controls run UpdateBaseList before SaveFile writes the checker's lists; the dialog
        ' then closes without confirming, and the saved path is not stored in m_htParaUser.
        ctrSynonym.UpdateBaseList()
        ctrAntnonym.UpdateBaseList()
        m_ckr.SaveFile(strSaveFullName)

        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdClose.Click

        If Not AllowCancelEdit() Then Exit Sub

        Me.Close()

    End Sub
    ''' <summary>
    ''' Returns the folder of the remembered path only while that file still exists. A missing key
    ''' gives Nothing, which the &lt;&gt; test treats as "", so the result is "".
    ''' </summary>
    Private Function GetInitialDir() As String
        Dim strSetFileFullName As String

        ' ディレクトリの指定があれば初期ディレクトリに設定
        Dim strInitial As String = ""
        strSetFileFullName = CStr(m_htParaUser("SYNONYM_ETC_DATA_PATH"))
        If strSetFileFullName <> "" Then
            If File.Exists(strSetFileFullName) Then
                strInitial = Path.GetDirectoryName(strSetFileFullName)
            End If
        End If

        Return strInitial

    End Function

    ''' <summary>
    ''' Returns True without asking when neither control is Modified; otherwise only a Yes answer
    ''' allows the pending action.
    ''' </summary>
    Private Function AllowCancelEdit() As Boolean
        If Not ctrSynonym.Modified AndAlso _
           Not ctrAntnonym.Modified Then
            Return True
        End If

        If clsPatStory_Msg.ShowMsg(Me, clsPatStory_Msg.MSG_TYPE.QUERY_YN, _
                    "確認", "編集内容は破棄されます。" & vbCrLf & _
                            "よろしいですか？") <> Windows.Forms.DialogResult.Yes Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' 画面表示前初期化情報を取得・表示します。
    ''' </summary>
    Private Sub SetInit()

        m_ckr = New SynonymEtcChecker()

        '-- 表記変更の初期処理
        '各タブのコントロールのTypeNameをタブページ名に設定
        Dim tpg As TabPage
        Dim ctrKiji As ctrSynonymEtcList
        ' Gives each list control its keyword type and uses the tab caption as its TypeName; any
        ' other tab is skipped.
        For Each tpg In tabSetUp.TabPages
            ctrKiji = Nothing
            If tpg.Equals(tpgSynonym) Then
                '表記変更タブだった場合の処理
                ctrKiji = ctrSynonym
                ctrKiji.KeyWordType = SynonymEtcChecker.KEYWORD_TYPE.Synonym

            ElseIf tpg.Equals(tpgAntonym) Then
                '対義語タブだった場合の処理
                ctrKiji = ctrAntnonym
                ctrKiji.KeyWordType = SynonymEtcChecker.KEYWORD_TYPE.Antonym
            Else
                Continue For
            End If

            ctrKiji.TypeName = tpg.Text

        Next


        SetCheckWords()

    End Sub
    Private Sub SetCheckWords()

        SetDataFileDisp()

        ctrSynonym.SetCheckWords(m_ckr.SynonymList)
        ctrAntnonym.SetCheckWords(m_ckr.AntonymList)

    End Sub
    ''' <summary>
    ''' With no checker or an empty DataFile the label shows "（新規）" and Save is disabled, so only
    ''' Save As can write the lists.
    ''' </summary>
    Private Sub SetDataFileDisp()
        Dim bHasData As Boolean = False

        Dim strFN As String = ""
        If Not m_ckr Is Nothing Then
            strFN = m_ckr.DataFile
        End If

        If strFN = "" Then
            strFN = "（新規）"
        Else
            bHasData = True
        End If

        lblFile.Text = strFN

        cmdSave.Enabled = bHasData

    End Sub



End Class

' Appends tab-separated, Shift_JIS-encoded log lines to a per-day file in the user's application
' folder, with a bat_ prefix on the file name when IsBatch is set. The first WriteLog call in a
' process first runs ClearnLogFile, which deletes matching logs more than 30 days old and then
' sets a shared flag so the sweep is not repeated. ProductName and IsBatch should be set before
' logging, because the file path and the cleanup pattern both read them.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic
''' <summary>
''' ログ書込み
''' 1.	ログファイル名は yyyyMMdd.log とする。（バッチ時は bat_yyyyMMdd.log）
''' 2.	ログファイルの格納場所は、以下のパスとする。
'''         ユーザフォルダ\アプリ名
''' 3.	１行に１ログを記載する。
''' 4.	列は、タブ区切りとする。
''' </summary>
Public Class clsLog

  ''' <summary>ログファイル拡張子</summary>
  Private Const LOG_EXT As String = ".log"

  ''' <summary>
  ''' Set only after a sweep finishes, so later WriteLog calls skip the cleanup.
  ''' </summary>
  Private Shared m_blnCleanedOldLog As Boolean = False

  Public Shared Property ProductName As String
    Get
      Return _ProductName
    End Get
    Set
      _ProductName = Value
    End Set
  End Property
  Private Shared _ProductName As String = ""

  Public Shared Property IsBatch As Boolean
    Get
      Return _IsBatch
    End Get
    Set
      _IsBatch = Value
    End Set
  End Property

  Private Shared _IsBatch As Boolean = False

  ''' <param name="strFuncName">機能名(M001、E001 ..etc)</param>
  ''' <param name="errLvl">エラーレベル</param>
  ''' <param name="strMsg">エラーメッセージ</param>
  ''' <returns>書込みログファイル</returns>
  ''' <remarks>bat出力用は「bat_」を付ける</remarks>
  Public Shared Function WriteLog(ByVal strFuncName As String, _
                                  ByVal errLvl As ERR_LEVEL, _
                                  ByVal strMsg As String) As String

    Dim sb As New StringBuilder
    ' The cleanup runs outside the Try, so an exception it raises reaches the caller instead of
    ' the message box.
    If Not m_blnCleanedOldLog Then
      ClearnLogFile()
    End If

    Try

      Dim strUserAppPath As String = clsUtil.GetAppUserPath(ProductName)  'ユーザーフォルダ＼アプリ名
      Dim strLogFileName As String = Path.Combine(strUserAppPath, GetBatChar() & Today.ToString("yyyyMMdd") & LOG_EXT)

      ' The file is opened in append mode and closed on every call, so each call adds exactly one
      ' line.
      Using w As New StreamWriter(strLogFileName, True, System.Text.Encoding.GetEncoding("Shift_JIS"))
        sb.Remove(0, sb.Length)

        sb.Append(Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab)

        sb.Append(strFuncName & vbTab)

        ' Any other enum value adds no level tag, leaving an empty column between the tabs.
        Select Case errLvl
          Case ERR_LEVEL.INF
            sb.Append("[I]")
          Case ERR_LEVEL.WAR
            sb.Append("[W]")
          Case ERR_LEVEL.ERR
            sb.Append("[E]")
          Case ERR_LEVEL.DBG
            sb.Append("[D]")
        End Select

        sb.Append(vbTab & strMsg)
        w.WriteLine(sb.ToString)

      End Using

      Return strLogFileName
    Catch ex As Exception


      ' On any failure the user is told and an empty path is returned instead of throwing.
      MessageBox.Show("ログを書き込むことができません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' 30日前のファイルは自動消去
  ''' </summary>
  Private Shared Sub ClearnLogFile()

    Dim strDelDate As String = VB.DateAdd(DateInterval.Day, -30, Today).ToString("yyyyMMdd")

    Dim strUserAppPath As String = clsUtil.GetAppUserPath("")  'ユーザーフォルダ＼アプリ名
    Dim lf() As String = clsUtil.GetFilesInDir(strUserAppPath, "*.log", SearchOption.TopDirectoryOnly)


    Dim batChar As String = Regex.Escape("" & GetBatChar())


    'ファイルチェック
    For Each f As String In lf
      Dim strNoExt As String = Path.GetFileNameWithoutExtension(f)

      'ファイル名を確認
      If Regex.IsMatch("" & strNoExt, "^" & batChar & "\d{8}$") Then
        ' Fixed-width yyyyMMdd strings sort in date order, so a plain string comparison finds
        ' files older than the cutoff.
        If strNoExt < (GetBatChar() & strDelDate) Then
          Try
            clsUtil.DeleteFile(f, True)
          Catch ex As Exception
          End Try
        End If
      End If
    Next

    m_blnCleanedOldLog = True

  End Sub

  ''' <summary>
  ''' BATファイルかチェック
  ''' </summary>
  Private Shared Function GetBatChar() As String
    Dim c As String = ""
    ' Both naming and cleanup use this prefix, so batch and normal runs each sweep only their own
    ' logs.
    If IsBatch Then
      'bat出力用は「bat_」を付ける
      c = "bat_"
    End If
    Return c
  End Function
  ''' <summary>
  ''' エラーレベル
  ''' </summary>
  Enum ERR_LEVEL As Integer
    ''' <summary>デバッグ</summary>
    DBG
    ''' <summary>情報ログ</summary>
    INF
    ''' <summary>警報ログ</summary>
    WAR
    ''' <summary>エラーログ</summary>
    ERR
  End Enum
End Class

' Decides which Word file formats the program can offer by asking an installed Word for its
' version, and turns that answer into file dialog filters and extension checks. GetWordVersion
' attaches to a running Word or starts one through GetWordObject, reads its version and keeps it
' in a shared field for the rest of the process. AvailableWordExtension maps that version to a
' format, and the filter and extension methods branch on that format. The same partial class also
' builds display names from an application ID by joining a series name with a bracketed type name,
' and opens the help file that matches the running assembly.
Imports SuppWriter.clsPatStory_Common_BL


Partial Public Class clsPatStory_Common_BL

    ''' <summary>
    ''' Cached Word version, where Nothing means Word has not been queried yet. Once it is set,
    ''' including to 0.0 after repeated failures, GetWordVersion returns it without contacting Word
    ''' again.
    ''' </summary>
    Private Shared m_verWord As Version = Nothing

    Public Shared Function AvailableWordExtension(Optional blnIsAddIn As Boolean = False) As AVAILABLE_WORD_FILE_EXT
        ' Add-in callers get Docx without contacting Word, so no version query and no Word startup
        ' happen on this path.
        If (blnIsAddIn) Then
            Return AVAILABLE_WORD_FILE_EXT.Docx
        End If

        ' On the first call this may start Word and spend several seconds retrying. For example, a
        ' reported "11.0" gives Doc and "16.0" gives Docx.
        Dim ver As Version = GetWordVersion()
        ' Major version 12 (Word 2007) or above gives Docx, 9 up to that gives Doc, and
        ' anything lower, including the 0.0 failure value, gives None.
        If (ver >= New Version(12, 0)) Then
            Return AVAILABLE_WORD_FILE_EXT.Docx
        ElseIf (ver >= New Version(9, 0)) Then
            Return AVAILABLE_WORD_FILE_EXT.Doc
        Else
            Return AVAILABLE_WORD_FILE_EXT.None
        End If
    End Function

    ''' <summary>
    ''' Returns the cached version, querying Word in up to six attempts only while the cache is
    ''' still Nothing.
    ''' </summary>
    Public Shared Function GetWordVersion() As Version
        If (m_verWord Is Nothing) Then
            ' Counts failed attempts. The loop ends after the sixth failure, because the counter
            ' then reaches 6, which is greater than 5.
            Dim iRetryCount As Integer = 0

            Do
                Dim objWord As Object = Nothing
                Dim objVer As Object = Nothing
                Dim objPath As Object = Nothing
                ' GetWordObject sets this to True only when it had to start a new Word, which
                ' tells the Finally block to quit that instance.
                Dim blnQuitWord As Boolean = False

                Dim strVer As String = ""

                Try
                    objWord = GetWordObject(blnQuitWord)
                    ' Alerts are suppressed while the version is read, and the Finally block turns
                    ' them back on for any instance that stays open.
                    objWord.DisplayAlerts = False
                    objVer = objWord.Version
                    strVer = objVer.ToString
                    ' Version's string constructor needs at least major.minor, so "16.0" parses,
                    ' while a string without a dot throws and counts as a failed attempt.
                    m_verWord = New Version(strVer)
                    ' Exit Do still runs the Finally block, so the COM objects are released before
                    ' the loop is left.
                    Exit Do
                Catch ex As Exception
                    clsLog.WriteLog("clsPatStoryCommon_BL.GetWordVersion", clsLog.ERR_LEVEL.ERR, ex.ToString & vbCrLf & "Retry:" & iRetryCount.ToString())
                    ' Pauses one second between attempts, so the six attempts take about six
                    ' seconds in all.
                    Threading.Thread.Sleep(1000)
                    iRetryCount += 1
                    If (iRetryCount > 5) Then
                        ' 0.0 is cached as the failure value, so later calls also get None from
                        ' AvailableWordExtension without retrying.
                        m_verWord = New Version(0, 0)
                        Exit Do
                    End If
                Finally
                    ' If GetWordObject itself threw, objWord stays Nothing and there is nothing to
                    ' release or quit.
                    If (objWord IsNot Nothing) Then
                        clsUtil.MRComObject(objVer)
                        ' Only an instance this code started is quit, so a Word the user already
                        ' had open is left running.
                        If (blnQuitWord) Then
                            Try
                                objWord.Quit()
                            Catch ex As Exception
                                ' If Quit fails, the instance is still alive, and clearing the
                                ' flag makes the next step turn its alerts back on.
                                blnQuitWord = False
                            End Try
                        End If
                        If (Not blnQuitWord) Then
                            objWord.DisplayAlerts = True
                        End If
                        clsUtil.MRComObject(objWord)
                    End If
                End Try
            Loop
        End If

        Return m_verWord
    End Function

    ''' <summary>
    ''' Returns a late-bound Word application object. blnWordClosed reports that Word was not
    ''' running, in which case the caller owns the new instance and should quit it.
    ''' </summary>
    Public Shared Function GetWordObject(ByRef blnWordClosed As Boolean) As Object

        Dim objWord As Object = Nothing

        ' Reset first, so a True passed in by the caller never survives a successful attach.
        blnWordClosed = False
        Try
            ' GetObject with an empty path attaches to an already running Word and throws when
            ' none is running.
            objWord = GetObject(, "Word.Application")
        Catch ex As Exception
            ' Starts a new instance from its class ID. If this also fails, the exception goes to
            ' the caller and the flag stays False.
            objWord = Activator.CreateInstance(Type.GetTypeFromCLSID(Guid.Parse("{000209FF-0000-0000-C000-000000000046}")))
            blnWordClosed = True
        End Try

        Return objWord

    End Function

    Public Shared Function IsAvailableWordFileExt(strExt As String) As Boolean
        ' Uses the default non-add-in path, so this check always consults the cached Word version.
        Dim AvailableExt As AVAILABLE_WORD_FILE_EXT = clsPatStory_Common_BL.AvailableWordExtension()

        ' Compares the lowercased extension including its dot, so ".DOCX" matches while "docx"
        ' without a dot falls to Case Else.
        Select Case LCase(strExt)
            Case LCase(".docx"), LCase(".docm")
                ' Docx and docm are accepted only when the detected format is Docx.
                Return (AvailableExt = AVAILABLE_WORD_FILE_EXT.Docx)
            Case LCase(".doc")
                ' Doc files pass under either detected format. For example, with Word reporting
                ' 11.0, ".doc" gives True and ".docx" gives False.
                If (AvailableExt = AVAILABLE_WORD_FILE_EXT.Doc) OrElse
                    (AvailableExt = AVAILABLE_WORD_FILE_EXT.Docx) Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Only this filter method takes blnIsAddIn; the other filter methods always consult Word.
    ''' </summary>
    Public Shared Function GetFileDialogFilter_PatStoryData_AllowText(Optional blnIsAddIn As Boolean = False) As String

        ' None, meaning no usable Word or a version below 9, falls to the filter without a Word
        ' suffix in Case Else.
        Dim availableExt As AVAILABLE_WORD_FILE_EXT = AvailableWordExtension(blnIsAddIn)

        Select Case availableExt
            Case AVAILABLE_WORD_FILE_EXT.Docx
                Return FILE_DIALOG_FILTER_PAT_STORY_DATA_ALLOW_TEXT_DOCX
            Case AVAILABLE_WORD_FILE_EXT.Doc
                Return FILE_DIALOG_FILTER_PAT_STORY_DATA_ALLOW_TEXT_DOC
            Case Else
                Return FILE_DIALOG_FILTER_PAT_STORY_DATA_ALLOW_TEXT
        End Select

    End Function

    Public Shared Function GetFileDialogFilter_PatStoryData_WithImage() As String

        Dim availableExt As AVAILABLE_WORD_FILE_EXT = AvailableWordExtension()

        Select Case availableExt
            Case AVAILABLE_WORD_FILE_EXT.Docx
                Return FILE_DIALOG_FILTER_PAT_STORY_DATA_WITH_IMAGE_DOCX
            Case AVAILABLE_WORD_FILE_EXT.Doc
                Return FILE_DIALOG_FILTER_PAT_STORY_DATA_WITH_IMAGE_DOC
            Case Else
                Return FILE_DIALOG_FILTER_PAT_STORY_DATA_WITH_IMAGE
        End Select

    End Function

    Public Shared Function GetFileDialogFilter_AnalyzeData_AllowText() As String

        Dim availableExt As AVAILABLE_WORD_FILE_EXT = AvailableWordExtension()

        Select Case availableExt
            Case AVAILABLE_WORD_FILE_EXT.Docx
                Return FILE_DIALOG_FILTER_ANALYZE_DATA_ALLOW_TEXT_DOCX
            Case AVAILABLE_WORD_FILE_EXT.Doc
                Return FILE_DIALOG_FILTER_ANALYZE_DATA_ALLOW_TEXT_DOC
            Case Else
                Return FILE_DIALOG_FILTER_ANALYZE_DATA_ALLOW_TEXT
        End Select

    End Function

    ''' <summary>
    ''' Uses the same mapping as the other filter methods: Docx, Doc, and everything else including
    ''' None.
    ''' </summary>
    Public Shared Function GetFileDialogFilter_TextData() As String

        Dim availableExt As AVAILABLE_WORD_FILE_EXT = AvailableWordExtension()

        Select Case availableExt
            Case AVAILABLE_WORD_FILE_EXT.Docx
                Return FILE_DIALOG_FILTER_TEXT_DOCX_DATA
            Case AVAILABLE_WORD_FILE_EXT.Doc
                Return FILE_DIALOG_FILTER_TEXT_DOC_DATA
            Case Else
                Return FILE_DIALOG_FILTER_TEXT_DATA
        End Select

    End Function

    ''' <summary>
    ''' Builds the display name by appending the bracketed type name to the series name. With the
    ''' default empty ID, the result is the fixed prefix with no series, followed by the bracketed
    ''' default type text.
    ''' </summary>
    Public Shared Function GetPatStoryAppName(Optional ByVal strAppID As String = "", Optional ByVal blnShowCorporate As Boolean = False, Optional blnShowAppType As Boolean = True) As String
        Dim appSeriesName As String = ""
        Dim appTypeName As String = ""

        appSeriesName = GetPatStorySeriesName(strAppID)

        If (appSeriesName <> "") Then
            If (blnShowAppType) Then
                appTypeName = GetPatStoryAppTypeName(strAppID)
                If (appTypeName <> "") Then
                    appSeriesName &= appTypeName
                End If
            End If
        End If

        If (blnShowCorporate) Then
        End If

        Return appSeriesName

    End Function

    Public Shared Function GetPatStorySeriesName(ByVal strAppID As String) As String
        Dim strSeriesName As String = ""

        ' Select Case stops at the first matching Case, so an ID listed in more than one group
        ' takes the earlier group's series.
        Select Case strAppID
            Case APP_ID_APP_CHK, APP_ID_ACS, APP_ID_ACT, APP_ID_ACST, APP_ID_ACR, APP_ID_ACRS, APP_ID_ACRT, APP_ID_ACKRS, APP_ID_ACRST, APP_ID_ACSW, APP_ID_ACKST, APP_ID_ACKRST, APP_ID_ACKRSTW
                strSeriesName = SERIES_NAME_APP_CHK
            Case APP_ID_APP, APP_ID_L_A, APP_ID_L_B, APP_ID_L_R, APP_ID_L_AR, APP_ID_L_BR, APP_ID_P_R, APP_ID_L_AW, APP_ID_P_W
                strSeriesName = SERIES_NAME_APP
            Case APP_ID_CHK, APP_ID_L_C, APP_ID_L_G, APP_ID_L_CG, APP_ID_L_CS, APP_ID_L_GS, APP_ID_L_CGS, APP_ID_L_CRS, _
                 APP_ID_L_S, APP_ID_L_T, APP_ID_L_ST, APP_ID_S_C, APP_ID_P_S, APP_ID_P_T, APP_ID_P_ST, APP_ID_P_KST, APP_ID_P_AS, APP_ID_P_RS, APP_ID_CHK_P_R, APP_ID_CHK_P_W, APP_ID_P_SW, APP_ID_L_CT, APP_ID_L_CS, APP_ID_L_CK, APP_ID_P_K, APP_ID_P_KS, APP_ID_L_CKS, APP_ID_L_K
                strSeriesName = SERIES_NAME_CHK
            Case APP_ID_RES, APP_ID_L_P, APP_ID_P_U
                strSeriesName = SERIES_NAME_RES
            Case APP_ID_ANA, APP_ID_L_U, APP_ID_L_MU, APP_ID_L_UV, APP_ID_L_UVI, APP_ID_L_EUV, APP_ID_L_EUVI, APP_ID_L_MUV, APP_ID_P_M, APP_ID_P_V, APP_ID_P_MV
                strSeriesName = SERIES_NAME_ANA
        End Select

        ' An ID that matches no group leaves the series empty, so only the fixed prefix is
        ' returned.
        Return "『特許ストーリー』" & strSeriesName
    End Function

    Public Shared Function GetPatStoryAppTypeName(ByVal strAppID As String, Optional blnShowCorporate As Boolean = False) As String
        Dim strAppTypeName As String

        ' Unlisted IDs, including an empty string, fall to the default type text in Case Else.
        Select Case strAppID
            Case APP_ID_L_A
                strAppTypeName = APP_NAME_L_A
            Case APP_ID_L_B
                strAppTypeName = APP_NAME_L_B
            Case APP_ID_L_R
                strAppTypeName = APP_NAME_L_R
            Case APP_ID_L_AR
                strAppTypeName = APP_NAME_L_AR
            Case APP_ID_L_AW
                strAppTypeName = APP_NAME_L_AW
            Case APP_ID_L_BR
                strAppTypeName = APP_NAME_L_BR
            Case APP_ID_P_R
                strAppTypeName = "プラスＲ"
            Case APP_ID_P_W
                strAppTypeName = "プラスＷ"
            Case APP_ID_CHK_P_R
                strAppTypeName = "プラスＲ"
            Case APP_ID_L_C
                strAppTypeName = APP_NAME_L_C
            Case APP_ID_L_G
                strAppTypeName = APP_NAME_L_G
            Case APP_ID_L_S
                strAppTypeName = APP_NAME_L_S
            Case APP_ID_L_T
                strAppTypeName = APP_NAME_L_T
            Case APP_ID_L_K
                strAppTypeName = APP_NAME_L_K
            Case APP_ID_L_ST
                strAppTypeName = APP_NAME_L_ST
            Case APP_ID_P_K
                strAppTypeName = APP_NAME_P_K
            Case APP_ID_P_S
                strAppTypeName = "プラスＳ"
            Case APP_ID_P_T
                strAppTypeName = "プラスＴ"
            Case APP_ID_P_ST
                strAppTypeName = "プラスＳＴ"
            Case APP_ID_P_KST
                strAppTypeName = "プラスＫＳＴ"
            Case APP_ID_P_AS
                strAppTypeName = APP_NAME_P_AS
            Case APP_ID_P_KS
                strAppTypeName = APP_NAME_P_KS
            Case APP_ID_P_RS
                strAppTypeName = "プラスＲＳ"
            Case APP_ID_CHK_P_W
                strAppTypeName = "プラスＷ"
            Case APP_ID_P_SW
                strAppTypeName = "プラスＳＷ"
            Case APP_ID_ACS
                strAppTypeName = "プラスＳ"
            Case APP_ID_ACT
                strAppTypeName = "プラスＴ"
            Case APP_ID_ACST
                strAppTypeName = "プラスＳＴ"
            Case APP_ID_ACR
                strAppTypeName = "プラスＲ"
            Case APP_ID_ACRS
                strAppTypeName = "プラスＲＳ"
            Case APP_ID_ACRT
                strAppTypeName = APP_NAME_ACRT
            Case APP_ID_ACSW
                strAppTypeName = "プラスＳＷ"
            Case APP_ID_ACKRS
                strAppTypeName = APP_NAME_ACKRS
            Case APP_ID_ACRST
                strAppTypeName = APP_NAME_ACRST
            Case APP_ID_ACKST
                strAppTypeName = "プラスＫＳＴ"
            Case APP_ID_ACKRST
                strAppTypeName = APP_NAME_ACKRST
            Case APP_ID_ACKRSTW
                strAppTypeName = APP_NAME_ACKRSTW
            Case APP_ID_S_C
                strAppTypeName = APP_NAME_S_C
            Case APP_ID_L_P
                strAppTypeName = APP_NAME_L_P
            Case APP_ID_L_U
                strAppTypeName = APP_NAME_L_U
            Case APP_ID_L_M
                strAppTypeName = APP_NAME_L_M
            Case APP_ID_L_V
                strAppTypeName = APP_NAME_L_V
            Case APP_ID_L_CG
                strAppTypeName = APP_NAME_L_CG
            Case APP_ID_L_CS
                strAppTypeName = APP_NAME_L_CS
            Case APP_ID_L_GS
                strAppTypeName = APP_NAME_L_GS
            Case APP_ID_L_CK
                strAppTypeName = APP_NAME_L_CK
            Case APP_ID_L_CKS
                strAppTypeName = APP_NAME_L_CKS
            Case APP_ID_L_CT
                strAppTypeName = APP_NAME_L_CT
            Case APP_ID_L_CGS
                strAppTypeName = APP_NAME_L_CGS
            Case APP_ID_L_CRS
                strAppTypeName = APP_NAME_L_CRS
            Case APP_ID_L_CST
                strAppTypeName = APP_NAME_L_CST
            Case APP_ID_P_U
                strAppTypeName = APP_NAME_P_U
            Case APP_ID_P_M
                strAppTypeName = APP_NAME_P_M
            Case APP_ID_P_V
                strAppTypeName = APP_NAME_P_V
            Case APP_ID_P_MV
                strAppTypeName = APP_NAME_P_MV
            Case APP_ID_L_MU
                strAppTypeName = APP_NAME_L_MU
            Case APP_ID_L_UV
                strAppTypeName = APP_NAME_L_UV
            Case APP_ID_L_UVI
                strAppTypeName = APP_NAME_L_UVI
            Case APP_ID_L_EUV
                strAppTypeName = APP_NAME_L_EUV
            Case APP_ID_L_EUVI
                strAppTypeName = APP_NAME_L_EUVI
            Case APP_ID_L_MUV
                strAppTypeName = APP_NAME_L_MUV
            Case Else
                strAppTypeName = "スタンダード"
        End Select

        ' Every result, including the default, is wrapped in 【】 brackets, so this method never
        ' returns an empty string.
        strAppTypeName = String.Format("【{0}】", strAppTypeName)

        If (blnShowCorporate) Then
        End If

        Return strAppTypeName
    End Function

    Public Overloads Shared Sub ShowHelp(ByVal frmParent As Form, Optional ByVal strFile As String = "", Optional ByVal strAddURL As String = "")
        Dim strHelpFile As String
        Dim strHelpFullPath As String
        Dim strHelpFullPathHtml As String

        ' Picks the help file by the running assembly's name. Any other assembly returns without
        ' showing help or raising an error.
        Select Case My.Application.Info.AssemblyName
            Case "PatStory"
                strHelpFile = HELP_FILE_APP_CHK
            Case "PatStory3"
                strHelpFile = HELP_FILE_RES
            Case "ResViewer"
                strHelpFile = HELP_FILE_RVW
            Case "PatStory5"
                strHelpFile = HELP_FILE_ANA
            Case Else
                Exit Sub
        End Select

        ' Help files are expected in the add-in's own folder.
        strHelpFullPath = IO.Path.Combine(clsUtil.GetBasePath(), strHelpFile)

        If (strFile = "") Then
            Help.ShowHelp(frmParent, strHelpFullPath, HelpNavigator.Topic)
        Else
            ' The topic is the lowercased strFile followed by HTML_HELP_EXT, with strAddURL
            ' appended after it. For example, strFile "Main" with strAddURL "#s1" gives "main",
            ' then HTML_HELP_EXT, then "#s1".
            strHelpFullPathHtml = String.Format("{0}{1}", LCase(strFile), HTML_HELP_EXT)

            Help.ShowHelp(frmParent, strHelpFullPath, HelpNavigator.Topic, String.Format("{0}{1}", strHelpFullPathHtml, strAddURL))
        End If
    End Sub

End Class

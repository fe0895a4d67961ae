' Prepares Word content for HTML export and converts a patent document into a PCT layout. The HTML
' helpers open or create a work document and decide how an inline picture must be turned. That
' decision comes from the section's orientation or, after the picture is copied into the work
' document, from the rotation of a converted shape. The image files are then saved either rotated
' or copied as they are. ConvToPCT finds the document's sections through DocRange, deletes the
' application part, renames the claims heading and strips domestic summary item names, all inside
' one custom undo record. Helpers that work through the selection put the user's selection back
' when they finish.
Imports System.Text.RegularExpressions
Imports SuppWriter.clsPatStory_DocCommon
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class clsPatStoryW_BL
    ''' <summary>
    ''' Returns the document the HTML export works on. This is the temporary file written by
    ''' WriteTempDocFileForExportHtml when that call reports success, otherwise a new blank
    ''' document; either way the document is left open in app.
    ''' </summary>
    Private Shared Function GetWorkDocForHtml(ByVal app As Word.Application, ByVal strTempFile As String) As Word.Document
        Dim blnResult As Boolean = WriteTempDocFileForExportHtml(strTempFile)

        GetWorkDocForHtml = Nothing
        If blnResult = True Then
            '------------------------------------------------------------
            '書き出した一時ファイルを開いて対象の文書とする
            '------------------------------------------------------------
            Dim doc As Word.Document = app.Documents.Open(strTempFile)
            GetWorkDocForHtml = doc
        Else
            '----------------------------------------------------
            '対象となる文書を作る
            '----------------------------------------------------
            Dim doc As Word.Document = app.Documents.Add()
            GetWorkDocForHtml = doc
        End If
    End Function

    ''' <summary>
    ''' Writes the image for index intIdx to strNewFile. Indexes present in dicRot are loaded,
    ''' turned by their RotateFlipType and re-encoded; all others are copied byte for byte,
    ''' overwriting any existing file. The Using block releases the source bitmap, which otherwise
    ''' keeps strSrcFile locked.
    ''' </summary>
    Private Shared Sub SaveHtmlImageFile(ByVal dicRot As Dictionary(Of Integer, Drawing.RotateFlipType), ByVal intIdx As Integer, _
                                         ByVal strSrcFile As String, ByVal strNewFile As String)
        If dicRot.ContainsKey(intIdx) = True Then
            '------------------------------------------------
            '90度回転が必要な画像
            '------------------------------------------------
            Using bmp As New Drawing.Bitmap(strSrcFile)
                bmp.RotateFlip(dicRot(intIdx))
                ' The format is chosen from the source extension, not from strNewFile; lowercasing
                ' lets .JPG and .jpg reach the same case.
                Dim strExt As String = LCase(IO.Path.GetExtension(strSrcFile))
                Select Case strExt
                    Case ".jpg", ".jpeg"
                        ' Rotated JPEG images also pass through the grayscale conversion at the
                        ' default level, keeping the bitmap's resolution rounded to whole dpi. The
                        ' returned stream is written with FileMode.Create, so an older file is
                        ' replaced.
                        Using ms As MemoryStream = clsPatStory_Common_BL.ConvImageToGrayScale(bmp, clsPatStory_Common_BL.IMAGE_DEFAULT_LEVEL_GRAYSCALE, CInt(bmp.HorizontalResolution), CInt(bmp.VerticalResolution))
                            Using fs As IO.FileStream = New IO.FileStream(strNewFile, IO.FileMode.Create)
                                ms.WriteTo(fs)
                            End Using
                        End Using
                    Case Else
                        ' Any extension other than .bmp and .gif, including .png and unknown ones,
                        ' is saved as PNG.
                        Dim fmt As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Png
                        Select Case strExt
                            Case ".bmp"
                                fmt = Drawing.Imaging.ImageFormat.Bmp
                            Case ".gif"
                                fmt = Drawing.Imaging.ImageFormat.Gif
                        End Select
                        bmp.Save(strNewFile, fmt)
                End Select
            End Using
        Else
            '--------------------------------------------------------------------
            '90度回転が必要ない画像なのでそのままコピー
            '--------------------------------------------------------------------
            IO.File.Copy(strSrcFile, strNewFile, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds a regex that matches strText even when markup matching strTagPtn sits between its
    ''' characters. Each character is escaped on its own, and strTagPtn is placed between neighbours
    ''' but not after the last one. For example, text "ab" with tag pattern "&lt;[^&gt;]*&gt;" gives
    ''' "a&lt;[^&gt;]*&gt;b". An empty strText leaves the loop unrun and returns an empty pattern.
    ''' </summary>
    Private Shared Function GetTextPtnInTag(ByVal strText As String, ByVal strTagPtn As String) As String
        Dim strResult As String = ""
        ' The length is kept as a string; the loop bound and the comparison below convert it back
        ' to a number implicitly.
        Dim strLastIdx As String = CStr(strText.Length)
        '--------------------------------------------------
        '１文字の後にタグがある形の正規表現パターン文字列を作る
        '--------------------------------------------------
        For idx As Integer = 1 To strLastIdx
            Dim strPtn As String = Mid(strText, idx, 1)
            '----------------------------------------------------
            'エスケープ文字の付いたパターン文に変換
            '----------------------------------------------------
            strResult &= Regex.Escape(strPtn)
            If idx < strLastIdx Then
                strResult &= strTagPtn
            End If

        Next
        Return strResult
    End Function

    ''' <summary>
    ''' Maps an angle in degrees to the nearest quarter turn. Negative angles are raised by whole
    ''' turns, and Mod 360 brings the value into the range 0 to below 360.
    ''' </summary>
    Public Shared Function GetRotateFlipType(ByVal sngRot As Single) As Drawing.RotateFlipType
        Dim enmRotateFlipType As Drawing.RotateFlipType = Drawing.RotateFlipType.RotateNoneFlipNone
        While sngRot < 0
            sngRot += 360
        End While
        sngRot = sngRot Mod 360
        ' The \ operator rounds its operand to a whole number and divides without remainder, so
        ' Ceiling leaves the result unchanged. Worked values: 30 gives 75\90 = 0 (no turn), 90
        ' gives 135\90 = 1 (Rotate90), 180 gives 2 and 270 gives 3. A value of 320 gives 365\90 =
        ' 4, which falls to Case Else and also means no turn.
        Dim intRot As Integer = Math.Ceiling((sngRot + 45) \ 90)
        Select Case intRot
            Case 1
                enmRotateFlipType = Drawing.RotateFlipType.Rotate90FlipNone
            Case 2
                enmRotateFlipType = Drawing.RotateFlipType.Rotate180FlipNone
            Case 3
                enmRotateFlipType = Drawing.RotateFlipType.Rotate270FlipNone
            Case Else

        End Select
        Return enmRotateFlipType
    End Function

    ''' <summary>
    ''' Returns how an inline picture must be turned, with RotateNoneFlipNone when no turn is
    ''' needed. A picture in a landscape section always gets Rotate270FlipNone; otherwise its
    ''' rotation is read from a floating-shape copy.
    ''' </summary>
    Private Shared Function NeedPicRotation(ByVal pic As Word.InlineShape, ByVal oDocWork As Word.Document) As Drawing.RotateFlipType
        '------------------------------------------------------------
        '画像をシェイプにコンバートして、回転角を取得する
        '------------------------------------------------------------
        Dim enmRotateFlipType As Drawing.RotateFlipType = Drawing.RotateFlipType.RotateNoneFlipNone
        Dim rng As Word.Range = pic.Range
        Dim sect As Word.Section = rng.Sections(1)
        If sect.PageSetup.Orientation = Word.WdOrientation.wdOrientLandscape Then
            '----------------------------------------------------------
            '横向きセクションの図は強制的に90度回転とする
            '----------------------------------------------------------
            enmRotateFlipType = Drawing.RotateFlipType.Rotate270FlipNone
        Else
            Dim sngRot As Single
            ' The work document is emptied through its window selection and then receives a
            ' formatted copy of the picture. ConvertToShape therefore changes only that copy,
            ' never the picture in the source document. Each call replaces whatever the work
            ' document held before.
            Dim sel As Word.Selection = oDocWork.ActiveWindow.Selection
            sel.WholeStory()
            sel.Delete()
            Dim rngWork = sel.Range
            rngWork.FormattedText = pic.Range.Duplicate
            ' Only the first inline shape of the pasted copy is checked; if none arrived, the
            ' result stays at no turn.
            Dim pic_work As Word.InlineShape = rngWork.InlineShapes.Cast(Of Object)().FirstOrDefault
            If pic_work IsNot Nothing Then
                '-----------------------------------------------------
                '画像をShapeに変換してから回転角を求める
                '-----------------------------------------------------
                Dim shp As Word.Shape = Nothing
                ' A picture that cannot become a Shape is treated as unrotated instead of raising
                ' an error.
                Try
                    shp = pic_work.ConvertToShape
                Catch ex As Exception
                    shp = Nothing
                End Try
                If shp IsNot Nothing Then
                    sngRot = shp.Rotation
                    enmRotateFlipType = GetRotateFlipType(sngRot)
                End If
            End If
        End If
        Return enmRotateFlipType
    End Function

    ''' <summary>
    ''' Find works on the selection here. The current selection range is saved, rngBase is selected
    ''' for the replace, and the saved range is reselected afterwards.
    ''' </summary>
    Public Shared Sub ReplaceLineBreakToParagraph(rngBase As Word.Range)
        '-----------------------------------------------------
        '改行マークを段落マークに置き換える
        '-----------------------------------------------------
        Dim oWin As Word.Window = rngBase.Document.ActiveWindow
        Dim selCur As Word.Selection = oWin.Selection
        Dim rngNow As Word.Range = selCur.Range
        rngBase.Select()
        With oWin.Selection.Find
            .Forward = True
            .MatchWildcards = False
            .Forward = True
            .Wrap = Word.WdFindWrap.wdFindStop
            ' ^l is Word's code for a manual line break and ^p for a paragraph mark; with
            ' wdFindStop the replace-all stays inside the selected rngBase.
            .Text = "^l"
            .MatchFuzzy = False
            .Replacement.Text = "^p"
            .Execute(Replace:=Word.WdReplace.wdReplaceAll)
        End With
        rngNow.Select()
    End Sub

    ''' <summary>
    ''' Converts the document shown in oWin for PCT output. The section ranges come from DocRange,
    ''' and the selection in effect on entry is restored at the end.
    ''' </summary>
    Public Shared Sub ConvToPCT(oWin As Word.Window)
        Dim mySel As Word.Selection = oWin.Selection
        Dim rngSel As Word.Range = mySel.Range
        '------------------------------------
        '文書内の各項目の範囲を取得する
        '------------------------------------
        Dim docRng As DocRange = New DocRange(oWin, False)

        ' The list holds the full ranges of the application, claims, specification, summary and
        ' figures, skipping any that DocRange does not find. Only the application range is deleted
        ' below; the others serve as boundaries that limit how far that deletion may reach.
        Dim lstRemoveRng As List(Of Word.Range) = New List(Of Word.Range)
        '----------------------------------------
        '削除対象リストを作る
        '----------------------------------------
        '願書
        '----------------------------------------
        Dim rngLtrTbl As Word.Range = docRng.GetDocRange("APPLICATION", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        AddRangeList(lstRemoveRng, rngLtrTbl)
        '請求の範囲
        '-----------------------------------------
        Dim rngClaim = docRng.GetDocRange("CLAIM", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        ' The claim heading range is fetched only when a claims section exists. Otherwise it stays
        ' Nothing and the rename step is skipped.
        Dim rngClaimName As Word.Range = Nothing
        If rngClaim IsNot Nothing Then
            '-----------------------------
            'CLAIM全体を削除対象リストに入れる
            '-----------------------------
            AddRangeList(lstRemoveRng, rngClaim)
            '--------------------------------------
            '「特許請求」の範囲を取得して置き換える
            '--------------------------------------
            rngClaimName = docRng.GetDocRange("CLAIM", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Name, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        End If
        '----------------------------------------
        '明細書
        '----------------------------------------
        AddRangeList(lstRemoveRng, docRng.GetDocRange("SPECIFICATION", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None))

        '要約
        Dim rngSummary = docRng.GetDocRange("SUMMARY", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        Dim rngSummaryCaption As Word.Range = Nothing
        If rngSummary IsNot Nothing Then
            AddRangeList(lstRemoveRng, rngSummary)
            ' The summary's Text range is where the domestic item names are later searched for and
            ' removed.
            rngSummaryCaption = docRng.GetDocRange("SUMMARY", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.Text, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        End If

        '図面
        '----------------------------------------
        Dim rngPic As Word.Range = docRng.GetDocRange("FIGURE", clsPatStoryW_BL.ItemRangeInfo.RANGE_TYPE.All, False, False, clsPatStory_DocCommon.TOKU_JITSU_TYPE.None)
        AddRangeList(lstRemoveRng, rngPic)

        'リストを文書の先頭から順の並びにソートする
        lstRemoveRng = (From c In lstRemoveRng Order By c.Start Ascending).ToList()

        ' Grouping the edits in a custom undo record lets one Undo revert the whole conversion.
        ' The Finally block closes the record even when a step throws.
        With oWin.Application.UndoRecord
            .StartCustomRecord("clsPatStoryW_BL.ConvToPCT")
            Try
                If rngLtrTbl IsNot Nothing Then
                    '-------------------------------------------------------------
                    '願書の範囲
                    '-------------------------------------------------------------
                    Dim rngDel As Word.Range = rngLtrTbl.Duplicate
                    '-------------------------------------------------------------
                    '削除範囲の開始位置を決める
                    '-------------------------------------------------------------
                    Dim idx As Integer = lstRemoveRng.IndexOf(rngLtrTbl)
                    ' IndexOf finds the same Range object after the sort. The deletion spans from
                    ' the end of the previous section to the start of the next one, so any text
                    ' between sections goes with the application. Example: if the application at
                    ' 0-500 and claims starting at 520 are the first two entries, idx is 0 and
                    ' characters 0 to 520 are deleted.
                    If idx > 0 Then
                        '------------------------------------------------------------------
                        '一つ前の削除対象の終了位置を開始位置にする
                        '------------------------------------------------------------------
                        Dim rngPrev = lstRemoveRng(idx - 1)
                        rngDel.Start = rngPrev.End
                    Else
                        rngDel.Start = 0
                    End If
                    '----------------------------
                    '削除範囲の終了位置を決める
                    '----------------------------
                    If idx < lstRemoveRng.Count - 1 Then
                        '----------------------------------------------------------
                        '次の削除対象の開始位置を終了位置にする
                        '----------------------------------------------------------
                        Dim rngNext = lstRemoveRng(idx + 1)
                        rngDel.End = rngNext.Start
                    Else
                        '----------------------------------------------------------
                        'この文書の終了位置を終了位置にする
                        '----------------------------------------------------------
                        Dim doc As Word.Document = oWin.Document
                        rngDel.End = doc.Content.End
                    End If

                    '------------------------------
                    '範囲を削除する
                    '------------------------------
                    rngDel.Delete()
                End If

                ' Word ranges follow edits, so the heading range taken before the deletion still
                ' covers the claims heading. Only the first occurrence inside it is replaced.
                If rngClaimName IsNot Nothing Then
                    '-----------------------------------------------------
                    '「特許請求の範囲」を「請求の範囲」に置き換える
                    '-----------------------------------------------------
                    Dim rngWk As Word.Range = rngClaimName.Duplicate
                    With rngWk.Find
                        .Forward = True
                        .Text = "特許請求の範囲"
                        .Replacement.Text = "請求の範囲"
                        If .Execute(Replace:=Microsoft.Office.Interop.Word.WdReplace.wdReplaceOne) Then
                            ' After a successful Execute, rngWk has moved onto the replaced text,
                            ' so SetPasteRangeCond receives just that text with the blue color
                            ' index.
                            Call SetPasteRangeCond(rngWk, Word.WdColorIndex.wdBlue)
                        End If
                    End With
                End If

                If rngSummaryCaption IsNot Nothing Then
                    '-----------------------------------------------------
                    '要約書の項目名が含まれていたら削除する
                    '-----------------------------------------------------
                    Dim dataSum As SummaryData = docRng.SummaryDocData
                    ' The caption text is read again for each item because an earlier item may
                    ' already have removed part of it.
                    For Each itemSum As PSItemData In dataSum.SummaryList
                        Dim strTarget As String = rngSummaryCaption.Text
                        Dim strDmst As String = ""
                        Select Case itemSum.ID
                            Case "SUMMARY", "SUBJECT", "METHOD"
                                '-------------------------------------------------------
                                '要約書、要約書の課題、要約書の解決手段
                                '-------------------------------------------------------
                                Dim aryItemText = itemSum.ItemName
                                ' Matches the item name together with any whitespace around it.
                                ' Prefixing "" turns a Nothing text into an empty string, so
                                ' Regex.Match always gets a string.
                                Dim cols = Regex.Match("" & strTarget, "\s*" & Regex.Escape(aryItemText) & "\s*")
                                If cols.Success = True Then
                                    strDmst = cols.Value
                                End If
                            Case "SELECT_FIGURE"
                                '-------------------------------------------------------
                                '選択図
                                '-------------------------------------------------------
                                Dim aryItemText = itemSum.ItemName
                                ' For the selected-figure item, [\S\s]* extends the match from the
                                ' name to the end of the text, so the name and everything after it
                                ' are removed.
                                Dim cols = Regex.Match("" & strTarget, "\s*" & Regex.Escape(aryItemText) & "[\S\s]*")
                                If cols.Success = True Then
                                    strDmst = cols.Value
                                End If
                            Case Else
                                '-------------------------------------------------------
                                '上記以外
                                '-------------------------------------------------------
                        End Select
                        '--------------------------------------------------------
                        '指定された範囲の国内要約に関する項目を削除する
                        '--------------------------------------------------------
                        If strDmst <> "" Then
                            ' An empty strDmst means either no match or an item ID outside the
                            ' handled ones, and nothing is deleted.
                            DeleteDomesticSummaryWord(rngSummaryCaption, strDmst)
                        End If
                    Next
                End If

                '------------------------------------------------------
                '元の選択位置に戻る
                '------------------------------------------------------
                oWin.ScrollIntoView(rngSel)
                ' rngSel was taken before the edits and Word has shifted it along with them, so
                ' reselecting it returns the cursor to the same text.
                rngSel.Select()
            Finally
                .EndCustomRecord()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Adds rng only when DocRange found the section, so the list never holds Nothing when it is
    ''' sorted by Start.
    ''' </summary>
    Private Shared Sub AddRangeList(lst As List(Of Word.Range), rng As Word.Range)
        If rng IsNot Nothing Then
            lst.Add(rng)
        End If
    End Sub

    ''' <summary>
    ''' Works on a duplicate so that Find does not move rngBase, which the caller reuses for later
    ''' items. Every occurrence of strDmst in the range is replaced with nothing.
    ''' </summary>
    Private Shared Sub DeleteDomesticSummaryWord(rngBase As Word.Range, strDmst As String)
        Dim rngWork = rngBase.Duplicate
        With rngWork.Find
            .Forward = True
            .Text = strDmst
            .Replacement.Text = ""
            .Execute(Replace:=Microsoft.Office.Interop.Word.WdReplace.wdReplaceAll)
        End With
    End Sub

End Class

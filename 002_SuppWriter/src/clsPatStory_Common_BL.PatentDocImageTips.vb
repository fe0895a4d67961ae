' Renders a patent drawing with coloured sign highlights, keeps the list of sign areas, maps
' rectangles between rotations, and lays out sign tips beside the drawing while computing the
' extra margins they need. Every public GetImage overload passes to one private GetImage. That
' method reads the temp file stored by SetInit, paints highlights from m_lstFigureSignInfo, then
' shrinks and rotates the result. AddSignInfo edits m_lstFigureSignInfo, which GetImage and
' SortTip then read. SortTip uses GetInnerImageMargin, which renders a rotated copy through
' GetImage to measure the blank band, then writes TipPos on each FigureSignInfo and sets the
' margin fields and m_reg.
Option Strict On

Imports SuppWriter.clsConstValue
Imports SuppWriter.clsPatStory_Common_BL.PatentDocImage.TIP_SORT_REGION
Imports SuppWriter.clsPatStory_Common_BL.IMAGE_ROTATION

Partial Public Class clsPatStory_Common_BL

    Partial Public Class PatentDocImage
        Implements IDisposable

        ''' <summary>
        ''' Binds the combo box to a DataTable with one row per placement side, each with its
        ''' Japanese caption. There is no row for None. The ID column uses the enum type, so
        ''' SelectedValue compares equal to the reg argument.
        ''' </summary>
        Public Shared Sub SetCboTipRegion(cbo As ComboBox, _
                                   Optional reg As TIP_SORT_REGION = TIP_SORT_REGION.Right)

            Dim dtbSrcBase As New DataTable
            dtbSrcBase.Columns.Add("ID", GetType(TIP_SORT_REGION))
            dtbSrcBase.Columns.Add("TEXT", GetType(String))
            dtbSrcBase.Rows.Add(New Object() { _
                                    TIP_SORT_REGION.Right, "右側" _
                                  })
            dtbSrcBase.Rows.Add(New Object() { _
                                    TIP_SORT_REGION.Top, "上側" _
                                  })
            dtbSrcBase.Rows.Add(New Object() { _
                                    TIP_SORT_REGION.Left, "左側" _
                                  })
            dtbSrcBase.Rows.Add(New Object() { _
                                    TIP_SORT_REGION.Bottom, "下側" _
                                  })
            dtbSrcBase.AcceptChanges()

            With cbo
                .DataSource = dtbSrcBase
                .ValueMember = "ID"
                .DisplayMember = "TEXT"
                ' None has no row in the table, so it is not assigned as the selected value.
                If reg <> TIP_SORT_REGION.None Then .SelectedValue = reg
            End With

        End Sub

        ''' <summary>
        ''' Returns a full-resolution image (no shrink) at the given angle. Only the given signs are
        ''' highlighted, and each of them gets its colour from the palette unless it is already
        ''' committed or kept.
        ''' </summary>
        Public Function GetImage(ByVal ang As IMAGE_ANGLE, _
                                 ByVal ParamArray asgn As PatentDocSign()) As System.Drawing.Bitmap
            Return GetImage(Nothing, False, False, ang, asgn, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Returns a shrunk image. When blnKeepHilight is set, a sign that already has a
        ''' non-default colour keeps it instead of getting a new palette colour.
        ''' </summary>
        Public Function GetImage(ByVal ang As IMAGE_ANGLE, _
                                 ByVal blnKeepHilight As Boolean, _
                                 ByVal ParamArray asgn As PatentDocSign()) As System.Drawing.Bitmap
            Return GetImage(Nothing, True, blnKeepHilight, ang, asgn, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Uses the current Angle and shrinks the result. Signs in lstSign whose UsedColor is set
        ''' are highlighted with their own colours, and their back colours plus lstExceptColor are
        ''' kept out of automatic colour choice for the signs in asgn.
        ''' </summary>
        Public Function GetImage(ByVal lstSign As List(Of PatentDocSign), _
                                 ByVal asgn As PatentDocSign(), _
                                 Optional lstExceptColor As List(Of Color) = Nothing) As System.Drawing.Bitmap
            Return GetImage(lstSign, True, False, Me.Angle, asgn, Nothing, lstExceptColor)
        End Function

        ''' <summary>
        ''' Area mode: paints each rectangle white on red and ignores signs. The rectangles are in
        ''' the pixel coordinates of the unrotated source image.
        ''' </summary>
        Public Function GetImage(ByVal arec As Rectangle()) As System.Drawing.Bitmap
            Return GetImage(Nothing, True, False, Me.Angle, New PatentDocSign() {}, arec, Nothing)
        End Function

        ''' <summary>
        ''' Core renderer. It copies the source file into a working bitmap and highlights either
        ''' sign areas or the rectangles in arec. It may change sign colours as a side effect, then
        ''' shrinks and rotates a copy that the caller must dispose. Sign mode runs only when arec
        ''' is Nothing.
        ''' </summary>
        Private Function GetImage(ByVal lstSign As List(Of PatentDocSign), _
                                  ByVal blnShrinkDocSize As Boolean, _
                                  ByVal blnKeepHilight As Boolean, _
                                  ByVal ang As IMAGE_ANGLE, _
                                  ByVal asgn As PatentDocSign(), _
                                  Optional ByVal arec As Rectangle() = Nothing, _
                                  Optional lstExceptColor As List(Of Color) = Nothing) As System.Drawing.Bitmap

            Dim imgRet As Bitmap

            Dim lstArea As New List(Of Rectangle)

            Dim lstBackColorUsedOnDoc As New List(Of Color)
            Dim lstSignUsedOnDoc As New List(Of PatentDocSign)
            Dim lstSignToHilight As New List(Of PatentDocSign)
            ' lstBackColorUsedOnDoc holds back colours that auto-assignment must avoid. The
            ' warning colour is always in it, so a newly picked highlight never matches it unless
            ' the palette is exhausted and the list is cleared.
            lstBackColorUsedOnDoc.Add(PatentDocSign.DEFAULT_BACK_COLOR_WARN)
            If lstExceptColor IsNot Nothing Then lstBackColorUsedOnDoc.AddRange(lstExceptColor)

            ' The file-backed source is drawn into a new bitmap of the same size. All painting
            ' happens on this copy, and the source is disposed when the outer Using block ends.
            Using imgSource As New Bitmap(m_tmpImage.FileName)
                Dim intWidth As Integer = imgSource.Width
                Dim intHeight As Integer = imgSource.Height
                Using imgWork As New Bitmap(intWidth, intHeight)
                    Using g As Graphics = Graphics.FromImage(imgWork)
                        g.DrawImage(imgSource, 0, 0, intWidth, intHeight)
                    End Using

                    If arec Is Nothing Then
                        If lstSign IsNot Nothing Then
                            ' Signs with committed colours are highlighted first, then asgn is
                            ' appended. Distinct drops repeats according to PatentDocSign
                            ' equality, so a sign passed both ways is painted once.
                            lstSignToHilight = lstSign.FindAll(Function(x) x.UsedColor)
                            lstSignUsedOnDoc.AddRange(lstSign)
                            lstBackColorUsedOnDoc.AddRange(From c As PatentDocSign In lstSign Where c.UsedColor Select c.BackColor)
                        End If
                        lstSignToHilight.AddRange(asgn)
                        lstSignToHilight = lstSignToHilight.Distinct.ToList
                    End If

                    ' A copy of the page taken before any highlight is painted. Every
                    ' HighLightImage call receives this same unhighlighted snapshot together with
                    ' imgWork.
                    Using imgHiLightBase As Bitmap = CType(imgWork.Clone, Bitmap)

                        If arec Is Nothing Then 'sign
                            '確定の色に戻す
                            For Each sgn As PatentDocSign In lstSignToHilight
                                '図の枠取得
                                lstArea.Clear()
                                ' One sign text can own several FigureSignInfo entries, so the
                                ' areas of every entry whose Sign equals this sign are collected.
                                For Each figSign As FigureSignInfo In m_lstFigureSignInfo.FindAll(Function(x) x.Sign = sgn.Sign)
                                    lstArea.AddRange(figSign.SignAreaList)
                                Next

                                Dim ht As HilightTextColor.TEXT_COLOR
                                ' Colours are chosen in a fixed order. Committed or kept colours
                                ' are reused, then existing non-default colours when
                                ' blnKeepHilight is set. Otherwise a palette colour is picked that
                                ' avoids every back colour recorded so far.
                                If sgn.UsedColor OrElse sgn.KeepColor Then
                                    ht = New HilightTextColor.TEXT_COLOR(sgn.ForeColor, sgn.BackColor, String.Empty)
                                ElseIf blnKeepHilight AndAlso Not sgn.IsDefaultColor Then
                                    ht = New HilightTextColor.TEXT_COLOR(sgn.ForeColor, sgn.BackColor, String.Empty)
                                Else
                                    Dim hc As New HilightTextColor(ColorListForHilight, lstBackColorUsedOnDoc.ToArray)
                                    ' When no palette colour is left (Count is 0), the palette is
                                    ' rebuilt with no exclusions and the used list is cleared.
                                    ' Colours then start repeating instead of the method failing.
                                    If hc.Count = 0 Then
                                        hc = New HilightTextColor(ColorListForHilight, New Color() {})
                                        lstBackColorUsedOnDoc.Clear()
                                    End If
                                    ht = hc.GetTextColor(sgn.Sign)
                                    sgn.ForeColor = ht.ForeColor
                                    sgn.BackColor = ht.BackColor
                                    ' The new back colour is recorded so the next auto-coloured
                                    ' sign in this loop gets a different one.
                                    lstBackColorUsedOnDoc.Add(ht.BackColor)
                                End If
                                ' A sign with no recorded area still gets its colours assigned
                                ' below, but nothing is painted for it.
                                If lstArea.Count > 0 Then
                                    clsPatStory_Common_BL.HighLightImage(imgWork, ht, lstArea.ToArray, imgHiLightBase)
                                End If
                                sgn.ForeColor = ht.ForeColor
                                sgn.BackColor = ht.BackColor
                                ' Signs that were highlighted are removed here, so after the loop
                                ' lstSignUsedOnDoc holds only lstSign members that had no
                                ' highlight.
                                lstSignUsedOnDoc.Remove(sgn)
                            Next

                            '確定の色設定がないリストは白色に
                            For Each sgn As PatentDocSign In lstSignUsedOnDoc
                                ' Signs that were not highlighted and have no committed colour are
                                ' reset to the default colour, so a stale assigned colour does not
                                ' survive into later calls.
                                If Not sgn.UsedColor Then
                                    sgn.SetDefaultColor()
                                End If
                            Next

                        Else 'area
                            Dim ht As New HilightTextColor.TEXT_COLOR(Color.White, Color.Red, String.Empty)
                            Call clsPatStory_Common_BL.HighLightImage(imgWork, ht, arec, imgHiLightBase)
                        End If

                    End Using

                    ' Shrink limits apply before rotation, so they bound the width and height of
                    ' the unrotated page. The else branch clones because imgWork is disposed when
                    ' its Using block ends.
                    If blnShrinkDocSize Then
                        imgRet = ShrinkImage(imgWork, DOC_IMAGE_MAX_WIDTH, DOC_IMAGE_MAX_HEIGHT)
                    Else
                        imgRet = CType(imgWork.Clone, Drawing.Bitmap)
                    End If

                End Using

            End Using

            ' Angle0 and any other value leave the image unrotated.
            Select Case ang
                Case IMAGE_ANGLE.Angle90
                    imgRet.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case IMAGE_ANGLE.Angle180
                    imgRet.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case IMAGE_ANGLE.Angle270
                    imgRet.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select

            Return imgRet
        End Function

        ''' <summary>
        ''' Moves screen areas to sign strSign. An existing area of any sign, this one included,
        ''' that clsUtil.IsIntersectRectangle matches against a new area with the 0.7 argument is
        ''' removed. Entries left with no areas are dropped, and the new areas are then added to the
        ''' matching entry or to a new one. Example: sign 10 owns only area A; adding sign 12 with a
        ''' rectangle overlapping A removes sign 10's entry, and sign 12 gains the rectangle.
        ''' </summary>
        Public Sub AddSignInfo(ByVal strSign As String, _
                               ByVal ParamArray arecSignArea As Rectangle())

            Dim lstRemove As New List(Of FigureSignInfo)

            For Each figSign As FigureSignInfo In m_lstFigureSignInfo
                For Each recArea As Rectangle In arecSignArea
                    ' FindAll returns a separate list, so removing its items from SignAreaList
                    ' does not disturb the enumeration.
                    Dim lstIntersect As List(Of Rectangle) = figSign.SignAreaList.FindAll(Function(x) clsUtil.IsIntersectRectangle(x, recArea, 0.7))
                    For Each rec As Rectangle In lstIntersect
                        figSign.SignAreaList.Remove(rec)
                    Next
                Next
                If figSign.SignAreaList.Count = 0 Then
                    lstRemove.Add(figSign)
                End If
            Next

            ' Removal is deferred because removing from m_lstFigureSignInfo inside the For Each
            ' above would throw InvalidOperationException.
            For Each figSign As FigureSignInfo In lstRemove
                m_lstFigureSignInfo.Remove(figSign)
            Next

            ' Lookup uses EqualSign, while GetImage and SortTip match sign text with the =
            ' operator.
            Dim figFound As FigureSignInfo = m_lstFigureSignInfo.Find(Function(x) x.EqualSign(strSign))
            If figFound Is Nothing Then
                m_lstFigureSignInfo.Add(New FigureSignInfo(strSign, arecSignArea))
            Else
                figFound.SignAreaList.AddRange(arecSignArea)
            End If

        End Sub

        ''' <summary>
        ''' Converts a display angle into the rotation needed from upright. Any value other than 90,
        ''' 180 or 270 maps to None.
        ''' </summary>
        Public Shared Function AngleToRotationFrom0(ByVal ang As IMAGE_ANGLE) As IMAGE_ROTATION
            Select Case ang
                Case IMAGE_ANGLE.Angle90
                    Return IMAGE_ROTATION.Rotate90
                Case IMAGE_ANGLE.Angle180
                    Return IMAGE_ROTATION.Rotate180
                Case IMAGE_ANGLE.Angle270
                    Return IMAGE_ROTATION.Rotate270
                Case Else
                    Return IMAGE_ROTATION.None
            End Select
        End Function

        ''' <summary>
        ''' Maps recArea from an image of size sizBase (the size before rotation) into the
        ''' coordinates of that image after rotation. Example for the Angle90 case: sizBase 100 by
        ''' 200 and rect (10,20,30,40) give x = 200-20-40 = 140, y = 10, width 40, height 30, which
        ''' is that rectangle after a clockwise quarter turn.
        ''' </summary>
        Public Shared Function GetNewRectangle(ByVal sizBase As Size, _
                                               ByVal recArea As Rectangle, _
                                               ByVal rot As IMAGE_ROTATION, _
                                               Optional ByVal blnReverse As Boolean = False) As Rectangle

            Dim ang_temp As IMAGE_ANGLE = IMAGE_ANGLE.Angle0
            ' blnReverse only changes quarter turns: an extra Rotate180 passes through GetNewAngle
            ' before rot. A 180 turn is its own inverse, so it is left as is.
            If blnReverse Then
                Select Case rot
                    Case IMAGE_ROTATION.Rotate90, IMAGE_ROTATION.Rotate270
                        ang_temp = GetNewAngle(ang_temp, IMAGE_ROTATION.Rotate180)
                End Select
            End If

            ang_temp = GetNewAngle(ang_temp, rot)

            Dim xtmp As Integer
            Dim ytmp As Integer
            Dim wtmp As Integer
            Dim htmp As Integer

            Select Case ang_temp
                Case IMAGE_ANGLE.Angle270
                    xtmp = recArea.Y
                    ytmp = sizBase.Width - recArea.X - recArea.Width
                    wtmp = recArea.Height
                    htmp = recArea.Width
                Case IMAGE_ANGLE.Angle180
                    xtmp = sizBase.Width - recArea.X - recArea.Width
                    ytmp = sizBase.Height - recArea.Y - recArea.Height
                    wtmp = recArea.Width
                    htmp = recArea.Height
                Case IMAGE_ANGLE.Angle90
                    xtmp = sizBase.Height - recArea.Y - recArea.Height
                    ytmp = recArea.X
                    wtmp = recArea.Height
                    htmp = recArea.Width
                Case Else
                    xtmp = recArea.X
                    ytmp = recArea.Y
                    wtmp = recArea.Width
                    htmp = recArea.Height
            End Select

            Return New Rectangle(xtmp, ytmp, wtmp, htmp)
        End Function

        ''' <summary>
        ''' Image kind, stored when SetInit runs.
        ''' </summary>
        Private m_imgType As IMAGE_TYPE
        ''' <summary>
        ''' Temp file holding the page image. Every GetImage call reopens it, so it must exist for
        ''' the object's lifetime.
        ''' </summary>
        Private m_tmpImage As clsUtil.TempFile

        Private m_strImageNo As String
        ''' <summary>
        ''' Pixel size of the unrotated, unshrunk source. It is set only when SetInit reads the
        ''' image.
        ''' </summary>
        Private m_sizImage As Size


        ''' <summary>
        ''' Stores the identity fields, then reads the image once to record its size and shrink
        ''' ratio. With blnForConvertOnly the file is never opened, so m_sizImage and the ratio keep
        ''' their previous values.
        ''' </summary>
        Private Sub SetInit(ByVal imgType As IMAGE_TYPE, _
                            ByVal strImageNo As String, _
                            ByVal tmpFile As clsUtil.TempFile, _
                            Optional ByVal blnForConvertOnly As Boolean = False)

            Me.m_imgType = imgType
            ' The image number is trimmed and then passed through clsUtil.ConvWideChar before it
            ' is stored.
            Me.m_strImageNo = clsUtil.ConvWideChar(Trim(strImageNo))
            Me.m_tmpImage = tmpFile

            If blnForConvertOnly Then
                Exit Sub
            End If

            Dim dblRatioH As Double = 1
            Dim dblRatioW As Double = 1
            Dim intDpi As Integer = 0

            Try
                Using imgTmp As New Bitmap(Me.m_tmpImage.FileName)
                    m_sizImage = imgTmp.Size
                    If imgTmp.Width > DOC_IMAGE_MAX_WIDTH Then
                        dblRatioW = DOC_IMAGE_MAX_WIDTH / imgTmp.Width
                    End If
                    If imgTmp.Height > DOC_IMAGE_MAX_HEIGHT Then
                        dblRatioH = DOC_IMAGE_MAX_HEIGHT / imgTmp.Height
                    End If
                End Using

                ' The smaller ratio wins so that both limits hold. Example: with limits of 1000 by
                ' 1500, a 2000 by 1000 image gives ratioW 0.5 and ratioH 1, so the ratio is 0.5.
                ' When neither side exceeds its limit, m_dblDocShrinkRatio is not assigned here.
                If dblRatioW < 1 OrElse dblRatioH < 1 Then
                    If dblRatioW < dblRatioH Then
                        Me.m_dblDocShrinkRatio = dblRatioW
                    Else
                        Me.m_dblDocShrinkRatio = dblRatioH
                    End If
                End If

            Catch ex As Exception
                ' Logs the file name and whether the file exists, then rethrows so callers still
                ' see the failure.
                clsLog.WriteLog("clsPatStoryCommon_BL.PatentDocImage.SetInit", clsLog.ERR_LEVEL.ERR, _
                                 "イメージ読込エラー" & vbTab & Me.m_tmpImage.FileName & vbTab & _
                                  CStr(IO.File.Exists(Me.m_tmpImage.FileName)))
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Returns a new bold font at the tip size in points, which the caller must dispose.
        ''' </summary>
        Public Function GetTipFont() As System.Drawing.Font
            Return New System.Drawing.Font(m_strTipFontName, m_intTipFontSize, System.Drawing.FontStyle.Bold, _
                                         System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        End Function

        ''' <summary>
        ''' Tip box size: the sign and its text are measured separately (the text with a 250
        ''' argument) and placed side by side. The box adds 2 pixels plus DEFAULT_FONT_SIZE to the
        ''' width, and DEFAULT_FONT_SIZE to the height of the taller part.
        ''' </summary>
        Private Function GetTipSize(ByVal sgn As PatentDocSign, _
                                    ByVal fnt As Font) As Size

            Dim sizSgn As Size = clsPatStory_Common_BL.PatentDocSign.GetTextSize(sgn.Sign, fnt, 0)
            Dim sizTxt As Size = clsPatStory_Common_BL.PatentDocSign.GetTextSize(sgn.Text, fnt, 250)

            Dim intWid As Integer = sizSgn.Width + sizTxt.Width + 2 + DEFAULT_FONT_SIZE
            Dim intHei As Integer = Math.Max(sizSgn.Height, sizTxt.Height) + DEFAULT_FONT_SIZE

            Return New Size(intWid, intHei)

        End Function

        ''' <summary>
        ''' Renders the shrunk page at the current Angle and turns it so the side named by reg faces
        ''' up. Right needs a 270 turn, Left 90 and Bottom 180, while Top is left as is.
        ''' GetInnerImageMargin can then always scan from the top row.
        ''' </summary>
        Private Function RotateImageForMeasureMargin(ByVal reg As TIP_SORT_REGION) As Bitmap

            Dim imgRet As Bitmap = GetImage(Nothing, True, False, Angle, New PatentDocSign() {}, Nothing, Nothing)

            Select Case reg
                Case TIP_SORT_REGION.Bottom
                    imgRet.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case TIP_SORT_REGION.Left
                    imgRet.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case TIP_SORT_REGION.Right
                    imgRet.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
            Return imgRet

        End Function

        ''' <summary>
        ''' Places the tip of each sign found in lstSgn around the shrunk page and sets the four
        ''' margins to the extra space needed beyond the page. Tips on Top or Bottom flow left to
        ''' right and wrap onto new lines at the page width. Tips on Left or Right stack downward.
        ''' With None, all tip positions are reset and the margins keep their values.
        ''' </summary>
        Public Sub SortTip(ByVal lstSgn As List(Of PatentDocSign), _
                           ByVal fntBase As Font, _
                           ByVal intImageTop As Integer, _
                           ByVal intFigNoTextHeight As Integer, _
                           ByVal reg As TIP_SORT_REGION)

            If reg = TIP_SORT_REGION.None Then
                For Each figs As FigureSignInfo In Me.m_lstFigureSignInfo
                    figs.ResetTipPos()
                Next
                Exit Sub
            End If

            Dim intBasePosLeft As Integer = 0
            Dim intBasePosTop As Integer = 0
            Dim intMaxWidth As Integer = 0
            Dim intMaxHeight As Integer = 0
            Dim intBottom As Integer = 0

            Dim sizImg As Size = Me.ImageSizeByAngle
            ' Page size after shrinking, rounded up, used as the wrap width and as the height
            ' limit for stacked tips.
            Dim intWidthMax As Integer = CInt(Math.Ceiling(sizImg.Width * m_dblDocShrinkRatio))
            Dim intHeightMax As Integer = CInt(Math.Ceiling(sizImg.Height * m_dblDocShrinkRatio))
            Me.m_intTopMargin = 0
            Me.m_intBottomMargin = 0
            Me.m_intLeftMargin = 0
            Me.m_intRightMargin = 0
            Dim fntTip As Font = New Font(fntBase.FontFamily, CSng(Me.m_intTipFontSize), FontStyle.Bold)

            ' Tips may overlap the blank band on that side, less 20 pixels. Example: a blank band
            ' of 50 rows gives intMerPx 30, so the tips need 30 pixels less of extra margin. Each
            ' call renders and scans the whole page.
            Dim intMerPx As Integer = Me.GetInnerImageMargin(reg) - 20

            Dim intInitialPosY As Integer = intImageTop
            Select Case reg
                Case TIP_SORT_REGION.Bottom
                    ' Bottom tips start intMerPx above the page bottom, inside the blank band.
                    ' Right tips start intMerPx inside the right edge. Top and Left tips start at
                    ' intImageTop and x = 0.
                    intInitialPosY = CInt(Math.Ceiling(ImageSizeByAngle.Height * m_dblDocShrinkRatio) + intImageTop - intMerPx)
                Case TIP_SORT_REGION.Right
                    intBasePosLeft = CInt(Math.Ceiling(ImageSizeByAngle.Width * m_dblDocShrinkRatio) - intMerPx)
            End Select
            Dim intTop As Integer = intInitialPosY

            ' Tips are ordered by SignNumSortKey built from each sign text.
            Dim lstFigSgn = (From fig In Me.FigureSignInfoList Order By New SignNumSortKey(fig.Sign)).ToList

            Dim intMaxHeightInLine As Integer = 0 '列(行)内の最大サイズ
            For j As Integer = 0 To lstFigSgn.Count - 1
                Dim figSgn As FigureSignInfo = lstFigSgn(j)

                Dim sgn As PatentDocSign = lstSgn.Find(Function(x) x.Sign = figSgn.Sign)
                ' A sign missing from lstSgn is skipped, and its TipPos keeps whatever value it
                ' had.
                If sgn Is Nothing Then Continue For

                Dim sizTip As Size = Me.GetTipSize(sgn, fntTip)
                Dim intIncToMove As Integer = sizTip.Height

                intBottom = Math.Max(intBottom, intTop + intIncToMove)
                Select Case reg
                    Case TIP_SORT_REGION.Top, TIP_SORT_REGION.Bottom

                        ' A line wraps only when it already holds a tip, so a tip wider than the
                        ' page sits on its own line instead of wrapping forever.
                        If intBasePosLeft > 0 Then
                            If (intBasePosLeft + sizTip.Width) > intWidthMax Then
                                intBasePosLeft = 0
                                intTop = intTop + intMaxHeightInLine
                                intBottom = intBottom + intIncToMove

                                intMaxHeightInLine = 0
                            End If
                        End If

                        If intIncToMove > intMaxHeightInLine Then
                            intMaxHeightInLine = intIncToMove
                        End If

                        intMaxWidth = Math.Max(intMaxWidth, intBasePosLeft + sizTip.Width)

                    Case TIP_SORT_REGION.Left, TIP_SORT_REGION.Right

                        ' On Left or Right the widest tip sets the margin, held in intMaxHeight
                        ' because the measurement was done on the rotated page.
                        intMaxHeight = Math.Max(intMaxHeight, sizTip.Width)
                End Select

                '描画位置設定
                lstFigSgn(j).TipPos = New Point(intBasePosLeft, intTop)

                ' Top and Bottom advance x along the line. Left and Right fall through to move y
                ' to the bottom of the last tip, which stacks the tips vertically.
                Select Case reg
                    Case TIP_SORT_REGION.Top, TIP_SORT_REGION.Bottom
                        intBasePosLeft = intBasePosLeft + sizTip.Width
                        Continue For
                    Case TIP_SORT_REGION.Left
                    Case TIP_SORT_REGION.Right
                    Case Else
                        Continue For
                End Select
                intTop = intBottom
            Next
            fntTip.Dispose()

            Dim intIncHeight As Integer
            Select Case reg
                Case TIP_SORT_REGION.Top, TIP_SORT_REGION.Bottom
                    ' Margin = height of the tip block minus the blank band used. Example: tips
                    ' from y 100 to 180 with intMerPx 30 give 80 - 30 = 50. Any line wider than
                    ' the page adds the overflow as right margin.
                    intIncHeight = intBottom - intInitialPosY - intMerPx
                    If reg = TIP_SORT_REGION.Top Then
                        Me.m_intTopMargin = intIncHeight
                    Else
                        Me.m_intBottomMargin = intIncHeight
                    End If
                    If intMaxWidth > intWidthMax Then
                        Me.m_intRightMargin = intMaxWidth - intWidthMax
                    End If
                Case TIP_SORT_REGION.Left, TIP_SORT_REGION.Right
                    intIncHeight = intMaxHeight - intMerPx
                    If reg = TIP_SORT_REGION.Left Then
                        Me.m_intLeftMargin = intIncHeight
                    Else
                        Me.m_intRightMargin = intIncHeight
                    End If
                    ' Stacked tips that run past the shrunk page height add the overflow as bottom
                    ' margin.
                    If intBottom - intImageTop > intHeightMax Then
                        Me.m_intBottomMargin = intBottom - intImageTop - intHeightMax
                    End If
            End Select

            ' A negative result means the tips fit inside the blank band, so no margin is needed.
            If m_intTopMargin < 0 Then m_intTopMargin = 0
            If m_intBottomMargin < 0 Then m_intBottomMargin = 0
            If m_intLeftMargin < 0 Then m_intLeftMargin = 0
            If m_intRightMargin < 0 Then m_intRightMargin = 0

            ' Remembers the region used for the current tip layout.
            m_reg = reg

            Return

        End Sub

        ''' <summary>
        ''' Returns how many blank rows lie on the reg side of the rendered page. It scans the
        ''' turned copy from the top for the first pixel byte below 192. If no dark byte is found it
        ''' returns the full height, and a first dark byte in row 37 returns 37.
        ''' </summary>
        Public Function GetInnerImageMargin(ByVal reg As TIP_SORT_REGION) As Integer

            Dim sizSurfaceImage As Size
            Dim bys As Byte()
            Dim intStride As Integer

            Using imgTmp As Bitmap = RotateImageForMeasureMargin(reg)

                sizSurfaceImage = imgTmp.Size

                ' The bitmap is locked as 24bpp, so each pixel takes three bytes whatever the
                ' source format is. The bytes are copied out before unlocking, and the lock ends
                ' before the bitmap is disposed.
                Dim bmpData As Imaging.BitmapData = imgTmp.LockBits(New Rectangle(Point.Empty, sizSurfaceImage), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)
                intStride = bmpData.Stride
                Dim num As Integer = intStride * sizSurfaceImage.Height
                Dim ptr As IntPtr = bmpData.Scan0
                ReDim bys(num - 1)
                Runtime.InteropServices.Marshal.Copy(ptr, bys, 0, num)
                imgTmp.UnlockBits(bmpData)

            End Using

            Dim intTop As Integer = sizSurfaceImage.Height
            For j As Integer = 0 To bys.Length - 1
                ' Bytes past width*3 in each row are stride padding and are ignored. Any one
                ' channel below 192 counts, so a strongly coloured pixel counts as ink even if it
                ' is light.
                If j Mod intStride < sizSurfaceImage.Width * 3 Then
                    If bys(j) < 192 Then
                        intTop = j \ intStride
                        Exit For
                    End If
                End If
            Next

            Return intTop

        End Function

        ''' <summary>
        ''' Side of the page where SortTip places tips. None means no layout.
        ''' </summary>
        Public Enum TIP_SORT_REGION As Integer
            None = 0
            Top = 1
            Bottom = 2
            Left = 3
            Right = 4
        End Enum

#Region " IDisposable Support "

        Public Delegate Sub TipFontSizeChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        ' オーバーロードされたDispose メソッドは、カスタム クリーンアップ コード用のコードをどこに記述するかを示します。
        'カスタム クリーンアップ コードは、クラスに含まれているそれぞれのフィールド上でDispose メソッドを呼び出します。
        'このコードを共有デストラクタで呼び出します。
        Public Sub Dispose() Implements IDisposable.Dispose
            ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
            Dispose(True)
            ' このオブジェクトに対してファイナライザのコードが実行されないようにします。
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Sign areas plus the tip position last assigned by SortTip. Point.Empty means the position
    ''' has been reset.
    ''' </summary>
    Public Class FigureSignInfo
        Inherits FigureSignAreas

        Public Sub New(strSign As String, ParamArray arecSignArea As Rectangle())
            MyBase.New(strSign, arecSignArea)
        End Sub

        Private m_posTip As Point = Point.Empty
        Public Property TipPos As Point
            Get
                Return m_posTip
            End Get
            Set(value As Point)
                m_posTip = value
            End Set
        End Property

        Public Sub ResetTipPos()
            m_posTip = Point.Empty
        End Sub
    End Class

End Class

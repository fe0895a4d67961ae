' Recolors rectangular areas of a bitmap into two colors, maps rectangles and angles through
' quarter-turn rotations and scaling, parses numbers written with a "×10" exponent, rejoins text
' lines that were wrapped at a fixed width, and matches words against keywords in a search mode
' chosen in a combo box. GetZoomedArea rotates a rectangle through GetRotatedArea, which composes
' angles with GetRotatedAngle, and only then scales it. RemoveIntervalNewLine measures tag-free
' lines from GetTextWithoutTag and compares them with the wrap width held in a NearWidthFilter.
' SetThesaurusSearchMethodCombo must bind the combo before IsMatchKeyWord reads its SelectedValue
' and passes that mode to IsMatchThesaurusKeyWord for each keyword. No state is kept between
' calls; everything flows through arguments and return values.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class clsPatStory_Common_BL

    ''' <summary>
    ''' image area highlight process
    ''' </summary>
    ''' <param name="bmpTarget">target image</param>
    ''' <param name="tco">foreground and background color</param>
    ''' <param name="arec">area rectangle</param>
    ''' <param name="bmpOrg">source image (a copy of the target when omitted)</param>
    Public Shared Sub HighLightImage(ByVal bmpTarget As System.Drawing.Bitmap,
                                     ByVal tco As HilightTextColor.TEXT_COLOR,
                                     ByVal arec As Rectangle(),
                                     Optional ByVal bmpOrg As Bitmap = Nothing)

        ' Records whether the source bitmap was cloned here, so the Finally block disposes only
        ' that clone and never a bitmap the caller passed in.
        Dim blnIsNewOrg As Boolean = False
        Try
            If bmpOrg Is Nothing Then
                blnIsNewOrg = True
                ' The clone is taken before any area is written, so every area reads untouched
                ' pixels even when areas overlap and an earlier pass already recolored the target.
                bmpOrg = CType(bmpTarget.Clone(), Bitmap)
            End If

            Dim bmDataTarget As Drawing.Imaging.BitmapData
            Dim bmData As Drawing.Imaging.BitmapData
            Dim bOrgR, bOrgG, bOrgB As Byte
            Dim Tmpbuf As Byte()
            Dim nCchars As Integer
            Dim nPitch As Integer
            Dim nptr As IntPtr

            Dim foridx As Integer
            For foridx = 0 To (arec.Length - 1)
                Dim rec As Rectangle = arec(foridx)

                ' Right-edge clipping: with a bitmap 100 wide, X 90 and Width 15, offsetX is 100 -
                ' 105 - 1 = -6, so Width becomes 9 and the area covers columns 90 to 98.
                Dim offsetX As Integer = bmpOrg.Width - (rec.X + rec.Width) - 1
                If offsetX < 0 Then
                    rec.Width += offsetX
                End If
                Dim offsetY As Integer = bmpOrg.Height - (rec.Y + rec.Height) - 1
                If offsetY < 0 Then
                    rec.Height += offsetY
                End If

                Try
                    ' If the area still cannot be locked, for example when X or Y is negative, the
                    ' error is logged and the whole method returns, so later areas are not
                    ' processed; the Finally block still disposes the clone.
                    bmData = bmpOrg.LockBits(rec, Drawing.Imaging.ImageLockMode.[ReadOnly],
                                             Drawing.Imaging.PixelFormat.Format24bppRgb)
                Catch ex As Exception
                    Call clsLog.WriteLog("clsPatStoryCommon_BL.HighLightImage",
                                         clsLog.ERR_LEVEL.ERR, ex.ToString)
                    Return
                End Try

                nPitch = bmData.Stride
                ' 24 bpp square pixels
                nptr = bmData.Scan0
                ' Scan0 points to pixel(0, 0)
                nCchars = nPitch * rec.Height
                ' total bytes in the area
                ReDim Tmpbuf(nCchars - 1)
                ' Stride is the byte length of one row including padding, so stride times height
                ' bytes covers every row of the locked area, and positions are later computed with
                ' a stride.
                System.Runtime.InteropServices.Marshal.Copy(nptr, Tmpbuf, 0, nCchars)
                ' buf is now populated with pixels
                bmpOrg.UnlockBits(bmData)

                Try
                    bmDataTarget = bmpTarget.LockBits(rec, Drawing.Imaging.ImageLockMode.[ReadWrite],
                                                      Drawing.Imaging.PixelFormat.Format24bppRgb)
                Catch exep As Exception
                    ' This failure returns without logging, and the areas after this one are left
                    ' unprocessed.
                    Return
                End Try
                nPitch = bmDataTarget.Stride
                ' 24 bpp square pixels
                nptr = bmDataTarget.Scan0
                ' Scan0 points to pixel(0, 0)
                nCchars = nPitch * rec.Height
                ' total bytes in the area
                Dim buf(nCchars - 1) As Byte
                ' The target's current bytes are loaded so that pixels skipped below keep their
                ' existing values when the buffer is written back.
                System.Runtime.InteropServices.Marshal.Copy(nptr, buf, 0, nCchars)
                ' buf is now populated with pixels

                Dim nidx As Integer
                Dim nidy As Integer
                Dim nPos As Integer
                ' Each slice of 3 bytes holds the Blue, Green, Red channels of a pixel
                For nidx = 0 To rec.Width - 1
                    For nidy = 0 To rec.Height - 1
                        ' Each row starts at a multiple of the stride and each pixel takes 3
                        ' bytes; with stride 300, pixel (4, 2) starts at 2 * 300 + 4 * 3 = 612,
                        ' with blue at 612, green at 613 and red at 614. Both buffers are read at
                        ' this offset using the target's stride, which equals the source's when
                        ' the source is a clone.
                        nPos = nidy * nPitch + nidx * 3
                        bOrgB = Tmpbuf(nPos)
                        bOrgG = Tmpbuf(nPos + 1)
                        bOrgR = Tmpbuf(nPos + 2)

                        ' Source pixels that already equal the background color are skipped and
                        ' keep whatever the target holds.
                        If bOrgR <> tco.BackColor.R OrElse
                         bOrgG <> tco.BackColor.G OrElse
                         bOrgB <> tco.BackColor.B Then

                            ' ExistColorData, called with 0.8, decides the split: accepted pixels
                            ' take the foreground color and all other non-background pixels take
                            ' the background color, so the area becomes two-tone.
                            If ExistColorData(bOrgR, bOrgG, bOrgB, 0.8) Then

                                buf(nPos) = tco.ForeColor.B
                                ' b Channel
                                buf(nPos + 1) = tco.ForeColor.G
                                ' g Channel
                                buf(nPos + 2) = tco.ForeColor.R
                                ' r Channel
                            Else
                                buf(nPos) = tco.BackColor.B
                                buf(nPos + 1) = tco.BackColor.G
                                buf(nPos + 2) = tco.BackColor.R
                            End If

                        End If
                    Next nidy
                Next nidx

                ' The edited buffer must be copied back into the locked memory before UnlockBits;
                ' without it the recoloring would be lost.
                System.Runtime.InteropServices.Marshal.Copy(buf, 0, nptr, nCchars)

                bmpTarget.UnlockBits(bmDataTarget)
            Next foridx

        Finally
            ' Only a clone created above is disposed here.
            If blnIsNewOrg Then
                If bmpOrg IsNot Nothing Then
                    bmpOrg.Dispose()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Synthetic angle calculation
    ''' </summary>
    ''' <param name="ang">angle</param>
    ''' <param name="rot">rotation</param>
    ''' <returns>synthetic angle</returns>
    Public Shared Function GetRotatedAngle(ByVal ang As IMAGE_ANGLE,
                                           ByVal rot As IMAGE_ROTATION) As IMAGE_ANGLE
        ' Adds the underlying values of the two enums and wraps modulo 4, so for non-negative
        ' values the result is always 0 to 3 and repeated composition cycles every four steps.
        Return CType(((ang + rot) Mod 4), IMAGE_ANGLE)
    End Function

    ''' <summary>
    ''' Angle to rotation conversion (when angle is 0)
    ''' </summary>
    ''' <param name="ang">angle</param>
    ''' <returns>rotation</returns>
    Public Shared Function AngleToRotationFrom0(ByVal ang As IMAGE_ANGLE) As IMAGE_ROTATION

        ' Angle0 and any value not listed map to None, which RotateImage treats as no rotation.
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
    ''' image rotation process
    ''' </summary>
    ''' <param name="bmp">image target</param>
    ''' <param name="rot">rotation</param>
    Public Shared Sub RotateImage(ByVal bmp As System.Drawing.Bitmap,
                                  ByVal rot As IMAGE_ROTATION)

        ' RotateFlip turns the caller's bitmap in place and clockwise; None and any other value
        ' leave it unchanged.
        Select Case rot
            Case IMAGE_ROTATION.Rotate90
                bmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Case IMAGE_ROTATION.Rotate180
                bmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Case IMAGE_ROTATION.Rotate270
                bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
        End Select

    End Sub

    ''' <summary>
    ''' Get the coordinates after rotation
    ''' </summary>
    ''' <param name="sizBase">image size</param>
    ''' <param name="recArea">area rectangle</param>
    ''' <param name="rot">rotation</param>
    ''' <returns>rotated area rectangle</returns>
    Public Shared Function GetRotatedArea(ByVal sizBase As Size,
                                          ByVal recArea As Rectangle,
                                          ByVal rot As IMAGE_ROTATION,
                                          Optional ByVal blnReverse As Boolean = False) As Rectangle

        Dim ang As IMAGE_ANGLE = IMAGE_ANGLE.Angle0

        ' For a quarter or three-quarter turn the reverse mapping adds a half turn first, which
        ' turns the mapping the opposite way; a half turn is its own inverse, so it needs no
        ' adjustment.
        If blnReverse Then
            Select Case rot
                Case IMAGE_ROTATION.Rotate90, IMAGE_ROTATION.Rotate270
                    ang = GetRotatedAngle(ang, IMAGE_ROTATION.Rotate180)
            End Select
        End If

        ang = GetRotatedAngle(ang, rot)

        Dim intX As Integer
        Dim intY As Integer
        Dim intWidth As Integer
        Dim intHeight As Integer

        ' sizBase is the size before rotation. With Angle90, base 200 by 100 and area (10, 20, 30,
        ' 40), X is 100 - 20 - 40 = 40 and Y is 10, and width and height swap to 40 by 30.
        Select Case ang
            Case IMAGE_ANGLE.Angle270
                intX = recArea.Y
                ' A three-quarter turn measures the new Y from the original width, because the
                ' original X axis becomes the vertical axis.
                intY = sizBase.Width - recArea.X - recArea.Width
                intWidth = recArea.Height
                intHeight = recArea.Width
            Case IMAGE_ANGLE.Angle180
                ' A half turn mirrors both axes and keeps the size.
                intX = sizBase.Width - recArea.X - recArea.Width
                intY = sizBase.Height - recArea.Y - recArea.Height
                intWidth = recArea.Width
                intHeight = recArea.Height
            Case IMAGE_ANGLE.Angle90
                intX = sizBase.Height - recArea.Y - recArea.Height
                intY = recArea.X
                intWidth = recArea.Height
                intHeight = recArea.Width
            Case Else
                intX = recArea.X
                intY = recArea.Y
                intWidth = recArea.Width
                intHeight = recArea.Height
        End Select

        Dim recRotated As New Rectangle(intX, intY, intWidth, intHeight)
        Return recRotated

    End Function

    ''' <summary>
    ''' calculation zoom area
    ''' </summary>
    ''' <param name="sizBase">original size</param>
    ''' <param name="recArea">area rectangle</param>
    ''' <param name="dblRatio">zoom ratio</param>
    ''' <param name="rot">rotation</param>
    ''' <returns>calculated area</returns>
    Public Shared Function GetZoomedArea(ByVal sizBase As Size,
                                         ByVal recArea As Rectangle,
                                         ByVal dblRatio As Double,
                                         ByVal rot As IMAGE_ROTATION,
                                         Optional ByVal blnReverse As Boolean = False) As Rectangle

        ' The area is rotated before it is scaled, so sizBase must be the unscaled size that
        ' recArea is measured in.
        Dim recRotated As Rectangle = GetRotatedArea(sizBase, recArea, rot, blnReverse)

        ' Each value is rounded up on its own; with ratio 0.5, (3, 5, 7, 9) becomes (2, 3, 4, 5).
        ' Math.Ceiling returns Double, and the conversion to Integer relies on Option Strict Off.
        Dim recZoomed As New Rectangle(
            Math.Ceiling(recRotated.X * dblRatio),
            Math.Ceiling(recRotated.Y * dblRatio),
            Math.Ceiling(recRotated.Width * dblRatio),
            Math.Ceiling(recRotated.Height * dblRatio))

        Return recZoomed

    End Function

    ''' <summary>
    ''' Parse number
    ''' </summary>
    ''' <param name="strNum">number string</param>
    ''' <param name="decRet">number value parsed</param>
    ''' <returns>judge flag parse success: True, parse failed: False</returns>
    Public Shared Function TryParseNumber(ByVal strNum As String, ByRef decRet As Decimal) As Boolean

        Dim decNum As Decimal = 0
        Dim intExpo As Integer = 0
        decRet = 0
        Try

            ' After clsUtil.ConvNarrowChar, the text is split at the first "×10" into a mantissa
            ' and an exponent part; with a limit of 2, any later "×10" stays in the exponent part
            ' and then fails its digit check.
            Dim vntSplit As String() = Split(clsUtil.ConvNarrowChar(strNum), "×10", 2)
            If vntSplit.Length = 0 Then
                Return False
            End If
            Dim strData As String
            If vntSplit.Length > 0 Then

                '### マイナス表記に対応すべく変更
                strData = Trim(vntSplit(0))
                ' The mantissa must be an optional minus followed by a digit, then only digits,
                ' dots and commas, so "1,234.5" passes while "+5" and ".5" fail; Decimal.TryParse
                ' then gives the final decision using the current culture.
                If System.Text.RegularExpressions.Regex.IsMatch("" & strData, "^\-?\d[\.,\d]*?\d?$") = False OrElse
                 Decimal.TryParse(strData, decNum) = False Then

                    Return False
                End If
            End If
            If vntSplit.Length > 1 Then
                ' Superscript and subscript tags are removed, so "2.5×10<sup>3</sup>" leaves the
                ' exponent "3" and the result is 2500.
                strData = System.Text.RegularExpressions.Regex.Replace(
                    "" & Trim(vntSplit(1)), "</?su[pb]>", "", RegexOptions.IgnoreCase)

                If System.Text.RegularExpressions.Regex.IsMatch("" & _
                    strData, "^\-?\d+$") = True Then
                    ' An exponent too large for Integer makes Parse throw, and the Catch turns
                    ' that into False.
                    intExpo = Integer.Parse(strData)
                Else
                    Return False
                End If

            End If

            decRet = decNum
            If intExpo <> 0 Then
                ' Math.Pow returns Double, so the product is computed in Double precision and
                ' converted back; a result outside the Decimal range throws and yields False.
                decRet = CType(decRet * System.Math.Pow(10, intExpo), Decimal)
            End If

            ' Text without "×10" reaches here with an exponent of 0, and the mantissa is returned
            ' as it is.
            Return True
        Catch ex As Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Delete tag
    ''' </summary>
    ''' <param name="strText">text</param>
    ''' <returns>text without tag</returns>
    Private Shared Function GetTextWithoutTag(ByVal strText As String) As String

        Dim strRet As String = strText

        ' Each img tag becomes one full-width character, so images still count toward the measured
        ' line length; all other tags are removed with no replacement.
        strRet = System.Text.RegularExpressions.Regex.Replace(
            "" & strRet, "<img\s+[^>]*>", "Ａ", RegexOptions.IgnoreCase)

        strRet = System.Text.RegularExpressions.Regex.Replace(
                    "" & strRet, "<[^>]*>", "")

        Return strRet

    End Function

    ''' <summary>
    ''' The wrap width (Width) of RemoveIntervalNewLine; IsNearWidth keeps line lengths near it, the same
    ''' range as its near-width case (width - 3 to width + 7).
    ''' </summary>
    Friend Class NearWidthFilter
        ''' <summary>
        ''' Set to the most frequent line length found in RemoveIntervalNewLine's first pass.
        ''' </summary>
        Public Width As Integer

        Public Function IsNearWidth(ByVal kv As KeyValuePair(Of Integer, Integer)) As Boolean
            ' With Width 70, the lengths 67 to 77 are accepted, the same bounds as the Width - 3
            ' and Width + 8 cases there.
            Return kv.Key >= Width - 3 AndAlso kv.Key < Width + 8
        End Function
    End Class

    ''' <summary>Line count of a (length, count) pair.</summary>
    Private Shared Function LineCountOf(ByVal kv As KeyValuePair(Of Integer, Integer)) As Integer
        ' First ordering key, so the length shared by the most lines wins.
        Return kv.Value
    End Function

    ''' <summary>Line length of a (length, count) pair.</summary>
    Private Shared Function LineLengthOf(ByVal kv As KeyValuePair(Of Integer, Integer)) As Integer
        Return kv.Key
    End Function

    ''' <summary>Line count of a (length, count) pair.</summary>
    Private Shared Function LineCountToSum(ByVal kv As KeyValuePair(Of Integer, Integer)) As Integer
        Return kv.Value
    End Function

    ''' <summary>
    ''' Delete the erroneous line feed (paper issue converted)
    ''' </summary>
    ''' <param name="strText">text string</param>
    ''' <param name="blnIsClaim">claim flag</param>
    ''' <returns>deleted text string</returns>
    Public Shared Function RemoveIntervalNewLine(ByVal strText As String,
                                                 Optional ByVal blnIsClaim As Boolean = False) As String

        Dim objNearWidth As New NearWidthFilter
        Dim strLines As String()
        Dim blnIsNewLine As Boolean
        Dim blnIsContinuation As Boolean
        Dim blnOK As Boolean
        Dim blnIsSymbol As Boolean
        Dim dicLen As Dictionary(Of Integer, Integer)
        Dim intLen As Integer
        Dim intLines As Integer
        Dim intLenTmp As Integer
        Dim intLenEnt As Integer

        Dim sbRet As New StringBuilder
        dicLen = New Dictionary(Of Integer, Integer)

        blnOK = True
        ' Converts CRLF to LF, and puts bracket headings that share a line, separated only by
        ' half- or full-width spaces, on separate lines, so "】 【" counts as two lines.
        strLines = Split(Regex.Replace("" & clsUtil.ConvCrLfToLf(strText), "】( |　)*【", "】" & vbLf & "【"), vbLf)
        blnIsContinuation = False
        ' First pass: builds a histogram of clsUtil.LenB lengths of the tag-free lines. A 【配列表】
        ' line starts an excluded run that lasts only while the following lines contain a numbered
        ' bracket such as 【0001】.
        For intCnt As Integer = 0 To strLines.Length - 1

            Dim strTmp As String = GetTextWithoutTag(strLines(intCnt))

            If Regex.IsMatch("" & strTmp, "【配列表】") Then
                blnIsContinuation = True
            ElseIf Not Regex.IsMatch("" & strTmp, "【\d+】") Then
                blnIsContinuation = False
            End If

            If Not blnIsContinuation Then
                ' Only lines that do not end with a period, comma or 】 are counted.
                If Regex.IsMatch("" & strTmp, "[。｡、､，,】]\s*$") = False Then

                    intLen = clsUtil.LenB(strTmp)
                    If dicLen.ContainsKey(intLen) Then
                        dicLen(intLen) += 1
                    Else
                        dicLen.Add(intLen, 1)
                    End If

                End If
            End If
        Next intCnt

        ' When no line was counted, the input is returned unchanged, with its original line
        ' endings.
        If dicLen.Count = 0 Then
            Return strText
        End If

        ' Picks the most frequent length and breaks ties by the longer length; {68: 5, 72: 5, 30:
        ' 2} gives 72.
        Dim KV As System.Collections.Generic.KeyValuePair(Of Integer, Integer) = dicLen.OrderByDescending(AddressOf LineCountOf).ThenByDescending(AddressOf LineLengthOf).FirstOrDefault

        objNearWidth.Width = KV.Key

        '2015.07.01   50～90
        If objNearWidth.Width < 50 OrElse objNearWidth.Width > 90 Then
            ' A wrap width outside 50 to 90 leaves the text unchanged.
            Return strText
        End If

        If InStr(strText, "【要約】") = 0 Then
            ' Without a 【要約】 marker, the lines near the width are summed, and the text is left as
            ' it is when twice that sum does not exceed the number of distinct lengths; 4 near
            ' lines against 10 distinct lengths gives 8 <= 10, so nothing changes.
            intLines = (From l In dicLen Where objNearWidth.IsNearWidth(l) Select LineCountToSum(l)).Sum
            If intLines * 2 <= dicLen.Count Then
                Return strText
            End If
        End If

        blnIsContinuation = False
        blnIsSymbol = False

        ' Second pass: each line is appended, and a line feed follows it only when blnIsNewLine
        ' ends up True.
        For intCnt As Integer = 0 To strLines.Length - 1
            '######## 行単位で処理
            Dim strPrev As String
            Dim strNext As String
            Dim strTmp As String
            Dim strPrevTmp As String
            Dim strNextTmp As String

            strPrev = strLines(intCnt)

            strPrevTmp = strPrev
            strTmp = GetTextWithoutTag(strPrev)

            ' A 【配列表】 heading starts a section whose breaks are all kept, and 【符号の説明】 starts a
            ' symbol section; any other bracket heading that does not begin with a digit ends
            ' both, and leaving a 配列表 section sets blnOK so the heading can be indented.
            If Regex.IsMatch("" & strTmp, "【配列表】") Then
                blnIsContinuation = True
            ElseIf Regex.IsMatch("" & strTmp, "【符号の説明】") Then
                blnIsSymbol = True
            ElseIf Regex.IsMatch("" & strTmp, "【[^\d].*?】") Then
                If blnIsContinuation Then
                    blnOK = True
                End If
                blnIsContinuation = False
                blnIsSymbol = False
            End If

            If blnIsContinuation = False AndAlso blnIsSymbol = False Then
                ' blnOK means the previous line ended with a kept break, or that this is the first
                ' line. A line then starting with a letter, digit, kana or kanji gets a full-width
                ' space as an indent. Otherwise, when the output so far ends in kana or kanji, the
                ' line is trimmed so the join leaves no gap.
                If blnOK AndAlso Regex.IsMatch("" & strPrevTmp, "^[\dA-Za-zＡ-Ｚａ-ｚΑ-Ωα-ω\p{IsKatakana}\p{IsHiragana}\p{IsCJKUnifiedIdeographs}]") Then
                    strPrev = "　" & strPrev
                    strPrevTmp = "　" & strPrevTmp
                ElseIf sbRet.Length > 0 Then
                    If Regex.IsMatch(sbRet(sbRet.Length - 1), "[\p{IsKatakana}\p{IsHiragana}\p{IsCJKUnifiedIdeographs}]$") Then
                        strPrevTmp = Trim(strPrevTmp)
                    End If
                End If
            End If

            ' The line is appended with its tags, while every decision is made on the tag-free
            ' strTmp.
            sbRet.Append(strPrevTmp)

            ' Inside a 配列表 section every line keeps its break, and blnOK is not updated.
            If blnIsContinuation Then
                sbRet.Append(vbLf)
            ElseIf intCnt < strLines.Length - 1 Then

                '次の行を取得
                strNext = strLines(intCnt + 1)

                strNextTmp = GetTextWithoutTag(strNext)

                ' Both lengths are measured without tags, the same way as in the histogram.
                intLenTmp = clsUtil.LenB(strTmp)
                intLenEnt = clsUtil.LenB(strNextTmp)

                blnIsNewLine = True

                '2016.04.20
                If Regex.IsMatch("" & strNextTmp, "^[\)）\]］」』]\s*$") Then
                    blnIsNewLine = False
                ElseIf Regex.IsMatch("" & strNextTmp, "^\s+") = False OrElse Regex.IsMatch("" & strNextTmp, "[。｡]$") = False Then

                    ' 2010.05.19
                    If Regex.IsMatch("" & strNextTmp, "^\s*【") = False Then

                        Select Case True
                            ' Current line is shorter than Width - 3. In claim mode a trailing
                            ' comma keeps the break, and a line ending in a period keeps it too.
                            Case intLenTmp < objNearWidth.Width - 3
                                '################ 折り返し幅より短い場合

                                If Regex.IsMatch("" & strTmp, "[、､，,]\s*$") AndAlso blnIsClaim Then
                                    '行末が読点で終わっている場合
                                    blnIsNewLine = True

                                ElseIf Not Regex.IsMatch("" & strTmp, "[。｡．\.]$") Then
                                    ' In the symbol section, a line ending in kanji or kana
                                    ' followed by a line starting with a letter or digit keeps its
                                    ' break.
                                    If blnIsSymbol AndAlso Regex.IsMatch("" & strTmp, "[\p{IsCJKUnifiedIdeographs}\p{IsKatakana}\p{IsHiragana}]\s*$") AndAlso Regex.IsMatch("" & strNextTmp, "^[\dA-Za-zＡ-Ｚａ-ｚΑ-Ωα-ω]") Then
                                        blnIsNewLine = True
                                    Else
                                        ' Looks for a short token at the start of the next line: a
                                        ' character and a closing bracket, opening brackets with
                                        ' up to 3 characters and a close, a non-digit followed by
                                        ' a period, or a character followed by punctuation.
                                        Dim m As Match = Regex.Match("" & strNextTmp, "^(.[\)）\]］」』]|[\(（\[［「『]+((?<VAL>.{1,3})[\)）\]］」』])?|[^\d][．\.]|.[。｡、､，,])")
                                        If m.Success Then
                                            If "" & m.Groups("VAL").Value = "" OrElse clsUtil.LenB(m.Groups("VAL").Value) <= 3 Then
                                                ' The break is removed when the current length plus
                                                ' the token length reaches Width - 1; with Width 70,
                                                ' a length of 66 and a token of 3 gives 69 >= 69, so
                                                ' the lines are joined.
                                                If intLenTmp + clsUtil.LenB("" & m.Value) >= objNearWidth.Width - 1 Then
                                                    blnIsNewLine = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            ' Lines from Width - 3 up to Width + 7 are treated as wrapped; longer
                            ' lines fall through every case and keep their break.
                            Case intLenTmp < objNearWidth.Width + 8

                                ' An indented line followed by an unindented one is joined when
                                ' the next line is nearly full, at Width - 5 or more, or ends with
                                ' 。.
                                If Regex.IsMatch("" & strTmp, "^\s") AndAlso Not Regex.IsMatch("" & strNextTmp, "^\s") Then

                                    If intLenEnt >= objNearWidth.Width - 5 OrElse Regex.IsMatch("" & strNextTmp, "[。｡]\s*$") Then
                                        blnIsNewLine = False
                                        Exit Select
                                    End If

                                End If

                                ' An indented next line after a line ending in a letter or digit
                                ' is joined. A line ending in 。 keeps its break. A trailing comma
                                ' keeps the break in claim mode or when the next line starts with
                                ' a space, and everything else is joined.
                                If Regex.IsMatch("" & strNextTmp, "^\s") AndAlso Regex.IsMatch("" & strTmp, "[A-Za-zＡ-Ｚａ-ｚ\d]$") Then
                                    blnIsNewLine = False
                                ElseIf Not Regex.IsMatch("" & strTmp, "[。｡]\s*$") Then
                                    If Regex.IsMatch("" & strTmp, "[、､，,]\s*$") AndAlso (blnIsClaim OrElse Regex.IsMatch("" & strNextTmp, "^( |　)")) Then
                                        blnIsNewLine = True
                                    Else
                                        blnIsNewLine = False
                                    End If
                                End If

                        End Select
                    End If
                End If

                If blnIsNewLine Then
                    sbRet.Append(vbLf)
                End If

                ' Carries whether a break was emitted into the next line's indent decision.
                blnOK = blnIsNewLine
            End If

        Next intCnt

        ' The result always uses LF line endings, even when the input used CRLF.
        Return sbRet.ToString

    End Function

    ''' <summary>
    ''' Sets the thesaurus search method combo.
    ''' </summary>
    ''' <param name="cbo">The CBO.</param>
    ''' <param name="srcType">The source type.</param>
    Public Shared Sub SetThesaurusSearchMethodCombo(ByVal cbo As ComboBox, _
        Optional ByVal srcType As THESAURUS_SEARCH_TYPE = THESAURUS_SEARCH_TYPE.Exact)

        ' Each row pairs a search mode with its Japanese label, in the order exact, prefix, suffix
        ' and contains match.
        Dim dt As New DataTable
        dt = New DataTable

        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("TEXT", GetType(String))

        'Add the values as rows.
        dt.Rows.Add(New Object() {THESAURUS_SEARCH_TYPE.Exact, "完全一致"})
        dt.Rows.Add(New Object() {THESAURUS_SEARCH_TYPE.First, "前方一致"})
        dt.Rows.Add(New Object() {THESAURUS_SEARCH_TYPE.Last, "後方一致"})
        dt.Rows.Add(New Object() {THESAURUS_SEARCH_TYPE.Include, "中間一致"})

        dt.AcceptChanges()

        cbo.DataSource = dt
        cbo.ValueMember = "ID"
        cbo.DisplayMember = "TEXT"

        ' SelectedValue is set after DataSource and ValueMember, so the value can be found among
        ' the bound rows; IsMatchKeyWord later reads it back.
        cbo.SelectedValue = srcType
    End Sub

    ''' <summary>
    ''' Determines whether [is match thesaurus key word] [the specified STR word].
    ''' </summary>
    ''' <param name="strWord">The STR word.</param>
    ''' <param name="strKeyWord">The STR key word.</param>
    ''' <param name="srcType">Type of the SRC.</param>
    ''' <returns>True if the word matches the key word</returns>
    Public Shared Function IsMatchThesaurusKeyWord(ByVal strWord As String, ByVal strKeyWord As String _
    , Optional ByVal srcType As THESAURUS_SEARCH_TYPE = THESAURUS_SEARCH_TYPE.Exact) As Boolean

        ' Every occurrence of the keyword, compared without case by CompareMethod.Text, becomes
        ' this marker, and the marker is then anchored according to the mode. For "foobar" and
        ' "BAR" the edited text is "foo" plus the marker, so suffix and contains match but exact
        ' and prefix do not.
        Const SUBVAL As String = "＠＃＠＃＠＃＠＃"

        Dim esc As String = Regex.Escape(SUBVAL)
        Dim pattern As String

        ' A word that holds the keyword twice, such as "abcabc" with "abc", becomes two markers,
        ' so exact fails while prefix, suffix and contains succeed.
        Dim strEdit As String = Replace(strWord, strKeyWord, SUBVAL, 1, -1, CompareMethod.Text)
        Select Case srcType
            Case THESAURUS_SEARCH_TYPE.Exact '完全一致
                pattern = "^" & esc & "$"
            Case THESAURUS_SEARCH_TYPE.First '前方一致
                pattern = "^" & esc
            Case THESAURUS_SEARCH_TYPE.Last '後方一致
                pattern = esc & "$"
            Case Else '中間一致
                pattern = esc
        End Select

        ' The empty-string concatenation turns Nothing into an empty string before matching.
        Return System.Text.RegularExpressions.Regex.IsMatch("" & strEdit, pattern)

    End Function


    ''' <summary>
    ''' Determines whether [is match key word] [the specified CBO].
    ''' </summary>
    ''' <param name="cbo">The CBO.</param>
    ''' <param name="strWord">The STR word.</param>
    ''' <param name="astrKeyWord">The astr key word.</param>
    ''' <returns>True if the word matches one of the key words</returns>
    Public Shared Function IsMatchKeyWord(ByVal cbo As Windows.Forms.ComboBox _
    , ByVal strWord As String, ByVal astrKeyWord As String()) As Boolean

        ' Nothing also compares equal to "" here, so a missing word returns False.
        If strWord = "" Then
            Return False
        End If

        ' The mode comes from the combo bound by SetThesaurusSearchMethodCombo.
        Dim srcType As THESAURUS_SEARCH_TYPE = CType(cbo.SelectedValue, THESAURUS_SEARCH_TYPE)
        Dim strKeyWord As String

        ' Empty keywords are skipped, and the first keyword that matches returns True.
        For intCnt As Integer = 0 To astrKeyWord.Length - 1
            strKeyWord = astrKeyWord(intCnt)

            If strKeyWord = "" Then
                Continue For
            End If

            If IsMatchThesaurusKeyWord(strWord, strKeyWord, srcType) Then
                Return True
            End If

        Next intCnt

        Return False
    End Function

End Class

' Turns pictures into processed image data and temporary files. ConvRtfToTempImage pulls the first
' embedded picture out of RTF, scales it from its goal size, flattens it onto white, and passes it
' through ConvImageToGrayScale to SaveTempImage. The other helpers flatten transparency, trim
' blank margins, shrink by limits from GetShrinkSize, split an image file into one temporary file
' per frame, and reduce images to 1-bit PNG by threshold or by error diffusion.
' ConvImageTo1bbpIndexedByEDD depends on ConvImageToGrayScale, and ShrinkImage and
' GetTempImageFileList depend on GetShrinkSize. The file ends with luminance-based colour helpers
' and small string and path conversions.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web

Imports Ionic.Zip

Partial Public Class clsPatStory_Common_BL

#Region "イメージ関連"

    ''' <summary>
    ''' RtfをTempFileに変換
    ''' </summary>
    ''' <param name="strRtf">RTF</param>
    ''' <returns>Image Temp File</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvRtfToTempImage(ByVal strRtf As String) As clsUtil.TempFile

        ' Declared outside the Try so that Finally can delete the intermediate file on every exit
        ' path, including exceptions.
        Dim strTargetText As String = ""
        ' Held outside the Try so that Finally can release it if any step after loading throws.
        Dim bmpBase As Image = Nothing

        Try

            Dim match As Match
            ' The lazy match stops at the first closing brace, so group 1 holds only the first
            ' picture's control words and hex data. Appending "" turns a Nothing input into an
            ' empty string, which then fails to match and returns Nothing.
            match = Regex.Match(strRtf & "", "\{\\pict([\s\S]+?)\}", RegexOptions.IgnoreCase)
            Dim strImageHex As String

            If match.Success Then
                strImageHex = "" & match.Groups(1).Value
            Else
                Return Nothing
            End If

            '元の幅
            Dim intOrgWidth As Integer
            ' \picwgoal is the RTF goal width in twips. A missing or unparsable value aborts with
            ' Nothing, because the scaling below needs it.
            match = Regex.Match(strImageHex & "", "\\picwgoal(\d+)", RegexOptions.IgnoreCase)
            If match.Success Then
                Dim strText As String = "" & match.Groups(1).Value
                If Not Integer.TryParse(strText, intOrgWidth) Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

            '元の高さ 
            Dim intOrgHeight As Integer
            ' The goal height in twips gets the same handling as the width: a missing or
            ' unparsable value returns Nothing.
            match = Regex.Match(strImageHex & "", "\\pichgoal(\d+)", RegexOptions.IgnoreCase)
            If match.Success Then
                Dim strText As String = "" & match.Groups(1).Value
                If Not Integer.TryParse(strText, intOrgHeight) Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

            ' RTF wraps hex data across lines. Removing breaks and tabs joins it into one run, and
            ' removing one trailing whitespace character lets the end-anchored hex match below
            ' reach it.
            strImageHex = Regex.Replace(strImageHex & "", "[\n\r\t]", "")   '改行,TAB削除
            strImageHex = Regex.Replace(strImageHex & "", "\s$", "")    '最後の空白削除

            Dim bytImage() As Byte  'Image Byte
            Dim j As Integer

            'TextデータからImageデータに変換
            match = Regex.Match(strImageHex & "", "[0-9A-Fa-f]+$")
            ' Only the hex run at the very end of the group is taken as picture bytes, so the
            ' control words before it are skipped.
            If match.Success Then
                Dim strText As String = match.Value

                Dim bytData As String
                Dim l As Integer

                ' Each pair of hex digits becomes one byte. For example, "0A1B" gives l = 2 and
                ' the bytes 10 and 27.
                l = Len(strText) / 2
                ReDim bytImage(l - 1)

                For i = 0 To l - 1
                    bytData = Mid(strText, i * 2 + 1, 2)
                    bytImage(i) = Convert.ToByte(bytData, 16)
                Next

            Else
                Return Nothing
            End If

            '一時ファイルに保存
            strTargetText = Path.GetTempFileName()
            ' The bytes go to disk so that Image.FromFile can detect the image format from the
            ' content itself.
            Using fs As New FileStream(strTargetText, FileMode.Create, FileAccess.Write)
                fs.Write(bytImage, 0, bytImage.Length)
            End Using

            'Bitmapに変更 
            bmpBase = Image.FromFile(strTargetText)
            ' Dividing twips by 15 gives pixels at 96 DPI, since 1440 twips per inch divided by 96
            ' is 15. For example, picwgoal 3000 gives Floor(200) = 200 pixels wide.
            Dim bmpTo As New Bitmap(bmpBase,
                CInt(Math.Floor(intOrgWidth * 0.06666666666666667)),
                CInt(Math.Floor(intOrgHeight * 0.06666666666666667))
            )   '元サイズからさらにややサイズを縮める

            'トリミング処理開始

            j = bmpTo.Width - 1

            'トリミング位置取得（最大でも開始位置から　該当ピクセルまで）
            '右半分
            For i = 0 To bmpTo.Height - 1
                ' j starts one column short. If any pixel in the rightmost column is not fully
                ' transparent black (ARGB 0,0,0,0), j goes back to the full width. For example, a
                ' 200-wide image whose last column is all transparent ends up 199 wide.
                If Not bmpTo.GetPixel(bmpTo.Width - 1, i) = Color.FromArgb(0, 0, 0, 0) Then
                    j += 1
                    Exit For
                End If
            Next
            ' This is the same test for the bottom row. k stays at Height - 1 unless some bottom
            ' pixel has content.
            Dim k As Integer = bmpTo.Height - 1
            '下半分
            For i = 0 To bmpTo.Width - 1
                If Not bmpTo.GetPixel(i, bmpTo.Height - 1) = Color.FromArgb(0, 0, 0, 0) Then
                    k += 1
                    Exit For
                End If
            Next

            ' A 24bpp target has no alpha, and clearing it to white makes transparent areas white.
            ' DrawImage with an explicit j×k size scales all of bmpTo into that rectangle, so a
            ' one-pixel reduction resamples the image rather than cutting off the edge.
            Dim bmpToBuff As New Bitmap(j, k, Imaging.PixelFormat.Format24bppRgb)
            Dim bmpGr As Graphics = Graphics.FromImage(bmpToBuff)
            bmpGr.Clear(Color.White)
            bmpGr.DrawImage(bmpTo, 0, 0, j, k)

            bmpGr.Dispose()
            bmpTo.Dispose()

            ' The image is released before Finally deletes the file, because Image.FromFile keeps
            ' the file locked while the image is alive.
            bmpBase.Dispose()

            ' The result is a grayscale JPEG at 96 DPI, and SaveTempImage turns that stream into
            ' the returned temporary file.
            Dim ms As MemoryStream = ConvImageToGrayScale(bmpToBuff, IMAGE_DEFAULT_LEVEL_GRAYSCALE, 96, 96)
            bmpToBuff.Dispose()

            Return SaveTempImage(ms)

        Catch ex As Exception

            ' Any exception gives the same Nothing as a parse failure, so callers get a single
            ' failure signal.
            Return Nothing

        Finally

            If bmpBase IsNot Nothing Then bmpBase.Dispose()
            ' This runs on success and failure alike, so the raw decoded file never outlives the
            ' call.
            clsUtil.DeleteFile(strTargetText, False)

        End Try

    End Function

    ''' <summary>
    ''' Draws the bitmap onto an opaque white 24bpp canvas of the same size and resolution, so every
    ''' transparent pixel becomes white. Margins are trimmed unless the caller opts out.
    ''' </summary>
    Public Shared Function ConvTransparentToWhite(ByVal bmpBase As Bitmap, Optional ByVal blnTrimImageMargin As Boolean = True) As Bitmap
        Dim intWidth As Integer = bmpBase.Width '幅（ピクセル単位）
        Dim intHeight As Integer = bmpBase.Height '高（ピクセル単位）

        ' Format24bppRgb has no alpha channel, so alpha is blended against the white background
        ' during DrawImage.
        Using bmpBack As New Bitmap(intWidth, intHeight, Imaging.PixelFormat.Format24bppRgb)
            bmpBack.SetResolution(bmpBase.HorizontalResolution,
                                  bmpBase.VerticalResolution)

            Using grBack As Graphics = Graphics.FromImage(bmpBack)
                grBack.Clear(Color.White)
                grBack.DrawImage(bmpBase, 0, 0, intWidth, intHeight)
            End Using

            If blnTrimImageMargin Then
                Return TrimImageMargin(bmpBack)
            Else
                ' A copy is returned because the Using block disposes bmpBack when the function
                ' exits. TrimImageMargin likewise returns a new bitmap made with Clone.
                Return CType(bmpBack.Clone(), Bitmap)
            End If
        End Using
    End Function

    ''' <summary>
    ''' Bitmapの不要な下駄をとる
    ''' </summary>
    ''' <param name="bmpBase">Bitmap</param>
    ''' <returns>Bitmap</returns>
    ''' <remarks></remarks>
    Public Shared Function TrimImageMargin(ByVal bmpBase As Bitmap) As Bitmap

        Dim intWidth As Integer = bmpBase.Width '幅（ピクセル単位）
        Dim intHeight As Integer = bmpBase.Height '高（ピクセル単位）

        ' The input is flattened onto white first, so the scan below always reads plain 24bpp RGB
        ' and transparent areas count as background.
        Using bmpBack As New Bitmap(intWidth, intHeight, Imaging.PixelFormat.Format24bppRgb)
            bmpBack.SetResolution(bmpBase.HorizontalResolution, bmpBase.VerticalResolution)

            Using grBack As Graphics = Graphics.FromImage(bmpBack)
                grBack.Clear(Color.White)
                grBack.DrawImage(bmpBase, 0, 0, intWidth, intHeight)
            End Using

            '長方形を作成します
            Dim rectBase As New Rectangle(0, 0, intWidth, intHeight)
            'Bitmap ピクセル領域をロックする
            Dim bmDataBase As System.Drawing.Imaging.BitmapData = bmpBack.LockBits(rectBase, System.Drawing.Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)
            '走査開始アドレスを取得
            Dim ptScan0 As IntPtr = bmDataBase.Scan0
            '幅（バイト数）を取得
            Dim lngStride As Long = bmDataBase.Stride
            'Bitmap データをコピーする byte 配列
            Dim intTotal As Integer = lngStride * intHeight
            ' The buffer is sized by stride rather than width × 3, because each row is padded to a
            ' multiple of 4 bytes. For example, width 10 gives 30 bytes per row but a stride of
            ' 32.
            Dim bytImage(intTotal - 1) As Byte
            ' The pixels are copied out so they can be read freely after UnlockBits. All offsets
            ' below use lngStride for the same reason.
            Runtime.InteropServices.Marshal.Copy(ptScan0, bytImage, 0, intTotal)
            'Bitmap ピクセル領域のロックを解除
            bmpBack.UnlockBits(bmDataBase)

            Dim i As Integer
            ' These defaults are the full image bounds. They stay in place whenever a scan finds
            ' no content, so a blank image is returned whole apart from the clamping.
            Dim intHedderRow As Integer = 0
            Dim intFooterRow As Integer = bmpBack.Height - 1
            Dim intLeftColumn As Integer = 0
            Dim intRightColumn As Integer = bmpBack.Width - 1
            Dim intLocation As Integer
            Dim blnExist As Boolean = False

            '上部削除
            For j As Integer = 0 To bmpBack.Height - 1
                ' Rows are scanned from the top. The first pixel for which ExistColorData returns
                ' True at threshold 0.95 fixes the top edge. Bytes are passed in memory order,
                ' which for Format24bppRgb is blue, green, red.
                For i = 0 To bmpBack.Width - 1
                    intLocation = (j * lngStride) + (i * 3)

                    If ExistColorData(bytImage(intLocation), bytImage(intLocation + 1), bytImage(intLocation + 2), 0.95) Then
                        intHedderRow = j
                        blnExist = True
                        Exit For
                    End If
                Next
                If blnExist Then Exit For
            Next

            ' Each later scan runs only if the previous one found content, so an image with
            ' nothing found at the top skips all the remaining scans.
            If blnExist Then
                blnExist = False

                '下部削除
                For j As Integer = bmpBack.Height - 1 To 0 Step -1
                    ' Rows are scanned from the bottom up to find the last row containing content.
                    For i = 0 To bmpBack.Width - 1
                        intLocation = (j * lngStride) + (i * 3)

                        If ExistColorData(bytImage(intLocation), bytImage(intLocation + 1), bytImage(intLocation + 2), 0.95) Then
                            intFooterRow = j
                            blnExist = True
                            Exit For
                        End If
                    Next
                    If blnExist Then Exit For
                Next

                If blnExist Then
                    blnExist = False

                    '左部削除
                    For i = 0 To bmpBack.Width - 1
                        ' The left and right scans look only at rows between the found top and
                        ' bottom, which skips rows already known to be empty.
                        For j As Integer = intHedderRow To intFooterRow
                            intLocation = (j * lngStride) + (i * 3)

                            If ExistColorData(bytImage(intLocation), bytImage(intLocation + 1), bytImage(intLocation + 2), 0.95) Then
                                intLeftColumn = i
                                blnExist = True
                                Exit For
                            End If
                        Next
                        If blnExist Then Exit For
                    Next

                    If blnExist Then
                        blnExist = False

                        '右部削除
                        For i = bmpBack.Width - 1 To 0 Step -1
                            For j As Integer = intHedderRow To intFooterRow
                                intLocation = (j * lngStride) + (i * 3)

                                If ExistColorData(bytImage(intLocation), bytImage(intLocation + 1), bytImage(intLocation + 2), 0.95) Then
                                    intRightColumn = i
                                    blnExist = True
                                    Exit For
                                End If
                            Next
                            If blnExist Then Exit For
                        Next
                    End If
                End If
            End If

            ' A 20-pixel margin is added on each side and clamped to the image. For example, with
            ' height 100, content in rows 30 to 90 becomes rows 10 to 99.
            intHedderRow -= 20
            If intHedderRow < 0 Then
                intHedderRow = 0
            End If

            intLeftColumn -= 20
            If intLeftColumn < 0 Then
                intLeftColumn = 0
            End If

            intFooterRow += 20
            If intFooterRow >= bmpBack.Height Then
                intFooterRow = bmpBack.Height - 1
            End If

            intRightColumn += 20
            If intRightColumn >= bmpBack.Width Then
                intRightColumn = bmpBack.Width - 1
            End If

            ' The bounds are inclusive, hence the +1. For example, columns 10 to 59 give a width
            ' of 50.
            rectBase = New Rectangle(intLeftColumn, intHedderRow, intRightColumn - intLeftColumn + 1, intFooterRow - intHedderRow + 1)
            ' Clone with a rectangle makes an independent bitmap, which stays valid after the
            ' Using block disposes bmpBack.
            Return bmpBack.Clone(rectBase, Imaging.PixelFormat.Format24bppRgb)
        End Using

    End Function


    ''' <summary>
    ''' 画像を縮小する
    ''' </summary>
    ''' <param name="bmpBase">縮小したい画像のBitmapオブジェクト</param>
    ''' <param name="intMaxWidth">縮小後の最大横ピクセル数(デフォルトはIMAGE_MAX_WIDTH)</param>
    ''' <param name="intMaxHeight">縮小後の最大縦ピクセル数(デフォルトはIMAGE_MAX_HEIGHT)</param>
    ''' <returns>縮小後の画像</returns>
    ''' <remarks>
    ''' 縮小後の最大横(縦)ピクセル数を超える場合は比率を維持して縮小する
    ''' </remarks>
    Public Shared Function ShrinkImage(ByVal bmpBase As Bitmap, Optional ByVal intMaxWidth As Integer = 0, Optional ByVal intMaxHeight As Integer = 0) As Bitmap

        ' Zero limits mean the defaults chosen by GetShrinkSize. When no shrinking is needed, the
        ' size stays unchanged.
        Dim sizNew As Size = GetShrinkSize(bmpBase.Size, intMaxWidth, intMaxHeight) ' 縮小後の画像サイズを取得

        Dim intWidth As Integer = sizNew.Width   '幅（ピクセル単位）
        Dim intHeight As Integer = sizNew.Height  '高さ（ピクセル単位）

        ' A new bitmap is always created, even when the size is unchanged, so the caller owns and
        ' must dispose the result.
        Dim bmpNew As New Bitmap(intWidth, intHeight, Imaging.PixelFormat.Format24bppRgb)
        bmpNew.SetResolution(bmpBase.HorizontalResolution,
                              bmpBase.VerticalResolution)

        Using grNew As Graphics = Graphics.FromImage(bmpNew)
            ' The white clear means transparent source pixels end up white. Bicubic interpolation
            ' is used for the downscaling.
            grNew.Clear(Color.White)
            grNew.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            grNew.DrawImage(bmpBase, 0, 0, intWidth, intHeight)

        End Using

        Return bmpNew

    End Function

    ''' <summary>
    ''' WMFファイルを複数のPNGファイルに変換
    ''' </summary>
    ''' <param name="strFile">WMFファイル</param>
    ''' <returns>フレームごとに変換したPNG一時ファイルのリスト</returns>
    Public Shared Function GetTempImageFileList(ByVal strFile As String) As List(Of clsUtil.TempFile)
        ' An empty list, never Nothing, is returned for an empty path or a missing file.
        Dim listTempFile As New List(Of clsUtil.TempFile)
        If strFile = "" OrElse
           Not System.IO.File.Exists(strFile) Then
            Return listTempFile
        End If

        ' FileShare.Read lets other readers open the same file while it is being decoded.
        Using fs = New System.IO.FileStream(strFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' BitmapDecoder.Create chooses the decoder from the stream content. The concrete
            ' decoder type is checked below to pick the output encoder.
            Dim decoder = System.Windows.Media.Imaging.BitmapDecoder.Create(fs,
                                 System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat,
                                 System.Windows.Media.Imaging.BitmapCacheOption.Default)

            Dim numFrame As Integer = decoder.Frames.Count
            ' One temporary file is written per frame, and the list keeps frame order.
            For idxNum As Integer = 0 To numFrame - 1
                Dim tempFile = New clsUtil.TempFile("", False)
                Dim frame = decoder.Frames(idxNum)
                Dim frameOrg = frame
                Dim sizeUnscale = New Size(frame.PixelWidth, frame.PixelHeight)
                ' The default limits are used, and they depend on orientation. Because
                ' GetShrinkSize returns its input unchanged when no shrinking is needed, the
                ' inequality test means "needs shrinking".
                Dim sizeRedused = GetShrinkSize(sizeUnscale)
                If sizeUnscale <> sizeRedused Then
                    ' The scale factors are the size ratios. For example, 2000×1000 reduced to
                    ' 1000×500 gives 0.5 on both axes.
                    Dim shrinkedImage = New System.Windows.Media.Imaging.TransformedBitmap(
                                frame, New System.Windows.Media.ScaleTransform(sizeRedused.Width / sizeUnscale.Width,
                                                             sizeRedused.Height / sizeUnscale.Height))
                    frameOrg = System.Windows.Media.Imaging.BitmapFrame.Create(shrinkedImage)
                End If
                Dim pngEnc As System.Windows.Media.Imaging.BitmapEncoder = Nothing

                ' GIF and JPEG input keep their own format. Every other decoder type is re-encoded
                ' through a PngBitmapEncoder.
                If TypeOf decoder Is System.Windows.Media.Imaging.GifBitmapDecoder Then
                    pngEnc = New System.Windows.Media.Imaging.GifBitmapEncoder()
                ElseIf TypeOf decoder Is System.Windows.Media.Imaging.JpegBitmapDecoder Then
                    pngEnc = New System.Windows.Media.Imaging.JpegBitmapEncoder()
                Else
                    pngEnc = New System.Windows.Media.Imaging.PngBitmapEncoder()
                End If
                pngEnc.Frames.Add(frameOrg)
                ' FileMode.Create overwrites whatever already exists at the path the TempFile
                ' names.
                Using pngFs = New System.IO.FileStream(tempFile.FileName, IO.FileMode.Create)
                    pngEnc.Save(pngFs)
                End Using
                listTempFile.Add(tempFile)
            Next idxNum

        End Using

        Return listTempFile
    End Function

    ''' <summary>
    ''' 画像縮小後のサイズを取得する
    ''' </summary>
    ''' <param name="sizBase">縮小対象画像のサイズ</param>
    ''' <param name="intMaxWidth">縮小後の最大横ピクセル数(デフォルトはIMAGE_MAX_WIDTH)</param>
    ''' <param name="intMaxHeight">縮小後の最大縦ピクセル数(デフォルトはIMAGE_MAX_HEIGHT)</param>
    ''' <returns>縮小後の画像のサイズ</returns>
    ''' <remarks>
    ''' 縮小後の最大横(縦)ピクセル数を超える場合は比率を維持して縮小する
    ''' </remarks>
    Public Shared Function GetShrinkSize(ByVal sizBase As Size, Optional ByVal intMaxWidth As Integer = 0, Optional ByVal intMaxHeight As Integer = 0) As Size

        Dim dblRatio As Double '縮小率（１未満）
        Dim dblRatio_Width As Double = 1 '幅の縮小率
        Dim dblRatio_Height As Double = 1 '高の縮小率
        Dim intWidth As Integer '幅（ピクセル単位）
        Dim intHeight As Integer '高（ピクセル単位）

        ' When both limits are zero, a portrait image (height greater than width) uses
        ' IMAGE_MAX_WIDTH by IMAGE_MAX_HEIGHT, while landscape and square images get the two
        ' constants swapped. When only one limit is zero, it takes its own constant without any
        ' swap.
        If intMaxWidth = 0 AndAlso intMaxHeight = 0 Then
            If sizBase.Height > sizBase.Width Then
                intMaxWidth = IMAGE_MAX_WIDTH
                intMaxHeight = IMAGE_MAX_HEIGHT
            Else
                intMaxWidth = IMAGE_MAX_HEIGHT
                intMaxHeight = IMAGE_MAX_WIDTH
            End If
        ElseIf intMaxWidth = 0 Then
            intMaxWidth = IMAGE_MAX_WIDTH
        ElseIf intMaxHeight = 0 Then
            intMaxHeight = IMAGE_MAX_HEIGHT
        End If

        '幅の縮小率
        If sizBase.Width > intMaxWidth Then
            dblRatio_Width = intMaxWidth / sizBase.Width
        End If
        '高の縮小率
        If sizBase.Height > intMaxHeight Then
            dblRatio_Height = intMaxHeight / sizBase.Height
        End If

        '小さい方を採用
        If dblRatio_Width < dblRatio_Height Then
            dblRatio = dblRatio_Width 'ＯＫ
        Else
            dblRatio = dblRatio_Height
        End If

        '小さくする場合
        If dblRatio < 1 Then
            ' Ceiling can round just past a limit. Min caps each side at its maximum, so the
            ' result never exceeds the limits.
            intWidth = CInt(Math.Min(intMaxWidth, Math.Ceiling(sizBase.Width * dblRatio))) 'ＯＫ
            intHeight = CInt(Math.Min(intMaxHeight, Math.Ceiling(sizBase.Height * dblRatio))) 'ＯＫ

            Dim sizNew As New Size(intWidth, intHeight)

            Return sizNew
        Else
            ' The original size object comes back unchanged, which lets callers compare it against
            ' the input to detect that no shrinking is needed.
            Return sizBase
        End If

    End Function

    ''' <summary>
    ''' 画像のグレースケール化
    ''' </summary>
    ''' <param name="bmp">Bitmap</param>
    ''' <param name="intQualityLevel">圧縮率</param>
    ''' <param name="intDpiX">Dpi</param>
    ''' <param name="intDpiY">Dpi</param>
    ''' <returns>MemoryStream</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvImageToGrayScale(ByVal bmp As Bitmap, Optional ByVal intQualityLevel As Integer = IMAGE_DEFAULT_LEVEL_GRAYSCALE, Optional ByVal intDpiX As Integer = 96, Optional ByVal intDpiY As Integer = 96) As MemoryStream

        Dim i, j, intLocation, intNewWidth As Integer
        Dim msImageGS As New MemoryStream
        Dim byteGS() As Byte
        Dim byteImage() As Byte

        ' The quality is clamped to 1 through IMAGE_DEFAULT_LEVEL_MAX before it is given to the
        ' JPEG encoder.
        If intQualityLevel < 1 Then
            intQualityLevel = 1
        ElseIf intQualityLevel > IMAGE_DEFAULT_LEVEL_MAX Then
            intQualityLevel = IMAGE_DEFAULT_LEVEL_MAX
        End If

        ' Working on a copy lets LockBits read the pixels in 24bpp form whatever the caller's
        ' pixel format is, without touching the caller's bitmap.
        Using bmpMake As Bitmap = New Bitmap(bmp)

            ' The gray buffer is tightly packed at one byte per pixel, so its stride is exactly
            ' bmp.Width, matching the stride passed to BitmapSource.Create.
            ReDim byteGS(bmpMake.Height * bmpMake.Width - 1)

            Dim rectSave As Rectangle = New Rectangle(0, 0, bmpMake.Width, bmpMake.Height)
            Dim dataSave As Imaging.BitmapData = bmpMake.LockBits(rectSave, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)

            '走査開始アドレスを取得
            Dim ptScan0 As IntPtr = dataSave.Scan0
            '幅（バイト数）を取得 
            intNewWidth = dataSave.Stride
            ReDim byteImage(intNewWidth * bmpMake.Height - 1)
            Runtime.InteropServices.Marshal.Copy(ptScan0, byteImage, 0, intNewWidth * bmpMake.Height)

            bmpMake.UnlockBits(dataSave)
        End Using

        For j = 0 To bmp.Height - 1
            For i = 0 To bmp.Width - 1

                '座標
                intLocation = (j * intNewWidth) + (i * 3)

                ' The source bytes are stored blue, green, red, so the offsets +2, +1 and +0
                ' supply R, G and B. The 0–255 luminance is narrowed to a byte.
                byteGS(i + (j * bmp.Width)) = GetLuminance(byteImage(intLocation + 2), byteImage(intLocation + 1), byteImage(intLocation)) '輝度

                intLocation += 3

            Next
        Next

        Dim bmpPal As System.Windows.Media.Imaging.BitmapPalette = System.Windows.Media.Imaging.BitmapPalettes.Gray256
        ' Gray8 with the Gray256 palette maps each byte directly to a gray level.
        Dim bmpsource As System.Windows.Media.Imaging.BitmapSource = System.Windows.Media.Imaging.BitmapSource.Create(bmp.Width, bmp.Height, intDpiX, intDpiY, System.Windows.Media.PixelFormats.Gray8, bmpPal, byteGS, bmp.Width)

        Dim jpgenc As New System.Windows.Media.Imaging.JpegBitmapEncoder
        jpgenc.QualityLevel = intQualityLevel
        jpgenc.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bmpsource))
        ' Saving leaves the stream positioned at its end, so readers must rewind first, as
        ' ConvImageTo1bbpIndexedByEDD does.
        jpgenc.Save(msImageGS)

        Return msImageGS

    End Function

    ''' <summary>
    ''' 画像を1Bit化
    ''' </summary>
    ''' <param name="bmp">Bitmap</param>
    ''' <param name="dblLuminanceCutOff">輝度のカットオフ値</param>
    ''' <returns>MemoryStream</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvImageTo1bbpIndexed(ByVal bmp As Bitmap, ByVal dblLuminanceCutOff As Double) As MemoryStream

        Dim msImage1bpp As New MemoryStream
        Dim bmpSave As Bitmap
        Dim intWidth As Integer = bmp.Width
        Dim intHeight As Integer = bmp.Height
        Dim i, j, intOffset, intLocation, intNewWidth As Integer
        Dim intByte As Integer
        Dim sngL As Double
        Dim byteMode() As Byte

        Using bmpMake As Bitmap = New Bitmap(bmp)
            Dim rectMode As Rectangle = New Rectangle(0, 0, bmpMake.Width, bmpMake.Height)
            Dim dataMode As Imaging.BitmapData = bmpMake.LockBits(rectMode, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)
            '走査開始アドレスを取得
            Dim ptScan0 As IntPtr = dataMode.Scan0
            '幅（バイト数）を取得
            intNewWidth = dataMode.Stride
            ReDim byteMode(intNewWidth * bmpMake.Height - 1)
            ' The source is copied to a 24bpp byte buffer. Offsets into it use this stride, while
            ' the output uses the 1bpp stride.
            Runtime.InteropServices.Marshal.Copy(ptScan0, byteMode, 0, intNewWidth * bmpMake.Height)

            bmpMake.UnlockBits(dataMode)
        End Using

        ' In a 1bpp indexed bitmap, a clear bit is palette index 0 and a set bit is index 1.
        bmpSave = New Bitmap(intWidth, intHeight, Imaging.PixelFormat.Format1bppIndexed)
        bmpSave.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)
        Dim rectSave As Rectangle = New Rectangle(0, 0, intWidth, intHeight)
        Dim dataSave As Imaging.BitmapData = bmpSave.LockBits(rectSave, Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format1bppIndexed)
        '走査開始アドレスを取得
        Dim intScan0 As IntPtr = dataSave.Scan0
        '幅（バイト数）を取得
        Dim intSaveWidth = Math.Abs(dataSave.Stride)
        Dim byteSave(intHeight * intSaveWidth) As Byte

        'カラーの設定
        For j = 0 To intHeight - 1

            For i = 0 To intWidth - 1

                '座標
                intOffset = CInt((j * intSaveWidth) + Int(i / 8))
                ' Bits are packed most significant first within each byte. For example, x = 0
                ' gives 128, x = 3 gives 16, and x = 9 lands in byte 1 with mask 64.
                intByte = CInt(128 / (2 ^ (i Mod 8)))
                intLocation = (j * intNewWidth) + (i * 3)

                '黒色
                sngL = GetLuminance(byteMode(intLocation + 2), byteMode(intLocation + 1), byteMode(intLocation))

                ' The cutoff is a fraction of 255. For example, 0.5 makes every pixel with
                ' luminance 127.5 or more set its bit, and every darker pixel clear it.
                If sngL >= (255 * dblLuminanceCutOff) Then
                    '白色
                    byteSave(intOffset) = byteSave(intOffset) Or CType(intByte, Byte)
                Else
                    byteSave(intOffset) = byteSave(intOffset) And (Not CType(intByte, Byte))
                End If

            Next

        Next

        ' The packed rows are written back through the locked 1bpp pixel area before unlocking.
        Runtime.InteropServices.Marshal.Copy(byteSave, 0, intScan0, intSaveWidth * intHeight)

        bmpSave.UnlockBits(dataSave)

        bmpSave.Save(msImage1bpp, System.Drawing.Imaging.ImageFormat.Png)
        bmpSave.Dispose()

        Return msImage1bpp
    End Function

    ''' <summary>
    ''' 画像を1bbpインデックス化（誤差拡散法を用いる）
    ''' </summary>
    ''' <param name="bmp">明度補正されたHiLoColorBitmap</param>
    ''' <returns>1bbpインデックス化されたImageStream</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvImageTo1bbpIndexedByEDD(ByVal bmp As Bitmap) As MemoryStream
        ' The image is converted to grayscale JPEG first and then decoded back, so dithering works
        ' on gray values. The stream must be rewound before Bitmap reads it.
        Dim msGray As MemoryStream = ConvImageToGrayScale(bmp, IMAGE_DEFAULT_LEVEL_GRAYSCALE, 96, 96)
        msGray.Position = 0
        Using bmpBlackWhite As New Bitmap(msGray)
            Dim msImage1bpp As New MemoryStream

            'HiLoColorBitmapの幅と高さを取得
            Dim intStrideOrg As Integer = 0
            Dim dataOrg As System.Drawing.Imaging.BitmapData
            Dim ptrOrg As IntPtr
            Dim bytOrg() As Byte
            ' Copying to 24bpp gives a known byte layout for reading. The gray value is then the
            ' same in all three channels.
            Using bmpOrg As New Bitmap(bmpBlackWhite)
                Dim rectOrg As New Rectangle(0, 0, bmpOrg.Width, bmpOrg.Height)
                dataOrg = bmpOrg.LockBits(rectOrg, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)
                intStrideOrg = dataOrg.Stride
                ptrOrg = dataOrg.Scan0
                ReDim bytOrg(intStrideOrg * bmpOrg.Height - 1)
                System.Runtime.InteropServices.Marshal.Copy(ptrOrg, bytOrg, 0, intStrideOrg * bmpOrg.Height)
                bmpOrg.UnlockBits(dataOrg)
            End Using

            ' The 1bpp output starts all zero, so every pixel starts as the same colour unless the
            ' loop sets its bit.
            Dim bmpTo As New Bitmap(bmpBlackWhite.Width, bmpBlackWhite.Height, Imaging.PixelFormat.Format1bppIndexed)
            bmpTo.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)

            Dim rect As New Rectangle(0, 0, bmpTo.Width, bmpTo.Height)
            Dim data As Imaging.BitmapData = _
                bmpTo.LockBits(rect, Imaging.ImageLockMode.WriteOnly, bmpTo.PixelFormat)
            'ピクセルデータの幅を取得
            Dim intStride As Integer = data.Stride
            Dim bytDest(data.Stride * bmpTo.Height - 1) As Byte
            Dim intDestPtr As IntPtr = data.Scan0

            '無彩色のピクセルを参照するための配列
            Dim es As Single()()


            '開始Y座標から終了Y座標まで繰り返し
            For y As Integer = 0 To bmpTo.Height - 1
                '新しい行を読み込む。下にある行を上にするだけ
                If y = 0 Then
                    '新しい配列を作成（Widthに1つ多いのは無駄だけど基実装によると四隅部については参照しない処理があるよう）
                    es = New Single()() _
                        {New Single(bmpTo.Width) {}, New Single(bmpTo.Width) {}}
                Else
                    ' The next-row buffer becomes the current row, and a fresh zeroed buffer
                    ' collects the error for the row below.
                    es(0) = es(1)
                    '新しい行を作成
                    es(1) = New Single(es(0).Length - 1) {}
                End If

                'X座標の開始値を決定
                Dim x As Integer = 0
                'X座標の終了値を決定
                Dim toX As Integer = bmpTo.Width - 1

                '開始X座標から終了X座標まで繰り返し
                While x <= toX
                    ' The index uses the 24bpp copy's stride, not the 1bpp stride used for output.
                    Dim idx As Integer = y * intStrideOrg + (x * 3)

                    '無彩色に変換
                    Dim col As System.Drawing.Color = System.Drawing.Color.FromArgb(
                        bytOrg(idx + 2), bytOrg(idx + 1), bytOrg(idx))
                    '輝度を取得
                    Dim ei As Single = col.GetBrightness() + es(0)(x)

                    ' GetBrightness is HSL lightness, from 0 to 1, and for gray pixels it equals
                    ' value / 255. Error carried from earlier pixels is added before the test. For
                    ' example, 0.3 plus a carried 0.25 gives 0.55, so the bit is set and the error
                    ' becomes -0.45.
                    If 0.5F <= ei Then
                        'ピクセル(x, y)の色が輝度0.5以上なら、白黒のピクセル(x, y)を白色とし、eiから1を引いておく
                        Dim idxDest As Integer = (x >> 3) + intStride * y
                        bytDest(idxDest) = CType(bytDest(idxDest) Or CType(128 >> (x And 7), Byte), Byte)
                        ei = ei - 1

                    End If

                    'そうでなければ、ピクセル(x, y)を黒色にする（デフォルト）
                    '誤差eiをピクセル(x+1, y)に7/16、ピクセル(x-1, y+1)に3/16、ピクセル(x, y+1)に5/16、ピクセル(x+1, y+1)に1/16加える
                    es(0)(x + 1) += ei * 7.0F / 16
                    ' At x = 0 there is no lower-left neighbour, so that share of the error is
                    ' dropped.
                    If x > 0 Then
                        es(1)(x - 1) += ei * 3.0F / 16
                    End If
                    es(1)(x) += ei * 5.0F / 16

                    ' At the last column this writes into the spare slot at index Width, which is
                    ' never read as a pixel.
                    es(1)(x + 1) += ei * 1.0F / 16

                    x += 1
                End While

            Next y

            '白黒ピクセルデータを設定
            Runtime.InteropServices.Marshal.Copy(bytDest, 0, intDestPtr, bytDest.Length)

            'bmpのピクセルデータのロックを解除
            bmpTo.UnlockBits(data)

            ' The result is PNG-encoded into a fresh stream, left positioned at its end.
            bmpTo.Save(msImage1bpp, System.Drawing.Imaging.ImageFormat.Png)
            bmpTo.Dispose()

            Return msImage1bpp
        End Using

    End Function

    ''' <summary>
    ''' モノクロ画像かどうか判定
    ''' </summary>
    ''' <param name="bmpOrg">Bitmap</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 白黒画像の場合True
    ''' </remarks>
    Public Shared Function IsBlackWhite(ByVal bmpOrg As Bitmap) As Boolean
        ' The work is done on a clone so that locking and copying the pixels leave the caller's
        ' bitmap untouched.
        Using bmp As Bitmap = CType(bmpOrg.Clone(), Bitmap)
            '幅（ピクセル単位）
            Dim intWidth As Integer = bmp.Width
            '高（ピクセル単位）
            Dim intHeight As Integer = bmp.Height
            '長方形を作成します
            Dim rect As New Rectangle(0, 0, intWidth, intHeight)
            'Bitmap ピクセル領域をロックする
            Dim bmData As System.Drawing.Imaging.BitmapData = _
                bmp.LockBits(rect, System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            '幅（バイト数）を取得
            Dim lngStride As Long = bmData.Stride
            'Bitmap データをコピーする byte 配列
            Dim bytImage(CInt(lngStride * intHeight - 1)) As Byte
            '走査開始アドレスを取得
            Dim ptScan0 As IntPtr = bmData.Scan0
            ' The whole 24bpp buffer is copied, including any padding at the end of each row.
            System.Runtime.InteropServices.Marshal.Copy(ptScan0, bytImage, 0, CInt(lngStride * intHeight))
            'Bitmap ピクセル領域のロックを解除
            bmp.UnlockBits(bmData)

            'bytTotalがbytImage.Lengthとなる
            Dim bytTotal As Integer = bytImage.Length
            ' 配列内の 0（黒）または 255（白）の要素
            Dim bytWhite As Integer = bytImage.Where(Function(bytValue As Byte) bytValue = 0 OrElse bytValue = 255).Count()
            ' The test counts individual channel bytes, not pixels, over the whole buffer, padding
            ' included. For example, 90 of 100 bytes at 0 or 255 gives 0.9, which is above 0.85,
            ' so the result is True.
            Return (bytWhite / bytTotal) > 0.85
        End Using
    End Function

    ''' <summary>
    ''' 輝度取得(byte)
    ''' </summary>
    ''' <param name="bytR">赤</param>
    ''' <param name="bytG">緑</param>
    ''' <param name="bytB">青</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLuminance(ByVal bytR As Byte, ByVal bytG As Byte, ByVal bytB As Byte) As Double
        ' These are the BT.601 weights, giving 0 to 255. For example, pure red (255,0,0) gives
        ' about 76.2.
        Return (CDbl(bytR) * 0.299 + CDbl(bytG) * 0.587 + CDbl(bytB) * 0.114)
    End Function

    ''' <summary>
    ''' 輝度取得(Color)
    ''' </summary>
    ''' <param name="clr">色</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLuminance(ByVal clr As Color) As Double
        ' This overload only feeds the Color's R, G and B channels into the byte overload; alpha
        ' is ignored.
        Return GetLuminance(clr.R, clr.G, clr.B)
    End Function

    ''' <summary>
    ''' 背景色にあった色
    ''' </summary>
    ''' <param name="clrBack">背景色</param>
    ''' <returns>色</returns>
    ''' <remarks></remarks>
    Public Shared Function GetForeColorByBackColor(ByVal clrBack As Color) As Color
        Dim dblL As Double = GetLuminance(clrBack)
        ' Dark backgrounds get white text and light ones black. For example, navy (0,0,128) has
        ' luminance of about 14.6, so the result is White.
        If dblL < 128 Then
            Return Color.White
        Else
            Return Color.Black
        End If
    End Function

    ''' <summary>
    ''' テキストから【数字】の部分を削除
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveOrgParagraphNo(ByVal strText As String) As String
        ' Strips every "【digits】" marker. For example, "【0012】text" becomes "text". A Nothing
        ' input yields an empty string because of the appended "".
        Return Regex.Replace(strText & "", Regex.Escape("【") & "\d+" & Regex.Escape("】"), "")
    End Function
#End Region

    ''' <summary>
    ''' 代理人種別名を返す
    ''' </summary>
    ''' <param name="strAgentType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAgentTypeName(ByVal strAgentType As String) As String
        ' Only these two exact codes map to names. Any other value returns an empty string.
        Select Case strAgentType
            Case "LOWYER"
                Return "弁護士"
            Case "PAT_LOWYER"
                Return "弁理士"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Zip内のパスに変換
    ''' </summary>
    ''' <param name="strUri">パック(URI)のパス</param>
    ''' <returns>Zipのパス</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvUriToZipPath(ByVal strUri As String) As String
        ' Only one leading slash is removed before the separators are swapped. For example,
        ' "/word/media/image1.png" becomes "word\media\image1.png".
        strUri = Regex.Replace(strUri, "^/", "") '先頭のスラッシュは削除
        Return Replace(strUri, "/", "\")
    End Function
End Class

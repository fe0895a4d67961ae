' Represents one image of the document (a figure, photo or table) stored in a temporary file, with
' its per-image layout data: display angle, blank margins around the image block, tip font
' settings and the list of signs found in it. The first constructor re-encodes a source image file
' into a new temporary file, and the second takes over an existing temporary file; both finish in
' SetInit. Dispose releases the temporary file and the image stored in OriginalImage, so an
' instance owns both. Changes to the tip font size or name are reported through the
' TipFontSizeChanged event.
Imports iTextSharp.text.pdf
Imports System.Collections.Generic

Partial Public Class clsPatStory_Common_BL
    Partial Public Class PatentDocImage : Implements IDisposable

#Region "定数"
        ''' <summary>初期フォントの名称</summary>
        Private Const DEFAULT_TIP_FONT_NAME As String = "ＭＳ Ｐゴシック"
#End Region

#Region "メンバー変数"

        ''' <summary>ファイルID</summary>
        Private m_strFileID As String

        ''' <summary>符号情報リスト</summary>
        Private m_lstFigureSignInfo As List(Of FigureSignInfo) = New List(Of FigureSignInfo)

        ''' <summary>文書全体でのサイズ変更の割合</summary>
        Private m_dblDocShrinkRatio As Double = 1.0

        ''' <summary>表示されるべき向き</summary>
        Private m_ang As IMAGE_ANGLE = IMAGE_ANGLE.Angle0

        ''' <summary>拡張子（ピリオド付き）</summary>
        Private m_strExt As String

        ''' <summary>
        ''' 読み込み時画像
        ''' </summary>
        Private m_imgOrg As PatentDocImage = Nothing

        ''' <summary>画像ブロック上部の白紙部分の高さ</summary>
        Private m_intTopMargin As Integer = 0

        ''' <summary>画像ブロック下部の白紙部分の高さ</summary>
        Private m_intBottomMargin As Integer = 0

        ''' <summary>画像内左部の白紙部分の幅</summary>
        Private m_intLeftMargin As Integer = 0

        ''' <summary>画像内右部の白紙部分の幅</summary>
        Private m_intRightMargin As Integer = 0

        ''' <summary>情報表示領域用フォントサイズ</summary>
        Private m_intTipFontSize As Integer = 8

        ''' <summary>情報表示領域用フォント名称</summary>
        Private m_strTipFontName As String = DEFAULT_TIP_FONT_NAME

        ''' <summary>
        ''' Set once the first Dispose call has run, so later calls do nothing.
        ''' </summary>
        Private m_blnDisposed As Boolean = False
        ''' <summary>並べ替え後等の位置を表す値</summary>
        Private m_reg As TIP_SORT_REGION = TIP_SORT_REGION.None
#End Region

#Region "Dispose Pattern"
        ''' <summary>
        ''' Managed resources are released only when disposing is True. Both the temporary file and
        ''' the stored original image are disposed here, so whoever sets OriginalImage hands that
        ''' image's lifetime to this instance.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If m_blnDisposed = False Then
                If disposing Then
                    If m_tmpImage IsNot Nothing Then _
                        m_tmpImage.Dispose()

                    If m_imgOrg IsNot Nothing Then _
                        m_imgOrg.Dispose()
                End If
                m_blnDisposed = True
            End If
        End Sub

#End Region

#Region "イベント"
        ''' <summary>ファイル名情報表示領域用フォントサイズが変更されたときに発生する</summary>
        Public Event TipFontSizeChanged As TipFontSizeChangedEventHandler
#End Region

#Region "コンストラクタ"
        ''' <summary>
        ''' コンストラクタ（１）
        ''' </summary>
        ''' <param name="imgType">種類： 図／写真／表</param>
        ''' <param name="strImageNo">画像番号：１、Ｆ１、２－１・・・</param>
        ''' <param name="strFileID">ファイルID</param>
        ''' <param name="strFile">ファイル名</param>
        Public Sub New(ByVal imgType As IMAGE_TYPE, ByVal strImageNo As String,
                       ByVal strFileID As String, ByVal strFile As String)

            ' The temporary file is created before the Try so the Catch can dispose it; on success
            ' it is passed to SetInit instead of being disposed here.
            Dim tmpFile As New clsUtil.TempFile("", False)
            Try
            ' Both bitmaps sit in Using blocks, so the source file and the shrunk copy are
            ' released before SetInit runs.
            Using imageSrc As New Bitmap(strFile)
                Using img As Bitmap = ShrinkImage(imageSrc, 0, 0)
                    ' The output format follows the source file: GIF, JPEG and PNG keep their
                    ' format and extension, and any other format, such as BMP or TIFF, is saved as
                    ' GIF.
                    Dim format As Imaging.ImageFormat = imageSrc.RawFormat
                    If format.Equals(Drawing.Imaging.ImageFormat.Gif) Then
                        m_strExt = IMAGE_FILE_EXT_GIF
                    ElseIf format.Equals(Drawing.Imaging.ImageFormat.Jpeg) Then
                        m_strExt = IMAGE_FILE_EXT_JPG
                    ElseIf format.Equals(Drawing.Imaging.ImageFormat.Png) Then
                        m_strExt = IMAGE_FILE_EXT_PNG
                    Else
                        format = Imaging.ImageFormat.Gif
                        m_strExt = IMAGE_FILE_EXT_GIF
                    End If

                    ' The shrunk image, not the source bitmap, is what gets written to the
                    ' temporary file.
                    img.Save(tmpFile.FileName, format)
                End Using
            End Using
            Catch
                tmpFile.Dispose()
                Throw
            End Try

            ' Here the file ID comes from the caller while the extension comes from the detected
            ' format, so LocalFileName is that ID plus the chosen extension.
            m_strFileID = strFileID
            SetInit(imgType, strImageNo, tmpFile, False)
        End Sub

        ''' <summary>
        ''' コンストラクタ（２）
        ''' </summary>
        ''' <param name="imgType">種類： 図／写真／表</param>
        ''' <param name="strImageNo">画像番号：１、Ｆ１、２－１・・・</param>
        ''' <param name="tmpFile">一時画像データ</param>
        ''' <param name="strLocalFileName">ローカルファイル名</param>
        ''' <param name="blnForConvertOnly">
        ''' 変換専用で使われる画像の場合、True
        ''' </param>
        Public Sub New(ByVal imgType As IMAGE_TYPE, ByVal strImageNo As String,
                       ByVal tmpFile As clsUtil.TempFile, ByVal strLocalFileName As String,
                       Optional ByVal blnForConvertOnly As Boolean = False)

            ' Both parts come from the local file name, so LocalFileName rebuilds it: "fig1.png"
            ' gives FileID "fig1" and extension ".png".
            m_strExt = System.IO.Path.GetExtension(strLocalFileName)
            m_strFileID = System.IO.Path.GetFileNameWithoutExtension(strLocalFileName)
            SetInit(imgType, strImageNo, tmpFile, blnForConvertOnly)
        End Sub
#End Region

#Region "プロパティ"
        ''' <summary>
        ''' マーカー上書き用
        ''' </summary>
        Public Property ColorListForHilight() As List(Of Color)

        ''' <summary>種類： 図／写真／表</summary>
        Public ReadOnly Property ImageType() As IMAGE_TYPE
            Get
                Return m_imgType
            End Get
        End Property

        ''' <summary>画像番号：１、Ｆ１、２－１・・・</summary>
        Public ReadOnly Property ImageNo() As String
            Get
                Return m_strImageNo
            End Get
        End Property

        ''' <summary>ファイル名</summary>
        Public ReadOnly Property TempFile() As clsUtil.TempFile
            Get
                Return m_tmpImage
            End Get
        End Property

        ''' <summary>画像サイズ：ポイント</summary>
        Public ReadOnly Property ImageSize() As Size
            Get
                Return m_sizImage
            End Get
        End Property

        ''' <summary>角度を考慮した場合の画像サイズ：ポイント</summary>
        Public ReadOnly Property ImageSizeByAngle() As Size
            Get
                ' A quarter turn swaps the axes: a 600×800 image at Angle90 or Angle270 reports
                ' 800×600, while Angle0 and any other value return the stored size.
                Select Case m_ang
                    Case IMAGE_ANGLE.Angle90, IMAGE_ANGLE.Angle270
                        Return New Size(m_sizImage.Height, m_sizImage.Width)
                    Case Else
                        Return m_sizImage
                End Select
            End Get
        End Property

        ''' <summary>符号リスト</summary>
        Public ReadOnly Property FigureSignInfoList() As List(Of FigureSignInfo)
            Get
                ' The live list is returned, so callers add and remove sign entries on it
                ' directly; it starts empty.
                Return m_lstFigureSignInfo
            End Get
        End Property

        ''' <summary>文書全体でのサイズ変更の割合</summary>
        Public ReadOnly Property DocShrinkRatio() As Double
            Get
                Return m_dblDocShrinkRatio
            End Get
        End Property

        ''' <summary>表示されるべき向き</summary>
        Public Property Angle() As IMAGE_ANGLE
            Get
                Return m_ang
            End Get
            Set(ByVal value As IMAGE_ANGLE)
                m_ang = value
            End Set
        End Property

        ''' <summary>ファイルID</summary>
        Public Property FileID() As String
            Get
                Return m_strFileID
            End Get
            Set(ByVal value As String)
                m_strFileID = value
            End Set
        End Property

        ''' <summary>
        ''' ファイル名
        ''' </summary>
        Public ReadOnly Property LocalFileName() As String
            Get
                Return m_strFileID & m_strExt
            End Get
        End Property

        ''' <summary>
        ''' 読み込み時画像
        ''' </summary>
        Public Property OriginalImage() As PatentDocImage
            Get
                Return m_imgOrg
            End Get
            Set(ByVal value As PatentDocImage)
                m_imgOrg = value
            End Set
        End Property

        ''' <summary>画像ブロック上部の白紙部分の高さ</summary>
        Public Property TopMargin() As Integer
            Get
                Return m_intTopMargin
            End Get
            Set(ByVal value As Integer)
                m_intTopMargin = value
            End Set
        End Property

        ''' <summary>画像ブロック下部の白紙部分の高さ</summary>
        Public Property BottomMargin() As Integer
            Get
                Return m_intBottomMargin
            End Get
            Set(ByVal value As Integer)
                m_intBottomMargin = value
            End Set
        End Property

        ''' <summary>画像内左部の白紙部分の幅</summary>
        Public Property LeftMargin() As Integer
            Get
                Return m_intLeftMargin
            End Get
            Set(ByVal value As Integer)
                m_intLeftMargin = value
            End Set
        End Property

        ''' <summary>画像内右部の白紙部分の幅</summary>
        Public Property RightMargin() As Integer
            Get
                Return m_intRightMargin
            End Get
            Set(ByVal value As Integer)
                m_intRightMargin = value
            End Set
        End Property

        ''' <summary>情報表示領域用フォントサイズ</summary>
        Public Property TipFontSize() As Integer
            Get
                Return m_intTipFontSize
            End Get
            Set(ByVal value As Integer)
                ' TipFontSizeChanged is raised only when the value actually changes, so assigning
                ' the same size again raises nothing.
                If (m_intTipFontSize <> value) Then
                    m_intTipFontSize = value
                    RaiseEvent TipFontSizeChanged(Me, New System.EventArgs)
                End If
            End Set
        End Property

        ''' <summary>TIP用フォント名称</summary>
        Public Property TipFontName() As String
            Get
                Return m_strTipFontName
            End Get
            Set(ByVal value As String)
                ' A font name change raises the same TipFontSizeChanged event as a size change, so
                ' one handler covers both font settings.
                If (m_strTipFontName <> value) Then
                    m_strTipFontName = value
                    RaiseEvent TipFontSizeChanged(Me, New System.EventArgs)
                End If
            End Set
        End Property

        ''' <summary>並べ替え後等の位置を表す値</summary>
        Public Property SortMode() As TIP_SORT_REGION
            Get
                Return m_reg
            End Get
            Set(ByVal value As TIP_SORT_REGION)
                m_reg = value
            End Set
        End Property

#End Region


#Region "共通関数"
        ''' <summary>
        ''' 角度を計算するファンクション
        ''' </summary>
        ''' <param name="ang">対象</param>
        ''' <param name="rot">角度</param>
        ''' <returns>結果</returns>
        Public Shared Function GetNewAngle(ByVal ang As IMAGE_ANGLE, ByVal rot As IMAGE_ROTATION) As IMAGE_ANGLE
            ' Adds the integer values of the current angle and the rotation and wraps the sum
            ' modulo 4, so rotations add up: a sum of 5 wraps to the angle whose value is 1.
            Return CType((CInt(ang) + CInt(rot)) Mod 4, IMAGE_ANGLE)
        End Function
#End Region

    End Class
End Class

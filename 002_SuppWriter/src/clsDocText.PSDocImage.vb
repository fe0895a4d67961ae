' Holds the images read from a document and files them in clsDocText's figure or table-etc. image
' lists, along with text helpers for the converted text. PSDocImage loads an image file once when
' it is built, keeps a PNG copy in a temp file (shrunk when GetShrinkSize gives a different size)
' and records the original size. SaveFigureTempImage and SaveTableEtcTempImage take such an object
' and check its number with CheckImageNo. Unless that check gives Err, they add the image as a
' DocDataImage, and they log shrink and numbering warnings to m_dtc when it is set.
' GetLstFromTxtWithNum splits text at 【key n】 markers into numbered bodies, ReplaceBlacket
' rewrites such markers as {{...}}, and ConvNarrowGtLtCharToWide widens angle brackets outside
' sup, sub, img and u tags.
Option Strict On

Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Text.RegularExpressions
Imports SuppWriter.clsPatStory_Common_BL
Imports SuppWriter.clsPatStory_DocCommon
Partial Public Class clsDocText
    Inherits Form

#Region " Enum [PSDocImage][PSDocImageList]"
    ''' <summary>
    ''' An image of the read document: its kind and number, and a PNG copy (TempFile) that the
    ''' converted text names LocalFileName. An image over 2677×4015 pixels (4015×2677 when wider
    ''' than high) is shrunk to fit; IsShrunkImage and OriginalImageSize tell so. An image that
    ''' cannot be read has no TempFile.
    ''' </summary>
    Public Class PSDocImage
        ''' <summary>
        ''' Each member takes its value from the clsPatStory_Common_BL.IMAGE_TYPE member of the same
        ''' name, so converting between the two enums keeps the meaning.
        ''' </summary>
        Public Enum IMAGE_TYPE
            Figure = clsPatStory_Common_BL.IMAGE_TYPE.Figure
            Table = clsPatStory_Common_BL.IMAGE_TYPE.Table
            Chem = clsPatStory_Common_BL.IMAGE_TYPE.Chem
            Math = clsPatStory_Common_BL.IMAGE_TYPE.Math
            Unknown = clsPatStory_Common_BL.IMAGE_TYPE.Unknown
        End Enum

        Private m_imgType As IMAGE_TYPE
        Private m_strLocalFileName As String
        Private m_strImageNo As String
        ''' <summary>
        ''' Stays Nothing when the source cannot be opened as a Bitmap; the Save methods test for
        ''' this and skip such an image.
        ''' </summary>
        Private m_tmpFile As clsUtil.TempFile = Nothing
        ''' <summary>
        ''' Stays Size.Empty when the source cannot be read; otherwise it holds the pre-shrink size
        ''' used in the resize warning text.
        ''' </summary>
        Private m_sizOriginal As Size = Size.Empty
        Private m_blnShrunk As Boolean = False

        ''' <summary>The copy of strFile is named strFilePref plus ".png".</summary>
        Public Sub New(ByVal imgType As IMAGE_TYPE, ByVal strFilePref As String, ByVal strFile As String, ByVal strImageNo As String)
            SetInit(imgType, strFilePref & ".png", strFile, strImageNo)
        End Sub

        Public Sub New(ByVal imgType As IMAGE_TYPE, ByVal strLocalFileName As String, ByVal tf As clsUtil.TempFile, ByVal strImageNo As String)
            ' Only tf.FileName is used, as the source to read; a separate PNG temp file is still
            ' made by SetInit, so the copy never writes over tf.
            SetInit(imgType, strLocalFileName, tf.FileName, strImageNo)
        End Sub

        Public ReadOnly Property ImageType As IMAGE_TYPE
            Get
                Return m_imgType
            End Get
        End Property

        Public ReadOnly Property ImageNo As String
            Get
                Return m_strImageNo
            End Get
        End Property

        Public ReadOnly Property LocalFileName As String
            Get
                Return m_strLocalFileName
            End Get
        End Property

        Public ReadOnly Property TempFile As clsUtil.TempFile
            Get
                Return m_tmpFile
            End Get
        End Property

        Public ReadOnly Property IsShrunkImage As Boolean
            Get
                Return m_blnShrunk
            End Get
        End Property

        Public ReadOnly Property OriginalImageSize As Size
            Get
                Return m_sizOriginal
            End Get
        End Property

        ''' <summary>Figures are kept with the specification; other images by where they stand.</summary>
        Public ReadOnly Property DocID As String
            Get
                If m_imgType = IMAGE_TYPE.Figure Then Return "SPECIFICATION"
                Return ""
            End Get
        End Property

        Private Sub SetInit(ByVal imgType As IMAGE_TYPE, ByVal strLocalFileName As String, ByVal strFile As String, ByVal strImageNo As String)
            m_imgType = imgType
            m_strLocalFileName = strLocalFileName
            m_strImageNo = strImageNo

            ' The fields set above are filled even when loading fails, so an unreadable image
            ' still carries its type, number and local name.
            Dim bmp As Bitmap
            Try
                bmp = New Bitmap(strFile)
            Catch ex As Exception
                Exit Sub
            End Try
            ' Disposing the source Bitmap at the end releases the lock GDI+ keeps on a file opened
            ' with New Bitmap(path).
            Using bmp
                m_sizOriginal = bmp.Size
                ' The image counts as shrunk only when GetShrinkSize returns a size different from
                ' the actual one; an image that already fits is saved unchanged.
                m_blnShrunk = clsPatStory_Common_BL.GetShrinkSize(bmp.Size) <> bmp.Size
                ' The temp file is created only after a successful load, so TempFile being
                ' non-Nothing means a PNG was written.
                m_tmpFile = New clsUtil.TempFile("", False)
                If m_blnShrunk Then
                    Using bmpNew As Bitmap = clsPatStory_Common_BL.ShrinkImage(bmp)
                        bmpNew.Save(m_tmpFile.FileName, Imaging.ImageFormat.Png)
                    End Using
                Else
                    bmp.Save(m_tmpFile.FileName, Imaging.ImageFormat.Png)
                End If
            End Using
        End Sub
    End Class

    ''' <summary>An image found after a heading: its kind, number and file.</summary>
    Private Structure IMAGE_INFO
        Public ImageType As PSDocImage.IMAGE_TYPE
        Public ImageNo As String
        Public File As String

        Public Sub New(ByVal imgType As PSDocImage.IMAGE_TYPE, ByVal strImageNo As String, ByVal strFile As String)
            ImageType = imgType
            ImageNo = strImageNo
            File = strFile
        End Sub
    End Structure

    ''' <summary>An img tag of PDF-made HTML and the area it covers on its page.</summary>
    Private Structure PDF_IMAGE_INFO
        Public ImgTag As String
        Public Area As RectangleF

        Public Sub New(ByVal strImgTag As String, ByVal rec As RectangleF)
            ImgTag = strImgTag
            Area = rec
        End Sub
    End Structure

#End Region

#Region " Constants [Public] "

#End Region

#Region " Variables [Private] "
#End Region

#Region " Property "


#End Region

#Region " Event "


#End Region

#Region " Constructor/Destructor "


#End Region

#Region " Method [Private] "
#Region "・保存処理"
    ''' <summary>
    ''' 図の画像のTEMPファイルを画像リストに保存する。
    ''' </summary>
    Private Sub SaveFigureTempImage(ByVal psi As PSDocImage)
        Dim strImgNo As String = psi.ImageNo
        Dim tempFile As clsUtil.TempFile = psi.TempFile
        Dim strMsg As String = ""
        Dim strImgNoConv As String = strImgNo
        Dim resCheck As IMAGE_NO_CHECK_LEVEL
        If tempFile Is Nothing Then
            Exit Sub
        End If

        ' Key text shown in warnings, e.g. number "3" gives "【図3】".
        Dim strKeyShort As String = "【図" & strImgNo & "】"

        '番号チェック
        resCheck = CheckImageNo(strImgNoConv, strMsg, "図番号")
        ' On Err the image is not added to m_lstImgFigure, but the numbering warning below is
        ' still logged; on other levels the image is kept and may get both a resize and a
        ' numbering warning, the resize one first.
        If resCheck <> IMAGE_NO_CHECK_LEVEL.Err Then
            Dim imgInfo As New ImageInfo(IMAGE_TYPE.Figure, tempFile, ImageInfo.IMAGE_FORMAT_TYPE.Auto, ImageInfo.DEFAULT_LUMINANCE_CUT_OFF, m_blnConvImageFormat)

            m_lstImgFigure.Add(New DocDataImage(strImgNo, imgInfo))
            'メッセージログ追加
            If m_dtc IsNot Nothing Then

                If psi.IsShrunkImage Then
                    'リサイズされた場合は警告を出す
                    Dim sizeOriginal As Size = psi.OriginalImageSize
                    m_dtc.AddWarn("FIGURE", "FIGURE" & vbTab & strImgNo, strKeyShort, DataCheckWarn.CHECK_TYPE.Limit, DataCheckWarn.MEDIUM_TYPE.Both, DataCheckWarn.WARN_TYPE.RepoSizeOverAlert, clsUtil.GetStringFormat("画像サイズが規定の{0}×{1}ピクセルを超えている（{2}×{3}）ため、画像を縮小して読み込みます。", IMAGE_MAX_WIDTH.ToString, IMAGE_MAX_HEIGHT.ToString, sizeOriginal.Width.ToString, sizeOriginal.Height.ToString))
                End If

            End If

        End If

        If Me.m_dtc IsNot Nothing Then

            ' Any level other than Ok is logged. For a non-Err level the message is strMsg as it
            ' stands after CheckImageNo; for Err it is replaced by the abort message naming
            ' strKeyShort.
            If resCheck <> IMAGE_NO_CHECK_LEVEL.Ok Then
                If resCheck = IMAGE_NO_CHECK_LEVEL.Err Then
                    strMsg = clsUtil.GetStringFormat("このソフトでは{0}を番号として認識しないため、この画像の読込を中止しました。", strKeyShort)
                End If
                m_dtc.AddWarn("FIGURE", "FIGURE" & vbTab & strImgNo, strKeyShort, _
                DataCheckWarn.CHECK_TYPE.Format, DataCheckWarn.MEDIUM_TYPE.Both, DataCheckWarn.WARN_TYPE.Others, strMsg)
            End If

        End If

    End Sub
    ''' <summary>
    ''' 図以外の画像のTEMPファイルを画像リストに保存する。
    ''' </summary>
    Private Sub SaveTableEtcTempImage(ByVal psi As PSDocImage, ByVal strDoc As String, ByVal intID As Integer)
        Dim strImgNo As String = psi.ImageNo
        Dim tempFile As clsUtil.TempFile = psi.TempFile
        Dim strMsg As String = ""
        Dim strImgNoConv As String = strImgNo
        Dim resCheck As IMAGE_NO_CHECK_LEVEL
        If tempFile Is Nothing Then
            Exit Sub
        End If

        '番号チェック
        Dim strKeyShort As String = GetTableEtcName(intID, False)
        resCheck = CheckImageNo(strImgNoConv, strMsg, strKeyShort & "番号")

        ' E.g. number "3" and a name starting with character X give "【X3】", which is used in every
        ' warning of this image.
        strKeyShort = "【" & Microsoft.VisualBasic.Left(strKeyShort, 1) & strImgNo & "】"

        If resCheck <> IMAGE_NO_CHECK_LEVEL.Err Then
            ' intID is cast to TABLE_ETC and mapped to an image type, so it must be a valid
            ' TABLE_ETC value.
            Dim imgInfo As New ImageInfo(ConvTableEtcToImageType(CType(intID, TABLE_ETC)), tempFile, ImageInfo.IMAGE_FORMAT_TYPE.Auto, ImageInfo.DEFAULT_LUMINANCE_CUT_OFF, m_blnConvImageFormat)

            m_lstImgTableEtc.Add(New DocDataImage(strDoc, intID, strImgNo, imgInfo))

            'メッセージログ追加
            If Me.m_dtc IsNot Nothing Then
                If psi.IsShrunkImage Then
                    'リサイズされた場合は警告を出す
                    Dim sizeOriginal As Size = psi.OriginalImageSize
                    ' Warnings are filed under strDoc with a tab-joined key of "TABLE_ETC", intID
                    ' and number, unlike figures, which always use "FIGURE".
                    m_dtc.AddWarn(strDoc, "TABLE_ETC" & vbTab & intID.ToString & vbTab & strImgNo, _
                    strKeyShort, DataCheckWarn.CHECK_TYPE.Limit, DataCheckWarn.MEDIUM_TYPE.Both, DataCheckWarn.WARN_TYPE.RepoSizeOverAlert, _
                    clsUtil.GetStringFormat("画像サイズが規定の{0}×{1}ピクセルを超えている（{2}×{3}）ため、画像を縮小して読み込みます。", _
                                    IMAGE_MAX_WIDTH.ToString, IMAGE_MAX_HEIGHT.ToString, sizeOriginal.Width.ToString, sizeOriginal.Height.ToString))
                End If
            End If

        End If

        'メッセージログ追加
        If Me.m_dtc IsNot Nothing Then
            If resCheck <> IMAGE_NO_CHECK_LEVEL.Ok Then
                If resCheck = IMAGE_NO_CHECK_LEVEL.Err Then
                    strMsg = clsUtil.GetStringFormat("このソフトでは{0}を番号として認識しないため、この画像の読込を中止しました。", strKeyShort)
                End If
                m_dtc.AddWarn(strDoc, "TABLE_ETC" & vbTab & intID.ToString & vbTab & strImgNo, strKeyShort, _
                DataCheckWarn.CHECK_TYPE.Format, DataCheckWarn.MEDIUM_TYPE.Both, DataCheckWarn.WARN_TYPE.Others, strMsg)
            End If
        End If
    End Sub
    ''' <summary>テキスト内の"【(strKey)(数字)】～(次の項目の直前)"をKEYWORD_POSリスト化する。</summary>
    ''' <param name="strText">検索文字列を含むテキスト</param>
    ''' <param name="strKey">一つのアルファベットからなる検索文字列(大文字小文字を区別する)</param>
    ''' <returns>番号順に並べたKEYWORD_POSオブジェクトのリスト</returns>
    Private Function GetLstFromTxtWithNum(ByVal strText As String, ByVal strKey As String) As List(Of KEYWORD_POS)
        Dim iNo As Integer
        Dim i As Integer
        Dim intStartPos As Integer
        Dim intEndPos As Integer
        Dim intTextLen As Integer
        Dim strBody As String
        Dim lstKeyWordPos As New List(Of KEYWORD_POS)
        Dim lstKeyWordPosOrdered As New List(Of KEYWORD_POS)
        Dim htNoExists As New Hashtable


        Dim iMaxNo As Integer = 0

        ' Only digit runs directly after 【 and strKey are matched. A number too large for Integer
        ' fails TryParse and is dropped. strText & "" turns Nothing into an empty string.
        For Each MtchF As Match In Regex.Matches(strText & "", Regex.Escape("【" & strKey) & "(\d+)" & Regex.Escape("】"))
            '図番号を取得する
            If Integer.TryParse(CStr(clsUtil.NullToZero(MtchF.Groups(1).Value)), iNo) Then


                ' Only the first marker for each number is kept; "【A01】" after "【A1】" parses to 1
                ' and is skipped.
                If Not lstKeyWordPos.Exists(Function(kp) kp.ID = CStr(iNo)) Then
                    Dim strToSearch As String = MtchF.Value
                    'キーワード文字列を取得し、その位置を記録する。
                    intStartPos = InStr(strText, strToSearch)
                    If intStartPos > 0 Then
                        lstKeyWordPos.Add(New KEYWORD_POS(CStr(iNo), strToSearch, intStartPos))

                        If iNo > iMaxNo Then
                            iMaxNo = iNo
                        End If
                    End If
                End If
            End If
        Next
        ' Sorting by position lets each body run to the next marker in the text, whatever the
        ' numbering order.
        lstKeyWordPos = lstKeyWordPos.OrderBy(Function(kp) kp.Pos).ToList

        '各キーワードの直後からの文字列を取得する
        For i = 0 To lstKeyWordPos.Count - 1
            'キーワード文字列の後の文字列の冒頭位置を特定する
            intStartPos = lstKeyWordPos(i).Pos
            intTextLen = Len(lstKeyWordPos(i).KeyWord)
            '最後のキーワードならば、文字列の末尾までをキーワードに対する本文とする
            If i = lstKeyWordPos.Count - 1 Then
                strBody = Mid(strText, intStartPos + intTextLen)
            Else
                '最後でないなら、直後のキーワードの直前までをキーワードに対する本文とする
                intEndPos = lstKeyWordPos(i + 1).Pos
                ' E.g. "【A1】abc【A2】de": 【A1】 at 1 and length 4, next at 8, so Mid(text, 5, 8-1-4)
                ' = "abc"; the last body, Mid(text, 12), is "de".
                strBody = Mid(strText, intStartPos + intTextLen, intEndPos - intStartPos - intTextLen)
            End If
            '本文を記録する
            lstKeyWordPos(i) = lstKeyWordPos(i).SetText(clsUtil.ConvWideChar(strBody))
        Next

        ' Rebuilds the list by number from 1 to the highest seen; a marker numbered 0 is not
        ' carried over. Pos is overwritten with the number, so the final sort orders by number,
        ' not by text position.
        For iNo = 1 To iMaxNo
            Dim kpp = lstKeyWordPos.Find(Function(kp) kp.ID = CStr(iNo))
            kpp.ID = CStr(iNo)
            kpp.Pos = iNo
            lstKeyWordPosOrdered.Add(kpp)
        Next

        lstKeyWordPosOrdered = lstKeyWordPosOrdered.OrderBy(Function(kp) kp.Pos).ToList
        Return lstKeyWordPosOrdered
    End Function

    ''' <summary>
    ''' 【(アイテムの文字列)(番号)】の文字列を{{(アイテムの文字列)(番号)}}に置き換える
    ''' </summary>
    ''' <param name="strText">【】を含む文字列全体</param>
    ''' <param name="strItemKey">アイテムの文字列（空でない場合は番号の後にアルファベット、数字、記号を許す）</param>
    ''' <returns>【】部分を{{}}に変換させた文字列全体</returns>
    Private Function ReplaceBlacket(ByVal strText As String, ByVal strItemKey As String) As String
        Dim strRegex As String
        Dim strAfter As String
        If strItemKey = "" Then
            ' With no item key, only plain digits match; e.g. "【12】" becomes "{{12}}".
            strRegex = "\d+"
        Else
            ' With a key such as "図", a suffix of ASCII or full-width letters, digits, dots,
            ' brackets and dashes is allowed, so "【図3A】" becomes "{{図3A}}".
            strRegex = "\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*"
        End If

        ' The key is regex-escaped, and group 1 keeps the key with the number, so only the
        ' brackets change.
        strAfter = Regex.Replace(CStr(strText & ""), Regex.Escape("【") & "(" & Regex.Escape(CStr(strItemKey & "")) & strRegex & ")" & Regex.Escape("】"), "{{$1}}")
        Return CStr(strAfter & "")
    End Function

    ''' <summary>
    ''' タグ（sup、sub、img、u）以外の半角の＜＞を全角に変換する
    ''' </summary>
    Private Function ConvNarrowGtLtCharToWide(ByVal strText As String) As String
        '準備
        Dim MtchF As Match
        Dim strConvedText As String = strText
        Dim lstPairConvString As New List(Of KeyValuePair(Of String, String))

        'タグ内部の文字列を一時的に置き換える
        For Each MtchF In Regex.Matches(strText & "", "</?(su[pb]|img|u)[^>]*>", RegexOptions.IgnoreCase)
            Dim strTagStr As String = MtchF.Value
            Dim strTagAlt As String
            If Not lstPairConvString.Exists(Function(kv) kv.Key = strTagStr) Then
                ' Index n sits between "＠＄＆％" and "＆％＄＠", so placeholder 1 is never a prefix of
                ' placeholder 10 and restoring cannot mix them up.
                strTagAlt = clsUtil.GetStringFormat("＠＄＆％{0}＆％＄＠", CStr(lstPairConvString.Count))
                strConvedText = Replace(strConvedText, strTagStr, strTagAlt)
                lstPairConvString.Add(New KeyValuePair(Of String, String)(strTagStr, strTagAlt))
            End If
        Next

        '全ての<>を全角化
        strConvedText = Replace(strConvedText, "<", "＜")
        ' E.g. "a<b <sup>2</sup>" is now "a＜b ＠＄＆％0＆％＄＠2＠＄＆％1＆％＄＠" and is restored below to "a＜b
        ' <sup>2</sup>".
        strConvedText = Replace(strConvedText, ">", "＞")

        '一時置き換えを元に戻す
        For Each ktv As KeyValuePair(Of String, String) In lstPairConvString
            strConvedText = Replace(strConvedText, ktv.Value, ktv.Key)
        Next

        Return strConvedText
    End Function
#End Region

#End Region

End Class

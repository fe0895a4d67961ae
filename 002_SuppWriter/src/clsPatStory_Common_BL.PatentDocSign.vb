' Models one sign and its name, together with display colors and a warning state. Default colors
' depend on the shared UseTransBackColor switch, the warning flag and whether a name is set.
' SetDefaultColor and the Warning setter reapply those defaults, while UsedColor marks colors
' chosen outside them. The Sign, Name, ForeColor and BackColor setters raise their change events
' only when the value differs. GetTextSize measures text for layout, and IsDeleteSign checks a
' list of images for any remaining use of the sign.
Imports SuppWriter.clsPatStory_Common_BL
Imports iTextSharp.text.pdf

Partial Public Class clsPatStory_Common_BL
    Public Class PatentDocSign

#Region "定数"
        Public Const NAME_MAX_WIDTH As Integer = 25 * 10
        Public Const SIGN_NAME_GAP As Integer = 2
        ''' <summary>
        ''' Shown by Text in place of an empty name.
        ''' </summary>
        Private Const NO_NAME As String = "？"

        ''' <summary>通常時の文字色</summary>
        Public Shared ReadOnly DEFAULT_FORE_COLOR_NO_TRANS As Color = Color.Black

        ''' <summary>通常時の背景色</summary>
        Public Shared ReadOnly DEFAULT_BACK_COLOR_NO_TRANS As Color = Color.LemonChiffon

        ''' <summary>警告表示時の背景色（黄色）</summary>
        Public Shared ReadOnly DEFAULT_BACK_COLOR_WARN As Color = Color.FromArgb(255, 255, 64)

        ''' <summary>文字色（透過色時）</summary>
        Public Shared ReadOnly DEFAULT_FORE_COLOR_TRANS As Color = Color.DarkRed

        ''' <summary>背景色（透過色時：透過色）</summary>
        Private Shared ReadOnly DEFAULT_BACK_COLOR_TRANS As Color = Color.Transparent

#End Region

#Region "メンバー変数"
        ''' <summary>図面内符号</summary>
        Private m_strSign As String

        ''' <summary>名称</summary>
        Private m_strName As String

        ''' <summary>
        ''' True when a non-default color has been applied; IsDefaultColor returns False while it is
        ''' set, which stops the Warning setter from overwriting the colors.
        ''' </summary>
        Private m_blnUsedColor As Boolean = False
        Private m_clrForeColor As Color
        Private m_clrBackColor As Color
        ''' <summary>
        ''' Warning flag; it selects the yellow warning background, as an empty name also does.
        ''' </summary>
        Private m_blnWarn As Boolean = False

        ''' <summary>透過色を使用するか否か</summary>
        Private Shared m_blnUseTransBackColor As Boolean = False
#End Region

        ''' <summary>透過色を使用するか否か</summary>
        Public Shared Property UseTransBackColor() As Boolean
            Get
                Return m_blnUseTransBackColor
            End Get
            Set(ByVal value As Boolean)
                ' Shared by all instances; existing instances keep their current colors until
                ' SetDefaultColor or the Warning setter reapplies the defaults.
                m_blnUseTransBackColor = value
            End Set
        End Property

#Region "プロパティ"
        ''' <summary>図面内符号</summary>
        Public Property Sign() As String
            Get
                Return m_strSign
            End Get
            Set(ByVal value As String)
                ' The value is stored as given, without the trimming and ConvWideChar the
                ' constructor applies; SignChanged fires after the field is updated, so handlers
                ' read the new value.
                Dim blnChanged As Boolean = (m_strSign <> value)

                m_strSign = value

                If (blnChanged) Then _
                    RaiseEvent SignChanged(Me, New System.EventArgs)
            End Set
        End Property

        ''' <summary>名称</summary>
        Public Property Name() As String
            Get
                Return m_strName
            End Get
            Set(ByVal value As String)
                ' Changing the name does not by itself recompute colors, even though an empty name
                ' selects the warning background in DefaultBackColor.
                Dim blnChanged As Boolean = (m_strName <> value)

                m_strName = value

                If (blnChanged) Then _
                    RaiseEvent NameChanged(Me, New System.EventArgs)
            End Set
        End Property

        ''' <summary>テキスト</summary>
        Public ReadOnly Property Text() As String
            Get
                If (m_strName = "") Then
                    Return NO_NAME
                End If
                Return m_strName
            End Get
        End Property

        ''' <summary>
        ''' デフォルト色以外に色が設定された構造が存在するか否か
        ''' </summary>
        Public Property UsedColor() As Boolean
            Get
                Return m_blnUsedColor
            End Get
            Set(ByVal value As Boolean)
                m_blnUsedColor = value
            End Set
        End Property

        ''' <summary>背景色</summary>
        Public Property BackColor() As Color
            Get
                Return m_clrBackColor
            End Get
            Set(ByVal value As Color)
                ' Color equality compares the ARGB value and whether the color is named, so
                ' Color.Yellow and an equal FromArgb color count as different and raise the event.
                Dim blnChanged As Boolean = (m_clrBackColor <> value)

                m_clrBackColor = value

                If (blnChanged) Then _
                    RaiseEvent BackColorChanged(Me, New System.EventArgs)
            End Set
        End Property

        ''' <summary>文字色</summary>
        Public Property ForeColor() As Color
            Get
                Return m_clrForeColor
            End Get
            Set(ByVal value As Color)
                Dim blnChanged As Boolean = (m_clrForeColor <> value)

                m_clrForeColor = value

                If (blnChanged) Then _
                    RaiseEvent ForeColorChanged(Me, New System.EventArgs)
            End Set
        End Property

        ''' <summary>
        ''' 現在の背景色がデフォルト色であればTRUE
        ''' </summary>
        Public ReadOnly Property IsDefaultColor() As Boolean
            Get
                ' While UsedColor is False, any of the three default backgrounds counts as
                ' default, whichever mode is active; a LemonChiffon background still counts after
                ' UseTransBackColor turns on.
                If (m_blnUsedColor = False) Then
                    If (DEFAULT_BACK_COLOR_TRANS = m_clrBackColor) OrElse
                       (DEFAULT_BACK_COLOR_NO_TRANS = m_clrBackColor) OrElse
                       (DEFAULT_BACK_COLOR_WARN = m_clrBackColor) Then

                        Return True
                    End If
                End If
                Return False
            End Get
        End Property

        ''' <summary>デフォルト背景色</summary>
        Public ReadOnly Property DefaultBackColor() As Color
            Get
                ' Warning takes priority over transparency: an empty name or the warning flag
                ' gives the yellow warning background, otherwise the shared switch picks
                ' Transparent or LemonChiffon.
                If (m_blnWarn) OrElse (m_strName = "") Then
                    Return DEFAULT_BACK_COLOR_WARN
                Else
                    If (m_blnUseTransBackColor) Then
                        Return DEFAULT_BACK_COLOR_TRANS
                    Else
                        Return DEFAULT_BACK_COLOR_NO_TRANS
                    End If
                End If
            End Get
        End Property

        ''' <summary>デフォルト文字色</summary>
        Public ReadOnly Property DefaultForeColor() As Color
            Get
                ' Dark red text is used only when the shared transparency switch is on and the
                ' warning flag is off; an empty name alone does not change the text color even
                ' though it selects the warning background.
                If (m_blnUseTransBackColor) AndAlso (Not m_blnWarn) Then
                    Return DEFAULT_FORE_COLOR_TRANS
                Else
                    Return DEFAULT_FORE_COLOR_NO_TRANS
                End If
            End Get
        End Property

        ''' <summary>名称の警告状態</summary>
        Public Property Warning() As Boolean
            Get
                Return m_blnWarn
            End Get
            Set(ByVal value As Boolean)
                ' Defaults are reapplied only while the colors are still defaults: with name "軸"
                ' and a LemonChiffon background, turning Warning on switches the background to the
                ' warning yellow, while a custom color with UsedColor True is kept.
                m_blnWarn = value

                If (Me.IsDefaultColor) Then
                    Me.SetDefaultColor()
                End If
            End Set
        End Property

        ''' <summary>キープカラーフラグ</summary>
        Public Property KeepColor As Boolean

#End Region

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strSign">符号</param>
        ''' <param name="strName">名称</param>
        Public Sub New(ByVal strSign As String, Optional ByVal strName As String = "")
            ' Fields are assigned directly, so no change events fire during construction. The name
            ' is set before the colors because DefaultBackColor depends on it, which gives a
            ' yellow background when no name is passed.
            Me.KeepColor = False
            m_strSign = ConvWideChar(Trim(strSign))
            m_strName = strName
            m_clrForeColor = Me.DefaultForeColor
            m_clrBackColor = Me.DefaultBackColor
        End Sub

        ''' <summary>
        ''' テキストの表示サイズを求める
        ''' </summary>
        ''' <param name="strText">テキスト</param>
        ''' <param name="fnt">フォント</param>
        ''' <param name="intMaxWidth">最大幅（0の場合は1000）</param>
        ''' <returns>表示サイズ</returns>
        Public Shared Function GetTextSize(ByVal strText As String, ByVal fnt As Font, Optional ByVal intMaxWidth As Integer = 0) As Size
            ' A zero width becomes 1000, and the height bound is always 1000; WordBreak lets long
            ' text wrap within the width, so the returned height grows with the number of wrapped
            ' lines.
            If (intMaxWidth = 0) Then
                intMaxWidth = 1000
            End If
            Return TextRenderer.MeasureText(strText, fnt, New Size(intMaxWidth, 1000), TextFormatFlags.WordBreak)
        End Function

        ''' <summary>
        ''' 背景色のデフォルトを行う
        ''' </summary>
        Public Sub SetDefaultColor()
            ' UsedColor is cleared first and the colors go through their properties, so
            ' ForeColorChanged and BackColorChanged fire for any color that actually changes.
            m_blnUsedColor = False
            Me.ForeColor = Me.DefaultForeColor
            Me.BackColor = Me.DefaultBackColor
        End Sub

        ''' <summary>
        ''' 複製を作成する
        ''' </summary>
        ''' <returns>複製</returns>
        Public Function Copy() As PatentDocSign
            ' Sign and Name pass through the constructor, so the copy's sign is trimmed and passed
            ' through ConvWideChar again.
            Dim pds As PatentDocSign = New PatentDocSign(Me.Sign, Me.Name)
            pds.UsedColor = Me.UsedColor
            pds.BackColor = Me.BackColor
            pds.ForeColor = Me.ForeColor
            ' Warning is assigned last; its setter reapplies default colors when the copied
            ' UsedColor is False and the copied background is a default one, and otherwise the
            ' copied colors stay.
            pds.Warning = Me.Warning
            Return pds
        End Function

        ''' <summary>
        ''' True when no image in lstImg shows this sign.
        ''' </summary>
        Public Function IsDeleteSign(ByVal lstImg As List(Of PatentDocImage)) As Boolean
            ' Each image's FigureSignInfo entries are compared with = against the stored sign; an
            ' empty image list returns True.
            Return Not lstImg.Exists(Function(img) img.FigureSignInfoList.Exists(Function(fsi) fsi.Sign = m_strSign))
        End Function

#Region "イベント"
        ''' <summary>前景色プロパティの値が変わったときに発生する</summary>
        Public Event ForeColorChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>背景色プロパティの値が変わったときに発生する</summary>
        Public Event BackColorChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>図面内符号プロパティの値が変わったときに発生する</summary>
        Public Event SignChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>名称プロパティの値が変わったときに発生する</summary>
        Public Event NameChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

    End Class
End Class

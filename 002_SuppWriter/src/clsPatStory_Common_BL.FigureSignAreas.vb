' Holds one drawing sign together with the rectangles where it was found and the text attributes
' read back from it: an optional exponent and unit, keyword and except-word lists, the
' SameParaOnCol/SameParaOnRow flags with TargetIndex, and a range status. Sign, unit and keyword
' inputs are normalized in their setters. Every later read, the EqualSign comparison and the
' strings built by NumberWithExponent and NumUnit therefore work on the normalized form. Copy
' builds a separate instance by passing the fields through the constructor and setters again.
Imports System.Text.RegularExpressions

Partial Public Class clsPatStory_Common_BL
    Public Class FigureSignAreas

#Region "定数"
        ''' <summary>キーワードリストの区切り文字</summary>
        Public Const KEYWORD_SEPARATOR As String = " "
#End Region

        ''' <summary>
        ''' RangeStatus reports NoRange whenever the keyword is empty, whatever value was stored.
        ''' </summary>
        Public Enum RANGE_STATUS
            ''' <summary>生成範囲作成指定なし</summary>
            NoRange

            ''' <summary>生成範囲は、文字認識を行った範囲</summary>
            WithIn

            ''' <summary>生成範囲は、ユーザ指定の範囲外</summary>
            WithOut
        End Enum

#Region "メンバー変数"
        ''' <summary>
        ''' 図面内符号
        ''' </summary>
        Private m_strSign As String

        ''' <summary>
        ''' 乗数
        ''' </summary>
        Private m_strExponent As String = ""

        ''' <summary>
        ''' 符号別単位
        ''' </summary>
        Private m_strUnit As String = ""

        ''' <summary>
        ''' キーワード
        ''' </summary>
        Private m_strKeyWord As String = ""

        ''' <summary>
        ''' ただしキーワード
        ''' </summary>
        Private m_strExceptWord As String = ""

        ''' <summary>
        ''' 同行/列の図面内符号の値を変換する場合、TRUE
        ''' </summary>
        Private m_blnSameParaOnCol As Boolean = False
        ''' <summary>
        ''' Counterpart flag read and written through SameParaOnRow; both flags start False and are
        ''' carried over by Copy.
        ''' </summary>
        Private m_blnSameParaOnRow As Boolean = False

        ''' <summary>
        ''' 同行/列変換の、変換対象となる図面内符号の数値
        ''' </summary>
        Private m_intTargetIndex As Integer = 1

        ''' <summary>項目生成範囲情報</summary>
        Private m_sta As RANGE_STATUS = RANGE_STATUS.NoRange

        ''' <summary>
        ''' 図面内符号の範囲
        ''' </summary>
        Private m_lstSignArea As List(Of Rectangle)
#End Region


        ''' <summary>
        ''' The sign is trimmed and passed through ConvWideChar, the same steps the Sign setter and
        ''' EqualSign use, so stored and compared signs have the same form. Any number of rectangles
        ''' may be passed, and passing none leaves an empty list.
        ''' </summary>
        Public Sub New(ByVal strSign As String, ByVal ParamArray arecSignArea() As Rectangle)
            m_strSign = ConvWideChar(Trim(strSign))
            m_lstSignArea = New List(Of Rectangle)
            ' The rectangles go into a list created here, so callers can add to or remove from
            ' SignAreaList after construction.
            m_lstSignArea.AddRange(arecSignArea)
        End Sub

#Region "パブリックプロパティ"
        ''' <summary>
        ''' 図面内符号
        ''' </summary>
        Public Property Sign() As String
            Get
                Return m_strSign
            End Get

            Set(ByVal value As String)
                m_strSign = ConvWideChar(Trim(value))
            End Set
        End Property

        ''' <summary>
        ''' 乗数
        ''' </summary>
        Public Property Exponent() As String
            Get
                Return m_strExponent
            End Get

            Set(ByVal value As String)
                m_strExponent = value
            End Set
        End Property

        ''' <summary>
        ''' キーワード
        ''' </summary>
        Public Property KeyWord() As String
            Get
                Return m_strKeyWord
            End Get

            Set(ByVal value As String)
                ' TrimMultiLine runs first, then every whitespace run (tabs, line breaks and the
                ' full-width space included) collapses to one KEYWORD_SEPARATOR, so "軸  ギア"
                ' becomes "軸 ギア". The "" & prefix turns a Nothing result into an empty string
                ' before Regex.Replace sees it.
                m_strKeyWord = TrimMultiLine(value)
                m_strKeyWord = Regex.Replace("" & m_strKeyWord, "\s+", KEYWORD_SEPARATOR)
            End Set
        End Property

        ''' <summary>
        ''' キーワード(分割版)
        ''' </summary>
        Public ReadOnly Property KeyWords() As String()
            Get
                ' Splits on the single separator left by the KeyWord setter, so "軸 ギア" gives two
                ' words; an empty keyword gives a one-element array holding an empty string rather
                ' than an empty array.
                Return Split(m_strKeyWord, KEYWORD_SEPARATOR)
            End Get
        End Property

        ''' <summary>
        ''' ただしキーワード
        ''' </summary>
        Public Property ExceptWord() As String
            Get
                Return m_strExceptWord
            End Get

            Set(ByVal value As String)
                ' Normalized the same way as KeyWord, so ExceptWords splits it the same way.
                m_strExceptWord = TrimMultiLine(value)
                m_strExceptWord = Regex.Replace("" & m_strExceptWord, "\s+", KEYWORD_SEPARATOR)
            End Set
        End Property

        ''' <summary>
        ''' ただしキーワード(分割版)
        ''' </summary>
        Public ReadOnly Property ExceptWords() As String()
            Get
                ' Same splitting as KeyWords, including the single empty element for an empty
                ' value.
                Return Split(m_strExceptWord, KEYWORD_SEPARATOR)
            End Get
        End Property

        ''' <summary>
        ''' 符号別単位
        ''' </summary>
        Public Property Unit() As String
            Get
                Return m_strUnit
            End Get

            Set(ByVal value As String)
                ' Unlike Sign, the unit is not trimmed; it is only passed through ConvWideChar.
                m_strUnit = ConvWideChar(value)
            End Set
        End Property

        ''' <summary>
        ''' 項目生成範囲の作成状況
        ''' </summary>
        Public Property RangeStatus() As RANGE_STATUS
            Get
                ' The keyword check runs on every read and overwrites the stored status. Setting
                ' WithIn or WithOut has no visible effect while the keyword is empty, and once the
                ' getter has reset it, the stored value stays NoRange until RangeStatus is set
                ' again.
                If (m_strKeyWord = "") Then
                    m_sta = RANGE_STATUS.NoRange
                End If
                Return m_sta
            End Get
            Set(ByVal value As RANGE_STATUS)
                m_sta = value
            End Set
        End Property


        ''' <summary>
        ''' 数字(乗数があればそれ付き)
        ''' </summary>
        Public ReadOnly Property NumberWithExponent() As String
            Get
                Dim strRval As String = m_strSign
                ' With Sign "１０" and Exponent "３" the result is "１０×１０<sup>３" followed by
                ' TAG_SUP_END; an empty exponent returns the sign alone.
                If (m_strExponent <> "") Then
                    strRval = strRval & "×１０<sup>" & m_strExponent & TAG_SUP_END
                End If
                Return strRval
            End Get
        End Property

        ''' <summary>
        ''' 数字(乗数、単位があればそれ付き)
        ''' </summary>
        Public ReadOnly Property NumUnit() As String
            Get
                Dim strUnit As String = Me.Unit
                Dim strRval As String = Me.NumberWithExponent
                ' Builds on NumberWithExponent and appends the unit in square brackets, so unit
                ' "ｍｍ" adds "[ｍｍ]" at the end; with no unit the result equals NumberWithExponent.
                If (strUnit <> "") Then
                    strRval = strRval & "[" & strUnit & "]"
                End If
                Return strRval
            End Get
        End Property

        ''' <summary>同行の図面内符号の値を変換する場合、TRUE</summary>
        Public Property SameParaOnCol() As Boolean
            Get
                Return m_blnSameParaOnCol
            End Get
            Set(ByVal value As Boolean)
                m_blnSameParaOnCol = value
            End Set
        End Property

        ''' <summary>同列の図面内符号の値を変換する場合、TRUE</summary>
        Public Property SameParaOnRow() As Boolean
            Get
                Return m_blnSameParaOnRow
            End Get
            Set(ByVal value As Boolean)
                m_blnSameParaOnRow = value
            End Set
        End Property

        ''' <summary>
        ''' 同行/列変換の、変換対象となる図面内符号の数値
        ''' </summary>
        Public Property TargetIndex() As Integer
            Get
                Return m_intTargetIndex
            End Get
            Set(ByVal value As Integer)
                m_intTargetIndex = value
            End Set
        End Property

        ''' <summary>
        ''' 図面内符号の範囲リスト
        ''' </summary>
        Public ReadOnly Property SignAreaList() As List(Of Rectangle)
            Get
                Return m_lstSignArea
            End Get
        End Property
#End Region

        ''' <summary>
        ''' 複製を作成する
        ''' </summary>
        ''' <returns>複製</returns>
        Public Function Copy() As FigureSignAreas
            ' The area list is copied through ToArray into a new list, and Rectangle is a value
            ' type, so edits to the copy's SignAreaList do not touch this instance.
            Dim sign As FigureSignAreas = New FigureSignAreas(m_strSign, m_lstSignArea.ToArray)
            sign.Exponent = m_strExponent
            ' RangeStatus is set from the raw field rather than the getter, and the copy's KeyWord
            ' is assigned afterwards, so the copy reports the same status this instance would.
            sign.RangeStatus = m_sta
            sign.Unit = m_strUnit
            ' Keyword and except word go through their setters again, so the copy holds the
            ' setter-normalized form of this instance's values.
            sign.KeyWord = m_strKeyWord
            sign.ExceptWord = m_strExceptWord
            sign.SameParaOnCol = m_blnSameParaOnCol
            sign.SameParaOnRow = m_blnSameParaOnRow
            sign.TargetIndex = m_intTargetIndex

            Return sign
        End Function

        ''' <summary>
        ''' paramの符号とm_signの符号が等しいか否かを返す
        ''' </summary>
        ''' <param name="strSign">符号</param>
        ''' <returns>等しい場合、True。</returns>
        Public Function EqualSign(ByVal strSign As String) As Boolean
            ' The argument is trimmed and widened, like the stored sign.
            Return ConvWideChar(Trim(strSign)) = m_strSign
        End Function

    End Class

End Class

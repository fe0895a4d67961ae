' Holds one term found in the text: its name and sign, the sign split into a leading number and a
' suffix, a count of the paragraphs it appeared in, and the distinct original spellings merged
' into it. The constructor parses the sign once. AddOriginalText records each merged original
' name, sign and their concatenation, and skips values a list already holds.
Imports System.Text.RegularExpressions

Partial Public Class clsPatStory_Common_BL
    Public Class SignWord

#Region "メンバー変数"
        ''' <summary>名称</summary>
        Private m_strWord As String = ""

        ''' <summary>符号</summary>
        Private m_strSign As String = ""

        ''' <summary>符号番号</summary>
        Private m_intSignNo As Integer = -1

        ''' <summary>符号のサフィックス部分の文字列</summary>
        Private m_strSignSub As String = ""

        ''' <summary>符号のタイプ</summary>
        Private m_sType As SIGN_TYPE

        ''' <summary>この用語が出現したパラグラフの数</summary>
        Private m_intCnt As Integer = 1

        ''' <summary>名称、符号が同一の用語がある場合、その原文テキスト</summary>
        Private m_lstOriginalText As New List(Of String)

        ''' <summary>名称、符号が同一の用語がある場合、その原文名称</summary>
        Private m_lstOriginalWord As New List(Of String)

        ''' <summary>名称、符号が同一の用語がある場合、その原文符号</summary>
        Private m_lstOriginalSign As New List(Of String)
#End Region

        ''' <summary>
        ''' 符号のタイプ
        ''' </summary>
        Public Enum SIGN_TYPE
            ''' <summary>数字から始まる符号</summary>
            StartNumber

            ''' <summary>数字から始まらない符号</summary>
            StartNotNum
        End Enum

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strWord">名称</param>
        ''' <param name="strSign">符号</param>
        Public Sub New(ByVal strWord As String, ByVal strSign As String)
            ' Name and sign are trimmed before parsing, so surrounding spaces never reach the
            ' stored values.
            m_strWord = Trim(strWord)
            m_strSign = Trim(strSign)

            '符号分析
            Dim m As Match = Regex.Match("" & m_strSign, "^(\d+)(.*)$")
            If (m.Success) Then
                Dim strNum As String = "" & m.Groups(1).Value
                ' ConvNarrowChar is applied before parsing; a digit run that overflows Integer
                ' resets SignNo to -1 so the fallback below handles it.
                If Integer.TryParse(ConvNarrowChar(strNum), m_intSignNo) Then
                    m_strSignSub = "" & m.Groups(2).Value
                    m_sType = SIGN_TYPE.StartNumber
                Else
                    m_intSignNo = -1
                End If
            End If

            '符号が数値以外から始まる場合
            If (m_intSignNo < 0) Then
                m_intSignNo = 0
                m_strSignSub = m_strSign
                m_sType = SIGN_TYPE.StartNotNum
            End If
        End Sub

#Region "プロパティ"
        ''' <summary>名称</summary>
        Public ReadOnly Property Word() As String
            Get
                Return m_strWord
            End Get
        End Property

        ''' <summary>符号</summary>
        Public ReadOnly Property Sign() As String
            Get
                Return m_strSign
            End Get
        End Property

        ''' <summary>符号番号</summary>
        Public ReadOnly Property SignNo() As Integer
            Get
                Return m_intSignNo
            End Get
        End Property

        ''' <summary>符号のサフィックス部分の文字列</summary>
        Public ReadOnly Property SignSub() As String
            Get
                Return m_strSignSub
            End Get
        End Property

        ''' <summary>符号のタイプ</summary>
        Public ReadOnly Property Type() As SIGN_TYPE
            Get
                Return m_sType
            End Get
        End Property

        ''' <summary>この用語が出現したパラグラフの数</summary>
        Public Property Count() As Integer
            Get
                Return m_intCnt
            End Get
            Set(ByVal value As Integer)
                ' Starts at 1 for the paragraph that created the term; nothing in this class
                ' increments it, so callers keep it up to date through this setter.
                m_intCnt = value
            End Set
        End Property

        ''' <summary>同一用語となる原文テキストのリスト</summary>
        Public ReadOnly Property OriginalTextList As List(Of String)
            Get
                Return m_lstOriginalText
            End Get
        End Property

        ''' <summary>同一用語となる原文名称のリスト</summary>
        Public ReadOnly Property OriginalWordList As List(Of String)
            Get
                Return m_lstOriginalWord
            End Get
        End Property

        ''' <summary>同一用語となる原文符号のリスト</summary>
        Public ReadOnly Property OriginalSignList As List(Of String)
            Get
                Return m_lstOriginalSign
            End Get
        End Property
#End Region

        ''' <summary>
        ''' 原文の用語(テキスト・名称・符号)を追加
        ''' </summary>
        ''' <param name="strOriginalWord">原文名称</param>
        ''' <param name="strOriginalSign">原文符号</param>
        Public Sub AddOriginalText(ByVal strOriginalWord As String, ByVal strOriginalSign As String)
            ' Each list is deduplicated on its own by exact match, so the three lists can differ
            ' in length and their indexes do not line up.
            If Not m_lstOriginalWord.Contains(strOriginalWord) Then
                m_lstOriginalWord.Add(strOriginalWord)
            End If
            If Not m_lstOriginalSign.Contains(strOriginalSign) Then
                m_lstOriginalSign.Add(strOriginalSign)
            End If
            ' The text entry is the name followed directly by the sign, so "軸" and "10" give
            ' "軸10".
            Dim strText As String = strOriginalWord & strOriginalSign
            If Not m_lstOriginalText.Contains(strText) Then
                m_lstOriginalText.Add(strText)
            End If
        End Sub
    End Class
End Class

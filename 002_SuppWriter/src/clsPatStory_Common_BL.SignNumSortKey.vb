' Provides a sort key that orders drawing signs by their structure rather than by plain text, so
' that 9 sorts before 10. The constructor cuts the sign at the first separator or conjunction
' word. It then classifies the sign as starting with digits or with letters and stores the number,
' leading letters and suffix; signs that fit neither shape stay UnKnown. CompareTo uses those
' parts when both keys share a known pattern, falls back to string comparison otherwise, and
' breaks ties by putting the longer original text first.
Imports System.Text.RegularExpressions

Partial Public Class clsPatStory_Common_BL

    ''' <summary>
    ''' 図面符号ソート用クラス
    ''' </summary>
    Partial Public Class SignNumSortKey
        Implements IComparable

#Region "メンバー変数"
        ''' <summary>数字部分の値</summary>
        Private m_intNum As Integer = -1
        ''' <summary>数字の後ろの部分</summary>
        Private m_strSubNum As String = ""
        ''' <summary>符号の先頭部分のアルファベット</summary>
        Private m_strAlpha As String = ""
        ''' <summary>変換前の符号</summary>
        Private m_strBaseSignNum As String = ""
        ''' <summary>変換対象の符号</summary>
        Private m_strTargetSignNum As String = ""
        ''' <summary>符号の種類</summary>
        Private m_ptn As NUM_PATTERN = NUM_PATTERN.UnKnown
#End Region

        ''' <summary>符号の種類を表す列挙型</summary>
        Enum NUM_PATTERN
            ''' <summary>不明</summary>
            UnKnown

            ''' <summary>数字から始まる符号</summary>
            NumFirst

            ''' <summary>アルファベットから始まる符号</summary>
            AlphaNum
        End Enum

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strSignNum">符号</param>
        Public Sub New(ByVal strSignNum As String)
            m_strBaseSignNum = strSignNum
            ' Everything from the first list separator or conjunction word onward is dropped, so
            ' "10、11" becomes "10" and "12a及び13" becomes "12a"; a Nothing sign becomes "" through
            ' the concatenation.
            m_strTargetSignNum = Regex.Replace("" & m_strBaseSignNum, "([,，､、・～]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から).*$", "")

            Dim m As Match

            '符号の先頭が数字から始まる場合は分析
            m = Regex.Match("" & m_strTargetSignNum, "^(\d+)(.*)$")
            If (m.Success) Then
                Dim strNum As String = "" & m.Groups(1).Value
                Dim strSubNum As String = "" & m.Groups(2).Value
                ' If the digit run does not parse, for example because it is too long for Integer,
                ' the key stays UnKnown and is later compared as plain text.
                If Integer.TryParse(ConvNarrowChar(strNum), m_intNum) Then
                    m_strSubNum = strSubNum
                    m_ptn = NUM_PATTERN.NumFirst
                End If
            Else
                'アルファベットから始まる場合は分析
                m = Regex.Match("" & m_strTargetSignNum, "^([A-Za-zＡ-Ｚａ-ｚ]+)(\d*)(.*)$")
                If (m.Success) Then
                    Dim strAlpha As String = "" & m.Groups(1).Value
                    Dim strNum As String = "" & m.Groups(2).Value
                    Dim strSubNum As String = "" & m.Groups(3).Value

                    If Integer.TryParse(ConvNarrowChar(strNum), m_intNum) Then
                        m_ptn = NUM_PATTERN.AlphaNum
                        m_strAlpha = strAlpha
                        m_strSubNum = strSubNum
                    End If
                End If
            End If
        End Sub

#Region "プロパティ"
        ''' <summary>数字部分の値</summary>
        Private ReadOnly Property NumPart() As Integer
            Get
                Return m_intNum
            End Get
        End Property

        ''' <summary>数字の後ろの部分</summary>
        Private ReadOnly Property SubNumPart() As String
            Get
                Return m_strSubNum
            End Get
        End Property

        ''' <summary>符号の先頭に付いている英文字</summary>
        Private ReadOnly Property AlphaPart() As String
            Get
                Return m_strAlpha
            End Get
        End Property

        ''' <summary>符号の種類</summary>
        Private ReadOnly Property NumPattern() As NUM_PATTERN
            Get
                Return m_ptn
            End Get
        End Property

        ''' <summary>変換対象の符号</summary>
        Private ReadOnly Property TargetSign() As String
            Get
                Return m_strTargetSignNum
            End Get
        End Property

        ''' <summary>変換前の符号</summary>
        Private ReadOnly Property OriginalSign() As String
            Get
                Return m_strBaseSignNum
            End Get
        End Property
#End Region

        ''' <summary>
        ''' 比較処理
        ''' </summary>
        ''' <param name="obj">比較対象インスタンス</param>
        ''' <returns>比較結果</returns>
        Public Function CompareTo(ByVal obj As Object) As Integer _
            Implements IComparable.CompareTo

            Dim intRtn As Integer = 0
            Dim sign As SignNumSortKey = CType(obj, SignNumSortKey)

            ' Keys of different patterns, and pairs of UnKnown keys, are first compared as whole
            ' truncated text with String.CompareTo.
            If NumPattern <> sign.NumPattern OrElse (NumPattern = sign.NumPattern AndAlso NumPattern = NUM_PATTERN.UnKnown) Then
                intRtn = TargetSign.CompareTo(sign.TargetSign)
            End If

            If intRtn = 0 Then
                Select Case NumPattern
                    ' Numbers compare as integers, so "9" comes before "10" here, whereas a text
                    ' comparison would put "10" first.
                    Case NUM_PATTERN.NumFirst
                        intRtn = NumPart.CompareTo(sign.NumPart)
                        If intRtn = 0 Then
                            intRtn = SubNumPart.CompareTo(sign.SubNumPart)
                        End If

                    Case NUM_PATTERN.AlphaNum
                        intRtn = AlphaPart.CompareTo(sign.AlphaPart)
                        If intRtn = 0 Then
                            intRtn = NumPart.CompareTo(sign.NumPart)
                            If intRtn = 0 Then
                                intRtn = SubNumPart.CompareTo(sign.SubNumPart)
                            End If
                        End If

                End Select
            End If

            If intRtn = 0 Then
                ' The last tie-break puts the longer original first: "10、11" and "10" both
                ' truncate to "10", and the negated length comparison places "10、11" ahead.
                intRtn = -(OriginalSign.Length.CompareTo(sign.OriginalSign.Length))
            End If

            Return intRtn
        End Function
    End Class
End Class

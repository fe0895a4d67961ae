' Supports the dialog's similar-word check. SimilarWord describes how a candidate word lines up
' with a reference word through a list of matched character positions. In each Point, X is a
' 1-based index into the reference word and Y is a 1-based index into the similar word, and the
' code reads the list as ascending. The Missing and Unmatch properties and GetUnMatchCount all
' derive their results from that list. LCSMatrix and LCSPos hold cell values and parent links, and
' HilightRangeSkipper steps the Word selection through a sorted list of ranges.
Option Explicit On
Option Infer Off
Imports Microsoft.Office.Interop
Partial Public Class dlgCheckDocWordsS
  Inherits Form

  Partial Private Class SimilarWord

    Public ReadOnly Property RefWord As String
      Get
        Return m_strRefWord
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        Return m_intCnt
      End Get
    End Property

    Public ReadOnly Property PosList As List(Of Point)
      Get
        Return m_lstPos
      End Get
    End Property

    '** 最初のうちの文字がない場合 **
    Public ReadOnly Property MissingFirst As Boolean
      Get
        ' An empty position list counts as missing at this end, and UnmatchFirst and UnmatchLast
        ' treat an empty list the same way.
        If m_lstPos.Count = 0 Then Return True
        Dim pos As Point = m_lstPos(0)
        ' True when the similar word's first character is matched but earlier reference characters
        ' are not, e.g. a first match of (3,1) leaves reference characters 1 and 2 absent.
        Return (pos.Y = 1 AndAlso pos.X > 1)
      End Get
    End Property
    '** 最後のうちの文字がない場合 **
    Public ReadOnly Property MissingLast As Boolean
      Get
        If m_lstPos.Count = 0 Then Return True
        Dim pos As Point = m_lstPos(m_lstPos.Count - 1)
        ' Mirrors MissingFirst: the similar word's last character is matched, yet the reference
        ' word goes on past X.
        Return (pos.Y = m_strSimilarWord.Length AndAlso pos.X < m_strRefWord.Length)
      End Get
    End Property
    '** 間の文字がない場合 **
    Public ReadOnly Property MissingMiddle As Boolean
      Get
        Dim posCur As Point
        Dim posM1 As Point
        For i As Integer = 1 To m_lstPos.Count - 1
          posCur = m_lstPos(i)
          posM1 = m_lstPos(i - 1)
          ' A jump in X counts only when it differs from the jump in Y. (2,2) to (4,3) skips a
          ' reference character with nothing in its place, so it is True. (2,2) to (4,4) is a
          ' one-for-one replacement and does not count.
          If posCur.X > posM1.X + 1 AndAlso posCur.X - posM1.X <> posCur.Y - posM1.Y Then Return True
        Next
        Return False
      End Get
    End Property

    '** 前部が一致しない文字列 **
    Public ReadOnly Property UnmatchFirst As Boolean
      Get
        If m_lstPos.Count = 0 Then Return True
        Dim pos As Point = m_lstPos(0)
        Return (pos.Y > 1 OrElse pos.X > 1)
      End Get
    End Property
    '** 後部が一致しない文字列 **
    Public ReadOnly Property UnmatchLast As Boolean
      Get
        If m_lstPos.Count = 0 Then Return True
        Dim pos As Point = m_lstPos(m_lstPos.Count - 1)
        Return (pos.Y < m_strSimilarWord.Length OrElse pos.X < m_strRefWord.Length)
      End Get
    End Property
    '** 中部 (最後以外) が一致しない文字列 **
    Public ReadOnly Property UnmatchMiddle As Boolean
      Get
        Dim posCur As Point
        Dim posM1 As Point
        For i As Integer = 1 To m_lstPos.Count - 1
          posCur = m_lstPos(i)
          posM1 = m_lstPos(i - 1)
          ' Unlike MissingMiddle, any gap on either side counts, even when both sides jump by the
          ' same amount.
          If posCur.X > posM1.X + 1 OrElse posCur.Y > posM1.Y + 1 Then Return True
        Next
        Return False
      End Get
    End Property

    Public ReadOnly Property WordLengthDiff As Integer
      Get
        Return Math.Abs(m_strRefWord.Length - m_strSimilarWord.Length)
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return m_strSimilarWord
    End Function
    Public Function UnMatchCount() As Integer
      Return GetUnMatchCount(m_strRefWord, m_strSimilarWord, m_lstPos)
    End Function
    ''' <summary>
    ''' Counts unmatched characters by taking the larger side of the leading part, the trailing part
    ''' and each gap, so a replacement counts once and an extra character counts per character. For
    ''' "abcd" and "abd" matched at (1,1),(2,2),(4,3): leading 0, trailing 0, gaps 0 and
    ''' max(2,1)-1=1, total 1. An empty list gives 0.
    ''' </summary>
    Public Shared Function GetUnMatchCount(str1 As String, str2 As String, lstPos As List(Of Point)) As Integer
      Dim intRet As Integer = 0
      If lstPos.Count = 0 Then Return 0
      Dim poscur As Point = lstPos(0)
      intRet += Math.Max(poscur.X, poscur.Y) - 1
      poscur = lstPos(lstPos.Count - 1)
      intRet += Math.Max(str1.Length - poscur.X, str2.Length - poscur.Y)

      Dim pos0 As Point
      For i As Integer = 1 To lstPos.Count - 1
        poscur = lstPos(i)
        pos0 = lstPos(i - 1)
        intRet += Math.Max(poscur.X - pos0.X, poscur.Y - pos0.Y) - 1
      Next
      Return intRet
    End Function

  End Class
  Private Class LCSMatrix
    Private m_pos As Point
    Private m_intVal As Integer
    Public Sub New(intX As Integer, intY As Integer, intVal As Integer)
      SetInit(New Point(intX, intY), intVal)
    End Sub

    Public Sub New(pos As Point, intVal As Integer)
      SetInit(pos, intVal)
    End Sub

    Public ReadOnly Property Pos As Point
      Get
        Return m_pos
      End Get
    End Property
    Public ReadOnly Property Value As Integer
      Get
        Return m_intVal
      End Get
    End Property

    ''' <summary>
    ''' Manhattan distance between this cell and posRef.
    ''' </summary>
    Public Function GetDistance(posRef As Point) As Integer
      Return Math.Abs(m_pos.X - posRef.X) + Math.Abs(m_pos.Y - posRef.Y)
    End Function

    Private Sub SetInit(pos As Point, intVal As Integer)
      m_pos = pos
      m_intVal = intVal
    End Sub
  End Class
  ''' <summary>
  ''' Tree node for a position. Each constructor that is given a parent adds the new node to that
  ''' parent's ChildList, and a node built without a position sits at (0,0).
  ''' </summary>
  Private Class LCSPos
    Private m_pParent As LCSPos = Nothing
    Private m_pos As Point
    Private m_lstChild As New List(Of LCSPos)

    Public Sub New(Optional pParent As LCSPos = Nothing)
      SetInit(New Point(0, 0), pParent)
    End Sub
    Public Sub New(intX As Integer, intY As Integer, Optional pParent As LCSPos = Nothing)
      SetInit(New Point(intX, intY), pParent)
    End Sub
    Public Sub New(pos As Point, Optional pParent As LCSPos = Nothing)
      SetInit(pos, pParent)
    End Sub

    Public ReadOnly Property Pos As Point
      Get
        Return m_pos
      End Get
    End Property
    Public ReadOnly Property Parent As LCSPos
      Get
        Return m_pParent
      End Get
    End Property

    Public ReadOnly Property ChildList As List(Of LCSPos)
      Get
        Return m_lstChild
      End Get
    End Property

    Private Sub SetInit(pos As Point, pParent As LCSPos)
      m_pos = pos
      m_pParent = pParent
      If pParent IsNot Nothing Then
        pParent.ChildList.Add(Me)
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Cycles the Word selection through the collected ranges, wrapping around at both ends.
  ''' </summary>
  Private Class HilightRangeSkipper
    Private Const UNINIT_IDX As Integer = -1
    Private m_oWin As Word.Window = Nothing
    Private m_lstRng As New List(Of Word.Range)
    Private m_intIdx As Integer = UNINIT_IDX
    Private m_rngFirst As Word.Range = Nothing

    Public Sub New(oWin As Word.Window)
      m_oWin = oWin
      Reset()
    End Sub

    ''' <summary>
    ''' Only read during lazy initialization, so it must be set before the first Skip or after
    ''' Reset.
    ''' </summary>
    Public WriteOnly Property FirstRange As Word.Range
      Set(value As Word.Range)
        m_rngFirst = value
      End Set
    End Property

    Public Sub Reset()
      m_lstRng.Clear()
      ' Going back to UNINIT_IDX makes the next Skip sort the list again and look up FirstRange
      ' again.
      m_intIdx = UNINIT_IDX
    End Sub
    Public Sub AddRanges(lstRng As IEnumerable(Of Word.Range))
      m_lstRng.AddRange(lstRng)
    End Sub
    Public Sub Skip(Optional blnBackWard As Boolean = False)
      If m_lstRng.Count = 0 Then Exit Sub
      ' Ranges added after this point stay unsorted at the end of the list until Reset.
      If m_intIdx = UNINIT_IDX Then InitRangeList()
      Dim intLast As Integer = m_lstRng.Count - 1
      If blnBackWard Then
        m_intIdx -= 1
        If m_intIdx < 0 Then m_intIdx = intLast
      Else
        m_intIdx += 1
        ' The index moves before anything is selected. With FirstRange at index 2, the first
        ' forward Skip selects index 3 and a backward Skip selects index 1.
        If m_intIdx > intLast Then m_intIdx = 0
      End If
      Dim rngCur As Word.Range = m_lstRng(m_intIdx)
      m_oWin.ScrollIntoView(rngCur)
      Dim rngCur2 As Word.Range = rngCur.Duplicate
      ' A collapsed copy is selected, so the caret lands at the start of the range and the stored
      ' range is left as it was.
      rngCur2.Collapse(Word.WdCollapseDirection.wdCollapseStart)
      rngCur2.Select()
    End Sub

    Private Sub InitRangeList()
      ' Sorting by Start makes stepping follow document order.
      m_lstRng = m_lstRng.OrderBy(Function(c) c.Start).ToList
      m_intIdx = 0
      If m_rngFirst IsNot Nothing Then
        Dim intIdxFirst As Integer = m_lstRng.FindIndex(Function(x) m_rngFirst.Equals(x))
        If intIdxFirst >= 0 Then
          m_intIdx = intIdxFirst
        End If
      End If
    End Sub
  End Class

End Class

' Helpers that inspect a Word document. They check whether it holds tables or usable shapes and
' embedded fields, write a template file from resources, ask the user for a CSV save path, and
' collect ranges of symbol-glyph "(" characters or of superscript/subscript text. ExistObject and
' ValidDocumentShapeList filter shapes through IsValidShape, which in turn uses IsObjDeleted.
' GetSupbFormatRangeList runs Find through the window's selection, so the selection is left on the
' last match it found.
Option Strict On

Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Public Class clsPatStoryW_BL
    'Document内に対象Objectが存在しているか返す
    Public Shared Function ExistObject(oWin As Word.Window) As Boolean
        Dim oDoc As Word.Document = oWin.Document
        Dim cRange As Word.Range
        Dim rngTgt As Word.Range = oDoc.Range()
        Dim oFields = oDoc.Fields
        Dim flds As List(Of Word.Range) = New List(Of Word.Range)
        ' Each embedded field contributes its Result range, so it can be pooled with the shape
        ' anchors below.
        flds.AddRange((From fld As Word.Field In oDoc.Fields.Cast(Of Word.Field)() Where fld.Type = Word.WdFieldType.wdFieldEmbed).Select(Function(fld) fld.Result))
        ' Union drops duplicates as judged by RangeComparer(0), so a shape anchor and a field
        ' result that match count once. The query is deferred and runs only when Count is read.
        Dim allShapes =
            (From shp As Word.Shape In oDoc.Shapes.Cast(Of Word.Shape)() Where IsValidShape(shp)).Select(Function(shp) shp.Anchor).Union(flds, New RangeComparer(0))
        Dim tbls = From tbl As Word.Table In oDoc.Tables.Cast(Of Word.Table)()
        ' Tables are checked first, and any table gives True, so shapes are only enumerated when
        ' the document has no tables.
        If tbls.Count > 0 Then
            Return True
        Else
            If allShapes.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function
    '対象Rangeの変更が削除となっているかを返す
    Public Shared Function IsObjDeleted(rngObj As Word.Range) As Boolean
        Dim revs = rngObj.Revisions
        Dim obj_cnt = revs.Count
        If obj_cnt > 0 Then
            ' Walks from the last revision to the first and returns on the first deletion, so one
            ' deletion marks the range deleted even if it also holds other revision types.
            For n As Integer = obj_cnt To 1 Step -1
                If revs(n).Type = Word.WdRevisionType.wdRevisionDelete Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Public Shared Function IsValidShape(shp As Word.Shape) As Boolean
        ' Reading WrapFormat.Type is only a probe: a shape whose wrap format cannot be read throws
        ' and is treated as invalid.
        Try
            Dim wrpType As Word.WdWrapType = shp.WrapFormat.Type
        Catch ex As Exception
            Return False
        End Try
        Return Not (IsObjDeleted(shp.Anchor))
    End Function
    Public Shared Function ValidDocumentShapeList(oDoc As Word.Document) As List(Of Word.Shape)
        Dim allShps As List(Of Word.Shape) = New List(Of Word.Shape)
        allShps.AddRange((From shp As Word.Shape In oDoc.Shapes.Cast(Of Word.Shape)() Where IsValidShape(shp)))
        Return allShps
    End Function

    Public Shared Function WriteTempDocFileForExportHtml(strFile As String) As Boolean
        ' If the "tmpdoc4html" resource is not a byte array, nothing is written and the result is
        ' False. Otherwise any existing file at strFile is overwritten.
        Dim docHead As Object = My.Resources.ResourceManager.GetObject("tmpdoc4html")
        Dim ba = TryCast(docHead, Byte())
        If ba Is Nothing Then Return False
        IO.File.WriteAllBytes(strFile, ba)
        Return True
    End Function

    '   ファイル名に指定キーワードを含むチェック結果ファイル用の保存ファイル名を求める。
    Public Shared Function GetCheckResultCSVFileName(oWin As Word.Window, strBaseName As String) As String
        Dim oDoc As Word.Document = oWin.Document
        Dim strPath As String = oDoc.Path
        Dim strBName As String = IO.Path.GetFileNameWithoutExtension(oDoc.Name)
        Dim strCKSheet As String
        Using saveFileDialog1 As New SaveFileDialog()
            saveFileDialog1.Filter = "CSV形式(*.csv)|*.csv"
            saveFileDialog1.FilterIndex = 1
            saveFileDialog1.InitialDirectory = strPath
            ' For example, "report.docx" with base "X" suggests "report_X(チェック済).csv" in the
            ' document's folder. Cancel gives an empty string.
            saveFileDialog1.FileName = strBName & "_" & strBaseName & "(チェック済).csv"
            If saveFileDialog1.ShowDialog() = DialogResult.Cancel Then
                Return ""
            End If
            strCKSheet = saveFileDialog1.FileName
        End Using
        Return strCKSheet
    End Function
    Public Shared Function GetSymbolCharRangeList(rngTgt As Word.Range) As List(Of Word.Range)
        Dim lstSym As New List(Of Word.Range)
        For Each oPara As Word.Paragraph In rngTgt.Paragraphs
            Dim rngPara As Word.Range = oPara.Range
            ' Concatenating with "" turns a Nothing text into an empty string before InStr runs.
            Dim strPara As String = "" & rngPara.Text
            ' Skips the per-character scan for paragraphs that contain no "(".
            If InStr(strPara, "(") > 0 Then
                For Each rng As Word.Range In rngPara.Characters
                    If rng.Text = "(" Then
                        Dim strChar As String = rng.WordOpenXML
                        Using stmd = New StringReader(strChar)
                            Dim docx As XmlDocument = New XmlDocument()
                            docx.XmlResolver = Nothing
                            docx.Load(stmd)
                            ' A w:sym element in the character's WordOpenXML means the "(" was
                            ' inserted as a symbol glyph rather than as typed text. Only those
                            ' characters are kept.
                            Dim nodesEq = docx.GetElementsByTagName("w:sym")
                            If nodesEq.Count > 0 Then
                                lstSym.Add(rng)
                            End If
                        End Using
                    End If
                Next
            End If
        Next
        Return lstSym
    End Function
    Public Shared Function GetSupbFormatRangeList(rngTgt As Word.Range, blnReqSuper As Boolean) As List(Of Word.Range)
        Dim lstSupb As New List(Of Word.Range)
        Dim oDoc As Word.Document = rngTgt.Document
        Dim oWin As Word.Window = oDoc.ActiveWindow
        Dim intRngEnd As Integer = rngTgt.End
        '   対象文字列でString検索処理
        Dim oRngFnd As Word.Range = rngTgt.Duplicate
        ' Collapsing to the start and selecting it makes the selection-based Find begin at the
        ' start of rngTgt.
        oRngFnd.Collapse(Word.WdCollapseDirection.wdCollapseStart)
        oRngFnd.Select()
        Dim sel As Word.Selection = oWin.Selection
        Dim fndObj As Word.Find = sel.Find
        fndObj.ClearFormatting()
        fndObj.Forward = True
        fndObj.Wrap = Word.WdFindWrap.wdFindStop
        fndObj.MatchCase = True
        fndObj.MatchWildcards = False
        fndObj.MatchByte = False
        fndObj.Text = ""
        fndObj.MatchPhrase = False
        fndObj.MatchSoundsLike = False
        fndObj.MatchAllWordForms = False
        fndObj.MatchFuzzy = False
        fndObj.MatchWildcards = False
        fndObj.Format = True
        Dim fnt = fndObj.Font
        ' CInt(True) is -1, which Word reads as on. blnReqSuper=True therefore searches
        ' Superscript=-1 with Subscript=0; False does the reverse.
        fnt.Superscript = CInt(blnReqSuper)
        fnt.Subscript = CInt(Not blnReqSuper)
        fnt = Nothing
        ' Each successful Execute moves the selection onto the match, so the next Execute
        ' continues after it. Find can run past rngTgt up to the document end.
        Do While fndObj.Execute()
            Dim rngSupB As Word.Range = oWin.Selection.Range
            ' A match starting at or after the original end ends the search. A match that starts
            ' inside the range but runs past its end is still kept.
            If rngSupB.Start >= intRngEnd Then
                Exit Do
            End If
            lstSupb.Add(rngSupB)
        Loop
        ' The Find object belongs to the selection, so its format criteria are cleared so that
        ' later searches are not limited to super/subscript.
        fndObj.Format = False
        fndObj.ClearFormatting()
        Return lstSupb
    End Function
End Class

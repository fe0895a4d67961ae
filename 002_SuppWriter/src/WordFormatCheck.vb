' Scans the document shown in a Word window for content that may need attention: hidden text,
' fields, comments, bookmarks, hyperlinks, tracked revisions, embedded OLE objects and content
' controls. Most check methods gather the Word ranges where the content occurs and hand them to
' AddWarn. AddWarn stores each range list in a dictionary shared across checks under a numbered
' key and records a warning on the DataCheck object that carries that key, so the ranges can be
' found again from the warning. Keys are numbered by the dictionary's size at the time of each
' call, so checks that share one dictionary get distinct keys.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core
Imports System.Linq

Public Class WordFormatCheck
#Region "Consts"
    ''' <summary>
    ''' Format for range-list keys; {0} becomes the dictionary's entry count when the list is added,
    ''' so the first list stored gets "####WARN_RANGE_0####".
    ''' </summary>
    Public Const WARN_RANGE_LIST_KEY_FMT As String = "####WARN_RANGE_{0}####"
    Public Const WARN_SHAPE_KEY As String = "####WARN_SHAPE####"
    ''' <summary>
    ''' Passed as the item name in every AddWarn call in this class.
    ''' </summary>
    Public Const WORD_FORMAT_CHECK_ITEM_NAME As String = "Word書式"
#End Region

#Region " 警告メッセージ"

    Private Const WARN_MSG_HIDDEN_WORD As String = "この文書内に隠し文字が含まれています。"

    Private Const WARN_MSG_WORD_FIELD As String = "この文書内にフィールドが含まれています。"

    Private Const WARN_MSG_WORD_COMMENT As String = "この文書内にコメントが含まれています。"

    Private Const WARN_MSG_BOOK_MARK As String = "この文書内にブックマークが含まれています。"

    Private Const WARN_MSG_HYPER_LINK As String = "この文書内にハイパーリンクが含まれています。"

    Private Const WARN_MSG_REVISION As String = "この文書内に未反映の更新履歴が含まれています。"

    Private Const WARN_MSG_OLE_OBJECT As String = "この文書内にOLEオブジェクトが含まれています。"

    Private Const WARN_MSG_CONTENT_CONTROL As String = "この文書内にコンテンツコントロールが含まれています。"

    Private Const WARN_MSG_CUSTOM_XML As String = "この文書内にカスタムXMLデータが含まれています。"

#End Region

    ''' <summary>
    ''' Finds runs of text formatted as hidden and returns True if at least one was found, after
    ''' adding a warning with their ranges.
    ''' </summary>
    Public Shared Function CheckHiddenWord(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range))) As Boolean
        Dim blnRet As Boolean = False
        Dim oPane As Pane = oWin.ActivePane
        Dim oView As View = oPane.View
        Dim oDoc As Document = oWin.Document
        Dim oRangeAll As Word.Range = oDoc.Content
        ' Keeps the view's current setting so it can be put back once the search is done.
        Dim blnShowHiddenText As Boolean = oView.ShowHiddenText

        If blnShowHiddenText = False Then
            ' Hidden text is shown while searching so that Find can match it.
            oView.ShowHiddenText = True     '隠し文字を表示
        End If

        Dim lstRange As List(Of Range) = New List(Of Range)
        ' A copy of the whole content is searched, so the document's own Content range is not
        ' moved; each successful Execute redefines rngLoop to the match just found.
        Dim rngLoop As Range = oRangeAll.Duplicate()
        Dim oFind As Find = rngLoop.Find
        With oFind
            .ClearFormatting()

            '検索オプション
            .Font.Hidden = True
            ' Empty search text together with Format = True makes Find match on formatting alone,
            ' here the Hidden font attribute.
            .Text = ""
            .Replacement.Text = ""

            .Forward = True         '検索先・置換先を前方にする（デフォルトでTrue）
            ' Stopping at the end of the document lets the While loop end; wrapping would keep
            ' finding the same matches.
            .Wrap = WdFindWrap.wdFindStop       '戻らない
            .Format = True          '書式情報を検索または置換します
            .MatchCase = False      '大文字と小文字を区別する
            .MatchWholeWord = False    '完全に一致する単語のみを検索します
            .MatchByte = False      '2バイト文字を区別する場合にTrue
            .MatchAllWordForms = False '英語の場合に時制など一部の語尾が異なる単語も対象にする
            .MatchSoundsLike = False '日本語の場合にあいまい検索を有効にする
            .MatchWildcards = False
            .MatchFuzzy = True
            While .Execute()
                ' The match is copied because the next Execute moves rngLoop on to the following
                ' match.
                Dim rng As Range = rngLoop.Duplicate()
                lstRange.Add(rng)
            End While
            .ClearFormatting()
        End With
        ' Restores the display setting saved before the search, whether it was on or off.
        oView.ShowHiddenText = blnShowHiddenText

        If lstRange.Count > 0 Then
            blnRet = True
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_HIDDEN_WORD)      '警告追加
        End If

        Return blnRet
    End Function

    ''' <summary>
    ''' Returns the fields found, so the caller also gets the Field objects. When blnCheckForUS is
    ''' True, SEQ fields are left out both of the result and of the warning.
    ''' </summary>
    Public Shared Function CheckWordFields(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)), Optional ByVal blnCheckForUS As Boolean = False) As List(Of Field)
        Dim lstField As List(Of Field) = New List(Of Field)
        Dim oPane As Pane = oWin.ActivePane
        Dim oView As View = oPane.View
        Dim oDoc As Document = oWin.Document

        If blnCheckForUS Then

            lstField.AddRange(From fld As Field In oDoc.Fields Where fld.Type <> WdFieldType.wdFieldSequence)

        Else
            '通常のチェックの場合すべてチェック
            lstField.AddRange(From fld As Field In oDoc.Fields Select fld)
        End If

        If lstField.Count > 0 Then
            Dim lstRange As List(Of Range) = New List(Of Range)
            ' The warning points at each field's code range rather than at its displayed result.
            lstRange.AddRange(From rng As Field In lstField Select rng.Code)
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_WORD_FIELD)      '警告追加
        End If

        Return lstField
    End Function

    ''' <summary>
    ''' Returns True when the document has any comments; the ranges stored are the text each comment
    ''' is attached to.
    ''' </summary>
    Public Shared Function CheckWordComments(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range))) As Boolean
        Dim blnRet As Boolean = False
        Dim oDoc As Document = oWin.Document
        Dim lstRange As List(Of Range) = New List(Of Range)


        lstRange.AddRange(From objChk As Comment In oDoc.Comments Select objChk.Scope)


        If lstRange.Count > 0 Then
            blnRet = True
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_WORD_COMMENT)      '警告追加
        End If

        Return blnRet
    End Function

    Public Shared Sub CheckWordBookMark(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)))
        Dim oDoc As Document = oWin.Document

        Dim oBookMark As Bookmarks = oDoc.Bookmarks

        ' The Nothing and Count checks mean no warning or dictionary entry is created when the
        ' document has no bookmarks.
        If oBookMark IsNot Nothing AndAlso oBookMark.Count > 0 Then
            Dim lstRange As List(Of Range) = New List(Of Range)
            lstRange.AddRange(From objChk As Bookmark In oBookMark Select objChk.Range)
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_BOOK_MARK)      '警告追加
        End If
    End Sub

    Public Shared Sub CheckWordHyperLink(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)))
        Dim oDoc As Document = oWin.Document

        Dim oHyperlinks As Hyperlinks = oDoc.Hyperlinks

        If oHyperlinks IsNot Nothing AndAlso oHyperlinks.Count > 0 Then
            Dim lstRange As List(Of Range) = New List(Of Range)
            lstRange.AddRange(From objChk As Hyperlink In oHyperlinks Select objChk.Range)
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_HYPER_LINK)      '警告追加
        End If

    End Sub

    ''' <summary>
    ''' Only a single warning is raised, with no ranges, so nothing is added to the dictionary and
    ''' the warning's key stays empty.
    ''' </summary>
    Public Shared Sub CheckWordRevision(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck)
        Dim oDoc As Document = oWin.Document

        Dim oRevision As Revisions = oDoc.Revisions

        If oRevision IsNot Nothing AndAlso oRevision.Count > 0 Then
            AddWarn(dtc, Nothing, Nothing, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_REVISION)      '警告追加
        End If

    End Sub

    Public Shared Sub CheckOleObject(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)))
        Dim oDoc As Document = oWin.Document

        Dim oInlineShapes As InlineShapes = oDoc.InlineShapes

        Dim lstRange As List(Of Range) = New List(Of Range)
        ' Only inline shapes of the embedded OLE type are collected; other inline shape types are
        ' passed over.
        lstRange.AddRange(From objChk As InlineShape In oInlineShapes Where objChk.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapeEmbeddedOLEObject Select objChk.Range)

        If lstRange.Count > 0 Then
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_OLE_OBJECT)      '警告追加
        End If
    End Sub

    Public Shared Sub CheckContentControl(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck, ByVal dicWarnRangeList As Dictionary(Of String, List(Of Range)))
        Dim oDoc As Document = oWin.Document

        Dim oContentControls As Microsoft.Office.Interop.Word.ContentControls = oDoc.ContentControls

        ' Every content control is reported, whatever its type.
        If oContentControls IsNot Nothing AndAlso oContentControls.Count > 0 Then
            Dim lstRange As List(Of Range) = New List(Of Range)
            lstRange.AddRange(From objChk As Microsoft.Office.Interop.Word.ContentControl In oContentControls Select objChk.Range)
            AddWarn(dtc, dicWarnRangeList, lstRange, "", "", WORD_FORMAT_CHECK_ITEM_NAME, WARN_MSG_CONTENT_CONTROL)      '警告追加
        End If

    End Sub

    Public Shared Sub CheckCustomXml(ByVal oWin As Window, ByVal dtc As clsPatStory_DocCommon.DataCheck)
        Dim oDoc As Document = oWin.Document

        Dim oCustomXMLPart As CustomXMLParts = oDoc.CustomXMLParts

        If oCustomXMLPart IsNot Nothing AndAlso oCustomXMLPart.Count > 0 Then
        End If

    End Sub

    ''' <summary>
    ''' Records one warning. strDocID and strItemID are always empty in the calls from this class.
    ''' </summary>
    Public Shared Sub AddWarn(ByVal dtc As clsPatStory_DocCommon.DataCheck, _
                              ByVal dicWarnRangeList As Dictionary(Of String, List(Of Microsoft.Office.Interop.Word.Range)), _
                              ByVal lstRange As List(Of Microsoft.Office.Interop.Word.Range),
                              ByVal strDocID As String, ByVal strItemID As String, ByVal strItemName As String, ByVal strMsg As String)
        Dim strKey As String = ""
        ' With no ranges the dictionary is never touched, which is why CheckWordRevision can pass
        ' Nothing for both the dictionary and the list.
        If lstRange IsNot Nothing AndAlso lstRange.Count > 0 Then
            ' Using the current count gives sequential keys: after two lists have been stored, the
            ' next key is "####WARN_RANGE_2####". Dictionary.Add throws if an entry with that key
            ' is already present.
            Dim intIndex As Integer = dicWarnRangeList.Count
            strKey = clsUtil.GetStringFormat(WARN_RANGE_LIST_KEY_FMT, intIndex.ToString())
            dicWarnRangeList.Add(strKey, lstRange)
        End If

        ' The key links the warning to its stored ranges; an empty key marks a warning that has
        ' none.
        dtc.AddWarn(strDocID, strItemID, strItemName, clsPatStory_DocCommon.DataCheckWarn.CHECK_TYPE.Others, clsPatStory_DocCommon.DataCheckWarn.MEDIUM_TYPE.Both,
                         clsPatStory_DocCommon.DataCheckWarn.WARN_TYPE.Others, strMsg, strKey, Nothing, False)

    End Sub
End Class

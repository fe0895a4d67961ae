' Stand-in for Word's object model (Microsoft.Office.Interop.Word): the Wd* enumerations the
' add-in uses, with Word's numeric values.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdAlertLevel
        wdAlertsNone = 0
        wdAlertsMessageBox = -2
        wdAlertsAll = -1
    End Enum

    Public Enum WdBreakType
        wdSectionBreakNextPage = 2
        wdLineBreak = 6
        wdPageBreak = 7
        wdColumnBreak = 8
    End Enum

    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum

    ''' <summary>Colours as BGR integers, as Word gives them.</summary>
    Public Enum WdColor
        wdColorAutomatic = -16777216
        wdColorBlack = 0
        wdColorRed = &HFF
        wdColorYellow = &HFFFF
        wdColorLightOrange = &H99FF
        wdColorLime = &HCC99
        wdColorBrightGreen = &HFF00
        wdColorAqua = &HCCCC33
        wdColorGray40 = &H999999
        wdColorLavender = &HFF99CC
        wdColorLightGreen = &HCCFFCC
        wdColorLightTurquoise = &HFFFFCC
        wdColorPaleBlue = &HFFCC99
        wdColorPink = &HFF00FF
        wdColorPlum = &H663399
        wdColorSeaGreen = &H669933
        wdColorTurquoise = &HFFFF00
        wdColorBlue = &HFF0000
        wdColorWhite = &HFFFFFF
        wdUndefined = 9999999
    End Enum

    Public Enum WdColorIndex
        wdByAuthor = -1
        wdAuto = 0
        wdNoHighlight = 0
        wdBlack = 1
        wdBlue = 2
        wdTurquoise = 3
        wdBrightGreen = 4
        wdPink = 5
        wdRed = 6
        wdYellow = 7
        wdWhite = 8
        wdDarkBlue = 9
        wdTeal = 10
        wdGreen = 11
        wdViolet = 12
        wdDarkRed = 13
        wdDarkYellow = 14
        wdGray50 = 15
        wdGray25 = 16
        wdUndefined = 9999999
    End Enum

    Public Enum WdFieldType
        wdFieldEmpty = -1
        wdFieldSequence = 12
        wdFieldAutoNumOutline = 52
        wdFieldAutoNumLegal = 53
        wdFieldAutoNum = 54
        wdFieldEmbed = 58
    End Enum

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
        wdFindAsk = 2
    End Enum

    Public Enum WdInlineShapeType
        wdInlineShapeEmbeddedOLEObject = 1
        wdInlineShapeLinkedOLEObject = 2
        wdInlineShapePicture = 3
        wdInlineShapeLinkedPicture = 4
    End Enum

    Public Enum WdOrientation
        wdOrientPortrait = 0
        wdOrientLandscape = 1
    End Enum

    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
        wdAlignParagraphCenter = 1
        wdAlignParagraphRight = 2
        wdAlignParagraphJustify = 3
    End Enum

    Public Enum WdRecoveryType
        wdPasteDefault = 0
        wdFormatOriginalFormatting = 16
        wdFormatSurroundingFormattingWithEmphasis = 20
        wdFormatPlainText = 22
    End Enum

    Public Enum WdReplace
        wdReplaceNone = 0
        wdReplaceOne = 1
        wdReplaceAll = 2
    End Enum

    Public Enum WdRevisionType
        wdNoRevision = 0
        wdRevisionInsert = 1
        wdRevisionDelete = 2
    End Enum

    Public Enum WdRevisionsMarkup
        wdRevisionsMarkupNone = 0
        wdRevisionsMarkupSimple = 1
        wdRevisionsMarkupAll = 2
    End Enum

    Public Enum WdSaveFormat
        wdFormatDocument = 0
        wdFormatText = 2
        wdFormatUnicodeText = 7
        wdFormatHTML = 8
        wdFormatFilteredHTML = 10
        wdFormatXMLDocument = 12
        wdFormatDocumentDefault = 16
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
        wdSaveChanges = -1
        wdPromptToSaveChanges = -2
    End Enum

    Public Enum WdSpecialPane
        wdPaneNone = 0
    End Enum

    Public Enum WdUnits
        wdCharacter = 1
        wdWord = 2
        wdSentence = 3
        wdParagraph = 4
        wdLine = 5
        wdStory = 6
    End Enum

    Public Enum WdViewType
        wdNormalView = 1
        wdOutlineView = 2
        wdPrintView = 3
        wdPrintPreview = 4
        wdMasterView = 5
        wdWebView = 6
        wdReadingView = 7
    End Enum

    Public Enum WdWrapType
        wdWrapSquare = 0
        wdWrapTight = 1
        wdWrapThrough = 2
        wdWrapNone = 3
        wdWrapTopBottom = 4
        wdWrapBehind = 5
        wdWrapInline = 7
    End Enum

End Namespace

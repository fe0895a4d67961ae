' Stand-in for Word's object model (Microsoft.Office.Interop.Word): the Wd* enumerations the
' add-in uses, with Word's numeric values.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdAlertLevel
        wdAlertsNone = 0
        wdAlertsAll = -1
    End Enum

    Public Enum WdBreakType
        wdLineBreak = 6
        wdPageBreak = 7
    End Enum

    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum

    ''' <summary>Colours as BGR integers, as Word gives them.</summary>
    Public Enum WdColor
        wdColorAutomatic = -16777216
        wdColorRed = &HFF
        wdColorYellow = &HFFFF
        wdColorLightOrange = &H99FF
        wdColorLime = &HCC99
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
        wdUndefined = 9999999
    End Enum

    Public Enum WdColorIndex
        wdAuto = 0
        wdNoHighlight = 0
        wdBlue = 2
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
    End Enum

    Public Enum WdInlineShapeType
        wdInlineShapeEmbeddedOLEObject = 1
        wdInlineShapeLinkedOLEObject = 2
        wdInlineShapePicture = 3
        wdInlineShapeLinkedPicture = 4
    End Enum

    Public Enum WdOrientation
        wdOrientLandscape = 1
    End Enum

    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
    End Enum

    Public Enum WdRecoveryType
        wdFormatSurroundingFormattingWithEmphasis = 20
    End Enum

    Public Enum WdReplace
        wdReplaceNone = 0
        wdReplaceOne = 1
        wdReplaceAll = 2
    End Enum

    Public Enum WdRevisionType
        wdRevisionDelete = 2
    End Enum

    Public Enum WdRevisionsMarkup
        wdRevisionsMarkupNone = 0
        wdRevisionsMarkupSimple = 1
        wdRevisionsMarkupAll = 2
    End Enum

    ''' <summary>
    ''' Only these five are named. A FileFormat such as wdFormatDocument (0) still reaches
    ''' DocxFile.Save as its number and is written there as a .docx.
    ''' </summary>
    Public Enum WdSaveFormat
        wdFormatText = 2
        wdFormatUnicodeText = 7
        wdFormatHTML = 8
        wdFormatFilteredHTML = 10
        wdFormatXMLDocument = 12
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
        wdSaveChanges = -1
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
    End Enum

    Public Enum WdViewType
        wdPrintView = 3
    End Enum

    Public Enum WdWrapType
        ' No file names a wrap type (the add-in only reads one), but an Enum needs a member.
        wdWrapSquare = 0
    End Enum

End Namespace

' Holds the class's shared constants and lookups for three jobs: recognising figure and table
' markers in text, rendering documents to PNG through the Ghostscript console executable, and
' turning three-character application keys into display names. The two Get functions are plain
' Select Case lookups over the APP_ID_* and APP_NAME_* constants, so a new product needs its
' constants and a Case in each function that should know it. The Ghostscript path is resolved
' lazily and cached in a shared field, which IsAvailableGS reads through GSExePath. AuthProduct
' runs an external executable as a child process, passes parameters and receives results through
' two temporary files, and blocks until the child exits.
Imports System.IO
Imports Microsoft.Win32

Partial Public Class clsPatStoryW_BL

    Public Const GS_EXE_FILE_NAME As String = "gswin32c.exe"
    ''' <summary>
    ''' Ghostscript registers GS_DLL and GS_LIB as values under a version-numbered subkey of this
    ''' base registry path.
    ''' </summary>
    Public Const GS_REG_PATH_BASE As String = "SOFTWARE\GPL Ghostscript"
    Public Const GS_DLL_KEY As String = "GS_DLL"
    Public Const GS_LIB_KEY As String = "GS_LIB"

    ''' <summary>
    ''' Format string for String.Format, with {0} the input file and {1} the output file, both
    ''' quoted so paths with spaces stay single arguments. The options run Ghostscript without
    ''' prompts (-dBATCH -dNOPAUSE) and with restricted file access (-dSAFER), and produce 24-bit
    ''' colour PNG at 400 dpi. Ghostscript writes one PNG per page, so a multi-page input needs a %d
    ''' in the output name to give each page its own file.
    ''' </summary>
    Public Const GS_ARGUMENT As String = "-dSAFER -dBATCH -dNOPAUSE -sDEVICE=png16m -r400 -sOutputFile=""{1}"" ""{0}"""
    ''' <summary>
    ''' Same options limited to a page range, where {2} and {3} are the first and last page and both
    ''' are inclusive, so passing 3 and 3 renders only page 3.
    ''' </summary>
    Public Const GS_ARGUMENT_PAGE As String = "-dSAFER -dBATCH -dNOPAUSE -sDEVICE=png16m -r400 -dFirstPage={2} -dLastPage={3} -sOutputFile=""{1}"" ""{0}"""

    ' 画像として認識する文字列パターン
    Public Const IMG_PTN_FIG As String = "【図\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*】"
    ''' <summary>
    ''' These patterns are .NET regular expressions. Each one needs a category character, then \d+,
    ''' which in .NET also accepts full-width digits unless ECMAScript mode is set. An optional
    ''' suffix of half- or full-width Latin letters, digits, dots, parentheses and several hyphen or
    ''' dash forms may follow. FIG takes only 図, while this one takes 表, 化 or 数, so 【表2(a)】 matches
    ''' here but not FIG.
    ''' </summary>
    Public Const IMG_PTN_TBL_ETC As String = "【[表化数]\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*】"
    ''' <summary>
    ''' Same body inside square brackets, half or full width. Each side is its own class, so mixed
    ''' pairs such as [図1］ also match, while 【】 markers do not.
    ''' </summary>
    Public Const IMG_PTN_SUMMARY As String = "[［\[][図表化数]\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*[］\]]"
    ''' <summary>
    ''' Union of FIG and TBL_ETC, with any of the four category characters inside 【】, e.g. 【数3】 or
    ''' 【図10Ｂ】.
    ''' </summary>
    Public Const IMG_PTN_OTHERS As String = "【[図表化数]\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*】"


    ' サポライターWord版アセンブリ名
    Public Const ASSEMBLY_PATSTORY_W As String = "PatStoryW"
    Public Const ASSEMBLY_PATSTORY_WN As String = "PatStoryWn"
    Public Const ASSEMBLY_PATSTORY_WX As String = "PatStoryWx"

    ' シリーズ名
    Public Const SERIES_NAME_APP_CHK As String = "Wordアドイン版"
    Public Const SERIES_NAME_APP_EX As String = "Wordアドイン版Extra"
    Public Const SERIES_NAME_AST As String = "アナリスター"
    Public Const SERIES_NAME_SPW As String = "サポライター"

    ' アプリケーション連携キー
    Public Const APP_ID_APP As String = "W01"
    ''' <summary>
    ''' Each key is paired by name suffix with an APP_NAME_* constant below. That pairing exists
    ''' only in the Cases of GetPatStoryAppTypeName, so the two lists must be kept in step by hand.
    ''' </summary>
    Public Const APP_ID_ACE As String = "W0A"
    Public Const APP_ID_APP_N As String = "W0N"
    Public Const APP_ID_APP_AN As String = "W0L"
    Public Const APP_ID_CHK_G As String = "W08"
    Public Const APP_ID_CHK_K As String = "W07"
    Public Const APP_ID_CHK_P As String = "W03"
    Public Const APP_ID_CHK_L As String = "W04"
    Public Const APP_ID_CHK_PG As String = "W05"
    Public Const APP_ID_CHK_LG As String = "W06"
    Public Const APP_ID_CHK_PK As String = "W02"
    Public Const APP_ID_CHK_LK As String = "W0K"
    Public Const APP_ID_CHK_PGK As String = "W09"
    Public Const APP_ID_CHK_LGK As String = "W0P"
    Public Const APP_ID_CHK_C As String = "W0C"
    Public Const APP_ID_CHK_KC As String = "W0I"
    Public Const APP_ID_CHK_PC As String = "W0E"
    Public Const APP_ID_CHK_LC As String = "W0F"
    Public Const APP_ID_CHK_PGC As String = "W0G"
    Public Const APP_ID_CHK_LGC As String = "W0H"
    Public Const APP_ID_CHK_PKC As String = "W0D"
    Public Const APP_ID_CHK_LKC As String = "W0Q"
    Public Const APP_ID_CHK_PGKC As String = "W0J"
    Public Const APP_ID_CHK_LGKC As String = "W0R"
    Public Const APP_ID_APP_CHK_K As String = "W17"
    Public Const APP_ID_APP_CHK_P As String = "W13"
    Public Const APP_ID_APP_CHK_L As String = "W14"
    Public Const APP_ID_APP_CHK_PG As String = "W15"
    Public Const APP_ID_APP_CHK_LG As String = "W16"
    Public Const APP_ID_APP_CHK_PK As String = "W12"
    Public Const APP_ID_APP_CHK_LK As String = "W1J"
    Public Const APP_ID_APP_CHK_C As String = "W1C"
    Public Const APP_ID_APP_CHK_KC As String = "W1I"
    Public Const APP_ID_APP_CHK_PC As String = "W1E"
    Public Const APP_ID_APP_CHK_LC As String = "W1F"
    Public Const APP_ID_APP_CHK_PGC As String = "W1G"
    Public Const APP_ID_APP_CHK_LGC As String = "W1H"
    Public Const APP_ID_APP_CHK_PKC As String = "W1D"
    Public Const APP_ID_APP_CHK_LKC As String = "W1K"
    Public Const APP_ID_ACE_CHK_PG As String = "W0B"
    Public Const APP_ID_ACE_CHK_LG As String = "W0M"
    Public Const APP_ID_APP_AN_CHK_K As String = "WL7"
    Public Const APP_ID_APP_AN_CHK_P As String = "WL3"
    Public Const APP_ID_APP_AN_CHK_L As String = "WL4"
    Public Const APP_ID_APP_AN_CHK_PG As String = "WL5"
    Public Const APP_ID_APP_AN_CHK_LG As String = "WL6"
    Public Const APP_ID_APP_AN_CHK_PK As String = "WL2"
    Public Const APP_ID_APP_AN_CHK_LK As String = "WLL"
    Public Const APP_ID_APP_AN_CHK_PGK As String = "WL8"
    Public Const APP_ID_APP_AN_CHK_LGK As String = "WLM"
    Public Const APP_ID_APP_AN_CHK_C As String = "WLC"
    Public Const APP_ID_APP_AN_CHK_KC As String = "WLI"
    Public Const APP_ID_APP_AN_CHK_PC As String = "WLE"
    Public Const APP_ID_APP_AN_CHK_LC As String = "WLF"
    Public Const APP_ID_APP_AN_CHK_PGC As String = "WLG"
    Public Const APP_ID_APP_AN_CHK_LGC As String = "WLH"
    Public Const APP_ID_APP_AN_CHK_PKC As String = "WLD"
    Public Const APP_ID_APP_AN_CHK_LKC As String = "WLN"
    Public Const APP_ID_APP_AN_CHK_PGKC As String = "WLJ"
    Public Const APP_ID_APP_AN_CHK_LGKC As String = "WLK"
    Public Const APP_ID_APP_EX As String = "W0X"

    ''' <summary>
    ''' GetPatStorySeriesName maps this whole AST group to SERIES_NAME_AST, while the W* keys other
    ''' than W0X fall to its Case Else.
    ''' </summary>
    Public Const APP_ID_AST As String = "AST"
    Public Const APP_ID_AST_X As String = "ASX"
    Public Const APP_ID_AST_Y As String = "ASY"
    Public Const APP_ID_AST_Z As String = "ASZ"
    Public Const APP_ID_AST_YZ As String = "ASV"
    Public Const APP_ID_AST_XYZ As String = "ASW"

    Public Const APP_ID_SPW_Z As String = "SPZ"

    ' アプリケーション名
    Public Const APP_NAME_APP As String = "typeALL"
    Public Const APP_NAME_ACE As String = "typeACE"
    Public Const APP_NAME_APP_N As String = "typeNEX"
    Public Const APP_NAME_APP_AN As String = "typeALL-NEX"
    Public Const APP_NAME_CHK_G As String = "typeG"
    Public Const APP_NAME_CHK_K As String = "typeK"
    Public Const APP_NAME_CHK_P As String = "typePRO"
    Public Const APP_NAME_CHK_L As String = "typeC"
    Public Const APP_NAME_CHK_PG As String = "typePRO-G"
    Public Const APP_NAME_CHK_LG As String = "typeC-G"
    Public Const APP_NAME_CHK_PK As String = "typePRO-K"
    Public Const APP_NAME_CHK_LK As String = "typeC-K"
    Public Const APP_NAME_CHK_PGK As String = "typePRO-G-K"
    Public Const APP_NAME_CHK_LGK As String = "typeC-G-K"
    Public Const APP_NAME_CHK_C As String = "typeCHEM"
    Public Const APP_NAME_CHK_PC As String = "typePRO-CHEM"
    Public Const APP_NAME_CHK_LC As String = "typeC-CHEM"
    Public Const APP_NAME_CHK_PGC As String = "typePRO-G-CHEM"
    Public Const APP_NAME_CHK_LGC As String = "typeC-G-CHEM"
    Public Const APP_NAME_CHK_PKC As String = "typePRO-K-CHEM"
    Public Const APP_NAME_CHK_LKC As String = "typeC-K-CHEM"
    Public Const APP_NAME_CHK_PGKC As String = "typePRO-G-K-CHEM"
    Public Const APP_NAME_CHK_LGKC As String = "typeC-G-K-CHEM"
    Public Const APP_NAME_CHK_KC As String = "typeK-CHEM"
    Public Const APP_NAME_APP_CHK_K As String = "typeALL-K"
    Public Const APP_NAME_APP_CHK_P As String = "typeALL-PRO"
    Public Const APP_NAME_APP_CHK_L As String = "typeALL-C"
    Public Const APP_NAME_APP_CHK_PG As String = "typeALL-PRO-G"
    Public Const APP_NAME_APP_CHK_LG As String = "typeALL-C-G"
    Public Const APP_NAME_APP_CHK_PK As String = "typeALL-PRO-K"
    Public Const APP_NAME_APP_CHK_LK As String = "typeALL-C-K"
    Public Const APP_NAME_APP_CHK_C As String = "typeALL-CHEM"
    Public Const APP_NAME_APP_CHK_KC As String = "typeALL-K-CHEM"
    Public Const APP_NAME_APP_CHK_PC As String = "typeALL-PRO-CHEM"
    Public Const APP_NAME_APP_CHK_LC As String = "typeALL-C-CHEM"
    Public Const APP_NAME_APP_CHK_PGC As String = "typeALL-PRO-G-CHEM"
    Public Const APP_NAME_APP_CHK_LGC As String = "typeALL-C-G-CHEM"
    Public Const APP_NAME_APP_CHK_PKC As String = "typeALL-PRO-K-CHEM"
    Public Const APP_NAME_APP_CHK_LKC As String = "typeALL-C-K-CHEM"
    Public Const APP_NAME_ACE_CHK_PG As String = "typeACE-PRO-G"
    Public Const APP_NAME_ACE_CHK_LG As String = "typeACE-C-G"
    Public Const APP_NAME_APP_AN_CHK_K As String = "typeALL-NEX-K"
    Public Const APP_NAME_APP_AN_CHK_P As String = "typeALL-NEX-PRO"
    Public Const APP_NAME_APP_AN_CHK_L As String = "typeALL-NEX-C"
    Public Const APP_NAME_APP_AN_CHK_PG As String = "typeALL-NEX-PRO-G"
    Public Const APP_NAME_APP_AN_CHK_LG As String = "typeALL-NEX-C-G"
    Public Const APP_NAME_APP_AN_CHK_PK As String = "typeALL-NEX-PRO-K"
    Public Const APP_NAME_APP_AN_CHK_LK As String = "typeALL-NEX-C-K"
    Public Const APP_NAME_APP_AN_CHK_PGK As String = "typeALL-NEX-PRO-G-K"
    Public Const APP_NAME_APP_AN_CHK_LGK As String = "typeALL-NEX-C-G-K"
    Public Const APP_NAME_APP_AN_CHK_C As String = "typeALL-NEX-CHEM"
    Public Const APP_NAME_APP_AN_CHK_KC As String = "typeALL-NEX-K-CHEM"
    Public Const APP_NAME_APP_AN_CHK_PC As String = "typeALL-NEX-PRO-CHEM"
    Public Const APP_NAME_APP_AN_CHK_LC As String = "typeALL-NEX-C-CHEM"
    Public Const APP_NAME_APP_AN_CHK_PGC As String = "typeALL-NEX-PRO-G-CHEM"
    Public Const APP_NAME_APP_AN_CHK_LGC As String = "typeALL-NEX-C-G-CHEM"
    Public Const APP_NAME_APP_AN_CHK_PKC As String = "typeALL-NEX-PRO-K-CHEM"
    Public Const APP_NAME_APP_AN_CHK_LKC As String = "typeALL-NEX-C-K-CHEM"
    Public Const APP_NAME_APP_AN_CHK_PGKC As String = "typeALL-NEX-PRO-G-K-CHEM"
    Public Const APP_NAME_APP_AN_CHK_LGKC As String = "typeALL-NEX-C-G-K-CHEM"

    Public Const APP_NAME_APP_EX As String = "作成支援"

    Public Const APP_NAME_AST As String = "typeX-Y"
    Public Const APP_NAME_AST_X As String = "typeX"
    Public Const APP_NAME_AST_Y As String = "typeY"
    Public Const APP_NAME_AST_Z As String = "typeZ"
    Public Const APP_NAME_AST_YZ As String = "typeY-Z"
    Public Const APP_NAME_AST_XYZ As String = "typeX-Y-Z"

    ''' <summary>
    ''' Same text as APP_NAME_AST_Z, so GetPatStoryAppTypeName returns "typeZ" for both ASZ and SPZ.
    ''' A type name therefore can't be turned back into a unique key.
    ''' </summary>
    Public Const APP_NAME_SPW_Z As String = "typeZ"

    ''' <summary>
    ''' Executable that AuthProduct launches, resolved against clsUtil.GetBasePath() rather than the
    ''' current directory.
    ''' </summary>
    Private Const ADDIN_MNG_EXE As String = "SeldaRa.exe"
    ''' <summary>
    ''' Matches one tag from &lt; to the next &gt;, e.g. "&lt;br/&gt;". Because [^&gt;] also matches
    ''' line breaks, a tag split across lines still matches as one tag.
    ''' </summary>
    Private Const TAG_PTN As String = "<[^>]+>"

    ''' <summary>
    ''' Equal and opposite values, paired by name with superscript and subscript.
    ''' </summary>
    Public Const SUP_OFFSET As Integer = 5
    Public Const SUB_OFFSET As Integer = -5
    ''' <summary>
    ''' Three spellings of the non-breaking hyphen. ChrW(30) is the character Word keeps in document
    ''' text, the HTML constant holds the Unicode non-breaking hyphen character itself rather than
    ''' an entity, and ^~ is Word's Find and Replace code for it.
    ''' </summary>
    Public Const NON_BREAKING_HYPHEN_WORD As String = ChrW(30)
    Public Const NON_BREAKING_HYPHEN_HTML As String = "‑"
    Public Const NON_BREAKING_HYPHEN_PTN As String = "^~"
    ''' <summary>
    ''' The range from ･ to ﾟ covers the half-width katakana block, including the half-width middle
    ''' dot and sound marks, so each match is one half-width character.
    ''' </summary>
    Public Const HALF_KANA_PTN As String = "[･-ﾟ]"

    ''' <summary>
    ''' Shared by every caller in the process; "" means either not yet looked up or not found.
    ''' </summary>
    Private Shared m_strGSExePath As String = "" ' gswin32c.exeのパス

    '*******************************************************************************
    '
    ' 機能:アプリケーション連携キーからシリーズ名を取得する
    '
    ' 引数:[I]strAppID   :アプリケーション連携キー
    '
    ' 戻値: シリーズ名
    '
    '*******************************************************************************
    Public Shared Function GetPatStorySeriesName(ByVal strAppID As String) As String
        Dim strRet As String = ""
        ' Select Case compares the whole key, and in VB a Nothing string compares equal to "", so
        ' Nothing and any unlisted key go to Case Else.
        Select Case strAppID
            Case APP_ID_AST, APP_ID_AST_X, APP_ID_AST_Y, APP_ID_AST_Z, APP_ID_AST_YZ, APP_ID_AST_XYZ
                strRet = SERIES_NAME_AST
            Case APP_ID_SPW_Z
                strRet = SERIES_NAME_SPW
            Case APP_ID_APP_EX
                strRet = SERIES_NAME_APP_EX
            ' Every key not matched above, including the other W0*, W1* and WL* keys and unknown
            ' input, lands here, so this function always returns a series name.
            Case Else
                strRet = SERIES_NAME_APP_CHK
        End Select

        ' The fixed bracketed prefix is added to every result; e.g. "ASV" takes the first Case and
        ' returns the prefix followed by SERIES_NAME_AST.
        Return "『特許ストーリー』" & strRet
    End Function

    '*******************************************************************************
    '
    ' 機能:アプリケーション連携キーからアプリケーション名タイプを取得する
    '
    ' 引数:[I]strAppID   :アプリケーション連携キー
    '
    ' 戻値: アプリケーション名タイプ
    '
    '*******************************************************************************
    Public Shared Function GetPatStoryAppTypeName(ByVal strAppID As String) As String
        Dim strRet As String = ""
        ' One Case per key and no Case Else, so an unknown key or Nothing leaves strRet at its
        ' initial "". The Cases follow no order, so finding an entry means searching for the key's
        ' constant name.
        Select Case strAppID
            Case APP_ID_APP
                strRet = APP_NAME_APP
            Case APP_ID_ACE
                strRet = APP_NAME_ACE
            Case APP_ID_APP_N
                strRet = APP_NAME_APP_N
            Case APP_ID_APP_AN
                strRet = APP_NAME_APP_AN
            Case APP_ID_CHK_P
                strRet = APP_NAME_CHK_P
            Case APP_ID_CHK_L
                strRet = APP_NAME_CHK_L
            Case APP_ID_CHK_PK
                strRet = APP_NAME_CHK_PK
            Case APP_ID_CHK_LK
                strRet = APP_NAME_CHK_LK
            Case APP_ID_CHK_K
                strRet = APP_NAME_CHK_K
            Case APP_ID_CHK_C
                strRet = APP_NAME_CHK_C
            Case APP_ID_CHK_PC
                strRet = APP_NAME_CHK_PC
            Case APP_ID_CHK_LC
                strRet = APP_NAME_CHK_LC
            Case APP_ID_CHK_KC
                strRet = APP_NAME_CHK_KC
            Case APP_ID_CHK_PKC
                strRet = APP_NAME_CHK_PKC
            Case APP_ID_CHK_LKC
                strRet = APP_NAME_CHK_LKC
            Case APP_ID_CHK_PGKC
                strRet = APP_NAME_CHK_PGKC
            Case APP_ID_CHK_LGKC
                strRet = APP_NAME_CHK_LGKC
            Case APP_ID_APP_CHK_K
                strRet = APP_NAME_APP_CHK_K
            Case APP_ID_APP_CHK_P
                strRet = APP_NAME_APP_CHK_P
            Case APP_ID_APP_CHK_L
                strRet = APP_NAME_APP_CHK_L
            Case APP_ID_APP_CHK_PK
                strRet = APP_NAME_APP_CHK_PK
            Case APP_ID_APP_CHK_LK
                strRet = APP_NAME_APP_CHK_LK
            Case APP_ID_APP_CHK_C
                strRet = APP_NAME_APP_CHK_C
            Case APP_ID_APP_CHK_PKC
                strRet = APP_NAME_APP_CHK_PKC
            Case APP_ID_APP_CHK_LKC
                strRet = APP_NAME_APP_CHK_LKC
            Case APP_ID_APP_CHK_KC
                strRet = APP_NAME_APP_CHK_KC
            Case APP_ID_APP_CHK_PC
                strRet = APP_NAME_APP_CHK_PC
            Case APP_ID_APP_CHK_LC
                strRet = APP_NAME_APP_CHK_LC
            Case APP_ID_APP_AN_CHK_K
                strRet = APP_NAME_APP_AN_CHK_K
            Case APP_ID_APP_AN_CHK_P
                strRet = APP_NAME_APP_AN_CHK_P
            Case APP_ID_APP_AN_CHK_L
                strRet = APP_NAME_APP_AN_CHK_L
            Case APP_ID_APP_AN_CHK_PK
                strRet = APP_NAME_APP_AN_CHK_PK
            Case APP_ID_APP_AN_CHK_LK
                strRet = APP_NAME_APP_AN_CHK_LK
            Case APP_ID_APP_AN_CHK_C
                strRet = APP_NAME_APP_AN_CHK_C
            Case APP_ID_APP_AN_CHK_KC
                strRet = APP_NAME_APP_AN_CHK_KC
            Case APP_ID_APP_AN_CHK_PC
                strRet = APP_NAME_APP_AN_CHK_PC
            Case APP_ID_APP_AN_CHK_LC
                strRet = APP_NAME_APP_AN_CHK_LC
            Case APP_ID_APP_AN_CHK_PKC
                strRet = APP_NAME_APP_AN_CHK_PKC
            Case APP_ID_APP_AN_CHK_LKC
                strRet = APP_NAME_APP_AN_CHK_LKC
            Case APP_ID_CHK_PG
                strRet = APP_NAME_CHK_PG
            Case APP_ID_CHK_LG
                strRet = APP_NAME_CHK_LG
            Case APP_ID_CHK_PGC
                strRet = APP_NAME_CHK_PGC
            Case APP_ID_CHK_LGC
                strRet = APP_NAME_CHK_LGC
            Case APP_ID_APP_CHK_PG
                strRet = APP_NAME_APP_CHK_PG
            Case APP_ID_APP_CHK_LG
                strRet = APP_NAME_APP_CHK_LG
            Case APP_ID_APP_CHK_PGC
                strRet = APP_NAME_APP_CHK_PGC
            Case APP_ID_APP_CHK_LGC
                strRet = APP_NAME_APP_CHK_LGC
            Case APP_ID_APP_AN_CHK_PG
                strRet = APP_NAME_APP_AN_CHK_PG
            Case APP_ID_APP_AN_CHK_LG
                strRet = APP_NAME_APP_AN_CHK_LG
            Case APP_ID_APP_AN_CHK_PGC
                strRet = APP_NAME_APP_AN_CHK_PGC
            Case APP_ID_APP_AN_CHK_LGC
                strRet = APP_NAME_APP_AN_CHK_LGC
            Case APP_ID_APP_AN_CHK_PGKC
                strRet = APP_NAME_APP_AN_CHK_PGKC
            Case APP_ID_APP_AN_CHK_LGKC
                strRet = APP_NAME_APP_AN_CHK_LGKC
            Case APP_ID_CHK_G
                strRet = APP_NAME_CHK_G
            Case APP_ID_CHK_PGK
                strRet = APP_NAME_CHK_PGK
            Case APP_ID_CHK_LGK
                strRet = APP_NAME_CHK_LGK
            Case APP_ID_APP_AN_CHK_PGK
                strRet = APP_NAME_APP_AN_CHK_PGK
            Case APP_ID_APP_AN_CHK_LGK
                strRet = APP_NAME_APP_AN_CHK_LGK
            Case APP_ID_ACE_CHK_PG
                strRet = APP_NAME_ACE_CHK_PG
            Case APP_ID_ACE_CHK_LG
                strRet = APP_NAME_ACE_CHK_LG
            Case APP_ID_APP_EX
                strRet = APP_NAME_APP_EX
            Case APP_ID_AST
                strRet = APP_NAME_AST
            Case APP_ID_AST_X
                strRet = APP_NAME_AST_X
            Case APP_ID_AST_Y
                strRet = APP_NAME_AST_Y
            Case APP_ID_AST_Z
                strRet = APP_NAME_AST_Z
            Case APP_ID_AST_YZ
                strRet = APP_NAME_AST_YZ
            Case APP_ID_AST_XYZ
                strRet = APP_NAME_AST_XYZ
            Case APP_ID_SPW_Z
                strRet = APP_NAME_SPW_Z
        End Select

        ' Callers that display this value need to allow for the empty result of an unlisted key.
        Return strRet
    End Function

    '*******************************************************************************
    '
    ' 機能:Ghostscriptの実行ファイル(gswin32c.exe)のパス
    '
    ' 戻値: パス文字列
    '
    '*******************************************************************************
    Public Shared ReadOnly Property GSExePath() As String
        Get
            ' Because "" also means not found, an empty result from GetGsPath leaves the field
            ' empty and the lookup runs again on the next read. Once the field is non-empty it is
            ' kept for the life of the process and never refreshed.
            If m_strGSExePath = "" Then
                m_strGSExePath = GetGsPath()
            End If
            Return m_strGSExePath
        End Get
    End Property

    '*******************************************************************************
    '
    ' 機能:Ghostscriptは利用可なら真
    '
    ' 戻値: TrueならGhostscriptは利用可
    '
    '*******************************************************************************
    Public Shared Function IsAvailableGS() As Boolean
        ' Only the cached string is tested, not the file on disk; the first call may trigger the
        ' path lookup through GSExePath.
        Return GSExePath <> ""
    End Function


    '*******************************************************************************
    '
    ' 機能:認証情報を取得する
    '
    ' 引数:[I]typ :       要求タイプ
    '      [I]frmOwner :  呼び出し元フォーム
    '
    ' 戻値: 認証情報
    '
    '*******************************************************************************
    Public Shared Function AuthProduct(typ As DRALARAAddin_BL.ParaInfo.REQ_TYPE, _
                                       Optional frmOwner As System.Windows.Forms.Form = Nothing) As DRALARAAddin_BL.UserInfo
        ' Stays Nothing only until the success branch, and every failure branch throws, so a
        ' normal return carries the UserInfo built from the result file.
        Dim stuRet As DRALARAAddin_BL.UserInfo = Nothing

        ' 呼び出し元アセンブリ情報
        Dim asmInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = My.Application.Info

        ' パラインスタンス作成
        Dim objPara As New DRALARAAddin_BL.ParaInfo
        objPara.ReqType = typ
        objPara.Language = DRALARAAddin_BL.ParaInfo.LANG_TYPE.JP
        ' Series comes from the AssemblyName reported by My.Application.Info, not from the
        ' SERIES_NAME_* constants.
        objPara.Series = asmInfo.AssemblyName
        If frmOwner IsNot Nothing Then
            ' Reading Handle creates the form's window handle if it doesn't exist yet; without a
            ' form OwnerHandle keeps its default.
            objPara.OwnerHandle = frmOwner.Handle
        End If

        ' 結果情報用一時ファイル作成
        Using resultFile = New clsUtil.TempFile("", False)
            ' The result path is stored in objPara before SaveXml runs, so the child finds where
            ' to write its output through the parameter file. The outer Using keeps that file
            ' until UserInfo has read it.
            Dim resultPath As String = resultFile.FileName
            objPara.ResultPath = resultPath

            ' パラメータ情報用一時ファイル作成
            Using paraFile = New clsUtil.TempFile("", False)
                ' Nested inside the result file's Using so both files exist while the child runs;
                ' they are disposed in reverse order after it exits.
                Dim paraPath As String = paraFile.FileName

                ' パラメータXML生成
                objPara.SaveXml(paraPath)

                ' SeldaRa.exe実行
                Dim addinPath As String = System.IO.Path.Combine(clsUtil.GetBasePath(), ADDIN_MNG_EXE)
                Dim proInfo As New ProcessStartInfo(addinPath)
                ' The path is wrapped in quotes so a temp path containing spaces reaches the child
                ' as a single argument.
                proInfo.Arguments = """" & paraPath & """"
                Dim style As ProcessWindowStyle = ProcessWindowStyle.Hidden
                If typ = DRALARAAddin_BL.ParaInfo.REQ_TYPE.Regist Then
                    style = ProcessWindowStyle.Normal
                End If
                style = ProcessWindowStyle.Normal
                proInfo.WindowStyle = style

                Dim proAddin As Process = System.Diagnostics.Process.Start(proInfo)
                ' Blocks the calling thread, with no timeout, until the child closes. ExitCode may
                ' only be read after the process has exited, so this wait must come first.
                proAddin.WaitForExit()
                Dim nExitCode As Integer = proAddin.ExitCode
                ' Exit code 0 is the only success signal, and the result file is parsed only in
                ' that case.
                If nExitCode = 0 Then
                    ' 正常終了
                    stuRet = New DRALARAAddin_BL.UserInfo(resultPath)
                Else
                    ' 失敗
                    Dim strMsg As String = ""
                    ' The wording depends on whether the executable exists on disk at this point,
                    ' and the exit code is always appended. For example, exit code 2 with the file
                    ' present gives the failure wording followed by "コード:2".
                    If System.IO.File.Exists(addinPath) Then
                        strMsg = """" & addinPath & """の実行に失敗しました。"
                    Else
                        strMsg = """" & addinPath & """が見つかりません。"
                    End If
                    ' The exception leaves through both Using blocks, which still dispose their
                    ' temporary files on the way out.
                    Throw New ApplicationException(strMsg + "コード:" + nExitCode.ToString)

                End If
            End Using
        End Using
        Return stuRet
    End Function

End Class

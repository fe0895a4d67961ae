' Holds the shared constants the class draws on: product id codes with their display names and
' help pages, file extensions, file dialog filter strings in the description|pattern layout of
' FileDialog.Filter, HTML fragments with replaceable markers, regular-expression patterns for
' Japanese and alphanumeric text, and layout numbers. Nearly every member is a Const, so values
' are fixed at compile time, and several are composed from others with "&", such as the image tags
' built around KEY_SOURCE and the English-word pattern built around WIDE_SPACE. The Imports line
' supplies DllImport and CharSet for the urlmon.dll declaration near the end. FindWindow is
' declared there too, with Declare Auto.
Imports System.Runtime.InteropServices

Partial Public Class clsPatStory_Common_BL

#Region "public const variables"
    ''' <summary>
    ''' "PS" is two characters while every other id here is three. It is also a leading substring of
    ''' PS1 to PS5 and of every other PS-prefixed id, so a StartsWith or Like test against it
    ''' matches those too; only an equality test tells it apart.
    ''' </summary>
    Public Const APP_ID_APP_CHK As String = "PS"
    ''' <summary>
    ''' PS1 to PS5 line up by suffix with the SERIES_NAME_* constants further down (APP, CHK, RES,
    ''' MNG, ANA), and APP_ID_APP_CHK pairs with SERIES_NAME_APP_CHK.
    ''' </summary>
    Public Const APP_ID_APP As String = "PS1"
    Public Const APP_ID_CHK As String = "PS2"
    Public Const APP_ID_RES As String = "PS3"
    Public Const APP_ID_MNG As String = "PS4"
    Public Const APP_ID_ANA As String = "PS5"
    ''' <summary>
    ''' Every id value in this block is distinct, but the letters of a value do not always follow
    ''' the member name. APP_ID_L_A is "PSA", yet APP_ID_L_CG is "PSX" and APP_ID_P_R is "PZR", so
    ''' an id cannot be built from a name suffix and must be referenced through its constant.
    ''' </summary>
    Public Const APP_ID_L_A As String = "PSA"       'ライトA
    Public Const APP_ID_L_B As String = "PSB"       'ライトB
    Public Const APP_ID_L_R As String = "PSR"       'ライトR
    Public Const APP_ID_L_C As String = "PSC"       'ライトC
    Public Const APP_ID_L_G As String = "PSG"       'ライトG
    Public Const APP_ID_L_S As String = "PSS"       'ライトS
    Public Const APP_ID_L_T As String = "PST"       'ライトT
    Public Const APP_ID_L_K As String = "PSK"       'ライトK
    Public Const APP_ID_L_AR As String = "PAR"      'ライトAR
    Public Const APP_ID_L_AW As String = "PAW"      'ライトAW
    Public Const APP_ID_L_BR As String = "PBR"      'ライトBR
    ''' <summary>
    ''' CG, CS and GS map to PSX, PSV and PSW. PSV differs from APP_ID_L_V ("PVS") only in letter
    ''' order, so swapping two characters yields another valid id rather than an unknown one.
    ''' </summary>
    Public Const APP_ID_L_CG As String = "PSX"      'ライトCG
    Public Const APP_ID_L_CS As String = "PSV"      'ライトCS
    Public Const APP_ID_L_GS As String = "PSW"      'ライトGS
    Public Const APP_ID_L_CK As String = "PCK"      'ライトCK
    Public Const APP_ID_L_CKS As String = "PKZ"     'ライトCKS
    Public Const APP_ID_L_CT As String = "PCT"      'ライトCT
    Public Const APP_ID_L_CGS As String = "PSY"     'ライトCGS
    Public Const APP_ID_L_CRS As String = "PYV"     'ライトCRS
    Public Const APP_ID_L_CST As String = "PCZ"     'ライトCST
    Public Const APP_ID_L_ST As String = "PSZ"      'ライトST
    Public Const APP_ID_P_R As String = "PZR"       'プラスR
    Public Const APP_ID_P_W As String = "PVW"       'プラスW
    ''' <summary>
    ''' The checker entry has its own id (PWR), distinct from APP_ID_P_R (PZR), although both share
    ''' one display name below. The same holds for APP_ID_CHK_P_W (PZY) against APP_ID_P_W (PVW).
    ''' </summary>
    Public Const APP_ID_CHK_P_R As String = "PWR"   'プラスR(チェッカー)
    Public Const APP_ID_P_K As String = "PZK"       'プラスK
    Public Const APP_ID_P_S As String = "PZS"       'プラスS
    Public Const APP_ID_P_T As String = "PZT"       'プラスT
    Public Const APP_ID_P_ST As String = "PZZ"      'プラスST
    Public Const APP_ID_P_AS As String = "PZW"      'プラスAS
    Public Const APP_ID_P_KS As String = "PKS"      'プラスKS
    Public Const APP_ID_P_KST As String = "PKW"     'プラスKST
    Public Const APP_ID_P_RS As String = "PRS"      'プラスRS
    Public Const APP_ID_CHK_P_W As String = "PZY"   'プラスW(チェッカー)
    Public Const APP_ID_P_SW As String = "PYS"      'プラスSW
    Public Const APP_ID_S_C As String = "PPC"       'スーパーC
    ''' <summary>
    ''' The account ids from here to APP_ID_ACKRSTW use codes of their own that differ from the ids
    ''' of the plus products they are named after. For example, APP_ID_ACS is "PXS" while APP_ID_P_S
    ''' is "PZS".
    ''' </summary>
    Public Const APP_ID_ACS As String = "PXS"       'プラスS用アカウント
    Public Const APP_ID_ACT As String = "PXT"       'プラスT用アカウント
    Public Const APP_ID_ACST As String = "PXZ"      'プラスST用アカウント
    Public Const APP_ID_ACR As String = "PXR"       'プラスR用アカウント
    Public Const APP_ID_ACRS As String = "PXY"      'プラスRS用アカウント
    Public Const APP_ID_ACRT As String = "PXX"      'プラスRT用アカウント
    Public Const APP_ID_ACSW As String = "PWS"      'プラスSW用アカウント
    Public Const APP_ID_ACKRS As String = "PKY"     'プラスKRS用アカウント
    Public Const APP_ID_ACRST As String = "PXW"     'プラスRST用アカウント
    Public Const APP_ID_ACKRST As String = "PAY"    'プラスKRST用アカウント
    Public Const APP_ID_ACKST As String = "PAV"     'プラスKST用アカウント
    Public Const APP_ID_ACKRSTW As String = "PAZ"   'プラスKRSTW用アカウント
    Public Const APP_ID_L_P As String = "PSP"       'ライトP
    Public Const APP_ID_P_U As String = "PZU"       'プラスU
    Public Const APP_ID_L_U As String = "PSU"       'ライトU
    Public Const APP_ID_L_M As String = "PSM"       'ライトM
    Public Const APP_ID_L_V As String = "PVS"       'ライトV
    Public Const APP_ID_L_MU As String = "PMU"      'ライトMU
    Public Const APP_ID_L_UV As String = "PUV"      'ライトUV
    ''' <summary>
    ''' The id PUW carries no trace of the trailing "I" in the member name, while APP_NAME_L_UVI
    ''' keeps a full-width lowercase ｉ.
    ''' </summary>
    Public Const APP_ID_L_UVI As String = "PUW"     'ライトUVi
    Public Const APP_ID_L_EUV As String = "PVE"     'ライトEUV
    Public Const APP_ID_L_EUVI As String = "PWE"    'ライトEUVi
    Public Const APP_ID_L_MUV As String = "PMW"     'ライトMUV
    Public Const APP_ID_P_M As String = "PZM"       'プラスM
    Public Const APP_ID_P_V As String = "PZV"       'プラスV
    Public Const APP_ID_P_MV As String = "PVM"      'プラスMV
    ''' <summary>
    ''' Unlike the product names below, series names contain no full-width Latin letters.
    ''' </summary>
    Public Const SERIES_NAME_APP_CHK As String = "アプリケーション＆チェッカー版"
    Public Const SERIES_NAME_APP As String = "アプリケーション版"
    Public Const SERIES_NAME_CHK As String = "チェッカー版"
    Public Const SERIES_NAME_RES As String = "レスポンス版"
    Public Const SERIES_NAME_MNG As String = "マネージメント版"
    Public Const SERIES_NAME_ANA As String = "アナライザー版"

    ''' <summary>
    ''' Product display names use full-width letters (Ａ, not A), so an ordinal comparison with an
    ''' ASCII string such as "ライトA" fails. The ids above use ASCII.
    ''' </summary>
    Public Const APP_NAME_L_A As String = "ライトＡ"
    Public Const APP_NAME_L_B As String = "ライトＢ"
    Public Const APP_NAME_L_R As String = "ライトＲ"
    Public Const APP_NAME_L_C As String = "ライトＣ"
    Public Const APP_NAME_L_G As String = "ライトＧ"
    Public Const APP_NAME_L_S As String = "ライトＳ"
    Public Const APP_NAME_L_T As String = "ライトＴ"
    Public Const APP_NAME_L_K As String = "ライトＫ"
    Public Const APP_NAME_L_AR As String = "ライトＡＲ"
    Public Const APP_NAME_L_AW As String = "ライトＡＷ"
    Public Const APP_NAME_L_BR As String = "ライトＢＲ"
    Public Const APP_NAME_L_CG As String = "ライトＣＧ"
    Public Const APP_NAME_L_CS As String = "ライトＣＳ"
    Public Const APP_NAME_L_GS As String = "ライトＧＳ"
    Public Const APP_NAME_L_CK As String = "ライトＣＫ"
    Public Const APP_NAME_L_CKS As String = "ライトＣＫＳ"
    Public Const APP_NAME_L_CT As String = "ライトＣＴ"
    Public Const APP_NAME_L_CGS As String = "ライトＣＧＳ"
    Public Const APP_NAME_L_CRS As String = "ライトＣＲＳ"
    Public Const APP_NAME_L_CST As String = "ライトＣＳＴ"
    Public Const APP_NAME_L_ST As String = "ライトＳＴ"
    ''' <summary>
    ''' Display names are not unique: APP_NAME_P_R, APP_NAME_CHK_P_R and APP_NAME_ACR are all
    ''' "プラスＲ", so a name cannot be mapped back to a single id.
    ''' </summary>
    Public Const APP_NAME_P_R As String = "プラスＲ"
    Public Const APP_NAME_P_W As String = "プラスＷ"
    Public Const APP_NAME_CHK_P_R As String = "プラスＲ"
    Public Const APP_NAME_P_K As String = "プラスＫ"
    Public Const APP_NAME_P_S As String = "プラスＳ"
    Public Const APP_NAME_P_T As String = "プラスＴ"
    Public Const APP_NAME_P_ST As String = "プラスＳＴ"
    Public Const APP_NAME_P_AS As String = "プラスＡＳ"
    Public Const APP_NAME_P_KS As String = "プラスＫＳ"
    Public Const APP_NAME_P_KST As String = "プラスＫＳＴ"
    Public Const APP_NAME_P_RS As String = "プラスＲＳ"
    Public Const APP_NAME_CHK_P_W As String = "プラスＷ"
    Public Const APP_NAME_P_SW As String = "プラスＳＷ"
    ''' <summary>
    ''' Where a plus product of the same letters exists, the account name repeats its name:
    ''' APP_NAME_ACS equals APP_NAME_P_S and APP_NAME_ACKST equals APP_NAME_P_KST. Only the id
    ''' separates the account entry.
    ''' </summary>
    Public Const APP_NAME_ACS As String = "プラスＳ"
    Public Const APP_NAME_ACT As String = "プラスＴ"
    Public Const APP_NAME_ACST As String = "プラスＳＴ"
    Public Const APP_NAME_ACR As String = "プラスＲ"
    Public Const APP_NAME_ACRS As String = "プラスＲＳ"
    Public Const APP_NAME_ACRT As String = "プラスＲＴ"
    Public Const APP_NAME_ACSW As String = "プラスＳＷ"
    Public Const APP_NAME_ACKRS As String = "プラスＫＲＳ"
    Public Const APP_NAME_ACRST As String = "プラスＲＳＴ"
    Public Const APP_NAME_ACKST As String = "プラスＫＳＴ"
    Public Const APP_NAME_ACKRST As String = "プラスＫＲＳＴ"
    Public Const APP_NAME_ACKRSTW As String = "プラスＫＲＳＴＷ"
    Public Const APP_NAME_S_C As String = "スーパーＣ"
    Public Const APP_NAME_L_P As String = "ライトＰ"
    Public Const APP_NAME_P_U As String = "プラスＵ"
    Public Const APP_NAME_L_U As String = "ライトＵ"
    Public Const APP_NAME_L_M As String = "ライトＭ"
    Public Const APP_NAME_L_V As String = "ライトＶ"
    Public Const APP_NAME_L_MU As String = "ライトＭＵ"
    Public Const APP_NAME_L_UV As String = "ライトＵＶ"
    Public Const APP_NAME_L_UVI As String = "ライトＵＶｉ"
    Public Const APP_NAME_L_EUV As String = "ライトＥＵＶ"
    Public Const APP_NAME_L_EUVI As String = "ライトＥＵＶｉ"
    Public Const APP_NAME_L_MUV As String = "ライトＭＵＶ"
    Public Const APP_NAME_P_M As String = "プラスＭ"
    Public Const APP_NAME_P_V As String = "プラスＶ"
    Public Const APP_NAME_P_MV As String = "プラスＭＶ"
    ''' <summary>
    ''' The value carries its own full-width opening and closing parentheses, so it reads as a
    ''' bracketed suffix when placed after a name.
    ''' </summary>
    Public Const APP_CORPORATE As String = "（コーポレート）"

    '情報提供者向けアプリのヘルプURL
    Public Const WEB_HELP_URL_APP As String = "http://www.vendor-help.example/patstory/app_help.html"
    ''' <summary>
    ''' Only some ids have a help page constant. The per-product pages in this group share a
    ''' page-name stem with their series page: L_A, L_B and L_R sit beside the APP page, and L_C,
    ''' L_G, L_S, L_T and S_C sit beside the CHK page.
    ''' </summary>
    Public Const WEB_HELP_URL_L_A As String = "http://www.vendor-help.example/patstory/app_help_a.html"
    Public Const WEB_HELP_URL_L_B As String = "http://www.vendor-help.example/patstory/app_help_b.html"
    Public Const WEB_HELP_URL_L_R As String = "http://www.vendor-help.example/patstory/app_help_r.html"
    Public Const WEB_HELP_URL_CHK As String = "http://www.vendor-help.example/patstory/check_help.html"
    Public Const WEB_HELP_URL_L_C As String = "http://www.vendor-help.example/patstory/check_help_c.html"
    Public Const WEB_HELP_URL_L_G As String = "http://www.vendor-help.example/patstory/check_help_g.html"
    Public Const WEB_HELP_URL_L_S As String = "http://www.vendor-help.example/patstory/check_help_s.html"
    Public Const WEB_HELP_URL_L_T As String = "http://www.vendor-help.example/patstory/check_help_t.html"
    Public Const WEB_HELP_URL_S_C As String = "http://www.vendor-help.example/patstory/check_help_super_c.html"
    'レスポンス版アプリのヘルプURL
    Public Const WEB_HELP_URL_RES As String = "http://www.vendor-help.example/patstory/res_help.html"
    ''' <summary>
    ''' The response group holds P_U and L_P alongside RES.
    ''' </summary>
    Public Const WEB_HELP_URL_P_U As String = "http://www.vendor-help.example/patstory/res_help_u.html"
    Public Const WEB_HELP_URL_L_P As String = "http://www.vendor-help.example/patstory/res_help_p.html"
    'アナライザー版アプリのヘルプURL
    Public Const WEB_HELP_URL_ANA As String = "http://www.vendor-help.example/patstory/ana_help.html"
    ''' <summary>
    ''' The analyzer group covers L_U, L_MU, L_UV and the plus M, V and MV products. L_M, L_V,
    ''' L_UVI, L_EUV and L_MUV have no help URL constant of their own.
    ''' </summary>
    Public Const WEB_HELP_URL_L_U As String = "http://www.vendor-help.example/patstory/ana_help_u.html"
    Public Const WEB_HELP_URL_L_MU As String = "http://www.vendor-help.example/patstory/ana_help_mu.html"
    Public Const WEB_HELP_URL_L_UV As String = "http://www.vendor-help.example/patstory/ana_help_uv.html"
    Public Const WEB_HELP_URL_P_M As String = "http://www.vendor-help.example/patstory/ana_help_plus_m.html"
    Public Const WEB_HELP_URL_P_V As String = "http://www.vendor-help.example/patstory/ana_help_plus_v.html"
    Public Const WEB_HELP_URL_P_MV As String = "http://www.vendor-help.example/patstory/ana_help_plus_mv.html"

    ''' <summary>
    ''' Document extensions here have no leading dot, while the IMAGE_FILE_EXT_* values below
    ''' include one. Path.GetExtension returns the dot, so a comparison must add or strip it
    ''' depending on which group is used.
    ''' </summary>
    Public Const PAT_STORY_ANALYZE_FILE_EXT As String = "psa"      '特許ストーリーアナライズファイル拡張子
    Public Const PAT_STORY_RESPONSE_FILE_EXT As String = "psr"     '特許ストーリーレスポンスファイル拡張子
    Public Const PAT_STORY_DATA_FILE_EXT As String = "psf"         '特許ストーリーデータファイル拡張子
    Public Const TEXT_FILE_EXT As String = "txt"           'テキストファイル拡張子
    ''' <summary>
    ''' Word formats are split into three constants because the filter strings below offer them in
    ''' three tiers: none, .doc only, or .doc, .docx and .docm together.
    ''' </summary>
    Public Const DOC_FILE_EXT As String = "doc"            'wordファイル拡張子
    Public Const DOCX_FILE_EXT As String = "docx"          'word2007/2010ファイル拡張子
    Public Const DOCM_FILE_EXT As String = "docm"          'word2007/2010マクロ有ファイル拡張子
    Public Const PDF_FILE_EXT As String = "pdf"            'PDFファイル拡張子
    Public Const RTF_FILE_EXT As String = "rtf"            'リッチテキストフォーマット拡張子
    Public Const HTM_FILE_EXT As String = "htm"            'HTMLファイル拡張子(.htm)
    Public Const HTML_FILE_EXT As String = "html"          'HTMLファイル拡張子(.html)
    Public Const XML_FILE_EXT As String = "xml"            'XMLファイル拡張子
    Public Const CSV_FILE_EXT As String = "csv"            'CSVファイル拡張子
    ''' <summary>
    ''' This matches FILE_DIALOG_FILTER_IMPORT, which offers only *.xls.
    ''' </summary>
    Public Const IMPORT_FILE_EXT As String = "xls"         '取込ファイル拡張子

    ''' <summary>
    ''' These carry the dot, so they can be compared directly with Path.GetExtension output. All
    ''' values are lowercase, and a plain String equality is ordinal, so ".PNG" does not equal
    ''' IMAGE_FILE_EXT_PNG unless the case is lowered first.
    ''' </summary>
    Public Const IMAGE_FILE_EXT_BMP As String = ".bmp"       'bmpファイル拡張子
    Public Const IMAGE_FILE_EXT_GIF As String = ".gif"       'gifファイル拡張子
    Public Const IMAGE_FILE_EXT_JPG As String = ".jpg"       'jpgファイル拡張子
    Public Const IMAGE_FILE_EXT_JPEG As String = ".jpeg"     'jpegファイル拡張子
    Public Const IMAGE_FILE_EXT_PNG As String = ".png"       'pngファイル拡張子
    Public Const IMAGE_FILE_EXT_TIF As String = ".tif"       'tifファイル拡張子
    Public Const IMAGE_FILE_EXT_TIFF As String = ".tiff"     'tiffファイル拡張子
    ''' <summary>
    ''' WMF appears in the open-image filters, but the save filters offer only GIF, PNG, JPEG and
    ''' BMP.
    ''' </summary>
    Public Const IMAGE_FILE_EXT_WMF As String = ".wmf"       'wmfファイル拡張子
    Public Const IMAGE_FILE_EXT_EMF As String = ".emf"       'emfファイル拡張子

    Public Const DRALARA_OCR_TESSDATA_FOLDER As String = "tessdata"     'OCR日本語辞書格納フォルダ名

    'ファイルフィルター
    Public Const FILE_DIALOG_FILTER_OPEN_IMAGE_ALLOW_PDF As String = "利用可能なファイル(*.bmp,*.gif,*.jpg,*.jpeg,*.png,*.tif,*.tiff,*.wmf,*.pdf)" & "|" _
                                                                   & "*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.wmf;*.pdf" & "|" _
                                                                   & "イメージファイル(*.bmp,*.gif,*.jpg,*.jpeg,*.png,*.tif,*.tiff,*.wmf)" & "|" _
                                                                   & "*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.wmf" & "|" _
                                                                   & "pdfファイル(*.pdf)" & "|" _
                                                                   & "*.pdf"
    ''' <summary>
    ''' Each filter alternates display text and pattern, separated by "|". Several patterns in one
    ''' pattern slot are joined by ";", and commas appear only in display text. This constant
    ''' therefore holds one pair, and FilterIndex 1 selects it.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_OPEN_IMAGE As String = "イメージファイル(*.bmp,*.gif,*.jpg,*.jpeg,*.png,*.tif,*.tiff,*.wmf)" & "|" _
                                                          & "*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.wmf"
    ''' <summary>
    ''' There are four pairs in the order GIF, PNG, JPEG, BMP, so FilterIndex 1 means GIF here. The
    ''' JPEG slot accepts both *.jpg and *.jpeg.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_SAVE_IMAGE As String = "GIFファイル(*.gif)" & "|" _
                                                          & "*.gif" & "|" _
                                                          & "PNGファイル(*.png)" & "|" _
                                                          & "*.png" & "|" _
                                                          & "JPEGファイル(*.jpg)" & "|" _
                                                          & "*.jpg;*.jpeg" & "|" _
                                                          & "ビットマップファイル(*.bmp)" & "|" _
                                                          & "*.bmp"
    ''' <summary>
    ''' These are the same four formats as FILE_DIALOG_FILTER_SAVE_IMAGE, but with PNG first and GIF
    ''' last. FilterIndex 1 gives PNG here and GIF there, so an index taken from one dialog does not
    ''' carry over to the other.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_SAVE_HILIGHT_IMAGE As String = "PNGファイル(*.png)" & "|" _
                                                                   & "*.png" & "|" _
                                                                   & "JPEGファイル(*.jpg)" & "|" _
                                                                   & "*.jpg;*.jpeg" & "|" _
                                                                   & "ビットマップファイル(*.bmp)" & "|" _
                                                                   & "*.bmp" & "|" _
                                                                   & "GIFファイル(*.gif)" & "|" _
                                                                   & "*.gif"
    ''' <summary>
    ''' The single-pair filters from here to FILE_DIALOG_FILTER_ALL each offer FilterIndex 1 as
    ''' their only choice. Their patterns agree with the extension constants above.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_SAVE_CSV As String = "CSV形式(*.csv)" & "|" _
                                                          & "*.csv"
    Public Const FILE_DIALOG_FILTER_PAT_STORY_DATA As String = "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                             & "*.psf"
    Public Const FILE_DIALOG_FILTER_RESPONSE_DATA As String = "特許ストーリーレスポンスファイル(*.psr)" & "|" _
                                                                  & "*.psr"
    Public Const FILE_DIALOG_FILTER_ANALYZE_DATA As String = "特許ストーリーアナライズファイル(*.psa)" & "|" _
                                                     & "*.psa"
    Public Const FILE_DIALOG_FILTER_REPORT As String = "Word 97-2003ファイル(*.doc)" & "|" _
                                                     & "*.doc"
    Public Const FILE_DIALOG_FILTER_PDF As String = "pdfファイル(*.pdf)" & "|" _
                                                 & "*.pdf"
    Public Const FILE_DIALOG_FILTER_HTML As String = "HTMLファイル(*.html,*.htm)" & "|" _
                                                   & "*.html;*.htm"
    Public Const FILE_DIALOG_FILTER_IMPORT As String = "Excel 97-2003ファイル(*.xls)" & "|" _
                                                     & "*.xls"
    ''' <summary>
    ''' Several private filters below end with this same pair written inline rather than by
    ''' reference, so a change to its text has to be repeated there to stay consistent.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_ALL As String = "すべてのファイル(*.*)" & "|" _
                                                     & "*.*"

    '単純取込時フィルター
    Private Const FILE_DIALOG_FILTER_PAT_STORY_DATA_ALLOW_TEXT As String = "利用可能な文書ファイル(*.psf,*.htm,*.html,*.xml,*.pdf,*.txt)" & "|" _
                                                                  & "*.psf;*.htm;*.html;*.xml;*.pdf;*.txt" & "|" _
                                                                  & "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                                  & "*.psf" & "|" _
                                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                  & "*.htm;*.html" & "|" _
                                                                  & "XMLファイル(*.xml)" & "|" _
                                                                  & "*.xml" & "|" _
                                                                  & "PDFファイル(*.pdf)" & "|" _
                                                                  & "*.pdf" & "|" _
                                                                  & "テキストファイル(*.txt)" & "|" _
                                                                  & "*.txt" & "|" _
                                                                  & "すべてのファイル(*.*)" & "|" _
                                                                  & "*.*"
    ''' <summary>
    ''' Private filters are readable only from inside this class. The ALLOW_TEXT base variant just
    ''' above has seven pairs: all supported, psf, HTML, XML, PDF, text, all files. This .doc
    ''' variant inserts Word 97-2003 after psf, for eight pairs, so FilterIndex 8 is "all files"
    ''' here but 7 in the base one.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_PAT_STORY_DATA_ALLOW_TEXT_DOC As String = "利用可能な文書ファイル(*.psf,*.doc,*.htm,*.html,*.xml,*.pdf,*.txt)" & "|" _
                                                                  & "*.psf;*.doc;*.htm;*.html;*.xml;*.pdf;*.txt" & "|" _
                                                                  & "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                                  & "*.psf" & "|" _
                                                                  & "Word 97-2003形式(*.doc)" & "|" _
                                                                  & "*.doc" & "|" _
                                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                  & "*.htm;*.html" & "|" _
                                                                  & "XMLファイル(*.xml)" & "|" _
                                                                  & "*.xml" & "|" _
                                                                  & "PDFファイル(*.pdf)" & "|" _
                                                                  & "*.pdf" & "|" _
                                                                  & "テキストファイル(*.txt)" & "|" _
                                                                  & "*.txt" & "|" _
                                                                  & "すべてのファイル(*.*)" & "|" _
                                                                  & "*.*"
    ''' <summary>
    ''' This variant keeps eight pairs and widens only the Word slot to *.doc;*.docx;*.docm. Indexes
    ''' therefore match the .doc variant: 1 all supported, 2 psf, 3 Word, 8 all files.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_PAT_STORY_DATA_ALLOW_TEXT_DOCX As String = "利用可能な文書ファイル(*.psf,*.doc,*.docx,*.docm,*.htm,*.html,*.xml,*.pdf,*.txt)" & "|" _
                                                                  & "*.psf;*.doc;*.docx;*.docm;*.htm;*.html;*.xml;*.pdf;*.txt" & "|" _
                                                                  & "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                                  & "*.psf" & "|" _
                                                                  & "Wordファイル(*.doc,*.docx,*.docm)" & "|" _
                                                                  & "*.doc;*.docx;*.docm" & "|" _
                                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                  & "*.htm;*.html" & "|" _
                                                                  & "XMLファイル(*.xml)" & "|" _
                                                                  & "*.xml" & "|" _
                                                                  & "PDFファイル(*.pdf)" & "|" _
                                                                  & "*.pdf" & "|" _
                                                                  & "テキストファイル(*.txt)" & "|" _
                                                                  & "*.txt" & "|" _
                                                                  & "すべてのファイル(*.*)" & "|" _
                                                                  & "*.*"

    '参考データ以外取込時フィルター(画像あり)
    Private Const FILE_DIALOG_FILTER_PAT_STORY_DATA_WITH_IMAGE As String = "利用可能な文書ファイル(*.psf,*.htm,*.html,*.xml,*.pdf)" & "|" _
                                                                        & "*.psf;*.htm;*.html;*.xml;*.pdf" & "|" _
                                                                        & "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                                        & "*.psf" & "|" _
                                                                        & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                        & "*.htm;*.html" & "|" _
                                                                        & "XMLファイル(*.xml)" & "|" _
                                                                        & "*.xml" & "|" _
                                                                        & "PDFファイル(*.pdf)" & "|" _
                                                                        & "*.pdf"
    ''' <summary>
    ''' The WITH_IMAGE family has no text pair and no all-files pair, so only the listed formats
    ''' appear in the type list. The base variant has five pairs and this .doc variant six, with
    ''' Word at index 3.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_PAT_STORY_DATA_WITH_IMAGE_DOC As String = "利用可能な文書ファイル(*.psf,*.doc,*.htm,*.html,*.xml,*.pdf)" & "|" _
                                                                        & "*.psf;*.doc;*.htm;*.html;*.xml;*.pdf" & "|" _
                                                                        & "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                                        & "*.psf" & "|" _
                                                                        & "Word 97-2003形式(*.doc)" & "|" _
                                                                        & "*.doc" & "|" _
                                                                        & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                        & "*.htm;*.html" & "|" _
                                                                        & "XMLファイル(*.xml)" & "|" _
                                                                        & "*.xml" & "|" _
                                                                        & "PDFファイル(*.pdf)" & "|" _
                                                                        & "*.pdf"
    ''' <summary>
    ''' This has the same six-pair shape as the .doc variant, with the Word slot widened to three
    ''' extensions, so a FilterIndex chosen for one fits the other.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_PAT_STORY_DATA_WITH_IMAGE_DOCX As String = "利用可能な文書ファイル(*.psf,*.doc,*.docx,*.docm,*.htm,*.html,*.xml,*.pdf)" & "|" _
                                                                        & "*.psf;*.doc;*.docx;*.docm;*.htm;*.html;*.xml;*.pdf" & "|" _
                                                                        & "特許ストーリー文書ファイル(*.psf)" & "|" _
                                                                        & "*.psf" & "|" _
                                                                        & "Wordファイル(*.doc,*.docx,*.docm)" & "|" _
                                                                        & "*.doc;*.docx;*.docm" & "|" _
                                                                        & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                        & "*.htm;*.html" & "|" _
                                                                        & "XMLファイル(*.xml)" & "|" _
                                                                        & "*.xml" & "|" _
                                                                        & "PDFファイル(*.pdf)" & "|" _
                                                                        & "*.pdf"

    ''' <summary>
    ''' This filter has no .psf pair and no all-files pair, and puts PDF last after text, giving
    ''' five pairs in total.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_QUOTE_DATA As String = "利用可能な文書ファイル(*.htm,*.html,*.xml,*.txt,*.pdf)" & "|" _
                                                  & "*.htm;*.html;*.xml;*.txt;*.pdf" & "|" _
                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                  & "*.htm;*.html" & "|" _
                                                  & "XMLファイル(*.xml)" & "|" _
                                                  & "*.xml" & "|" _
                                                  & "テキストファイル(*.txt)" & "|" _
                                                  & "*.txt" & "|" _
                                                  & "PDFファイル(*.pdf)" & "|" _
                                                  & "*.pdf"
    ''' <summary>
    ''' This is a single pair whose pattern slot joins the three Word patterns, the same slot used
    ''' inside the DOCX filter variants.
    ''' </summary>
    Public Const FILE_DIALOG_FILTER_WORD_DOC As String = "Wordファイル(*.doc,*.docx,*.docm)" & "|" _
                                                         & "*.doc;*.docx;*.docm"
    ''' <summary>
    ''' The ANALYZE_DATA family puts *.psa first and PDF second, so indexes differ from the
    ''' PAT_STORY_DATA family even for the same format. PDF is index 3 here but index 5 in the base
    ''' document filter; all files is still 7.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_ANALYZE_DATA_ALLOW_TEXT As String = "利用可能な文書ファイル(*.psa,*.pdf,*.htm,*.html,*.xml,*.txt)" & "|" _
                                                                  & "*.psa;*.pdf;*.htm;*.html;*.xml;*.txt" & "|" _
                                                                  & "特許ストーリーアナライズファイル(*.psa)" & "|" _
                                                                  & "*.psa" & "|" _
                                                                  & "PDFファイル(*.pdf)" & "|" _
                                                                  & "*.pdf" & "|" _
                                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                  & "*.htm;*.html" & "|" _
                                                                  & "XMLファイル(*.xml)" & "|" _
                                                                  & "*.xml" & "|" _
                                                                  & "テキストファイル(*.txt)" & "|" _
                                                                  & "*.txt" & "|" _
                                                                  & "すべてのファイル(*.*)" & "|" _
                                                                  & "*.*"
    ''' <summary>
    ''' There are eight pairs: all supported, psa, PDF, Word 97-2003, HTML, XML, text, all files.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_ANALYZE_DATA_ALLOW_TEXT_DOC As String = "利用可能な文書ファイル(*.psa,*.pdf,*.doc,*.htm,*.html,*.xml,*.txt)" & "|" _
                                                                  & "*.psa;*.pdf;*.doc;*.htm;*.html;*.xml;*.txt" & "|" _
                                                                  & "特許ストーリーアナライズファイル(*.psa)" & "|" _
                                                                  & "*.psa" & "|" _
                                                                  & "PDFファイル(*.pdf)" & "|" _
                                                                  & "*.pdf" & "|" _
                                                                  & "Word 97-2003形式(*.doc)" & "|" _
                                                                  & "*.doc" & "|" _
                                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                  & "*.htm;*.html" & "|" _
                                                                  & "XMLファイル(*.xml)" & "|" _
                                                                  & "*.xml" & "|" _
                                                                  & "テキストファイル(*.txt)" & "|" _
                                                                  & "*.txt" & "|" _
                                                                  & "すべてのファイル(*.*)" & "|" _
                                                                  & "*.*"
    ''' <summary>
    ''' This has the same eight positions as the .doc variant, with the Word slot accepting .doc,
    ''' .docx and .docm.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_ANALYZE_DATA_ALLOW_TEXT_DOCX As String = "利用可能な文書ファイル(*.psa,*.pdf,*.doc,*.docx,*.docm,*.htm,*.html,*.xml,*.txt)" & "|" _
                                                                  & "*.psa;*.pdf;*.doc;*.docx;*.docm;*.htm;*.html;*.xml;*.txt" & "|" _
                                                                  & "特許ストーリーアナライズファイル(*.psa)" & "|" _
                                                                  & "*.psa" & "|" _
                                                                  & "PDFファイル(*.pdf)" & "|" _
                                                                  & "*.pdf" & "|" _
                                                                  & "Wordファイル(*.doc,*.docx,*.docm)" & "|" _
                                                                  & "*.doc;*.docx;*.docm" & "|" _
                                                                  & "HTMLファイル(*.htm,*.html)" & "|" _
                                                                  & "*.htm;*.html" & "|" _
                                                                  & "XMLファイル(*.xml)" & "|" _
                                                                  & "*.xml" & "|" _
                                                                  & "テキストファイル(*.txt)" & "|" _
                                                                  & "*.txt" & "|" _
                                                                  & "すべてのファイル(*.*)" & "|" _
                                                                  & "*.*"

    'レスポンス版(テキストファイル書き出し用)
    Private Const FILE_DIALOG_FILTER_TEXT_DATA As String = "利用可能な文書ファイル(*.htm,*.html,*.xml,*.txt)" & "|" _
                                              & "*.htm;*.html;*.xml;*.txt" & "|" _
                                              & "HTMLファイル(*.htm,*.html)" & "|" _
                                              & "*.htm;*.html" & "|" _
                                              & "XMLファイル(*.xml)" & "|" _
                                              & "*.xml" & "|" _
                                              & "テキストファイル(*.txt)" & "|" _
                                              & "*.txt" & "|" _
                                              & "すべてのファイル(*.*)" & "|" _
                                              & "*.*"
    ''' <summary>
    ''' The TEXT family has no native-format pair. The base variant has five pairs; this one has
    ''' six, with Word 97-2003 at index 2.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_TEXT_DOC_DATA As String = "利用可能な文書ファイル(*.doc,*.htm,*.html,*.xml,*.txt)" & "|" _
                                              & "*.doc;*.htm;*.html;*.xml;*.txt" & "|" _
                                              & "Word 97-2003形式(*.doc)" & "|" _
                                              & "*.doc" & "|" _
                                              & "HTMLファイル(*.htm,*.html)" & "|" _
                                              & "*.htm;*.html" & "|" _
                                              & "XMLファイル(*.xml)" & "|" _
                                              & "*.xml" & "|" _
                                              & "テキストファイル(*.txt)" & "|" _
                                              & "*.txt" & "|" _
                                              & "すべてのファイル(*.*)" & "|" _
                                              & "*.*"
    ''' <summary>
    ''' Widening the Word slot keeps the count at six, so FilterIndex 6 stays "all files" in both
    ''' Word variants.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_TEXT_DOCX_DATA As String = "利用可能な文書ファイル(*.doc,*.docx,*.docm,*.htm,*.html,*.xml,*.txt)" & "|" _
                                              & "*.doc;*.docx;*.docm;*.htm;*.html;*.xml;*.txt" & "|" _
                                              & "Wordファイル(*.doc,*.docx,*.docm)" & "|" _
                                              & "*.doc;*.docx;*.docm" & "|" _
                                              & "HTMLファイル(*.htm,*.html)" & "|" _
                                              & "*.htm;*.html" & "|" _
                                              & "XMLファイル(*.xml)" & "|" _
                                              & "*.xml" & "|" _
                                              & "テキストファイル(*.txt)" & "|" _
                                              & "*.txt" & "|" _
                                              & "すべてのファイル(*.*)" & "|" _
                                              & "*.*"

    'ファイル選択時ファイルダイアログTitle
    Public Const OPEN_FILE_DIALOG_TITLE As String = "ファイルを選択してください。"
    '保存時ファイルダイアログTitle
    Public Const SAVE_FILE_DIALOG_TITLE As String = "保存するファイル名を入力してください。"
    '文書の保存時フォルダダイアログTitle
    Public Const SAVE_DOC_FOLDER_DIALOG_TITLE As String = "文書を保存するフォルダを選択してください。"
    '画像の保存時フォルダダイアログTitle
    Public Const SAVE_IMAGE_FOLDER_DIALOG_TITLE As String = "画像ファイルを保存するフォルダを選択してください。"
    '保存時フォルダダイアログTitle
    Public Const SAVE_FOLDER_DIALOG_TITLE As String = "ファイルを保存するフォルダを選択してください。"
    'インストーラー保存時フォルダダイアログTitle
    Public Const SAVE_INSTALLER_FOLDER_DIALOG_TITLE As String = "インストーラーを保存するフォルダを選択してください。"
    '検索時フォルダダイアログTitle
    Public Const SEARCH_DOCUMENT_FOLDER_DIALOG_TITLE As String = "対象ファイルが保存されているフォルダを選択してください。"
    '検索時フォルダダイアログTitle(画像)
    Public Const SEARCH_IMAGE_FOLDER_DIALOG_TITLE As String = "画像ファイルが保存されているフォルダを選択してください。"
    '取込時ファイルダイアログTitle
    Public Const OPEN_FILE_DIALOG_TITLE_IMPORT As String = "取込を行うファイルを選択してください。"
    'ClaimWordsInfo.xml
    Public Const XML_CLAIM_WORDS_INFO As String = "ClaimWordsInfo.xml"
    'DataSet
    Public Const DATASET_CLAIM_WORDS_INFO As String = "CLAIM_WORDS_INFO"
    'DataTable
    Public Const TABLE_EXCEPT_WORDS As String = "EXCEPT_WORDS"
    ''' <summary>
    ''' When used as DataSet table names these are plain strings. A lookup through DataSet.Tables by
    ''' a name that matches no table returns Nothing, so a changed constant must still match the
    ''' table names in the data.
    ''' </summary>
    Public Const TABLE_ACCEPT_WORDS As String = "ACCEPT_WORDS"
    Public Const TABLE_ALERT_INFO As String = "ALERT_INFO"
    Public Const TABLE_UNIT As String = "UNIT"
    Public Const TABLE_CHEM_SIGN As String = "CHEM_SIGN"
    'Key
    Public Const KEY_USE As String = "USE"
    ''' <summary>
    ''' Keys are uppercase ASCII like the table names. The two LEVEL keys differ only by the letter
    ''' E or W, so a swapped constant still compiles but reads the other limit.
    ''' </summary>
    Public Const KEY_WORD As String = "WORD"
    Public Const KEY_EXCEPT_TYPE As String = "EXCEPT_TYPE"
    Public Const KEY_LEVEL_E_RATIO_LIMIT As String = "LEVEL_E_RATIO_LIMIT"
    Public Const KEY_LEVEL_W_RATIO_LIMIT As String = "LEVEL_W_RATIO_LIMIT"
    'ワイドスペース
    Public Const WIDE_SPACE As String = "　"
    '置換プレースホルダーキー
    Public Const KEY_SHOW_STAMP As String = "SHOW_STAMP"
    Public Const KEY_SHOW_FEE_INFO As String = "SHOW_FEE_INFO"
    Public Const KEY_ACCOUNT_NAME As String = "ACCOUNT_NAME"
    Public Const KEY_NEED_ACC_VALUE As String = "NEED_ACC_VALUE"
    Public Const KEY_CONF_ACCOUNT As String = "CONF_ACCOUNT"
    ''' <summary>
    ''' "SHOW_FEE" is a substring of the KEY_SHOW_FEE_INFO value, so a plain String.Replace of
    ''' SHOW_FEE done before SHOW_FEE_INFO would also alter the longer key. Replacing the longer key
    ''' first avoids that.
    ''' </summary>
    Public Const KEY_SHOW_FEE As String = "SHOW_FEE"
    'ヘルプファイル
    Public Const HELP_FILE_APP_CHK As String = "PatStory.chm"
    ''' <summary>
    ''' The first help file covers both the application and checker series, while response, viewer
    ''' and analyzer each have a file of their own.
    ''' </summary>
    Public Const HELP_FILE_RES As String = "PatStory3.chm"
    Public Const HELP_FILE_RVW As String = "ResViewer.chm"
    Public Const HELP_FILE_ANA As String = "PatStory5.chm"
    ''' <summary>
    ''' HTML_HELP_EXT includes the dot while HTM_FILE_EXT does not. Appending it to
    ''' HELP_KEY_ABOUT_UPDATE gives about_update.htm, whereas appending HTM_FILE_EXT would give
    ''' about_updatehtm.
    ''' </summary>
    Private Const HTML_HELP_EXT As String = ".htm"
    'ヘルプキー
    Public Const HELP_KEY_ABOUT_UPDATE As String = "about_update"
    ''' <summary>
    ''' Help keys are lowercase with underscores. HELP_HASH_SETUP already carries its leading "#".
    ''' </summary>
    Public Const HELP_KEY_SET_TERM_DB_INFO As String = "set_term_db_info"
    Public Const HELP_KEY_SET_THESAURUS_DB_INFO As String = "set_thesaurus_db_info"
    Public Const HELP_KEY_SET_THESAURUS_DB As String = "set_thesaurus_db"
    'ヘルプキーHASH
    Public Const HELP_HASH_SETUP As String = "#SETUP"
    'url
    Public Const URL_ABOUT_BLANK As String = "about:blank"
    'HTML
    Public Const HTML_TEMP_IMAGE_FOLDER As String = "images"
    ''' <summary>
    ''' Each marker is wrapped in ## on both sides, so replacing ##ID## cannot touch ##TITLE## or
    ''' ##DOC_AREA##. KEY_SOURCE follows the same form, though it lacks the REPL_ prefix.
    ''' </summary>
    Public Const REPL_KEY_ID As String = "##ID##"
    Public Const REPL_KEY_TITLE As String = "##TITLE##"
    Public Const REPL_KEY_DOC_AREA As String = "##DOC_AREA##"
    Public Const KEY_SOURCE As String = "##SOURCE##"
    ''' <summary>
    ''' This is joined at compile time from KEY_SOURCE, so the src attribute holds the ##SOURCE##
    ''' marker until it is replaced. Replacing the marker with images/a.png gives a tag that
    ''' IMAGE_FILE_NAME_PATTERN matches, capturing a.png.
    ''' </summary>
    Public Const HTML_IMAGE As String = "<IMG src=""" & KEY_SOURCE & """ border=""0"">"
    ''' <summary>
    ''' There are three markers in one tag. src stays the first attribute right after IMG, which
    ''' IMAGE_FILE_NAME_PATTERN depends on. The title marker sits inside a double-quoted alt value,
    ''' so a replacement containing a double quote ends that attribute early.
    ''' </summary>
    Public Const HTML_IMAGE_ID_TITLE As String = "<IMG src=""" & KEY_SOURCE & """ id=""" & REPL_KEY_ID & """ alt=""" & REPL_KEY_TITLE & """ border=""0"">"
    Public Const IMAGE_FOLDER_EXT As String = ".files"
    ''' <summary>
    ''' The folder name "images" is written into the pattern rather than taken from
    ''' HTML_TEMP_IMAGE_FOLDER, so changing that constant does not change this pattern. Regex is
    ''' case-sensitive by default, so the uppercase IMG and exact spacing must be kept. The lazy
    ''' group stops at the first closing quote, and "images/sub/b.png" captures "sub/b.png".
    ''' </summary>
    Public Const IMAGE_FILE_NAME_PATTERN As String = "<IMG src=""images/(.+?)"""
    Public Const REPL_FONT_SIZE As String = "##FONT_SIZE##"
    Public Const DEFAULT_FONT_SIZE As Integer = 12
    ''' <summary>
    ''' The start tag is 40 characters and the end tag 7, so wrapping one word adds 47 characters.
    ''' When several spans are inserted by index, inserting at later positions first keeps earlier
    ''' indexes valid.
    ''' </summary>
    Public Const HTML_HIGHLIGHT_TAG_START As String = "<SPAN style=""background-color:#ffff00;"">"
    Public Const HTML_HIGHLIGHT_TAG_END As String = "</SPAN>"
    ''' <summary>
    ''' {0} is a String.Format slot: String.Format(HTML_ANCHOR_TAG_START, 3) yields an anchor with
    ''' value="3". Any literal brace added here would need doubling for String.Format. The fragment
    ''' href "#nowhere" points within the same page.
    ''' </summary>
    Public Const HTML_ANCHOR_TAG_START As String = "<A href=""#nowhere"" value=""{0}"">"
    Public Const HTML_ANCHOR_TAG_END As String = "</A>"

    'アンカービューワー
    Public Const HTML_REASON_ANCHOR_PARA_DELIMITER As String = "####"
    Public Const HTML_REASON_ANCHOR_RANGE_DELIMITER As String = "-"
    Public Const HTML_REASON_ANCHOR_PARA_DOC_NAME As String = "DOC_NAME"

    '図面換字エスケープ文字列
    Public Const FIGURE_ESCAPE_KEY As String = "####FIGURE####"

    '画像レベル
    Public Const IMAGE_DEFAULT_LEVEL_BLACK_WHITE As Integer = 50
    Public Const IMAGE_DEFAULT_LEVEL_GRAYSCALE As Integer = 95
    Public Const IMAGE_DEFAULT_LEVEL_MAX As Integer = 100

    '画像サイズ
    Public Const IMAGE_MAX_WIDTH As Integer = 2677
    ''' <summary>
    ''' Both size limits have a height-to-width ratio of about 1.5 (4015 / 2677 ≈ 1.4998, 960 / 640
    ''' = 1.5). Scaling a maximum-size image by 640 / 2677 ≈ 0.239 brings it to about 640 by 960,
    ''' reaching both document limits together.
    ''' </summary>
    Public Const IMAGE_MAX_HEIGHT As Integer = 4015
    Public Const DOC_IMAGE_MAX_WIDTH As Integer = 640
    Public Const DOC_IMAGE_MAX_HEIGHT As Integer = 960

    '括弧
    Public Const BRACKET_START As String = "【"
    ''' <summary>
    ''' The escape strings are also the delimiters in WORD_MATCH_PATTERN_NUMBER_SIGN and
    ''' NEW_LINE_ESCAPE. A blanket swap of "{{" and "}}" for 【 and 】 would therefore also turn
    ''' {{NL}} into 【NL】.
    ''' </summary>
    Public Const BRACKET_END As String = "】"
    Public Const BRACKET_ESCAPE_START As String = "{{"
    Public Const BRACKET_ESCAPE_END As String = "}}"

    ''' <summary>
    ''' There are six alternatives. Each is an opening full-width bracket, one or more characters
    ''' that are neither a comma nor a full stop in any listed width, and the matching closing
    ''' bracket. The inner class does not exclude brackets and is greedy, so "（a）（b）" matches as one
    ''' span, while "（a、b）" does not match at all because of 、.
    ''' </summary>
    Public Const CONTENTS_PTN As String = "（[^。｡、､，,]+）|＜[^。｡、､，,]+＞|≪[^。｡、､，,]+≫|《[^。｡、､，,]+》|［[^。｡、､，,]+］|〔[^。｡、､，,]+〕"

    'サマリー文字数上限
    Public Const SUMMARY_CHAR_MIN As Integer = 200
    ''' <summary>
    ''' The minimum of 200 sits below the maximum of 400.
    ''' </summary>
    Public Const SUMMARY_CHAR_MAX As Integer = 400

    '文書文字数
    Public Const DOC_CHARS_LINE As Integer = 40
    ''' <summary>
    ''' At 40 characters per line, a 50-line page holds 2000 characters and a 40-line application
    ''' page holds 1600. Ignoring line breaks, 3300 characters take 2 pages (3300 / 2000 = 1.65) in
    ''' the first case but 3 pages (3300 / 1600 ≈ 2.06) in the second.
    ''' </summary>
    Public Const DOC_LINES_PAGE As Integer = 50
    Public Const DOC_LINES_PAGE_APPLICATION As Integer = 40

    'キーワード選択種別
    Public Const PATENT_DOC_KEY As String = "特許文献"
    Public Const NOT_PATENT_DOC_KEY As String = "非特許文献"
    ''' <summary>
    ''' The key is ASCII while the name is a full-width bracketed Japanese label, so the key suits
    ''' comparisons and the name suits display.
    ''' </summary>
    Public Const UNKNOWN_KEY As String = "UNKNOWN"
    Public Const UNKNOWN_NAME As String = "（不明）"
    ''' <summary>
    ''' Keys and names differ in places. FIGURE_KEY "図" is shorter than FIGURE_NAME "図面", and
    ''' likewise for 化 and 数, while TABLE_KEY and TABLE_NAME are both "表". Because each key is
    ''' contained in its name, a Contains test for FIGURE_KEY also succeeds on "図面".
    ''' </summary>
    Public Const FIGURE_KEY As String = "図"
    Public Const FIGURE_NAME As String = "図面"
    Public Const CLAIM_KEY As String = "請求項"
    Public Const EXAMPLE_KEY As String = "実施例"
    Public Const TABLE_KEY As String = "表"
    Public Const TABLE_NAME As String = "表"
    Public Const CHEM_KEY As String = "化"
    Public Const CHEM_NAME As String = "化学式"
    Public Const MATH_KEY As String = "数"
    Public Const MATH_NAME As String = "数式"

    '出願準備関連
    Public Const TAG_SUP_START As String = "<sup>"
    ''' <summary>
    ''' The sup, sub and u tags are lowercase, while TAG_BR is uppercase, so an ordinal search for a
    ''' lowercase br does not find breaks written with TAG_BR.
    ''' </summary>
    Public Const TAG_SUP_END As String = "</sup>"
    Public Const TAG_SUB_START As String = "<sub>"
    Public Const TAG_SUB_END As String = "</sub>"
    Public Const TAG_UNDERLINE_START As String = "<u>"
    Public Const TAG_UNDERLINE_END As String = "</u>"
    Public Const TAG_BR As String = "<BR>"
    '日付
    Public Const DATE_TEXTBOX_FORMAT As String = "yyyy/MM/dd"
    ''' <summary>
    ''' "gg" is the .NET era specifier and a single "y" prints the year unpadded, so the output
    ''' depends on the format provider's calendar. Under JapaneseCalendar it shows the era name and
    ''' era year, while a Gregorian calendar keeps only the last two digits of the year.
    ''' DATE_DOC_FORMAT_C prints a four-digit year instead.
    ''' </summary>
    Public Const DATE_DOC_FORMAT As String = "ggy年M月d日"
    Public Const DATE_DOC_FORMAT_C As String = "yyyy年M月d日"
    Public Const JITSUYOU_TOROKU_MIN_YEAR As Integer = 3

    '英数字用正規表現パターン
    Public Const WORD_PATTERN_NUMBER As String = "(第)(\d+|[一二三四五六七八九十])"
    ''' <summary>
    ''' Group 1 captures the number: any Unicode decimal digits, since .NET \d also matches
    ''' full-width ３, or a single kanji numeral from 一 to 十. In "第十一の部材" the match is only "第十", and
    ''' の is not taken because 一 follows.
    ''' </summary>
    Public Const WORD_MATCH_PATTERN_NUMBER As String = "第(\d+|[一二三四五六七八九十])の?"
    ''' <summary>
    ''' This works like the plain number pattern, but the number must sit between "{{" and "}}", as
    ''' in "第{{3}}の", the same markers as BRACKET_ESCAPE_START and BRACKET_ESCAPE_END.
    ''' </summary>
    Public Const WORD_MATCH_PATTERN_NUMBER_SIGN As String = "第\{\{(\d+|[一二三四五六七八九十])\}\}の?"
    ''' <summary>
    ''' One capture group matches either a single comma-like character or one of the listed
    ''' conjunction words. The characters are half-width, full-width, ideographic and half-width
    ''' ideographic commas, the middle dot and ～. 或いは and 或は are separate alternatives, and neither
    ''' is a prefix of the other.
    ''' </summary>
    Public Const WORD_MATCH_PATTERN_NUMBER_DELI2 As String = "([,，､、・～]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から)"
    ''' <summary>
    ''' This set and the next split the word alternatives of WORD_MATCH_PATTERN_NUMBER_DELI2 into
    ''' two disjoint sets with nothing left over. The next one holds ないし, 乃至 and から.
    ''' </summary>
    Public Const WORD_MATCH_PATTERN_NUMBER_DELI_SUB_COMMA As String = "(および|及び|または|又は|もしくは|若しくは|あるいは|或いは|或は)"
    Public Const WORD_MATCH_PATTERN_NUMBER_DELI_SUB_TILDE As String = "(ないし|乃至|から)"
    ''' <summary>
    ''' The minimum length is six characters: one letter, at least three letters, hyphens or spaces,
    ''' a letter or hyphen, then a final letter. "ABCDEF" matches but "ABCDE" does not. A normal
    ''' space and WIDE_SPACE are allowed inside, so "ABC DEF" matches as one seven-character run.
    ''' </summary>
    Public Const WORD_MATCH_PATTERN_E_WORDS As String = "[A-Za-zＡ-Ｚａ-ｚ][A-Za-zＡ-Ｚａ-ｚ\-－ " & WIDE_SPACE & "]{3,}[A-Za-zＡ-Ｚａ-ｚ\-－][A-Za-zＡ-Ｚａ-ｚ]"
    Public Const WORD_EXCEPT_KANJI_PATTERN As String = "[・…]"
    ''' <summary>
    ''' IsKatakana, IsHiragana and IsCJKUnifiedIdeographs are Unicode block ranges in .NET. The long
    ''' vowel mark ー, which lies in the Katakana block, matches, while half-width ｱ and the
    ''' repetition mark 々 do not.
    ''' </summary>
    Public Const WORD_MATCH_PATTERN_KATAKANA_KANJI As String = "[\p{IsKatakana}\p{IsCJKUnifiedIdeographs}]"
    Public Const WORD_MATCH_PATTERN_KANA_KANJI As String = "[\p{IsKatakana}\p{IsHiragana}\p{IsCJKUnifiedIdeographs}]"

    '符号用正規表現文字列
    Public Const SIGN_MATCH_PATTERN As String = "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d]+[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿,、，・～'’]*"
    ''' <summary>
    ''' The pattern is an optional opening parenthesis, a run of letters, digits or Greek letters
    ''' with joining marks, then further runs each preceded by a separator or opening parenthesis,
    ''' then an optional closing parenthesis. The two parentheses are optional independently, so
    ''' "（1a、2b）", "10及び11" and "（12" each match in full.
    ''' </summary>
    Public Const SIGN_MATCH_PATTERN_ACCEPT_BRACKET As String = "[\(（]?[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d]+" _
                                                             & "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿'’]*" & _
                                                             "(([\(（,，､、・～]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から)" & _
                                                             "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d]+" _
                                                             & "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿'’]*)*" _
                                                             & "[\)）]?"
    ''' <summary>
    ''' Each pass of the atomic group takes any separators and must then end on a letter, digit or
    ''' apostrophe, so a match never ends on a separator. In "12、" only "12" matches, while "1-2及び3"
    ''' matches whole. A completed pass is not reopened by later backtracking.
    ''' </summary>
    Public Const SIGN_MATCH_PATTERN_EXACT As String = "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d]+(?>([\-－_＿,、，・～'’]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から)*[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d'’])*"
    Public Const SIGN_MATCH_PATTERN_COMMA As String = "[,、，・～]"
    ''' <summary>
    ''' This is SIGN_MATCH_PATTERN_COMMA with ( and （ added, matching the extra separator that the
    ''' ACCEPT_BRACKET patterns allow between runs.
    ''' </summary>
    Public Const SIGN_MATCH_PATTERN_COMMA_ACCEPT_BRACKET As String = "[,、，・～\(（]"
    Public Const SIGN_MATCH_PATTERN_ALPHA As String = "[ａ-ｚＡ-Ｚa-zA-Z]"
    ''' <summary>
    ''' A digit must come first. "12a-3" matches in full, and in "a12" an unanchored search returns
    ''' "12", because the leading letter cannot start a match.
    ''' </summary>
    Public Const SIGN_MATCH_PATTERN_START_NUM As String = "\d+[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿,、，・～'’]*"
    ''' <summary>
    ''' This mirrors SIGN_MATCH_PATTERN_ACCEPT_BRACKET, but every run must start with digits. In
    ''' "1及びA" the repetition fails at A and the match is just "1", while "（1a、2b）" still matches in
    ''' full.
    ''' </summary>
    Public Const SIGN_MATCH_PATTERN_START_NUM_ACCEPT_BRACKET As String = "[\(（]?\d+" _
                                                                      & "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿'’]*" & _
                                                                      "(([\(（,，､、・～]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は|から)" & _
                                                                      "\d+" _
                                                                      & "[ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿'’]*)*" _
                                                                      & "[\)）]?"
    ''' <summary>
    ''' ^ anchors to the start of the input, or of each line under RegexOptions.Multiline, and the
    ''' lookahead rejects a second hiragana. "は12" yields "は", while "はい" yields nothing.
    ''' </summary>
    Public Const SIGN_MATCH_PATTERN_ONLY_FIRST_HIRAGANA As String = "^\p{IsHiragana}(?!\p{IsHiragana})"
    ''' <summary>
    ''' Greek letters are excluded by SIGN_NOT_MATCH_ELEMENTS but absent from this class, so a Greek
    ''' letter matches neither of the two.
    ''' </summary>
    Public Const SIGN_MATCH_ELEMENTS As String = "[ａ-ｚＡ-Ｚa-zA-Z\d\-－_＿'’]"
    ''' <summary>
    ''' \n is listed inside the negated class, so a line feed is not matched, while a carriage
    ''' return still is.
    ''' </summary>
    Public Const SIGN_NOT_MATCH_ELEMENTS As String = "[^ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿\n]"

    '符号なし数値パターン
    Public Const NO_SIGN_NUMERIC_PATTERN As String = "[\-－]?\d+([\.．,，/／]+\d+)?"
    ''' <summary>
    ''' This matches one or more kanji magnitude characters only. Digits are not included, so "3万"
    ''' gives "万" alone.
    ''' </summary>
    Public Const NO_SIGN_NUMERIC_ADDITIONAL_PATTERN As String = "[十百千万億兆]+"

    '改行エスケープ
    Public Const NEW_LINE_ESCAPE As String = "{{NL}}"
    '符号なしパターン(和文および符号と和文を合わせた場合に検索対象とすべき文字列にマッチさせる)
    Public Const SIGN_NOT_MATCH_PATTERN As String = "(^|[^ａ-ｚＡ-Ｚa-zA-ZΑ-Ωα-ω\d\-－_＿～'’\(（\)）])"

    '印刷余白
    Public Const PRINT_MARGIN_INCH_BY_15MM As Integer = 59  '15mm
    Public Const PRINT_MARGIN_INCH_BY_20MM As Integer = 79  '20mm

    'ブラウザオプション
    Public Const URLMON_OPTION_USERAGENT As Integer = &H10000001

#End Region

#Region "method declare"
    '2010/09/06カスタムエージェント設定追加
    <DllImport("urlmon.dll", EntryPoint:="UrlMkGetSessionOption", CharSet:=CharSet.Ansi)> _
    Public Shared Function UrlMkGetSessionOption(ByVal dwOption As Int32, _
     ByVal pBuffer As System.Text.StringBuilder, ByVal dwBufferLength As Int32, _
     ByRef pdwBufferLength As Int32, ByVal dwReserved As Int32) As Int32
    End Function

    ''' <summary>
    ''' With Declare Auto, the runtime picks FindWindowW or FindWindowA. The Win32 call returns
    ''' IntPtr.Zero when no top-level window matches, and passing Nothing for an argument leaves
    ''' that criterion unchecked. Being Private, it is callable only from this class, unlike the
    ''' Public Shared UrlMkGetSessionOption, which is fixed to the ANSI character set.
    ''' </summary>
    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
#End Region

End Class

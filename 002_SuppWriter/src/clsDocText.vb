' Reads a patent-style document file or plain text and keeps its full text, its per-section texts
' (application, specification, claims, summary, figure description), its title, its document
' number and its image lists as instance state for later reads through the properties. GetDocData
' picks a reader by file extension and GetDocDataFromText takes a string; both first call SetInit,
' which clears the previous results and, on first use, hosts a WebBrowser in this form with
' scripts turned off. The form's Timer only raises a timeout flag when it ticks. A shared flag
' lets the Ghostscript availability check run at construction while it is still False.
Option Explicit On 
Option Strict On

Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Web
Imports System.Web.HttpUtility
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports itextsharp
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports System.IO.Compression

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class clsDocText
    Inherits System.Windows.Forms.Form

#Region "定数"
    ' HTML読み込み完了までのタイムアウト（秒）
    Const HTML_LOAD_TIMEOUT_SEC As Integer = 60
    ' HTML読み込み完了後、空白とみなすまでのウェイト時間（秒）
    Const HTML_LOAD_BLANK_WAIT_SEC As Integer = 3

    ' Word文書内イメージの開始マーク
    ' Word文書内イメージの終了マーク
    ' テキスト化の間、残すタグの < と > の代わりに置く文字列
    Const DUMMY_HTML_OPEN_TAG As String = "＠＃＄DUMMYHTMLOPEN＄＃＠"
    Const DUMMY_HTML_CLOSE_TAG As String = "＠＃＄DUMMYHTMLCLOSE＄＃＠"
    ' ダミー項目名
    Const DUMMY_APP_ITEM As String = "【ＤＵＭＭＹ】"
    ' 明細書キー
    Const DOC_KEY_SPECIFICATION_WITHOUT_FIGINFO As String = "SPECIFICATION_WITHOUT_FIGINFO"
    Const DOC_KEY_SPECIFICATION_ONLY_FIGINFO As String = "SPECIFICATION_ONLY_FIGINFO"

    ''' <summary>
    ''' The one group name shared by both item-number patterns, so callers can read the matched
    ''' number as NO_GROUP whichever pattern matched.
    ''' </summary>
    Const ITEM_NO_GROUP As String = "NO_GROUP"
    ''' <summary>
    ''' .NET \d matches any Unicode decimal digit, so in "【００１２】" the group captures the full-width
    ''' "００１２" as well as ASCII digits.
    ''' </summary>
    Const ITEM_NO_PATTERN As String = "(?<" & ITEM_NO_GROUP & ">\d+)"
    ''' <summary>
    ''' Digits followed by letters, digits, dots, brackets or dash variants in half or full width;
    ''' in "図３Ａの" the group captures "３Ａ" and stops at "の".
    ''' </summary>
    Const ITEM_NO_PATTERN_SUFFIX As String = "(?<" & ITEM_NO_GROUP & ">\d+[A-Za-zＡ-Ｚａ-ｚ\d\.．\(（\)）\-‐－―ーｰ]*)"
    ''' <summary>
    ''' Excluding 【 and 】 inside keeps a match to one heading, so "【A】text【B】" gives two matches
    ''' instead of one spanning both.
    ''' </summary>
    Const ITEM_PATTERN As String = "【[^【】]*】"

    ' GhostscriptのEXEファイル名
    Const GS_EXE_FILE_NAME As String = "gswin32c.exe"
    ' Ghostscript情報の格納されたレジストリ
    Const GS_REG_PATH_BASE As String = "SOFTWARE\GPL Ghostscript"
    Const GS_DLL_KEY As String = "GS_DLL"
    Const GS_LIB_KEY As String = "GS_LIB"
    ' Ghostscript起動時の引数
    Const GS_ARGUMENT As String = "-dSAFER -dBATCH -dNOPAUSE -dFirstPage={2} -dLastPage={2} -sDEVICE=png16m -r300 -sOutputFile=""{1}"" ""{0}"""
    ' OLEオブジェクトの挿入位置マーク用フォーマット
    Const OLE_MARK_FMT As String = "＝＃＠＄％＝＃＠＄％{0}％＄＠＃＝％＄＠＃＝"
    ''' <summary>
    ''' With OLE_IMG_PATH this spells the same "./images/ole" prefix that OLE_IMG_SRC_PTN writes
    ''' into img tags; the "$2" there is a regex replacement back-reference to the second capture
    ''' group of the pattern it is used with.
    ''' </summary>
    Const OLE_IMG_FILE_PRE As String = "ole"
    Const OLE_IMG_PATH As String = "images"
    ' "_ole{0}.png"はWordのPDF出力機能にて生成されるファイル (optimize for ONSCREENにしてもこの命名規則は変わらない)
    ' ↑の出力形式は［ファイル］→［エクスポート］→［PDF/XPSの作成］の場合であり、［対象選択］（2010）、［ごくわずか］のみにてPDF出力を行うと別ルートに飛んで、メモリ周りの一時領域にabc33.doc-21124_ole0.pngのようなファイル名でPNGファイルが作成される
    ' ちなみに、前者の方法（Ｗordから直接ホームページPNG形式に変換）だとHTMLは生成されないため、Wordから直接ホームページPNG形式に変換、出力してからPDFに変換する手間が面倒
    Const OLE_IMG_SRC_PTN As String = "<img src=""./images/ole$2.png"">"
#End Region

#Region "メンバ変数"
    Private m_strDocFile As String = ""                     ' 対象の文書ファイルのフルパス
    Private m_strHtmlFile As String = ""                    ' Word文書を一旦出力したHTMLファイルのフルパス
    ''' <summary>
    ''' Cleared to "" by SetInit at the start of every load.
    ''' </summary>
    Private m_strWorkPath As String = ""
    ''' <summary>
    ''' Reset to False by SetInit at the start of every load.
    ''' </summary>
    Private m_blnExistOLE As Boolean = False
    Private m_strText As String = ""                        ' 対象の文書ファイルの全文（中間処理工程の文字列も格納）
    Private m_exConvert As Exception = Nothing
    ''' <summary>
    ''' Set to True only by tim_Tick, which also stops the timer, so each Start yields at most one
    ''' timeout.
    ''' </summary>
    Private m_blnTimeOut As Boolean = False

    Private m_blnExistTokkyoWord As Boolean = False         ' 全文中にタイトル（初件届、受理通知、書誌）が存在するか
    Private m_blnExistJitsuyoWord As Boolean = False        ' 全文中にタイトル（初件届、受理通知、書誌）が存在するか（実案）
    Private m_blnExistPCTWord As Boolean = False            ' 全文中にタイトル（初件届、受理通知、書誌）が存在するか（PCT）
    Private m_blnExistNonPCTWord As Boolean = False         ' 全文中にタイトル（初件届、受理通知、書誌）が存在するか（非PCT）
    Private m_blnExistApplicationDoc As Boolean = False     ' 初件届種類が含まれるか
    Private m_blnExistSpecificationDoc As Boolean = False   ' 明細書の種類が含まれるか
    Private m_blnExistClaimDoc As Boolean = False           ' 請求の範囲の種類が含まれるか
    Private m_blnExistSummaryDoc As Boolean = False         ' 要約書の種類が含まれるか
    Private m_blnExistFigureDoc As Boolean = False          ' 図面の種類が含まれるか
    ''' <summary>
    ''' This and the next two tables are replaced with new empty tables by SetInit on every load.
    ''' </summary>
    Private m_htDocName As Hashtable                        ' 種類別の文書名
    Private m_htFormName As Hashtable                       ' 項目別の文書名
    Private m_htItemName As Hashtable                       ' 記載項目別の項目名
    Private m_strOriginalText As String                     ' 全文
    Private m_blnShowWaitMsg As Boolean = True              ' 待機メッセージを表示するか否か
    Private m_blnReqImages As Boolean = True                ' 画像情報を取得すべきか否か
    Private m_blnReqEachDocText As Boolean = True           ' 種類別の文書情報を本メッセージにて取得すべきか否か
    Private m_blnConvImageFormat As Boolean = True          ' 画像をPNGファイル形式に変換するか否か
    Private m_frmWait As frmWait = Nothing                  ' 待機用ステータスダイアログ
    ''' <summary>
    ''' Comes from the caller through GetDocData; Nothing by default and always Nothing for
    ''' GetDocDataFromText.
    ''' </summary>
    Private m_dtc As clsPatStory_DocCommon.DataCheck = Nothing
    ''' <summary>
    ''' Nothing only until the first SetInit, which replaces it with a new empty list on every load.
    ''' </summary>
    Private m_lstDocImg As List(Of PSDocImage)              '全文中の全ての画像PSDocImageリスト（Nothing可）。

    Private m_strApplicationText As String = ""             ' 初件届部テキスト
    Private m_strSpecificationText As String = ""           ' 明細書部テキスト
    Private m_strClaimText As String = ""                   ' 請求の範囲部テキスト
    Private m_strSummaryText As String = ""                 ' 要約書部テキスト
    Private m_strFigureText As String = ""                  ' 図面の簡単な説明部テキスト
    Private m_strPatentName As String = ""                  ' 発明の名称
    Private m_strDocumentNo As String = ""                  ' 文書番号（出願番号、再公表番号、国際出願番号など）
    Private m_blnLoadAsApplication As Boolean = False       ' 読込を明細書として行うか否か（比較文書にされたくないので）
    ''' <summary>
    ''' Like the next list, Nothing until the first SetInit, then a fresh empty list per load.
    ''' </summary>
    Private m_lstImgFigure As List(Of clsPatStory_DocCommon.DocDataImage)
    Private m_lstImgTableEtc As List(Of clsPatStory_DocCommon.DocDataImage)
    Private m_blnIgnoreClaimNoForHeader As Boolean = False  ' 段落番号がなくともヘッダーを検出する

    ' サムネイル用PNGファイル
    Private m_strImgFile_Th As String
    Private m_lstTmpImg_Th As List(Of clsUtil.TempFile)

    Private m_blnExistWordComment As Boolean = False        ' コメントオブジェクト挿入有無
    Private m_blnExistWordTextBox As Boolean = False        ' テキストボックスオブジェクト挿入有無

    ''' <summary>
    ''' Set only in the constructor and not touched by SetInit, so it stays fixed for the instance's
    ''' life.
    ''' </summary>
    Private m_blnCheckFigImgID As Boolean = False      ' 図面画像IDDをチェックする。デフォルトはFalse

    ''' <summary>
    ''' Cleared by SetInit on each load; callers may also assign it through FigureDocCheckResult.
    ''' </summary>
    Private m_fdc As clsPatStory_DocCommon.FigureDocCheckForN = Nothing  '図面チェック結果

    Private m_pct As clsPatStory_DocCommon.PCTAdditionalInfo = Nothing

    Private m_blnLoaded As Boolean = False
    ''' <summary>
    ''' This and wb are created once per instance by SetInit, guarded by m_blnLoaded.
    ''' </summary>
    Private wbCtrl As PatStoryCommon.WebBrowserController
    Private wb As WebBrowser
    Private m_frmOwner As Form = Nothing

    ''' <summary>
    ''' Shared by all instances; while it is False each new instance calls
    ''' ConfirmAvailablePDFPageToImg, and once True no later instance repeats it.
    ''' </summary>
    Private Shared m_blnConfirmedAvailablePDFPageToImg As Boolean = False
    Private Shared m_strGSExePath As String = ""
#End Region

#Region "デザイナーコード"
    ''' <summary>
    ''' The timer is created inside the components container, so disposing the container disposes
    ''' the timer before the base form cleans up.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    ' Windows フォーム デザイナーを使用して変更できます。  
    ' コード エディターを使って変更しないでください。
    Friend WithEvents tim As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tim = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'clsDocText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(243, 150)
        Me.Name = "clsDocText"
        Me.Text = "clsDocText"
        Me.ResumeLayout(False)

    End Sub
#End Region

#Region "コンストラクタ"
    Public Sub New(Optional ByVal blnCheckFigImgID As Boolean = False)
        InitializeComponent()

        ' Stored before the PDF check so the value is in place for any later load.
        m_blnCheckFigImgID = blnCheckFigImgID

        ' The flag is Shared, so this check is per process, not per instance.
        If Not m_blnConfirmedAvailablePDFPageToImg Then
            ConfirmAvailablePDFPageToImg()
        End If
    End Sub
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' Returns the list object itself, so a caller's changes are seen by this instance until the
    ''' next SetInit replaces it.
    ''' </summary>
    Public ReadOnly Property DocImageList() As List(Of PSDocImage)
        Get
            Return m_lstDocImg
        End Get
    End Property


    '全文.（デフォルトプロパティ）
    Public ReadOnly Property OriginalText(Optional ByVal blnRemoveUnderLine As Boolean = True) As String
        Get
            ' Every text property hands its stored section text and the underline option to
            ' GetDocText; none of them return the raw field.
            Return GetDocText(m_strOriginalText, blnRemoveUnderLine)
        End Get
    End Property
    '
    '初件届部全文.
    Public ReadOnly Property ApplicationText(Optional ByVal blnRemoveUnderLine As Boolean = True) As String
        Get
            Return GetDocText(m_strApplicationText, blnRemoveUnderLine)
        End Get
    End Property
    '
    '明細書部全文.（JIS基準対応チェック用）
    Public ReadOnly Property SpecificationText(Optional ByVal blnRemoveUnderLine As Boolean = True) As String
        Get
            Return GetDocText(m_strSpecificationText, blnRemoveUnderLine)
        End Get
    End Property
    '
    '請求の範囲部全文.
    Public ReadOnly Property ClaimText(Optional ByVal blnRemoveUnderLine As Boolean = True) As String
        Get
            Return GetDocText(m_strClaimText, blnRemoveUnderLine)
        End Get
    End Property
    '
    '要約書部全文.
    Public ReadOnly Property SummaryText(Optional ByVal blnRemoveUnderLine As Boolean = True) As String
        Get
            Return GetDocText(m_strSummaryText, blnRemoveUnderLine)
        End Get
    End Property
    '
    '図面の簡単な説明.
    Public ReadOnly Property FigureText() As String
        Get
            ' Unlike the other section properties, this one has no option and always passes True.
            Return GetDocText(m_strFigureText, True)
        End Get
    End Property
    '
    '発明の名称（明細書）.
    Public ReadOnly Property PatentName() As String
        Get
            ' Returned as stored, without passing through GetDocText.
            Return m_strPatentName
        End Get
    End Property
    '
    '文書番号（出願番号、再公表番号、国際出願番号など）.
    Public ReadOnly Property DocumentNo() As String
        Get
            Return m_strDocumentNo
        End Get
    End Property
    '
    '発明の名称など.
    Public ReadOnly Property PatentInfo() As String
        Get
            ' With number "A" and name "B" the result is "A／B"; with only one of them it is that
            ' value alone; with neither it is "".
            Dim strInfo As String = ""

            If m_strDocumentNo <> "" Then strInfo = m_strDocumentNo
            If m_strPatentName <> "" Then
                If strInfo <> "" Then strInfo += "／"
                strInfo += m_strPatentName
            End If

            Return strInfo
        End Get
    End Property

    ' 図面画像情報。無ければNothing
    Public ReadOnly Property FigureImgList As List(Of clsPatStory_DocCommon.DocDataImage)
        Get
            ' Nothing only before the first load; after SetInit it is a list, possibly empty.
            Return m_lstImgFigure
        End Get
    End Property

    ' その他画像情報。無ければNothing
    Public ReadOnly Property TableEtcImgList As List(Of clsPatStory_DocCommon.DocDataImage)
        Get
            Return m_lstImgTableEtc
        End Get
    End Property

    ' 図面チェック結果
    Public Property FigureDocCheckResult As clsPatStory_DocCommon.FigureDocCheckForN
        Get
            Return m_fdc
        End Get
        Set(ByVal value As clsPatStory_DocCommon.FigureDocCheckForN)
            ' Lets a caller replace the check result; the next SetInit sets it back to Nothing.
            m_fdc = value
        End Set
    End Property

    ' PCT追加情報
    Public ReadOnly Property AdditionalInfo() As clsPatStory_DocCommon.PCTAdditionalInfo
        Get
            Return m_pct
        End Get
    End Property
#End Region

#Region "公開メソッド"
    ' 文書ファイルから文書情報を取得する
    Public Sub GetDocData(ByVal strFile As String, Optional ByVal blnReqImages As Boolean = True, Optional ByVal blnReqEachDocText As Boolean = True, Optional ByVal dtc As clsPatStory_DocCommon.DataCheck = Nothing, Optional ByVal blnShowWaitMsg As Boolean = False, Optional ByVal blnLoadAsApplication As Boolean = False, Optional ByVal blnConvImageFormat As Boolean = True, Optional ByVal blnIgnoreClaimNoForHeader As Boolean = False)
        ' The cast gives the first argument the type Form, so the call goes to the owner-form
        ' overload with all options passed unchanged.
        GetDocData(CType(Nothing, Form), strFile, blnReqImages, blnReqEachDocText, dtc, blnShowWaitMsg, blnLoadAsApplication, blnConvImageFormat, blnIgnoreClaimNoForHeader)
    End Sub

    ' 文書ファイルから文書情報を取得する（オーナーフォーム指定）
    Public Sub GetDocData(ByVal frmOwner As Form, ByVal strFile As String, Optional ByVal blnReqImages As Boolean = True, Optional ByVal blnReqEachDocText As Boolean = True, Optional ByVal dtc As clsPatStory_DocCommon.DataCheck = Nothing, Optional ByVal blnShowWaitMsg As Boolean = False, Optional ByVal blnLoadAsApplication As Boolean = False, Optional ByVal blnConvImageFormat As Boolean = True, Optional ByVal blnIgnoreClaimNoForHeader As Boolean = False)
        ' Runs before any reader so that results from an earlier call on the same instance are
        ' cleared.
        SetInit(frmOwner, blnReqImages, blnReqEachDocText, dtc, blnShowWaitMsg, blnLoadAsApplication, blnConvImageFormat, blnIgnoreClaimNoForHeader)

        ' Lower-casing makes ".DOCX" match ".docx"; a file with no extension yields "" and falls
        ' to Case Else.
        Dim strExt As String = LCase(Path.GetExtension(strFile))

        Select Case strExt
            Case LCase(".doc"), LCase(".docx"), LCase(".docm")
                ' Word extensions go to the Word reader only when this check accepts the
                ' extension; otherwise the file is read as text.
                If clsPatStory_Common_BL.IsAvailableWordFileExt(strExt) Then
                    GetDataFromDocFile(strFile)
                Else
                    GetDataFromTextFile(strFile)
                End If
            Case LCase(".html"), LCase(".htm")
                ' The second argument is Nothing because the HTML comes from the file itself.
                GetDataFromHtml(strFile, Nothing)
            Case LCase(".xml")
                GetDataFromXml(strFile)
            Case LCase(".pdf")
                GetDataFromPdfFile(strFile)
            Case Else
                ' Any extension not listed above, including none, is read as plain text.
                GetDataFromTextFile(strFile)
        End Select
    End Sub

    ' テキストから文書情報を取得する
    Public Sub GetDocDataFromText(ByVal strText As String, Optional ByVal blnIgnoreClaimNoForHeader As Boolean = False)
        ' Fixed options: no owner form, images and per-section texts requested, no wait message,
        ' not loaded as an application, image conversion on; only the header option comes from the
        ' caller.
        SetInit(Nothing, True, True, Nothing, False, False, True, blnIgnoreClaimNoForHeader)
        GetDataFromText(strText)
    End Sub
#End Region

#Region "内部処理"
    ' タイムアウト
    Private Sub tim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tim.Tick
        ' Stopping first makes the tick one-shot; the loading code has to Start the timer again
        ' for another timeout.
        tim.Stop()
        m_blnTimeOut = True
    End Sub

    ' 初期化
    Private Sub SetInit(Optional ByVal frmOwner As Form = Nothing, Optional ByVal blnReqImages As Boolean = True, Optional ByVal blnReqEachDocText As Boolean = True, Optional ByVal dtc As clsPatStory_DocCommon.DataCheck = Nothing, Optional ByVal blnShowWaitMsg As Boolean = False, Optional ByVal blnLoadAsApplication As Boolean = False, Optional ByVal blnConvImageFormat As Boolean = True, Optional ByVal blnIgnoreClaimNoForHeader As Boolean = False)
        ' Copies the caller's options, then clears every per-load result so one instance can be
        ' reused for another file.
        m_blnShowWaitMsg = blnShowWaitMsg
        m_blnReqImages = blnReqImages
        m_blnConvImageFormat = blnConvImageFormat
        m_blnLoadAsApplication = blnLoadAsApplication
        m_frmOwner = frmOwner
        m_strOriginalText = ""
        m_strApplicationText = ""
        m_strSpecificationText = ""
        m_strClaimText = ""
        m_strSummaryText = ""
        m_strFigureText = ""
        m_strPatentName = ""
        m_strDocumentNo = ""
        m_blnReqEachDocText = blnReqEachDocText
        m_dtc = dtc
        ' New collections rather than cleared ones, so lists handed out earlier by the properties
        ' keep their contents.
        m_lstDocImg = New List(Of PSDocImage)
        m_htDocName = New Hashtable
        m_htFormName = New Hashtable
        m_htItemName = New Hashtable
        m_lstImgFigure = New List(Of clsPatStory_DocCommon.DocDataImage)
        m_lstImgTableEtc = New List(Of clsPatStory_DocCommon.DocDataImage)
        m_blnExistWordComment = False
        m_blnExistWordTextBox = False
        m_fdc = Nothing
        m_strWorkPath = ""
        m_blnExistOLE = False
        m_pct = Nothing
        m_blnIgnoreClaimNoForHeader = blnIgnoreClaimNoForHeader

        ' The WebBrowser is built only on the first call; later loads reuse the same control and
        ' controller.
        If Not m_blnLoaded Then
            wb = New WebBrowser
            ' Keeps script error dialogs from appearing while pages load.
            wb.ScriptErrorsSuppressed = True
            wb.TabStop = False
            wb.Dock = DockStyle.Fill
            ' Adding the control to this form gives it a host form, docked to fill it.
            Me.Controls.Add(wb)
            wbCtrl = New PatStoryCommon.WebBrowserController(wb)
            ' Sets the controller's download-control flag to NO_SCRIPTS, together with
            ' ScriptErrorsSuppressed above.
            wbCtrl.DlControl = PatStoryCommon.WebBrowserController.DLCTL.NO_SCRIPTS
            m_blnLoaded = True
        End If
    End Sub
#End Region

End Class

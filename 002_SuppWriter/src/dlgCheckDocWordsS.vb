' Declares a dialog form that lists words and similar words in a grid with repeat, unit and
' example columns, along with sort and condition combo boxes, CSV export, context menus for
' showing entries in a Word document, and previous/next buttons. Dispose releases the designer's
' component container and then always hands off to the base form. Constants hold the Japanese
' interface text for tooltips, status labels, sort choices and condition choices, and some of them
' are format templates. Fields keep references to a Word window and document, the base font, a
' print page ratio and highlight-related helpers.
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dlgCheckDocWordsS
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the components throws, so the
        ' form's own handle is still released.
        Try
            ' When disposing is False the call comes from finalization, where other managed
            ' objects may already be gone, so the container is left alone then. The check for
            ' Nothing covers a form that never created the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers bind to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents lblHilightMaxCnt_Num As System.Windows.Forms.Label
    Friend WithEvents numHilightMaxCnt As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cboSort_WordsSpec As System.Windows.Forms.ComboBox
    Friend WithEvents cboCondition As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmdExportListCSV As System.Windows.Forms.Button
    Friend WithEvents COL_BASE_WORD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_SIMILAR_WORD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_REPEAT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_UNIT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_EXAMPLE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn19 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn20 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn23 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmnUnit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiShowUnit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnWords As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiShowExact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiShowPartial As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnFluctuation As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiShowExact_Fluct As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnRepeat As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiShowRepeat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtDmy As System.Windows.Forms.TextBox
    Friend WithEvents COL_WORD_SPEC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_COUNT_WORD_SPEC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlPrevNext As System.Windows.Forms.Panel
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button

#Region "クラス内定数定義"

    ''' <summary>
    ''' {0} is filled in with String.Format, and &amp;C makes C the menu item's Alt access key.
    ''' </summary>
    Private Const MENU_OPEN_CLAIM As String = "【{0}】の表示(&C)"
    Private Const TIP_SHOW_WORD_ON_DOC As String = "選択した語句の記載箇所を表示します。"
    Private Const TIP_SHOW_NUM_UNIT_ON_DOC As String = "選択した数量の記載箇所を表示します。"
    Private Const TIP_SHOW_CHEM_SIGN_ON_DOC As String = "選択した化学記号の記載箇所を表示します。"
    Private Const TIP_REFRESH As String = "最新の情報に更新します。"
    Private Const TIP_SETUP As String = "請求項の語句の抽出条件等の設定を行います。"
    Private Const TEXT_LABEL_MSG_NO_DATA As String = "請求項が入力されていません。"
    ''' <summary>
    ''' vbCrLf breaks the label message into two lines. The next constant shares the same first line
    ''' and differs only in what cannot be shown.
    ''' </summary>
    Private Const TEXT_LABEL_MSG_HIDE_TREE As String = "請求項ツリーの枝数が既定を超えたため、" & vbCrLf & "請求項ツリーを表示できません。"
    Private Const TEXT_LABEL_MSG_HIDE_DEPEND As String = "請求項ツリーの枝数が既定を超えたため、" & vbCrLf & "従属チェックを表示できません。"
    Private Const TEXT_LABEL_MSG_CHECK_CLAIM As String = "　　請求項チェック中．．．　"
    ''' <summary>
    ''' {0} appears twice and {1} once, so formatting needs two arguments, and both {0} places get
    ''' the same text.
    ''' </summary>
    Private Const TEXT_LABEL_MSG_NO_REG_DATA As String = "抽出対象の{0}が登録されていません。" & vbCrLf & _
                                                         "左下の「{1}」ボタンより、{0}を登録してください。"
    Private Const TEXT_LABEL_MSG_NO_SAMPLE As String = "請求項中に登録された{0}が見つかりません。"
    Private Const TEXT_LABEL_MSG_NO_SUPER As String = "チェック対象の上位概念が入力されていません。"

    Private Const CBO_ID_KEY As String = "ID"
    Private Const CBO_TEXT_KEY As String = "TEXT"

    ''' <summary>
    ''' The four sort modes are by first character, by last character, by character count and by
    ''' number of occurrences.
    ''' </summary>
    Private Const DISP_SORT_WORD As String = "先頭文字順"
    Private Const DISP_SORT_WORD_REVERSE As String = "末尾文字順"
    Private Const DISP_SORT_LENGTH As String = "文字数順"
    Private Const DISP_SORT_COUNT As String = "出現回数順"

    Private Const WORN_ROW_CELL_MARGIN As Integer = 2
    Private Const WORN_ROW_CELL_MARGIN2 As Integer = 4

    Private Const TIP_SHOW_DOC As String = "書類上の選択符号の記載箇所を表示します。"

    Private Const KEY_FORM_ITEM_ALL As String = ""          '条件コンボ全選択
    Private Const DISP_FORM_ITEM_ALL As String = "全項目"

    Private Const KEY_COND_ALL As String = ""
    ''' <summary>
    ''' Each condition key pairs with the display text of the same kind below, in the same order:
    ''' katakana words, kanji only, English abbreviations, numbers and units.
    ''' </summary>
    Private Const KEY_COND_KATAKANA As String = "KATAKANA"
    Private Const KEY_COND_CJK As String = "CJK"
    Private Const KEY_COND_E_WORD As String = "E_WORD"
    Private Const KEY_COND_NUMBER As String = "NUMBER"
    Private Const KEY_COND_UNIT As String = "UNIT"

    Private Const DISP_COND_ALL As String = "すべて"
    Private Const DISP_COND_KATAKANA As String = "カタカナ語"
    Private Const DISP_COND_CJK As String = "漢字のみ"
    Private Const DISP_COND_E_WORD As String = "英字略語"
    Private Const DISP_COND_NUMBER As String = "数値"
    Private Const DISP_COND_UNIT As String = "単位"

    ''' <summary>
    ''' A whole-number minimum of 2, named for the length of sample fluctuation words.
    ''' </summary>
    Private Const SAMPLE_FLUCT_WORD_LENGTH_MIN As Integer = 2

    ''' <summary>
    ''' It can be a Const because WdColor is an enum, so the Word highlight color is fixed when the
    ''' code is compiled.
    ''' </summary>
    Private Const CLAIM_ITEM_WDCOLOR As Word.WdColor = Word.WdColor.wdColorTurquoise

    Private Const ITEM_ID_OTHER As String = ""

#End Region

#Region "クラス内変数定義"

    Private m_strFormName As String

    Private m_fntBase As Drawing.Font
    Private m_dblPrintPageRatio As Double

    Private m_intWarnPrintMaxPage As Integer

    ''' <summary>
    ''' A COM interop reference to a Word window, separate from the document reference in the next
    ''' field.
    ''' </summary>
    Private m_oWin As Word.Window

    Private m_doc As Microsoft.Office.Tools.Word.Document

    Private m_hri As clsPatStoryW_BL.CommonHilightRangeInfo

    Private m_mdc As clsPatStoryW_BL.ModelessDlgIMECtrl

    Private m_lstUnitValue As List(Of clsPatStory_Common_BL.UnitTextInfo)

    ''' <summary>
    ''' Holds one grid cell at a time, not a row or a collection.
    ''' </summary>
    Private m_cel As DataGridViewCell

    Private m_skp As HilightRangeSkipper

#End Region

End Class

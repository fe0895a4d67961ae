''' <summary>
''' Collects the program's fixed values as Public Const members: product-name strings, a
''' text-encoding name and a number format, uppercase string keys grouped by region, small Integer
''' codes, and Japanese label and tooltip texts. The class holds no state and runs no code.
''' Constants are copied into referencing assemblies at compile time, so a changed value reaches
''' another assembly only when that assembly is rebuilt. Many string keys share the same text across
''' groups, and the Integer groups reuse 0, 1 and 2, so a value means something only together with
''' the field or group it belongs to. A few strings are templates with a {0} placeholder or
''' regular-expression patterns rather than plain text.
''' </summary>
Public Class clsConst
    Public Const TOOL_TILTE As String = "特許ストーリー"
#Region "製品名"
    '製品名
    Public Const PRODUCT_NAME_PATSTORY_APP_CHK As String = "PatStory"   'バージョンチェックは現行（PatStory3以降）と旧版とで同一製品名を使用するため異なる定数を用意
    ''' <summary>
    ''' PRODUCT_NAME_PATSTORY_APP_CHK's text is a prefix of this name and the next two, so a
    ''' StartsWith or Contains test against it matches all four; only an exact comparison tells them
    ''' apart.
    ''' </summary>
    Public Const PRODUCT_NAME_PATSTORY_RES As String = "PatStory3"     'Editor
    Public Const PRODUCT_NAME_PATSTORY_MNG As String = "PatStory4"      'Manage
    Public Const PRODUCT_NAME_PATSTORY_ANA As String = "PatStory5"      'Anarysis
    Public Const PRODUCT_NAME_RES_VIEWER As String = "ResViewer"
    Public Const PRODUCT_NAME_SUPPWRITER As String = "SuppWriter"

#End Region

    ''' <summary>
    ''' Encoding.GetEncoding("Shift_JIS") on .NET Core and later needs the code-pages encoding
    ''' provider registered first. With the default fallback, characters Shift_JIS cannot hold are
    ''' written as "?".
    ''' </summary>
    Public Const TEXT_ENCODE As String = "Shift_JIS"
    ''' <summary>
    ''' Custom numeric format: 1234567.6 formats as "1,234,568", -1500 as "-1,500" and 0 as "0",
    ''' because the last placeholder is a 0. The group separator comes from the current culture.
    ''' </summary>
    Public Const CURRENCY_FORMAT As String = "#,##0"

#Region "定型文書データフォーム"
    ''' <summary>
    ''' Each KEY_FORM_ value is the uppercase text of its own name after the prefix, for example
    ''' "FIGURE_NO". Several of these texts reappear as keys in the later groups.
    ''' </summary>
    Public Const KEY_FORM_MENU As String = "MENU"
    Public Const KEY_FORM_FIGURE As String = "FIGURE"
    Public Const KEY_FORM_FIGURE_EXPLAIN As String = "FIGURE_EXPLAIN"
    Public Const KEY_FORM_FIGURE_NO As String = "FIGURE_NO"
    Public Const KEY_FORM_TABLE_ETC As String = "TABLE_ETC"
    Public Const KEY_FORM_SIGN As String = "SIGN"
    Public Const KEY_FORM_FIELD As String = "FIELD"
    Public Const KEY_FORM_BACKGROUND As String = "BACKGROUND"
    Public Const KEY_FORM_BIBLIOGRAPHY As String = "BIBLIOGRAPHY"
    Public Const KEY_FORM_SUBJECT As String = "SUBJECT"
    Public Const KEY_FORM_CLAIM As String = "CLAIM"
    Public Const KEY_FORM_CLAIM_NO As String = "CLAIM_NO"
    Public Const KEY_FORM_METHOD As String = "METHOD"
    Public Const KEY_FORM_FORM As String = "FORM"
    Public Const KEY_FORM_EFFECT As String = "EFFECT"
    Public Const KEY_FORM_SUMMARY As String = "SUMMARY"
    Public Const KEY_FORM_INDUSTRY As String = "INDUSTRY"
    Public Const KEY_FORM_ARRAY_TABLE As String = "ARRAY_TABLE"
    Public Const KEY_FORM_EXAMPLE As String = "EXAMPLE"
    Public Const KEY_FORM_EXAMPLE_NO As String = "EXAMPLE_NO"
    Public Const KEY_FORM_PATENT_INFO As String = "PATENT_INFO"
    Public Const KEY_FORM_APPLICANT As String = "APPLICANT"
    Public Const KEY_FORM_INVENTOR As String = "INVENTOR"
    Public Const KEY_FORM_AGENT As String = "AGENT"
    Public Const KEY_FORM_PRIORITY As String = "PRIORITY"
    Public Const KEY_FORM_PRIORITY_PARIS As String = "PRIORITY_PARIS"
    Public Const KEY_FORM_ALL As String = "ALL"

    ''' <summary>
    ''' Used with String.Format, this template yields just its argument's text:
    ''' String.Format(KEY_SUB_CONTENTS_NO, 3) gives "3". As a literal, it is the three characters of
    ''' the placeholder itself.
    ''' </summary>
    Public Const KEY_SUB_CONTENTS_NO As String = "{0}"

    ''' <summary>
    ''' In .NET, \d matches any Unicode decimal digit, so "図１２" yields the full-width "１２".
    ''' Integer.Parse accepts only ASCII digits, so a match is not guaranteed to parse.
    ''' </summary>
    Public Const PATTERN_NUMBER As String = "\d+"
    ''' <summary>
    ''' Matches a katakana long-vowel mark only when it is the last character and captures it as
    ''' group 1. In "サーバー" only the final mark matches; $ also matches just before a trailing
    ''' newline.
    ''' </summary>
    Public Const PATTERN_ENDWORD As String = "(ー$)"
#End Region

    '汎用キー
    Public Const KEY_TITLE As String = "TITLE"
    Public Const KEY_PATENT_TYPE As String = "PATENT_TYPE"
    ''' <summary>
    ''' KEY_SUBJECT, KEY_METHOD and KEY_INDUSTRY carry the same text as KEY_FORM_SUBJECT,
    ''' KEY_FORM_METHOD and KEY_FORM_INDUSTRY, so the text alone cannot show which group a key came
    ''' from.
    ''' </summary>
    Public Const KEY_SUBJECT As String = "SUBJECT"
    Public Const KEY_METHOD As String = "METHOD"
    Public Const KEY_SELECT_FIGURE As String = "SELECT_FIGURE"
    Public Const KEY_PATENT_DOC As String = "PATENT_DOC"
    Public Const KEY_NOT_PATENT_DOC As String = "NOT_PATENT_DOC"
    Public Const KEY_PATENT_DOC_NO As String = "PATENT_DOC_NO"
    Public Const KEY_NOT_PATENT_DOC_NO As String = "NOT_PATENT_DOC_NO"
    Public Const KEY_INDUSTRY As String = "INDUSTRY"

    Public Const KEY_COMMON_FORM_INFO As String = "COMMON_FORM_INFO"

    Public Const KEY_FORM_NAME As String = "FORM_NAME"
    Public Const KEY_SUB_CONTENTS As String = "SUB_CONTENTS"
    Public Const KEY_DOC_KEYWORD As String = "DOC_KEYWORD"
    Public Const KEY_DOC_ITEM As String = "DOC_ITEM"
    Public Const KEY_DOC_KEYWORD_SUMMARY As String = "DOC_KEYWORD_SUMMARY"
    Public Const KEY_DOC_KEYWORD_BIBLIOGRAPHY As String = "DOC_KEYWORD_BIBLIOGRAPHY"
    Public Const KEY_DOC_KEYWORD_INVENTOR As String = "DOC_KEYWORD_INVENTOR"
    Public Const KEY_DOC_KEYWORD_APPLICANT As String = "DOC_KEYWORD_APPLICANT"
    Public Const KEY_DOC_KEYWORD_AGENT As String = "DOC_KEYWORD_AGENT"
    Public Const KEY_DOC_KEYWORD_PRIORITY As String = "DOC_KEYWORD_PRIORITY"
    Public Const KEY_DOC_KEYWORD_PRIORITY_PARIS As String = "DOC_KEYWORD_PRIORITY_PARIS"
    Public Const KEY_DOC_NAME As String = "DOC_NAME"

    Public Const KEY_FEE_PAYMENT As String = "FEE_PAYMENT"
    ''' <summary>
    ''' "AGENT", "PRIORITY" and "PRIORITY_PARIS" are also the texts of the matching KEY_FORM_ and
    ''' DOC_KEY_ constants. TABLE_PRIORITY and TABLE_PRIORITY_PARIS share the last two as well.
    ''' </summary>
    Public Const KEY_AGENT As String = "AGENT"
    Public Const KEY_AGENT_APPOINT As String = "AGENT_APPOINT"
    Public Const KEY_PRIORITY As String = "PRIORITY"
    Public Const KEY_PRIORITY_PARIS As String = "PRIORITY_PARIS"

    Public Const KEY_DOC_APPLICATION As String = "DOC_APPLICATION"
    Public Const KEY_DOC_SPECIFICATION As String = "DOC_SPECIFICATION"
    Public Const KEY_DOC_SUMMARY As String = "DOC_SUMMARY"
    Public Const KEY_DOC_CLAIM As String = "DOC_CLAIM"
    Public Const KEY_DOC_FIGURE As String = "DOC_FIGURE"

    Public Const KEY_ID As String = "ID"

    'データベース用キー
    Public Const TABLE_PATENT_INFO As String = "PATENT_INFO"
    ''' <summary>
    ''' Every table name here except COMMON_DOC, MEMO and VERSION equals a KEY_FORM_ text:
    ''' PATENT_INFO, PRIORITY, FIGURE, TABLE_ETC and so on. Code that handles both kinds of string
    ''' cannot tell them apart by value.
    ''' </summary>
    Public Const TABLE_APPLICANT_INFO As String = "APPLICANT_INFO"
    Public Const TABLE_INVENTOR_INFO As String = "INVENTOR_INFO"
    Public Const TABLE_AGENT_INFO As String = "AGENT_INFO"
    Public Const TABLE_PRIORITY As String = "PRIORITY"
    Public Const TABLE_PRIORITY_PARIS As String = "PRIORITY_PARIS"
    Public Const TABLE_COMMON_DOC As String = "COMMON_DOC"
    Public Const TABLE_FIGURE As String = "FIGURE"
    Public Const TABLE_TABLE_ETC As String = "TABLE_ETC"
    Public Const TABLE_MEMO As String = "MEMO"
    Public Const TABLE_VERSION As String = "VERSION"

    Public Const KEY_MAJOR As String = "MAJOR"
    Public Const KEY_MINOR As String = "MINOR"

    Public Const KEY_IDX As String = "IDX"
    Public Const KEY_IMAGE As String = "IMAGE"
    Public Const KEY_IMAGE_FILE As String = "IMAGE_FILE"
    Public Const KEY_TEXT As String = "TEXT"
    Public Const KEY_DOC_ID As String = "DOC_ID"
    Public Const KEY_APP_ITEM As String = "APP_ITEM"
    Public Const KEY_PARENT_ID As String = "PARENT_ID"
    Public Const KEY_ITEM_TYPE As String = "ITEM_TYPE"
    Public Const KEY_REQUIRED As String = "REQUIRED"
    Public Const KEY_INHERITABLE As String = "INHERITABLE"
    Public Const KEY_DATA_ALIGN As String = "DATA_ALIGN"
    Public Const KEY_MULTILINE As String = "MULTILINE"
    Public Const KEY_ALLOW_PLURAL As String = "ALLOW_PLURAL"
    Public Const KEY_NUMERIC As String = "NUMERIC"
    Public Const KEY_IS_FORM_TITLE As String = "IS_FORM_TITLE"
    Public Const KEY_IS_TOKKYO As String = "IS_TOKKYO"
    Public Const KEY_IS_DOC_TITLE As String = "IS_DOC_TITLE"
    Public Const KEY_IS_REGACY As String = "IS_REGACY"
    Public Const KEY_NAME As String = "NAME"
    Public Const KEY_SHORT_NAME As String = "SHORT_NAME"
    Public Const KEY_GET_EXAMPLE As String = "GET_EXAMPLE"

    Public Const KEY_KEYWORD As String = "KEYWORD"
    Public Const KEY_FORM_ID As String = "FORM_ID"

    Public Const KEY_SEIRI_NO As String = "SEIRI_NO"
    Public Const KEY_PATENT_NAME As String = "PATENT_NAME"
    ''' <summary>
    ''' The stored text is "SUBMIT_ADDESSEE", which differs from the identifier's spelling. Anything
    ''' that reads or writes this key as a literal must use that exact text.
    ''' </summary>
    Public Const KEY_SUBMIT_ADDRESS As String = "SUBMIT_ADDESSEE"
    Public Const KEY_ORIGINAL_APPLICATION As String = "ORIGINAL_APPLICATION"
    Public Const KEY_SUBMIT_DATE As String = "SUBMIT_DATE"
    ''' <summary>
    ''' Same texts as KEY_FORM_INVENTOR, KEY_FORM_APPLICANT, DOC_KEY_INVENTOR and DOC_KEY_APPLICANT.
    ''' </summary>
    Public Const KEY_INVENTOR As String = "INVENTOR"
    Public Const KEY_APPLICANT As String = "APPLICANT"
    Public Const KEY_PAYMENT_YEAR As String = "PAYMENT_YEAR"
    Public Const KEY_IPC As String = "IPC"
    Public Const KEY_LETTER_NO As String = "LETTER_NO"
    Public Const KEY_FEE_ACCOUNT_NO As String = "FEE_ACCOUNT_NO"
    Public Const KEY_FEE As String = "FEE"
    Public Const KEY_SPECIAL_NOTE As String = "SPECIAL_NOTE"
    Public Const KEY_DOCUMENT_NO As String = "DOCUMENT_NO"
    Public Const KEY_APP_NO As String = "APP_NO"

    Public Const KEY_INVENTOR_NAME As String = "INVENTOR_NAME"
    Public Const KEY_IS_COMPANY As String = "IS_COMPANY"
    Public Const KEY_COUNTRY As String = "COUNTRY"
    Public Const KEY_APPLICANT_NAME As String = "APPLICANT_NAME"
    Public Const KEY_APPLICANT_NAME_FOREIGN As String = "APPLICANT_NAME_FOREIGN"
    Public Const KEY_DISC_NO As String = "DISC_NO"
    Public Const KEY_PRESIDENT As String = "PRESIDENT"
    Public Const KEY_APPLICANT_ADDRESS As String = "APPLICANT_ADDRESS"
    Public Const KEY_APPLICANT_ADDRESS_FOREIGN As String = "APPLICANT_ADDRESS_FOREIGN"
    Public Const KEY_APPLICANT_TEL As String = "APPLICANT_TEL"
    Public Const KEY_APPLICANT_FAX As String = "APPLICANT_FAX"

    Public Const KEY_INVENTOR_ADDRESS As String = "INVENTOR_ADDRESS"

    Public Const KEY_AGENT_TYPE As String = "AGENT_TYPE"
    Public Const KEY_LOWYER As String = "LOWYER"
    Public Const KEY_PAT_LOWYER As String = "PAT_LOWYER"
    Public Const KEY_IS_APPOINT As String = "IS_APPOINT"
    Public Const KEY_AGENT_ADDRESS As String = "AGENT_ADDRESS"
    Public Const KEY_AGENT_NAME As String = "AGENT_NAME"
    Public Const KEY_AGENT_TEL As String = "AGENT_TEL"
    Public Const KEY_AGENT_FAX As String = "AGENT_FAX"
    Public Const KEY_AGENT_CONTACT_INFO As String = "AGENT_CONTACT_INFO"

    Public Const KEY_APPLICATION_NO As String = "APPLICATION_NO"
    Public Const KEY_SEIRI_NO_PRIORITY As String = "SEIRI_NO_PRIORITY"
    Public Const KEY_INTERNATIONAL_APPLICATION_NO As String = "INTERNATIONAL_APPLICATION_NO"
    Public Const KEY_APPLICATION_DATE As String = "APPLICATION_DATE"

    Public Const KEY_APPLICATION_NO_PARIS As String = "APPLICATION_NO_PARIS"
    Public Const KEY_IS_PCT As String = "IS_PCT"
    Public Const KEY_COUNTRY_NAME As String = "COUNTRY_NAME"
    Public Const KEY_OFFER_CERTIFICATE As String = "OFFER_CERTIFICATE"
    Public Const KEY_APPLICATION_NO_OFFER As String = "APPLICATION_NO_OFFER"

    Public Const KEY_DOC_LIST As String = "DOC_LIST"
    Public Const KEY_DOC_LIST_SPECIFICATION As String = "DOC_LIST_SPECIFICATION"
    Public Const KEY_DOC_LIST_CLAIM As String = "DOC_LIST_CLAIM"
    Public Const KEY_DOC_LIST_SUMMARY As String = "DOC_LIST_SUMMARY"
    Public Const KEY_DOC_LIST_FIGURE As String = "DOC_LIST_FIGURE"

#Region "アイテムタイプID"
    ''' <summary>
    ''' Each Integer group in this class starts at 0, so an Integer that was never assigned reads as
    ''' the owner type, no alignment, single line or not numeric. The groups also reuse 1 and 2, so
    ''' a stored number means something only in its own field.
    ''' </summary>
    Public Const ITEM_TYPE_OWNER As Integer = 0
    Public Const ITEM_TYPE_CONTENTS As Integer = 1
    Public Const ITEM_TYPE_SUB_CONTENTS As Integer = 2
#End Region

#Region "アイテムのデータの配置"
    Public Const ITEM_DATA_ALIGN_NONE As Integer = 0
    Public Const ITEM_DATA_ALIGN_BELOW As Integer = 1
    Public Const ITEM_DATA_ALIGN_RIGHT As Integer = 2
#End Region

#Region "複数行設定"
    Public Const ITEM_SINGLELINE As Integer = 0
    Public Const ITEM_MULTILINE As Integer = 1
    Public Const ITEM_PROHIBIT_MULTILINE As Integer = 2
#End Region

#Region "半角数字設定"
    Public Const ITEM_NOT_NUMERIC As Integer = 0
    Public Const ITEM_NUMERIC As Integer = 1
    Public Const ITEM_NUMERIC_SUFFIX As Integer = 2
#End Region

#Region "文書タイプ"
    ''' <summary>
    ''' Some of these texts overlap with other groups: CLAIM, SUMMARY and FIGURE equal KEY_FORM_
    ''' texts, and INVENTOR, APPLICANT, AGENT, PRIORITY, PRIORITY_PARIS, PATENT_NAME, FEE_PAYMENT
    ''' and FEE equal KEY_ texts.
    ''' </summary>
    Public Const DOC_KEY_APPLICATION As String = "APPLICATION"
    Public Const DOC_KEY_SPECIFICATION As String = "SPECIFICATION"
    Public Const DOC_KEY_CLAIM As String = "CLAIM"
    Public Const DOC_KEY_SUMMARY As String = "SUMMARY"
    Public Const DOC_KEY_FIGURE As String = "FIGURE"
    Public Const DOC_KEY_INVENTOR As String = "INVENTOR"
    Public Const DOC_KEY_APPLICANT As String = "APPLICANT"
    Public Const DOC_KEY_AGENT As String = "AGENT"
    Public Const DOC_KEY_AGENT_APPOINT As String = "AGENT_APPOINT"
    Public Const DOC_KEY_PRIORITY As String = "PRIORITY"
    Public Const DOC_KEY_PRIORITY_PARIS As String = "PRIORITY_PARIS"

    Public Const DOC_KEY_PATENT_NAME As String = "PATENT_NAME"
    Public Const DOC_KEY_OUTLINE As String = "OUTLINE"

    Public Const DOC_KEY_FEE_PAYMENT As String = "FEE_PAYMENT"
    Public Const DOC_KEY_FEE As String = "FEE"


    ''' <summary>
    ''' Numbering starts at 1, so 0 is not one of these ids. The five ids run in the same order as
    ''' the first five DOC_KEY_ strings and as the DOC_SIMPLE_NAME_ labels, from application through
    ''' figure.
    ''' </summary>
    Public Const DOC_ID_APPLICATION As Integer = 1
    Public Const DOC_ID_SPECIFICATION As Integer = 2
    Public Const DOC_ID_CLAIM As Integer = 3
    Public Const DOC_ID_SUMMARY As Integer = 4
    Public Const DOC_ID_FIGURE As Integer = 5
#End Region

#Region "構成内容定数"
    '書類構成
    Public Const DOC_NAME As String = "書類名"
    Public Const DOC_SPECIAL_NOTE As String = "特記事項"
    Public Const DOC_SEIRI_NO As String = "整理番号"
    Public Const DOC_SUBMIT_DATE As String = "提出日"
    Public Const DOC_ISSUE_DATE As String = "発行日"
    Public Const DOC_SEND_DATE As String = "発送日"
    Public Const DOC_SEND_ID As String = "発送番号"
    '受取人
    Public Const DOC_DESTINATION As String = "あて先"
    ''' <summary>
    ''' The gap before 殿 is a full-width space (U+3000), not an ASCII one, so a split or comparison
    ''' on " " will not find it.
    ''' </summary>
    Public Const DOC_DESTINATION_PERSON As String = "特許庁長官　殿"
    '発明者
    Public Const DOC_IPC As String = "国際特許分類"
    Public Const DOC_ADDRESS As String = "住所又は居所"
    Public Const DOC_ADDRESS_FOREIGN As String = "住所又は居所原語表記"
    Public Const DOC_INVENTOR_NAME As String = "氏名"
    Public Const DOC_DISC_NO As String = "識別番号"
    '出願人
    Public Const DOC_APPLICANT_NAME As String = "氏名又は名称"
    Public Const DOC_APPLICANT_NAME_FOREIGN As String = "氏名又は名称原語表記"
    Public Const DOC_PRESIDENT As String = "代表者"
    Public Const DOC_COUNTRY As String = "国籍"
    Public Const DOC_APPLICANT_TEL As String = "電話番号"
    Public Const DOC_APPLICANT_FAX As String = "ファクシミリ番号"
    '代理人
    Public Const DOC_LOWYER As String = "弁護士"
    Public Const DOC_PAT_LOWYER As String = "弁理士"
    ''' <summary>
    ''' The name, phone and fax labels for the agent have the same text as the applicant's, so
    ''' turning a label back into a constant cannot tell applicant fields from agent fields.
    ''' </summary>
    Public Const DOC_AGENT_NAME As String = "氏名又は名称"
    Public Const DOC_AGENT_TEL As String = "電話番号"
    Public Const DOC_AGENT_FAX As String = "ファクシミリ番号"
    Public Const DOC_AGENT_CONTACT_INFO As String = "連絡先"
    '優先権
    Public Const DOC_COUNTRY_NAME As String = "国名"
    Public Const DOC_APPLICATION_NO As String = "出願番号"
    Public Const DOC_APPLICATION_DATE As String = "出願日"
    Public Const DOC_INTERNATIONAL_APPLICATION_NO As String = "国際出願番号"
    '優先権証明書提供国（機関）
    Public Const DOC_OFFER_CERTIFICATE As String = "優先権証明書提供国（機関）"
    Public Const DOC_APPLICATION_NO_OFFER As String = "提供国（機関）における出願の番号"
    '納付金
    Public Const DOC_PAYMENT_YEAR As String = "納付年分"
    ''' <summary>
    ''' String.Format(DOC_PAYMENT_YEAR_EXP, 3) gives "第１年分から第3年分". The fixed １ is full-width, so a
    ''' half-width argument leaves mixed digit widths in the text.
    ''' </summary>
    Public Const DOC_PAYMENT_YEAR_EXP As String = "第１年分から第{0}年分"
    Public Const DOC_FEE_PAYMENT As String = "手数料の表示"
    Public Const DOC_FEE As String = "納付金額"

    '提出物件の目録
    Public Const DOC_ITEM_LIST As String = "提出物件の目録"
    Public Const DOC_ITEM_NAME As String = "物件名"
    Public Const DOC_LETTER_NO As String = "包括委任状番号"

    Public Const DOC_SUMMARY As String = "要約"
    Public Const DOC_SUBJECT As String = "課題"
    Public Const DOC_METHOD As String = "解決手段"
    Public Const DOC_SELECTED_FIGURE As String = "選択図"

    Public Const DOC_NO_FIGURE As String = "なし"

    Public Const DOC_SUBMIT_WORD As String = "提出の"
    Public Const DOC_SIMPLE_NAME_APPLICATION As String = "願書"
    Public Const DOC_SIMPLE_NAME_SPECIFICATION As String = "明細書"
    Public Const DOC_SIMPLE_NAME_CLAIM As String = "請求の範囲"
    Public Const DOC_SIMPLE_NAME_SUMMARY As String = "要約書"
    Public Const DOC_SIMPLE_NAME_FIGURE As String = "図面"

#End Region

#Region "ツールチップ定数"
    Public Const TIP_COMMON_SHOW_MENU As String = "メイン画面を前面に表示します。"
    ''' <summary>
    ''' This is the only tooltip with a placeholder. String.Format(TIP_COMMON_SHOW_TIPS,
    ''' DOC_SIMPLE_NAME_SPECIFICATION) gives "明細書の作成のコツ（ヘルプ）を表示します。", while showing it unformatted
    ''' displays the literal {0}.
    ''' </summary>
    Public Const TIP_COMMON_SHOW_TIPS As String = "{0}の作成のコツ（ヘルプ）を表示します。"
    Public Const TIP_COMMON_CLOSE As String = "この画面を閉じます。"
    Public Const TIP_COMMON_SELECT As String = "選択した内容を前画面に反映し、この画面を閉じます。"
    Public Const TIP_COMMON_SET As String = "内容を前画面に反映し、この画面を閉じます。"
    Public Const TIP_COMMON_SAVE_OK As String = "入力内容を保存し、この画面を閉じます。"
    Public Const TIP_COMMON_SAVE_ADD As String = "入力内容を追加します。"
    Public Const TIP_COMMON_SET_CANCEL As String = "設定内容を破棄し、この画面を閉じます。"
    Public Const TIP_COMMON_SAVE_CANCEL As String = "入力内容を破棄し、この画面を閉じます。"
    Public Const TIP_COMMON_PROCESS_CANCEL As String = "処理を中止します。"

#End Region


End Class

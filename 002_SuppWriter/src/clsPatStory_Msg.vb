Option Explicit On
Option Strict On
Public Class clsPatStory_Msg
#Region "定数"
    ''' <summary>
    ''' Selects the dialog style that ShowMsg builds. INF gives an information icon with OK, and WAR
    ''' gives a warning icon with OK. QUERY gives OK/Cancel, QUERY_YN gives Yes/No and QUERY_YNC
    ''' gives Yes/No/Cancel, all with a question icon. WQUERY gives a warning icon with OK/Cancel.
    ''' ERR, and any value not listed, falls to an error icon with OK only.
    ''' </summary>
    Public Enum MSG_TYPE As Integer
        INF = 0
        QUERY = 1
        QUERY_YN = 2
        QUERY_YNC = 3
        WAR = 4
        ERR = 5
        WQUERY = 6
    End Enum

    ''' <summary>
    ''' Captions for the information family, passed to ShowMsg as strTitle. Nothing in this class
    ''' ties a particular title to a particular message, so callers pair them.
    ''' </summary>
    Public Const TITLE_I0000 As String = "完了"
    Public Const TITLE_I0001 As String = "結果"
    Public Const TITLE_I1001 As String = "情報"
    Public Const TITLE_I9001 As String = "お知らせ"

    ''' <summary>
    ''' {0} and {1} are composite-format indices into the args passed to ShowMsg. For example,
    ''' MSG_I0005 needs two strings: a count first and an operation name second.
    ''' </summary>
    Public Const MSG_I0000 As String = "{0}が完了しました。"
    Public Const MSG_I0001 As String = "{0}を出力しました。"
    Public Const MSG_I0002 As String = "{0}しました。"
    Public Const MSG_I0003 As String = "{0}のダウンロードが完了しました。"
    Public Const MSG_I0004 As String = "{0}の読込が完了しました。"
    Public Const MSG_I0005 As String = "{0}件の{1}が完了しました。"
    Public Const MSG_I0006 As String = "{0}を保存しました。"

    ''' <summary>
    ''' Progress texts with no placeholders. Each ends in full-width dots or is a bracketed note, so
    ''' they can be shown as they stand without passing args.
    ''' </summary>
    Public Const MSG_I0100 As String = "処理中．．．"
    Public Const MSG_I0101 As String = "図面より符号を抽出しています．．．"
    Public Const MSG_I0102 As String = "（完了まで数分かかる場合があります。）"
    Public Const MSG_I0103 As String = "表より数値を抽出しています．．．"
    Public Const MSG_I0104 As String = "化学式より記号を抽出しています．．．"

    Public Const MSG_I0200 As String = "文書ファイルを変換しています．．．"
    Public Const MSG_I0201 As String = "旧バージョンの文書ファイルを変換しています．．．"
    Public Const MSG_I0202 As String = "旧バージョンの明細書例文・用語データベースを変換しています．．．"
    Public Const MSG_I0203 As String = "画像を変換しています．．．"
    Public Const MSG_I0204 As String = "新しい画像を追加しています．．．"

    ''' <summary>
    ''' {0} names the thing being queried, downloaded or read. For MSG_I0305 it is a file name,
    ''' which ends up inside the corner brackets.
    ''' </summary>
    Public Const MSG_I0301 As String = "{0}を照会中です．．．"
    Public Const MSG_I0302 As String = "{0}をダウンロードしています．．．"
    Public Const MSG_I0303 As String = "引用文献のリンクを作成しています．．．"
    Public Const MSG_I0304 As String = "先行技術文献のリンクを作成しています．．．"
    Public Const MSG_I0305 As String = "ファイル「{0}」を読み込んでいます．．．"
    Public Const MSG_I0306 As String = "{0}データを処理中です．．．"
    Public Const MSG_I1000 As String = "書類を出力しています．．．"
    Public Const MSG_I1001 As String = "プレビューを更新しています．．．"
    Public Const MSG_I1002 As String = "図面を読み込んでいます．．．"
    Public Const MSG_I1003 As String = "画像を読み込んでいます．．．"

    Public Const MSG_I1100 As String = "{0}をダウンロードしました。"
    ''' <summary>
    ''' Multi-line constants are joined with vbCrLf and line continuations. Every part is itself a
    ''' constant, so the whole expression is still a valid Const. MSG_I1101 takes the old value as
    ''' {0} and the new value as {1}.
    ''' </summary>
    Public Const MSG_I1101 As String = "リンク先の引用文献を変更しました。" & vbCrLf & _
                                       "変更前：{0}" & vbCrLf & _
                                       "変更後：{1}"

    ''' <summary>
    ''' Status lines about warning lists; none of them takes arguments. MSG_I2003 starts with a note
    ''' marker on its own line, followed by a line break.
    ''' </summary>
    Public Const MSG_I2000 As String = "警告メッセージはありません。"
    Public Const MSG_I2001 As String = "警告メッセージがあります。以下の内容を確認してください。"
    Public Const MSG_I2002 As String = "警告メッセージがありますので確認してください。"
    Public Const MSG_I2003 As String = "※注意" & vbCrLf & _
                                       "出願の際は、予納台帳・口座などの残高が十分かどうかを確認してください。"
    Public Const MSG_I2004 As String = "※警告メッセージには、一括チェック結果は含まれていません。"
    Public Const MSG_I2005 As String = "※警告メッセージには、文書読込時の書式チェック結果は含まれていません。"
    Public Const MSG_I2006 As String = "※警告メッセージには、文書読込時の書式チェック結果および一括チェック結果は含まれていません。"
    Public Const MSG_I2007 As String = "※警告メッセージには、一括チェック結果が含まれています。"
    Public Const MSG_I2008 As String = "※読込文書の警告メッセージのみを表示します（書式チェック結果を含む）。"
    Public Const MSG_I2500 As String = "{0}件の書類の変換が完了しました。"

    Public Const MSG_I3000 As String = "取込データをチェック中．．．"
    Public Const MSG_I3001 As String = "取込データの一覧を作成中．．．"
    Public Const MSG_I3002 As String = "取込データを追加中．．．"

    ''' <summary>
    ''' Four-line notice with no placeholders. The leading full-width spaces indent the continuation
    ''' lines under the note marker.
    ''' </summary>
    Public Const MSG_I3500 As String = "本願の読込が完了しました。" & vbCrLf & _
                                       "※読み込んだ本願の書式が出願時の書式に一致しない場合" & vbCrLf & _
                                       "　補正後の本願を表示出来ない場合があります。" & vbCrLf & _
                                       "　例）公開公報のテキストの内容を読み込んだ場合、等"

    Public Const MSG_I8000 As String = "最新版ソフトを確認しています．．．"
    Public Const MSG_I8001 As String = "最新版ソフトをダウンロードしています．．．"
    Public Const MSG_I8002 As String = "ご利用可能な最新版ソフトはありません。"
    Public Const MSG_I8003 As String = "ダウンロードした最新版ソフトを検証しています．．．"
    Public Const MSG_I8004 As String = "最新版ソフトの検証が完了しました。"
    Public Const MSG_I8005 As String = "最新版ソフトのダウンロードに失敗しました。"

    ''' <summary>
    ''' {0} is the number of remaining days. The remaining lines are fixed text, so this is the only
    ''' argument.
    ''' </summary>
    Public Const MSG_I9001 As String = "ご利用期限まであと{0}日となりました。" & vbCrLf & _
                                       "ご利用を継続頂ける場合は、弊社までご連絡をお願い申し上げます。" & vbCrLf & _
                                       "サンプルソフト株式会社" & vbCrLf & _
                                       "e-mail:support@sample-soft.example"

    ''' <summary>
    ''' Captions for the question family. They are meant to be used with the QUERY, QUERY_YN,
    ''' QUERY_YNC or WQUERY types, so that the box offers a choice.
    ''' </summary>
    Public Const TITLE_Q0000 As String = "確認"
    Public Const TITLE_Q9001 As String = "ツールの終了"

    ''' <summary>
    ''' Question texts whose answer is read from the DialogResult that ShowMsg returns. The wording
    ''' decides the button set. A save prompt such as MSG_Q0001 fits QUERY_YNC if cancelling should
    ''' also be possible.
    ''' </summary>
    Public Const MSG_Q0000 As String = "{0}への内容を保存しますか？"
    Public Const MSG_Q0001 As String = "内容が変更されています。" & vbCrLf & _
                                       "保存しますか？"
    Public Const MSG_Q0002 As String = "作成しようとするファイルが、既に指定したフォルダに存在します。" & vbCrLf & _
                                       "上書きしますか？"
    Public Const MSG_Q0003 As String = "{0}しますか？"
    Public Const MSG_Q0004 As String = "選択した行の内容を削除します。" & vbCrLf & _
                                       "（削除すると元には戻りません。）" & vbCrLf & _
                                       "よろしいですか？"
    Public Const MSG_Q0005 As String = "{0}を削除します。" & vbCrLf & _
                                       "（削除すると元には戻りません。）" & vbCrLf & _
                                       "よろしいですか？"
    ''' <summary>
    ''' Inside a VB string literal, a doubled quote produces one quote character. MSG_Q0006
    ''' therefore shows the argument wrapped in plain double quotes.
    ''' </summary>
    Public Const MSG_Q0006 As String = """{0}""を削除しますか？"
    Public Const MSG_Q0007 As String = "これら{0}つのファイルを削除しますか？"
    Public Const MSG_Q0008 As String = "編集中の内容を保存しますか？"
    Public Const MSG_Q0009 As String = "{0}を削除しますか？"
    Public Const MSG_Q0010 As String = "{0}をクリアします。" & vbCrLf & _
                                        "よろしいですか？"
    Public Const MSG_Q0011 As String = "図面・表・化学式・数式のイメージも読み込みますか？"
    Public Const MSG_Q0012 As String = "編集中の全文書はクリアされます。" & vbCrLf & _
                                        "（読込対象外の文書データもクリアされます。）" & vbCrLf & _
                                        "よろしいですか？"
    Public Const MSG_Q0013 As String = "編集中の選択文書を差替えます。" & vbCrLf & _
                                        "よろしいですか？"
    Public Const MSG_Q0014 As String = "{0}で編集中の文書は破棄されます。" & vbCrLf & _
                                        "よろしいですか？"
    ''' <summary>
    ''' Two placeholders: {0} is the kind of item and {1} is its name, shown in quotes after a
    ''' space.
    ''' </summary>
    Public Const MSG_Q0050 As String = "{0} ""{1}"" を開きますか？"

    Public Const MSG_Q0100 As String = "文書ファイル内の明細書には段落番号が含まれています。" & vbCrLf & _
                                        "段落番号も本文中に取り込みますか？"
    Public Const MSG_Q0101 As String = "文書ファイルの書式チェックを行いますか？"
    ''' <summary>
    ''' The second line says that answering No appends the result instead of overwriting. This
    ''' message therefore needs QUERY_YN or QUERY_YNC, so that No is actually offered.
    ''' </summary>
    Public Const MSG_Q0200 As String = "入力されている内容を上書きしますか？" & vbCrLf & _
                                        "「いいえ」を選択した場合、入力内容の後に抽出結果を追加します。"
    ''' <summary>
    ''' The text is followed by a blank line (two vbCrLf) and then the document reference indented
    ''' by a full-width space as {0}.
    ''' </summary>
    Public Const MSG_Q0300 As String = "以下の文献をダウンロードし、選択箇所にこの文献のリンクを設定します。" & vbCrLf & _
                                       "よろしいですか？" & vbCrLf & vbCrLf & _
                                       "　{0}"
    Public Const MSG_Q0301 As String = "{0}もダウンロードしますか？"
    Public Const MSG_Q0302 As String = "以下の文献ファイルを読み込み、選択箇所にこの文献のリンクを設定します。" & vbCrLf & _
                                       "よろしいですか？" & vbCrLf & vbCrLf & _
                                       "　{0}"

    Public Const MSG_Q0400 As String = "{0}を上書きしますか？"
    ''' <summary>
    ''' Three arguments: the code, the registered name and the proposed new name, in that order.
    ''' </summary>
    Public Const MSG_Q0500 As String = "符号「{0}」には、すでに名称「{1}」が登録されています。" & vbCrLf & _
                                       "新しい名称「{2}」に変更しますか？"
    ''' <summary>
    ''' {0} appears twice. Both uses take the first argument, so three arguments still suffice:
    ''' code, current name, new label text.
    ''' </summary>
    Public Const MSG_Q0501 As String = "この図面上には、すでに符号「{0}」が名称「{1}」として表示されています。" & vbCrLf & _
                                       "新しい符号ラベル「{0} {2}」に置き換えますか？"
    Public Const MSG_Q0600 As String = "図面上の符号の自動抽出を行いますか？"
    Public Const MSG_Q0601 As String = "符号未抽出の図面があります。" & vbCrLf & "図面上の符号の自動抽出を行いますか？"
    Public Const MSG_Q0602 As String = "図面上の符号が抽出されていません。" & vbCrLf & "図面上の符号の自動抽出を行いますか？"
    Public Const MSG_Q0700 As String = "処理を中断します。" & vbCrLf & _
                                       "よろしいですか？"

    ''' <summary>
    ''' Update prompts with no placeholders. Their Yes or OK answer is the caller's signal to
    ''' proceed.
    ''' </summary>
    Public Const MSG_Q8000 As String = "ご利用可能な最新版ソフトがあります。ダウンロードしますか？" & vbCrLf & _
                                       "※ダウンロード状況はステータスバーに表示されます。" & vbCrLf & _
                                       "　インストールは、次回起動時に行います。"
    Public Const MSG_Q8001 As String = "最新版のソフトウェアがダウンロード済みです。" & vbCrLf & _
                                       "インストールしますか？"
    Public Const MSG_Q8002 As String = "最新版ソフトのダウンロードが完了していません。" & vbCrLf & _
                                       "終了しますか？"
    Public Const MSG_Q9001 As String = "ツールを終了します。" & vbCrLf & _
                                        "よろしいですか？"

    ''' <summary>
    ''' Captions for the warning family. ShowErr uses TITLE_W0000 for the locked-database exception.
    ''' </summary>
    Public Const TITLE_W0000 As String = "データベース使用中"
    Public Const TITLE_W0001 As String = "入力エラー"
    Public Const TITLE_W0002 As String = "変換エラー"
    Public Const TITLE_W0003 As String = "件数上限オーバー"
    Public Const TITLE_W0050 As String = "未登録"
    Public Const TITLE_W0080 As String = "検出データなし"
    Public Const TITLE_W0100 As String = "対象ファイルなし"
    Public Const TITLE_W0200 As String = "入力内容変更あり"
    Public Const TITLE_W1000 As String = "中断"
    Public Const TITLE_W1001 As String = "中止"
    Public Const TITLE_W2000 As String = "データベース未登録"
    Public Const TITLE_W8000 As String = "確認"
    Public Const TITLE_W9001 As String = "試用期間終了"
    Public Const TITLE_W9003 As String = "ご利用期間終了"

    Public Const MSG_W0000 As String = "只今データベースは使用中です。"
    ''' <summary>
    ''' Input validation texts. {0} is the field label, which is already wrapped in corner brackets
    ''' by the constant. For MSG_W0003 and MSG_W0004, {1} is the lower or upper bound.
    ''' </summary>
    Public Const MSG_W0001 As String = "「{0}」を入力してください。"
    Public Const MSG_W0002 As String = "「{0}」は数値で入力してください。"
    Public Const MSG_W0003 As String = "「{0}」は{1}以上の数値で入力してください。"
    Public Const MSG_W0004 As String = "「{0}」は{1}以下の数値で入力してください。"
    Public Const MSG_W0005 As String = "「{0}」がオーバーフローしました。"
    Public Const MSG_W0006 As String = "「{0}」を選択してください。"
    Public Const MSG_W0007 As String = "「{0}」が日付として認識されません。"
    Public Const MSG_W0008 As String = "いずれかの「{0}」を入力してください。"
    Public Const MSG_W0009 As String = "いずれかの「{0}」を選択してください。"
    Public Const MSG_W0010 As String = "「{0}」は少なくとも英数字を含むようにしてください。"
    Public Const MSG_W0011 As String = "「{0}」が入力されていない行があります。"
    Public Const MSG_W0012 As String = "「{0}」は{1}文字以内で入力してください。"
    Public Const MSG_W0013 As String = "「{0}」に対応する「{1}」を選択してください。"
    Public Const MSG_W0014 As String = "「{0}」は数字・アルファベット（大文字）またはハイフン（-）を入力してください。"
    Public Const MSG_W0015 As String = "「{0}」はカタカナを入力してください。"

    ''' <summary>
    ''' Cross-field rules: {0} is the field being filled or chosen and {1} is the field it depends
    ''' on. MSG_W0018 adds a quoted choice value as {1} and the required field as {2}.
    ''' </summary>
    Public Const MSG_W0016 As String = "「{0}」を入力する場合は、「{1}」を入力してください。"
    Public Const MSG_W0017 As String = "「{0}」を選択する場合は、「{1}」を選択してください。"
    Public Const MSG_W0018 As String = "「{0}」で""{1}""を選択した場合は、「{2}」を入力してください。"
    Public Const MSG_W0019 As String = "電子出願を行う場合は、納付方法を設定してください。"
    ''' <summary>
    ''' {0} is the result limit that was exceeded. The second line asks the user to narrow the
    ''' search.
    ''' </summary>
    Public Const MSG_W0020 As String = "検索結果が{0}件を超えました。" & vbCrLf & _
                                        "検索条件を絞り込んでください。"
    Public Const MSG_W0021 As String = "同名のファイルがすでに存在します。"
    Public Const MSG_W0022 As String = "拡張子を変更すると、ファイルが使えなくなる可能性があります。" & vbCrLf & _
                                        "変更します？"
    Public Const MSG_W0023 As String = "ファイル名に使用できない文字が含まれています。"

    Public Const MSG_W0024 As String = "{0}の形式が正しくありません。"
    Public Const MSG_W0025 As String = "{0}が選択されていません。"
    Public Const MSG_W0026 As String = "{0}が重複しています。" & vbCrLf & "（{1}）"
    ''' <summary>
    ''' Three arguments: the length limit, the leading part of the sentence shown before the
    ''' ellipsis, and the sentence's actual length.
    ''' </summary>
    Public Const MSG_W0027 As String = "{0}文字を超えるセンテンスがあります。" & vbCrLf & _
                                        "「{1}...」（{2}文字）"
    Public Const MSG_W0028 As String = "入力する{0}は{1}件以内にしてください。"
    Public Const MSG_W0029 As String = "{0}は数字で始まる、英数字・ピリオド・括弧「()」・ハイフン文字のみを使用してください。"
    Public Const MSG_W0030 As String = "{0}の枝番に、長音記号「ー」が含まれています。" & vbCrLf & _
                                        "（自動的にハイフン「－」に変更されます。）"

    Public Const MSG_W0031 As String = "「{0}」の右側には、左側以上の数値を入力してください。"
    Public Const MSG_W0032 As String = "図面番号を入力してください。"

    Public Const MSG_W0050 As String = "「{0}」が登録されていません。"

    Public Const MSG_W0080 As String = "図面より符号が検出されませんでした。"
    Public Const MSG_W0081 As String = "{0}を抽出できませんでした。"

    Public Const MSG_W0100 As String = "記載されている{0}の図面イメージが登録されていません。"
    Public Const MSG_W0101 As String = "【図面の簡単な説明】に説明が記載されていません。"
    Public Const MSG_W0102 As String = "「{0}」が入力されていません。"
    Public Const MSG_W0103 As String = "「{0}」が設定されていません。"
    Public Const MSG_W0104 As String = "「{0}」または「{1}」が入力されていません。"
    Public Const MSG_W0105 As String = "選択されている図番号の図面は登録されていません。"
    Public Const MSG_W0106 As String = "{0}が本文に使用されていません。"
    Public Const MSG_W0107 As String = "記載されている{0}のイメージが登録されていません。"
    ''' <summary>
    ''' {0} and {1} are the allowed minimum and maximum lengths, and {2} is the measured length. The
    ''' text states that half-width characters count as 0.5 when that length is computed.
    ''' </summary>
    Public Const MSG_W0108 As String = "要約書は、{0}～{1}文字の範囲で作成してください。" & vbCrLf & _
                                        "（{2}文字：半角文字は0.5文字として計算）"
    Public Const MSG_W0109 As String = "{0}イメージが登録されていません。"
    Public Const MSG_W0110 As String = "特許庁規定外文字が入力されています。" & vbCrLf & _
                                        "（{0}）"
    Public Const MSG_W0111 As String = "隅付き括弧（""【""または""】""）が正しく入力されていません。" & vbCrLf & _
                                        "（{0}）"
    Public Const MSG_W0112 As String = "{0}の順序が正しくありません。"
    Public Const MSG_W0113 As String = "同じ符号が重複して使用されています。" & vbCrLf & _
                                        "（{0}）"
    Public Const MSG_W0114 As String = "符号「{0}」は図面から検出できません。"
    Public Const MSG_W0115 As String = "図面より検出された符号「{0}」が本文中に見つかりません。"
    Public Const MSG_W0116 As String = "請求項{0}に従属することはできません。"
    Public Const MSG_W0117 As String = "従属する請求項の範囲が正しくありません。" & vbCrLf & _
                                        "「{0}」"
    ''' <summary>
    ''' Three arguments: the quoted phrase, the term that was not found, and the list of parent
    ''' claims as {2}. MSG_W0119 is the variant without parents and has only two arguments.
    ''' </summary>
    Public Const MSG_W0118 As String = "請求項内記載「{0}」の「{1}」が、該請求項および上位請求項{2}内に記載されていません。"
    Public Const MSG_W0119 As String = "請求項内記載「{0}」の「{1}」が、該請求項内に記載されていません（上位請求項なし）。"
    Public Const MSG_W0120 As String = "【請求項{0}】が入力されていません。"
    Public Const MSG_W0121 As String = "禁止語句に設定されている「{0}」が本文中に使用されています。"
    Public Const MSG_W0122 As String = "請求項内記載の「{0}」が、{1}内に記載されていません。"
    Public Const MSG_W0123 As String = "符号「{0}」が複数の名称に対して使用されています。" & vbCrLf & _
                                        "{1}"
    Public Const MSG_W0124 As String = "名称「{0}」が複数の符号に対して使用されています。" & vbCrLf & _
                                        "{1}"
    Public Const MSG_W0125 As String = "{0}の場合、{1}を入力してください。"
    Public Const MSG_W0126 As String = "{0}の場合、{1}を入力しない場合は、{2}を入力してください。"
    Public Const MSG_W0127 As String = "このソフトでサポートされていない文言です。"
    Public Const MSG_W0128 As String = "先の出願番号が未通知の場合、先の出願の種類（特許／実用新案）を選択してください。"
    Public Const MSG_W0129 As String = "引用されている請求項が択一的に記載されていません。" & vbCrLf & _
                                        "「{0}」"
    Public Const MSG_W0130 As String = "警告メッセージが選択されていません。"
    Public Const MSG_W0131 As String = "特許／実用新案に固有の文言が混在しています。" & vbCrLf & "{0}"
    Public Const MSG_W0132 As String = "国内出願／日本語ＰＣＴ出願に固有の文言が混在しています。" & vbCrLf & "{0}"
    Public Const MSG_W0133 As String = "{0}は旧形式または非推奨の項目名です。"
    Public Const MSG_W0134 As String = "{0}は他の書類の項目のため、この項目以降の文章は無視されます。"
    Public Const MSG_W0135 As String = "{0}の後の入力がありません。"
    Public Const MSG_W0136 As String = "{0}は明細書の先頭に記載してください。"
    Public Const MSG_W0137 As String = "段落{0}の内容が空です。"
    Public Const MSG_W0138 As String = "{0}の後には段落番号が必要です。"
    Public Const MSG_W0139 As String = "{0}が複数入力されています。"
    Public Const MSG_W0140 As String = "{0}の後に入力された文字は無視されます。"
    Public Const MSG_W0141 As String = "項目{0}内に複数行の内容が入力されています。"
    Public Const MSG_W0142 As String = "{0}を入力する場合、{1}を入力してください。"
    Public Const MSG_W0143 As String = "{0}を入力する場合、{1}を入力することはできません。"
    Public Const MSG_W0144 As String = "請求項番号が記載されていません。"
    ''' <summary>
    ''' Wraps another, already formatted message as {0} and adds a line saying that later order
    ''' checks were stopped.
    ''' </summary>
    Public Const MSG_W0145 As String = "{0}" & vbCrLf & _
                                        "（以降の順序チェックは中断されました。）"
    Public Const MSG_W0146 As String = "項目{0}が記載されていません。"
    ''' <summary>
    ''' Three arguments: the text after the reference, the referenced claim number and that claim's
    ''' category.
    ''' </summary>
    Public Const MSG_W0147 As String = "引用項の後に記載の「{0}」が、引用先請求項{1}のカテゴリー「{2}」と一致しません。"
    Public Const MSG_W0148 As String = "請求項内に句点（。）が含まれていません。"
    Public Const MSG_W0150 As String = "画像ファイルに変換できません。"
    Public Const MSG_W0151 As String = "画像に変換できないファイルがあります。"
    Public Const MSG_W0152 As String = "「{0}」に「前記」等の記載がありません。" & vbCrLf & _
                                        "（{1}内に「{2}」の記載あり）"
    Public Const MSG_W0153 As String = "このソフトでは{0}を番号として認識しないため、この画像の読込を中止しました。"
    Public Const MSG_W0154 As String = "出願時の文書名が見つかりません。"
    Public Const MSG_W0155 As String = "（文書名は自動的に挿入されます。）"
    Public Const MSG_W0156 As String = "「第１年分から第３年分」のように記入してください。"
    Public Const MSG_W0157 As String = "項目{0}または{1}が記載されていません。"
    Public Const MSG_W0158 As String = "このソフトでサポートされていない文言が含まれているため、この機能で願書を編集できません。"
    Public Const MSG_W0159 As String = "明細書の記載範囲を特定できませんでした。"
    Public Const MSG_W0160 As String = "※上位請求項の引用が複数箇所に記載されている場合、カテゴリー・前記等のチェックが正しく行われない場合があります。ご了承ください。"
    Public Const MSG_W0161 As String = "カテゴリーを検出できませんでした。"
    Public Const MSG_W0162 As String = "本請求項および上位請求項{0}がマルチクレームのため、本請求項はマルチマルチクレームです。"
    Public Const MSG_W0163 As String = "{0}が見つかりませんでした。"
    ''' <summary>
    ''' Four arguments: the allowed width and height, then the image's actual width and height.
    ''' Callers must pass them in that order to match the "×" pairs.
    ''' </summary>
    Public Const MSG_W0164 As String = "画像サイズが規定の{0}×{1}ピクセルを超えている（{2}×{3}）ため、画像を縮小して読み込みます。"
    Public Const MSG_W0165 As String = "{0}が読み込まれていません。"
    Public Const MSG_W0166 As String = "読込文書内にWordのコメントが存在します。" & vbCrLf & _
                                        "（コメントは読込時に削除されます。）"
    Public Const MSG_W0167 As String = "読込文書内にテキストを含むWord図形が存在します。" & vbCrLf & _
                                        "（テキスト情報は読込時に削除されます。）"

    Public Const MSG_W0200 As String = "キーワード間チェックを行う場合、キーワードは2つ以上設定してください。"
    Public Const MSG_W0201 As String = "キーワード「{0}」は対象文章内に見つかりません。"
    Public Const MSG_W0202 As String = "キーワード「{0}」と「{1}」との間隔が{2}文字を超えています（{3}文字）。"

    Public Const MSG_W0300 As String = "選択した{0}を削除しますか？"
    Public Const MSG_W0301 As String = "{0}の包袋を削除しますか？" & vbCrLf & _
                                        "（包袋内の書類はすべて削除されます。）"

    ''' <summary>
    ''' {0} is used twice, as the label and inside the trailing parenthesis. The arguments are
    ''' label, limit, actual number. The text ends in a question, so it needs a type that offers
    ''' Cancel.
    ''' </summary>
    Public Const MSG_W0400 As String = "{0}番号が{1}を超えています（{0}番号：{2}）。" & vbCrLf & _
                                       "よろしいですか？"

    Public Const MSG_W0500 As String = "対象のファイルが存在しません。"

    Public Const MSG_W0600 As String = "符号「{0}」が図面データに登録されていません。"

    Public Const MSG_W0700 As String = "請求項{0}内に、対象の数値範囲が見つかりませんでした。"
    Public Const MSG_W0701 As String = "明細書内の符号情報を検出できませんでした。" & vbCrLf & _
                                        "図面上の符号と比較するため、明細書内には符号を記載してください。"
    Public Const MSG_W0800 As String = "図面上の符号情報を編集・チェックする場合、すべての符号ラベルを図面上に表示してください。"

    ''' <summary>
    ''' {0} is the line number of the offending row. The three messages differ only in which rule
    ''' was broken.
    ''' </summary>
    Public Const MSG_W1000 As String = "（{0}行目）符号と説明の間はスペースで区切ってください。"
    Public Const MSG_W1001 As String = "（{0}行目）符号の範囲（～の部分）の設定が適切ではありません。"
    Public Const MSG_W1002 As String = "（{0}行目）符号には英数字を使用してください。"
    Public Const MSG_W1100 As String = "{0}の取得に失敗しました。"
    Public Const MSG_W1101 As String = "エラーにより処理が中断されました。"
    Public Const MSG_W1102 As String = "タイムアウトにより処理が中断されました。"
    Public Const MSG_W1103 As String = "対象のデータが見つからないため処理が中断されました。"
    Public Const MSG_W1104 As String = "不正な値のため処理が中断されました。"
    Public Const MSG_W1105 As String = "サイトの要求により処理が中断されました。"
    Public Const MSG_W1106 As String = "サイト側の問題により処理が中断されました。"
    Public Const MSG_W1107 As String = "該当する文書を取得できないため処理が中断されました。"
    Public Const MSG_W1108 As String = "キャンセル操作により処理が中断されました。"
    Public Const MSG_W1109 As String = "サイトの稼働時間外のため処理が中断されました。"
    Public Const MSG_W1110 As String = "検索条件に一致する箇所が見つかりませんでした。" & vbCrLf & _
                                       "検索対象の変更やシソーラス設定をお試しください。"
    Public Const MSG_W1111 As String = "キーワードを検出できません。"

    Public Const MSG_W1120 As String = "取得できなかった文献があります。"
    Public Const MSG_W1121 As String = "対象の文献が取得できませんでした。"
    Public Const MSG_W1122 As String = "対象の引用文献がpdf形式のため、該当箇所を直接表示することができません。"
    Public Const MSG_W1123 As String = "以下の書類が取得できませんでした。"
    Public Const MSG_W1124 As String = "{0}は取得できませんでした。"
    Public Const MSG_W1125 As String = "取得できなかった書類があります。"
    Public Const MSG_W1126 As String = "書類を取得できませんでした。"

    ''' <summary>
    ''' {0} is the application number given when loading and {1} is the one found in the document.
    ''' The closing question needs a button set with a No or Cancel choice.
    ''' </summary>
    Public Const MSG_W1200 As String = "書類に記載されている出願番号が、指定した出願番号と異なります。" & vbCrLf & _
                                       "読込時指定出願番号：{0}" & vbCrLf & _
                                       "書類記載の出願番号：{1}" & vbCrLf & _
                                       "書類記載の出願番号のデータとして読込ますか？"

    Public Const MSG_W1300 As String = "本願より請求項を読み込めません。"
    Public Const MSG_W1301 As String = "テキスト形式の引用文献がありません。"
    Public Const MSG_W1302 As String = "変更された構成要素のクレームチャートの内容は失われます。" & vbCrLf & _
                                        "よろしいですか？"
    Public Const MSG_W1310 As String = "本願が読み込まれていません。"
    Public Const MSG_W1311 As String = "対象の{0}画面を手前に表示してください。"

    Public Const MSG_W1400 As String = "属性設定済みの領域と設定対象キーワードの領域が交差するため、処理を行うことができません。"

    Public Const MSG_W1500 As String = "対象のHTMLファイルが見つかりませんでした。"
    Public Const MSG_W1501 As String = "ファイル「{0}」は対象文書ではないため、スキップします。"
    Public Const MSG_W1502 As String = "ファイル「{0}」から{1}が検出されませんでしたので、スキップします。"

    ''' <summary>
    ''' {0} names the missing setting. MSG_W2005 takes the folder, the database file and the
    ''' expected folder name as its three arguments.
    ''' </summary>
    Public Const MSG_W2000 As String = "{0}が設定されていません。" & vbCrLf & _
                                       "データベースファイルを任意の場所に新規作成してください。"
    Public Const MSG_W2001 As String = "対象の引用文献はテキスト形式ではありません。"
    Public Const MSG_W2002 As String = "検索キーワードを含む段落が見つかりませんでした。"
    Public Const MSG_W2003 As String = "見つかりませんでした。"
    Public Const MSG_W2004 As String = "{0}まで検索しました。"
    Public Const MSG_W2005 As String = "画像フォルダ「{0}」が存在しません。" & vbCrLf & _
                                        "データベースファイルの移動または名前変更を行った場合には、DBファイル「{1}」と同じ場所に「{2}」フォルダを移動または名前変更してください。"
    ''' <summary>
    ''' {0} is the total count and {1} is the number that failed.
    ''' </summary>
    Public Const MSG_W2500 As String = "{0}件中{1}件の書類の変換ができませんでした。"
    Public Const MSG_W2501 As String = "{0}件中{1}件のファイルが文書データとして取込できませんでした。"


    Public Const MSG_W3000 As String = "【{0}】が入力されていません。"
    Public Const MSG_W3001 As String = "選択された段落に入力がありません。"

    Public Const MSG_W4000 As String = "参照しているExcelファイル内に「{0}」という項目が見つかりません。"
    Public Const MSG_W4001 As String = "データが存在しません。"

    ''' <summary>
    ''' These long notices end by asking whether to continue. They fit WQUERY, which shows a warning
    ''' icon with OK/Cancel and defaults to Cancel; WAR would show only OK.
    ''' </summary>
    Public Const MSG_W5000 As String = "以下の場合、図面より正しく符号が抽出できないことがあります。" & vbCrLf & _
                                        "・図面上の符号が正方向でない場合" & vbCrLf & _
                                        "・図面画像がグレースケールの場合" & vbCrLf & _
                                        "・図面上の符号文字が不鮮明の場合" & vbCrLf & _
                                        "・符号にアルファベット小文字を含む場合" & vbCrLf & _
                                        "・符号文字が小さすぎる場合" & vbCrLf & vbCrLf & _
                                        "処理を続けますか？"

    Public Const MSG_W5001 As String = "以下の場合、表より正しく数値が抽出できないことがあります。" & vbCrLf & _
                                        "・表の向きが正方向でない場合" & vbCrLf & _
                                        "・表画像がグレースケールの場合" & vbCrLf & _
                                        "・表上の数値が不鮮明の場合" & vbCrLf & _
                                        "・数値の後に単位や記号等の文字が続く場合" & vbCrLf & _
                                        "・数値文字が小さすぎる場合" & vbCrLf & vbCrLf & _
                                        "処理を続けますか？"
    Public Const MSG_W5002 As String = "以下の場合、化学式より正しく記号が抽出できないことがあります。" & vbCrLf & _
                                       "・化学式の向きが正方向でない場合" & vbCrLf & _
                                       "・化学式画像がグレースケールの場合" & vbCrLf & _
                                       "・化学式上の記号が不鮮明の場合" & vbCrLf & _
                                       "・記号の文字が小さすぎる場合" & vbCrLf & vbCrLf & _
                                       "処理を続けますか？"

    Public Const MSG_W6000 As String = "符号・名称が抽出されていません。" & vbCrLf & _
                                        "よろしいですか？"
    Public Const MSG_W6001 As String = "１つの名称に、複数の符号が付されています。" & vbCrLf & vbCrLf & _
                                        "符号を併記（例えば「１０、２０」）するか、" & vbCrLf & _
                                        "名称１つに対し、１つの符号を付して下さい。"

    Public Const MSG_W8001 As String = "読み込んだ文章内に上付・下付文字が存在する場合、本文中に正しく反映されない場合があります。"
    ''' <summary>
    ''' {0} names the image being processed. Like the W500x notices, it ends in a continue question.
    ''' </summary>
    Public Const MSG_W8002 As String = "グレースケールの画像より符号を抽出しようとしています。" & vbCrLf & _
                                       "（{0}）" & vbCrLf & _
                                       "グレースケールの場合、精度が低下する可能性があります。" & vbLf & _
                                       "処理を続けますか？"

    ''' <summary>
    ''' Connectivity and text-analysis engine failures; none of them takes arguments.
    ''' </summary>
    Public Const MSG_W8500 As String = "インターネットに接続できません。"
    Public Const MSG_W8501 As String = "インターネット接続時、エラーが発生しました。"
    Public Const MSG_W8600 As String = "文章診断を実行できませんでした。文章診断エンジンおよびJavaランタイムがインストールされていることを確認してください。"
    Public Const MSG_W8601 As String = "文章診断エンジン内エラーのため、文章診断項目のチェックを中断します。" & vbCrLf & _
                                       "このエラー表示が続く場合は、大変お手数ですが、弊社までご連絡をお願い申し上げます。" & vbCrLf & _
                                       "サンプルソフト株式会社" & vbCrLf & _
                                       "e-mail:support@sample-soft.example"

    ''' <summary>
    ''' Trial and licence end notices with no placeholders. They are paired with TITLE_W9001 and
    ''' TITLE_W9003.
    ''' </summary>
    Public Const MSG_W9001 As String = "試用期間が終了しているため、ご利用頂けません。"
    Public Const MSG_W9003 As String = "ご利用期間が終了しました。" & vbCrLf & _
                                       "ご利用を継続頂ける場合は、弊社までご連絡をお願い申し上げます。" & vbCrLf & _
                                       "サンプルソフト株式会社" & vbCrLf & _
                                       "e-mail:support@sample-soft.example"

    ''' <summary>
    ''' Captions for the error family. ShowErr uses TITLE_E0000, TITLE_E0001 and TITLE_E0002 for the
    ''' file-related exception types, and TITLE_E9999 for everything else.
    ''' </summary>
    Public Const TITLE_E0000 As String = "ファイル形式不正"
    Public Const TITLE_E0001 As String = "ファイルなし"
    Public Const TITLE_E0002 As String = "ファイル使用中"
    Public Const TITLE_E0003 As String = "フォルダなし"
    Public Const TITLE_E9000 As String = "エラー"
    Public Const TITLE_E9999 As String = "システムエラー"

    ''' <summary>
    ''' Each of these takes the path or item as {0}, on a second line in full-width parentheses.
    ''' </summary>
    Public Const MSG_E0000 As String = "ファイル形式が正しくありません。" & vbCrLf & "（{0}）"
    Public Const MSG_E0001 As String = "ファイルが見つかりません。" & vbCrLf & "（{0}）"
    Public Const MSG_E0002 As String = "ファイルへのアクセスが拒否されました。" & vbCrLf & "（{0}）"
    Public Const MSG_E0003 As String = "タイムアウトが発生しました。"
    Public Const MSG_E0004 As String = "フォルダが見つかりません。" & vbCrLf & "（{0}）"
    Public Const MSG_E0005 As String = "PDF内のデータを抽出することができませんでした。" & vbCrLf & "（{0}）"
    Public Const MSG_E0006 As String = "元のファイルが見つかりません。" & vbCrLf & "（{0}）"


    Public Const MSG_E1000 As String = "書類作成時にエラーが発生しました。"
    Public Const MSG_E4000 As String = "データチェック時にエラーが発生しました。"
    Public Const MSG_E4001 As String = "データ登録時にエラーが発生しました。"

    ''' <summary>
    ''' Generic system error text with no placeholders. ShowErr shows it for unrecognised
    ''' exceptions, and also when its own handling throws.
    ''' </summary>
    Public Const MSG_E9999 As String = "システムエラーが発生しました。" & vbCrLf & _
                                       "大変お手数ですが、弊社までご連絡をお願い申し上げます。" & vbCrLf & _
                                       "サンプルソフト株式会社" & vbCrLf & _
                                       "e-mail:support@sample-soft.example"
#End Region

#Region "共通メソッド"
    ''' <summary>
    ''' Passes Nothing as the owner. TypeOf Nothing Is Form is False, so the call always takes the
    ''' non-Form branch of the main overload.
    ''' </summary>
    Public Overloads Shared Function ShowMsg(ByVal msgType As MSG_TYPE, ByVal strTitle As String, ByVal strMsg As String, ByVal ParamArray args As String()) As DialogResult
        Return ShowMsg(Nothing, msgType, strTitle, strMsg, args)
    End Function


    ''' <summary>
    ''' Builds and shows a modal message box and returns the button the user pressed. For INF, WAR
    ''' and ERR the result is always OK. For the query types the caller must check the result
    ''' against the buttons that match its MSG_TYPE.
    ''' </summary>
    Public Overloads Shared Function ShowMsg(ByVal wOwner As System.Windows.Forms.IWin32Window, ByVal msgType As MSG_TYPE, ByVal strTitle As String, ByVal strMsg As String, ByVal ParamArray args As String()) As DialogResult
        ' Defaults are OK, no icon and the first button. INF and WAR change only the icon, so they
        ' keep OK and Button1.
        Dim msgBtn As MessageBoxButtons = MessageBoxButtons.OK
        Dim msgIcon As MessageBoxIcon = MessageBoxIcon.None
        Dim msgDefaultBtn As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1

        ' Placeholders are filled before anything is shown. Reassigning the ByVal parameter leaves
        ' the caller's string untouched. With no args, ParamArray supplies an empty array rather
        ' than Nothing.
        strMsg = clsUtil.GetStringFormat(strMsg, args)

        Select Case msgType
            Case MSG_TYPE.INF
                msgIcon = MessageBoxIcon.Asterisk
            Case MSG_TYPE.WAR
                msgIcon = MessageBoxIcon.Exclamation
            Case MSG_TYPE.QUERY
                msgIcon = MessageBoxIcon.Question
                msgBtn = MessageBoxButtons.OKCancel
                ' Button2 is Cancel in OKCancel, so pressing Enter does not confirm the action by
                ' accident.
                msgDefaultBtn = MessageBoxDefaultButton.Button2
            Case MSG_TYPE.QUERY_YN
                msgIcon = MessageBoxIcon.Question
                msgBtn = MessageBoxButtons.YesNo
                ' Button2 is No in YesNo.
                msgDefaultBtn = MessageBoxDefaultButton.Button2
            Case MSG_TYPE.QUERY_YNC
                msgIcon = MessageBoxIcon.Question
                msgBtn = MessageBoxButtons.YesNoCancel
                ' Button3 is Cancel in YesNoCancel, so Enter neither saves nor discards.
                msgDefaultBtn = MessageBoxDefaultButton.Button3
            Case MSG_TYPE.WQUERY
                msgIcon = MessageBoxIcon.Exclamation
                msgBtn = MessageBoxButtons.OKCancel
                msgDefaultBtn = MessageBoxDefaultButton.Button2
            ' Covers ERR and any integer cast to MSG_TYPE that has no case above. Buttons stay OK.
            Case Else
                msgIcon = MessageBoxIcon.Error
        End Select

        ' Only a real Form gets the restore-and-activate handling. Any other IWin32Window, or
        ' Nothing, goes straight to the last branch.
        If TypeOf wOwner Is Form Then
            Dim frm As Form = CType(wOwner, Form)

            ' A closed or hidden form cannot sensibly own the box, so the dialog is shown without
            ' an owner instead.
            If clsUtil.IsFormClosed(frm) OrElse Not frm.Visible Then
                ShowMsg = MessageBox.Show(strMsg, strTitle, msgBtn, msgIcon, msgDefaultBtn)
            Else
                ' Restoring a minimised owner and activating it first makes the modal box appear
                ' over a visible window rather than behind the taskbar entry.
                If frm.WindowState = FormWindowState.Minimized Then
                    frm.WindowState = FormWindowState.Normal
                End If
                frm.Activate()

                ' Assigning to the function name sets the return value. Each branch assigns it
                ' exactly once.
                ShowMsg = MessageBox.Show(frm, strMsg, strTitle, msgBtn, msgIcon, msgDefaultBtn)
            End If
        Else
            ' Reached for Nothing or for a non-Form window handle; MessageBox.Show accepts a
            ' Nothing owner.
            ShowMsg = MessageBox.Show(wOwner, strMsg, strTitle, msgBtn, msgIcon, msgDefaultBtn)
        End If
    End Function


    ''' <summary>
    ''' Forwards with no owner window, which ends in an unowned message box.
    ''' </summary>
    Public Overloads Shared Sub ShowErr(ByVal strFuncName As String, ByVal ex_ As Exception)
        ShowErr(Nothing, strFuncName, ex_)
    End Sub


    ''' <summary>
    ''' Turns an exception into a dialog. The six listed custom types are matched by exact type with
    ''' Is, so a subclass of one of them does not match and falls to the generic branch. Matched
    ''' types show their own Message under a fitting title and are not logged. Everything else
    ''' writes ex_.ToString, with strFuncName, to clsLog and shows MSG_E9999. If ex_ is Nothing,
    ''' GetType throws and the Catch shows the generic error without logging.
    ''' </summary>
    Public Overloads Shared Sub ShowErr(ByVal wOwner As System.Windows.Forms.IWin32Window, ByVal strFuncName As String, ByVal ex_ As Exception)
        Try

            ' A missing database is reported under the "file not found" caption, alongside
            ' FileNotFoundException.
            If ex_.GetType() Is GetType(clsPatStory_Exception.MDBNotFoundException) Then
                ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E0001, ex_.Message)
            ElseIf ex_.GetType() Is GetType(clsPatStory_Exception.MDBLockedException) Then
                ' A locked database is the only case shown as a warning rather than an error.
                ShowMsg(wOwner, MSG_TYPE.WAR, TITLE_W0000, ex_.Message)
            ElseIf ex_.GetType() Is GetType(clsPatStory_Exception.FileNotAvailableException) Then
                ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E0000, ex_.Message)
            ElseIf ex_.GetType() Is GetType(clsPatStory_Exception.ExcelNotAvailableException) Then
                ' Excel unavailability shares the invalid file format caption with
                ' FileNotAvailableException.
                ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E0000, ex_.Message)
            ElseIf ex_.GetType() Is GetType(clsPatStory_Exception.FileNotFoundException) Then
                ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E0001, ex_.Message)
            ElseIf ex_.GetType() Is GetType(clsPatStory_Exception.FileUsingOtherProcessException) Then
                ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E0002, ex_.Message)
            Else
                ' The full ToString, which includes the stack trace, goes to the log. The user
                ' sees only the fixed system error text, never the exception's message.
                Dim strLogMsg As String = clsLog.WriteLog(strFuncName, clsLog.ERR_LEVEL.ERR, ex_.ToString)
                ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E9999, MSG_E9999)
            End If

        Catch ex As Exception
            ' Any failure while classifying, logging or showing the first dialog ends here. The
            ' user still gets the generic error, but nothing is logged on this path.
            ShowMsg(wOwner, MSG_TYPE.ERR, TITLE_E9999, MSG_E9999)
        End Try

    End Sub
#End Region

End Class

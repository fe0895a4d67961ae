''' <summary>コントロールの入力内容に対する共通入力チェック処理を提供する
''' </summary>
Public Class clsCheckCtrl

   ''' <summary>コンボボックスのチェックデータ種別
   ''' </summary>
   Public Enum COMBOBOX_CHECK_DATA
      ''' <summary>
      ''' Chooses which combo box property ChkComboBoxNotNull reads: VALUE reads SelectedValue, ITEM
      ''' reads SelectedItem, TEXT reads the typed text.
      ''' </summary>
      VALUE = 0
      ITEM = 1
      TEXT = 2
   End Enum

   ''' <summary>テキストボックスの入力有無をチェックする
   ''' </summary>
   ''' <param name="txtItem">チェック対象のテキストボックス</param>
   ''' <param name="strItem">エラーメッセージに使用する入力項目名称</param>
   ''' <param name="atabPage">エラー発生時にアクティブにするタブページ一覧（なければ指定しない）</param>
   ''' <returns>True:入力内容 False:入力エラー</returns>
   Public Shared Function ChkTextBoxNotNull(ByVal txtItem As System.Windows.Forms.TextBox,
                                            ByVal strItem As String, ParamArray atabPage() As System.Windows.Forms.TabPage) As Boolean
      '項目名末尾のコロンを削除する
      strItem = RemoveItemSymbol(strItem)

      '前後のスペースを削除
      Dim strText As String = Trim("" & txtItem.Text)
      ' The trimmed text is written back to the box, so the caller sees the normalized input and a
      ' blank-only entry fails as empty.
      txtItem.Text = strText

      If strText = "" Then
         ' ShowInputErr always returns False, so the error branch returns the check result
         ' directly.
         Return ShowInputErr(txtItem, "「{0}」を入力してください。", atabPage, strItem)
      Else
         Return True
      End If
   End Function

   ''' <summary>コンボボックスの選択有無をチェックする
   ''' </summary>
   ''' <param name="cboItem">チェック対象のコンボボックス</param>
   ''' <param name="cbcData">コンボボックスのデータ種別</param>
   ''' <param name="strItem">エラーメッセージに使用する入力項目名称</param>
   ''' <param name="atabPage">エラー発生時にアクティブにするタブページ一覧（なければ指定しない）</param>
   ''' <returns>True:入力内容 False:入力エラー</returns>
   Public Shared Function ChkComboBoxNotNull(ByVal cboItem As System.Windows.Forms.ComboBox,
                                             ByVal cbcData As COMBOBOX_CHECK_DATA,
                                             ByVal strItem As String, ParamArray atabPage() As System.Windows.Forms.TabPage) As Boolean
      Dim strCbo As String = ""

      '項目名末尾のコロンを削除する
      strItem = RemoveItemSymbol(strItem)

      '選択アイテムの取得および前後のスペースを削除
      Select Case cbcData
         Case COMBOBOX_CHECK_DATA.ITEM
            ' Prefixing "" turns a Nothing selection into an empty string, so having no selection
            ' counts as empty.
            strCbo = Trim("" & cboItem.SelectedItem)
         Case COMBOBOX_CHECK_DATA.VALUE
            ' Unlike the other two cases, the selected value is not trimmed.
            strCbo = "" & cboItem.SelectedValue
         Case COMBOBOX_CHECK_DATA.TEXT
            strCbo = Trim("" & cboItem.Text)
      End Select

      '入力チェックを行う
      If strCbo = "" Then
         ' Only the TEXT case uses the "enter" wording, because that text is typed; the ITEM and
         ' VALUE cases use the "select" wording.
         If cbcData = COMBOBOX_CHECK_DATA.TEXT Then
            Return ShowInputErr(cboItem, "「{0}」を入力してください。", atabPage, strItem)
         Else
            Return ShowInputErr(cboItem, "「{0}」を選択してください。", atabPage, strItem)
         End If
      Else
         Return True
      End If
   End Function

   ''' <summary>テキストボックスの数値入力チェックを行う
   ''' </summary>
   ''' <param name="txtItem">対象のテキストボックス</param>
   ''' <param name="blnIgnoreNull">True:空の入力を容認する False:空の入力を許容しない</param>
   ''' <param name="decMinLimit">入力可能な最小値 省略した場合下限なし</param>
   ''' <param name="decMaxLimit">入力可能な最大値 省略した場合上限なし</param>
   ''' <param name="intDigits">小数点以下桁数(任意)</param>
   ''' <param name="blnCurrency">True:テキストボックスに表示する値に3桁区切りを入れる False:入れない 省略可能（省略した場合入れない）</param>
   ''' <param name="strItem">入力項目名（エラーメッセージ中の「{0}」に埋め込まれる）</param>
   ''' <param name="atabPage">エラー発生時にアクティブにするタブページの一覧</param>
   ''' <returns>True:入力内容 False:入力エラー</returns>
   Public Shared Function ChkTextBoxNumeric(ByVal txtItem As System.Windows.Forms.TextBox,
                                            ByVal blnIgnoreNull As Boolean, ByVal decMinLimit As Decimal, ByVal decMaxLimit As Decimal,
                                            ByVal intDigits As Integer, ByVal blnCurrency As Boolean,
                                            ByVal strItem As String, ParamArray atabPage() As System.Windows.Forms.TabPage) As Boolean
      Dim strInput As String = ""
      Dim decVal As Decimal
      Dim objVal As Object
      Dim strFmt As String

      Try
         '項目名末尾のコロンを削除する
         strItem = RemoveItemSymbol(strItem)

         '入力内容取得
         strInput = Trim("" & txtItem.Text)
         ' The trimmed input is written back before the empty check runs, so ChkTextBoxNotNull
         ' sees the same text.
         txtItem.Text = strInput

         '入力内容チェック
         If blnIgnoreNull = True Then          'Nullチェックを行わない場合
            ' When empties are allowed, an empty box returns True at once, without any range check
            ' or reformatting.
            If strInput = "" Then
               Return True
            End If
         Else                                  'Nullチェックを行う場合
            ' When empties are not allowed, ChkTextBoxNotNull has already shown the error, focused
            ' the box and opened the tabs, so only False is returned here.
            If ChkTextBoxNotNull(txtItem, strItem, atabPage) = False Then
               Return False
            End If
         End If

         If IsNumeric(strInput) Then
            'decimal型に再設定
            objVal = CDbl(strInput) - 0

            ' The input is converted through CDbl and compared with the Decimal limits; for
            ' example, with limits 0 to 100, "150" fails the next test and the message reads that
            ' it must be 100 or less.
            If objVal < decMinLimit Then
               Return ShowInputErr(txtItem, "「{0}」は{1}以上の数値で入力してください。", atabPage, strItem, decMinLimit)
            End If

            If objVal > decMaxLimit Then
               Return ShowInputErr(txtItem, "「{0}」は{1}以下の数値で入力してください。", atabPage, strItem, decMaxLimit)
            End If

            '少数点以下桁数の切捨て
            decVal = clsUtil.Round(objVal, intDigits)

            ' With blnCurrency True and intDigits 2, the format built here and below is
            ' "#,##0.00", so 1234.5 is shown as "1,234.50" where a comma is the group separator.
            If blnCurrency Then
               strFmt = "#,##0"
            Else
               strFmt = "0"
            End If

            ' For zero or negative intDigits no decimal part is added, so only the integer pattern
            ' is used.
            If intDigits > 0 Then
               strFmt = strFmt & "." & New String("0", intDigits)
            End If

            '数値 → 書式に変換
            strInput = Format(decVal, strFmt)

            ' The rounded, formatted value replaces the user's text, so a valid entry is also
            ' normalized in place.
            txtItem.Text = strInput

            Return True
         Else
            Return ShowInputErr(txtItem, "「{0}」は数値で入力してください。", atabPage, strItem)
         End If
      Catch Ex As OverflowException
         ' An OverflowException raised during conversion or comparison is reported as an input
         ' error instead of being passed on to the caller.
         Return ShowInputErr(txtItem, "「{0}」がオーバーフローしました。", atabPage, strItem)
      End Try
   End Function

   ''' <summary>テキストボックスの日付入力チェックを行う
   ''' </summary>
   ''' <param name="txtItem">対象のテキストボックス</param>
   ''' <param name="strFmt">表示形式</param>
   ''' <param name="blnIgnoreNull">True:空の入力を容認する False:空の入力を許容しない</param>
   ''' <param name="strItem">入力項目名（エラーメッセージ中の「{0}」に埋め込まれる）</param>
   ''' <param name="atabPage">エラー発生時にアクティブにするタブページの一覧</param>
   ''' <returns>True:入力内容 False:入力エラー</returns>
   Public Shared Function ChkTextBoxDate(ByVal txtItem As System.Windows.Forms.TextBox, ByVal strFmt As String,
                                         ByVal blnIgnoreNull As Boolean, ByVal strItem As String, ParamArray atabPage() As System.Windows.Forms.TabPage) As Boolean
      Dim strDate As String = ""

      '項目名末尾のコロンを削除する
      strItem = RemoveItemSymbol(strItem)

      '日付文字列取得
      strDate = clsUtil.GetFormatDate(txtItem.Text, strFmt, False, False)
      ' The result of clsUtil.GetFormatDate replaces the box text before the empty check, so the
      ' empty check and IsDateValue both test that result.
      txtItem.Text = strDate

      '入力内容チェック
      If blnIgnoreNull = True Then
         ' When empties are allowed, an empty result returns True without the date validity check.
         If strDate = "" Then
            Return True
         End If
      Else
         If ChkTextBoxNotNull(txtItem, strItem, atabPage) = False Then
            Return False
         End If
      End If

      '日付書式チェック
      If clsUtil.IsDateValue(strDate) Then
         ' clsUtil.IsDateValue makes the final decision on whatever string GetFormatDate produced.
         Return True
      Else
         Return ShowInputErr(txtItem, "「{0}」が日付として認識されません。", atabPage, strItem)
      End If
   End Function

   ''' <summary>入力エラー時の処理を行う
   ''' </summary>
   ''' <param name="ctrItem">入力エラーとなったコントロール</param>
   ''' <param name="strMsg">エラーメッセージ</param>
   ''' <param name="atabPage">アクティブにするタブページ</param>
   ''' <param name="args">エラーメッセージの置換対象引数</param>
   ''' <returns>常にFalse</returns>
   Private Shared Function ShowInputErr(ByVal ctrItem As System.Windows.Forms.Control,
                                        ByVal strMsg As String,
                                        ByVal atabPage() As System.Windows.Forms.TabPage,
                                        ByVal ParamArray args() As String) As Boolean
      'エラーメッセージ通知
      clsPatStory_Msg.ShowMsg(ctrItem.FindForm(), clsPatStory_Msg.MSG_TYPE.WAR, "入力エラー", strMsg, args)

      ' Each listed page is selected in its parent TabControl in the order given; an empty list
      ' skips the loop.
      For Each tpItem As TabPage In atabPage
         CType(tpItem.Parent, TabControl).SelectedTab = tpItem
      Next

      '該当コントロールにフォーカスセット
      ctrItem.Focus()

      'テキストボックスならば全選択
      If ctrItem.GetType Is GetType(System.Windows.Forms.TextBox) Then
         ' The type test is exact, so a class derived from TextBox gets focus but no select-all.
         CType(ctrItem, System.Windows.Forms.TextBox).SelectAll()
      End If

      Return False
   End Function

   ''' <summary>入力項目名称から末尾のコロンを削除する
   ''' </summary>
   ''' <param name="strItem">入力項目名称</param>
   ''' <returns>コロンを削除した文字列</returns>
   Public Shared Function RemoveItemSymbol(ByVal strItem As String) As String
      ' Line breaks are removed first, so a label written across several lines becomes a single
      ' line in the message.
      Dim strItemTemp As String = System.Text.RegularExpressions.Regex.Replace("" & strItem, "[\r\n]", "")
      ' A trailing half-width or full-width colon and any whitespace after it are stripped, so
      ' "Name:\r\n" becomes "Name".
      Return System.Text.RegularExpressions.Regex.Replace("" & strItemTemp, "[:：]\s*$", "")
   End Function
End Class

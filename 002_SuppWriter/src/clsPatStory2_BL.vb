' Shows figure and table images in a scrolling panel with zoom and rotation, builds matching zoom
' menus and combo boxes, gathers sampled sign names across document items, and answers
' claim-dependency queries through the nested ClaimCheck class. Every public SetpicImage overload
' funnels into one private worker, which picks a bitmap through GetDisplayImage, scales it by the
' image's ShowRatio and sizes the PictureBox. A ShowRatio of 0 means fit to panel, and
' GetFigureZoomRatioList supplies the ratios that the menus and combo box offer. The shared
' HilightTableNum flag changes how tables are drawn. GetSampledSignNameList handles the SIGN
' chapter before other items and merges every sign through AddSampledSignName.
Imports System.Text.RegularExpressions
Imports SuppWriter.clsPatStory_DocCommon

Partial Public Class clsPatStory2_BL

	''' <summary>
	''' Name of the capture group in ABOVE_MENTIONED_PATTERN; the two must stay in step.
	''' </summary>
	Public Const GROUP_ABOVE As String = "ABOVE"
	''' <summary>
	''' Matches the referential prefixes as a named group; 当該 is listed before 該 so the
	''' two-character form wins when both could match at the same position.
	''' </summary>
	Public Const ABOVE_MENTIONED_PATTERN As String = "(?<ABOVE>前記|上記|前述|上述|当該|該)"
	''' <summary>
	''' Ideographic comma, halfwidth ideographic comma, fullwidth comma and ASCII comma.
	''' </summary>
	Private Const COMMA_PTN As String = "[、､，,]"
	''' <summary>
	''' Anchored at the start: strips one 第N (or 第N の) ordinal, optionally followed by a connector
	''' and a second ordinal; e.g. "第1及び第2の把持部" loses "第1及び第2の" and leaves "把持部".
	''' </summary>
	Private Const ORDINAL_AND_OR_PTN As String = "^第(\d+|[一二三四五六七八九十])の?(([,，､、～]|および|及び|ないし|乃至|または|又は|もしくは|若しくは|あるいは|或いは|或は)第(\d+|[一二三四五六七八九十])の?)?"
	Public Const BATCH_CHECK_MARK_SIGN_NAME As String = "###SIGN_NAME###"

	''' <summary>
	''' Process-wide setting read by GetDisplayImage; when True, table images are drawn with
	''' GetDisplayImage(True) and any HilightTextColor passed to SetpicImage is ignored for them.
	''' </summary>
	Private Shared _HilightTableNum As Boolean = False
	Public Shared Property HilightTableNum As Boolean
		Get
			Return _HilightTableNum
		End Get
		Set(ByVal value As Boolean)
			_HilightTableNum = value
		End Set
	End Property

	''' <summary>
	''' Concatenating with "" turns Nothing into an empty string before Regex.Replace; e.g.
	''' "1,234、5" becomes "12345".
	''' </summary>
	Public Shared Function GetTextWithoutComma(ByVal strText As String) As String
		GetTextWithoutComma = Regex.Replace("" & strText, COMMA_PTN, "")
	End Function

	''' <summary>
	''' Public entry point; intRatio -1 keeps the image's stored ShowRatio, and the two overloads
	''' below fix rotation to None and ratio to -1.
	''' </summary>
	Public Shared Sub SetpicImage(
	ByVal pnlImage As Panel,
	ByVal picImage As PictureBox,
	ByVal img As ImageInfo,
	Optional ByVal rot As SuppWriter.clsPatStory_Common_BL.IMAGE_ROTATION = SuppWriter.clsPatStory_Common_BL.IMAGE_ROTATION.None,
	Optional ByVal intRatio As Integer = -1)
		SetpicImage(pnlImage, picImage, img, rot, intRatio, Nothing, Nothing)
	End Sub
	Public Shared Sub SetpicImage(
	ByVal pnlImage As Panel,
	ByVal picImage As PictureBox,
	ByVal img As ImageInfo,
	ByVal htc As clsPatStory_Common_BL.HilightTextColor)
		SetpicImage(pnlImage, picImage, img, clsPatStory_Common_BL.IMAGE_ROTATION.None, -1, htc, Nothing)
	End Sub

	Public Shared Sub SetpicImage(
	ByVal pnlImage As Panel,
	ByVal picImage As PictureBox,
	ByVal img As ImageInfo,
	ByVal arec() As Rectangle)
		SetpicImage(pnlImage, picImage, img, clsPatStory_Common_BL.IMAGE_ROTATION.None, -1, Nothing, arec)
	End Sub

	''' <summary>
	''' Worker for all overloads: rotate, fetch the display bitmap, scale it by ShowRatio, then
	''' either stretch it to fit the panel (ratio 0) or let the PictureBox AutoSize to it.
	''' </summary>
	Private Shared Sub SetpicImage(
	ByVal pnlImage As Panel,
	ByVal picImage As PictureBox,
	ByVal img As ImageInfo,
	ByVal rot As SuppWriter.clsPatStory_Common_BL.IMAGE_ROTATION,
	ByVal intRatio As Integer,
	ByVal htc As clsPatStory_Common_BL.HilightTextColor,
	Optional ByVal arec() As Rectangle = Nothing)

		Dim blnApplyZoom As Boolean = False
		Dim dblRatio As Double
		Dim ptPos As New Point(0, 0)

		Try
			' Layout is suspended and the old image cleared first; an early Exit Sub still runs
			' Finally, so layout resumes and the scroll position goes back to the origin because
			' ptPos is still (0,0).
			pnlImage.SuspendLayout()
			picImage.Image = Nothing
			If img Is Nothing Then Exit Sub

			' A rotation counts as a zoom change, so the saved scroll position is reset further
			' down.
			If rot <> clsPatStory_Common_BL.IMAGE_ROTATION.None Then
				blnApplyZoom = True
				img.RotateDisplayAngle(rot)
			End If

			Using bmp As Bitmap = GetDisplayImage(img, htc, arec)

				'※Usingブロックの外でbmp.Disposeすると異常終了する場合あり

				If bmp Is Nothing Then Exit Sub

				' An explicit ratio resets the position only when it differs from the stored
				' ShowRatio, which is then overwritten.
				If intRatio >= 0 Then
					'指定された倍率を適用
					blnApplyZoom = Not (intRatio = img.ShowRatio)
					img.ShowRatio = intRatio
				Else
					'それぞれの図による現在の倍率を適用
					intRatio = img.ShowRatio
				End If

				'倍率を適用する場合
				If intRatio = 0 Then
					dblRatio = 1.0
				Else
					dblRatio = img.ShowRatio / 100
				End If

				If blnApplyZoom = True Then
					'回転or倍率変更の場合は表示位置リセット
					img.Position = New Point(0, 0)
				End If

				' Read after a possible reset; kept outside the Using so Finally can apply it to
				' AutoScrollPosition after ResumeLayout.
				ptPos = img.Position

				'倍率変更
				Dim bmp2 As New Bitmap(bmp, CInt(Math.Floor(bmp.Width * dblRatio)), CInt(Math.Floor(bmp.Height * dblRatio)))

				If intRatio = 0 Then
					'自動調整の場合
					picImage.SizeMode = PictureBoxSizeMode.StretchImage
					'パネルに収まるように縮小表示
					Dim sz As Size = clsPatStory_Common_BL.GetShrinkSize(bmp2.Size, pnlImage.Width - 3, pnlImage.Height - 3)
					picImage.Size = sz
				Else
					picImage.SizeMode = PictureBoxSizeMode.AutoSize
				End If

				picImage.Image = bmp2
			End Using
		Finally
			pnlImage.ResumeLayout()
			pnlImage.AutoScrollPosition = New Point(0 - ptPos.X, 0 - ptPos.Y)
		End Try
	End Sub

	''' <summary>
	''' Re-fits the current bitmap to the panel, e.g. after a resize, but only for auto-fit images;
	''' fixed ratios keep AutoSize.
	''' </summary>
	Public Shared Sub AdjustImageSize(ByVal pnlImage As Panel, ByVal picImage As PictureBox, ByVal img As ImageInfo)
		If img IsNot Nothing Then
			If img.ShowRatio = 0 Then
				'自動調整の場合
				Dim bmp As Bitmap = TryCast(picImage.Image, Bitmap)
				If bmp IsNot Nothing Then
					'パネルに収まるように縮小表示
					Dim sz As Size = clsPatStory_Common_BL.GetShrinkSize(bmp.Size, pnlImage.Width - 3, pnlImage.Height - 3)
					picImage.Size = sz
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Accepts an ExToolStripMenuItem or a ContextMenuStrip and ignores anything else; each item's
	''' Value holds its ratio (0 for auto-fit), so one shared handler can tell items apart.
	''' </summary>
	Public Shared Sub SetImageZoomMenu(ByVal objParent As Object, ByVal evh As EventHandler)
		Dim toolmi As PatStoryCommon.ExToolStripMenuItem = Nothing
		Dim ctx As ContextMenuStrip = Nothing

		Dim lst As List(Of Integer) = GetFigureZoomRatioList()

		If TypeOf objParent Is PatStoryCommon.ExToolStripMenuItem Then
			toolmi = DirectCast(objParent, PatStoryCommon.ExToolStripMenuItem)
		ElseIf TypeOf objParent Is ContextMenuStrip Then
			ctx = DirectCast(objParent, ContextMenuStrip)
		Else
			Exit Sub
		End If

		Dim strText As String
		Dim miz As New PatStoryCommon.ExToolStripMenuItem

		miz.Text = "自動調整"
		miz.Value = 0
		If evh IsNot Nothing Then
			AddHandler miz.Click, evh
		End If

		' toolmi is Nothing only when ctx was set, because other parent types already exited.
		If toolmi Is Nothing Then
			ctx.Items.Add(miz)
			ctx.Items.Add(New ToolStripSeparator)
		Else
			toolmi.DropDownItems.Add(miz)
			toolmi.DropDownItems.Add(New ToolStripSeparator)
		End If

		Dim intIdx As Integer
		Dim intRatio As Integer
		For intIdx = 0 To lst.Count - 1
			intRatio = lst(intIdx)
			strText = intRatio.ToString & "%"
			miz = New PatStoryCommon.ExToolStripMenuItem

			miz.Text = strText
			miz.Value = intRatio
			If evh IsNot Nothing Then
				AddHandler miz.Click, evh
			End If

			If toolmi Is Nothing Then
				ctx.Items.Add(miz)
			Else
				toolmi.DropDownItems.Add(miz)
			End If
		Next

	End Sub

	''' <summary>
	''' Only items whose exact runtime type is ExToolStripMenuItem are touched, so separators are
	''' skipped; the item whose Value equals intRatio is checked and all others are unchecked.
	''' </summary>
	Public Shared Sub SetImageZoomMenuChecked(ByVal objParent As Object, ByVal intRatio As Integer)

		Dim col As ToolStripItemCollection
		If TypeOf objParent Is PatStoryCommon.ExToolStripMenuItem Then
			col = DirectCast(objParent, PatStoryCommon.ExToolStripMenuItem).DropDownItems
		ElseIf TypeOf objParent Is ContextMenuStrip Then
			col = DirectCast(objParent, ContextMenuStrip).Items
		Else
			Exit Sub
		End If

		Dim tools As PatStoryCommon.ExToolStripMenuItem
		For Each itm As Object In col
			If itm.GetType Is GetType(PatStoryCommon.ExToolStripMenuItem) Then
				tools = DirectCast(itm, PatStoryCommon.ExToolStripMenuItem)
				If intRatio = tools.Value Then
					tools.Checked = True
				Else
					tools.Checked = False
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' ID 0 is auto-fit and the other IDs are percentages; an intID missing from the list falls
	''' back to the first row, and a negative intID leaves the combo's default selection.
	''' </summary>
	Public Shared Sub SetImageZoomCombo(ByVal cbo As ComboBox, Optional ByVal intID As Integer = -1)
		Dim dt As New DataTable
		dt.Columns.Add("ID", GetType(Integer))
		dt.Columns.Add("TEXT", GetType(String))

		dt.Rows.Add(0, "自動調整")

		Dim lst As List(Of Integer) = GetFigureZoomRatioList()
		Dim intRatio As Integer
		Dim intIdx As Integer

		For intIdx = 0 To lst.Count - 1
			intRatio = lst(intIdx)
			dt.Rows.Add(intRatio, intRatio.ToString & "%")
		Next
		dt.AcceptChanges()

		cbo.DataSource = dt
		cbo.ValueMember = "ID"
		cbo.DisplayMember = "TEXT"

		If intID >= 0 Then
			cbo.SelectedValue = intID
			If cbo.SelectedIndex < 0 Then
				cbo.SelectedIndex = 0
			End If
		End If
	End Sub

	''' <summary>
	''' Rectangles take precedence; without them, tables under HilightTableNum use the boolean
	''' overload, and all other images use the highlight colour.
	''' </summary>
	Private Shared Function GetDisplayImage(ByVal img As ImageInfo, ByVal htc As clsPatStory_Common_BL.HilightTextColor, ByVal arec() As Rectangle) As Bitmap
		If arec Is Nothing Then
			If HilightTableNum = True AndAlso img.ImageType = clsPatStory_Common_BL.IMAGE_TYPE.Table Then
				Return img.GetDisplayImage(True) '修正 20170915
			End If
			Return img.GetDisplayImage(htc)
		Else
			Return img.GetDisplayImage(arec)
		End If
	End Function

	''' <summary>
	''' Percent values in ascending order, shared by the menu and the combo box so both offer the
	''' same choices.
	''' </summary>
	Private Shared Function GetFigureZoomRatioList() As List(Of Integer)
		Dim lst As New List(Of Integer)
		lst.Add(25)
		lst.Add(50)
		lst.Add(75)
		lst.Add(100)
		lst.Add(150)
		lst.Add(200)
		lst.Add(400)
		Return lst
	End Function

	''' <summary>
	''' Clip-area modes get custom cursors from resources; any other mode gets the default cursor.
	''' </summary>
	Public Shared Function GetImageMouseCursor(ByVal typ As IMAGE_CLIP_AREA_TYPE) As Cursor
		Select Case typ
			Case IMAGE_CLIP_AREA_TYPE.NewRegion
				Return New Cursor(My.Resources.clip_image.Handle)
			Case IMAGE_CLIP_AREA_TYPE.DeleteRegions
				Return New Cursor(My.Resources.clip_image_del.Handle)
			Case Else
				Return Cursors.Default
		End Select
	End Function

	''' <summary>
	''' Returns one entry per distinct sign, with its names and the DocIDs they came from. The ByRef
	''' separators default to a fullwidth space and LF and are replaced by the SIGN chapter's own
	''' separators when it yields entries. In figure mode, names are blank.
	''' </summary>
	Public Shared Function GetSampledSignNameList(ByVal inf As SuppWriter.clsPatStory_Common_BL.ISignInfo, ByVal lstItemData As List(Of PSItemData), Optional ByRef strSepSignName As String = "", Optional ByRef strSepEachSigns As String = "", Optional ByVal blnSampleSignForFig As Boolean = False) As List(Of SampledSignNameInfo)
		'add 20130809

		'スーパーサンプルリング用符号のリストを返す

		'add 20130829
		'デフォルトのセパレータを設定
		strSepSignName = "　"
		strSepEachSigns = vbLf

		Dim lstWk As New List(Of PSItemData)
		' Items that have children and the BIBLIOGRAPHY item are excluded.
		lstWk.AddRange(lstItemData.FindAll(Function(x As PSItemData)
										   'caption章を対象外に
										   If x.ChildItemList.Count <> 0 OrElse x.ID = "BIBLIOGRAPHY" Then Return False

										   Return True
									   End Function))

		' The SIGN chapter is moved to the front so the names it adds to lstSigns are already
		' present when every later item is passed to GetSignListFromDocText.
		Dim it As PSItemData = lstWk.Find(Function(x)
											  Return x.ID = "SIGN"
										  End Function)
		If it IsNot Nothing Then
			lstWk.Remove(it)
			lstWk.Insert(0, it)	 '符号の章を最初に処理
		End If

		Dim lstSup As New List(Of SampledSignNameInfo)

		'符号の重複登録を防ぐ目的
		Dim lstSigns As New List(Of String)

		For Each itm As PSItemData In lstWk
			Dim docid As String = itm.DocID
			Dim item_id As String = itm.ID
			Dim strText As String = itm.Text

			'20141010
			'改行を1個の改行文字に統一
			strText = System.Text.RegularExpressions.Regex.Replace("" & strText, "[\r\n\v\f]+", vbLf)

			Dim lstSign As List(Of clsPatStory_Common_BL.SignWord) = Nothing	'修正 20170915
			Select Case item_id
				Case "SIGN"
					'符号定義の章の場合は、特殊処理
					'符号登録からデータリストを生成して符号名を取得する
					lstSign = New List(Of clsPatStory_Common_BL.SignWord)()
					Dim sei As New SignExplainInfo(itm.ItemName & vbLf & strText, True)
					Dim coll As List(Of KeyValuePair(Of String, String)) = sei.GetSignNameList(True)
					If coll.Count > 0 Then
						'add 20130829
						'符号定義の区切りを取得
						strSepSignName = sei.SignNameSeparator
						strSepEachSigns = sei.EachSignsSeparator

						'符号1行に「符号[符号区切り]符号名[各符号区切り]符号[各符号区切り]…」を
						'番号無し見出しのように繰り返して結合する
						Dim strsg As String = ""
						For Each kv As KeyValuePair(Of String, String) In coll
							' Each Value is added to lstSigns with any leading ordinal stripped,
							' while strsg keeps Value followed by Key, one per line.
							lstSigns.Add(Regex.Replace("" & kv.Value, ORDINAL_AND_OR_PTN, ""))
							strsg &= kv.Value & kv.Key & vbLf
						Next
						'符号リストを取得
						Dim dlgn As New BaseSignInfo
						lstSign = SuppWriter.clsPatStory_DocCommon.GetSignListFromDocText(dlgn, strsg, lstSigns, True)
					End If
				Case Else
					'符号定義の章の場合以外
					lstSign = SuppWriter.clsPatStory_DocCommon.GetSignListFromDocText(inf, strText, lstSigns, True, blnSampleSignForFig)
			End Select

			For Each sign As clsPatStory_Common_BL.SignWord In lstSign
				' The sign plus a fullwidth space and a placeholder name is parsed with
				' ListSignData, and each entry without Err is sampled on its own.
				Dim lstName As New ListSignData(sign.Sign & "　ダミー", vbLf, "　", True)
				Dim strName As String
				If blnSampleSignForFig Then
					strName = ""
				Else
					strName = sign.Word
				End If
				For Each sgaf As clsPatStory_DocCommon.SignData In lstName.List.Where(Function(c) c.Err = False)
					Dim strSign As String = sgaf.Sign
					Dim sgword As clsPatStory_Common_BL.SignWord = sign

					' In figure mode a fresh SignWord records the sign itself as both its original
					' sign and its original text.
					If blnSampleSignForFig Then
						sgword = New clsPatStory_Common_BL.SignWord("", strSign)
						'図符号サンプリング時は同一だが元の符号として記録する
						sgword.OriginalSignList.Add(strSign)
						sgword.OriginalTextList.Add(strSign)

					End If
					AddSampledSignName(lstSup, itm.DocID, strSign, strName, sgword)

					If blnSampleSignForFig Then
						'先頭に文字が置ける複数符号の片方をサンプリングリストに追加する
						Dim lstHyphenSign As List(Of String) = clsPatStory_Common_BL.SeparateSignByHyphen(strSign)
						If lstHyphenSign.Count > 1 Then
							For Each sgw As String In lstHyphenSign
								Dim sgword2 As New clsPatStory_Common_BL.SignWord("", sgw)
								'図符号サンプリング時は同一だが元の符号として記録する
								sgword2.OriginalSignList.Add(sgw)
								sgword2.OriginalTextList.Add(sgw)

								AddSampledSignName(lstSup, itm.DocID, sgw, strName, sgword2)
							Next
						End If
					End If
				Next
			Next

		Next

		Return lstSup
	End Function

	''' <summary>
	''' Merges by sign after wide-character conversion, then by exact name; DocIDs and original
	''' sign, word and text lists are appended only when absent, so repeating a call adds nothing.
	''' </summary>
	Private Shared Sub AddSampledSignName(ByVal lst As List(Of SampledSignNameInfo), ByVal strDocID As String, ByVal strSign As String, ByVal strName As String, ByVal sig As clsPatStory_Common_BL.SignWord)
		Dim strSignWk As String = strSign
		Dim strNameWk As String = strName
		'add 2014/03/11
		strSignWk = clsUtil.ConvWideChar(strSignWk)

		Dim sn As SampledSignNameInfo = lst.Find(Function(x)
													 Return x.SIGN = strSignWk
												 End Function)
		If sn Is Nothing Then
			'同じ符号がない場合、アイテム追加
			sn = New SampledSignNameInfo(strSignWk)
			lst.Add(sn)
		End If

		Dim lstOrg As List(Of String) = sn.OriginalSignList
		For Each s As String In sig.OriginalSignList
			If Not lstOrg.Contains(s) Then lstOrg.Add(s)
		Next

		Dim nif As NameInfo = sn.NameInfoList.Find(Function(x)
													   Return x.NAME = strNameWk
												   End Function)
		If nif Is Nothing Then
			'　同じ名称がない場合、追加
			nif = New NameInfo(strNameWk)
			sn.NameInfoList.Add(nif)
		End If

		If Not nif.DocIDList.Contains(strDocID) Then nif.DocIDList.Add(strDocID)

		Dim lstOriginalWord As List(Of String) = nif.OriginalNameList
		For Each s As String In sig.OriginalWordList
			If Not lstOriginalWord.Contains(s) Then lstOriginalWord.Add(s)
		Next

		Dim lstOriginalText As List(Of String) = nif.OriginalTextList
		For Each s As String In sig.OriginalTextList
			If Not lstOriginalText.Contains(s) Then lstOriginalText.Add(s)
		Next
	End Sub

	Partial Public Class ClaimCheck

		'請求項依存チェックを行うクラス

		Public Const MAX_CLAIM_NODE_COUNT As Integer = 8192

		''' <summary>
		''' IDs passed by the caller and stored before GetClaimDependInfo runs.
		''' </summary>
		Private m_astrID() As String
		Private m_pmp As clsPatStory_Common_BL.PartialMatchPara
		Private m_lstClaimWords As List(Of clsPatStory_Common_BL.ClaimWords)
		''' <summary>
		''' Per-claim dependency records read by ExistErr, GetParentList and GetChildList.
		''' </summary>
		Private m_lstClaimDependInfo As New List(Of ClaimDependInfo) '請求項木構造参照用
		''' <summary>
		''' Dependency errors, filtered per claim in ExistErr.
		''' </summary>
		Private m_lstErr As New List(Of ClaimDependErr)
		Private m_blnAllowShowClaimTree As Boolean = False
		Private m_dicSuperLow As Dictionary(Of String, List(Of String)) = Nothing

		''' <summary>
		''' Both constructors store their parameters before calling GetClaimDependInfo; this one
		''' takes the specification and claim data from the document.
		''' </summary>
		Public Sub New(ByVal doc_ As clsPatStory_DocCommon.DocData, ByVal blnCheckMultiMulti As Boolean, ByVal pmp As clsPatStory_Common_BL.PartialMatchPara, ByVal astrID() As String, Optional ByVal dicSuperLow As Dictionary(Of String, List(Of String)) = Nothing)
			m_pmp = pmp
			m_astrID = astrID
			m_dicSuperLow = dicSuperLow
			GetClaimDependInfo(doc_.GetSpecificationData(True), doc_.GetClaimData, blnCheckMultiMulti)
		End Sub

		Public Sub New(ByVal spe As clsPatStory_DocCommon.SpecificationData, ByVal clm As clsPatStory_DocCommon.ClaimData, ByVal blnCheckMultiMulti As Boolean, ByVal pmp As clsPatStory_Common_BL.PartialMatchPara, ByVal astrID() As String, Optional ByVal dicSuperLow As Dictionary(Of String, List(Of String)) = Nothing)
			m_pmp = pmp
			m_astrID = astrID
			m_dicSuperLow = dicSuperLow
			GetClaimDependInfo(spe, clm, blnCheckMultiMulti)
		End Sub

		Public ReadOnly Property ClaimDependInfoList() As List(Of ClaimDependInfo)
			Get
				Return m_lstClaimDependInfo
			End Get
		End Property

		Public ReadOnly Property ClaimWordsList() As List(Of clsPatStory_Common_BL.ClaimWords)
			Get
				Return m_lstClaimWords
			End Get
		End Property

		Public ReadOnly Property ErrorList() As List(Of ClaimDependErr)
			Get
				Return m_lstErr
			End Get
		End Property

		Public ReadOnly Property AllowShowClaimTree() As Boolean
			Get
				Return m_blnAllowShowClaimTree
			End Get
		End Property

		Public ReadOnly Property PartialMatchPara As clsPatStory_Common_BL.PartialMatchPara
			Get
				Return m_pmp
			End Get
		End Property

		''' <summary>
		''' 該請求項に既存のエラーがある場合にTRUEを返す
		''' </summary>
		''' <param name="intClaimNo"></param>
		''' <param name="blnCheckNoAbovePrefix"></param>
		''' <param name="lstParent">
		''' 該請求項に先行請求項が複数設定されている場合の再帰的呼び出し用、通常使用無し
		''' </param>
		''' <returns>True or False</returns>
		Public Function ExistErr(ByVal intClaimNo As Integer, ByVal blnCheckNoAbovePrefix As Boolean, Optional ByVal lstParent As List(Of Integer) = Nothing) As Boolean
			'該請求項に既存のエラーがある場合にTRUEを返す

			Dim blnRet As Boolean

			' An IllegalDepend error on the claim settles the answer at once.
			Dim lstErr As List(Of ClaimDependErr) = m_lstErr.FindAll(Function(x) x.ClaimNo = intClaimNo)
			'エラーが1個でもあったら処理を終了してTRUEを返す処理
			If lstErr.Exists(Function(x) x.ErrType = ClaimDependErr.CLAIM_DEPEND_ERR_TYPE.IllegalDepend) Then Return True

			Dim l_lstParent As New List(Of Integer)
			If lstParent IsNot Nothing Then l_lstParent.AddRange(lstParent)

			l_lstParent.Remove(intClaimNo)

			If lstErr.Exists(Function(x)
								 Return l_lstParent.Contains(x.ClaimNo)
							 End Function) = True Then Return True

			'エラーの請求項と係争点がある文言の組を取得
			Dim lstClaimWordID As List(Of String) = lstErr.Where(Function(x) x.ErrType = ClaimDependErr.CLAIM_DEPEND_ERR_TYPE.NoAboveWord).Select(Function(x) x.Word).ToList()

			'エラー取得の時点で、上位(先行)請求項がある場合はエラーに設定されるので、
			'その先行請求項に既存エラーがある場合は、それ以降の請求の係争点IDのある文言のエラーは無視するための処理
			For Each strClaimWordID As String In lstClaimWordID
				' The error stands unless a parent claim has the word in its AboveInfo; with no
				' parents the inner loop never runs, so any NoAboveWord error returns True.
				blnRet = True	'デフォルトTRUE
				For i As Integer = 0 To l_lstParent.Count - 1
					Dim pc As Integer = l_lstParent(i)
					Dim strAboveWordComparePttern As String = GetAboveWordComparePttern(strClaimWordID)
					'先行請求の中に、係争点が見つかったら無視する処理
					If m_lstClaimDependInfo.Exists(Function(x As ClaimDependInfo) As Boolean
													   Dim lstWkAboveInfo As List(Of AboveWord) = x.AboveInfo(pc, strAboveWordComparePttern)
													   If lstWkAboveInfo.Count > 0 Then Return True
													   Return False
												   End Function) = True Then
						blnRet = False	'FALSEに変更された
						Exit For
					End If
				Next

				If blnRet = True Then Return True
			Next

			'エラーの中に違う請求項の中に係争点がある場合がある場合は、ある場合はエラーを消す処理
			blnRet = lstErr.Exists(Function(x As ClaimDependErr) As Boolean
									   Dim lstWkAboveInfo As List(Of Integer) = x.ErrParentList
									   If lstWkAboveInfo.Count > 0 Then Return True
									   Return False
								   End Function)

			If blnRet = True Then Return True
			'エラーに上位表記が抜けている場合は表示する
			If blnCheckNoAbovePrefix = True Then
				Return lstErr.Exists(Function(x) x.ErrType = ClaimDependErr.CLAIM_DEPEND_ERR_TYPE.NoAbovePrefix)
			End If
			Return False
		End Function

		''' <summary>
		''' An unknown claim yields an empty list; otherwise it returns parent claim numbers in
		''' ascending order, keeping only parents that have a record not marked IsError.
		''' </summary>
		Public Function GetParentList(ByVal intClaimNo As Integer, Optional ByVal blnRequireAllAncestry As Boolean = False) As List(Of Integer)
			Dim cdi As ClaimDependInfo = m_lstClaimDependInfo.Find(Function(x)
																	   Return x.ClaimNo = intClaimNo
																   End Function)
			If cdi Is Nothing Then Return New List(Of Integer)

			Return cdi.ParentList.Where(Function(x) m_lstClaimDependInfo.Exists(Function(c) c.ClaimNo = x.ClaimNo AndAlso Not c.IsError) And blnRequireAllAncestry = False).OrderBy(Function(x) x.ClaimNo).Select(Function(x) x.ClaimNo).ToList
		End Function

		''' <summary>
		''' Child claims are records without IsError that depend on intClaimNo, returned ascending
		''' with duplicates removed.
		''' </summary>
		Public Function GetChildList(ByVal intClaimNo As Integer) As List(Of Integer)

			'子請求項取得
			Return m_lstClaimDependInfo.Where(Function(x) x.IsError = False AndAlso x.IsDependOn(intClaimNo)).OrderBy(Function(x) x.ClaimNo).Select(Function(x) x.ClaimNo).Distinct.ToList

		End Function

	End Class

End Class

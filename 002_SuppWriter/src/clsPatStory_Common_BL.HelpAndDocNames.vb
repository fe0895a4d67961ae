' Help and naming helpers shared by the application's forms and image handling. ShowHelp turns a
' help kind and ID into a page key, and the help-button handler sends a form's own key there.
' AddWebHelpMenu builds a submenu of per-edition web help entries from a product ID, each set up
' through SetHelpMenuPara. The name functions map document, table, chemical-formula, math and
' figure IDs to display labels and captions. SaveTempImage writes an in-memory image to a
' temporary file, and IsWithIn400dpi checks a pixel size against the IMAGE_MAX_WIDTH and
' IMAGE_MAX_HEIGHT limits.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Imports System.Diagnostics.SymbolStore

Imports Microsoft.VisualBasic.FileIO

Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Ionic.Zip
Imports SuppWriter.PatStoryCommon

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class clsPatStory_Common_BL

    '***************************************************************************************************
    ' 定数（アプリケーションＩＤ）
    '***************************************************************************************************

    '***** <<< 2013/02/18 追加start ※共有 *****
    '***** >>> 2013/02/18 追加end

    '**************************************************************************************************
    ' 定数（図面関係）
    '**************************************************************************************************
    '最大高・幅

    '文字列定数

    '-----------------------------------------------------------------------------
    '　すべてのヘルプ画面を表示　(共通）
    '-----------------------------------------------------------------------------
    Public Overloads Shared Sub ShowHelp(ByVal frmParent As System.Windows.Forms.Form, _
                                ByVal strID As String, _
                                ByVal htp As HELP_TYPE, _
                                Optional ByVal strAddURL As String = "")
        'ＵＲＬをもとめる
        Dim url As String = ""
        ' An empty strID skips the prefix entirely, so an empty key reaches the other overload.
        If strID <> "" Then
            ' A HELP_TYPE other than Form or Tips adds no prefix, so the key is just the
            ' lowercased ID.
            Select Case htp
                Case HELP_TYPE.Form
                    url = "form_"
                Case HELP_TYPE.Tips
                    url = "tips_"
            End Select
            ' The ID is lowercased after the prefix is added, so strID "MainEdit" with
            ' HELP_TYPE.Form gives "form_mainedit".
            url += LCase(strID)
        End If
        '拡張関数に飛ばす
        ShowHelp(frmParent, url, strAddURL)
    End Sub

    '-----------------------------------------------------------------------------
    '　バージョン指定のための関数　(共通）
    '-----------------------------------------------------------------------------
    Public Shared Function GetdtVersion(Optional ver As System.Version = Nothing) As DataTable
        ' Builds a one-row table named VERSION with integer MAJOR and MINOR columns.
        Dim dt As New DataTable

        ' With no argument, the running assembly's version is used.
        If ver Is Nothing Then
            ver = My.Application.Info.Version
        End If

        'テーブル作成
        dt.TableName = "VERSION"
        dt.Columns.Add("MAJOR", GetType(Integer))
        dt.Columns.Add("MINOR", GetType(Integer))
        Dim dtRow As DataRow = dt.NewRow()
        dtRow("MAJOR") = ver.Major
        dtRow("MINOR") = ver.Minor
        dt.Rows.Add(dtRow)
        ' AcceptChanges marks the row Unchanged, so the table reports no pending additions to any
        ' later change tracking.
        dt.AcceptChanges()
        Return dt

    End Function


    '-----------------------------------------------------------------------------
    '　Webヘルプメニューを追加　(共通）
    '-----------------------------------------------------------------------------
    Public Shared Sub AddWebHelpMenu(ByVal frmOwner As System.Windows.Forms.Form, _
                                     ByVal mnu As ExToolStripMenuItem, _
                                     ByVal intInsertIdx As Integer, _
                                     ByVal strProductID As String)

        '必要な場合に挿入
        Dim blnNeedInsert As Boolean = False
        'ヘルプメニュー開始
        Dim mnuHelpTop As New ExToolStripMenuItem
        ' The top item works as a submenu when any edition block below matches. It becomes a
        ' clickable item itself only in the fallback at the end.
        mnuHelpTop.Text = "Webヘルプ(&W)"

        '----------------------------------------------------------
        'アプリケーション版
        '----------------------------------------------------------
        Select Case strProductID
            ' The Select blocks below are independent, not exclusive, so one product ID can add
            ' several entries. They always appear in block order: application, checker, then the
            ' A, B, C, G, S, T, R and MU/V entries. For example, APP_ID_ACST matches the
            ' application, checker, S and T blocks, giving four entries, while APP_ID_L_CG matches
            ' only C and G.
            Case APP_ID_APP_CHK, APP_ID_ACS, APP_ID_ACT, APP_ID_ACST, APP_ID_ACR, APP_ID_ACRS, APP_ID_ACRT, APP_ID_ACSW _
                , APP_ID_ACKRS, APP_ID_ACRST, APP_ID_ACKST, APP_ID_ACKRST, APP_ID_ACKRSTW, APP_ID_P_R, APP_ID_P_W
                '挿入
                blnNeedInsert = True
                'メニュー
                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【アプリケーション版】(&A)"
                ' Each entry carries the owner form in Value, and SetHelpMenuPara then sets it up
                ' for the edition ID passed in, not for strProductID.
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_APP)
                mnuHelpTop.DropDownItems.Add(mnu1)

        End Select

        '----------------------------------------------------------
        'チェッカー版
        '----------------------------------------------------------
        Select Case strProductID
            ' The checker entry covers the combined application IDs plus the APP_ID_P_ and
            ' APP_ID_CHK_P_ families.
            Case APP_ID_APP_CHK, APP_ID_ACS, APP_ID_ACT, APP_ID_ACST, APP_ID_ACR, APP_ID_ACRS, APP_ID_ACRT, APP_ID_ACKRS, APP_ID_ACRST, APP_ID_ACKST, APP_ID_ACKRST, APP_ID_ACKRSTW _
                , APP_ID_P_S, APP_ID_CHK_P_R, APP_ID_P_T, APP_ID_P_ST, APP_ID_P_KST, APP_ID_P_AS, APP_ID_P_RS, APP_ID_CHK_P_W, APP_ID_P_SW _
                , APP_ID_P_K, APP_ID_P_KS
                '挿入
                blnNeedInsert = True
                'メニュー
                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【チェッカー版】(&C)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_CHK)
                mnuHelpTop.DropDownItems.Add(mnu1)
        End Select

        '----------------------------------------------------------
        'ライトＡ
        '----------------------------------------------------------
        Select Case strProductID
            ' APP_ID_P_AS appears here and in the checker and S blocks, so it gets three entries.
            Case APP_ID_P_AS, APP_ID_L_AR, APP_ID_L_AW
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＡ】(&A)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_A)
                mnuHelpTop.DropDownItems.Add(mnu1)

        End Select

        '----------------------------------------------------------
        'ライトＢ
        '----------------------------------------------------------
        Select Case strProductID
            ' APP_ID_L_BR also matches the R block, so it yields a B entry followed by an R entry.
            Case APP_ID_L_BR
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＢ】(&B)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_B)
                mnuHelpTop.DropDownItems.Add(mnu1)

        End Select
        '----------------------------------------------------------
        'ライトＣ
        '----------------------------------------------------------
        Select Case strProductID
            ' APP_ID_L_CG and APP_ID_L_CGS match both this block and the G block.
            Case APP_ID_L_CG, APP_ID_L_CS, APP_ID_L_CGS, APP_ID_L_CRS, APP_ID_L_CT, APP_ID_L_CST _
                , APP_ID_L_CK, APP_ID_L_CKS
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＣ】(&C)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_C)
                mnuHelpTop.DropDownItems.Add(mnu1)

        End Select
        '----------------------------------------------------------
        'ライトＧ
        '----------------------------------------------------------
        Select Case strProductID
            ' APP_ID_L_CGS also matches the S block, giving C, G and S entries.
            Case APP_ID_L_CG, APP_ID_L_GS, APP_ID_L_CGS
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＧ】(&G)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_G)
                mnuHelpTop.DropDownItems.Add(mnu1)
        End Select
        '----------------------------------------------------------
        'ライトＳ
        '----------------------------------------------------------
        Select Case strProductID
            ' The S entry has the widest ID list. It covers combined application IDs, light IDs
            ' and APP_ID_P_ IDs.
            Case APP_ID_ACS, APP_ID_ACST, APP_ID_ACRS, APP_ID_ACKRS, APP_ID_ACRST, APP_ID_ACKST _
                , APP_ID_ACKRST, APP_ID_ACKRSTW, APP_ID_L_ST, APP_ID_L_CS, APP_ID_L_GS, APP_ID_L_CGS _
                , APP_ID_L_CRS, APP_ID_L_CST, APP_ID_L_CKS, APP_ID_P_S, APP_ID_P_ST, APP_ID_P_KST _
                , APP_ID_P_AS, APP_ID_P_RS, APP_ID_P_SW, APP_ID_P_KS
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＳ】(&S)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_S)
                mnuHelpTop.DropDownItems.Add(mnu1)
        End Select
        '----------------------------------------------------------
        'ライトＴ
        '----------------------------------------------------------
        Select Case strProductID
            ' APP_ID_L_ST matches both the S and T blocks.
            Case APP_ID_ACT, APP_ID_ACST, APP_ID_ACRT, APP_ID_ACRST _
                , APP_ID_ACKST, APP_ID_ACKRST, APP_ID_ACKRSTW, APP_ID_L_ST, APP_ID_P_T, APP_ID_P_ST, APP_ID_P_KST _
                , APP_ID_L_CT, APP_ID_L_CST
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＴ】(&T)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_T)
                mnuHelpTop.DropDownItems.Add(mnu1)
        End Select
        '----------------------------------------------------------
        'ライトＲ
        '----------------------------------------------------------
        Select Case strProductID
            ' Both APP_ID_P_R and APP_ID_CHK_P_R appear here. Only APP_ID_P_R also gets the
            ' application entry, and only APP_ID_CHK_P_R also gets the checker entry.
            Case APP_ID_ACR, APP_ID_ACRT, APP_ID_ACRS, APP_ID_ACKRS, APP_ID_ACRST, APP_ID_ACKRST, APP_ID_ACKRSTW _
                , APP_ID_L_AR, APP_ID_L_BR, APP_ID_L_CRS, APP_ID_P_R, APP_ID_CHK_P_R, APP_ID_P_RS
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＲ】(&R)"
                mnu1.Value = frmOwner
                SetHelpMenuPara(mnu1, APP_ID_L_R)
                mnuHelpTop.DropDownItems.Add(mnu1)
        End Select
        '----------------------------------------------------------
        'ライトＭＵ
        '----------------------------------------------------------
        Select Case strProductID
            ' APP_ID_L_MUV is the only ID that adds two entries in one block, MU and then V.
            Case APP_ID_L_MUV
                '挿入
                blnNeedInsert = True

                Dim mnu1 As New ExToolStripMenuItem
                mnu1.Text = "【ライトＭＵ】(&M)"
                ' Unlike the other entries, the MU and V items have no Value assigned before
                ' SetHelpMenuPara.
                SetHelpMenuPara(mnu1, APP_ID_L_MU)
                mnuHelpTop.DropDownItems.Add(mnu1)

                '----------------------------------------------------------
                'ライトＶ
                '----------------------------------------------------------
                mnu1 = New ExToolStripMenuItem
                mnu1.Text = "【ライトＶ】(&V)"
                SetHelpMenuPara(mnu1, APP_ID_L_V)
                mnuHelpTop.DropDownItems.Add(mnu1)

        End Select

        '-----------------------------------------------------------
        '該当するメニューが見つからなかった場合はＴＯＰ
        '-----------------------------------------------------------
        If Not blnNeedInsert Then
            'ＴＯＰ
            mnuHelpTop.Value = frmOwner
            ' In the fallback, SetHelpMenuPara gets the raw product ID. Whether the item is
            ' inserted then depends on the Tag it sets.
            SetHelpMenuPara(mnuHelpTop, strProductID)
        End If

        '---------------------------------------
        '必要な場合挿入
        '---------------------------------------
        If blnNeedInsert OrElse mnuHelpTop.Tag <> "" Then
            ' Web help is inserted at intInsertIdx, which must not exceed the number of items
            ' already in mnu or the insert throws. When no edition matched, the top item
            ' is added only if its Tag is non-empty after SetHelpMenuPara.
            mnu.DropDownItems.Insert(intInsertIdx, mnuHelpTop)
        End If
    End Sub

    '-----------------------------------------------------------------------------
    '　ドキュメントIDから表示名を求める　(共通）
    '-----------------------------------------------------------------------------
    Public Shared Function GetSimpleDocName(ByVal strDocID As String) As String
            ' The match is exact and case-sensitive, and any other ID returns "". Feeding it the
            ' result of GetDocIDByDocTitleID turns a title ID such as "DOC_CLAIM" into its display
            ' name.
            Select Case strDocID
                Case "APPLICATION"
                    '願書
                    Return "願書"
                Case "SPECIFICATION"
                    '明細書
                    Return "明細書"
                Case "CLAIM"
                    '請求の範囲
                    Return "請求の範囲"
                Case "SUMMARY"
                    '要約書
                    Return "要約書"
                ' Only the figure name comes from a shared constant. The other four labels are
                ' fixed literals.
                Case "FIGURE"
                    '図面
                    Return FIGURE_NAME
            End Select
            Return ""
    End Function


    '-----------------------------------------------------------------------------
    '　ドキュメントタイトルIDからドキュメントIDを求める　(共通）
    '-----------------------------------------------------------------------------
    Public Shared Function GetDocIDByDocTitleID(ByVal strDocTitleID As String) As String

            ' Each of the five known title IDs maps to the same ID without its "DOC_" prefix.
            ' Other input, including a valid document ID without the prefix, returns "".
            Select Case strDocTitleID
                Case "DOC_APPLICATION"
                    '願書
                    Return "APPLICATION"
                Case "DOC_SPECIFICATION"
                    '明細書
                    Return "SPECIFICATION"
                Case "DOC_CLAIM"
                    '請求の範囲
                    Return "CLAIM"
                Case "DOC_SUMMARY"
                    '要約書
                    Return "SUMMARY"
                Case "DOC_FIGURE"
                    '図面
                    Return "FIGURE"
            End Select
            Return ""
    End Function

    '-----------------------------------------------------------------------------
    '　ヘルプボタンが押されたとき　(共通）
    '-----------------------------------------------------------------------------
    Public Shared Sub IHelpButtonControlForm_HeHelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Both casts run before the Try. A sender that is not a Form implementing
        ' IHelpButtonControlForm throws here, outside the error-message handler.
        Dim frm As System.Windows.Forms.Form = CType(sender, System.Windows.Forms.Form)
        Dim frmIF As IHelpButtonControlForm = CType(sender, IHelpButtonControlForm)
        ' Setting Cancel keeps the form from entering WinForms' built-in context-help mode. The
        ' click instead opens help keyed by the form's HelpKey and Hash.
        Try
            'フラグで制御しているため何もしない
            e.Cancel = True
            'ヘルプ表示
            clsPatStory_Common_BL.ShowHelp(frm, _
                                            frmIF.HelpKey, _
                                            frmIF.Hash)
        Catch ex As Exception
            'エラー
            clsPatStory_Msg.ShowErr(frm, _
                                "clsPatStory_Common_BL.IHelpButtonControlForm_HeHelpButtonClicked", _
                                ex)
        End Try

    End Sub

    '-----------------------------------------------------------------------------
    '　表・化学式・数式の種類を与えて表名を返す　(画像）
    '     blnLongName : TRUE→長い名前で返す
    '-----------------------------------------------------------------------------
    Public Shared Function GetTableEtcName(ByVal intID As Integer, Optional ByVal blnLongName As Boolean = False) As String
        ' intID is an Integer compared against TABLE_ETC values. "表" is the same in both modes,
        ' and only the chemical and math names differ between long and short form.
        If blnLongName Then
            Select Case intID
                Case TABLE_ETC.Table
                    Return "表"
                Case TABLE_ETC.Chem
                    Return CHEM_NAME
                Case TABLE_ETC.Math
                    Return MATH_NAME
            End Select
        Else
            Select Case intID
                Case TABLE_ETC.Table
                    Return "表"
                Case TABLE_ETC.Chem
                    Return "化"
                Case TABLE_ETC.Math
                    Return "数"
            End Select
        End If
        
        ' An intID outside the three TABLE_ETC cases gives "".
        Return ""
    End Function

    '-----------------------------------------------------------------------------
    '　種類id→短い種類名　（画像)
    '-----------------------------------------------------------------------------
    Public Shared Function GetImageName(ByVal imgType As IMAGE_TYPE, Optional ByVal blnLongName As Boolean = False) As String
        ' Same mapping as GetTableEtcName, plus Figure. Short names are always a single character.
        If blnLongName Then
            Select Case imgType
                Case IMAGE_TYPE.Figure
                    Return FIGURE_NAME
                Case IMAGE_TYPE.Table
                    Return "表"
                Case IMAGE_TYPE.Chem
                    Return CHEM_NAME
                Case IMAGE_TYPE.Math
                    Return MATH_NAME
            End Select
        Else
            Select Case imgType
                Case IMAGE_TYPE.Figure
                    Return "図"
                Case IMAGE_TYPE.Table
                    Return "表"
                Case IMAGE_TYPE.Chem
                    Return "化"
                Case IMAGE_TYPE.Math
                    Return "数"
            End Select
        End If

        ' Any other IMAGE_TYPE value returns "".
        Return ""
    End Function


    '-----------------------------------------------------------------------------
    '　表その他のキャプションを作る（カッコつき）　(画像)
    '-----------------------------------------------------------------------------
    Public Shared Function GetTableEtcNo(ByVal intID As Integer, ByVal strNo As String) As String
        ' An unrecognised intID leaves strName empty, so the caption is just the bracketed number.
        Dim strName As String = ""
        Select Case intID
            Case TABLE_ETC.Table
                strName = "表"
            Case TABLE_ETC.Chem
                strName = "化"
            Case TABLE_ETC.Math
                strName = "数"
        End Select

        ' For TABLE_ETC.Table and "3", the result is "【表" followed by clsUtil.ConvWideChar("3")
        ' and "】".
        Return "【" & strName & clsUtil.ConvWideChar(strNo) & "】"
    End Function

    '-----------------------------------------------------------------------------
    '　TABLE_ETC　→　IMAGE_TYPE 　(画像)
    '-----------------------------------------------------------------------------
    Public Shared Function ConvTableEtcToImageType(ByVal imgType As TABLE_ETC) As IMAGE_TYPE
        ' Case Else sends Table and any unknown value to IMAGE_TYPE.Table, so this never returns
        ' IMAGE_TYPE.Figure.
        Select Case imgType
            Case TABLE_ETC.Chem
                Return IMAGE_TYPE.Chem
            Case TABLE_ETC.Math
                Return IMAGE_TYPE.Math
            Case Else
                Return IMAGE_TYPE.Table
        End Select
    End Function

    '--------------------------------------------------------------------------
    '　メモリにある挿入用一時ファイルを実際に一時作成する
    '--------------------------------------------------------------------------
    Public Shared Function SaveTempImage(ByVal mem As System.IO.MemoryStream) As clsUtil.TempFile

        ' The temporary file object is created first, and its FileName is the target path for both
        ' branches below.
        Dim tmpFile As New clsUtil.TempFile("", False)

        ' The conversions return their stream positioned at its end.
        mem.Position = 0
        ' Decoding into a Bitmap serves only to inspect the pixel format. Returning inside the
        ' Using still disposes the bitmap, but the returned file is left alone.
        Using bmp As New System.Drawing.Bitmap(mem)
            'bmpは白黒画像で保存されている
            If bmp.PixelFormat = Imaging.PixelFormat.Format1bppIndexed Then
                ' Only 1-bit indexed images are re-encoded, and they are saved as PNG.
                bmp.Save(tmpFile.FileName, Imaging.ImageFormat.Png)
            Else
                'それ以外はフラットに書き出し（後で参照書類と比較することがあるため）
                Using fs As New FileStream(tmpFile.FileName, FileMode.Create)
                    ' WriteTo copies the whole buffer no matter where Position is, so the file
                    ' holds exactly the original bytes.
                    mem.WriteTo(fs)
                End Using
            End If

            Return tmpFile

        End Using

    End Function

    '--------------------------------------------------------------------------
    '　ドキュメントに挿入可能な高幅かどうかを返す
    '--------------------------------------------------------------------------
    Public Shared Function IsWithIn400dpi(ByVal siz As System.Drawing.Size, Optional ByVal blnIgnoreDirection As Boolean = False) As Boolean
        ' The limits are in pixels. Equal to the limit passes, and only strictly greater fails.
        Dim intWidth, intHeight, intWidthT, intHeightT As Integer

        intWidth = siz.Width
        intHeight = siz.Height

        ' Ignoring direction puts the shorter side against the width limit and the longer side
        ' against the height limit. For example, 3000×2000 is checked as width 2000 and height
        ' 3000.
        If blnIgnoreDirection Then
            '方向を不問とした時、大きい辺が１セクション目の幅より大きくなることはないものとする
            intWidthT = Math.Min(intWidth, intHeight)
            intHeightT = Math.Max(intWidth, intHeight)
        Else
            ' Without that flag, the sides are checked as given, so a wide image can fail where
            ' its rotated form would pass.
            intWidthT = intWidth
            intHeightT = intHeight
        End If

        '横または高さがカレントセクション横または高さ以上である場合（厳密には＝はあり得ないが）
        If intWidthT > IMAGE_MAX_WIDTH OrElse intHeightT > IMAGE_MAX_HEIGHT Then
            Return False
        Else
            Return True
        End If

    End Function

End Class

Imports System.Text.RegularExpressions
Imports Xunit
Imports SuppWriter
Imports Word = Microsoft.Office.Interop.Word

' The add-in's globals (Globals.ThisAddIn_Spw, m_htParaUser, the WinForms windows) are per process, so
' tests that start it cannot run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class OwnClassesTests

    <Fact>
    Public Sub Startup_FillsTablesFromPatStoryInfo_AndSettingsFromUsersFile()
        Const KEY As String = "OWN_CLASSES_TEST"
        Dim ht As Hashtable = clsUtil.GetAppUserPara("")
        ht(KEY) = "C:\契約書\保存先"
        clsUtil.SaveAppUserPara(ht)

        Dim app As New Word.Application()
        Dim doc As Word.Document = app.Documents.Add()
        Dim started As Host.Program.StartedAddIn = Host.Program.Start(app, doc)
        Try
            For Each dt As DataTable In {m_dtFormInfo, m_dtFormName, m_dtDocKeyword, m_dtDocItem, m_dtDocName, m_dtFeePayment, m_dtSpecialNote}
                Assert.NotNull(dt)
            Next
            Assert.True(m_dtFormName.Columns.Contains("NAME"))
            Assert.True(m_dtDocKeyword.Columns.Contains("KEYWORD"))
            Assert.Equal("C:\契約書\保存先", m_htParaUser(KEY))
        Finally
            doc.Close()
            DirectCast(started.AddIn, Microsoft.Office.Tools.IHostedAddIn).Shutdown()
            ht.Remove(KEY)
            clsUtil.SaveAppUserPara(ht)
        End Try
    End Sub

    <Fact>
    Public Sub WidthConversions_AndTrimMultiLine_OnMixedJapaneseText()
        ' dlgWordsW makes typed words full width; the number checks make them half width again.
        Assert.Equal("ガイドライン　ＡＢＣ－１２（甲）", clsUtil.ConvWideChar("ｶﾞｲﾄﾞﾗｲﾝ ABC-12(甲)"))
        Assert.Equal("ｶﾞｲﾄﾞﾗｲﾝ ABC-12(甲)", clsUtil.ConvNarrowChar("ガイドライン　ＡＢＣ－１２（甲）"))
        Assert.Equal("パソコンは、", clsUtil.ConvWideChar("ﾊﾟｿｺﾝは､"))
        ' The checkers search the document for a word in either width.
        Dim strPtn As String = clsUtil.GetWideNarrowPattern("ガイド(甲)", True)
        Assert.True(Regex.IsMatch("本ｶﾞｲﾄﾞ（甲）に従う", strPtn))
        Assert.True(Regex.IsMatch("本ガイド(甲)に従う", strPtn))
        Assert.False(Regex.IsMatch("本ガイド甲に従う", strPtn))
        ' Blank lines and full-width spaces at both ends go; the inner line break stays.
        Assert.Equal("甲は、" & vbLf & "　乙に", clsUtil.TrimMultiLine(vbCrLf & "　 甲は、" & vbLf & "　乙に　" & vbCr & vbTab))
    End Sub

    <Fact>
    Public Sub IsBlackWhite_TellsLineDrawingFromGrayPhoto()
        ' An Auto image format becomes Binary or GrayScale by this check.
        Using bmpLine As New System.Drawing.Bitmap(40, 40), bmpGray As New System.Drawing.Bitmap(40, 40)
            For x As Integer = 0 To 39
                For y As Integer = 0 To 39
                    bmpLine.SetPixel(x, y, If(x = y, System.Drawing.Color.Black, System.Drawing.Color.White))
                    bmpGray.SetPixel(x, y, System.Drawing.Color.FromArgb(255, 60 + x * 3, 60 + x * 3, 60 + x * 3))
                Next
            Next
            Assert.True(clsPatStory_Common_BL.IsBlackWhite(bmpLine))
            Assert.False(clsPatStory_Common_BL.IsBlackWhite(bmpGray))
        End Using
    End Sub

End Class

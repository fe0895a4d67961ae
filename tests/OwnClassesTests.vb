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
    Public Sub SqlConditions_SelectQuotedValues_AndStringFormatKeepsRegexBraces()
        Dim dt As New DataTable
        dt.Columns.Add("ID")
        dt.Columns.Add("IS_TOKKYO")
        dt.Rows.Add("甲's", clsUtil.ConvBlnToStr(True))
        dt.Rows.Add("乙", clsUtil.ConvBlnToStr(False))
        Assert.Single(dt.Select("ID " & clsUtil.ConvSQLChar_WhereEqual("甲's")))
        Assert.Equal("乙", dt.Select("ID " & clsUtil.ConvSQLChar_WhereEqual("甲's", True))(0)("ID"))
        Assert.True(clsUtil.ConvStrToBln(dt.Select("ID IN (" & clsUtil.ConvSQLChar("甲's") & ")")(0)("IS_TOKKYO")))
        Assert.False(clsUtil.ConvStrToBln(DBNull.Value))
        Assert.Equal("^\d{4}【図\d+】", clsUtil.GetStringFormat("^\d{4}【{0}】", "図\d+"))
    End Sub

    <Fact>
    Public Sub Dates_ParseJapaneseForms_AndFormatWithEra()
        Assert.True(clsUtil.IsDateValue("令和２年２月２９日"))
        Assert.False(clsUtil.IsDateValue("2021/2/29"))
        Assert.Equal("令和元年5月1日", clsUtil.GetFormatDate("２０１９年５月１日", "ggy年M月d日", True, True))
        Assert.Equal("平成31年4月30日", clsUtil.GetFormatDate("2019/04/30", "ggy年M月d日", False, True))
        Assert.Equal("2020/02/03", clsUtil.GetFormatDate("令和2年2月3日", "yyyy/MM/dd"))
        Assert.Equal("未定", clsUtil.GetFormatDate("未定", "yyyy/MM/dd"))
    End Sub

End Class

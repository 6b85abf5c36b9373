''' <summary>
''' 帳票: F5 表示, F6 即印字, F7 ＰＤＦ.
''' </summary>
Public Class 帳票Tests

    ''' <summary>
    ''' One purchase row in fnc仕入's column order: company 1, 2026/12/10, store 1, supplier 100,
    ''' quantity 10, 下代 6000, 上代 10000; 6000 / 10000 gives the 60.00 that the PDF must show.
    ''' </summary>
    Private Const 基準 As String = "1, 20261210, 1, 100, 10, 6000, 10000"

    'PDF の文字（pdftotext）
    Private Function fncPDF(ByVal strFile As String) As String
        ' With the output file "-", pdftotext writes the text to standard output, and -layout
        ' keeps the column positions.
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & strFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using prc As Process = Process.Start(psi)
            Return prc.StandardOutput.ReadToEnd
        End Using
    End Function

    <Fact>
    Public Sub F5で行数に応じた頁を表示する()
        ' In the test host, fnc別プロセス runs this same test in a child process and returns its
        ' output, so the host stops here; in the child it returns Nothing and the test drives the
        ' program.
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        '20 の仕入先は２頁になる
        Dim strData As String = ""
        ' Twenty suppliers, 301 to 320, each with one purchase on store 1 in the current month, so
        ' the report needs a second page.
        For intI As Integer = 301 To 320
            strData = strData & "INSERT INTO SIIRE VALUES (1, " & intI & ", '仕入先" & intI & "'); INSERT INTO SIRDATA (KAISYA, SIRDATE, TENPO, SIIRE, KOSU, DKEI, UKEI) VALUES (1, 20261210, 1, " & intI & ", 1, 100, 200);"
        Next
        ' The Replace drops the two company-1 supplier names from the shared insert, leaving 301
        ' to 320 as the named company-1 suppliers.
        Call subData(fnc仕入(基準).Replace("(1, 100, '東京商事'), (1, 200, '大阪物産'), ", "") & strData)
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        Call subKey(5)
        Dim frm As mFrmRptPrint = CType(fncForm(Function(f) TypeOf f Is mFrmRptPrint AndAlso f.Visible), mFrmRptPrint)
        ' mlstPage(1) is the second page; its text items are joined so that one Contains can find
        ' the supplier name and the page footer.
        Dim strPage2 As String = fncUI(Function() String.Join(" ", frm.mlstPage(1).Select(Function(t) t.strText)))
        Assert.Equal(2, fncUI(Function() frm.mlstPage.Count))
        Assert.Contains("仕入先317", strPage2)
        Assert.Contains("2 / 2 頁", strPage2)
        Assert.Same(frm.mpvw.Document, fncUI(Function() frm.mpvw.Document))
        Assert.NotNull(fncUI(Function() frm.mpvw.Document))
        ' The preview is closed on its own thread, and the wait for it to go away comes before F1,
        ' so that F1 reaches the range dialog.
        frm.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
        subWait(Function() fncFind(Function(f) TypeOf f Is mFrmRptPrint AndAlso f.Visible) Is Nothing)
        Call sub終了()
    End Sub

    <Fact>
    Public Sub F6で定義のプリンターに印刷する()
        If fnc別プロセス() IsNot Nothing Then Return
        ' CUPS_PDF_OUT, when set, overrides /tmp/cups-pdf as the folder where the PDF printer
        ' writes its files.
        Dim strOut As String = If(Environment.GetEnvironmentVariable("CUPS_PDF_OUT"), "/tmp/cups-pdf")
        Call subINIT(False)
        ' subINIT(False) has just deleted the screen definition, so subDef first has a first-run
        ' child process write it, then points its printer at the PDF queue.
        Call subDef("Xmlプリンター", "PDF")
        Call subData(fnc仕入(基準))
        ' Only PDFs written at or after this moment count, so older files left in the output
        ' folder are ignored.
        Dim dtStart As Date = Now
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        Assert.Equal("印刷が終了しました。", fnc実行(6, Nothing, "印刷が終了しました。"))
        Dim strPDF As String = Nothing
        subWait(Function()
                    strPDF = Directory.GetFiles(strOut, "*.pdf").FirstOrDefault(Function(f) File.GetLastWriteTime(f) >= dtStart)
                    Return strPDF IsNot Nothing
                End Function)
        ' The file is seen as soon as it appears, so one more second passes before pdftotext reads
        ' it.
        Thread.Sleep(1000)
        Dim strText As String = fncPDF(strPDF)
        Assert.Contains("東京商事", strText)
        Assert.Contains("6,000", strText)
        Call sub終了()
    End Sub

    <Fact>
    Public Sub F7でPDFを書く()
        If fnc別プロセス() IsNot Nothing Then Return
        Dim strPDF As String = Path.Combine(Path.GetTempPath, "mt2353_test.pdf")
        Call subINIT(False)
        Call subData(fnc仕入(基準, "1, 20261110, 2, 200, 3, 1500, 2500"))
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        ' Passing Nothing cancels the save dialog, so nothing is written.
        Assert.Equal("ファイルの書出しを中止しました。", fnc実行(7, Nothing))
        Assert.Equal("ファイルの種類が正しくありません。", fnc実行(7, strPDF & ".csv"))
        ' For F7 the end message is the one shown while the PDF is being made, so the next line
        ' waits for the file and for the report form to close.
        Call fnc実行(7, strPDF, "ＰＤＦファイルを作成中です。")
        subWait(Function() File.Exists(strPDF) AndAlso fncFind(Function(f) TypeOf f Is mFrmRptPrint) Is Nothing)
        Dim strText As String = fncPDF(strPDF)
        ' 2025/12/01 is the start of the oldest of the 13 monthly periods before 2026/12/16; 1,500
        ' comes from the 2026/11/10 row.
        For Each strWord As String In {"仕入先店舗別仕入推移表", "東京商事", "本店", "百貨店", "大阪物産", "駅前店", "6,000", "60.00", "1,500", "原価率", "2025/12/01"}
            Assert.Contains(strWord, strText)
        Next
        Call sub終了()
    End Sub

End Class

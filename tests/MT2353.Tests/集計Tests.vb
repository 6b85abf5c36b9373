''' <summary>
''' 集計, checked through F8 ＣＳＶ: periods, ratios, conditions.
''' </summary>
Public Class 集計Tests

    ''' <summary>
    ''' Unlike the shared insert, this one has no SNAME rows and only stores 1 and 2.
    ''' </summary>
    Private Const 名称 As String = "INSERT INTO SIIRE VALUES (1, 100, '東京商事'), (1, 200, '大阪物産'), (2, 100, '他社仕入');" &
                                 "INSERT INTO TENPO VALUES (1, 1, '本店', 10), (1, 2, '駅前店', 20);"

    '仕入（会社、日付、店舗、仕入先、数量、下代、上代）
    Private Function fnc仕入(ByVal ParamArray strRow() As String) As String
        Return 名称 & "INSERT INTO SIRDATA (KAISYA, SIRDATE, TENPO, SIIRE, KOSU, DKEI, UKEI) VALUES (" & String.Join("), (", strRow) & ");"
    End Function

    'CSV の期間 k（12 が最古）の３項目、k の並びは 12 から 0
    Private Function fnc期間(ByVal strLine As String, ByVal intK As Integer) As String
        ' Each CSV line has four key fields and then 13 periods of quantity, amount and ratio,
        ' from k = 12 down to 0; for k = 0 it skips 4 + 36 = 40 fields.
        Return String.Join(",", strLine.Split(","c).Skip(4 + (12 - intK) * 3).Take(3))
    End Function

    <Fact>
    Public Sub 前１２月原価率のCSVを全行書く()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        ' Three rows fall out: the 2026/12/17 row is after the base date, the 2025/11/30 row is
        ' before the oldest period, and the company-2 row is another company's.
        Call subData(fnc仕入("1, 20261210, 1, 100, 10, 6000, 10000", "1, 20261105, 1, 100, 5, 3000, 5000", "1, 20261201, 2, 100, 2, 1200, 2000",
                             "1, 20261215, 1, 200, 7, 7000, 14000", "1, 20261217, 1, 200, 1, 100, 100", "1, 20251130, 1, 100, 9, 900, 900",
                             "2, 20261210, 1, 100, 99, 99, 99"))
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        Dim strTitle As String = "仕入先,仕入先名称,店舗,店舗名称,"
        For intK As Integer = 12 To 0 Step -1
            ' For k = 12 the period is 2025/12/01 to 2025/12/31; for k = 0 it is 2026/12/01 up to
            ' the base date 2026/12/16.
            Dim dtS As Date = New Date(2026, 12, 1).AddMonths(-intK)
            Dim strRange As String = Format(dtS, "yyyy/MM/dd") & "-" & Format(If(intK = 0, New Date(2026, 12, 16), dtS.AddMonths(1).AddDays(-1)), "yyyy/MM/dd")
            strTitle = strTitle & strRange & "_数量," & strRange & "_金額," & strRange & "_原価率,"
        Next
        ' Periods k = 12 down to 2 are empty for every row.
        Dim strZero As String = String.Concat(Enumerable.Repeat("0,0,0.00,", 11))
        ' The ratio is 下代 over 上代 as a percentage: 6000 / 10000 = 60.00, and for supplier 200 7000
        ' / 14000 = 50.00.
        Assert.Equal({"仕入先店舗別仕入推移表(MT2353)", strTitle,
                      "100,東京商事,1,本店," & strZero & "5,3000,60.00,10,6000,60.00,",
                      "100,東京商事,2,駅前店," & strZero & "0,0,0.00,2,1200,60.00,",
                      "200,大阪物産,1,本店," & strZero & "0,0,0.00,7,7000,50.00,"}, fncCSV(mstrCSV))
        Call sub終了()
        ' The end saves the folder of the last CSV written.
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & Path.GetDirectoryName(mstrCSV) & "</XmlCSV_WRITE_PATHLast>", File.ReadAllText(Path.Combine(mstrBin, "INI/INIT.xml"), SJIS))
    End Sub

    <Fact>
    Public Sub 期間指定ごとの期間()
        If fnc別プロセス() IsNot Nothing Then Return
        '週は月曜から、締日は 20 日、期首は 4 月
        Call subINIT(False, "Xml週開始曜日=2")
        ' SIME = 20 makes the 20th the closing day for the monthly and fiscal-year modes.
        Call subData(fnc仕入("1, 20261213, 1, 100, 1, 100, 100", "1, 20261214, 1, 100, 2, 200, 200", "1, 20261120, 1, 100, 4, 400, 400",
                             "1, 20261121, 1, 100, 8, 800, 800", "1, 20251121, 1, 100, 16, 1600, 1600") & "UPDATE SYSTM SET SIME = 20;")
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        '前１２日：日ごと、12 日前まで
        Call sub入力(Sub(d) d.rbn2_1.Checked = True)
        Dim strCSV() As String = fncCSV(mstrCSV)
        ' Day mode starts 12 days before the base date: 2026/12/16 minus 12 is 2026/12/04.
        Assert.StartsWith("仕入先,仕入先名称,店舗,店舗名称,2026/12/04_数量,", strCSV(1))
        ' k = 3 is 12/13 and k = 2 is 12/14; k = 0, the base date itself, has no purchase.
        Assert.Equal({"1,100,100.00", "2,200,100.00", "0,0,0.00"}, {fnc期間(strCSV(2), 3), fnc期間(strCSV(2), 2), fnc期間(strCSV(2), 0)})
        '前１２週：月曜からの週、最新の週は基準日まで
        Call sub入力(Sub(d) d.rbn2_2.Checked = True)
        strCSV = fncCSV(mstrCSV)
        ' 2026/12/14 is a Monday, so the newest week runs from it to the base date, and the
        ' previous week (k = 1) holds the 12/13 row.
        Assert.Contains(",2026/12/14-2026/12/16_数量,", strCSV(1))
        Assert.Equal({"1,100,100.00", "2,200,100.00"}, {fnc期間(strCSV(2), 1), fnc期間(strCSV(2), 0)})
        '前１２月：締日の翌日から締日まで
        Call sub入力(Sub(d) d.rbn2_3.Checked = True)
        strCSV = fncCSV(mstrCSV)
        Assert.Contains(",2026/10/21-2026/11/20_数量,", strCSV(1))
        ' k = 0 runs 2026/11/21 to 12/20 and adds 8 + 1 + 2 = 11; k = 1 holds the 11/20 row; k =
        ' 12 (2025/11/21 to 12/20) holds 16.
        Assert.Equal({"16,1600,100.00", "4,400,100.00", "11,1100,100.00"}, {fnc期間(strCSV(2), 12), fnc期間(strCSV(2), 1), fnc期間(strCSV(2), 0)})
        '本年度：年度末（2027/03/20）までの締め月
        Call sub入力(Sub(d) d.rbn2_4.Checked = True)
        strCSV = fncCSV(mstrCSV)
        ' The fiscal year starts in April with closing on the 20th, so its 13 periods run from
        ' 2026/02/21 to 2027/03/20.
        Assert.StartsWith("仕入先,仕入先名称,店舗,店舗名称,2026/02/21-2026/03/20_数量,", strCSV(1))
        Assert.Contains(",2027/02/21-2027/03/20_原価率,", strCSV(1))
        ' Counting back from k = 12 at 2026/02/21, k = 4 is 10/21 to 11/20 (4) and k = 3 is 11/21
        ' to 12/20 (11).
        Assert.Equal({"4,400,100.00", "11,1100,100.00"}, {fnc期間(strCSV(2), 4), fnc期間(strCSV(2), 3)})
        Call sub終了()
    End Sub

    <Fact>
    Public Sub 締日30で月末の基準日も前１２月は月を飛ばさない()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Call subData(fnc仕入("1, 20261231, 1, 100, 1, 100, 100", "1, 20261210, 1, 100, 2, 200, 200", "1, 20261115, 1, 100, 4, 400, 400") & "UPDATE SYSTM SET SIME = 30;")
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/31")
        Dim strCSV() As String = fncCSV(mstrCSV)
        ' With closing on the 30th, the month after 10/31 to 11/30 is 12/01 to 12/30, so December
        ' is not skipped and k = 0 starts at 12/31.
        Assert.Contains(",2026/10/31-2026/11/30_数量,2026/10/31-2026/11/30_金額,2026/10/31-2026/11/30_原価率,2026/12/01-2026/12/30_数量,", strCSV(1))
        Assert.Equal({"4,400,100.00", "2,200,100.00", "1,100,100.00"}, {fnc期間(strCSV(2), 2), fnc期間(strCSV(2), 1), fnc期間(strCSV(2), 0)})
        Call sub終了()
    End Sub

    <Fact>
    Public Sub タイプ指定ごとの比率()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        ' The budget rows are for supplier 100 in store 1 and supplier 200 in store 2; the
        ' company-2 budget row is another company's.
        Call subData(fnc仕入("1, 20261210, 1, 100, 10, 6000, 10000", "1, 20261201, 2, 100, 2, 1500, 2000", "1, 20251210, 1, 100, 3, 4000, 6000") &
                     "INSERT INTO YOSAN VALUES (1, 20261201, 1, 100, 12000), (1, 20261205, 2, 200, 5000), (2, 20261201, 1, 100, 1);")
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        '昨年比：前年同期の金額に対して
        Call sub入力(Sub(d) d.rbn3_2.Checked = True)
        Dim strCSV() As String = fncCSV(mstrCSV)
        Assert.EndsWith("_昨年比,", strCSV(1))
        ' 昨年比 for store 1 is 6000 against last year's 4000, giving 150.00; store 2 had nothing a
        ' year earlier and gets 0.00.
        Assert.Equal({"10,6000,150.00", "2,1500,0.00"}, {fnc期間(strCSV(2), 0), fnc期間(strCSV(3), 0)})
        '構成比：仕入先の全店舗の合計に対して
        Call sub入力(Sub(d) d.rbn3_3.Checked = True)
        strCSV = fncCSV(mstrCSV)
        ' 構成比 divides each store's amount by the supplier's total of 7500: 6000 gives 80.00 and
        ' 1500 gives 20.00.
        Assert.Equal({"10,6000,80.00", "2,1500,20.00"}, {fnc期間(strCSV(2), 0), fnc期間(strCSV(3), 0)})
        '予算比：予算に対して。予算だけの仕入先も行になる
        Call sub入力(Sub(d) d.rbn3_4.Checked = True)
        strCSV = fncCSV(mstrCSV)
        Assert.Equal(5, strCSV.Length)
        ' 予算比 for store 1 is 6000 / 12000 = 50.00; store 2 of supplier 100 has no budget and gets
        ' 0.00; the budget-only row has no purchases.
        Assert.Equal({"10,6000,50.00", "2,1500,0.00", "0,0,0.00"}, {fnc期間(strCSV(2), 0), fnc期間(strCSV(3), 0), fnc期間(strCSV(4), 0)})
        Assert.StartsWith("200,大阪物産,2,駅前店,", strCSV(4))
        Call sub終了()
    End Sub

    <Fact>
    Public Sub 店舗範囲と該当なしと保存の取消()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Call subData(fnc仕入("1, 20261210, 1, 100, 10, 6000, 10000", "1, 20261201, 2, 100, 2, 1500, 2000"))
        Call fnc開始()
        Call sub入力(Sub(d)
                       d.txt日付From.Text = "2026/12/16"
                       d.txt店舗From.Text = "2"
                       d.txt店舗To.Text = "2"
                   End Sub)
        Dim strCSV() As String = fncCSV(mstrCSV)
        ' With stores 2 to 2, only one data line follows the two heading lines.
        Assert.Equal(3, strCSV.Length)
        Assert.StartsWith("100,東京商事,2,駅前店,", strCSV(2))
        '保存の取消と拡張子違いは書かない
        Assert.Equal("ファイルの書出しを中止しました。", fnc実行(8, Nothing))
        Assert.Equal("ファイルの種類が正しくありません。", fnc実行(8, mstrCSV & ".txt"))
        ' A .txt name is refused before anything is written.
        Assert.False(File.Exists(mstrCSV & ".txt"))
        'データがなければ何も書かない
        Call sub入力(Sub(d) d.txt仕入先From.Text = "900")
        ' No supplier is numbered 900 or above, so there is no data; fnc実行 deleted the file first,
        ' so fncCSV returns Nothing.
        Assert.Null(fncCSV(mstrCSV))
        Assert.Equal("該当するデータがありません。", fncMsg())
        Call sub終了()
    End Sub

    <Fact>
    Public Sub 処理店舗の設定で店舗を絞る()
        If fnc別プロセス() IsNot Nothing Then Return
        ' Xml処理店舗=2 limits the output to store 2 even though the store range covers 0 to 99999.
        Call subINIT(False, "Xml処理店舗=2")
        Call subData(fnc仕入("1, 20261210, 1, 100, 10, 6000, 10000", "1, 20261201, 2, 100, 2, 1500, 2000"))
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        Dim strCSV() As String = fncCSV(mstrCSV)
        Assert.Equal(3, strCSV.Length)
        Assert.StartsWith("100,東京商事,2,駅前店,", strCSV(2))
        Call sub終了()
    End Sub

    <Fact>
    Public Sub 処理店舗の設定でタイトルのFlag1も店舗を絞る()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Call subDef("Xmlタイトル", "Dummy,,0001,000,0000,0000,0000,0000,0999,00000,0000,,000000000,0000000000000,0000000000000,0000000000,00000000,仕入先店舗別仕入推移表,,")
        ' subINIT(True) keeps the definition that subDef just changed while adding the store
        ' setting; with False it would delete that definition.
        Call subINIT(True, "Xml処理店舗=2")
        Call subData(fnc仕入("1, 20261210, 1, 100, 10, 6000, 10000", "1, 20261201, 2, 100, 2, 1500, 2000"))
        Call fnc開始()
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        ' With flag 0001 every company-1 supplier gets a line for store 2, including 200, which
        ' has no purchases.
        Assert.Equal({"100,東京商事,2,駅前店", "200,大阪物産,2,駅前店"},
                     fncCSV(mstrCSV).Skip(2).Select(Function(s) String.Join(",", s.Split(","c).Take(4))).ToArray)
        Call sub終了()
    End Sub

    <Fact>
    Public Sub タイトルのFlag2で仕入先を先に並べる()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Call subDef("Xmlタイトル", "Dummy,,0002,000,0000,0000,0000,0000,0999,00000,0000,,000000000,0000000000000,0000000000000,0000000000,00000000,仕入先店舗別仕入推移表,,")
        Call subData(fnc仕入("1, 20261210, 1, 100, 10, 6000, 10000"))
        Call fnc開始()
        Call sub入力(Sub(d)
                       d.txt日付From.Text = "2026/12/16"
                       d.txt仕入先To.Text = "200"
                   End Sub)
        Dim strCSV() As String = fncCSV(mstrCSV)
        ' With flag 0002 every supplier in 100 to 200 gets a line for every store, ordered by
        ' supplier first and then store.
        Assert.Equal({"100,東京商事,1,本店", "100,東京商事,2,駅前店", "200,大阪物産,1,本店", "200,大阪物産,2,駅前店"},
                     strCSV.Skip(2).Select(Function(s) String.Join(",", s.Split(","c).Take(4))).ToArray)
        Assert.Equal("10,6000,60.00", fnc期間(strCSV(2), 0))
        Call sub終了()
    End Sub

    <Fact>
    Public Sub 日付管理の週と締め月と年度末()
        '日曜始まり、締日 31 は２月末、期首１月の年度末は 12 月
        Dim obj As New cls日付管理 With {.mint週開始 = 1, .mint期首 = 1, .mint締日 = 31, .mintStartDate = 20260218}
        ' 2026/02/18 is a Wednesday, so the Sunday week is 02/15 to 02/21; closing day 31 becomes
        ' the end of February, 02/28.
        obj.Fnc日付範囲取得()
        obj.Fnc年月範囲取得()
        Assert.Equal({20260215, 20260221, 20260201, 20260228, 20261231}, {obj.mintStart週日付, obj.mintEnd週日付, obj.mintStart月日付, obj.mintEnd月日付, obj.mintEnd年日付})
        '土曜始まり、締日 30 の３月は２月末の翌日から、期首４月の年度末は同じ年の３月
        obj = New cls日付管理 With {.mint週開始 = 7, .mint期首 = 4, .mint締日 = 30, .mintStartDate = 20260301}
        ' 2026/03/01 is a Sunday, so the Saturday week is 02/28 to 03/06; February has no 30th, so
        ' March runs 03/01 to 03/30.
        obj.Fnc日付範囲取得()
        obj.Fnc年月範囲取得()
        Assert.Equal({20260228, 20260306, 20260301, 20260330, 20260330}, {obj.mintStart週日付, obj.mintEnd週日付, obj.mintStart月日付, obj.mintEnd月日付, obj.mintEnd年日付})
    End Sub

    <Fact>
    Public Sub CSVの書込みは作成と追記で失敗はFalse()
        Dim obj As New clsCommDB With {.mstrCSV_Write_File_Name = mstrCSV}
        Assert.True(obj.pfcCSV_Write_Item("MT2353", False, "古い"))
        Assert.True(obj.pfcCSV_Write_Item("MT2353", False, "見出し" & vbCrLf))
        Assert.True(obj.pfcCSV_Write_Item("MT2353", True, "1,東京,"))
        ' False replaces the file (the "古い" text is gone), and True appends "1,東京," followed by a
        ' line break, in Shift_JIS.
        Assert.Equal(SJIS.GetBytes("見出し" & vbCrLf & "1,東京," & vbCrLf), File.ReadAllBytes(mstrCSV))
        ' This path puts a file name under an existing file, so the write fails and returns False
        ' rather than throwing.
        obj.mstrCSV_Write_File_Name = Path.Combine(mstrCSV, "x.csv")
        Assert.False(obj.pfcCSV_Write_Item("MT2353", True, "1"))
    End Sub

End Class

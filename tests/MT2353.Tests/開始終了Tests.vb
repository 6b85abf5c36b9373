''' <summary>
''' 開始と終了.
''' </summary>
Public Class 開始終了Tests

    ''' <summary>
    ''' The messages the program shows before it forces an end when INIT.xml is missing or the
    ''' database cannot be reached.
    ''' </summary>
    Private Const INIT無し As String = "プログラム開始できませんでした。強制終了いたします。"
    Private Const DB無し As String = "データベースに接続できませんでした。強制終了いたします。"

    <Fact>
    Public Sub 初回起動で画面定義を書く()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Dim dlg As Frmプリント範囲 = fnc開始()
        ' The window title joins the program code and the report name.
        Assert.Equal("MT2353仕入先店舗別仕入推移表", fncUI(Function() dlg.Text))
        ' The first run writes the screen definition file, including its report header line.
        Assert.Contains("<Xml帳票ヘッダーB>Dummy,仕入先,仕入先名称,店舗,店舗名称,", File.ReadAllText(fncDef(), SJIS))
        Call sub終了()
    End Sub

    <Fact>
    Public Sub 次の起動は画面定義を読む()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        '店舗を隠し、仕入先の名前と位置を変える
        Call subDef("Xml店舗", "Dummy,店舗*:,0000,003,0220,0220,0003,0001,0003,00001,0000,部署,000000001,0000000000000,0000000099999,0000000005,00000001,,,")
        Call subDef("Xml仕入先", "Dummy,取引先:,0001,007,0300,0150,0001,0001,0008,00001,0000,仕入先,000000001,0000000000000,0000000999999,0000000006,00000001,,,")
        Dim dlg As Frmプリント範囲 = fnc開始()
        Assert.False(fncUI(Function() dlg.txt店舗From.Visible))
        ' The changed position fields put the supplier box at (420, 150) instead of the default
        ' (340, 120).
        Assert.Equal(New Drawing.Point(420, 150), fncUI(Function() dlg.txt仕入先From.Location))
        Assert.True(fncUI(Function() dlg.Controls.OfType(Of Label).Any(Function(l) l.Text = "取引先:" And l.Visible)))
        Call sub終了()
    End Sub

    <Fact>
    Public Sub INIT無しは開始できない()
        ' Host side: the child's output must hold the start-failure message, and no screen
        ' definition may have been written.
        Dim strOut As String = fnc別プロセス()
        If strOut IsNot Nothing Then
            Assert.Contains(INIT無し, strOut)
            Assert.False(File.Exists(fncDef()))
            Return
        End If
        ' Child side: INIT.xml is written and then deleted, so the program starts with no
        ' settings; subStart does not wait for the dialog, which never comes.
        Call subINIT(False)
        File.Delete(Path.Combine(mstrBin, "INI/INIT.xml"))
        Call subStart()
        ' The message-box text is printed so the host can check it in the child's output.
        Console.WriteLine(fncMsgBox())
        ' The sleep keeps this thread from ending the child with exit code 0 while the program
        ' shows its message and ends the process itself.
        Thread.Sleep(60000)
    End Sub

    <Fact>
    Public Sub DBに接続できなければ終了する()
        Dim strOut As String = fnc別プロセス()
        If strOut IsNot Nothing Then
            Assert.Contains(DB無し, strOut)
            Return
        End If
        '接続先を使われていないポートにする
        Call subINIT(False)
        ' Port 1 is changed into the connection string of the INIT.xml beside the program, so the
        ' connection fails.
        File.WriteAllText(Path.Combine(mstrBin, "INI/INIT.xml"), Text.RegularExpressions.Regex.Replace(File.ReadAllText(Path.Combine(mstrBin, "INI/INIT.xml"), SJIS), "Port=\d+", "Port=1"), SJIS)
        Call subStart()
        Console.WriteLine(fncMsgBox())
        Thread.Sleep(60000)
    End Sub

    <Fact>
    Public Sub 画面定義が読めなければ終了する()
        Dim strOut As String = fnc別プロセス()
        If strOut IsNot Nothing Then
            Assert.Contains("画面定義ファイルが読めません。", strOut)
            Return
        End If
        Call subINIT(False)
        ' An unclosed root element makes the screen definition unreadable as XML.
        File.WriteAllText(fncDef(), "<XmlData>", SJIS)
        Call subStart()
        Console.WriteLine(fncMsgBox())
        Thread.Sleep(60000)
    End Sub

    <Fact>
    Public Sub F1終了で担当者とCSVフォルダを保存する()
        If fnc別プロセス() IsNot Nothing Then Return
        ' Both values are changed in INIT.xml before the start, so the end must write them back.
        Call subINIT(False, "Xml担当者=00007", "XmlCSV_WRITE_PATHLast=/tmp/csv")
        Dim dtStart As Date = Now
        Dim dlg As Frmプリント範囲 = fnc開始()
        Assert.Equal("00007", fncUI(Function() dlg.CntHP.mcntHP_NAME(8)))
        Call sub終了()
        Dim strINIT As String = File.ReadAllText(Path.Combine(mstrBin, "INI/INIT.xml"), SJIS)
        ' The one-second allowance covers the coarse file-time resolution; a newer time proves
        ' INIT.xml was rewritten by this run.
        Assert.True(File.GetLastWriteTime(Path.Combine(mstrBin, "INI/INIT.xml")) >= dtStart.AddSeconds(-1))
        Assert.Contains("<Xml担当者>00007</Xml担当者>", strINIT)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>/tmp/csv</XmlCSV_WRITE_PATHLast>", strINIT)
    End Sub

End Class

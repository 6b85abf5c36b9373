''' <summary>
''' プリント範囲指定画面: layout, 設定, 担当者, 中止, input errors, free selection.
''' </summary>
Public Class 画面Tests

    <Fact>
    Public Sub 既定の定義で項目を並べる()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Dim dlg As Frmプリント範囲 = fnc開始()
        ' Heading items 0, 1 and 8 are the title, "本部" and the staff code; "00001" is the code the
        ' shipped settings give.
        Assert.Equal({"仕入先店舗別仕入推移表", "本部", "00001"}, fncUI(Function() {dlg.CntHP.mcntHP_NAME(0), dlg.CntHP.mcntHP_NAME(1), dlg.CntHP.mcntHP_NAME(8)}))
        Assert.Equal({New Drawing.Point(340, 120), New Drawing.Point(340, 180), New Drawing.Point(340, 220)},
                     fncUI(Function() {dlg.txt仕入先From.Location, dlg.txt日付From.Location, dlg.txt店舗From.Location}))
        ' The defaults are the full supplier range 0 to 999999, the full store range 0 to 99999,
        ' and today as the base date.
        Assert.Equal({"0", "999999", "0", "99999", Format(Now, "yyyy/MM/dd")},
                     fncUI(Function() {dlg.txt仕入先From.Text, dlg.txt仕入先To.Text, dlg.txt店舗From.Text, dlg.txt店舗To.Text, dlg.txt日付From.Text}))
        ' mbtnF(17) is Shift+F5 (13 to 24 are Shift+F1 to F12); with the default definition the
        ' 大分類 range and the group holding rbn1_1 stay hidden.
        Assert.Equal({True, True, False, True, True, False, False},
                     fncUI(Function() {dlg.rbn2_3.Checked, dlg.rbn3_1.Checked, dlg.txt大分類From.Visible, dlg.rbn2_4.Visible, dlg.CntFP.mbtnF(17).Enabled, dlg.CntFP.mbtnF(12).Enabled, dlg.rbn1_1.Parent.Visible}))
        Assert.Same(dlg.txt仕入先From, fncUI(Function() dlg.ActiveControl))
        '表示された項目は重ならない
        Dim rct() As Drawing.Rectangle = fncUI(Function() dlg.Controls.Cast(Of Control).Where(Function(c) c.Visible).Select(Function(c) c.Bounds).ToArray)
        ' Each pair of visible controls is checked once (intJ starts after intI), and the failure
        ' message shows both rectangles.
        For intI As Integer = 0 To rct.Length - 1
            For intJ As Integer = intI + 1 To rct.Length - 1
                Assert.False(rct(intI).IntersectsWith(rct(intJ)), rct(intI).ToString & rct(intJ).ToString)
            Next
        Next
        Call sub終了()
    End Sub

    <Fact>
    Public Sub F3中止で初期値に戻る()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Dim dlg As Frmプリント範囲 = fnc開始()
        ' The inputs, both option groups and the status line are all moved off their defaults, so
        ' F3 has something to reset.
        fncUI(Function()
                  dlg.txt仕入先From.Text = "5"
                  dlg.txt日付From.Text = "2020/01/01"
                  dlg.rbn2_1.Checked = True
                  dlg.rbn3_4.Checked = True
                  dlg.CntFP.mcntFPstrMsg = "x"
                  dlg.CntFP.cntsubFP_Disp(5)
                  Return True
              End Function)
        Call subKey(3)
        ' subKey only posts the click, so the test waits until the reset has reached the supplier
        ' box before reading the other fields.
        subWait(Function() fncUI(Function() dlg.txt仕入先From.Text = "0"))
        Assert.Equal({Format(Now, "yyyy/MM/dd"), "True", "True", ""}, fncUI(Function() {dlg.txt日付From.Text, dlg.rbn2_3.Checked.ToString, dlg.rbn3_1.Checked.ToString, dlg.CntFP.lblMsg.Text}))
        Call sub終了()
    End Sub

    '担当者コードを入力する
    Private Sub sub担当者(ByVal strCd As String)
        ' Key 13 is Shift+F1, which opens the staff-code entry form.
        Call subKey(13)
        Dim frm As Form = fncForm(Function(f) f.Visible AndAlso Not TypeOf f Is Frmプリント範囲 AndAlso fncControls(f).OfType(Of TextBox).Any)
        frm.Invoke(New MethodInvoker(Sub() fncControls(frm).OfType(Of TextBox).First.Text = strCd))
        ' The OK click is posted, not invoked, so this thread is not held while the click runs;
        ' the wait then ends once the form is hidden.
        frm.BeginInvoke(New MethodInvoker(Sub() fncControls(frm).OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()))
        subWait(Function() fncUI(Function() Not frm.Visible))
    End Sub

    <Fact>
    Public Sub ShiftF1で担当者を変える()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        ' Code 42 belongs to company 1 and code 77 to company 2.
        Call subData("INSERT INTO TANTO VALUES (1, 42, '山田'), (2, 77, '他社');")
        Dim dlg As Frmプリント範囲 = fnc開始()
        Call sub担当者("42")
        ' The accepted code is shown zero-padded to five digits.
        Assert.Equal("00042", fncUI(Function() dlg.CntHP.mcntHP_NAME(8)))
        '他社の担当者は登録されていない
        Call sub担当者("77")
        ' A company-2 code is refused with a message, and the heading keeps the last accepted
        ' code.
        Assert.Equal("担当者が登録されていません。", fncMsg())
        Assert.Equal("00042", fncUI(Function() dlg.CntHP.mcntHP_NAME(8)))
        Call sub終了()
        ' At the end the accepted code 00042 is written back to INIT.xml, not the refused 77.
        Assert.Contains("<Xml担当者>00042</Xml担当者>", File.ReadAllText(Path.Combine(mstrBin, "INI/INIT.xml"), SJIS))
    End Sub

    <Fact>
    Public Sub 入力誤りで実行しない()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Dim dlg As Frmプリント範囲 = fnc開始()
        ' The three cases are a non-numeric store, a store one past the 99999 maximum, and an
        ' impossible date.
        For Each strBad() As String In {New String() {"abc", "2026/12/16"}, New String() {"100000", "2026/12/16"}, New String() {"1", "2026/13/45"}}
            fncUI(Function()
                      dlg.txt店舗From.Text = strBad(0)
                      dlg.txt日付From.Text = strBad(1)
                      Return True
                  End Function)
            ' The error flag is read right after the text changes, so the check runs as soon as
            ' the text changes, before any function key is pressed.
            Assert.True(fncUI(Function() dlg.mblnERR_On), strBad(0) & " " & strBad(1))
            Assert.Equal("入力に誤りがあります。修正してください。", fncMsg())
        Next
        Call subKey(8)
        Thread.Sleep(1000)
        Assert.Equal("入力に誤りがあります。修正してください。", fncMsg())
        ' Exactly two forms must remain open, so F8 opened no save dialog while the error stood.
        Assert.Equal(1, fncUI(Function() Application.OpenForms.Count - 1))
        '直せば解除
        fncUI(Function()
                  ' The store is still "1" from the last case, so fixing the date leaves every
                  ' input valid and clears both the flag and the message.
                  dlg.txt日付From.Text = "2026/12/16"
                  Return True
              End Function)
        Assert.False(fncUI(Function() dlg.mblnERR_On))
        Assert.Equal("", fncMsg())
        Call sub終了()
    End Sub

    <Fact>
    Public Sub ShiftF5でプリンターを定義に書く()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        Dim dlg As Frmプリント範囲 = fnc開始()
        ' Key 17 is Shift+F5, which opens the printer settings form.
        Call subKey(17)
        Dim frm As FrmMT2353_設定 = CType(fncForm(Function(f) TypeOf f Is FrmMT2353_設定 AndAlso f.Visible), FrmMT2353_設定)
        frm.Invoke(New MethodInvoker(Sub() frm.mlst.SelectedItem = "PDF"))
        frm.BeginInvoke(New MethodInvoker(Sub() CType(frm.AcceptButton, Button).PerformClick()))
        ' The accept click is posted, so the test waits until heading item 11 shows the new
        ' printer.
        subWait(Function() fncUI(Function() dlg.CntHP.mcntHP_NAME(11) = "PDF"))
        ' The chosen printer is saved in the screen definition file, not in INIT.xml.
        Assert.Contains("<Xmlプリンター>PDF</Xmlプリンター>", File.ReadAllText(fncDef(), SJIS))
        Call sub終了()
    End Sub

    <Fact>
    Public Sub Flag10の店舗は選んだ店舗だけ集計する()
        If fnc別プロセス() IsNot Nothing Then Return
        Call subINIT(False)
        ' Giving this store line the third field 0010 hides the store range boxes and brings a 選択…
        ' button in their place.
        Call subDef("Xml店舗", "Dummy,店舗*:,0010,003,0220,0220,0003,0001,0003,00001,0000,部署,000000001,0000000000000,0000000099999,0000000005,00000001,,,")
        ' Supplier 100 gets one purchase in each of stores 1, 2 and 3.
        Call subData(fnc仕入("1, 20261210, 1, 100, 1, 100, 100", "1, 20261210, 2, 100, 2, 200, 200", "1, 20261210, 3, 100, 4, 400, 400"))
        Dim dlg As Frmプリント範囲 = fnc開始()
        Assert.False(fncUI(Function() dlg.txt店舗From.Visible))
        dlg.BeginInvoke(New MethodInvoker(Sub() dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "選択…").PerformClick()))
        Dim frm As Frm店舗選択 = CType(fncForm(Function(f) TypeOf f Is Frm店舗選択 AndAlso f.Visible), Frm店舗選択)
        frm.Invoke(New MethodInvoker(Sub()
                                         ' Checking items 1 and 2 chooses the second and third
                                         ' listed stores; the CSV below shows these are stores 2
                                         ' and 3.
                                         frm.mlst.SetItemChecked(1, True)
                                         frm.mlst.SetItemChecked(2, True)
                                     End Sub))
        frm.BeginInvoke(New MethodInvoker(Sub() CType(frm.AcceptButton, Button).PerformClick()))
        Call sub入力(Sub(d) d.txt日付From.Text = "2026/12/16")
        ' Skip(2) passes the title and column-heading lines, and only supplier, name, store and
        ' store name are compared; store 1 must be absent.
        Assert.Equal({"100,東京商事,2,駅前店", "100,東京商事,3,郊外店"}, fncCSV(mstrCSV).Skip(2).Select(Function(s) String.Join(",", s.Split(","c).Take(4))).ToArray)
        Call sub終了()
    End Sub

End Class

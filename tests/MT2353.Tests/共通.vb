<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト共通. The program reads its settings beside its executable and may end with End, so each test
''' runs in a process of its own (this assembly's Main), where it starts the program as its executable
''' does and drives it from a second thread, as a user would through the function keys.
''' </summary>
Public Module 共通

    Public ReadOnly mstrBin As String = Path.GetDirectoryName(New Uri(GetType(共通).Assembly.CodeBase).LocalPath)
    Public ReadOnly mstrSrc As String = Path.GetFullPath(Path.Combine(mstrBin, "../../../../../src"))
    Public ReadOnly SJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
    Private ReadOnly mevtStart As New ManualResetEvent(False)
    Private ReadOnly mevtEnd As New ManualResetEvent(False)
    Private mblnDB As Boolean

    '子プロセス：MT2353_TEST のテストを実行し、テストが起動を求めればプログラムを起動する
    Public Sub Main()
        Dim strTest() As String = Environment.GetEnvironmentVariable("MT2353_TEST").Split("|"c)
        Dim thd As New Thread(Sub()
                                  Try
                                      Dim typ As Type = GetType(共通).Assembly.GetType(strTest(0))
                                      typ.GetMethod(strTest(1)).Invoke(Activator.CreateInstance(typ), Nothing)
                                      Console.Out.Flush()
                                      Environment.Exit(0)
                                  Catch ex As Exception
                                      Console.WriteLine(If(ex.InnerException, ex).ToString)
                                      Console.Out.Flush()
                                      Environment.Exit(1)
                                  End Try
                              End Sub)
        AddHandler Application.ThreadException, Sub(s, e)
                                                     Console.WriteLine(e.Exception.ToString)
                                                     Console.Out.Flush()
                                                     Environment.Exit(2)
                                                 End Sub
        thd.Start()
        mevtStart.WaitOne()
        GetType(mFrmMT2353).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
        mevtEnd.Set()
        thd.Join()
    End Sub

    ''' <summary>
    ''' In the test host: runs the calling test (or strTest of its class) in a process of its own and
    ''' returns what that wrote; it must end with 0. In that process: Nothing, and the test goes on.
    ''' </summary>
    Public Function fnc別プロセス(Optional ByVal strTest As String = Nothing) As String
        Dim mth As Reflection.MethodBase = New StackFrame(1).GetMethod()
        If strTest Is Nothing Then
            If Environment.GetEnvironmentVariable("MT2353_TEST") IsNot Nothing Then Return Nothing
            strTest = mth.Name
        End If
        Call subDB_Create()
        Dim psi As New ProcessStartInfo("mono", "--debug """ & Path.Combine(mstrBin, "MT2353.Tests.exe") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = mstrBin}
        psi.EnvironmentVariables("MT2353_TEST") = If(strTest.Contains("|"), strTest, mth.DeclaringType.FullName & "|" & strTest)
        Using prc As Process = Process.Start(psi)
            Dim tsk = prc.StandardOutput.ReadToEndAsync()
            If prc.WaitForExit(240000) = False Then prc.Kill()
            prc.WaitForExit()
            Assert.True(prc.ExitCode = 0, "exit " & prc.ExitCode & vbLf & tsk.Result)
            Return tsk.Result
        End Using
    End Function

    '試験用データベース（INIT.xml の接続先の名前 + _test）を作り直す
    Private Sub subDB_Create()
        If mblnDB Or Environment.GetEnvironmentVariable("MT2353_TEST") IsNot Nothing Then Exit Sub
        Dim csb As New NpgsqlConnectionStringBuilder(fncConnection())
        Dim strDB As String = csb.Database
        csb.Database = "postgres"
        Using cnn As New NpgsqlConnection(csb.ToString)
            cnn.Open()
            Call New NpgsqlCommand("DROP DATABASE IF EXISTS " & strDB, cnn).ExecuteNonQuery()
            Call New NpgsqlCommand("CREATE DATABASE " & strDB, cnn).ExecuteNonQuery()
        End Using
        Call subSQL(File.ReadAllText(Path.Combine(mstrSrc, "DB/MT2353.sql")))
        mblnDB = True
    End Sub

    Private Function fncConnection() As String
        Dim strINIT As String = File.ReadAllText(Path.Combine(mstrSrc, "INI/INIT.xml"), SJIS)
        Dim strConn As String = Split(Split(strINIT, "<XmlDB接続>")(1), "</XmlDB接続>")(0)
        Return strConn.Replace("Database=mt2353;", "Database=mt2353_test;")
    End Function

    Public Sub subSQL(ByVal strSQL As String)
        Using cnn As New NpgsqlConnection(fncConnection())
            cnn.Open()
            Call New NpgsqlCommand(strSQL, cnn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Masters and purchases of a test: every table emptied, then strSQL.
    ''' </summary>
    Public Sub subData(ByVal strSQL As String)
        Call subSQL("TRUNCATE SIRDATA, YOSAN, SIIRE, TENPO, TANTO, SNAME, BUMON, MAKER; UPDATE SYSTM SET HAJIME = 4, SIME = 0;" & strSQL)
    End Sub

    ''' <summary>
    ''' INIT.xml beside the program: the shipped one pointed at the test database, with each
    ''' "element=value" of strSet changed; the screen definition removed unless blnDef.
    ''' </summary>
    Public Sub subINIT(ByVal blnDef As Boolean, ByVal ParamArray strSet() As String)
        Dim strINIT As String = File.ReadAllText(Path.Combine(mstrSrc, "INI/INIT.xml"), SJIS).Replace("Database=mt2353;", "Database=mt2353_test;")
        For Each strItem As String In strSet
            Dim strKey() As String = strItem.Split("="c)
            strINIT = Text.RegularExpressions.Regex.Replace(strINIT, "<" & strKey(0) & "(>[^<]*</" & strKey(0) & ">| />)", "<" & strKey(0) & ">" & strKey(1) & "</" & strKey(0) & ">")
        Next
        File.WriteAllText(Path.Combine(mstrBin, "INI/INIT.xml"), strINIT, SJIS)
        If blnDef = False Then File.Delete(fncDef())
    End Sub

    Public Function fncDef() As String
        Return Path.Combine(mstrBin, "INI/MT2353_仕入先店舗別仕入推移表.xml")
    End Function

    '画面定義の一行を書き換える（ファイルがなければ初回の起動に書かせる）
    Public Sub subDef(ByVal strElement As String, ByVal strLine As String)
        If File.Exists(fncDef()) = False Then fnc別プロセス(GetType(開始終了Tests).FullName & "|初回起動で画面定義を書く")
        Dim strXml As String = File.ReadAllText(fncDef(), SJIS)
        strXml = Text.RegularExpressions.Regex.Replace(strXml, "<" & strElement & ">[^<]*<", "<" & strElement & ">" & strLine & "<")
        File.WriteAllText(fncDef(), strXml, SJIS)
    End Sub

    Public ReadOnly mstrCSV As String = Path.Combine(Path.GetTempPath, "mt2353_test.csv")
    Private Const 名称 As String = "INSERT INTO SIIRE VALUES (1, 100, '東京商事'), (1, 200, '大阪物産'), (2, 100, '他社仕入');" &
                                 "INSERT INTO TENPO VALUES (1, 1, '本店', 10), (1, 2, '駅前店', 20), (1, 3, '郊外店', 20);" &
                                 "INSERT INTO SNAME VALUES (1, 51, 10, '百貨店', '', 0, 0), (1, 51, 20, '路面店', '', 0, 0);"

    '仕入先と店舗、仕入（会社、日付、店舗、仕入先、数量、下代、上代）
    Public Function fnc仕入(ByVal ParamArray strRow() As String) As String
        Return 名称 & "INSERT INTO SIRDATA (KAISYA, SIRDATE, TENPO, SIIRE, KOSU, DKEI, UKEI) VALUES (" & String.Join("), (", strRow) & ");"
    End Function

    '画面の入力を変える
    Public Sub sub入力(ByVal act As Action(Of Frmプリント範囲))
        fncUI(Function()
                  act(gFrmプリント範囲)
                  Return True
              End Function)
    End Sub

    ''' <summary>
    ''' Starts the program as its executable does and waits for its dialog.
    ''' </summary>
    Public Function fnc開始() As Frmプリント範囲
        Dim evtIdle As New ManualResetEvent(False)
        'メッセージループが空けば開始処理は終わっている
        AddHandler Application.Idle, Sub() evtIdle.Set()
        Call subStart()
        evtIdle.WaitOne(60000)
        Return CType(fncForm(Function(f) TypeOf f Is Frmプリント範囲 AndAlso f.Visible), Frmプリント範囲)
    End Function

    'プログラムを起動する（待たない）
    Public Sub subStart()
        mevtStart.Set()
    End Sub

    '条件が満たされるまで待つ
    Public Sub subWait(ByVal fnc As Func(Of Boolean), Optional ByVal intSec As Integer = 60)
        Dim dtEnd As Date = Now.AddSeconds(intSec)
        Do Until fnc()
            If Now > dtEnd Then Throw New TimeoutException("waited " & intSec & "s")
            Thread.Sleep(100)
        Loop
    End Sub

    '画面のスレッドで実行する
    Public Function fncUI(Of T)(ByVal fnc As Func(Of T)) As T
        Return CType(gFrmプリント範囲.Invoke(fnc), T)
    End Function

    '開いているフォーム（なければ Nothing）
    Public Function fncFind(ByVal fnc As Func(Of Form, Boolean)) As Form
        Try
            Return Application.OpenForms.Cast(Of Form).ToArray.FirstOrDefault(Function(f) f.IsHandleCreated AndAlso fnc(f))
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    '開くまで待つ
    Public Function fncForm(ByVal fnc As Func(Of Form, Boolean)) As Form
        subWait(Function() fncFind(fnc) IsNot Nothing)
        Return fncFind(fnc)
    End Function

    'ファンクションキー（13-24 は Shift+F1-F12）をクリックする
    Public Sub subKey(ByVal intKey As Integer)
        gFrmプリント範囲.BeginInvoke(New MethodInvoker(Sub() gFrmプリント範囲.CntFP.mbtnF(intKey).PerformClick()))
    End Sub

    ''' <summary>
    ''' Waits for a message box, answers OK and returns its text.
    ''' </summary>
    Public Function fncMsgBox() As String
        Dim frm As Form = fncForm(Function(f) f.GetType.Name = "MessageBoxForm")
        Dim strText As String = frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm).ToString
        frm.BeginInvoke(New MethodInvoker(Sub() frm.AcceptButton.PerformClick()))
        Return strText
    End Function

    Public Function fncMsg() As String
        Return fncUI(Function() gFrmプリント範囲.CntFP.lblMsg.Text)
    End Function

    ''' <summary>
    ''' Answers the save dialog (title ending in strTitle) with strFile; Nothing cancels it.
    ''' </summary>
    Public Sub subSave(ByVal strTitle As String, ByVal strFile As String)
        Dim frm As Form = fncForm(Function(f) f.Visible AndAlso f.Text.EndsWith(strTitle))
        frm.Invoke(New MethodInvoker(Sub()
                                         If strFile Is Nothing Then
                                             frm.CancelButton.PerformClick()
                                         Else
                                             fncControls(frm).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
                                             frm.AcceptButton.PerformClick()
                                         End If
                                     End Sub))
    End Sub

    Public Function fncControls(ByVal ctl As Control) As IEnumerable(Of Control)
        Return ctl.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(fncControls(c)))
    End Function

    ''' <summary>
    ''' Presses F5-F8 (intKey) and answers its save dialog, if one comes, with strFile; returns the
    ''' status line once the run has ended (with strEnd or a message of no data, of an input error, of
    ''' a cancel or of a wrong file type).
    ''' </summary>
    Public Function fnc実行(ByVal intKey As Integer, ByVal strFile As String, Optional ByVal strEnd As String = "ＣＳＶファイルの書出しが終了しました。") As String
        Dim strDone() As String = {strEnd, "該当するデータがありません。", "入力に誤りがあります。修正してください。", "ファイルの書出しを中止しました。", "ファイルの種類が正しくありません。"}
        Dim frm As Form = Nothing
        If strFile IsNot Nothing Then File.Delete(strFile)
        Call subKey(intKey)
        subWait(Function()
                    frm = fncFind(Function(f) f.Visible AndAlso f.Text.EndsWith("書出し"))
                    Return frm IsNot Nothing OrElse strDone.Contains(fncMsg())
                End Function)
        If frm IsNot Nothing Then
            Call subSave(frm.Text, strFile)
            subWait(Function() strDone.Contains(fncMsg()))
        End If
        Return fncMsg()
    End Function

    'F8 ＣＳＶ：書いた行（書かなければ Nothing）
    Public Function fncCSV(ByVal strFile As String) As String()
        Call fnc実行(8, strFile)
        If File.Exists(strFile) = False Then Return Nothing
        Return File.ReadAllLines(strFile, SJIS)
    End Function

    'F1 終了、プログラムの終わりを待つ
    Public Sub sub終了()
        Call subKey(1)
        If mevtEnd.WaitOne(60000) = False Then Throw New TimeoutException("no end")
    End Sub

End Module

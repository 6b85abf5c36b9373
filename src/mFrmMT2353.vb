''' <summary>
''' Produces a supplier-by-store report of quantities, amounts and ratios over thirteen periods, run
''' from a hidden shell form. Load opens or adopts the database connection, shares it with the
''' helper objects and sub forms, loads initial settings, reads or creates the screen-definition XML
''' and defines the in-memory tables. Shown wires the range dialog's events to the handlers here and
''' shows it modally; its function keys arrive in gFrmプリント範囲_Out. There the choices are checked and
''' the periods computed. The aggregate form runs per period and its rows are merged into gdtbMain
''' by supplier and store, then rates are added and rows sorted before display, print, PDF or CSV
''' output.
''' </summary>
Public Class mFrmMT2353

    'ランタイム用宣言（使用PG専用）
    Dim mblnDBOpen As Boolean

#Region "グローバル定数定義"
    '画面定義_ファイル定数定義
    Private mstr画面定義_File As String = "\INI\MT2353_仕入先店舗別仕入推移表.xml"

    ''' <summary>
    ''' Full path of the screen-definition XML, built in subXml_画面定義_Read from the startup path plus
    ''' mstr画面定義_File. subXML_NoFile writes its default definition to this same path, so the next
    ''' start reads that file instead of the defaults.
    ''' </summary>
    Dim mstrXml画面定義_File As String

    '文字コード
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Deserialized screen definition; each member is one comma-separated record whose fields are
    ''' split by position in subXml_to_項目Data. XmlData is a Structure, so even while this holds
    ''' Nothing it is a default instance whose members can be assigned, which subXML_NoFile relies
    ''' on when no file exists.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing

    ''' <summary>
    ''' One serializer serves both the read in subXml_画面定義_Read and the default write in
    ''' subXML_NoFile, so both sides use the same XmlData element layout; changing XmlData changes
    ''' the file format for both.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    '件数
    Dim mdecRec_Cnt As Decimal = 0
    Dim mdecRec_Cnt_M As Decimal = 0
    Dim mdecRec_Cnt_T As Decimal = 0
#End Region

    '単票用宣言 
    Private mTxtBox As NnsTextBox.NnsTextBox        'テキストボックス
    Private mintTag As Integer                      'TTAG
    ''' <summary>
    ''' Raw command-line text, captured in Load before the XML is read, because subXml_to_項目Data
    ''' ends by splitting it on commas into gudtCommandData.
    ''' </summary>
    Private mstrCommand As String                   'CommandLineParam
    ''' <summary>
    ''' Index of the field that last raised Got on the range dialog; gFrmプリント範囲_Got compares against
    ''' it so a repeated Got for the same field returns at once.
    ''' </summary>
    Private mintBakGot_e As Integer                 'GetFocus前TEXTBOX
    Private mblnBumonFree_Get As Boolean = False    '自由部門条件設定(True=あり)
    Private mblnMakerFree_Get As Boolean = False    '自由メーカー条件設定(True=あり)
    Private mblnkisetFree_Get As Boolean = False    '自由季節条件設定(True=あり)

    '**************************
    '********　終了処理　********
    '**************************
    Private Sub mFrmMT2353_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        '担当者Set
        gobjCommDB.Xml初期設定.Xml担当者 = Format$(glngIni担当者, "00000")
        '担当Level
        gobjCommDB.Xml初期設定.Xml担当Level = Format$(gintIni担当Level, "0")
        'CSV書き込みPath
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        ' Runs after the staff code, staff level and last CSV path have been put back into
        ' Xml初期設定, so it sees the values from this session. The staff code goes back as five
        ' digits, e.g. 42 becomes 00042, and the level as one digit.
        Call gobjCommDB.psb共通終了()

        ' Closes the connection only when Load opened it itself; when a connection was already
        ' open on entry, mblnDBOpen is False and that connection is left open for its owner.
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' The shared helper objects and forms are released only after the connection is closed,
        ' since Load gave each of them a reference to that same connection.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBunri = Nothing
        gobjDBnri = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSiire = Nothing
        gobjSyohn = Nothing

        'フォームクラス
        gFrmMs_Get = Nothing

        'フォームクラス
        gFrm集計明細 = Nothing

        'フォームクラス
        gFrmプリント範囲 = Nothing

        'システムセレクト用'clsSNAME
        gobjSNAME = Nothing

    End Sub

    '**************************
    '********　開始処理　********
    '**************************
    Private Sub mFrmMT2353_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'バージョンセット
        gstrVER = "Ver " & Me.ProductVersion

        '現在のアプリケーションの起動されているパス
        gstrAPL_PATH = Application.StartupPath
        ' The common object receives the startup path before pfc共通開始 runs; a False result from
        ' that call ends the program at once with End after a message box.
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '共通部開始処理
        If gobjCommDB.pfc共通開始() = False Then
            'メッセージ：プログラム開始できませんでした。強制終了いたします。
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'DBオープン（実行DB？）していれば,DBｵｰﾌﾟﾝしない
        If mcnnMate.State = ConnectionState.Closed Then
            ' A new connection is opened only when the module-level mcnnMate is closed. On failure
            ' the program ends with End, because every later step in Load queries the database.
            If gobjCommDB.pfcDBOpen() = False Then
                'メッセージ:データベースに接続できませんでした。強制終了いたします。
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            ' The new connection is copied back to mcnnMate and mblnDBOpen is set, which is how
            ' FormClosed later knows it must close it.
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            ' An already open mcnnMate is adopted into the common object instead, and mblnDBOpen
            ' stays False so FormClosed leaves that connection open.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        'DB変更
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Every helper object and sub form gets this one connection; a helper added to this screen
        ' must also be given it here, before the first query below, or it would work on its own
        ' unset connection.
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjDBnri.mcnnMate = gobjCommDB.mcnnMate      'DB分類
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate       'SNAME

        ' Besides the connection, these helpers and the range dialog receive the common object
        ' itself, so they share its settings and message lookup with this form.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjDBnri.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        gobjSNAME.mobjcommDB = gobjCommDB

        'StartDateTime取得
        gobjCommDB.pfcGetSysdate()

        ' The database start date and time stored here are replaced further down in Load by values
        ' taken from the local clock with Now.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '-----------------------------------------------------------------------------
        'INIT.xmlから情報をグローバル変数に移し変える
        '-----------------------------------------------------------------------------
        '会社コード("save")
        gintIni会社 = CType(gobjCommDB.Xml初期設定.Xml会社, Integer)
        '店舗
        gintIni店舗 = CType(gobjCommDB.Xml初期設定.Xml店舗, Integer)
        '名称
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        '端末
        gintIni端末 = CType(gobjCommDB.Xml初期設定.Xml端末, Integer)
        '端末名称
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        '担当者
        glngIni担当者 = CType(gobjCommDB.Xml初期設定.Xml担当者, Long)
        '複数起動
        gintIni複数起動 = CType(gobjCommDB.Xml初期設定.Xml複数起動, Integer)
        'オラクル接続-------------------ADD START 2010.02.10
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        'オラクル接続-------------------ADD   END 2010.02.10

        'CSV読込Title -------------------------------ADD START 2010.04.01--------------------------------
        'CSV読込Path
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        ' CType on these setting strings throws when a value is empty or not numeric, so a
        ' malformed initial-settings file stops Load at the first such conversion.
        gintIniCSV_READ_Last = CType(gobjCommDB.Xml初期設定.XmlCSV_READ_Last, Integer)

        'CSV書き込みPath
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        ' gintIniCSV_WRITE_Last decides in subＣＳＶ書出処理 whether the save dialog starts at the last
        ' used CSV path (value 1) or at the configured CSV path (any other value).
        gintIniCSV_WRITE_Last = CType(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last, Integer)

        'EXCELパス
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH

        'PDFパス
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH

        'LOGパス
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH

        'LOG書込みの有無
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        'CSV読込Title -------------------------------ADD  END  2010.04.01--------------------------------

        '端末Level
        gintIni端末Level = CType(gobjCommDB.Xml初期設定.Xml端末Level, Integer)
        '担当Level
        gintIni担当Level = CType(gobjCommDB.Xml初期設定.Xml担当Level, Integer)
        'メンテMode
        gintIniメンテMode = CType(gobjCommDB.Xml初期設定.XmlメンテMode, Integer)

        '実行チェック（フラグ）
        gblnIni実行chk = CType(gobjCommDB.Xml初期設定.Xml実行チェック, Boolean)

        'スーパーパスワード
        gintIniSuperPassWord = CType(gobjCommDB.Xml初期設定.XmlSuperPassWord, Integer)
        '----- ADD START 2010.04.14 -----
        '印刷機NO
        gintIniPrintNo = CType(gobjCommDB.Xml初期設定.XmlPrintNo, Integer)
        '----- ADD  END  2010.04.14 -----
        '-------------------- ADD START　2010.8.20
        '検索桁数
        gintIni検索 = CType(gobjCommDB.Xml初期設定.Xml検索, Integer)

        '処理店舗 
        gintIni処理店舗 = CType(gobjCommDB.Xml初期設定.Xml処理店舗, Integer)

        'プリンター
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        '-------------------- ADD  End　2010.8.20

        gintIni週開始曜日 = CType(gobjCommDB.Xml初期設定.Xml週開始曜日, Integer)
        ' These three are plain CType conversions as well; they are only copied into globals here
        ' and not read again in this form.
        gintIni下代表示 = CType(gobjCommDB.Xml初期設定.Xml下代表示, Integer)
        gintIniTotalPage = CType(gobjCommDB.Xml初期設定.XmlTotalPage, Integer)

        'SNAME名称マスタより下代段を設定
        gintSyohnTenpoLock = 0
        ' Reads one name-master entry for the configured company through gobjSNAME. When
        ' fncその他名_get succeeds, that entry's VALUE1 becomes gintSyohnTenpoLock; otherwise it stays
        ' at the 0 set just above.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40

            If .fncその他名_get = True Then
                gintSyohnTenpoLock = CType(.mudtSNAME(0).mdecVALUE1, Integer)
            End If

        End With

        ' Must run before subXml_画面定義_Read, whose conversion step splits mstrCommand into
        ' gudtCommandData; with the order reversed the command values would be empty.
        mstrCommand = Command()

        ' Depends on gstrAPL_PATH set above for the file path; on a read or conversion error it
        ' shows a message and ends the program instead of returning.
        Call subXml_画面定義_Read()

        ''システムマスタ読込み
        gobjSystm.subシステム_Clear_All()                      'システムマスタUDTクリア
        ' The system master row for the configured company provides the fiscal start and closing
        ' day; both are handed to gobj日付管理 together with the week start, and sub日付範囲_Set resets
        ' them again before each run.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        ' Start date and time are retaken from the local clock as yyyyMMdd and HHmmss integers,
        ' e.g. a time of 2:05:09 PM becomes 140509; these replace the database values stored
        ' earlier.
        gintSTART_Date = CType(Format(Now, "yyyyMMdd"), Integer)
        gintSTART_Time = CType(Format(Now, "HHmmss"), Integer)

        ' The three in-memory tables get their columns and keys only once, here. Later runs merely
        ' Clear their rows; calling these setters a second time would add the same column names
        ' again, and DataColumnCollection.Add throws on a duplicate name.
        subMainDataTable_Set()
        subTotalDataTable_Set()

        subSNAMEDataTable_Set()

    End Sub

    '******************************
    '*********　　初期処理ー２　　*********
    '******************************
    Private Sub FrmMT2353_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        Dim intI As Integer

        'プリント指示画面
        With gFrmプリント範囲

            'イベント応答設定
            AddHandler .Frmプリント範囲_ShownGo, AddressOf Me.gFrmプリント範囲_ShownGo
            ' Every event the range dialog raises is routed to a public handler below. They are
            ' attached before ShowDialog so the dialog's first Shown already reaches
            ' gFrmプリント範囲_ShownGo, and its function keys reach gFrmプリント範囲_Out.
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf Me.gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf Me.gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf Me.gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf Me.gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf Me.gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf Me.gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf Me.gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf Me.gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf Me.gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf Me.gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf Me.gFrmプリント範囲_Chk2Chg

            '画面名称
            .mstr画面定義_File = mstr画面定義_File

            ' ReDim sizes each dialog array, but the next assignment replaces it with this form's
            ' array object, so the dialog and this form share the same definition elements; the
            ' default ticks set further down through the dialog therefore land in the shared
            ' arrays.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' The title is field Memo1 of definition row 0, the title record, with trailing spaces
            ' removed; it is reused for the caption, the CSV file name and the PDF file name.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd  'ヘッダータイトル作成

            .Text = gstrPgmId & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle           '画面タイトル
            .CntHP.mcntHP_NAME(1) = gstrIni名称            'ユーザー名
            .CntHP.mcntHP_NAME(2) = gstrVER             'バージョン
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")    '店舗ｺｰﾄﾞ
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")    '端末ｺｰﾄﾞ
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0") '担当者(担当者ｺｰﾄﾞ)
            ' A printer named in the screen definition is shown in header slot 11; an empty or
            ' blank entry leaves that slot as mcntHP_Init set it.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then      'プリンタ
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            '画面右下のF1?F12ボタン名称文字設定
            .CntFP.mcntFP_Init()
            ' Each key slot has an enabled flag, a key label, a button text and two colours. Slots
            ' 1 to 12 are labelled F1 to F12, while slot 13 is labelled F1 and slot 17 F5, i.e.
            ' twelve places past F1 and F5.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black
            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ
            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Copies the initial enabled flags of all 24 slots into Fkey before the first display.
            ' Several are overridden below: F3 and slots 13 and 17 start disabled here but are
            ' enabled before subFkey_Function.
            For intI = 1 To 24
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)    'FUNCTIONキー
            Next

            .CntFP.cntsubFP_Disp(1)   'FUNCTIONキー表示

            '初期化
            .mblnChk_Cancel = False

            ' The staff code is shown again with five digits, e.g. 42 as 00042, replacing the
            ' ####0 form set in the header block above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            .Fkey(1) = True          '終了
            .Fkey(3) = True          '中止
            .Fkey(5) = True          '表示
            .Fkey(6) = True          '即印字
            .Fkey(7) = True          'ＰＤＦ
            .Fkey(8) = True          'CSV
            .Fkey(12) = False          '実行

            .Fkey(13) = True         '担当者
            .Fkey(17) = True         '設定

            ' Applies the final Fkey flags; F12 stays disabled, so no F12 press reaches
            ' gFrmプリント範囲_Out.
            .subFkey_Function()

            ' Sets gint処理タイプ from the first command-line value, which subXml_to_項目Data stored
            ' during Load.
            Call subCommand_処理()

            ' Default ticks before the dialog opens: all three boxes of check group 1, item 1 of
            ' radio group 1, item 3 of radio group 2 and item 1 of radio group 3, all set in the
            ' shared definition arrays.
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True
            .gudtチェックボックス項目Data(1).mblnchkNm3_Chk = True

            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtラジオボックス項目Data(2).mblnchkNm3_Chk = True
            .gudtラジオボックス項目Data(3).mblnchkNm1_Chk = True

            .gblnSNAME_Home_get = True

            ' Blocks until the dialog closes; every report run happens inside the handlers it
            ' raises meanwhile, and afterwards the shell form closes itself.
            .ShowDialog()

            ' Mono ignores Close on a disabled form, so the shell is enabled for its own close.
            Me.Enabled = True
            Me.Close()

        End With

    End Sub

#Region "Command項目処理"
    '**************************
    '***　コマンドライン処理　***
    '**************************
    Private Sub subCommand_処理()

        '-----------------------------------------------------------------------------------------------------
        'コマンドライン取得　１：処理タイプ
        If gudtCommandData(1).mstrCommand = "" Then
            ' An empty first command value gives type 0. Otherwise Val reads only the leading
            ' number, so 2abc gives 2, and text with no leading digits gives 0.
            gint処理タイプ = 0
        Else
            gint処理タイプ = CType(Val(gudtCommandData(1).mstrCommand), Integer)
        End If

    End Sub

#End Region


#Region "XML関連処理"
    '*******************************
    '*********  XML読込処理  ***********
    '*******************************
    Private Sub subXml_画面定義_Read()

        ' Application.StartupPath has no trailing separator and mstr画面定義_File begins with one, so
        ' the two join into a path inside the INI folder under the program directory.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        'XMLドキュメント読み込み
        If IO.File.Exists(mstrXml画面定義_File) = True Then

            ' Read with Shift_JIS, the same encoding subXML_NoFile writes with, so a default file
            ' written on first start reads back unchanged.
            Dim objStreamReader As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                '逆シリアル化してインスタンスを得る
                mXml画面定義 = CType(serializer.Deserialize(objStreamReader), XmlData)
                objStreamReader.Close()

                ' Converted only after a successful read. Because the call is inside the Try, a
                ' conversion error such as a record with too few fields or a non-numeric value
                ' also ends in the Catch below.
                Call subXml_to_項目Data()

            Catch ex As Exception
                With gobjCommDB
                    ' Message 90 is looked up through the common object; when that lookup fails no
                    ' box is shown, but the program still ends.
                    If .FncGET_MSG(90, 90) = True Then
                        'メッセージ
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                objStreamReader.Close()
                ' The program ends as on the other start failures; Close on this disabled shell in Load is
                ' ignored under Mono, and Load would go on without a definition.
                End
            End Try

        Else
            ' Without a file, defaults are written to disk first and then converted exactly as a
            ' read file would be, so the next start finds and reads the file.
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub

    '*******************************
    '*********  XMLファイルなし処理  ***********
    '*******************************
    Private Sub subXML_NoFile()


        '名称
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        'タイトル
        mXml画面定義.Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,仕入先店舗別仕入推移表                                        ,                  ,"
        '店舗
        mXml画面定義.Xml店舗 = "Dummy,店舗*: 　　　　,0001,003,0220,0220,0003,0001,0003,00001,0000,部署                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        '年月
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0110,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        '日付
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,001,0220,0180,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000088888888,0000000010,00000000,基準日付を設定してください。                                   ,                  ,"
        '大分類
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0270,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        '分類
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0370,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        '部門
        mXml画面定義.Xml部門 = "Dummy,部門*: 　　 　 ,0000,006,0220,0270,0000,0000,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        '仕入先
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0001,007,0220,0120,0001,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        'メーカー
        mXml画面定義.Xmlメーカー = "Dummy,ブランド*: ,0000,008,0220,0260,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,ブランドを設定してください。　０－９９９９９９９９９       ,                  ,"
        '商品
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0260,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        '得意先
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        '担当者
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        'クラス
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        '委託
        mXml画面定義.Xml委託 = "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　                  ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"
        'レポート位置
        mXml画面定義.Xmlレポート = "Dummy,対象在庫 : ,0000,015,0220,0400,0000,0000,0999,00001,0000,対象在庫　　          ,000000001,         -100,0000000099999,0000000005,00000000,対象在庫数を設定してください。　０－９９９９  　　       ,                  ,"
        'レジ
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        '品番
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        'カラー
        mXml画面定義.Xmlカラー = "Dummy,払出店舗*: 　,0000,021,0220,0170,0000,0000,1331,00001,0000,店舗　　              ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　　　　　　　　　　　　     ,                  ,"
        'サイズ
        mXml画面定義.Xmlサイズ = "Dummy,入庫店舗*:   ,0000,021,0220,0345,0000,0000,1331,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　　　　　　　　　　　　     ,                  ,"
        '季節
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0000,021,0220,0160,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        '年月日
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        '年月日２
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        '年月日３
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        '年月日４
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        '年月日５
        mXml画面定義.Xml年月日５ = "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        '店舗 
        mXml画面定義.Xml店舗１ = "Dummy,入庫部署*:   ,0000,003,0220,0395,0000,0000,0003,00001,0000,部署                  ,000000001,0000000000000,0000000099999,0000000005,00000001,入庫部署を設定してください。　０－９９９９９                   ,                  ,"
        'テンダー
        mXml画面定義.Xmlテンダー = "Dummy,テンダー*: ,0000,003,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"
        'チェック1
        mXml画面定義.Xmlチェック1 = "Dummy,0,プリント    ,220,520,600,062,1,100,024,部署別　,1,250,024,店舗別　,1,400,024,全店合計,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        'チェック2
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,050,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        'ラジオ1
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,レポート種別,220,450,600,062,1,100,024,分類別  ,1,250,024,大分類別,0,250,030,分類別  ,0,250,060,部門別  ,0,400,030,仕入先別,0,550,030,単品別(数量)    ,0,550,060,単品別(金額),0,040,205,粗利益額,"
        'ラジオ2
        mXml画面定義.Xmlラジオ2 = "　Dummy,1,期間指定    ,010,114,200,200,1,040,040,前１２日,1,040,080,前１２週,1,040,120,前１２月,1,040,160,本年度　,0,060,200,年　次  ,0,060,240,期間指定,0,588,014,box7,0,588,014,box8,"
        'ラジオ3
        mXml画面定義.Xmlラジオ3 = "　Dummy,1,タイプ指定  ,010,336,200,205,1,040,040,原価率  ,1,040,080,昨年比  ,1,040,120,構成比  ,1,040,160,予算比  ,0,060,200,年　次  ,0,060,240,期間指定,0,588,014,box7,0,588,014,box8,"

        '帳票ヘッダー
        'ヘッダー1
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,月,月,月,月,月,月,月,月,月,月,月,月,当月,部門,数量,部門名称,金額,原価率,昨年比,構成比,予算比,,,,,,,,,,,"
        'ヘッダー2
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,仕入先,仕入先名称,店舗,店舗名称,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        'ヘッダー3
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,原価率,昨年比,構成比,予算比,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        'ヘッダー4
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,        ,達成率,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' The printer entry starts empty; subXml_to_項目Data copies it to gstrPrinterNm, and Shown
        ' displays it only when it is not blank.
        mXml画面定義.Xmlプリンター = ""

        ' Overwrites any file at this path (append is False) using Shift_JIS. The StreamWriter
        ' constructor throws when the INI folder does not exist.
        Dim objStreamWriter As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        'シリアル化
        serializer.Serialize(objStreamWriter, mXml画面定義)
        'ファイルを閉じる
        objStreamWriter.Close()

    End Sub

    '*******************************
    '*********  XML読込処理  ***********
    '調査：１，開始　　２，帳票1行目　　３，帳票2行目　　４，帳票3行目　　５，帳票4行目
    '*******************************
    Private Sub subXml_to_項目Data()
        ' Each record is split on commas. Field 0 is the leading Dummy entry in every record, so
        ' all converters read real values from index 1 onward.
        Dim strData() As String

        'HOME位置
        gudt項目Data(0).mintHome = 14

        'タイトル
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        ' The HOME value 14 set just above for row 0 is overwritten by field 8 of the title
        ' record, because sub各項目定義変換処理 assigns mintHome from that field.
        Call sub各項目定義変換処理(strData, 0)
        '店舗
        strData = Split(mXml画面定義.Xml店舗, ",")
        ' Row indexes of gudt項目Data are fixed positions that other code reads by number, e.g. 1
        ' for the store range, 4 to 8 for the class, department, supplier and maker ranges, and
        ' 17, 18 and 27 for further ranges in sub集計明細_共通項目作成.
        Call sub各項目定義変換処理(strData, 1)
        '年月
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)
        '日付
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)
        '大分類
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)
        '分類
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)
        '部門
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)
        '仕入先
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)
        'メーカー
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)
        '商品
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)
        '得意先
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)
        '担当者
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)
        'クラス
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)
        '委託
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)
        'レポート位置
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)
        'レジ
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)
        '品番
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)
        'カラー
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)
        'サイズ
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)
        '季節
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        '年月日
        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)
        '年月日２
        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)
        '年月日３
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)
        '年月日４
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)
        '年月日５
        strData = Split(mXml画面定義.Xml年月日５, ",")
        Call sub各項目定義変換処理(strData, 24)
        '店舗
        strData = Split(mXml画面定義.Xml店舗１, ",")
        ' Rows 25 and 26 are not filled here; the 店舗１ record goes to row 27 and the テンダー record to
        ' row 28.
        Call sub各項目定義変換処理(strData, 27)
        'テンダー
        strData = Split(mXml画面定義.Xmlテンダー, ",")
        Call sub各項目定義変換処理(strData, 28)

        'チェックボックス１
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        ' Check groups 1 and 2 and radio groups 1 to 3 share one layout of 39 fields: Dummy, flag,
        ' title, X, Y, width, height, then eight items of enabled flag, X, Y and name.
        Call subチェックボックス定義変換処理(strData, 1)
        'チェックボックス２
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        'ラジオボックス１
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)
        'ラジオボックス２
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)
        'ラジオボックス３
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)

        'ヘッダー１
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Header rows 1 to 4 receive fields 1 to 30. Row 1 supplies the quantity and amount labels
        ' (fields 15 and 17) and row 2 the four leading CSV columns, both used by
        ' fncCSV_Write_Title.
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        'ヘッダー２
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        'ヘッダー３
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        'ヘッダー４
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        'プリンタ
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'Command項目処理
        strData = Split(mstrCommand, ",")
        ' The command line is split the same way, but it has no Dummy field, so its first value
        ' goes to gudtCommandData(1).
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

    ''' <summary>
    ''' Converts one check-group record into gudtチェックボックス項目Data(intI). A record with fewer than 39
    ''' fields raises IndexOutOfRangeException. Flag fields go through CType from String to Boolean,
    ''' which accepts True/False text and numbers, so 1 gives True and 0 gives False. Item names are
    ''' trimmed, the group title is not.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)

            'フラグ
            .mintFlag = CType(strData(1), Integer)
            'タイトル
            .mstrGbxNm = strData(2)
            'Ｘ軸
            .mintLocationX = CType(strData(3), Integer)
            'Ｙ軸
            .mintLocationY = CType(strData(4), Integer)
            '幅
            .mintSizeWidth = CType(strData(5), Integer)
            '高さ
            .mintSizeHeight = CType(strData(6), Integer)
            'チェック1有効／無効
            .mblnchkNm1Flag = CType(strData(7), Boolean)
            'チェック1 Ｘ軸
            .mintchkNm1_X = CType(strData(8), Integer)
            'チェック1 Ｙ軸
            .mintchkNm1_Y = CType(strData(9), Integer)
            'チェック1 名称
            .mstrchkNm1 = strData(10).Trim

            'チェック2有効／無効
            .mblnchkNm2Flag = CType(strData(11), Boolean)
            'チェック2 Ｘ軸
            .mintchkNm2_X = CType(strData(12), Integer)
            'チェック2 Ｙ軸
            .mintchkNm2_Y = CType(strData(13), Integer)
            'チェック2 名称
            .mstrchkNm2 = strData(14).Trim

            'チェック3有効／無効
            .mblnchkNm3Flag = CType(strData(15), Boolean)
            'チェック3 Ｘ軸
            .mintchkNm3_X = CType(strData(16), Integer)
            'チェック3 Ｙ軸
            .mintchkNm3_Y = CType(strData(17), Integer)
            'チェック3 名称
            .mstrchkNm3 = strData(18).Trim

            'チェック4有効／無効
            .mblnchkNm4Flag = CType(strData(19), Boolean)
            'チェック4 Ｘ軸
            .mintchkNm4_X = CType(strData(20), Integer)
            'チェック4 Ｙ軸
            .mintchkNm4_Y = CType(strData(21), Integer)
            'チェック4 名称
            .mstrchkNm4 = strData(22).Trim

            'チェック5有効／無効
            .mblnchkNm5Flag = CType(strData(23), Boolean)
            'チェック5 Ｘ軸
            .mintchkNm5_X = CType(strData(24), Integer)
            'チェック5 Ｙ軸
            .mintchkNm5_Y = CType(strData(25), Integer)
            'チェック5 名称
            .mstrchkNm5 = strData(26).Trim

            'チェック6有効／無効
            .mblnchkNm6Flag = CType(strData(27), Boolean)
            'チェック6 Ｘ軸
            .mintchkNm6_X = CType(strData(28), Integer)
            'チェック6 Ｙ軸
            .mintchkNm6_Y = CType(strData(29), Integer)
            'チェック6 名称
            .mstrchkNm6 = strData(30).Trim

            'チェック7有効／無効
            .mblnchkNm7Flag = CType(strData(31), Boolean)
            'チェック7 Ｘ軸
            .mintchkNm7_X = CType(strData(32), Integer)
            'チェック7 Ｙ軸
            .mintchkNm7_Y = CType(strData(33), Integer)
            'チェック7 名称
            .mstrchkNm7 = strData(34).Trim

            'チェック8有効／無効
            .mblnchkNm8Flag = CType(strData(35), Boolean)
            'チェック8 Ｘ軸
            .mintchkNm8_X = CType(strData(36), Integer)
            'チェック8 Ｙ軸
            .mintchkNm8_Y = CType(strData(37), Integer)
            'チェック8 名称
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub
    ''' <summary>
    ''' Same field layout as the check groups, filled into gudtラジオボックス項目Data(intI). The item names
    ''' of radio group 3 are reused as the third column label per period in the CSV header.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)

            'フラグ
            .mintFlag = CType(strData(1), Integer)
            'タイトル
            .mstrGbxNm = strData(2)
            'Ｘ軸
            .mintLocationX = CType(strData(3), Integer)
            'Ｙ軸
            .mintLocationY = CType(strData(4), Integer)
            '幅
            .mintSizeWidth = CType(strData(5), Integer)
            '高さ
            .mintSizeHeight = CType(strData(6), Integer)
            'チェック1有効／無効
            .mblnchkNm1Flag = CType(strData(7), Boolean)
            'チェック1 Ｘ軸
            .mintchkNm1_X = CType(strData(8), Integer)
            'チェック1 Ｙ軸
            .mintchkNm1_Y = CType(strData(9), Integer)
            'チェック1 名称
            .mstrchkNm1 = strData(10).Trim

            'チェック2有効／無効
            .mblnchkNm2Flag = CType(strData(11), Boolean)
            'チェック2 Ｘ軸
            .mintchkNm2_X = CType(strData(12), Integer)
            'チェック2 Ｙ軸
            .mintchkNm2_Y = CType(strData(13), Integer)
            'チェック2 名称
            .mstrchkNm2 = strData(14).Trim

            'チェック3有効／無効
            .mblnchkNm3Flag = CType(strData(15), Boolean)
            'チェック3 Ｘ軸
            .mintchkNm3_X = CType(strData(16), Integer)
            'チェック3 Ｙ軸
            .mintchkNm3_Y = CType(strData(17), Integer)
            'チェック3 名称
            .mstrchkNm3 = strData(18).Trim


            'チェック4有効／無効
            .mblnchkNm4Flag = CType(strData(19), Boolean)
            'チェック4 Ｘ軸
            .mintchkNm4_X = CType(strData(20), Integer)
            'チェック4 Ｙ軸
            .mintchkNm4_Y = CType(strData(21), Integer)
            'チェック4 名称
            .mstrchkNm4 = strData(22).Trim

            'チェック5有効／無効
            .mblnchkNm5Flag = CType(strData(23), Boolean)
            'チェック5 Ｘ軸
            .mintchkNm5_X = CType(strData(24), Integer)
            'チェック5 Ｙ軸
            .mintchkNm5_Y = CType(strData(25), Integer)
            'チェック5 名称
            .mstrchkNm5 = strData(26).Trim

            'チェック6有効／無効
            .mblnchkNm6Flag = CType(strData(27), Boolean)
            'チェック6 Ｘ軸
            .mintchkNm6_X = CType(strData(28), Integer)
            'チェック6 Ｙ軸
            .mintchkNm6_Y = CType(strData(29), Integer)
            'チェック6 名称
            .mstrchkNm6 = strData(30).Trim

            'チェック7有効／無効
            .mblnchkNm7Flag = CType(strData(31), Boolean)
            'チェック7 Ｘ軸
            .mintchkNm7_X = CType(strData(32), Integer)
            'チェック7 Ｙ軸
            .mintchkNm7_Y = CType(strData(33), Integer)
            'チェック7 名称
            .mstrchkNm7 = strData(34).Trim

            'チェック8有効／無効
            .mblnchkNm8Flag = CType(strData(35), Boolean)
            'チェック8 Ｘ軸
            .mintchkNm8_X = CType(strData(36), Integer)
            'チェック8 Ｙ軸
            .mintchkNm8_Y = CType(strData(37), Integer)
            'チェック8 名称
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub

    ''' <summary>
    ''' Converts one field record into gudt項目Data(intI), fields 1 to 18 by position. The To-text
    ''' switch (field 12) is kept only when the flag field is 1; any other flag forces it to 0, so
    ''' range reads in sub集計明細_共通項目作成 then use the From box as both bounds.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)

            '名称
            .mstrName = strData(1)

            'フラグ
            .mintFlag = CType(strData(2), Integer)

            'キー
            .mintKey = CType(strData(3), Integer)

            'Ｘ軸
            .mintPosX = CType(strData(4), Integer)

            'Ｙ軸
            .mintPosY = CType(strData(5), Integer)

            'インデックス
            .mintIndex = CType(strData(6), Integer)


            'タブストップ
            .mintTabStop = CType(strData(7), Integer)

            'ホーム
            .mintHome = CType(strData(8), Integer)

            'オーダー
            .mintOrder = CType(strData(9), Integer)

            'フラグ
            .mintNoteFlag = CType(strData(10), Integer)

            '注釈内容
            .mstrNoteContents = strData(11)

            'To用テキスト設定SW
            If .mintFlag = 1 Then
                .mintToTxtFlag = CType(strData(12), Integer)
            Else
                .mintToTxtFlag = 0
            End If

            'コード始め
            If intI = 16 Then      '品番は文字列で保持
                ' Row 16 keeps its bounds as text because its range is alphanumeric; only the
                ' upper bound is trimmed. All other rows parse fields 13 and 14 as Long, so a
                ' blank bound there would throw.
                .mstrInitFrom = strData(13)
                .mstrInitTo = strData(14).Trim

            Else
                .mlngInitFrom = CType(strData(13), Long)

                'コード終わり
                .mlngInitTo = CType(strData(14), Long)

            End If

            'バイト数
            .mintNnsMaxByte = CType(strData(15), Integer)

            'コピー
            .mintCopyFlag = CType(strData(16), Integer)

            '項目１
            .mstrMemo1 = strData(17)

            '項目２
            .mstrMemo2 = strData(18)

        End With

    End Sub

    ''' <summary>
    ''' Copies up to five comma-separated command-line values into gudtCommandData(1) to (5); values
    ''' past the fifth are ignored and absent ones leave the elements as they were.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        'Ｃｏｍｍａｎｄ項目数分設定
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)     '処理タイプ
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)     '未定
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)     '未定
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)     '未定
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)     '未定
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copies fields 1 to 30 of one header record into a gudt帳票ヘッダー項目Data row without trimming, so
    ''' a padded label keeps its spaces; a record with fewer than 31 fields throws.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)

            'タイトル１
            .mstrHeaderNm1 = strData(1)

            'タイトル２
            .mstrHeaderNm2 = strData(2)

            'タイトル３
            .mstrHeaderNm3 = strData(3)

            'タイトル４
            .mstrHeaderNm4 = strData(4)

            'タイトル５
            .mstrHeaderNm5 = strData(5)

            'タイトル６
            .mstrHeaderNm6 = strData(6)

            'タイトル７
            .mstrHeaderNm7 = strData(7)

            'タイトル８
            .mstrHeaderNm8 = strData(8)

            'タイトル９
            .mstrHeaderNm9 = strData(9)

            'タイトル１０
            .mstrHeaderNm10 = strData(10)

            'タイトル１１
            .mstrHeaderNm11 = strData(11)

            'タイトル１２
            .mstrHeaderNm12 = strData(12)

            'タイトル１３
            .mstrHeaderNm13 = strData(13)

            'タイトル１４
            .mstrHeaderNm14 = strData(14)

            'タイトル１５
            .mstrHeaderNm15 = strData(15)

            'タイトル１６
            .mstrHeaderNm16 = strData(16)

            'タイトル１７
            .mstrHeaderNm17 = strData(17)

            'タイトル１８
            .mstrHeaderNm18 = strData(18)

            'タイトル１９
            .mstrHeaderNm19 = strData(19)

            'タイトル２０
            .mstrHeaderNm20 = strData(20)

            'タイトル２１
            .mstrHeaderNm21 = strData(21)

            'タイトル２２
            .mstrHeaderNm22 = strData(22)

            'タイトル２３
            .mstrHeaderNm23 = strData(23)

            'タイトル２４
            .mstrHeaderNm24 = strData(24)

            'タイトル２５
            .mstrHeaderNm25 = strData(25)

            'タイトル２６
            .mstrHeaderNm26 = strData(26)

            'タイトル２７
            .mstrHeaderNm27 = strData(27)

            'タイトル２８
            .mstrHeaderNm28 = strData(28)

            'タイトル２９
            .mstrHeaderNm29 = strData(29)

            'タイトル３０
            .mstrHeaderNm30 = strData(30)

        End With

    End Sub

#End Region

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

    End Sub
    ''' <summary>
    ''' Runs when the dialog is first shown: redraws the title slot of the header and puts the
    ''' cursor in the supplier From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            '画面左上の場所表示
            .CntHP.mcntHP_NAME(0) = gHeaderTitle       '画面タイトル
            .CntHP.mcntHP_Disp()

            .txt仕入先From.Focus()

        End With

    End Sub
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲
        End With

    End Sub
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲

            Select Case e

            End Select

        End With

    End Sub
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        ' Returns at once when the dialog reference has already been set to Nothing, as FormClosed
        ' does.
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        With gFrmプリント範囲

            ' While mblnChk_Cancel is set, the per-field handling is skipped; the flag is cleared
            ' afterwards in every case, so it affects one Lost event only.
            If .mblnChk_Cancel = False Then
                Select Case e

                End Select
            End If

            '初期化
            .mblnChk_Cancel = False

        End With

    End Sub

    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        With gFrmプリント範囲

            Select Case e
                Case 1  '単品別(数量)
                Case 2  '単品別(金額)
                Case 3
                Case 4  '粗利益額
                Case 5
                Case 6
            End Select


        End With

        ' Whatever report type is chosen, focus goes back to the supplier From box.
        gFrmプリント範囲.txt仕入先From.Focus()

    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        With gFrmプリント範囲

            Select Case e
                Case 1
                Case 2  '前１２週
                Case 3
                Case 4
                Case 5  '年次
                Case 6
            End Select
        End With

        ' After a period-type change focus likewise returns to the supplier From box.
        gFrmプリント範囲.txt仕入先From.Focus()

    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5

        End Select


    End Sub
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5

        End Select

    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5

        End Select


    End Sub
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        With gFrmプリント範囲

            ' A Got for the same field index as last time returns without action; only a change of
            ' field updates mintBakGot_e.
            If mintBakGot_e <> e Then
                mintBakGot_e = e
                Select Case e

                End Select
            Else
                Exit Sub
            End If
        End With


    End Sub


#Region "ＣＳＶ書出し"
    '***************************************
    '************　ＣＳＶ書出し処理　************
    '***************************************
    Private Sub subＣＳＶ書出処理()
        Dim intStatus As Integer

        With gobjCommDB
            ' Message 26 is shown on the key panel before the save dialog opens and again after a
            ' status-0 return; when the lookup fails the current text is redrawn unchanged.
            If .FncGET_MSG(26, 26) = True Then
                '表示　０−３：メッセージ　４−７：ボタン色
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        'アプリケーション名称
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        ' Per the code, value 1 starts the save dialog at the path used last (updated after each
        ' successful write) and any other value at the configured CSV path.
        If gintIniCSV_WRITE_Last = 1 Then
            'ラスト取得区分（０：前回取得したパス、１：初期設定のパス）
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            'ラスト取得区分（０：前回取得したパス、１：初期設定のパス）
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        'ファイル名
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPgmId & ".csv"
        'ファイルフィルター
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        'フィルターチェック
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        '保存ｗｉｎｄｏｗ表示
        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        Select Case intStatus
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(26, 26) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                'ＣＳＶヘッダー行書込み
                If fncCSV_Write_Head() = True Then

                    'ＣＳＶ書込み処理
                    If fncCSV_Write_Item() = True Then

                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then
                                '表示　０−３：メッセージ　４−７：ボタン色
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        ' The chosen path is remembered only after the header and every data row
                        ' were written; FormClosed copies it back into Xml初期設定.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

                    End If

                End If

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

        End Select

    End Sub
    '***************************************
    '********　ＣＳＶ項目ヘッダー行用　********
    '***************************************
    Private Function fncCSV_Write_Head() As Boolean

        Dim strData As String      '編集後の文字列

        'プログラム名
        strData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPgmId & ")" & vbCrLf

        ' The first record is the spaceless title with the program ID in parentheses and an
        ' explicit CR LF, written with False as the second argument, whereas the title row and
        ' every data row pass True. Either failure returns False, so no data rows follow.
        If gobjCommDB.pfcCSV_Write_Item(gstrPgmId, False, strData) = True Then

            If fncCSV_Write_Title() = True Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    '表示　０−３：メッセージ　４−７：ボタン色
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False

        End If

    End Function

    '********************************
    '********　ＣＳＶタイトル行用　********
    '********************************
    Private Function fncCSV_Write_Title() As Boolean

        Dim intI As Integer
        Dim strTitle As String


        strTitle = ""

        '項目title
        strTitle = ""
        ' Header row 2 supplies the four key columns (supplier, supplier name, store, store name),
        ' matching the first four values of every data row.
        intI = 2

        'タイトル１
        strTitle = strTitle & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 & ","
        'タイトル２
        strTitle = strTitle & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2 & ","
        'タイトル３
        strTitle = strTitle & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3 & ","
        'タイトル４
        strTitle = strTitle & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4 & ","

        ' Then three columns per period from 12, the oldest, down to 0, the newest: quantity,
        ' amount, and the label of the chosen type from radio group 3. Daily periods (type 1) are
        ' labelled with the end date alone, other types with start-end, each date formatted with
        ' the mask 0000/00/00.
        If gintRbn2_Type = 1 Then
            For intI = 12 To 0 Step -1
                strTitle = strTitle & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudt帳票ヘッダー項目Data(1).mstrHeaderNm15 & ","
                strTitle = strTitle & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudt帳票ヘッダー項目Data(1).mstrHeaderNm17 & ","

                Select Case gintRbn3_Type
                    Case 1
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm1 & ","
                    Case 2
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm2 & ","
                    Case 3
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm3 & ","
                    Case 4
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm4 & ","
                End Select
            Next
        Else
            For intI = 12 To 0 Step -1
                strTitle = strTitle & Format(gudtDataHani(intI).intDate_S, "0000/00/00") & "-" & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudt帳票ヘッダー項目Data(1).mstrHeaderNm15 & ","
                strTitle = strTitle & Format(gudtDataHani(intI).intDate_S, "0000/00/00") & "-" & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudt帳票ヘッダー項目Data(1).mstrHeaderNm17 & ","
                Select Case gintRbn3_Type
                    Case 1
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_S, "0000/00/00") & "-" & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm1 & ","
                    Case 2
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_S, "0000/00/00") & "-" & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm2 & ","
                    Case 3
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_S, "0000/00/00") & "-" & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm3 & ","
                    Case 4
                        strTitle = strTitle & Format(gudtDataHani(intI).intDate_S, "0000/00/00") & "-" & Format(gudtDataHani(intI).intDate_E, "0000/00/00") & "_" & gudtラジオボックス項目Data(3).mstrchkNm4 & ","
                End Select
            Next
        End If

        ' The title row is written with True like the data rows; a failure shows message 20 in a
        ' box and returns False.
        If gobjCommDB.pfcCSV_Write_Item(gstrPgmId, True, strTitle) = True Then

            fncCSV_Write_Title = True

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    '表示　０−３：メッセージ　４−７：ボタン色
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False

        End If

    End Function

    '*******************************
    '********　ＣＳＶ書込み処理　********
    '*******************************
    Private Function fncCSV_Write_Item() As Boolean
        Dim rowData As System.Data.DataRow   'データセット行編集用

        Dim blnSyori As Boolean = True

        Dim strData As String      '編集後の文字列

        Dim intI As Integer
        Dim intK As Integer

        Dim intCount As Integer
        Dim strFind As String
        Dim strFindMonth As String
        Dim strFindTassei As String

        ' One CSV line per gdtbMain row, in the supplier, business type, store order left by the
        ' sort at the end of Fncデータ取得実行.
        intCount = gdtbMain.Rows.Count

        With gFrmプリント範囲
            ' The bar maximum is the last row index and its value the current index, so it runs
            ' from 0 to count - 1; with no rows the maximum is -1 and the loop does not run.
            .CntFP.mcntFPintPbar(0) = intCount - 1    '件数セット
            .CntFP.mcntFPintPbar(1) = 0
            For intI = 0 To intCount - 1
                .CntFP.mcntFPintPbar(1) = intI
                .CntFP.cntsubFP_Disp(6)
                ' Refresh forces the key panel to repaint on every row, because the loop runs on
                ' the UI thread without yielding.
                .CntFP.Refresh()


                rowData = gdtbMain.Rows(intI)

                strData = ""

                ' Supplier and store codes are each followed by a name, looked up per row through
                ' fncSiire_Nm_Get and fncTenpo_Nm_Get.
                strData = strData & Format(CType(rowData("SIIRE"), Integer), "#0") & ","
                strData = strData & fncSiire_Nm_Get(CType(rowData("SIIRE"), Integer)) & ","
                strData = strData & Format(CType(rowData("TENPO"), Integer), "#0") & ","
                strData = strData & fncTenpo_Nm_Get(CType(rowData("TENPO"), Integer)) & ","

                ' Periods go from 12 down to 0 to match the header. Quantity and amount are cast
                ' to Integer, which rounds a fraction to the nearest even integer on a tie, and
                ' the rate keeps two decimals, e.g. 83.3333 becomes 83.33.
                For intK = 12 To 0 Step -1
                    strFindMonth = "KOSU_" & Format(intK, "#0")
                    strFind = "DKEI_" & Format(intK, "#0")
                    strFindTassei = "TASSEI_" & Format(intK, "#0")
                    strData = strData & Format(CType(rowData(strFindMonth), Integer), "#0") & ","
                    strData = strData & Format(CType(rowData(strFind), Integer), "#0") & ","
                    strData = strData & Format(CType(rowData(strFindTassei), Decimal), "#0.00") & ","
                Next

                ' The first failed write jumps to Pro_End and returns False; later rows are not
                ' attempted.
                If FncCSV_Write(strData) = False Then
                    blnSyori = False
                    '処理中止
                    GoTo Pro_End
                End If
            Next

        End With

        Return (blnSyori)

Pro_End:

        '終了処理
        Return (False)
    End Function

    ''' <summary>
    ''' Wraps a single pfcCSV_Write_Item call with True as the second argument; on failure it shows
    ''' message 20 in a box and returns False.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        Dim blnSyori As Boolean = True

        If gobjCommDB.pfcCSV_Write_Item(gstrPgmId, True, strData) = True Then


        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    '表示　０−３：メッセージ　４−７：ボタン色
                    MsgBox(.mstrMsg_1)
                End If
            End With
            blnSyori = False
        End If

        Return (blnSyori)

    End Function
#End Region
#Region "集計明細 取得処理"

#Region "DataTable操作"
    ''' <summary>
    ''' Merges every row of the aggregate form's gudtOutTable_1 into gdtbMain. intMode 1 is the
    ''' current-year pass and 2 the prior-year pass; intType is the period index 0 to 12 that
    ''' selects the column suffix.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intMode As Integer, ByVal intType As Integer)
        Dim I As Integer

        Dim intLoopMax As Integer
        Dim rowData As System.Data.DataRow

        With gFrm集計明細
            '集計明細データテーブル件数取得
            intLoopMax = .gudtOutTable_1.Rows.Count

            '集計データをgdtbMain へ
            For I = 0 To intLoopMax - 1

                rowData = .gudtOutTable_1.Rows(I)

                subRowData_Syori(intMode, intType, rowData)

            Next

        End With

    End Sub
    ''' <summary>
    ''' Builds the global gItemData from one aggregate row, then adds it into the matching gdtbMain
    ''' row, creating that row when absent. gItemData is reset first, so values not read in this
    ''' mode are zero, e.g. in mode 2 only decDkeiY carries the row's SIRALL_DKEI.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intMode As Integer, ByVal intType As Integer, ByVal dROW As System.Data.DataRow)

        Dim rowFind As System.Data.DataRow
        '検索キー
        Dim objKey As Object() = New Object(2) {}
        Dim objTotalKey As Object() = New Object(0) {}

        '初期処理
        gItemData.intSiire = 0
        gItemData.intGyoutai = 0
        gItemData.intTenpo = 0
        gItemData.decKosu = 0
        gItemData.decDkei = 0
        gItemData.decDkeiY = 0
        gItemData.decUkei = 0

        gItemData.intSiire = CType(dROW("GSIIRE"), Integer)
        gItemData.intTenpo = CType(dROW("GTENPO"), Integer)

        If intMode = 1 Then

            gItemData.decKosu = CType(dROW("SIRALL_KOSU"), Decimal)
            gItemData.decDkei = CType(dROW("SIRALL_DKEI"), Decimal)
            ' In mode 1 the third value depends on the type choice: type 1 takes SIRALL_UKEI, type
            ' 4 takes YOS_S_DKEI, types 2 and 3 use 0; any other type keeps the 0 from the reset.
            ' subMain_Update adds it to YOSAN of the same period.
            Select Case gintRbn3_Type
                Case 1
                    gItemData.decDkeiY = CType(dROW("SIRALL_UKEI"), Decimal)
                Case 2
                    gItemData.decDkeiY = 0
                Case 3
                    gItemData.decDkeiY = 0
                Case 4
                    gItemData.decDkeiY = CType(dROW("YOS_S_DKEI"), Decimal)
            End Select

        Else

            ' In mode 2 the prior-year amount goes into decDkeiY, so for type 2 the YOSAN columns
            ' end up holding last year's amounts per period.
            gItemData.decDkeiY = CType(dROW("SIRALL_DKEI"), Decimal)

        End If

        '検索キー
        objKey(0) = gItemData.intSiire
        ' GYOUTAI in the key is always 0 at this stage, because gItemData.intGyoutai is reset to 0
        ' and never read from the row; rows therefore merge on supplier and store, and
        ' FncData_SET_比 fills the business type later.
        objKey(1) = gItemData.intGyoutai
        objKey(2) = gItemData.intTenpo
        '検索
        rowFind = gdtbMain.Rows.Find(objKey)

        ' Rows.Find uses the three-column primary key from subMainDataTable_Set, so the key values
        ' must stay in SIIRE, GYOUTAI, TENPO order.
        If rowFind Is Nothing Then
            Call subMain_Insert(intMode, intType, dROW)
        Else
            Call subMain_Update(intMode, intType, rowFind, dROW)
        End If

        ' Type 3 also totals the current amount per supplier across all stores in gdtbTotal.
        ' FncData_SET_比 copies these totals into YOSAN, making TASSEI each store's share of its
        ' supplier's amount, e.g. 30,000 of a 120,000 total gives 25.
        If gintRbn3_Type = 3 Then
            '検索キー
            objTotalKey(0) = gItemData.intSiire
            '検索
            rowFind = gdtbTotal.Rows.Find(objTotalKey)

            If rowFind Is Nothing Then
                Call subTotal_Insert(intMode, intType, dROW)
            Else
                Call subtotal_Update(intMode, intType, rowFind, dROW)
            End If
        End If

    End Sub

#Region "Order明細"
    ''' <summary>
    ''' Fills the key on a detached row, accumulates into it through subMain_Update, then adds it.
    ''' The column DefaultValue of 0 is what makes the first addition valid; without it CType of
    ''' DBNull to Decimal would throw.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intMode As Integer, ByVal intType As Integer, ByVal dROW As System.Data.DataRow)
        Dim addRow As System.Data.DataRow

        '新規行取得
        addRow = gdtbMain.NewRow

        '検索キー
        addRow("SIIRE") = gItemData.intSiire
        addRow("GYOUTAI") = gItemData.intGyoutai
        addRow("TENPO") = gItemData.intTenpo

        Call subMain_Update(intMode, intType, addRow, dROW)

        ''新規行をデータセットに追加
        gdtbMain.Rows.Add(addRow)

    End Sub
    ''' <summary>
    ''' Adds the current gItemData values to the period columns chosen by intType, e.g. intType 3 in
    ''' mode 1 adds the quantity to KOSU_3, the amount to DKEI_3 and decDkeiY to YOSAN_3. Mode 2
    ''' touches only YOSAN. An intType outside 0 to 12 changes nothing.
    ''' </summary>
    Private Sub subMain_Update(ByVal intMode As Integer, ByVal intType As Integer, ByVal rowFind As System.Data.DataRow, ByVal dROW As System.Data.DataRow)


        If intMode = 1 Then
            Select Case intType
                Case 0
                    rowFind("KOSU_0") = CType(rowFind("KOSU_0"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_0") = CType(rowFind("DKEI_0"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_0") = CType(rowFind("YOSAN_0"), Decimal) + gItemData.decDkeiY
                Case 1
                    rowFind("KOSU_1") = CType(rowFind("KOSU_1"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_1") = CType(rowFind("DKEI_1"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_1") = CType(rowFind("YOSAN_1"), Decimal) + gItemData.decDkeiY
                Case 2
                    rowFind("KOSU_2") = CType(rowFind("KOSU_2"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_2") = CType(rowFind("DKEI_2"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_2") = CType(rowFind("YOSAN_2"), Decimal) + gItemData.decDkeiY
                Case 3
                    rowFind("KOSU_3") = CType(rowFind("KOSU_3"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_3") = CType(rowFind("DKEI_3"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_3") = CType(rowFind("YOSAN_3"), Decimal) + gItemData.decDkeiY
                Case 4
                    rowFind("KOSU_4") = CType(rowFind("KOSU_4"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_4") = CType(rowFind("DKEI_4"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_4") = CType(rowFind("YOSAN_4"), Decimal) + gItemData.decDkeiY
                Case 5
                    rowFind("KOSU_5") = CType(rowFind("KOSU_5"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_5") = CType(rowFind("DKEI_5"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_5") = CType(rowFind("YOSAN_5"), Decimal) + gItemData.decDkeiY
                Case 6
                    rowFind("KOSU_6") = CType(rowFind("KOSU_6"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_6") = CType(rowFind("DKEI_6"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_6") = CType(rowFind("YOSAN_6"), Decimal) + gItemData.decDkeiY
                Case 7
                    rowFind("KOSU_7") = CType(rowFind("KOSU_7"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_7") = CType(rowFind("DKEI_7"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_7") = CType(rowFind("YOSAN_7"), Decimal) + gItemData.decDkeiY
                Case 8
                    rowFind("KOSU_8") = CType(rowFind("KOSU_8"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_8") = CType(rowFind("DKEI_8"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_8") = CType(rowFind("YOSAN_8"), Decimal) + gItemData.decDkeiY
                Case 9
                    rowFind("KOSU_9") = CType(rowFind("KOSU_9"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_9") = CType(rowFind("DKEI_9"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_9") = CType(rowFind("YOSAN_9"), Decimal) + gItemData.decDkeiY
                Case 10
                    rowFind("KOSU_10") = CType(rowFind("KOSU_10"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_10") = CType(rowFind("DKEI_10"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_10") = CType(rowFind("YOSAN_10"), Decimal) + gItemData.decDkeiY
                Case 11
                    rowFind("KOSU_11") = CType(rowFind("KOSU_11"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_11") = CType(rowFind("DKEI_11"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_11") = CType(rowFind("YOSAN_11"), Decimal) + gItemData.decDkeiY
                Case 12
                    rowFind("KOSU_12") = CType(rowFind("KOSU_12"), Decimal) + gItemData.decKosu
                    rowFind("DKEI_12") = CType(rowFind("DKEI_12"), Decimal) + gItemData.decDkei
                    rowFind("YOSAN_12") = CType(rowFind("YOSAN_12"), Decimal) + gItemData.decDkeiY
            End Select
        Else
            Select Case intType
                Case 0
                    rowFind("YOSAN_0") = CType(rowFind("YOSAN_0"), Decimal) + gItemData.decDkeiY
                Case 1
                    rowFind("YOSAN_1") = CType(rowFind("YOSAN_1"), Decimal) + gItemData.decDkeiY
                Case 2
                    rowFind("YOSAN_2") = CType(rowFind("YOSAN_2"), Decimal) + gItemData.decDkeiY
                Case 3
                    rowFind("YOSAN_3") = CType(rowFind("YOSAN_3"), Decimal) + gItemData.decDkeiY
                Case 4
                    rowFind("YOSAN_4") = CType(rowFind("YOSAN_4"), Decimal) + gItemData.decDkeiY
                Case 5
                    rowFind("YOSAN_5") = CType(rowFind("YOSAN_5"), Decimal) + gItemData.decDkeiY
                Case 6
                    rowFind("YOSAN_6") = CType(rowFind("YOSAN_6"), Decimal) + gItemData.decDkeiY
                Case 7
                    rowFind("YOSAN_7") = CType(rowFind("YOSAN_7"), Decimal) + gItemData.decDkeiY
                Case 8
                    rowFind("YOSAN_8") = CType(rowFind("YOSAN_8"), Decimal) + gItemData.decDkeiY
                Case 9
                    rowFind("YOSAN_9") = CType(rowFind("YOSAN_9"), Decimal) + gItemData.decDkeiY
                Case 10
                    rowFind("YOSAN_10") = CType(rowFind("YOSAN_10"), Decimal) + gItemData.decDkeiY
                Case 11
                    rowFind("YOSAN_11") = CType(rowFind("YOSAN_11"), Decimal) + gItemData.decDkeiY
                Case 12
                    rowFind("YOSAN_12") = CType(rowFind("YOSAN_12"), Decimal) + gItemData.decDkeiY
            End Select
        End If

    End Sub
#End Region

#Region "Order Total"
    ''' <summary>
    ''' Same pattern as subMain_Insert for gdtbTotal, keyed by supplier only; the TOTAL columns
    ''' start from their default of 0.
    ''' </summary>
    Private Sub subTotal_Insert(ByVal intMode As Integer, ByVal intType As Integer, ByVal dROW As System.Data.DataRow)
        Dim addRow As System.Data.DataRow

        '新規行取得
        addRow = gdtbTotal.NewRow

        '検索キー
        addRow("SIIRE") = gItemData.intSiire

        Call subtotal_Update(intMode, intType, addRow, dROW)

        '新規行をデータセットに追加
        gdtbTotal.Rows.Add(addRow)

    End Sub

    ''' <summary>
    ''' Adds decDkei, the current-year amount, to TOTAL_n whatever intMode is; an intType outside 0
    ''' to 12 changes nothing.
    ''' </summary>
    Private Sub subtotal_Update(ByVal intMode As Integer, ByVal intType As Integer, ByVal rowFind As System.Data.DataRow, ByVal dROW As System.Data.DataRow)

            Select Case intType
                Case 0
                    rowFind("TOTAL_0") = CType(rowFind("TOTAL_0"), Decimal) + gItemData.decDkei
                Case 1
                    rowFind("TOTAL_1") = CType(rowFind("TOTAL_1"), Decimal) + gItemData.decDkei
                Case 2
                    rowFind("TOTAL_2") = CType(rowFind("TOTAL_2"), Decimal) + gItemData.decDkei
                Case 3
                    rowFind("TOTAL_3") = CType(rowFind("TOTAL_3"), Decimal) + gItemData.decDkei
                Case 4
                    rowFind("TOTAL_4") = CType(rowFind("TOTAL_4"), Decimal) + gItemData.decDkei
                Case 5
                    rowFind("TOTAL_5") = CType(rowFind("TOTAL_5"), Decimal) + gItemData.decDkei
                Case 6
                    rowFind("TOTAL_6") = CType(rowFind("TOTAL_6"), Decimal) + gItemData.decDkei
                Case 7
                    rowFind("TOTAL_7") = CType(rowFind("TOTAL_7"), Decimal) + gItemData.decDkei
                Case 8
                    rowFind("TOTAL_8") = CType(rowFind("TOTAL_8"), Decimal) + gItemData.decDkei
                Case 9
                    rowFind("TOTAL_9") = CType(rowFind("TOTAL_9"), Decimal) + gItemData.decDkei
                Case 10
                    rowFind("TOTAL_10") = CType(rowFind("TOTAL_10"), Decimal) + gItemData.decDkei
                Case 11
                    rowFind("TOTAL_11") = CType(rowFind("TOTAL_11"), Decimal) + gItemData.decDkei
                Case 12
                    rowFind("TOTAL_12") = CType(rowFind("TOTAL_12"), Decimal) + gItemData.decDkei
            End Select

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Defines gdtbMain: SIIRE, GYOUTAI and TENPO as the primary key, then KOSU, DKEI, YOSAN and
    ''' TASSEI for periods 0 to 12, all Decimal defaulting to 0. Period 0 is the newest from
    ''' sub日付範囲_Set. Other code builds these names as text, so a rename here must be matched in
    ''' subMain_Update, FncData_SET_比 and the CSV writer.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        Dim aryColumn(2) As System.Data.DataColumn

        'テーブルクリア
        gdtbMain.Clear()

        'パラメータテーブル定義
        aryColumn(0) = gdtbMain.Columns.Add("SIIRE", GetType(Integer))
        gdtbMain.Columns("SIIRE").DefaultValue = 0
        aryColumn(1) = gdtbMain.Columns.Add("GYOUTAI", GetType(Integer))
        gdtbMain.Columns("GYOUTAI").DefaultValue = 0
        aryColumn(2) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0

        'プライマリキー
        gdtbMain.PrimaryKey = aryColumn

        gdtbMain.Columns.Add("KOSU_0", GetType(Decimal))
        gdtbMain.Columns("KOSU_0").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_0", GetType(Decimal))
        gdtbMain.Columns("DKEI_0").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_0", GetType(Decimal))
        gdtbMain.Columns("YOSAN_0").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_0", GetType(Decimal))
        gdtbMain.Columns("TASSEI_0").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_1", GetType(Decimal))
        gdtbMain.Columns("KOSU_1").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_1", GetType(Decimal))
        gdtbMain.Columns("DKEI_1").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_1", GetType(Decimal))
        gdtbMain.Columns("YOSAN_1").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_1", GetType(Decimal))
        gdtbMain.Columns("TASSEI_1").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_2", GetType(Decimal))
        gdtbMain.Columns("KOSU_2").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_2", GetType(Decimal))
        gdtbMain.Columns("DKEI_2").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_2", GetType(Decimal))
        gdtbMain.Columns("YOSAN_2").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_2", GetType(Decimal))
        gdtbMain.Columns("TASSEI_2").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_3", GetType(Decimal))
        gdtbMain.Columns("KOSU_3").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_3", GetType(Decimal))
        gdtbMain.Columns("DKEI_3").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_3", GetType(Decimal))
        gdtbMain.Columns("YOSAN_3").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_3", GetType(Decimal))
        gdtbMain.Columns("TASSEI_3").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_4", GetType(Decimal))
        gdtbMain.Columns("KOSU_4").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_4", GetType(Decimal))
        gdtbMain.Columns("DKEI_4").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_4", GetType(Decimal))
        gdtbMain.Columns("YOSAN_4").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_4", GetType(Decimal))
        gdtbMain.Columns("TASSEI_4").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_5", GetType(Decimal))
        gdtbMain.Columns("KOSU_5").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_5", GetType(Decimal))
        gdtbMain.Columns("DKEI_5").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_5", GetType(Decimal))
        gdtbMain.Columns("YOSAN_5").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_5", GetType(Decimal))
        gdtbMain.Columns("TASSEI_5").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_6", GetType(Decimal))
        gdtbMain.Columns("KOSU_6").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_6", GetType(Decimal))
        gdtbMain.Columns("DKEI_6").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_6", GetType(Decimal))
        gdtbMain.Columns("YOSAN_6").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_6", GetType(Decimal))
        gdtbMain.Columns("TASSEI_6").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_7", GetType(Decimal))
        gdtbMain.Columns("KOSU_7").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_7", GetType(Decimal))
        gdtbMain.Columns("DKEI_7").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_7", GetType(Decimal))
        gdtbMain.Columns("YOSAN_7").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_7", GetType(Decimal))
        gdtbMain.Columns("TASSEI_7").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_8", GetType(Decimal))
        gdtbMain.Columns("KOSU_8").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_8", GetType(Decimal))
        gdtbMain.Columns("DKEI_8").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_8", GetType(Decimal))
        gdtbMain.Columns("YOSAN_8").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_8", GetType(Decimal))
        gdtbMain.Columns("TASSEI_8").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_9", GetType(Decimal))
        gdtbMain.Columns("KOSU_9").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_9", GetType(Decimal))
        gdtbMain.Columns("DKEI_9").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_9", GetType(Decimal))
        gdtbMain.Columns("YOSAN_9").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_9", GetType(Decimal))
        gdtbMain.Columns("TASSEI_9").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_10", GetType(Decimal))
        gdtbMain.Columns("KOSU_10").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_10", GetType(Decimal))
        gdtbMain.Columns("DKEI_10").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_10", GetType(Decimal))
        gdtbMain.Columns("YOSAN_10").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_10", GetType(Decimal))
        gdtbMain.Columns("TASSEI_10").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_11", GetType(Decimal))
        gdtbMain.Columns("KOSU_11").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_11", GetType(Decimal))
        gdtbMain.Columns("DKEI_11").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_11", GetType(Decimal))
        gdtbMain.Columns("YOSAN_11").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_11", GetType(Decimal))
        gdtbMain.Columns("TASSEI_11").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_12", GetType(Decimal))
        gdtbMain.Columns("KOSU_12").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_12", GetType(Decimal))
        gdtbMain.Columns("DKEI_12").DefaultValue = 0
        gdtbMain.Columns.Add("YOSAN_12", GetType(Decimal))
        gdtbMain.Columns("YOSAN_12").DefaultValue = 0
        gdtbMain.Columns.Add("TASSEI_12", GetType(Decimal))
        gdtbMain.Columns("TASSEI_12").DefaultValue = 0

    End Sub
    ''' <summary>
    ''' Defines gdtbTotal with one row per supplier (SIIRE key) and TOTAL_0 to TOTAL_12 defaulting
    ''' to 0; rows are added to it only for type 3.
    ''' </summary>
    Private Sub subTotalDataTable_Set()
        Dim aryColumn(0) As System.Data.DataColumn

        'テーブルクリア
        gdtbTotal.Clear()

        'パラメータテーブル定義
        aryColumn(0) = gdtbTotal.Columns.Add("SIIRE", GetType(Integer))
        gdtbTotal.Columns("SIIRE").DefaultValue = 0

        'プライマリキー
        gdtbTotal.PrimaryKey = aryColumn

        gdtbTotal.Columns.Add("TOTAL_0", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_0").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_1", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_1").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_2", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_2").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_3", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_3").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_4", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_4").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_5", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_5").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_6", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_6").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_7", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_7").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_8", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_8").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_9", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_9").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_10", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_10").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_11", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_11").DefaultValue = 0
        gdtbTotal.Columns.Add("TOTAL_12", GetType(Decimal))
        gdtbTotal.Columns("TOTAL_12").DefaultValue = 0

    End Sub
    ''' <summary>
    ''' Defines gdtbSNAME keyed by SUB with two name columns and two values; Fncデータ取得実行 refills it
    ''' from the name master on each run.
    ''' </summary>
    Private Sub subSNAMEDataTable_Set()
        Dim aryColumn(0) As System.Data.DataColumn

        'テーブルクリア
        gdtbSNAME.Clear()

        'パラメータテーブル定義
        aryColumn(0) = gdtbSNAME.Columns.Add("SUB", GetType(Long))
        gdtbSNAME.Columns("SUB").DefaultValue = 0

        'プライマリキー
        gdtbSNAME.PrimaryKey = aryColumn

        gdtbSNAME.Columns.Add("NM", GetType(String))
        gdtbSNAME.Columns("NM").DefaultValue = ""
        gdtbSNAME.Columns.Add("NM2", GetType(String))
        gdtbSNAME.Columns("NM2").DefaultValue = ""
        gdtbSNAME.Columns.Add("VALUE1", GetType(Long))
        gdtbSNAME.Columns("VALUE1").DefaultValue = 0
        gdtbSNAME.Columns.Add("VALUE2", GetType(Long))
        gdtbSNAME.Columns("VALUE2").DefaultValue = 0

    End Sub
#End Region

    ''' <summary>
    ''' Handles the dialog's function keys by slot number: 17 opens the settings form, 1 closes the
    ''' dialog and this form, and 5, 6, 7 and 8 validate, fetch data and then display, print, export
    ''' PDF or write CSV. gintPrintType is set before the report form is shown: 1 for F5, 2 for F6,
    ''' 3 for F7.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        Dim frmRptPrint As New mFrmRptPrint      'レポート表示
        Dim intPDF_Status As Integer
        Dim frm設定 As FrmMT2353_設定

        With gFrmプリント範囲

            'プログレスバー　初期化　0:最大件数、1:現在件数
            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0
            'プログレスバー
            .CntFP.cntsubFP_Disp(6)

            '表示　0−3：メッセージ　4−7：ボタン色
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            Select Case e       'ファンクションキー

                Case 17  '設定
                    frm設定 = New FrmMT2353_設定
                    frm設定.ShowDialog()
                    frm設定 = Nothing

                    ' The function-key row is redrawn after the settings form closes.
                    .CntFP.cntsubFP_Disp(1)

                Case 1  '終了
                    ' The dialog's staff code is copied to glngIni担当者 first, because FormClosed
                    ' writes that global back to Xml初期設定.
                    glngIni担当者 = .glngIni担当者

                    ' Closing this form afterwards raises its FormClosed, which saves settings,
                    ' closes an owned connection and releases the shared objects.
                    .Close()
                    Me.Close()

                Case 5
                    If fnc実行条件チェック() = True Then       '実行条件チェック

                        If Fncデータ取得実行() = True Then
                            gintPrintType = 1 'Out
                            frmRptPrint.ShowDialog()
                            frmRptPrint.Dispose()
                            frmRptPrint = Nothing
                        End If
                    End If

                Case 6
                    If fnc実行条件チェック() = True Then       '実行条件チェック
                        If Fncデータ取得実行() = True Then

                            gintPrintType = 2 'Print

                            '即時印刷開始メッセージ表示
                            With gobjCommDB
                                If .FncGET_MSG(24, 24) = True Then
                                    '表示　０−３：メッセージ　４−７：ボタン色
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' Refresh makes the print-start message paint before the report form
                            ' blocks.
                            gFrmプリント範囲.CntFP.Refresh()

                            frmRptPrint.ShowDialog()
                            frmRptPrint.Dispose()
                            frmRptPrint = Nothing

                            '即時印刷終了メッセージ表示
                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    '表示　０−３：メッセージ　４−７：ボタン色
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        End If
                    End If

                Case 7  'ＰＤＦ

                    If fnc実行条件チェック() = True Then     '実行条件チェック
                        If Fncデータ取得実行() = True Then

                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    '表示　０−３：メッセージ　４−７：ボタン色
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' The PDF path and name are chosen first; only status 0 goes on to the
                            ' report form with type 3, otherwise the message set by subPDFFile_Out
                            ' stays on the panel.
                            intPDF_Status = subPDFFile_Out()            'ＰＤＦ出力

                            If intPDF_Status = 0 Then

                                gintPrintType = 3 'PDF

                                frmRptPrint.ShowDialog()
                                frmRptPrint.Dispose()
                                frmRptPrint = Nothing

                            End If

                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)

                        End If

                    End If

                Case 8      'CSV
                    If fnc実行条件チェック() = True Then     '実行条件チェック
                        If Fncデータ取得実行() = True Then
                            Call subＣＳＶ書出処理()
                        End If
                    End If
            End Select

            'ボタン復活モード
            e = 0
        End With

    End Sub
#Region "実行条件チェック"
    ''' <summary>
    ''' Returns False with message 17 while the dialog reports an input error, or when report type 3
    ''' to 7 is chosen with none of the first three boxes of check group 1 ticked. It refreshes the
    ''' global radio and check state as a side effect.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean

        fnc実行条件チェック = True

        With gFrmプリント範囲

            If .mblnERR_On Then             'エラー処理中？ON=エラー中なので他の処理を受け付けない
                'メッセージ　不良を修正してください
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If

            'Choice + CheckBox チェック条件

            Call SubRBox_CBox_Set()

            ' Only report types 3 to 7 need a check-box choice; types 1, 2 and 8, and type 0 when
            ' radio group 1 is inactive, pass.
            Select Case gintRbn1_Type
                Case 3, 4, 5, 6, 7
                    If .chk1_1.Checked = False And .chk1_2.Checked = False And .chk1_3.Checked = False Then
                        With gobjCommDB
                            If .FncGET_MSG(17, 17) = True Then
                                '表示　０−３：メッセージ　４−７：ボタン色
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        .CntFP.cntsubFP_Disp(5)
                        fnc実行条件チェック = False
                        Exit Function
                    End If

            End Select

        End With

    End Function
#End Region


    ''' <summary>
    ''' Turns the dialog's From and To boxes into gPara基本 filters of the aggregate form. A full
    ''' range, From 0 and To at or above the field's maximum (e.g. 0 to 9999 for the major class),
    ''' sets no filter. Otherwise the filter takes both bounds, or From as both when the To-text
    ''' flag is not 1. CType on a blank box throws.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()

        With gFrm集計明細

            '店舗
            If gudt項目Data(1).mintFlag <> 0 Then
                ' Processing store 99999 lets the user choose stores; any other value forces a
                ' filter on that single store, whatever the store boxes hold.
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                        Call sub店舗_範囲_To_集計()
                    Else
                        ' Only the store range explicitly sets blnWhereFlag False for a full
                        ' range; the other fields leave it unchanged.
                        If CType(gFrmプリント範囲.txt店舗From.Text, Long) = 0 And CType(gFrmプリント範囲.txt店舗To.Text, Long) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CType(gFrmプリント範囲.txt店舗From.Text, Long)
                            .gPara基本(3).lngTo = CType(gFrmプリント範囲.txt店舗To.Text, Long)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If

            '大分類
            If gudt項目Data(4).mintFlag = 1 Then
                ' The gate is flag = 1 for major class, class and rows 17, 18 and 27, but flag <>
                ' 0 for store, department, supplier and maker, which also accept the list flags 10
                ' and 11.
                If CType(gFrmプリント範囲.txt大分類From.Text, Long) = 0 And CType(gFrmプリント範囲.txt大分類To.Text, Long) >= 9999 Then
                Else
                    .gPara基本(4).blnWhereFlag = True
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CType(gFrmプリント範囲.txt大分類From.Text, Long)
                        .gPara基本(4).lngTo = CType(gFrmプリント範囲.txt大分類To.Text, Long)
                    Else
                        .gPara基本(4).lngFrom = CType(gFrmプリント範囲.txt大分類From.Text, Long)
                        .gPara基本(4).lngTo = CType(gFrmプリント範囲.txt大分類From.Text, Long)
                    End If
                End If
            End If

            '分類
            If gudt項目Data(5).mintFlag = 1 Then
                If CType(gFrmプリント範囲.txt分類From.Text, Long) = 0 And CType(gFrmプリント範囲.txt分類To.Text, Long) >= 9999 Then
                Else
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CType(gFrmプリント範囲.txt分類From.Text, Long)
                        .gPara基本(5).lngTo = CType(gFrmプリント範囲.txt分類To.Text, Long)
                    Else
                        .gPara基本(5).lngFrom = CType(gFrmプリント範囲.txt分類From.Text, Long)
                        .gPara基本(5).lngTo = CType(gFrmプリント範囲.txt分類From.Text, Long)
                    End If
                End If
            End If

            '部門
            If gudt項目Data(6).mintFlag <> 0 Then

                ' Flags 10 and 11 take the codes ticked in the department selection form instead
                ' of the From/To boxes.
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                    Call sub部門_範囲_To_集計()
                Else
                    If CType(gFrmプリント範囲.txt部門From.Text, Long) = 0 And CType(gFrmプリント範囲.txt部門To.Text, Long) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CType(gFrmプリント範囲.txt部門From.Text, Long)
                            .gPara基本(6).lngTo = CType(gFrmプリント範囲.txt部門To.Text, Long)
                        Else
                            .gPara基本(6).lngFrom = CType(gFrmプリント範囲.txt部門From.Text, Long)
                            .gPara基本(6).lngTo = CType(gFrmプリント範囲.txt部門From.Text, Long)
                        End If
                    End If

                End If
            End If

            '仕入先
            If gudt項目Data(7).mintFlag <> 0 Then
                If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then
                    Call sub仕入先_範囲_To_集計()
                Else
                    If CType(gFrmプリント範囲.txt仕入先From.Text, Long) = 0 And CType(gFrmプリント範囲.txt仕入先To.Text, Long) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CType(gFrmプリント範囲.txt仕入先From.Text, Long)
                            .gPara基本(7).lngTo = CType(gFrmプリント範囲.txt仕入先To.Text, Long)
                        Else
                            .gPara基本(7).lngFrom = CType(gFrmプリント範囲.txt仕入先From.Text, Long)
                            .gPara基本(7).lngTo = CType(gFrmプリント範囲.txt仕入先From.Text, Long)
                        End If
                    End If
                End If
            End If

            'メーカー
            If gudt項目Data(8).mintFlag <> 0 Then
                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                    Call subメーカー_範囲_To_集計()
                Else
                    If CType(gFrmプリント範囲.txtメーカーFrom.Text, Long) = 0 And CType(gFrmプリント範囲.txtメーカーTo.Text, Long) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CType(gFrmプリント範囲.txtメーカーFrom.Text, Long)
                            .gPara基本(8).lngTo = CType(gFrmプリント範囲.txtメーカーTo.Text, Long)
                        Else
                            .gPara基本(8).lngFrom = CType(gFrmプリント範囲.txtメーカーFrom.Text, Long)
                            .gPara基本(8).lngTo = CType(gFrmプリント範囲.txtメーカーFrom.Text, Long)
                        End If
                    End If
                End If
            End If

            'カラー
            If gudt項目Data(17).mintFlag = 1 Then
                If CType(gFrmプリント範囲.txtカラーFrom.Text, Long) = 0 And CType(gFrmプリント範囲.txtカラーTo.Text, Long) >= 99999 Then
                Else
                    ' Definition rows map to differently numbered filters: row 17 to filter 37,
                    ' row 18 to 43 and row 27 to 41.
                    .gPara基本(37).blnWhereFlag = True
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(37).lngFrom = CType(gFrmプリント範囲.txtカラーFrom.Text, Long)
                        .gPara基本(37).lngTo = CType(gFrmプリント範囲.txtカラーTo.Text, Long)
                    Else
                        .gPara基本(37).lngFrom = CType(gFrmプリント範囲.txtカラーFrom.Text, Long)
                        .gPara基本(37).lngTo = CType(gFrmプリント範囲.txtカラーFrom.Text, Long)
                    End If
                End If
            End If

            'サイズ
            If gudt項目Data(18).mintFlag = 1 Then
                ' Row 18 treats From 0 with any To of 999 or more as the full range.
                If CType(gFrmプリント範囲.txtサイズFrom.Text, Long) = 0 And CType(gFrmプリント範囲.txtサイズTo.Text, Long) >= 999 Then
                Else
                    .gPara基本(43).blnWhereFlag = True
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(43).lngFrom = CType(gFrmプリント範囲.txtサイズFrom.Text, Long)
                        .gPara基本(43).lngTo = CType(gFrmプリント範囲.txtサイズTo.Text, Long)
                    Else
                        .gPara基本(43).lngFrom = CType(gFrmプリント範囲.txtサイズFrom.Text, Long)
                        .gPara基本(43).lngTo = CType(gFrmプリント範囲.txtサイズFrom.Text, Long)
                    End If
                End If
            End If

            '店舗１
            If gudt項目Data(27).mintFlag = 1 Then
                If CType(gFrmプリント範囲.txt店舗１From.Text, Long) = 0 And CType(gFrmプリント範囲.txt店舗１To.Text, Long) >= 99999 Then
                Else
                    .gPara基本(41).blnWhereFlag = True
                    If gudt項目Data(27).mintToTxtFlag = 1 Then
                        .gPara基本(41).lngFrom = CType(gFrmプリント範囲.txt店舗１From.Text, Long)
                        .gPara基本(41).lngTo = CType(gFrmプリント範囲.txt店舗１To.Text, Long)
                    Else
                        .gPara基本(41).lngFrom = CType(gFrmプリント範囲.txt店舗１From.Text, Long)
                        .gPara基本(41).lngTo = CType(gFrmプリント範囲.txt店舗１From.Text, Long)
                    End If
                End If
            End If


        End With

    End Sub
    ''' <summary>
    ''' Copies the codes ticked in the store selection form into mudtTENPO_SET, growing it one
    ''' element per tick, and sets mintTENPO_Free_MAX to the count, e.g. ticks at positions 0, 3 and
    ''' 4 give three codes and a count of 3. ReDim to -1 first empties the array, so codes from an
    ''' earlier run do not remain.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()

        Dim intLoopMax As Integer
        Dim intI As Integer
        Dim intCNT As Integer

        intLoopMax = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細

            intCNT = -1

            'パラメータNo表示順
            '店舗:3 
            .gPara基本(3).blnWhereFlag = True       'Where条件

            ' Filter 3 is switched on before the loop, so with no ticks the filter is on with an
            ' empty list and a count of 0.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            For intI = 0 To intLoopMax - 1

                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                    intCNT = intCNT + 1
                    .mintTENPO_Free_MAX = intCNT + 1
                    ReDim Preserve .mudtTENPO_SET(intCNT)
                    .mudtTENPO_SET(intCNT) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).intCd
                End If
            Next

        End With

    End Sub
    ''' <summary>
    ''' Same pattern for departments into filter 6, mudtBUMON_SET and mintBUMON_Free_MAX.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()

        Dim intLoopMax As Integer
        Dim intI As Integer
        Dim intCNT As Integer

        intLoopMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrm集計明細
            intCNT = -1
            'パラメータNo表示順
            '部門:6 
            .gPara基本(6).blnWhereFlag = True       'Where条件
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For intI = 0 To intLoopMax - 1

                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                    intCNT = intCNT + 1
                    .mintBUMON_Free_MAX = intCNT + 1
                    ReDim Preserve .mudtBUMON_SET(intCNT)
                    .mudtBUMON_SET(intCNT) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                End If

            Next
        End With

    End Sub
    ''' <summary>
    ''' Same pattern for suppliers into filter 7, mudtSIIRE_SET and mintSIIRE_Free_MAX.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()

        Dim intLoopMax As Integer
        Dim intI As Integer
        Dim intCNT As Integer

        intLoopMax = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrm集計明細
            intCNT = -1
            'パラメータNo表示順
            '仕入先:7 
            .gPara基本(7).blnWhereFlag = True       'Where条件
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True

            For intI = 0 To intLoopMax - 1

                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).blnSEL = True Then
                    intCNT = intCNT + 1
                    .mintSIIRE_Free_MAX = intCNT + 1
                    ReDim Preserve .mudtSIIRE_SET(intCNT)
                    .mudtSIIRE_SET(intCNT) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).intCd
                End If

            Next
        End With

    End Sub
    ''' <summary>
    ''' Same pattern for makers into filter 8, mudtMAKER_SET and mintMAKER_Free_MAX.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()

        Dim intLoopMax As Integer
        Dim intI As Integer
        Dim intCNT As Integer

        intLoopMax = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrm集計明細
            intCNT = -1
            'パラメータNo表示順
            'メーカー:8 
            .gPara基本(8).blnWhereFlag = True       'Where条件
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True

            For intI = 0 To intLoopMax - 1

                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).blnSEL = True Then
                    intCNT = intCNT + 1
                    .mintMAKER_Free_MAX = intCNT + 1
                    ReDim Preserve .mudtMAKER_SET(intCNT)
                    .mudtMAKER_SET(intCNT) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).intCd
                End If

            Next
        End With

    End Sub
    ''' <summary>
    ''' Same pattern for seasons into filter 29, mudtKISETU_SET and mintKISETU_Free_MAX.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()

        Dim intLoopMax As Integer
        Dim intI As Integer
        Dim intCNT As Integer

        intLoopMax = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrm集計明細
            intCNT = -1
            'パラメータNo表示順
            '季節:29 
            .gPara基本(29).blnWhereFlag = True       'Where条件
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True

            For intI = 0 To intLoopMax - 1

                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intI).blnSEL = True Then
                    intCNT = intCNT + 1
                    .mintKISETU_Free_MAX = intCNT + 1
                    ReDim Preserve .mudtKISETU_SET(intCNT)
                    .mudtKISETU_SET(intCNT) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intI).intCd
                End If

            Next
        End With

    End Sub
#Region "PDF書込み処理"
    ''' <summary>
    ''' Reuses the common save dialog with a PDF title, file name and filter, and returns its
    ''' status. Status 0 shows message 29 and is the only value that lets F7 go on; 1, 2 and others
    ''' show messages 21, 22 and 20.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer
        Dim intStatus As Integer


        'アプリケーション名称
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"

        ' Unlike the CSV export there is no last-path choice; the dialog always starts from
        ' gstrIniPDF_PATH.
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        'ファイル名
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPgmId & ".PDF"
        'ファイルフィルター
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        'フィルターチェック
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        'ｗｉｎｄｏｗ表示
        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        Select Case intStatus
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        '表示　０−３：メッセージ　４−７：ボタン色
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

        End Select

        Return (intStatus)

    End Function
#End Region

    ''' <summary>
    ''' Runs the whole fetch and returns False on a cancel or when no rows result. Each stage runs
    ''' only while the function's own value is still True, and the bar walks from 1 through 2 to 14
    ''' during the periods, then 15, 16 and 17.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean

        Fncデータ取得実行 = True

        ' Final row order for every output: supplier, then business type, then store.
        Dim strOrderBy As String = " SIIRE , GYOUTAI , TENPO  "

        'Where条件
        Dim strWhere As String

        '出力用データテーブル
        Dim dtbTemp As DataTable
        'ＤｅｆａｕｌｔＶｉｅｗ
        Dim dtvMain As DataView
        '出力用カーソル(明細）
        Dim drvMain As DataRowView

        With gFrmプリント範囲
            '初期表示
            .CntFP.mcntFPintPbar(0) = 17
            .CntFP.mcntFPintPbar(1) = 1

            '表示　プログレスバー
            .CntFP.cntsubFP_Disp(6)

            .CntFP.Refresh()

            ' Radio and check state must be read before sub日付範囲_Set, which branches on
            ' gintRbn2_Type and gintRbn3_Type, and both must come before the period aggregation.
            Call SubMSG_Display_1(37, 37)

            'パラメータNo表示順 
            Call SubRBox_CBox_Set()
            '日付範囲表示順 
            Call sub日付範囲_Set()

            'Where条件
            strWhere = ""

            '名称マスター(SNAME)取得 
            With gobjSNAME

                'クリア
                .subその他名_Clear_All()                  'その他名称ﾏｽﾀ取得条件クリア
                ' Name-master entries for the configured company under one main code are loaded
                ' into gdtbSNAME using the Where text that fncSNAME_Select builds.
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = 51
                .mudtSNAME(0).mlngSUB = 0
                strWhere = .fncSNAME_Select()
                '作成したWhere文を引数に渡し、DataTableにデータをセットする
                .FncSQL_DataTable_Get(gdtbSNAME, strWhere)

            End With


            'サブルーチン呼出し
            gdtbMain.Clear()                            'データ取得用テーブルClear
            ' Both result tables are emptied before each run; their columns and keys remain from
            ' Load.
            gdtbTotal.Clear()                       'データ取得用テーブルClear

            ' Title flag 1 calls FncSIIRE_DataTable_Get_A on gdtbMain for the store range and
            ' suppliers 0 to 999999; flag 2 also passes the supplier boxes. With any other flag
            ' gdtbMain starts empty and gets rows only from the aggregation.
            If gudt項目Data(0).mintFlag = 1 Then
                '発注
                With gobjSiire
                    .mintKAISYA = gintIni会社
                    ' A processing store of 99999 takes the store range From to To. Any other
                    ' setting passes that store as both ends, as the period totals do.
                    If gintIni処理店舗 = 99999 Then
                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, CType(gFrmプリント範囲.txt店舗From.Text, Integer), CType(gFrmプリント範囲.txt店舗To.Text, Integer), 0, 999999)   'データ取得用テーブルSet
                    Else
                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, gintIni処理店舗, gintIni処理店舗, 0, 999999)   'データ取得用テーブルSet

                    End If
                End With             '発注データ取得
            End If

            If gudt項目Data(0).mintFlag = 2 Then
                '発注
                With gobjSiire
                    .mintKAISYA = gintIni会社
                    If gintIni処理店舗 = 99999 Then
                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, CType(gFrmプリント範囲.txt店舗From.Text, Integer), CType(gFrmプリント範囲.txt店舗To.Text, Integer), CType(gFrmプリント範囲.txt仕入先From.Text, Integer), CType(gFrmプリント範囲.txt仕入先To.Text, Integer))   'データ取得用テーブルSet
                    Else
                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, gintIni処理店舗, gintIni処理店舗, CType(gFrmプリント範囲.txt仕入先From.Text, Integer), CType(gFrmプリント範囲.txt仕入先To.Text, Integer))   'データ取得用テーブルSet
                    End If
                End With             '発注データ取得
            End If

            If Fncデータ取得実行 = True Then
                '期間
                .CntFP.mcntFPintPbar(1) = 2
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()
                Fncデータ取得実行 = FncData_Get_期間()
            End If

            If Fncデータ取得実行 = True Then
                .CntFP.mcntFPintPbar(1) = 15
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()
                Fncデータ取得実行 = FncData_SET_比()
            End If

            If Fncデータ取得実行 = True Then
                .CntFP.mcntFPintPbar(1) = 16
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()
                ' Sorting goes through the DefaultView, copying rows in view order into a Clone,
                ' which keeps the columns and primary key. gdtbMain is then replaced by that
                ' sorted copy, so later Find and Clear calls still work on the new table.
                dtvMain = gdtbMain.DefaultView
                dtbTemp = gdtbMain.Clone
                dtvMain.Sort = strOrderBy  '並び替え

                For Each drvMain In dtvMain
                    dtbTemp.ImportRow(drvMain.Row)
                Next

                gdtbMain.Clear()                            'データ取得用テーブルClear
                gdtbMain = dtbTemp

            End If

            If Fncデータ取得実行 = True Then


                '処理終了
                .CntFP.mcntFPintPbar(1) = 17
                .CntFP.cntsubFP_Disp(6)

                '表示　０−３：メッセージ　４−７：ボタン色
                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)

                ' An empty result returns False after message 15 and moves focus to the supplier
                ' From box, so no output step runs.
                mdecRec_Cnt = gdtbMain.Rows.Count     '件数セット
                If mdecRec_Cnt = 0 Then
                    Fncデータ取得実行 = False
                    SubMSG_Display_2(15, 15)
                    '件数ゼロ
                    .txt仕入先From.Focus()
                    Exit Function
                End If
            End If

        End With


    End Function

#Region "共通コード"
    ''' <summary>
    ''' Runs the aggregate form once per period 0 to 12 with the date filter set to that period and
    ''' merges each result in mode 1. For type 2 it runs again per period on the prior-year dates in
    ''' mode 2. A cancel stops the loop and returns False, leaving only the periods already merged.
    ''' </summary>
    Private Function FncData_Get_期間() As Boolean
        Dim intI As Integer

        FncData_Get_期間 = True

        With gFrm集計明細
            '初期化処理
            .subPara_new()
            .gintDataTableNo = 1
            .gintBaraType = 0
            .gblnFrmDisp = True
            .gintTanaDate = 0

            '条件項目の設定
            Call sub集計明細_共通項目作成()

            '仕入先のグループ化設定
            .gPara基本(7).intGroup = 0

            '店舗グループ化設定
            .gPara基本(3).intGroup = 1

            '取得項目の設定
            .gPara取得(53).blnGetFlag = True    '発注数 

            ' Planned amounts are requested only for type 4, whose YOS_S_DKEI column
            ' subRowData_Syori reads.
            If gintRbn3_Type = 4 Then
                .gPara取得(28).blnGetFlag = True    '計画金額
            End If

            'コード設定
            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True

            'mintType =0 当年
            For intI = 0 To 12

                ' The bar value runs from 2 to 14 across the thirteen periods.
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intI + 2
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                gFrmプリント範囲.CntFP.Refresh()

                ' 日付
                .gPara基本(1).blnWhereFlag = True
                ' Only the date filter changes between calls; every other filter and flag set
                ' above stays the same for all periods and for the prior-year pass.
                .gPara基本(1).lngFrom = gudtDataHani(intI).intDate_S
                .gPara基本(1).lngTo = gudtDataHani(intI).intDate_E

                ' The aggregate form is shown modally for each period; afterwards its gblnCancel
                ' and gudtOutTable_1 hold the outcome read below.
                .ShowDialog()

                If .gblnCancel = False Then

                    Call subdtbData_To_dtbMain_Syori(1, intI)
                Else
                    FncData_Get_期間 = False
                    Exit For
                End If

                If gintRbn3_Type = 2 Then
                    'mintType =1 前年
                    With gFrm集計明細
                        ' 日付
                        .gPara基本(1).blnWhereFlag = True
                        .gPara基本(1).lngFrom = gudtDataHani(intI).intDate_ZS
                        .gPara基本(1).lngTo = gudtDataHani(intI).intDate_ZE

                        .ShowDialog()

                        If .gblnCancel = False Then

                            Call subdtbData_To_dtbMain_Syori(2, intI)
                        Else
                            FncData_Get_期間 = False
                            Exit For
                        End If
                    End With
                End If
            Next

        End With

    End Function

#Region "予算比処理"
    ''' <summary>
    ''' For each gdtbMain row, looks up the store to fill GYOUTAI, for type 3 copies the supplier
    ''' totals into YOSAN, then sets TASSEI_n to DKEI_n / YOSAN_n × 100 for all thirteen periods. It
    ''' always returns True.
    ''' </summary>
    Private Function FncData_SET_比() As Boolean

        Dim intI As Integer

        Dim objKEY(0) As Object

        Dim rowFind As System.Data.DataRow
        Dim rowData As System.Data.DataRow

        FncData_SET_比 = True

        '店舗中分類名称取得
        With gobjTenpo
            .psbClear()
            .mudtTENPO(0).mintKAISYA = gintIni会社

            'データセット編集
            For intI = 0 To gdtbMain.Rows.Count - 1

                rowData = gdtbMain.Rows(intI)

                .mudtTENPO(0).mintCD = CType(rowData("TENPO"), Integer)         '店舗コードセット
                ' A store that is not found keeps GYOUTAI at 0.
                If .fnc店舗_get() = True Then
                    rowData("GYOUTAI") = .mudtTENPO(0).mintGYOUTAICD
                End If

                ' For types 1, 2 and 4 YOSAN already holds what subRowData_Syori accumulated (last
                ' year's amount for type 2), so only type 3 overwrites it here.
                If gintRbn3_Type = 3 Then
                    objKEY(0) = CType(rowData("SIIRE"), Integer) 'キー
                    '取得処理
                    rowFind = gdtbTotal.Rows.Find(objKEY)

                    ' A supplier without a total row gets zero bases, so all of its rates come out
                    ' 0.
                    If rowFind Is Nothing Then
                        rowData("YOSAN_0") = 0
                        rowData("YOSAN_1") = 0
                        rowData("YOSAN_2") = 0
                        rowData("YOSAN_3") = 0
                        rowData("YOSAN_4") = 0
                        rowData("YOSAN_5") = 0
                        rowData("YOSAN_6") = 0
                        rowData("YOSAN_7") = 0
                        rowData("YOSAN_8") = 0
                        rowData("YOSAN_9") = 0
                        rowData("YOSAN_10") = 0
                        rowData("YOSAN_11") = 0
                        rowData("YOSAN_12") = 0
                    Else
                        rowData("YOSAN_0") = CType(rowFind("TOTAL_0"), Decimal)
                        rowData("YOSAN_1") = CType(rowFind("TOTAL_1"), Decimal)
                        rowData("YOSAN_2") = CType(rowFind("TOTAL_2"), Decimal)
                        rowData("YOSAN_3") = CType(rowFind("TOTAL_3"), Decimal)
                        rowData("YOSAN_4") = CType(rowFind("TOTAL_4"), Decimal)
                        rowData("YOSAN_5") = CType(rowFind("TOTAL_5"), Decimal)
                        rowData("YOSAN_6") = CType(rowFind("TOTAL_6"), Decimal)
                        rowData("YOSAN_7") = CType(rowFind("TOTAL_7"), Decimal)
                        rowData("YOSAN_8") = CType(rowFind("TOTAL_8"), Decimal)
                        rowData("YOSAN_9") = CType(rowFind("TOTAL_9"), Decimal)
                        rowData("YOSAN_10") = CType(rowFind("TOTAL_10"), Decimal)
                        rowData("YOSAN_11") = CType(rowFind("TOTAL_11"), Decimal)
                        rowData("YOSAN_12") = CType(rowFind("TOTAL_12"), Decimal)
                    End If
                End If

                ' A rate is 0 whenever the amount or the base is below 1, which also keeps the
                ' division off zero. For example, with type 2, DKEI 110,000 and YOSAN 100,000 give
                ' 110, the year-on-year percentage, while DKEI 0.5 gives 0.
                If CType(rowData("DKEI_0"), Decimal) < 1 Or CType(rowData("YOSAN_0"), Decimal) < 1 Then
                    rowData("TASSEI_0") = 0
                Else
                    rowData("TASSEI_0") = (CType(rowData("DKEI_0"), Decimal) / CType(rowData("YOSAN_0"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_1"), Decimal) < 1 Or CType(rowData("YOSAN_1"), Decimal) < 1 Then
                    rowData("TASSEI_1") = 0
                Else
                    rowData("TASSEI_1") = (CType(rowData("DKEI_1"), Decimal) / CType(rowData("YOSAN_1"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_2"), Decimal) < 1 Or CType(rowData("YOSAN_2"), Decimal) < 1 Then
                    rowData("TASSEI_2") = 0
                Else
                    rowData("TASSEI_2") = (CType(rowData("DKEI_2"), Decimal) / CType(rowData("YOSAN_2"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_3"), Decimal) < 1 Or CType(rowData("YOSAN_3"), Decimal) < 1 Then
                    rowData("TASSEI_3") = 0
                Else
                    rowData("TASSEI_3") = (CType(rowData("DKEI_3"), Decimal) / CType(rowData("YOSAN_3"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_4"), Decimal) < 1 Or CType(rowData("YOSAN_4"), Decimal) < 1 Then
                    rowData("TASSEI_4") = 0
                Else
                    rowData("TASSEI_4") = (CType(rowData("DKEI_4"), Decimal) / CType(rowData("YOSAN_4"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_5"), Decimal) < 1 Or CType(rowData("YOSAN_5"), Decimal) < 1 Then
                    rowData("TASSEI_5") = 0
                Else
                    rowData("TASSEI_5") = (CType(rowData("DKEI_5"), Decimal) / CType(rowData("YOSAN_5"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_6"), Decimal) < 1 Or CType(rowData("YOSAN_6"), Decimal) < 1 Then
                    rowData("TASSEI_6") = 0
                Else
                    rowData("TASSEI_6") = (CType(rowData("DKEI_6"), Decimal) / CType(rowData("YOSAN_6"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_7"), Decimal) < 1 Or CType(rowData("YOSAN_7"), Decimal) < 1 Then
                    rowData("TASSEI_7") = 0
                Else
                    rowData("TASSEI_7") = (CType(rowData("DKEI_7"), Decimal) / CType(rowData("YOSAN_7"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_8"), Decimal) < 1 Or CType(rowData("YOSAN_8"), Decimal) < 1 Then
                    rowData("TASSEI_8") = 0
                Else
                    rowData("TASSEI_8") = (CType(rowData("DKEI_8"), Decimal) / CType(rowData("YOSAN_8"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_9"), Decimal) < 1 Or CType(rowData("YOSAN_9"), Decimal) < 1 Then
                    rowData("TASSEI_9") = 0
                Else
                    rowData("TASSEI_9") = (CType(rowData("DKEI_9"), Decimal) / CType(rowData("YOSAN_9"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_10"), Decimal) < 1 Or CType(rowData("YOSAN_10"), Decimal) < 1 Then
                    rowData("TASSEI_10") = 0
                Else
                    rowData("TASSEI_10") = (CType(rowData("DKEI_10"), Decimal) / CType(rowData("YOSAN_10"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_11"), Decimal) < 1 Or CType(rowData("YOSAN_11"), Decimal) < 1 Then
                    rowData("TASSEI_11") = 0
                Else
                    rowData("TASSEI_11") = (CType(rowData("DKEI_11"), Decimal) / CType(rowData("YOSAN_11"), Decimal)) * 100
                End If
                If CType(rowData("DKEI_12"), Decimal) < 1 Or CType(rowData("YOSAN_12"), Decimal) < 1 Then
                    rowData("TASSEI_12") = 0
                Else
                    rowData("TASSEI_12") = (CType(rowData("DKEI_12"), Decimal) / CType(rowData("YOSAN_12"), Decimal)) * 100
                End If


            Next
        End With

    End Function

#End Region


    ''' <summary>
    ''' Fills gudtDataHani(0 to 12) with start and end dates as yyyyMMdd integers, period 0 the
    ''' newest and 12 the oldest, counted back from the date in the dialog's date From box. Type 1
    ''' gives days, 2 weeks, 3 and 4 months; for type 2 the prior-year bounds go into ZS and ZE.
    ''' </summary>
    Private Sub sub日付範囲_Set()

        Dim intI As Integer
        Dim intDt As Integer     '日付
        Dim intZenDt As Integer

        Dim dtWork As Date

        ' CType to Date throws when the date box holds text that is not a date.
        dtWork = CType(gFrmプリント範囲.txt日付From.Text, Date)

        '日付管理CLS
        With gobj日付管理
            .mint週開始 = gintIni週開始曜日
            .mint期首 = gint期首
            .mint締日 = gint締日
        End With

        ' For type 4 the base date moves to the end of the year range that gobj日付管理 computes for
        ' it, so the thirteen whole months end with that range's last month.
        If gintRbn2_Type = 4 Then
            intDt = CType(Format(dtWork, "yyyyMMdd"), Integer)

            With gobj日付管理
                .mintStartDate = intDt
                .mintEndDate = intDt
                .Fnc日付範囲取得()
                .Fnc年月範囲取得()

                dtWork = CType(Format(.mintEnd年日付, "0000/00/00"), Date)

            End With
        End If

        For intI = 0 To 12
            Select Case gintRbn2_Type
                Case 1
                    ' Type 1 steps back one day per period and type 2 seven days, e.g. period 2 of
                    ' type 2 uses the base date minus 14 days and takes the week containing it.
                    intDt = CType(Format(dtWork.AddDays(intI * -1), "yyyyMMdd"), Integer)
                Case 2
                    intDt = CType(Format(dtWork.AddDays(intI * -7), "yyyyMMdd"), Integer)
                Case 3, 4
                    ' Monthly: period 0 takes its month bounds from the base date, each older period
                    ' from the day before the next newer period starts (the previous closing day).
                    ' Counting months back from the base date would skip or repeat a month when the
                    ' base day lies past a closing day of 28 to 30.
                    intDt = CType(Format(If(intI = 0, dtWork, CType(Format(gudtDataHani(intI - 1).intDate_S, "0000/00/00"), Date).AddDays(-1)), "yyyyMMdd"), Integer)
            End Select

            ' The prior-year date is the period's date minus one year through AddYears, which
            ' turns a leap day into the last day of that month a year earlier.
            intZenDt = CType(Format(CType(Format(intDt, "0000/00/00"), Date).AddYears(-1), "yyyyMMdd"), Integer)

            With gobj日付管理
                .mintStartDate = intDt
                .mintEndDate = intDt
                .Fnc日付範囲取得()
                .Fnc年月範囲取得()

                Select Case gintRbn2_Type
                    Case 1
                        ' Type 1 periods are a single day each.
                        gudtDataHani(intI).intDate_S = intDt
                        gudtDataHani(intI).intDate_E = intDt               '日付セット
                    Case 2
                        gudtDataHani(intI).intDate_S = .mintStart週日付
                        ' Period 0 of the weekly and monthly types ends at the base date itself,
                        ' so it covers its week or month only up to that day; older periods end at
                        ' their full week or month end.
                        If intI = 0 Then
                            gudtDataHani(intI).intDate_E = intDt
                        Else
                            gudtDataHani(intI).intDate_E = .mintEnd週日付
                        End If
                    Case 3
                        gudtDataHani(intI).intDate_S = .mintStart月日付
                        If intI = 0 Then
                            gudtDataHani(intI).intDate_E = intDt
                        Else
                            gudtDataHani(intI).intDate_E = .mintEnd月日付
                        End If
                    Case 4
                        gudtDataHani(intI).intDate_S = .mintStart月日付
                        gudtDataHani(intI).intDate_E = .mintEnd月日付
                End Select

                ' Prior-year bounds are computed only for type 2, using the same per-type rules
                ' from the shifted date.
                If gintRbn3_Type = 2 Then
                    .mintStartDate = intZenDt
                    .mintEndDate = intZenDt
                    .Fnc日付範囲取得()
                    .Fnc年月範囲取得()

                    Select Case gintRbn2_Type
                        Case 1
                            gudtDataHani(intI).intDate_ZS = intZenDt
                            gudtDataHani(intI).intDate_ZE = intZenDt
                        Case 2
                            gudtDataHani(intI).intDate_ZS = .mintStart週日付
                            If intI = 0 Then
                                gudtDataHani(intI).intDate_ZE = intZenDt
                            Else
                                gudtDataHani(intI).intDate_ZE = .mintEnd週日付
                            End If
                        Case 3
                            gudtDataHani(intI).intDate_ZS = .mintStart月日付
                            If intI = 0 Then
                                gudtDataHani(intI).intDate_ZE = intZenDt
                            Else
                                gudtDataHani(intI).intDate_ZE = .mintEnd月日付
                            End If
                        Case 4
                            gudtDataHani(intI).intDate_ZS = .mintStart月日付
                            gudtDataHani(intI).intDate_ZE = .mintEnd月日付
                    End Select

                End If
            End With

        Next
    End Sub

#End Region

    ''' <summary>
    ''' Resets every radio type and check flag, then reads the dialog's controls for each group
    ''' whose definition flag is 1; a group with any other flag keeps type 0 or all False. Within a
    ''' radio group the first checked button, in order 1 to 8, decides the type.
    ''' </summary>
    Private Sub SubRBox_CBox_Set()

        gintRbn1_Type = 0
        gintRbn2_Type = 0
        gintRbn3_Type = 0
        gblnChk1_Flag1 = False
        gblnChk1_Flag2 = False
        gblnChk1_Flag3 = False
        gblnChk1_Flag4 = False
        gblnChk1_Flag5 = False
        gblnChk1_Flag6 = False
        gblnChk1_Flag7 = False
        gblnChk1_Flag8 = False

        gblnChk2_Flag1 = False
        gblnChk2_Flag2 = False
        gblnChk2_Flag3 = False
        gblnChk2_Flag4 = False
        gblnChk2_Flag5 = False
        gblnChk2_Flag6 = False
        gblnChk2_Flag7 = False
        gblnChk2_Flag8 = False


        With gFrmプリント範囲
            If .gudtラジオボックス項目Data(1).mintFlag = 1 Then

                If .rbn1_1.Checked = True Then
                    'レポート種別
                    gintRbn1_Type = 1
                ElseIf .rbn1_2.Checked = True Then
                    gintRbn1_Type = 2
                ElseIf .rbn1_3.Checked = True Then
                    gintRbn1_Type = 3
                ElseIf .rbn1_4.Checked = True Then
                    gintRbn1_Type = 4
                ElseIf .rbn1_5.Checked = True Then
                    gintRbn1_Type = 5
                ElseIf .rbn1_6.Checked = True Then
                    gintRbn1_Type = 6
                ElseIf .rbn1_7.Checked = True Then
                    gintRbn1_Type = 7
                ElseIf .rbn1_8.Checked = True Then
                    gintRbn1_Type = 8
                End If

            End If

            If .gudtラジオボックス項目Data(2).mintFlag = 1 Then

                If .rbn2_1.Checked = True Then
                    '期間指定
                    gintRbn2_Type = 1
                ElseIf .rbn2_2.Checked = True Then
                    gintRbn2_Type = 2
                ElseIf .rbn2_3.Checked = True Then
                    gintRbn2_Type = 3
                ElseIf .rbn2_4.Checked = True Then
                    gintRbn2_Type = 4
                ElseIf .rbn2_5.Checked = True Then
                    gintRbn2_Type = 5
                ElseIf .rbn2_6.Checked = True Then
                    gintRbn2_Type = 6
                ElseIf .rbn2_7.Checked = True Then
                    gintRbn2_Type = 7
                ElseIf .rbn2_8.Checked = True Then
                    gintRbn2_Type = 8
                End If

            End If

            If .gudtラジオボックス項目Data(3).mintFlag = 1 Then

                If .rbn3_1.Checked = True Then
                    'タイプ指定
                    gintRbn3_Type = 1
                ElseIf .rbn3_2.Checked = True Then
                    gintRbn3_Type = 2
                ElseIf .rbn3_3.Checked = True Then
                    gintRbn3_Type = 3
                ElseIf .rbn3_4.Checked = True Then
                    gintRbn3_Type = 4
                ElseIf .rbn3_5.Checked = True Then
                    gintRbn3_Type = 5
                ElseIf .rbn3_6.Checked = True Then
                    gintRbn3_Type = 6
                ElseIf .rbn3_7.Checked = True Then
                    gintRbn3_Type = 7
                ElseIf .rbn3_8.Checked = True Then
                    gintRbn3_Type = 8
                End If

            End If

            If .gudtチェックボックス項目Data(1).mintFlag = 1 Then
                If .chk1_1.Checked = True Then
                    gblnChk1_Flag1 = True
                End If
                If .chk1_2.Checked = True Then
                    gblnChk1_Flag2 = True
                End If
                If .chk1_3.Checked = True Then
                    gblnChk1_Flag3 = True
                End If
                If .chk1_4.Checked = True Then
                    gblnChk1_Flag4 = True
                End If
                If .chk1_5.Checked = True Then
                    gblnChk1_Flag5 = True
                End If
                If .chk1_6.Checked = True Then
                    gblnChk1_Flag6 = True
                End If
                If .chk1_7.Checked = True Then
                    gblnChk1_Flag7 = True
                End If
                If .chk1_8.Checked = True Then
                    gblnChk1_Flag8 = True
                End If
            End If

            If .gudtチェックボックス項目Data(2).mintFlag = 1 Then
                If .chk2_1.Checked = True Then
                    gblnChk2_Flag1 = True
                End If
                If .chk2_2.Checked = True Then
                    gblnChk2_Flag2 = True
                End If
                If .chk2_3.Checked = True Then
                    gblnChk2_Flag3 = True
                End If
                If .chk2_4.Checked = True Then
                    gblnChk2_Flag4 = True
                End If
                If .chk2_5.Checked = True Then
                    gblnChk2_Flag5 = True
                End If
                If .chk2_6.Checked = True Then
                    gblnChk2_Flag6 = True
                End If
                If .chk2_7.Checked = True Then
                    gblnChk2_Flag7 = True
                End If
                If .chk2_8.Checked = True Then
                    gblnChk2_Flag8 = True
                End If
            End If
        End With
    End Sub

#Region " 構造体定義 "
    ''' <summary>
    ''' XmlSerializer maps each public member to an element of the same name, so renaming a member
    ''' here detaches its value from existing definition files, and an element absent from a file
    ''' leaves that member Nothing.
    ''' </summary>
    Structure XmlData

        ''' <summary>
        ''' This record lists the field positions of the item records; it is written in the default
        ''' file but subXml_to_項目Data does not read it.
        ''' </summary>
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xml年月日５ As String
        Dim Xml店舗１ As String
        Dim Xmlテンダー As String
        ''' <summary>
        ''' Check and radio records use the 39-field group layout, and the four header records fill
        ''' gudt帳票ヘッダー項目Data rows 1 to 4.
        ''' </summary>
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        ''' <summary>
        ''' Printer name, copied to gstrPrinterNm and shown in the dialog header only when it is not
        ''' blank.
        ''' </summary>
        Dim Xmlプリンター As String

    End Structure
#End Region

End Class

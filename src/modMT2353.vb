''' <summary>
''' 共通モジュール: the program's shared objects, tables, settings and helpers.
''' </summary>
Public Module modMT2353

#Region "共通オブジェクト"
    ''' <summary>
    ''' Single shared instances that the forms and the report use in place of their own.
    ''' </summary>
    Public gobjCommDB As New clsCommDB
    Public gobjTenpo As New clsTenpo
    Public gobjBunri As New clsBunri
    Public gobjDBnri As New clsDBnri
    Public gobjTanto As New clsTanto
    Public gobjSystm As New clsSystm
    Public gobjSiire As New clsSiire
    Public gobjSyohn As New clsSyohn
    Public gobjSNAME As New clsSNAME
    Public gobj日付管理 As New cls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細
    Public gFrmプリント範囲 As New Frmプリント範囲

    '共有DB接続（開くまでは閉じた状態）
    Public mcnnMate As New NpgsqlConnection

    ''' <summary>
    ''' The report reads SIIRE, TENPO, GYOUTAI and KOSU_k, DKEI_k, TASSEI_k for k 0–12 from each
    ''' row, one row per block.
    ''' </summary>
    Public gdtbMain As New DataTable
    Public gdtbTotal As New DataTable
    ''' <summary>
    ''' Looked up with Rows.Find on GYOUTAI, so it needs a primary key; NM is printed.
    ''' </summary>
    Public gdtbSNAME As New DataTable
#End Region

#Region "構造体"
    Public Structure udtItemData
        Dim intSiire As Integer
        Dim intGyoutai As Integer
        Dim intTenpo As Integer
        Dim decKosu As Decimal
        Dim decDkei As Decimal
        Dim decDkeiY As Decimal
        Dim decUkei As Decimal
    End Structure

    Public Structure udt項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    ''' <summary>
    ''' One check-box or radio group: its box and up to eight options (flag, position, name, initial check).
    ''' </summary>
    Public Structure udtチェックボックス項目Data
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
        Dim mblnchkNm7Flag As Boolean
        Dim mintchkNm7_X As Integer
        Dim mintchkNm7_Y As Integer
        Dim mstrchkNm7 As String
        Dim mblnchkNm7_Chk As Boolean
        Dim mblnchkNm8Flag As Boolean
        Dim mintchkNm8_X As Integer
        Dim mintchkNm8_Y As Integer
        Dim mstrchkNm8 As String
        Dim mblnchkNm8_Chk As Boolean
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Dim mstrCommand As String
    End Structure

    ''' <summary>
    ''' One period: its dates and, for 昨年比, the prior-year dates (yyyyMMdd).
    ''' </summary>
    Public Structure udtDataHani
        Dim intDate_S As Integer
        Dim intDate_E As Integer
        Dim intDate_ZS As Integer
        Dim intDate_ZE As Integer
    End Structure

    Public gItemData As udtItemData
    ''' <summary>
    ''' VB array bounds are inclusive: (28) gives 29 elements, 0–28.
    ''' </summary>
    Public gudt項目Data(28) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtチェックボックス項目Data
    ''' <summary>
    ''' The report reads element 2 for the period labels and element 3 for the type labels.
    ''' </summary>
    Public gudtラジオボックス項目Data(3) As udtチェックボックス項目Data
    ''' <summary>
    ''' The report takes block labels HeaderNm15 and 17 from element 1, and head lines HeaderNm1–4
    ''' from element 2.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
    ''' <summary>
    ''' 13 periods, index 0 newest to 12 oldest, matching the report's columns _0 to _12.
    ''' </summary>
    Public gudtDataHani(12) As udtDataHani
#End Region

#Region "共通変数"
    Public gstrPgmId As String = "MT2353"
    Public gHeaderTitle As String
    Public gstrVER As String
    Public gstrAPL_PATH As String
    ''' <summary>
    ''' Empty means the report falls back to gstrIniプリンター.
    ''' </summary>
    Public gstrPrinterNm As String = ""
    Public gint処理タイプ As Integer
    ''' <summary>
    ''' The report shows a preview for 1, prints for 2, writes a PDF for 3, and does nothing for
    ''' other values.
    ''' </summary>
    Public gintPrintType As Integer
    Public gintRbn1_Type As Integer
    ''' <summary>
    ''' Chosen option of the period group; 1 makes the report head show only end dates, and 0 leaves
    ''' the label empty.
    ''' </summary>
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    Public gblnChk1_Flag1, gblnChk1_Flag2, gblnChk1_Flag3, gblnChk1_Flag4, gblnChk1_Flag5, gblnChk1_Flag6, gblnChk1_Flag7, gblnChk1_Flag8 As Boolean
    Public gblnChk2_Flag1, gblnChk2_Flag2, gblnChk2_Flag3, gblnChk2_Flag4, gblnChk2_Flag5, gblnChk2_Flag6, gblnChk2_Flag7, gblnChk2_Flag8 As Boolean
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintSyohnTenpoLock As Integer

    'INIT.xml
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    'ファンクションキー色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black
#End Region

#Region "共通処理"
    ''' <summary>
    ''' Runs a query on the connection; the values are bound in order to @P0, @P1, ...
    ''' </summary>
    Public Function fncSQL_DataTable(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
        ' Each value is bound as P0, P1 …, matching @P0, @P1 … in the SQL; an empty array binds
        ' nothing.
        Dim cmd As New NpgsqlCommand(strSQL, cnn)
        Dim dtb As New DataTable
        For intI As Integer = 0 To objPara.Length - 1
            cmd.Parameters.AddWithValue("P" & intI, objPara(intI))
        Next
        ' The adapter opens a closed connection and closes it again; no match returns an empty
        ' table.
        Using adp As New NpgsqlDataAdapter(cmd)
            adp.Fill(dtb)
        End Using
        Return dtb
    End Function

    '仕入先名称
    Public Function fncSiire_Nm_Get(ByVal intCd As Integer) As String
        Return fncName_Get("SIIRE", intCd)
    End Function

    '店舗名称
    Public Function fncTenpo_Nm_Get(ByVal intCd As Integer) As String
        Return fncName_Get("TENPO", intCd)
    End Function

    Private Function fncName_Get(ByVal strTable As String, ByVal intCd As Integer) As String
        ' The table name is concatenated, and only the constants SIIRE and TENPO are passed; the
        ' company always comes from gintIni会社.
        Dim dtb As DataTable = fncSQL_DataTable(mcnnMate, "SELECT NM FROM " & strTable & " WHERE KAISYA = @P0 AND CD = @P1", gintIni会社, intCd)
        ' An unknown code yields "", so callers print an empty name.
        If dtb.Rows.Count = 0 Then Return ""
        ' TrimEnd drops the trailing padding of the stored name.
        Return dtb.Rows(0)("NM").ToString.TrimEnd
    End Function

    ''' <summary>
    ''' Shows message intFrom in the dialog's status line at once.
    ''' </summary>
    Public Sub SubMSG_Display_1(ByVal intFrom As Integer, ByVal intTo As Integer)
        With gFrmプリント範囲.CntFP
            ' If the lookup fails, the status line keeps its previous message text.
            If gobjCommDB.FncGET_MSG(intFrom, intTo) = True Then
                .mcntFPstrMsg = gobjCommDB.mstrMsg_1
            End If
            .cntsubFP_Disp(5)
            ' Repaints at once, so the message appears even while the caller keeps working.
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' The same as SubMSG_Display_1, as a warning: error colour and a beep.
    ''' </summary>
    Public Sub SubMSG_Display_2(ByVal intFrom As Integer, ByVal intTo As Integer)
        Call SubMSG_Display_1(intFrom, intTo)
        ' Set after the display call so the red wins; nothing here puts the colour back.
        gFrmプリント範囲.CntFP.lblMsg.ForeColor = Color.Red
        gFrmプリント範囲.CntFP.Refresh()
        Beep()
    End Sub

    ''' <summary>
    ''' Reads field strName (with {0} the option number) of a check-box or radio group.
    ''' </summary>
    Public Function fncChk項目(ByVal udtData As udtチェックボックス項目Data, ByVal strName As String, ByVal intNo As Integer) As Object
        ' For example "mstrchkNm{0}" and 3 read mstrchkNm3; a number with no such field (0 or 9)
        ' makes GetField return Nothing, and the call then throws.
        Return GetType(udtチェックボックス項目Data).GetField(String.Format(strName, intNo)).GetValue(udtData)
    End Function
#End Region

End Module

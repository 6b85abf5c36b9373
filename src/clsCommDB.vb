''' <summary>
''' 共通DB処理: the settings file INIT.xml, the database connection, messages, the save dialog and
''' the CSV writer.
''' </summary>
Public Class clsCommDB

    ''' <summary>
    ''' One shared encoding serves INIT.xml and the CSV output.
    ''' </summary>
    Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' XmlSerializer reads and writes the structure's public fields as elements named after them.
    ''' </summary>
    Private ReadOnly mserializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlInitData))

    ''' <summary>
    ''' INIT.xml: every setting is kept as a string.
    ''' </summary>
    Public Structure XmlInitData
        Dim Xml会社 As String
        Dim Xml店舗 As String
        Dim Xml名称 As String
        Dim Xml端末 As String
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As String
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As String
        Dim Xml担当Level As String
        Dim XmlメンテMode As String
        Dim Xml実行チェック As String
        Dim XmlSuperPassWord As String
        Dim XmlPrintNo As String
        Dim Xml検索 As String
        Dim Xml処理店舗 As String
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As String
        Dim Xml下代表示 As String
        Dim XmlTotalPage As String
        'データベース接続文字列
        Dim XmlDB接続 As String
    End Structure

    ''' <summary>
    ''' pfc共通開始 fills this, and psb共通終了 writes it back, so changes made in between persist to
    ''' INIT.xml.
    ''' </summary>
    Public Xml初期設定 As XmlInitData
    ''' <summary>
    ''' Set this before pfc共通開始. The settings file is read from &lt;mstrPATH&gt;\INI\INIT.xml, so
    ''' the path needs no trailing separator.
    ''' </summary>
    Public mstrPATH As String
    Public mcnnMate As NpgsqlConnection

    ''' <summary>
    ''' These hold the server's date as yyyyMMdd and time as HHmmss, set by pfcGetSysdate.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String

    '保存ダイアログ
    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    ''' <summary>
    ''' Holds the result code of pfcCSV_Write_Main.
    ''' </summary>
    Public mintCSV_Write_Status As Integer

    Private ReadOnly Property mstrINIT_File As String
        Get
            Return mstrPATH & "\INI\INIT.xml"
        End Get
    End Property

    '共通開始処理：INIT.xml読込み
    Public Function pfc共通開始() As Boolean
        ' A missing file or bad XML returns False and leaves Xml初期設定 unchanged.
        Try
            Using objReader As New IO.StreamReader(mstrINIT_File, Shift_JIS)
                Xml初期設定 = CType(mserializer.Deserialize(objReader), XmlInitData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '共通終了処理：INIT.xml書込み
    Public Sub psb共通終了()
        ' The file is overwritten, and exceptions here reach the caller.
        Using objWriter As New IO.StreamWriter(mstrINIT_File, False, Shift_JIS)
            mserializer.Serialize(objWriter, Xml初期設定)
        End Using
    End Sub

    'DBオープン
    Public Function pfcDBOpen() As Boolean
        Try
            ' The connection string comes from INIT.xml. On failure the result is False, and
            ' mcnnMate may hold a connection that never opened.
            mcnnMate = New NpgsqlConnection(Xml初期設定.XmlDB接続)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'サーバー日時取得
    Public Sub pfcGetSysdate()
        ' The date and time come from the database server's clock, not the PC's.
        Dim dtNow As Date = CType(New NpgsqlCommand("SELECT LOCALTIMESTAMP", mcnnMate).ExecuteScalar(), Date)
        mintSYSDATE = CType(Format(dtNow, "yyyyMMdd"), Integer)
        ' Leading zeros vanish as an Integer. For example, 09:05:00 becomes 90500.
        mintSYSDATE_Time = CType(Format(dtNow, "HHmmss"), Integer)
    End Sub

    ''' <summary>
    ''' Reads message intFrom of the message table into mstrMsg_1; False when it is missing.
    ''' </summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' Only the first matching row's MSG is used.
        Dim dtb As DataTable = fncSQL_DataTable(mcnnMate, "SELECT MSG FROM MSG WHERE NO = @P0", intFrom)
        If dtb.Rows.Count = 0 Then Return False
        mstrMsg_1 = dtb.Rows(0)("MSG").ToString
        Return True
    End Function

    ''' <summary>
    ''' Save dialog. Status 0 chosen, 1 cancelled, 2 not ending with mstrCSV_Write_Filter_Chk, 9 failed.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' On Cancel, the last file name and path stay unchanged.
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                ElseIf dlg.FileName.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) = False Then
                    mintCSV_Write_Status = 2
                Else
                    mstrCSV_Write_File_Name = dlg.FileName
                    ' The chosen folder becomes the starting folder for the next dialog.
                    mstrCSV_Write_Path = IO.Path.GetDirectoryName(dlg.FileName)
                    mintCSV_Write_Status = 0
                End If
            End Using
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
    End Sub

    ''' <summary>
    ''' blnAppend False creates the file with strData as it is; True appends strData and a line end.
    ''' </summary>
    Public Function pfcCSV_Write_Item(ByVal strPgmId As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            If blnAppend = True Then
                ' Appending adds CRLF after strData. A create writes strData with no line end, so
                ' an append that follows continues the same line unless strData ended with one.
                IO.File.AppendAllText(mstrCSV_Write_File_Name, strData & vbCrLf, Shift_JIS)
            Else
                ' WriteAllText replaces any existing file.
                IO.File.WriteAllText(mstrCSV_Write_File_Name, strData, Shift_JIS)
            End If
            Return True
        Catch ex As Exception
            ' Any write failure returns False, and the file may then be partly written.
            Return False
        End Try
    End Function

End Class

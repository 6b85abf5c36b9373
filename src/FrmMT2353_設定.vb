''' <summary>
''' 設定 (Shift+F5): chooses this report's printer and writes it into the screen definition file.
''' </summary>
Public Class FrmMT2353_設定
    Inherits Form

    ''' <summary>
    ''' The default-printer entry is always item 0, and choosing it stores an empty printer name.
    ''' </summary>
    Private Const mstrDEFAULT As String = "（通常使うプリンター）"
    Friend ReadOnly mlst As New ListBox With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = "設定　プリンター"
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(360, 300)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Dim btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .Height = 32}
        AddHandler btnOK.Click, AddressOf subOK
        Me.Controls.Add(mlst)
        Me.Controls.Add(btnOK)
        Me.AcceptButton = btnOK

        mlst.Items.Add(mstrDEFAULT)
        For Each strPrinter As String In Printing.PrinterSettings.InstalledPrinters
            mlst.Items.Add(strPrinter)
        Next
        ' IndexOf gives -1 when the saved name is empty or not installed, and Math.Max then falls
        ' back to the default entry.
        mlst.SelectedIndex = Math.Max(0, mlst.Items.IndexOf(gstrPrinterNm))
    End Sub

    Private Sub subOK(ByVal sender As Object, ByVal e As EventArgs)
        ' The file is read back just before writing, so every other setting in it survives; only
        ' Xmlプリンター changes. Shift_JIS is used both ways.
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim objSerializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmMT2353.XmlData))
        Dim objShift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim udtXml As mFrmMT2353.XmlData

        ' SelectedIndex 0 (the default entry) or -1 (nothing selected) both give "".
        gstrPrinterNm = If(mlst.SelectedIndex <= 0, "", mlst.SelectedItem.ToString)
        Using objReader As New IO.StreamReader(strFile, objShift_JIS)
            udtXml = CType(objSerializer.Deserialize(objReader), mFrmMT2353.XmlData)
        End Using
        udtXml.Xmlプリンター = gstrPrinterNm
        Using objWriter As New IO.StreamWriter(strFile, False, objShift_JIS)
            objSerializer.Serialize(objWriter, udtXml)
        End Using

        ' Header slot 11 shows the new printer at once, without reopening the dialog.
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
        Me.Close()
    End Sub

End Class

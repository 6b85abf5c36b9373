''' <summary>
''' システムマスタ(SYSTM): fiscal-year start month and closing day of a company.
''' </summary>
Public Class clsSystm

    Public mcnnMate As NpgsqlConnection

    Public Structure udtSYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure

    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ReDim mudtSYSTM(0)
    End Sub

    Public Function fncシステム_get() As Boolean
        ' The company key comes from mudtSYSTM(0), which must be set before this call.
        Dim dtb As DataTable = fncSQL_DataTable(mcnnMate, "SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = @P0", mudtSYSTM(0).mintKAISYA)
        ' When the company has no row, False is returned and HAJIME and SIME keep their previous
        ' values.
        If dtb.Rows.Count = 0 Then Return False
        mudtSYSTM(0).mintHAJIME = CType(dtb.Rows(0)("HAJIME"), Integer)
        mudtSYSTM(0).mintSIME = CType(dtb.Rows(0)("SIME"), Integer)
        Return True
    End Function

End Class

''' <summary>
''' 仕入先マスタ(SIIRE).
''' </summary>
Public Class clsSiire

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
    Public mintKAISYA As Integer

    ''' <summary>
    ''' Adds to dtb a row for every supplier of the range: one per store of the store range when
    ''' blnTenpo (else TENPO 0), GYOUTAI from the store master when blnGyoutai (else 0).
    ''' </summary>
    Public Function FncSIIRE_DataTable_Get_A(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnGyoutai As Boolean,
                                             ByVal intTenpoFrom As Integer, ByVal intTenpoTo As Integer,
                                             ByVal intSiireFrom As Integer, ByVal intSiireTo As Integer) As Boolean
        Dim strSQL As String = "SELECT S.CD AS SIIRE, 0 AS TENPO, 0 AS GYOUTAICD FROM SIIRE S WHERE S.KAISYA = @P0 AND S.CD BETWEEN @P1 AND @P2"
        If blnTenpo = True Then
            strSQL = "SELECT S.CD AS SIIRE, T.CD AS TENPO, T.GYOUTAICD FROM SIIRE S JOIN TENPO T ON T.KAISYA = S.KAISYA" &
                     " WHERE S.KAISYA = @P0 AND S.CD BETWEEN @P1 AND @P2 AND T.CD BETWEEN @P3 AND @P4"
        End If

        For Each rowData As DataRow In fncSQL_DataTable(mcnnMate, strSQL & " ORDER BY 1, 2", mintKAISYA, intSiireFrom, intSiireTo, intTenpoFrom, intTenpoTo).Rows
            Dim objKey() As Object = {rowData("SIIRE"), If(blnGyoutai, rowData("GYOUTAICD"), 0), rowData("TENPO")}
            If dtb.Rows.Find(objKey) Is Nothing Then
                Dim addRow As DataRow = dtb.NewRow
                addRow("SIIRE") = objKey(0)
                addRow("GYOUTAI") = objKey(1)
                addRow("TENPO") = objKey(2)
                dtb.Rows.Add(addRow)
            End If
        Next
        Return True
    End Function

End Class

''' <summary>
''' その他名称マスタ(SNAME): names and values by company, MAIN and SUB.
''' </summary>
Public Class clsSNAME

    ''' <summary>
    ''' Connection for both queries. fncその他名_get runs ExecuteScalar, so it needs the connection
    ''' already open, while FncSQL_DataTable_Get goes through a data adapter, which can open a
    ''' closed connection itself.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB

    Public Structure udtSNAME
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mdecVALUE1 As Decimal
    End Structure

    ''' <summary>
    ''' Element 0 is both the input key (KAISYA, MAIN, SUB) for every query and where fncその他名_get
    ''' writes VALUE1; no other element is read here.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME

    Public Sub subその他名_Clear_All()
        ' Resetting to one element zeroes the key and VALUE1, so SUB 0 then selects every SUB of
        ' the MAIN.
        ReDim mudtSNAME(0)
    End Sub

    '１件取得
    Public Function fncその他名_get() As Boolean
        Dim cmd As New NpgsqlCommand("SELECT VALUE1 FROM SNAME WHERE " & fncSNAME_Select(), mcnnMate)
        Call subPara_Set(cmd)
        Dim objValue As Object = cmd.ExecuteScalar()
        ' Nothing means no row matched, and VALUE1 keeps its previous value. When SUB is 0 and
        ' several rows match, only one row's VALUE1 is taken.
        If objValue Is Nothing Then Return False
        mudtSNAME(0).mdecVALUE1 = CType(objValue, Decimal)
        Return True
    End Function

    ''' <summary>
    ''' The WHERE for mudtSNAME(0); SUB 0 takes every SUB of the MAIN.
    ''' </summary>
    Public Function fncSNAME_Select() As String
        fncSNAME_Select = "KAISYA = @KAISYA AND MAIN = @MAIN"
        ' Example: KAISYA 1, MAIN 5, SUB 0 gives "KAISYA = @KAISYA AND MAIN = @MAIN"; SUB 3
        ' appends " AND SUB = @SUB".
        If mudtSNAME(0).mlngSUB <> 0 Then
            fncSNAME_Select = fncSNAME_Select & " AND SUB = @SUB"
        End If
    End Function

    Public Function FncSQL_DataTable_Get(ByVal dtb As DataTable, ByVal strWhere As String) As Boolean
        ' strWhere is pasted in as is and may use @KAISYA, @MAIN and @SUB taken from mudtSNAME(0);
        ' rows are added to dtb without clearing it first.
        Dim cmd As New NpgsqlCommand("SELECT SUB, NM, NM2, VALUE1, VALUE2 FROM SNAME WHERE " & strWhere, mcnnMate)
        Call subPara_Set(cmd)
        Using adp As New NpgsqlDataAdapter(cmd)
            adp.Fill(dtb)
        End Using
        Return True
    End Function

    Private Sub subPara_Set(ByVal cmd As NpgsqlCommand)
        cmd.Parameters.AddWithValue("KAISYA", mudtSNAME(0).mintKAISYA)
        cmd.Parameters.AddWithValue("MAIN", mudtSNAME(0).mintMAIN)
        ' @SUB is bound even when the WHERE text has no SUB condition.
        cmd.Parameters.AddWithValue("SUB", mudtSNAME(0).mlngSUB)
    End Sub

End Class

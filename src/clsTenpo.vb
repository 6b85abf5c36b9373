''' <summary>
''' 店舗マスタ(TENPO).
''' </summary>
Public Class clsTenpo

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB

    Public Structure udtTENPO
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mintGYOUTAICD As Integer
    End Structure

    Public mudtTENPO(0) As udtTENPO

    Public Sub psbClear()
        ' Resets the key and GYOUTAICD of element 0 to zero.
        ReDim mudtTENPO(0)
    End Sub

    Public Function fnc店舗_get() As Boolean
        ' Key is read from element 0, and the found GYOUTAICD is written back into that same
        ' element.
        Dim dtb As DataTable = fncSQL_DataTable(mcnnMate, "SELECT GYOUTAICD FROM TENPO WHERE KAISYA = @P0 AND CD = @P1", mudtTENPO(0).mintKAISYA, mudtTENPO(0).mintCD)
        ' With no match, False is returned and GYOUTAICD keeps its previous value.
        If dtb.Rows.Count = 0 Then Return False
        mudtTENPO(0).mintGYOUTAICD = CType(dtb.Rows(0)("GYOUTAICD"), Integer)
        Return True
    End Function

End Class

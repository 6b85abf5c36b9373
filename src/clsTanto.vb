''' <summary>
''' 担当者マスタ(TANTO).
''' </summary>
Public Class clsTanto

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB

    '担当者の有無
    Public Function fnc担当者_get(ByVal intKAISYA As Integer, ByVal lngCD As Long) As Boolean
        ' True when any row matches the company and code; NM is fetched but never read.
        Return fncSQL_DataTable(mcnnMate, "SELECT NM FROM TANTO WHERE KAISYA = @P0 AND CD = @P1", intKAISYA, lngCD).Rows.Count > 0
    End Function

End Class

''' <summary>
''' 分類・DB分類・商品の各マスタとマスタ検索画面: this program only hands them the connection.
''' </summary>
Public Class clsBunri
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
End Class

Public Class clsDBnri
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
End Class

Public Class clsSyohn
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
End Class

Public Class FrmMs_Get
    Inherits Form
    Public mcnnMate As NpgsqlConnection
End Class

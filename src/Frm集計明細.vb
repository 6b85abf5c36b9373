''' <summary>
''' 集計明細: each time it is shown, totals the purchases (SIRDATA) and, when asked, the budget
''' (YOSAN) for the parameters it holds into gudtOutTable_1, then closes.
''' </summary>
Public Class Frm集計明細
    Inherits Form

    ''' <summary>
    ''' For each parameter number, the range lngFrom-lngTo filters when blnWhereFlag is True.
    ''' intGroup 0 or more adds the column to the grouping, ordered by that value, and -1 means not
    ''' grouped.
    ''' </summary>
    Public Structure udtPara基本
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
        Dim intGroup As Integer
    End Structure

    Public Structure udtPara取得
        Dim blnGetFlag As Boolean
    End Structure

    Public gcnnMate As NpgsqlConnection
    ''' <summary>
    ''' Parameters are indexed by number 0-43, but only the numbers fncColumn maps take part in the
    ''' query.
    ''' </summary>
    Public gPara基本(43) As udtPara基本
    ''' <summary>
    ''' Only entry 28 is read here; when it is set, the budget rows are included.
    ''' </summary>
    Public gPara取得(53) As udtPara取得
    Public gPara明細(3) As udtPara取得
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    Public gblnCancel As Boolean
    Public gudtOutTable_1 As New DataTable

    '自由選択リスト
    Public mudtTENPO_SET() As Integer
    Public mintTENPO_Free_MAX As Integer
    ''' <summary>
    ''' When a Free flag is True, its array replaces that parameter's BETWEEN range with a list
    ''' match. Pairs are store 3, department 6, supplier 7, maker 8, season 29.
    ''' </summary>
    Public mblnTenpoFree As Boolean
    Public mudtBUMON_SET() As Integer
    Public mintBUMON_Free_MAX As Integer
    Public mblnBumonFree As Boolean
    Public mudtSIIRE_SET() As Integer
    Public mintSIIRE_Free_MAX As Integer
    Public mblnSiireFree As Boolean
    Public mudtMAKER_SET() As Long
    Public mintMAKER_Free_MAX As Integer
    Public mblnMakerFree As Boolean
    Public mudtKISETU_SET() As Integer
    Public mintKISETU_Free_MAX As Integer
    Public mblnKisetuFree As Boolean

    Private ReadOnly mlblMsg As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly mpbr As New ProgressBar With {.Dock = DockStyle.Bottom, .Style = ProgressBarStyle.Marquee}

    Public Sub New()
        Me.Text = "集計中"
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(320, 70)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbr)
        Call subPara_new()
    End Sub

    '全パラメータクリア（グループ化なし = -1）
    Public Sub subPara_new()
        ' ReDim resets every element to its defaults, so all filters are off before the groups are
        ' set to -1.
        ReDim gPara基本(43)
        ReDim gPara取得(53)
        ReDim gPara明細(3)
        For intI As Integer = 0 To 43
            gPara基本(intI).intGroup = -1
        Next
        mudtTENPO_SET = {} : mintTENPO_Free_MAX = 0 : mblnTenpoFree = False
        mudtBUMON_SET = {} : mintBUMON_Free_MAX = 0 : mblnBumonFree = False
        mudtSIIRE_SET = {} : mintSIIRE_Free_MAX = 0 : mblnSiireFree = False
        mudtMAKER_SET = {} : mintMAKER_Free_MAX = 0 : mblnMakerFree = False
        mudtKISETU_SET = {} : mintKISETU_Free_MAX = 0 : mblnKisetuFree = False
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Parameter 1 holds eight-digit dates shown with the 0000/00/00 pattern. For example,
        ' 12345678 displays as 1234/56/78.
        mlblMsg.Text = "集計中　" & Format(gPara基本(1).lngFrom, "0000/00/00") & "－" & Format(gPara基本(1).lngTo, "0000/00/00")
        '表示後、ダイアログのメッセージループの中で集計する
        Me.BeginInvoke(New MethodInvoker(AddressOf sub集計_Run))
    End Sub

    Private Sub sub集計_Run()
        ' The query runs on the UI thread, so the form is painted first.
        Me.Refresh()
        gblnCancel = False
        Try
            Call sub集計()
        Catch ex As Exception
            ' Any failure is reported to the caller through gblnCancel.
            gblnCancel = True
            MsgBox("集計できませんでした。" & vbCrLf & ex.Message)
        End Try
        ' Setting DialogResult closes the modal form and returns from ShowDialog, after success
        ' and after failure alike.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Parameter number to its column; for YOSAN only date, store and supplier exist.
    ''' </summary>
    Private Function fncColumn(ByVal intNo As Integer, ByVal blnYosan As Boolean) As String
        Select Case intNo
            Case 1 : Return If(blnYosan, "YOSDATE", "SIRDATE")
            Case 3 : Return "TENPO"
            Case 7 : Return "SIIRE"
        End Select
        ' Budget has no column for any other number, so "" makes fncSelect put NULL in that place
        ' and skip the filter.
        If blnYosan = True Then Return ""
        Select Case intNo
            Case 4 : Return "DAIBUN"
            Case 5 : Return "BUNRUI"
            Case 6 : Return "BUMON"
            Case 8 : Return "MAKER"
            Case 29 : Return "KISETU"
            Case 37 : Return "COLOR"
            Case 41 : Return "TENPO1"
            Case 43 : Return "SIZE"
        End Select
        Return ""
    End Function

    '自由選択リスト（なければ Nothing）
    Private Function fncFreeList(ByVal intNo As Integer) As Object
        ' The array comes back as Object so it can be bound as a single array parameter for = ANY.
        Select Case intNo
            Case 3 : If mblnTenpoFree Then Return mudtTENPO_SET
            Case 6 : If mblnBumonFree Then Return mudtBUMON_SET
            Case 7 : If mblnSiireFree Then Return mudtSIIRE_SET
            Case 8 : If mblnMakerFree Then Return mudtMAKER_SET
            Case 29 : If mblnKisetuFree Then Return mudtKISETU_SET
        End Select
        Return Nothing
    End Function

    Private Sub sub集計()
        Dim lstGroup As New List(Of Integer)
        Dim cmd As New NpgsqlCommand("", gcnnMate)
        Dim strSQL As String
        Dim strGroup As String = ""

        For intI As Integer = 0 To 43
            ' Grouping applies only to parameters with a purchase column.
            If gPara基本(intI).intGroup >= 0 AndAlso fncColumn(intI, False) <> "" Then lstGroup.Add(intI)
        Next
        ' Columns are ordered by ascending intGroup. For example, department with group 0 and
        ' store with group 2 give "GBUMON, GTENPO, ".
        lstGroup.Sort(Function(a, b) gPara基本(a).intGroup.CompareTo(gPara基本(b).intGroup))
        For Each intI As Integer In lstGroup
            strGroup = strGroup & "G" & fncColumn(intI, False) & ", "
        Next

        strSQL = fncSelect(False, lstGroup)
        If gPara取得(28).blnGetFlag = True Then
            ' UNION ALL pairs columns by position. Both parts list the same group columns, then
            ' the four measures.
            strSQL = strSQL & " UNION ALL " & fncSelect(True, lstGroup)
        End If
        ' The outer query sums both parts together. For example, a store with DKEI 100 bought and
        ' S_DKEI 80 budgeted becomes one row with SIRALL_DKEI 100 and YOS_S_DKEI 80.
        strSQL = "SELECT " & strGroup & "SUM(SIRALL_KOSU) AS SIRALL_KOSU, SUM(SIRALL_DKEI) AS SIRALL_DKEI, SUM(SIRALL_UKEI) AS SIRALL_UKEI, SUM(YOS_S_DKEI) AS YOS_S_DKEI FROM (" & strSQL & ") T"
        If strGroup <> "" Then
            ' This drops the trailing ", " before strGroup is used in GROUP BY and ORDER BY.
            strGroup = strGroup.Substring(0, strGroup.Length - 2)
            strSQL = strSQL & " GROUP BY " & strGroup & " ORDER BY " & strGroup
        End If

        cmd.CommandText = strSQL
        cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
        For intI As Integer = 0 To 43
            If gPara基本(intI).blnWhereFlag = True Then
                ' Each filtered number binds Fn and Tn. A number with a list also binds Ln, which
                ' the SQL uses in place of the range.
                cmd.Parameters.AddWithValue("F" & intI, gPara基本(intI).lngFrom)
                cmd.Parameters.AddWithValue("T" & intI, gPara基本(intI).lngTo)
                If fncFreeList(intI) IsNot Nothing Then cmd.Parameters.AddWithValue("L" & intI, fncFreeList(intI))
            End If
        Next

        ' A new table replaces the previous result on every run.
        gudtOutTable_1 = New DataTable
        Using adp As New NpgsqlDataAdapter(cmd)
            adp.Fill(gudtOutTable_1)
        End Using
    End Sub

    Private Function fncSelect(ByVal blnYosan As Boolean, ByVal lstGroup As List(Of Integer)) As String
        Dim strSQL As String = "SELECT "
        Dim strCol As String

        For Each intI As Integer In lstGroup
            strCol = fncColumn(intI, blnYosan)
            ' The alias always takes the purchase column's name, so both UNION parts return the
            ' same column names even where the budget side is NULL.
            strSQL = strSQL & If(strCol = "", "NULL", strCol) & " AS G" & fncColumn(intI, False) & ", "
        Next
        If blnYosan = True Then
            ' Budget rows carry zeros for the purchase measures, and purchase rows carry zero for
            ' the budget.
            strSQL = strSQL & "0 AS SIRALL_KOSU, 0 AS SIRALL_DKEI, 0 AS SIRALL_UKEI, S_DKEI AS YOS_S_DKEI FROM YOSAN"
        Else
            strSQL = strSQL & "KOSU AS SIRALL_KOSU, DKEI AS SIRALL_DKEI, UKEI AS SIRALL_UKEI, 0 AS YOS_S_DKEI FROM SIRDATA"
        End If
        strSQL = strSQL & " WHERE KAISYA = @KAISYA"

        For intI As Integer = 0 To 43
            strCol = fncColumn(intI, blnYosan)
            If gPara基本(intI).blnWhereFlag = True And strCol <> "" Then
                ' A free list takes precedence over the range for the same parameter.
                If fncFreeList(intI) Is Nothing Then
                    strSQL = strSQL & " AND " & strCol & " BETWEEN @F" & intI & " AND @T" & intI
                Else
                    strSQL = strSQL & " AND " & strCol & " = ANY(@L" & intI & ")"
                End If
            End If
        Next
        Return strSQL
    End Function

End Class

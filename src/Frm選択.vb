''' <summary>
''' 自由選択: a master's codes and names with check boxes, for an item with Flag 10 or 11. Each
''' subclass hands the ticks on in the members the program reads.
''' </summary>
Public MustInherit Class Frm選択
    Inherits Form

    Private ReadOnly mstrSQL As String
    ''' <summary>
    ''' mlngCd(i) is the code of list item i, kept in the query's order. It is empty until
    ''' subList_Set runs.
    ''' </summary>
    Protected mlngCd() As Long = {}
    Friend ReadOnly mlst As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}

    Protected Sub New(ByVal strTitle As String, ByVal strSQL As String)
        mstrSQL = strSQL
        Me.Text = strTitle
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(360, 420)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        ' The OK button's DialogResult closes the modal dialog without its own handler.
        Dim btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .Height = 32, .DialogResult = DialogResult.OK}
        Me.Controls.Add(mlst)
        Me.Controls.Add(btnOK)
        Me.AcceptButton = btnOK
    End Sub

    'マスタ読込み（チェックなし）
    Public Sub subList_Set()
        Dim dtb As DataTable = fncSQL_DataTable(mcnnMate, mstrSQL, gintIni会社)
        mlst.Items.Clear()
        ' Zero rows gives ReDim(-1), an empty array, so fncSEL then returns no entries.
        ReDim mlngCd(dtb.Rows.Count - 1)
        For intI As Integer = 0 To dtb.Rows.Count - 1
            ' Column 0 must convert to Long, and column 1 is shown trimmed after the code.
            mlngCd(intI) = CType(dtb.Rows(intI)(0), Long)
            mlst.Items.Add(dtb.Rows(intI)(0).ToString & " " & dtb.Rows(intI)(1).ToString.TrimEnd)
        Next
        ' The items were just recreated unticked, so the published selection is all False.
        Call subSEL_Set()
    End Sub

    ''' <summary>
    ''' Every close, whether by OK or the window frame, republishes the ticks. A form shown with
    ''' ShowDialog is not disposed on close, so its ticks remain when it is opened again.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Call subSEL_Set()
    End Sub

    '選択状態を呼出し側の項目へ
    Protected MustOverride Sub subSEL_Set()

    Public Structure udtSEL
        Dim blnSEL As Boolean
        Dim intCd As Long
    End Structure

    Protected Function fncSEL() As udtSEL()
        ' The result runs parallel to mlngCd: one entry per list item with its code and tick.
        Dim udtSET(mlngCd.Length - 1) As udtSEL
        For intI As Integer = 0 To mlngCd.Length - 1
            udtSET(intI).intCd = mlngCd(intI)
            udtSET(intI).blnSEL = mlst.GetItemChecked(intI)
        Next
        Return udtSET
    End Function

End Class

Public Class Frm店舗選択
    Inherits Frm選択

    Public Structure udtTENPO_SET
        Dim blnTSEL As Boolean
        Dim intCd As Integer
    End Structure

    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As udtTENPO_SET = {}

    Public Sub New()
        MyBase.New("店舗選択", "SELECT CD, NM FROM TENPO WHERE KAISYA = @P0 ORDER BY CD")
    End Sub

    Protected Overrides Sub subSEL_Set()
        ' Codes are narrowed to Integer for the store list; the supplier and maker lists keep
        ' Long.
        mudtTENPO_SET = fncSEL().Select(Function(u) New udtTENPO_SET With {.blnTSEL = u.blnSEL, .intCd = CType(u.intCd, Integer)}).ToArray
        mintTenpo_Max = mudtTENPO_SET.Length
    End Sub
End Class

Public Class Frm部門選択
    Inherits Frm選択

    Public Structure udtBUMON_SET
        Dim blnBSEL As Boolean
        Dim intCd As Integer
    End Structure

    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As udtBUMON_SET = {}

    Public Sub New()
        MyBase.New("部門選択", "SELECT CD, NM FROM BUMON WHERE KAISYA = @P0 ORDER BY CD")
    End Sub

    Protected Overrides Sub subSEL_Set()
        ' Codes are narrowed to Integer for the department list as well.
        mudtBUMON_SET = fncSEL().Select(Function(u) New udtBUMON_SET With {.blnBSEL = u.blnSEL, .intCd = CType(u.intCd, Integer)}).ToArray
        mintBumon_Max = mudtBUMON_SET.Length
    End Sub
End Class

Public Class Frm仕入選択
    Inherits Frm選択

    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As udtSEL = {}

    Public Sub New()
        MyBase.New("仕入先選択", "SELECT CD, NM FROM SIIRE WHERE KAISYA = @P0 ORDER BY CD")
    End Sub

    Protected Overrides Sub subSEL_Set()
        mudtSiire_SET = fncSEL()
        mintSiire_Max = mudtSiire_SET.Length
    End Sub
End Class

Public Class Frmメーカー選択
    Inherits Frm選択

    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As udtSEL = {}

    Public Sub New()
        MyBase.New("メーカー選択", "SELECT CD, NM FROM MAKER WHERE KAISYA = @P0 ORDER BY CD")
    End Sub

    Protected Overrides Sub subSEL_Set()
        mudtmaker_SET = fncSEL()
        mintmaker_Max = mudtmaker_SET.Length
    End Sub
End Class

''' <summary>
''' 季節: SNAME MAIN 29 (parameter number of KISETU).
''' </summary>
Public Class Frm季節選択
    Inherits Frm選択

    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As udtSEL = {}

    Public Sub New()
        ' The SUB column serves as the code here.
        MyBase.New("季節選択", "SELECT SUB, NM FROM SNAME WHERE KAISYA = @P0 AND MAIN = 29 ORDER BY SUB")
    End Sub

    Protected Overrides Sub subSEL_Set()
        mudtKISETU_SET = fncSEL()
        mintKisetu_Max = mudtKISETU_SET.Length
    End Sub
End Class

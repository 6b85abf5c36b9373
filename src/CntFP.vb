''' <summary>
''' ファンクションキー表示: status line, progress bar and the keys F1-F12 (1-12) and Shift+F1-F12
''' (13-24). A click on an enabled key raises CntFP_Click with its number.
''' </summary>
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' Each button's click handler raises this with the button's Tag, 1-24. A disabled button gets
    ''' no Click from WinForms, so a disabled key raises nothing.
    ''' </summary>
    Public Event CntFP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' These per-key arrays are indexed 1-24 by key number, and element 0 is never touched. Changes
    ''' here stay invisible until cntsubFP_Disp(1) copies them onto the buttons.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' Element 0 is the bar's maximum and element 1 its current value. cntsubFP_Disp(6) applies
    ''' them.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer

    Friend ReadOnly lblMsg As New Label With {.Location = New Point(8, 4), .Size = New Size(700, 22)}
    Friend ReadOnly pbr As New ProgressBar With {.Location = New Point(720, 4), .Size = New Size(270, 20)}
    Friend ReadOnly mbtnF(24) As Button

    Public Sub New()
        Me.Dock = DockStyle.Bottom
        Me.Height = 130
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(pbr)
        For intI As Integer = 1 To 24
            ' The buttons sit 12 to a row at an 82 px pitch, so Shift keys fall under their plain
            ' keys. For example, key 13 gets (13-1) Mod 12 = 0, so x = 8, and (13-1) \ 12 = 1, so
            ' y = 80, right below key 1.
            mbtnF(intI) = New Button With {.Tag = intI, .TabStop = False, .Size = New Size(80, 48),
                                           .Location = New Point(8 + ((intI - 1) Mod 12) * 82, 30 + ((intI - 1) \ 12) * 50)}
            ' The Tag carries the key number, which lets one lambda serve all 24 buttons.
            AddHandler mbtnF(intI).Click, Sub(sender, e) RaiseEvent CntFP_Click(CType(CType(sender, Button).Tag, Integer))
            Me.Controls.Add(mbtnF(intI))
        Next
        Call mcntFP_Init()
    End Sub

    Public Sub mcntFP_Init()
        For intI As Integer = 1 To 24
            mcntFPintF_FUNC(intI) = False
            ' Shift keys start with no names, so the next cntsubFP_Disp(1) hides them.
            mcntFPstrL_NAME(intI) = If(intI <= 12, "F" & intI, "")
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = Color.Black
        Next
        mcntFPstrMsg = ""
    End Sub

    ''' <summary>
    ''' 1: keys, 5: status line, 6: progress bar.
    ''' </summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                For intI As Integer = 1 To 24
                    With mbtnF(intI)
                        .Text = mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI)
                        .BackColor = mcntFPcolBColor(intI)
                        .ForeColor = mcntFPcolFColor(intI)
                        '２段目（Shift）は名称のあるキーだけ表示
                        .Visible = intI <= 12 Or mcntFPstrB_NAME(intI) <> ""
                    End With
                Next
            Case 5
                lblMsg.Text = mcntFPstrMsg
                lblMsg.ForeColor = Color.Black
            Case 6
                ' ProgressBar throws when Value falls outside Minimum..Maximum, so the maximum is
                ' floored at 1 and the value clamped. For example, bar(0)=0 and bar(1)=5 give
                ' Maximum 1 and Value 1.
                pbr.Maximum = Math.Max(mcntFPintPbar(0), 1)
                pbr.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), pbr.Maximum)
        End Select
    End Sub

End Class

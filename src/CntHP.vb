''' <summary>
''' 画面ヘッダー: title (0), user name (1), version (2), then slots 3-11 (store, terminal, operator,
''' printer) in one line.
''' </summary>
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Label texts for slots 0-11. They reach the screen only through mcntHP_Disp.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    Private ReadOnly mlblName(11) As Label

    Public Sub New()
        Me.Dock = DockStyle.Top
        Me.Height = 90
        Me.BackColor = Color.SteelBlue
        Me.ForeColor = Color.White
        For intI As Integer = 0 To 11
            ' AutoSize keeps PreferredWidth equal to the text width, which mcntHP_Disp uses to
            ' place the next label.
            mlblName(intI) = New Label With {.AutoSize = True}
            Me.Controls.Add(mlblName(intI))
        Next
        mlblName(0).Font = New Font("IPAGothic", 18, FontStyle.Bold)
        mlblName(0).Location = New Point(12, 10)
        mlblName(1).Location = New Point(560, 10)
        mlblName(2).Location = New Point(820, 10)
    End Sub

    Public Sub mcntHP_Init()
        For intI As Integer = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
        Call mcntHP_Disp()
    End Sub

    Public Sub mcntHP_Disp()
        Dim intX As Integer = 14
        For intI As Integer = 0 To 11
            mlblName(intI).Text = mcntHP_NAME(intI)
            If intI >= 3 Then
                '３番目以降は２行目に左から順に並べる
                mlblName(intI).Location = New Point(intX, 58)
                ' The gap after a slot is 24 px for even slots and 2 px for odd ones, so slots
                ' pair up as 3-4, 5-6 and so on. For example, slot 3 at x 14 with width 40 puts
                ' slot 4 at 14+40+2 = 56.
                intX = intX + mlblName(intI).PreferredWidth + If(intI Mod 2 = 0, 24, 2)
            End If
        Next
    End Sub

End Class

''' <summary>
''' プリント範囲指定: the dialog where the user works. It lays itself out from the item, check-box and
''' radio definitions that it is handed, and raises the events that mFrmMT2353 handles.
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    ''' <summary>
    ''' OnShown raises Disp_New_Go and then ShownGo. F3 raises Disp_New_Go again after the reset.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    ''' <summary>
    ''' The caller sets these before the form loads. OnLoad lays everything out from gudt項目Data and
    ''' the check-box and radio data, so those must be filled by then.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public gobjCommDB As clsCommDB
    Public mstr画面定義_File As String
    Public mblnERR_On As Boolean
    Public mblnChk_Cancel As Boolean
    Public gblnSNAME_Home_get As Boolean
    Public glngIni担当者 As Long
    Public gudtCommandData() As udtCommandData
    Public gudt項目Data() As udt項目Data
    Public gudtチェックボックス項目Data() As udtチェックボックス項目Data
    Public gudtラジオボックス項目Data() As udtチェックボックス項目Data
    ''' <summary>
    ''' Fkey is indexed 1-24 by key number. subFkey_Press ignores a key whose entry is False, and
    ''' subFkey_Function copies the entries onto the buttons' Enabled.
    ''' </summary>
    Public Fkey(24) As Boolean

    Public CntHP As New CntHP
    Public WithEvents CntFP As New CntFP

    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    Public txt店舗From, txt店舗To, txt日付From, txt大分類From, txt大分類To, txt分類From, txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From, txt部門To, txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo As New NnsTextBox.NnsTextBox
    Public txtカラーFrom, txtカラーTo, txtサイズFrom, txtサイズTo, txt店舗１From, txt店舗１To As New NnsTextBox.NnsTextBox
    Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn1_7, rbn1_8 As New RadioButton
    Public rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6, rbn2_7, rbn2_8 As New RadioButton
    Public rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6, rbn3_7, rbn3_8 As New RadioButton
    Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk1_7, chk1_8 As New CheckBox
    Public chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6, chk2_7, chk2_8 As New CheckBox

    '入力ボックスのある項目番号
    Private ReadOnly mintItems() As Integer = {1, 3, 4, 5, 6, 7, 8, 17, 18, 27}
    ''' <summary>
    ''' The From and To boxes are indexed by item number, and only the numbers in mintItems get
    ''' boxes. Item 3's To box exists only here, with no named field.
    ''' </summary>
    Private ReadOnly mtxtFrom(28) As NnsTextBox.NnsTextBox
    Private ReadOnly mtxtTo(28) As NnsTextBox.NnsTextBox
    'グループ（1-3 ラジオ、4-5 チェック）ごとの選択肢 1-8
    Private ReadOnly mctlGroup()() As ButtonBase

    Public Sub New()
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(1000, 700)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)

        mtxtFrom(1) = txt店舗From : mtxtTo(1) = txt店舗To
        mtxtFrom(3) = txt日付From : mtxtTo(3) = New NnsTextBox.NnsTextBox
        mtxtFrom(4) = txt大分類From : mtxtTo(4) = txt大分類To
        mtxtFrom(5) = txt分類From : mtxtTo(5) = txt分類To
        mtxtFrom(6) = txt部門From : mtxtTo(6) = txt部門To
        mtxtFrom(7) = txt仕入先From : mtxtTo(7) = txt仕入先To
        mtxtFrom(8) = txtメーカーFrom : mtxtTo(8) = txtメーカーTo
        mtxtFrom(17) = txtカラーFrom : mtxtTo(17) = txtカラーTo
        mtxtFrom(18) = txtサイズFrom : mtxtTo(18) = txtサイズTo
        mtxtFrom(27) = txt店舗１From : mtxtTo(27) = txt店舗１To

        ' Both levels start with Nothing so groups index 1-5 and options 1-8 directly. Groups 1-3
        ' hold radio buttons and 4-5 hold check boxes.
        mctlGroup = New ButtonBase()() {Nothing,
                     New ButtonBase() {Nothing, rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn1_7, rbn1_8},
                     New ButtonBase() {Nothing, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6, rbn2_7, rbn2_8},
                     New ButtonBase() {Nothing, rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6, rbn3_7, rbn3_8},
                     New ButtonBase() {Nothing, chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk1_7, chk1_8},
                     New ButtonBase() {Nothing, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6, chk2_7, chk2_8}}
    End Sub

    ''' <summary>
    ''' Layout runs here rather than in New because it reads the definition arrays, which are
    ''' assigned after construction.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        '担当者はプログラムの担当者から始める
        glngIni担当者 = modMT2353.glngIni担当者

        For Each intI As Integer In mintItems
            Call subItem_Layout(intI)
        Next
        For intG As Integer = 1 To 5
            Call subGroup_Layout(intG)
        Next
        ' The TextChanged handlers are already attached by now, so filling the initial values also
        ' runs subInput_Check.
        Call subDisp_New()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        RaiseEvent Frmプリント範囲_Disp_New_Go()
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub

    ''' <summary>
    ''' Label and From box at the item's position, the To box when ToTxtFlag is 1; Flag 10 or 11
    ''' offers the item's selection list instead of the boxes.
    ''' </summary>
    Private Sub subItem_Layout(ByVal intI As Integer)
        With gudt項目Data(intI)
            Dim blnShow As Boolean = .mintFlag <> 0
            Dim frmList As Frm選択 = fnc選択(intI)
            ' An item with Flag 10 or 11 but no selection form (any item other than 1, 6, 7, 8)
            ' falls back to the ordinary boxes.
            Dim blnList As Boolean = (.mintFlag = 10 Or .mintFlag = 11) And frmList IsNot Nothing
            ' Width is 10 px per byte plus 12, with at least 4 bytes. For example, MaxByte 6 gives
            ' 72 px and MaxByte 2 gives 52 px.
            Dim intWidth As Integer = Math.Max(.mintNnsMaxByte, 4) * 10 + 12
            ' The label takes the 120 px to the left of the From box.
            Dim intX As Integer = .mintPosX + 120
            Dim intY As Integer = .mintPosY

            Me.Controls.Add(New Label With {.Text = gudt項目Data(intI).mstrName.Trim, .AutoSize = True, .Location = New Point(intX - 120, intY + 4), .Visible = blnShow})
            Me.Controls.Add(New Label With {.Text = "～", .AutoSize = True, .Location = New Point(intX + intWidth + 6, intY + 4), .Visible = blnShow And Not blnList And gudt項目Data(intI).mintToTxtFlag = 1})

            For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                ' The To box starts 30 px past the From box's right edge, which leaves room for
                ' the "～" placed at +6.
                txt.Location = New Point(If(txt Is mtxtFrom(intI), intX, intX + intWidth + 30), .mintPosY)
                txt.Width = intWidth
                ' Tab order runs From then To, item by item in mintIndex order. For example,
                ' mintIndex 3 gives TabIndex 6 and 7.
                txt.TabIndex = .mintIndex * 2 + If(txt Is mtxtFrom(intI), 0, 1)
                txt.Visible = blnShow And Not blnList And (txt Is mtxtFrom(intI) Or .mintToTxtFlag = 1)
                ' The lambdas capture intI, so both boxes of an item report the same item number.
                AddHandler txt.Enter, Sub() RaiseEvent Frmプリント範囲_Got(intI)
                AddHandler txt.Leave, Sub() RaiseEvent Frmプリント範囲_Lost(intI)
                AddHandler txt.TextChanged, Sub() subTxt_Chg(intI)
                AddHandler txt.KeyDown, Sub(sender, e) subTxt_KeyDown(intI, e)
                Me.Controls.Add(txt)
            Next

            If blnList = True Then
                ' The button takes the From box's place while the boxes stay hidden.
                Dim btn As New Button With {.Text = "選択…", .Location = New Point(intX, intY - 2), .Size = New Size(90, 28)}
                AddHandler btn.Click, Sub() frmList.ShowDialog(Me)
                Me.Controls.Add(btn)
                ' The master list loads now, and subSEL_Set publishes an all-unticked selection
                ' before the user opens the list.
                frmList.subList_Set()
            End If
        End With
    End Sub

    '自由選択リスト（店舗、部門、仕入先、メーカー）
    Private Function fnc選択(ByVal intI As Integer) As Frm選択
        Select Case intI
            Case 1 : Return gFrm店舗選択
            Case 6 : Return gFrm部門選択
            Case 7 : Return gFrm仕入選択
            Case 8 : Return gFrmメーカー選択
        End Select
        Return Nothing
    End Function

    Private Function fncGroupData(ByVal intG As Integer) As udtチェックボックス項目Data
        If intG <= 3 Then Return gudtラジオボックス項目Data(intG)
        ' Groups 4 and 5 map to check-box definitions 1 and 2.
        Return gudtチェックボックス項目Data(intG - 3)
    End Function

    Private Sub subGroup_Layout(ByVal intG As Integer)
        Dim udtData As udtチェックボックス項目Data = fncGroupData(intG)
        Dim gbx As New GroupBox With {.Text = Trim(udtData.mstrGbxNm), .Location = New Point(udtData.mintLocationX, udtData.mintLocationY),
                                      .Size = New Size(udtData.mintSizeWidth, udtData.mintSizeHeight), .Visible = udtData.mintFlag = 1}
        For intN As Integer = 1 To 8
            Dim ctl As ButtonBase = mctlGroup(intG)(intN)
            Dim intNo As Integer = intN
            ' Each option's text, position, visibility and initial tick are read from the group
            ' definition by fncChk項目, using a field-name pattern filled with the option number.
            ctl.Text = fncChk項目(udtData, "mstrchkNm{0}", intN)
            ctl.AutoSize = True
            ctl.Location = New Point(fncChk項目(udtData, "mintchkNm{0}_X", intN), fncChk項目(udtData, "mintchkNm{0}_Y", intN))
            ctl.Visible = fncChk項目(udtData, "mblnchkNm{0}Flag", intN)
            If TypeOf ctl Is RadioButton Then
                ' CheckedChanged fires both for the button losing its check and the one gaining
                ' it, so only the newly checked radio reports. Check boxes report both ticks and
                ' unticks.
                AddHandler CType(ctl, RadioButton).CheckedChanged, Sub(sender, e) If CType(sender, RadioButton).Checked Then subGroup_Chg(intG, intNo)
            Else
                AddHandler CType(ctl, CheckBox).CheckedChanged, Sub() subGroup_Chg(intG, intNo)
            End If
            gbx.Controls.Add(ctl)
        Next
        Me.Controls.Add(gbx)
    End Sub

    Private Sub subGroup_Chg(ByVal intG As Integer, ByVal intN As Integer)
        Select Case intG
            Case 1 : RaiseEvent Frmプリント範囲_Rbn1Chg(intN)
            Case 2 : RaiseEvent Frmプリント範囲_Rbn2Chg(intN)
            Case 3 : RaiseEvent Frmプリント範囲_Rbn3Chg(intN)
            Case 4 : RaiseEvent Frmプリント範囲_Chk1Chg(intN)
            Case 5 : RaiseEvent Frmプリント範囲_Chk2chg(intN)
        End Select
    End Sub

    ''' <summary>
    ''' Inputs back to their initial values: codes from InitFrom/InitTo, the date as today, the
    ''' options as their definitions check them.
    ''' </summary>
    Private Sub subDisp_New()
        For Each intI As Integer In mintItems
            ' The initial texts are the very bounds subInput_Check allows, so a fresh reset passes
            ' the range check.
            mtxtFrom(intI).Text = CStr(gudt項目Data(intI).mlngInitFrom)
            mtxtTo(intI).Text = CStr(gudt項目Data(intI).mlngInitTo)
        Next
        ' This overwrites the date box the loop just filled. The "yyyy/MM/dd" text passes IsDate.
        txt日付From.Text = Format(Now, "yyyy/MM/dd")
        For intG As Integer = 1 To 5
            For intN As Integer = 1 To 8
                ' Casting to Object makes this call late-bound, so one line sets Checked on both
                ' RadioButton and CheckBox. Each change raises the group events. If a definition
                ' checks several radios in one GroupBox, the last one stays checked.
                CType(mctlGroup(intG)(intN), Object).Checked = fncChk項目(fncGroupData(intG), "mblnchkNm{0}_Chk", intN)
            Next
        Next
    End Sub

    Private Sub subTxt_Chg(ByVal intI As Integer)
        ' Every keystroke in any box rechecks all the boxes, before handlers hear of the change.
        Call subInput_Check()
        RaiseEvent Frmプリント範囲_Txtchg(intI)
    End Sub

    Private Sub subTxt_KeyDown(ByVal intI As Integer, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' TxtIn is raised while the box still has focus. SelectNextControl then moves on,
            ' which raises Lost. SuppressKeyPress keeps Enter from reaching the box.
            RaiseEvent Frmプリント範囲_TxtIn(intI)
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' A shown box must hold a whole number within its item's InitFrom-InitTo (the date box a date);
    ''' otherwise mblnERR_On is set and message 17 shown, until the box is corrected.
    ''' </summary>
    Private Sub subInput_Check()
        Dim blnErr As Boolean = False
        Dim lngValue As Long

        For Each intI As Integer In mintItems
            With gudt項目Data(intI)
                For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                    ' Hidden boxes are skipped: Flag 0, Flag 10 or 11, and the To box when
                    ' ToTxtFlag isn't 1.
                    If .mintFlag = 0 Or .mintFlag = 10 Or .mintFlag = 11 Or (txt Is mtxtTo(intI) And .mintToTxtFlag <> 1) Then Continue For
                    If intI = 3 Then
                        ' The date box is only checked for being a date, with no range.
                        blnErr = blnErr Or Not IsDate(txt.Text)
                    Else
                        ' With InitFrom 0 and InitTo 999, "1000", "abc" and "" all fail, and "0"
                        ' passes.
                        blnErr = blnErr Or Not (Long.TryParse(txt.Text, lngValue) AndAlso lngValue >= .mlngInitFrom AndAlso lngValue <= .mlngInitTo)
                    End If
                Next
            End With
        Next

        ' Message 17 is redrawn on every change while any box is wrong. The status line is cleared
        ' only on the step from error to no error, so other messages are not wiped.
        If blnErr = True Then
            mblnERR_On = True
            Call SubMSG_Display_2(17, 17)
        ElseIf mblnERR_On = True Then
            mblnERR_On = False
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            ' Keys.F1 to Keys.F12 are consecutive, so F1-F12 give 1-12 and Shift adds 12. For
            ' example, Shift+F5 gives 5+12 = 17.
            Call subFkey_Press(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Button clicks take the same path as the keyboard, so the Fkey check applies to both.
    ''' </summary>
    Private Sub CntFP_CntFP_Click(ByVal intKey As Integer) Handles CntFP.CntFP_Click
        Call subFkey_Press(intKey)
    End Sub

    ''' <summary>
    ''' A working key raises Frmプリント範囲_Out; F3 then resets the inputs and Shift+F1 changes the
    ''' operator.
    ''' </summary>
    Friend Sub subFkey_Press(ByVal intKey As Integer)
        If Fkey(intKey) = False Then Exit Sub
        ' Out is raised before the local action, so on F3 the handlers still see the inputs as
        ' they were before the reset.
        RaiseEvent Frmプリント範囲_Out(intKey)
        Select Case intKey
            Case 3
                Call subDisp_New()
                RaiseEvent Frmプリント範囲_Disp_New_Go()
            Case 13
                Call sub担当者_Change()
        End Select
    End Sub

    ''' <summary>
    ''' Call this after changing Fkey so the buttons match what subFkey_Press accepts.
    ''' </summary>
    Public Sub subFkey_Function()
        For intI As Integer = 1 To 24
            CntFP.mbtnF(intI).Enabled = Fkey(intI)
        Next
    End Sub

    '担当者変更
    Private Sub sub担当者_Change()
        ' InputBox returns "" on Cancel, so Cancel and an empty entry both leave without change.
        ' The default shows the current code padded to five digits.
        Dim strCd As String = InputBox("担当者コードを入力してください。", Me.Text, Format(glngIni担当者, "00000"))
        Dim lngCd As Long

        If strCd = "" Then Exit Sub
        ' A code is taken only if it parses as a number and the operator lookup for the company
        ' returns True. Otherwise message 36 is shown and the operator is unchanged.
        If Long.TryParse(strCd, lngCd) AndAlso gobjTanto.fnc担当者_get(gintIni会社, lngCd) Then
            glngIni担当者 = lngCd
            ' Header slot 8 shows the operator code.
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
        Else
            Call SubMSG_Display_2(36, 36)
        End If
    End Sub

End Class

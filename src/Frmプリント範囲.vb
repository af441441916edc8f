Imports System.Data.OracleClient

''' <summary>
''' プリント範囲ダイアログ: lays out the entry boxes and the check and radio groups from the screen
''' definitions handed in, checks the entries, and hands the function keys back through
''' Frmプリント範囲_Out (F1–F12 as 1–12, ⇧F1–⇧F12 as 13–24; ⇧F1 担当者 it handles itself).
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    ''' <summary>
    ''' Carries the key number 1–24; subFkey_Go decides when it is held back.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>
    ''' Carries the item number 1–15 of the box that took Enter.
    ''' </summary>
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_ShownGo()
    ''' <summary>
    ''' Carries the item number 1–15 of the box that lost focus.
    ''' </summary>
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)

    Public mcnnMate As OracleConnection
    Public gobjCommDB As clsCommDB
    Public PblnRbn2_Date_Syori As Boolean
    ''' <summary>
    ''' The definition file name, relative to gstrAPL_PATH; FrmLD0904_設定 rewrites this file.
    ''' </summary>
    Public mstr画面定義_File As String
    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    ''' <summary>
    ''' Indexes 1–15 must be filled before Load; Load, Shown and FncEntry_Check all read them.
    ''' </summary>
    Public gudt項目Data() As udt項目Data
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Stays True while some box is wrong. subFkey_Go reads it to hold back F5–F8.
    ''' </summary>
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long
    ''' <summary>
    ''' Keys in use, indexed 1–24; subFkey_Go ignores any key left False, whether it was pressed or
    ''' clicked.
    ''' </summary>
    Public Fkey(24) As Boolean

    Public WithEvents CntHP As New CntHP With {.Dock = DockStyle.Top}
    Public WithEvents CntFP As New CntFP With {.Dock = DockStyle.Bottom}

    '項目 1–15: 名称、From、To
    Private mlbl(15) As Label
    ''' <summary>
    ''' One box per item 1–15; index 0 is never created.
    ''' </summary>
    Private mtxtFrom(15) As NnsTextBox.NnsTextBox
    Private mtxtTo(15) As NnsTextBox.NnsTextBox
    Private mgbxChk(2) As GroupBox
    ''' <summary>
    ''' Groups and boxes are indexed from 1, so row and column 0 stay Nothing.
    ''' </summary>
    Private mchk(2, 6) As CheckBox
    Private mgbxRbn(3) As GroupBox
    Private mrbn(3, 6) As RadioButton

    ''' <summary>
    ''' Named aliases for fixed slots: item 1, the 年月 To box, item 3, and item 10 with its label.
    ''' txt年月日From is a separate hidden box tied to no item.
    ''' </summary>
    Public txt店舗From, txt店舗To, txt年月To, txt年月日From, txt日付From, txt日付To, txt得意先From, txt得意先To As NnsTextBox.NnsTextBox
    Public lbl得意先 As Label
    Public chk1_1, chk1_2, chk2_1 As CheckBox
    Public rbn1_1, rbn1_2, rbn1_3, rbn2_1 As RadioButton

    ''' <summary>
    ''' These two items are filled from the system date and checked as dates; every other item holds
    ''' plain digits.
    ''' </summary>
    Private Const ITEM_年月 As Integer = 2
    Private Const ITEM_日付 As Integer = 3

    Public Sub New()
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.ClientSize = New Size(1010, 690)
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
        For intI As Integer = 1 To 15
            ' This copies the number on each pass so each handler lambda keeps its own item
            ' number.
            Dim intItem As Integer = intI
            mlbl(intI) = New Label With {.AutoSize = True, .Visible = False}
            mtxtFrom(intI) = New NnsTextBox.NnsTextBox With {.Visible = False}
            mtxtTo(intI) = New NnsTextBox.NnsTextBox With {.Visible = False}
            Me.Controls.Add(mlbl(intI))
            For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                AddHandler txt.KeyDown, Sub(sender, e) subTxt_KeyDown(intItem, e)
                AddHandler txt.Leave, Sub(sender, e) RaiseEvent Frmプリント範囲_Lost(intItem)
                ' Validating cancels only when this box is the first one in error, which keeps
                ' focus there; an error in another item does not trap this box.
                AddHandler txt.Validating, Sub(sender, e) subTxt_Validating(CType(sender, Control), e)
                Me.Controls.Add(txt)
            Next
        Next
        For intG As Integer = 1 To 3
            ' There are two check groups and three radio groups, and both kinds are indexed from
            ' 1.
            If intG <= 2 Then mgbxChk(intG) = New GroupBox With {.Visible = False}
            mgbxRbn(intG) = New GroupBox With {.Visible = False}
            For intN As Integer = 1 To 6
                If intG <= 2 Then
                    mchk(intG, intN) = New CheckBox With {.AutoSize = True, .Visible = False}
                    mgbxChk(intG).Controls.Add(mchk(intG, intN))
                End If
                mrbn(intG, intN) = New RadioButton With {.AutoSize = True, .Visible = False}
                mgbxRbn(intG).Controls.Add(mrbn(intG, intN))
            Next
            If intG <= 2 Then Me.Controls.Add(mgbxChk(intG))
            Me.Controls.Add(mgbxRbn(intG))
        Next
        txt店舗From = mtxtFrom(1) : txt店舗To = mtxtTo(1)
        txt年月To = mtxtTo(ITEM_年月)
        txt日付From = mtxtFrom(ITEM_日付) : txt日付To = mtxtTo(ITEM_日付)
        txt得意先From = mtxtFrom(10) : txt得意先To = mtxtTo(10)
        lbl得意先 = mlbl(10)
        txt年月日From = New NnsTextBox.NnsTextBox With {.Visible = False}
        Me.Controls.Add(txt年月日From)
        chk1_1 = mchk(1, 1) : chk1_2 = mchk(1, 2) : chk2_1 = mchk(2, 1)
        rbn1_1 = mrbn(1, 1) : rbn1_2 = mrbn(1, 2) : rbn1_3 = mrbn(1, 3) : rbn2_1 = mrbn(2, 1)
    End Sub

    ''' <summary>Lays out the items and groups in use and gives them their starting values.</summary>
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' This takes a copy of the module's staff code, so ⇧F1 changes only this form's value.
        glngIni担当者 = mModLD0904.glngIni担当者
        For intI As Integer = 1 To 15
            With gudt項目Data(intI)
                ' Items whose mintFlag is not 1 stay hidden, and FncEntry_Check skips them too.
                If .mintFlag <> 1 Then Continue For
                Dim intWidth As Integer
                mlbl(intI).Text = .mstrName.Trim
                ' The label sits 150 px left of the From box and 3 px lower, to line up with its
                ' text.
                mlbl(intI).Location = New Point(.mintPosX - 150, .mintPosY + 3)
                mlbl(intI).Visible = True
                For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                    Select Case intI
                        Case ITEM_日付
                            txt.Text = Format(gobjCommDB.mintSYSDATE, "0000/00/00")
                        Case ITEM_年月
                            ' mintSYSDATE is a yyyyMMdd integer, so integer division by 100 drops
                            ' the day, leaving yyyyMM for the 0000/00 mask.
                            txt.Text = Format(gobjCommDB.mintSYSDATE \ 100, "0000/00")
                        Case Else
                            txt.Text = CStr(If(txt Is mtxtFrom(intI), .mlngInitFrom, .mlngInitTo))
                    End Select
                    ' Date boxes are limited to exactly their formatted length, slashes included:
                    ' 10 for 日付 and 7 for 年月. Other items use their defined byte limit.
                    txt.mintNnsMaxByte = If(intI = ITEM_日付 Or intI = ITEM_年月, txt.Text.Length, .mintNnsMaxByte)
                    ' The width is 9 px per byte plus 16, with a floor of 60: a limit of 4 gives
                    ' 60 and a limit of 10 gives 106.
                    intWidth = Math.Max(60, txt.mintNnsMaxByte * 9 + 16)
                    txt.Width = intWidth
                    ' From and To get adjacent tab stops, so tab order follows mintIndex;
                    ' mintIndex 3 gives 6 and 7.
                    txt.TabIndex = .mintIndex * 2 + If(txt Is mtxtFrom(intI), 0, 1)
                Next
                mtxtFrom(intI).Location = New Point(.mintPosX, .mintPosY)
                ' Both boxes of an item get the same width, so intWidth places the To box 30 px
                ' past the end of From.
                mtxtTo(intI).Location = New Point(.mintPosX + intWidth + 30, .mintPosY)
                ' Only From is shown for now; the To boxes wait for Shown.
                mtxtFrom(intI).Visible = True
            End With
        Next
        For intG As Integer = 1 To 3
            Dim intGroup As Integer = intG
            ' Each lambda maps a box number to the control in its own group, so one routine fills
            ' both check and radio groups.
            If intG <= 2 Then subGroup_Set(mgbxChk(intG), gudtチェックボックス項目Data(intG), Function(intN) mchk(intGroup, intN))
            subGroup_Set(mgbxRbn(intG), gudtラジオボックス項目Data(intG), Function(intN) mrbn(intGroup, intN))
        Next
    End Sub

    Private Sub subGroup_Set(ByVal gbx As GroupBox, ByVal udt As udtボックス項目Data, ByVal fncBox As Func(Of Integer, ButtonBase))
        ' A group that is not in use stays hidden, along with all its boxes.
        If udt.mintFlag <> 1 Then Exit Sub
        gbx.Text = udt.mstrGbxNm.Trim
        gbx.Bounds = New Rectangle(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)
        gbx.Visible = True
        For intN As Integer = 1 To 6
            ' Field names are built from the box number: box 3 reads mblnchkNm3Flag, mstrchkNm3,
            ' mintchkNm3_X, mintchkNm3_Y and mblnchkNm3_Chk. A box whose flag is off stays hidden.
            If Not CBool(FncBox項目(udt, "mblnchkNm" & intN & "Flag")) Then Continue For
            Dim btn As ButtonBase = fncBox(intN)
            btn.Text = CStr(FncBox項目(udt, "mstrchkNm" & intN)).Trim
            btn.Location = New Point(CInt(FncBox項目(udt, "mintchkNm" & intN & "_X")), CInt(FncBox項目(udt, "mintchkNm" & intN & "_Y")))
            btn.Visible = True
            If TypeOf btn Is CheckBox Then
                CType(btn, CheckBox).Checked = CBool(FncBox項目(udt, "mblnchkNm" & intN & "_Chk"))
            Else
                ' Radio buttons in one GroupBox exclude each other, so when several have _Chk set,
                ' the last one set stays checked.
                CType(btn, RadioButton).Checked = CBool(FncBox項目(udt, "mblnchkNm" & intN & "_Chk"))
            End If
        Next
    End Sub

    Private Shared Function FncBox項目(ByVal udt As udtボックス項目Data, ByVal strField As String) As Object
        ' This reads a public field of the structure by name through reflection; a name that
        ' matches no field makes GetField return Nothing and the call throw.
        Return GetType(udtボックス項目Data).GetField(strField).GetValue(udt)
    End Function

    ''' <summary>Raises ShownGo once the boxes hold their starting values, then shows the To boxes in use.</summary>
    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' ShownGo is raised while the To boxes are still hidden, so its handlers run before they
        ' appear.
        RaiseEvent Frmプリント範囲_ShownGo()
        For intI As Integer = 1 To 15
            ' A To box shows only when its item is in use and mintToTxtFlag is 1; otherwise the
            ' item is checked on From alone.
            mtxtTo(intI).Visible = gudt項目Data(intI).mintFlag = 1 And gudt項目Data(intI).mintToTxtFlag = 1
        Next
    End Sub

    ''' <summary>Enter raises TxtIn for the item and moves to the next box.</summary>
    Private Sub subTxt_KeyDown(ByVal intItem As Integer, ByVal e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' This keeps the Enter key from reaching the box itself.
        e.SuppressKeyPress = True
        RaiseEvent Frmプリント範囲_TxtIn(intItem)
        ' Focus moves in tab order, wrapping to the start. Leaving the box runs Validating, which
        ' keeps focus here if this box is the first one in error.
        Me.SelectNextControl(Me.ActiveControl, True, True, False, True)
    End Sub

    Private Sub subTxt_Validating(ByVal txt As Control, ByVal e As System.ComponentModel.CancelEventArgs)
        If FncEntry_Check() Is txt Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Checks every shown box: a number, a real date in date boxes (0 stands for none), From not
    ''' above To. Sets mblnERR_On and shows the item's mstrMemo1 for the first box in error, which it
    ''' returns; clears both when every box is right.
    ''' </summary>
    Private Function FncEntry_Check() As Control
        For intI As Integer = 1 To 15
            With gudt項目Data(intI)
                If .mintFlag <> 1 Then Continue For
                ' A hidden To box is skipped, whether it is not yet shown or not in use, so only
                ' From is checked.
                Dim blnTo As Boolean = mtxtTo(intI).Visible
                ' Slashes are stripped, so the formatted date boxes are checked as plain digit
                ' strings.
                Dim strFrom As String = mtxtFrom(intI).Text.Replace("/", "")
                Dim strTo As String = mtxtTo(intI).Text.Replace("/", "")
                Dim txtErr As Control = Nothing
                If Not FncValue_Check(intI, strFrom) Then
                    txtErr = mtxtFrom(intI)
                ElseIf blnTo AndAlso Not FncValue_Check(intI, strTo) Then
                    txtErr = mtxtTo(intI)
                ElseIf blnTo AndAlso CDec(strFrom) > CDec(strTo) Then
                    txtErr = mtxtFrom(intI)
                End If
                ' Only the first wrong box is reported; later items are not checked in this pass.
                If txtErr IsNot Nothing Then
                    mblnERR_On = True
                    CntFP.mcntFPstrMsg = .mstrMemo1.Trim
                    CntFP.cntsubFP_Disp(5)
                    Return txtErr
                End If
            End With
        Next
        ' The message is cleared only when an earlier error set it, so a correct entry does not
        ' erase some other message.
        If mblnERR_On Then
            mblnERR_On = False
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(5)
        End If
        Return Nothing
    End Function

    Private Shared Function FncValue_Check(ByVal intItem As Integer, ByVal strValue As String) As Boolean
        ' Empty, signed or decimal text fails; only digits pass.
        If Not System.Text.RegularExpressions.Regex.IsMatch(strValue, "^[0-9]+$") Then Return False
        ' Non-date items pass any digits. In a date item, all zeros means "none" and passes.
        If (intItem <> ITEM_日付 And intItem <> ITEM_年月) OrElse CLng(strValue) = 0 Then Return True
        ' 年月 gets 01 appended, so it is checked as the first day of that month. The exact format
        ' rejects wrong lengths and impossible months or days.
        Return Date.TryParseExact(If(intItem = ITEM_年月, strValue & "01", strValue), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, Nothing)
    End Function

    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Keys.F1 to Keys.F12 are consecutive values, so the offset plus 1 gives the key and Shift
        ' adds 12: ⇧F5 gives 5 + 12 = 17.
        If e.KeyCode < Keys.F1 Or e.KeyCode > Keys.F12 Then Exit Sub
        e.Handled = True
        subFkey_Go(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
    End Sub

    Private Sub CntFP_CntFP_Click(ByVal intKey As Integer) Handles CntFP.CntFP_Click
        subFkey_Go(intKey)
    End Sub

    ''' <summary>A key in use: ⇧F1 changes the staff; F5–F8 start nothing while an entry is wrong; the rest go to Out.</summary>
    Private Sub subFkey_Go(ByVal intKey As Integer)
        ' This gate also covers the keyboard, where the buttons' Enabled state does not apply.
        If Not Fkey(intKey) Then Exit Sub
        ' Every entry is rechecked first, so mblnERR_On is current and the error message shows
        ' whichever key was pressed; the returned box is not focused.
        FncEntry_Check()
        If intKey = 13 Then
            sub担当者変更()
        ElseIf Not (mblnERR_On And intKey >= 5 And intKey <= 8) Then
            RaiseEvent Frmプリント範囲_Out(intKey)
        End If
    End Sub

    Private Sub sub担当者変更()
        Dim strCd As String = FncInput担当者()
        ' Cancel (empty), non-digits, more than five digits or 0 leave the staff unchanged; "123"
        ' becomes 123 and shows as 00123.
        If Not System.Text.RegularExpressions.Regex.IsMatch(strCd, "^[0-9]{1,5}$") OrElse CLng(strCd) = 0 Then Exit Sub
        glngIni担当者 = CLng(strCd)
        ' Slot 8 of the header shows the staff code.
        CntHP.mcntHP_NAME(8) = Format$(glngIni担当者, "00000")
        CntHP.mcntHP_Disp()
    End Sub

    ''' <summary>Asks for a staff code; empty when cancelled.</summary>
    Protected Overridable Function FncInput担当者() As String
        Return InputBox("担当者コード（１－９９９９９）", "担当者", Format$(glngIni担当者, "00000")).Trim
    End Function

    ''' <summary>Passes the keys in use (Fkey) to the key panel and shows them.</summary>
    Public Sub subFkey_Function()
        For intI As Integer = 1 To 24
            ' This only shows the keys; Fkey itself stays the gate that subFkey_Go checks.
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    ''' <summary>The store's name from the store master; empty when the code is unknown.</summary>
    Public Function fncTenpo_Nm_Get(ByVal intCd As Integer) As String
        Return gFnc店舗名称取得(intCd)
    End Function
End Class

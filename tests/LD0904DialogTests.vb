Imports System.Reflection

''' <summary>The dialog's entry checks, Enter and leave, ⇧F1 and the store name.</summary>
Public Class LD0904DialogTests
    Public Sub New()
        subData_Load()
    End Sub

    ''' <summary>A key pressed in a control, through its own OnKeyDown (the form sees it first: KeyPreview).</summary>
    Private Shared Sub subKey(ByVal ctl As Control, ByVal key As Keys)
        Dim mth As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        mth.Invoke(ctl.FindForm, {New KeyEventArgs(key)})
        mth.Invoke(ctl, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' xUnit makes a new instance for each test, so the constructor reloads the database data
    ''' before every test.
    ''' </summary>
    <Fact>
    Public Sub EntryChecks_ShowTheItemsMessage_BlockF5ToF8_UntilCorrected()
        Dim lstOut As New List(Of Integer)
        Dim lstSeen As New List(Of String)
        ' Records the type name of each other form the runner finds open, so the test can check
        ' which forms a key opened.
        gsubOtherForm = Sub(frm) lstSeen.Add(frm.GetType.Name)
        Try
            Run(Sub(frm)
                    With gFrmプリント範囲
                        AddHandler .Frmプリント範囲_Out, Sub(e) lstOut.Add(e)
                        ' Three bad entries in turn: a customer code that is not a number, a date
                        ' that does not exist (30 February), and a customer From of 2000 against
                        ' the To of 1000 set just below.
                        For Each strCase As String() In {({"得意先From", "abc"}), ({"日付From", "2026/02/30"}), ({"得意先From", "2000"})}
                            Dim txt As TextBox = If(strCase(0) = "日付From", .txt日付From, .txt得意先From)
                            ' Keeps the text that was there, so each case can be corrected
                            ' afterwards.
                            Dim strKeep As String = txt.Text
                            .txt得意先To.Text = "1000"
                            txt.Text = strCase(1)
                            txt.Focus()
                            ' Moving focus away runs the leave check; a failed check sets
                            ' mblnERR_On and puts focus back on the bad box, as the next asserts
                            ' expect.
                            .txt店舗From.Focus()
                            Assert.True(.mblnERR_On, strCase(1))
                            Assert.Same(txt, .ActiveControl)
                            Assert.Equal(If(strCase(0) = "日付From", "日付を設定してください。", "得意先を設定してください。　０－９９９９９９９９９"), .CntFP.mcntFPstrMsg)
                            ' While the error stands, F5 to F8 must raise no Out event; lstOut
                            ' stays empty.
                            For Each key As Keys In {Keys.F5, Keys.F6, Keys.F7, Keys.F8}
                                subKey(txt, key)
                            Next
                            Assert.Empty(lstOut)
                            txt.Text = strKeep
                            ' Widens the customer To range so the restored From passes the range
                            ' check when focus leaves again.
                            .txt得意先To.Text = "9999999999999"
                            .txt店舗From.Focus()
                            Assert.False(.mblnERR_On)
                            Assert.Equal("", .CntFP.mcntFPstrMsg)
                        Next
                        ' Once every entry is correct, F5 raises Out exactly once with 5.
                        subKey(.txt店舗From, Keys.F5)
                        Assert.Equal({5}, lstOut)
                    End With
                End Sub)
        Finally
            ' Cleared in Finally so a failing assert cannot leave the hook set for later tests.
            gsubOtherForm = Nothing
        End Try
        ' Only the F5 after the corrections opened a form, one report preview.
        Assert.Equal({"mFrmRptPrint"}, lstSeen)
    End Sub

    <Fact>
    Public Sub EnterRaisesTxtInAndMovesOn_LeavingRaisesLost()
        Dim lstIn As New List(Of Integer), lstLost As New List(Of Integer)
        Run(Sub(frm)
                With gFrmプリント範囲
                    AddHandler .Frmプリント範囲_TxtIn, Sub(e) lstIn.Add(e)
                    AddHandler .Frmプリント範囲_Lost, Sub(e) lstLost.Add(e)
                    ' Each Enter should raise TxtIn and move focus to the next box: 店舗To to
                    ' 日付From, then 日付From to 日付To.
                    .txt店舗To.Focus()
                    subKey(.txt店舗To, Keys.Enter)
                    Assert.Same(.txt日付From, .ActiveControl)
                    subKey(.txt日付From, Keys.Enter)
                    Assert.Same(.txt日付To, .ActiveControl)
                End With
            End Sub)
        Assert.Equal({1, 3}, lstIn)
        ' Only the first two Lost events are checked; later ones raised while the run ends are not
        ' part of this test.
        Assert.Equal({1, 3}, lstLost.Take(2))
    End Sub

    <Fact>
    Public Sub ShiftF1_ChangesStaff_F1WritesIt_NextStartShowsIt()
        Dim strHead As New List(Of String)
        Run(Sub(frm)
                With CType(gFrmプリント範囲, Frmプリント範囲Test)
                    ' An empty answer and a non-numeric answer leave the staff code at its start
                    ' value 00001; only 00042 replaces it.
                    For Each strAnswer As String In {"", "abc", "00042"}
                        .mstrAnswer = strAnswer
                        subKey(.txt店舗From, Keys.F1 Or Keys.Shift)
                        ' Index 8 of the header names holds the staff code, read after each ⇧F1.
                        strHead.Add(.CntHP.mcntHP_NAME(8))
                    Next
                End With
            End Sub)
        Assert.Equal({"00001", "00001", "00042"}, strHead)
        ' The F1 that ends each run writes the new staff code into the settings file, zero-padded
        ' to five digits.
        Assert.Contains("<Xml担当者>00042</Xml担当者>", File.ReadAllText(Path.Combine(gstrINI, "初期設定.xml"), Sjis))
        ' blnKeepSettings stops Run from restoring the saved settings, so this start reads the
        ' 00042 written above.
        Run(Sub(frm) strHead.Add(gFrmプリント範囲.CntHP.mcntHP_NAME(8)), blnKeepSettings:=True)
        Assert.Equal("00042", strHead.Last)
    End Sub

    <Fact>
    Public Sub StoreName_FromTheStoreMaster_EmptyWhenUnknown()
        Run(Sub(frm)
                ' Store 1 exists in the test data's store master; store 9 does not, and gives an
                ' empty name rather than an error.
                Assert.Equal("本店", frm.FncTenpo_Nm_Get(1))
                Assert.Equal("", frm.FncTenpo_Nm_Get(9))
            End Sub)
    End Sub

    <Fact>
    Public Sub NoGroupingChecked_F5ShowsMessage17AndRunsNothing()
        Dim lstSeen As New List(Of Form)
        gsubOtherForm = Sub(frm) lstSeen.Add(frm)
        Try
            Run(Sub(frm)
                    ' Unchecks the grouping box so that no grouping is chosen before F5.
                    gFrmプリント範囲.chk1_2.Checked = False
                    subKey(gFrmプリント範囲.txt店舗From, Keys.F5)
                    Assert.Equal("グループ化を指定してください。", gFrmプリント範囲.CntFP.mcntFPstrMsg)
                End Sub)
        Finally
            gsubOtherForm = Nothing
        End Try
        ' The message alone is shown; no report form was opened.
        Assert.Empty(lstSeen)
    End Sub
End Class

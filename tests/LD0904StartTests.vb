''' <summary>The start, the screen definitions, F3 and F1.</summary>
Public Class LD0904StartTests
    Public Sub New()
        subData_Load()
    End Sub

    <Fact>
    Public Sub Start_ShowsDialogWithHeaderKeysAndDates()
        Dim intSys As Integer
        Run(Sub(frm)
                With gFrmプリント範囲
                    ' SYSDATE is an integer like 20261231; formatted with "0000/00/00" it gives
                    ' "2026/12/31", the default To date.
                    intSys = gobjCommDB.mintSYSDATE
                    Assert.Equal("LD0904売掛元帳", .Text)
                    Assert.Equal({"売掛元帳", "本社", "00001"}, {.CntHP.mcntHP_NAME(0), .CntHP.mcntHP_NAME(1), .CntHP.mcntHP_NAME(8)})
                    ' Keys 13 and 17 are ⇧F1 and ⇧F5: 12 plus the function key number.
                    Assert.Equal({"終了", "中止", "表示", "即印字", "ＰＤＦ", "ＣＳＶ", "担当者", "設定"},
                                 {1, 3, 5, 6, 7, 8, 13, 17}.Select(Function(n) .CntFP.mcntFPstrB_NAME(n)).ToArray)
                    Assert.True(.txt店舗To.Visible And .txt得意先To.Visible And .chk1_2.Checked And .rbn1_1.Checked And .rbn2_1.Checked)
                    Assert.Equal(Format(intSys, "0000/00/00"), .txt日付To.Text)
                    Assert.Equal("2026/12/01", .txt日付From.Text)
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub ScreenDefinitions_WrittenWhenMissing_ReadBack_AndUnreadableEnds()
        Dim strFile As String = Path.Combine(gstrINI, "LD0904_売掛元帳.xml")
        ' Deleting the definition file makes the start write it again before the dialog reads it.
        File.Delete(strFile)
        Run(Sub(frm) Assert.Equal("LD0904売掛元帳", gFrmプリント範囲.Text))
        Dim sjis = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim strXml As String = File.ReadAllText(strFile, sjis)
        Try
            ' Changing the title in the file shows the caption is read back from it.
            File.WriteAllText(strFile, strXml.Replace(",売掛元帳 ", ",得意先元帳 "), sjis)
            Run(Sub(frm) Assert.Equal("LD0904得意先元帳", gFrmプリント範囲.Text))

            ' With unreadable XML the dialog never appears; the program shows one message and
            ' ends.
            File.WriteAllText(strFile, "<broken", sjis)
            Dim blnShown As Boolean
            Run(Sub(frm) blnShown = True)
            Assert.False(blnShown)
            Assert.Equal({"画面定義ファイルを読み込めませんでした。"}, glstMsgBox)
        Finally
            File.WriteAllText(strFile, strXml, sjis)
        End Try
    End Sub

    <Fact>
    Public Sub ProcessingStoreOtherThan99999_OneStoreBox_QueriesThatStoreOnly()
        Dim strIni As String = Path.Combine(gstrINI, "初期設定.xml")
        ' A plain run first puts the settings file back to its saved text before it is edited.
        Run(Sub(frm) Return)
        File.WriteAllText(strIni, File.ReadAllText(strIni, Sjis).Replace("<Xml処理店舗>99999<", "<Xml処理店舗>2<"), Sjis)
        ' blnKeepSettings keeps processing store 2, which hides the store To box.
        Run(Sub(frm)
                Assert.False(gFrmプリント範囲.txt店舗To.Visible)
                gFrmプリント範囲.txt日付From.Text = "2026/12/01"
                gFrmプリント範囲.txt日付To.Text = "2026/12/31"
                ' Field 6 of each 伝票計 line is the slip date as an integer; only store 2's slips
                ' (12/04 and 12/08) are written.
                Assert.Equal({"2026/12/04", "2026/12/08"}, FncF8(frm).Where(Function(s) s.Contains("伝票計")).Select(Function(s) Format(CInt(s.Split(","c)(5)), "0000/00/00")))
            End Sub, blnKeepSettings:=True)
        ' A run without blnKeepSettings restores the original settings for later tests.
        Run(Sub(frm) Return)
    End Sub

    <Fact>
    Public Sub F3_PutsFromDateBackAfterLatestClosingBeforeTo()
        Run(Sub(frm)
                With gFrmプリント範囲
                    .txt日付To.Text = "2026/11/30"
                    .txt日付From.Text = "2026/11/15"
                    ' F3 sets From to the day after the latest closing before To: with To at 11/30
                    ' this gives 11/01.
                    frm.gFrmプリント範囲_Out(3)
                    Assert.Equal("2026/11/01", .txt日付From.Text)
                    .txt日付To.Text = "2026/10/31"
                    frm.gFrmプリント範囲_Out(3)
                    ' With no closing before 10/31, From becomes zero, shown as 0000/00/00.
                    Assert.Equal("0000/00/00", .txt日付From.Text)
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub F1_WritesStaffAndLastCsvPathAndClosesConnection()
        Dim strIni As String = Path.Combine(gstrINI, "初期設定.xml")
        Dim strSave As String = File.ReadAllText(strIni, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Dim cnn As System.Data.OracleClient.OracleConnection = Nothing
        Try
            Run(Sub(frm)
                    ' The connection is kept so its state can be checked after F1 has ended the
                    ' run.
                    cnn = gobjCommDB.mcnnMate
                    gFrmプリント範囲.glngIni担当者 = 42
                    gstrIniCSV_WRITE_PATHLast = "/var/tmp"
                End Sub)
            ' Ending with F1 closes the database connection and writes the staff code and last CSV
            ' path.
            Assert.Equal(ConnectionState.Closed, cnn.State)
            Dim strIniNew As String = File.ReadAllText(strIni, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Assert.Contains("<Xml担当者>00042</Xml担当者>", strIniNew)
            Assert.Contains("<XmlCSV_WRITE_PATHLast>/var/tmp</XmlCSV_WRITE_PATHLast>", strIniNew)
        Finally
            File.WriteAllText(strIni, strSave, System.Text.Encoding.GetEncoding("Shift_JIS"))
        End Try
    End Sub
End Class

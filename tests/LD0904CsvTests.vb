''' <summary>F8 and the ledger queries.</summary>
Public Class LD0904CsvTests
    ''' <summary>
    ''' The second line of every written file; the first is the title 売掛元帳(LD0904). Data lines
    ''' therefore begin at index 2, hence Skip(2) below.
    ''' </summary>
    Private Const HEAD As String = "店舗,店舗名称,得意先,得意先名称,,伝票日付,伝票番号,取引区分,,明細名（商・部）,売掛売上,売掛返品,売掛入金,残高,備考"

    ''' <summary>
    ''' xUnit makes a new instance for each test, so subData_Load runs before every test.
    ''' </summary>
    Public Sub New()
        subData_Load()
    End Sub

    Private Shared Sub subRange(ByVal strFrom As String, ByVal strTo As String)
        gFrmプリント範囲.txt日付From.Text = strFrom
        gFrmプリント範囲.txt日付To.Text = strTo
    End Sub

    <Fact>
    Public Sub F8_Defaults_WritesOpeningAndSlipTotalsWithRunningBalance_AndNextStartOffersLastFolder()
        Dim strLines() As String = Nothing
        Run(Sub(frm)
                subRange("2026/12/01", "2026/12/31")
                strLines = FncF8(frm)
                Assert.Equal("売掛元帳_LD0904.csv", gstrOfferedName)
                Assert.Equal("データを書出しました。", gFrmプリント範囲.CntFP.mcntFPstrMsg)
            End Sub)
        ' With no boxes checked, each customer is listed under 店舗合計 with an empty store code.
        ' 1001's balance runs 15000, +5500 = 20500, +2000 = 22500, −1000 = 21500, −3000 = 18500.
        Assert.Equal({"売掛元帳(LD0904)", HEAD,
            ",店舗合計,1001,かもめ商店,前残,,,,,,,,,15000,,",
            ",店舗合計,1001,かもめ商店,伝票計,20261203,201,1,売上,,5500,0,0,20500,納品,",
            ",店舗合計,1001,かもめ商店,伝票計,20261204,301,1,売上,,2000,0,0,22500,,",
            ",店舗合計,1001,かもめ商店,伝票計,20261205,202,2,返品,,0,-1000,0,21500,返品,",
            ",店舗合計,1001,かもめ商店,伝票計,20261210,203,31,現金入金,,0,0,3000,18500,現金,",
            ",店舗合計,1002,すずめ工業,前残,,,,,,,,,3000,,",
            ",店舗合計,1002,すずめ工業,伝票計,20261207,204,1,売上,,4000,0,0,7000,,",
            ",店舗合計,1002,すずめ工業,伝票計,20261208,302,32,振込入金,,0,0,3000,4000,振込,"}, strLines)
        Dim strFolder As String = Path.GetDirectoryName(gstrAnswerFile)
        ' With the first run's settings kept, the next save offers the folder of the file written
        ' then.
        Run(Sub(frm) FncF8(frm), blnKeepSettings:=True)
        Assert.Equal(strFolder, gstrOfferedPath)
    End Sub

    <Fact>
    Public Sub F8_BothGroupings_EachCustomerUnderItsStoreAndUnderTotal()
        Dim strLines() As String = Nothing
        Run(Sub(frm)
                subRange("2026/12/01", "2026/12/31")
                ' chk1_1 adds a group for each store ahead of the totals. 1002 at store 2 opens at
                ' 0, and a 3000 payment takes it to -3000. The 店舗合計 lines stay at eight.
                gFrmプリント範囲.chk1_1.Checked = True
                strLines = FncF8(frm)
            End Sub)
        Assert.Equal({"1,本店,1001,かもめ商店,前残,,,,,,,,,10000,,", "1,本店,1001,かもめ商店,伝票計,20261203,201,1,売上,,5500,0,0,15500,納品,",
                      "1,本店,1001,かもめ商店,伝票計,20261205,202,2,返品,,0,-1000,0,14500,返品,", "1,本店,1001,かもめ商店,伝票計,20261210,203,31,現金入金,,0,0,3000,11500,現金,",
                      "1,本店,1002,すずめ工業,前残,,,,,,,,,3000,,", "1,本店,1002,すずめ工業,伝票計,20261207,204,1,売上,,4000,0,0,7000,,",
                      "2,駅前店,1001,かもめ商店,前残,,,,,,,,,5000,,", "2,駅前店,1001,かもめ商店,伝票計,20261204,301,1,売上,,2000,0,0,7000,,",
                      "2,駅前店,1002,すずめ工業,前残,,,,,,,,,0,,", "2,駅前店,1002,すずめ工業,伝票計,20261208,302,32,振込入金,,0,0,3000,-3000,振込,"},
                     strLines.Skip(2).Take(10))
        Assert.Equal(8, strLines.Count(Function(s) s.StartsWith(",店舗合計,")))
    End Sub

    <Fact>
    Public Sub F8_DetailLines_ProductDepartmentTaxMarkAndTaxLine()
        Dim strLines() As String = Nothing
        Run(Sub(frm)
                subRange("2026/12/01", "2026/12/31")
                ' chk2_1 adds detail lines ahead of each slip total. Slip 201's details, 3300 +
                ' 2200 + tax 500, add up to its 5500.
                gFrmプリント範囲.chk2_1.Checked = True
                strLines = FncF8(frm)
            End Sub)
        Assert.Equal({",店舗合計,1001,かもめ商店,前残,,,,,,,,,15000,,",
                      ",店舗合計,1001,かもめ商店,明細,,,,,緑茶500ml*,3300,0,,,,",
                      ",店舗合計,1001,かもめ商店,明細,,,,,商品未登録,2200,0,,,,",
                      ",店舗合計,1001,かもめ商店,明細,,,,,消費税等,500,0,,,,",
                      ",店舗合計,1001,かもめ商店,伝票計,20261203,201,1,売上,,5500,0,0,20500,納品,",
                      ",店舗合計,1001,かもめ商店,明細,,,,,緑茶駅前,2000,0,,,,",
                      ",店舗合計,1001,かもめ商店,伝票計,20261204,301,1,売上,,2000,0,0,22500,,",
                      ",店舗合計,1001,かもめ商店,明細,,,,,雑貨部,0,-1000,,,,"}, strLines.Skip(2).Take(8))
    End Sub

    <Fact>
    Public Sub F8_OrderByNameAndKana_AndAllKeepsZeroBalanceCustomer()
        Dim strOrder As New List(Of String)
        For Each strBox As String In {"顧  客  名", "カナ名"}
            Dim strCaption As String = strBox
            Run(Sub(frm)
                    subRange("2026/12/01", "2026/12/31")
                    FncBox(strCaption).PerformClick()
                    ' 全  て brings in customer 1003, which the default output leaves out.
                    FncBox("全  て").PerformClick()
                    ' Only the customer code, the third field of each 前残 line, is kept, so the
                    ' assertion checks order alone.
                    strOrder.Add(String.Join(" ", FncF8(frm).Where(Function(s) s.Contains("前残")).Select(Function(s) s.Split(","c)(2))))
                End Sub)
        Next
        Assert.Equal({"1003 1001 1002", "1002 1003 1001"}, strOrder)
    End Sub

    <Fact>
    Public Sub F8_OrderByKana_CustomersWithTheSameKanaAreNotMixed()
        ' Blanks the kana of 1001 and 1002 so the two tie. Kana order must then match code order
        ' line for line.
        subSQL("UPDATE KMF SET KYAKU_KANA = '' WHERE KYAKU IN (1001, 1002)")
        Dim strByCode() As String = Nothing, strByKana() As String = Nothing
        Run(Sub(frm)
                subRange("2026/12/01", "2026/12/31")
                strByCode = FncF8(frm)
                FncBox("カナ名").PerformClick()
                strByKana = FncF8(frm)
            End Sub)
        Assert.Equal(strByCode, strByKana)
    End Sub

    <Fact>
    Public Sub F8_FailedQuery_ShowsTheErrorAndWritesNoPartialFile()
        Dim strFile As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".csv")
        ' Renaming the table makes the ledger query fail. The Finally puts it back so later tests
        ' find it whatever happens here.
        subSQL("ALTER TABLE URTZM RENAME TO URTZM_OFF")
        Try
            Run(Sub(frm)
                    gFrmプリント範囲.chk2_1.Checked = True
                    gstrAnswerFile = strFile
                    frm.gFrmプリント範囲_Out(8)
                End Sub)
        Finally
            subSQL("ALTER TABLE URTZM_OFF RENAME TO URTZM")
        End Try
        Assert.Equal({"エラーが発生しましたので、処理を中止してください。"}, glstMsgBox)
        Assert.False(File.Exists(strFile))
    End Sub

    <Fact>
    Public Sub F8_OpeningBalance_ClosingPlusSlipsBeforeStart_DetailKindZeroLeftOut()
        Dim strLines() As String = Nothing
        Run(Sub(frm)
                subRange("2026/12/06", "2026/12/31")
                strLines = FncF8(frm)
            End Sub)
        ' 1001: 15000 at the 11/30 closing + 5500 + 2000 - 1000 before 12/06; 1002: the 12/09 slip of detail kind 0 is not printed.
        Assert.Contains(",店舗合計,1001,かもめ商店,前残,,,,,,,,,21500,,", strLines)
        ' The two slips counted are 204 (12/07) and 302 (12/08).
        Assert.Equal(2, strLines.Count(Function(s) s.Contains(",1002,") And s.Contains("伝票計")))
        Run(Sub(frm)
                subRange("2026/11/01", "2026/11/30")
                strLines = FncF8(frm)
            End Sub)
        ' November opens at 8000, and slip 101's 7000 brings it to 15000, the 11/30 figure from
        ' which December's opening starts.
        Assert.Contains(",店舗合計,1001,かもめ商店,前残,,,,,,,,,8000,,", strLines)
        Assert.Contains(",店舗合計,1001,かもめ商店,伝票計,20261125,101,1,売上,,7000,0,0,15000,,", strLines)
    End Sub

    <Fact>
    Public Sub F8_NoData_WrongExtension_ReadOnly_Cancel_ShowTheirMessages()
        Dim strMsg As New List(Of String)
        Dim strRO As String = Path.GetTempFileName.Replace(".tmp", ".csv")
        File.WriteAllText(strRO, "x")
        File.SetAttributes(strRO, FileAttributes.ReadOnly)
        Run(Sub(frm)
                ' A customer range with no data gives a message box. The range is then reopened
                ' from 0 for the file checks.
                gFrmプリント範囲.txt得意先From.Text = "5000"
                gFrmプリント範囲.txt得意先To.Text = "6000"
                frm.gFrmプリント範囲_Out(8)
                strMsg.AddRange(glstMsgBox)
                gFrmプリント範囲.txt得意先From.Text = "0"
                ' A .txt name, the read-only file and an empty answer (the cancel case) each leave
                ' their own message in CntFP.
                For Each strAnswer As String In {"/tmp/ld.txt", strRO, ""}
                    gstrAnswerFile = strAnswer
                    frm.gFrmプリント範囲_Out(8)
                    strMsg.Add(gFrmプリント範囲.CntFP.mcntFPstrMsg)
                Next
            End Sub)
        Assert.Equal({"対象データがありません。", "CSVファイル以外はＣＳＶ書出しできません。", "上書き禁止のファイル名です。", "データを書出しできませんでした。"}, strMsg)
        ' The read-only file keeps its content, so nothing was written over it.
        Assert.Equal("x", File.ReadAllText(strRO))
    End Sub
End Class

''' <summary>F5 表示, F6 即印字, F7 ＰＤＦ and the report's layout.</summary>
Public Class LD0904ReportTests
    Public Sub New()
        subData_Load()
    End Sub

    ''' <summary>Runs subAct with the report forms the program opens collected (and closed).</summary>
    Private Shared Function FncReports(ByVal subAct As Action(Of mFrmLD0904)) As List(Of mFrmRptPrint)
        Dim lst As New List(Of mFrmRptPrint)
        gsubOtherForm = Sub(frm) lst.Add(CType(frm, mFrmRptPrint))
        Try
            Run(Sub(frm)
                    gFrmプリント範囲.txt日付From.Text = "2026/12/01"
                    gFrmプリント範囲.txt日付To.Text = "2026/12/31"
                    subAct(frm)
                End Sub)
        Finally
            gsubOtherForm = Nothing
        End Try
        Return lst
    End Function

    Private Shared Function FncText(ByVal lstPage As List(Of mFrmRptPrint.udtItem)) As String
        ' Joins a page's item texts with "|" so a whole page can be compared as one string.
        Return String.Join("|", lstPage.Select(Function(u) u.strText))
    End Function

    Private Shared Function FncPdfText(ByVal strFile As String) As String
        ' The file path is quoted so spaces survive, and "-" makes pdftotext write to standard
        ' output. Reading to the end before WaitForExit keeps a full output pipe from blocking the
        ' child.
        Dim prc As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & strFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strText As String = prc.StandardOutput.ReadToEnd
        prc.WaitForExit()
        Return strText
    End Function

    Private Shared Sub subAssertLedger(ByVal strText As String)
        ' Customer names, the 店舗合計 heading, balances and a slip type that must appear in both the
        ' printed output and the PDF output.
        For Each strPart As String In {"売掛元帳", "かもめ商店", "すずめ工業", "店舗合計", "15,000", "20,500", "18,500", "-1,000", "4,000", "現金入金"}
            Assert.Contains(strPart, strText)
        Next
    End Sub

    <Fact>
    Public Sub F5_PreviewShowsTheLedgerPages_AndF5AgainWorks()
        Dim lst As List(Of mFrmRptPrint) = FncReports(Sub(frm)
                                                          ' Calls F5 twice; two previews must open, and the
                                                          ' second is checked to show a repeated F5 still
                                                          ' gives the full page.
                                                          frm.gFrmプリント範囲_Out(5)
                                                          frm.gFrmプリント範囲_Out(5)
                                                      End Sub)
        Assert.Equal(2, lst.Count)
        Assert.Single(lst(1).mlstPage)
        ' Balance trace for 1001: 15,000 + 5,500 = 20,500, + 2,000 = 22,500, − 1,000 return =
        ' 21,500, − 3,000 cash = 18,500. For 1002: 3,000 + 4,000 = 7,000, − 3,000 transfer =
        ' 4,000.
        Assert.Equal("売掛元帳|期間: 2026/12/01 ～ 2026/12/31|作成日: " & Format(Now, "yyyy/MM/dd") & "　　1 頁|伝票日付|伝票番号|取引区分|明細部（商・部）|売掛売上|売掛返品|売掛入金|残高|備考|" &
                     "店舗: 99999 店舗合計　　得意先: 1001 かもめ商店|前残|15,000|2026/12/03|201|売上|5,500|0|0|20,500|納品|2026/12/04|301|売上|2,000|0|0|22,500|" &
                     "2026/12/05|202|返品|0|-1,000|0|21,500|返品|2026/12/10|203|現金入金|0|0|3,000|18,500|現金|" &
                     "店舗: 99999 店舗合計　　得意先: 1002 すずめ工業|前残|3,000|2026/12/07|204|売上|4,000|0|0|7,000|2026/12/08|302|振込入金|0|0|3,000|4,000|振込",
                     FncText(lst(1).mlstPage(0)))
    End Sub

    <Fact>
    Public Sub F6_PrintJobReachesThePrinterWithTheSamePages()
        Dim strDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' Starts one second early so a PDF stamped within the same second still counts as new.
        Dim dtmStart As Date = Now.AddSeconds(-1)
        ' F6 prints at once, so no preview form may open.
        Assert.Empty(FncReports(Sub(frm) frm.gFrmプリント範囲_Out(6)))
        Dim strFile As String = Nothing
        ' Polls for the new file up to 60 × 0.5 s = 30 seconds.
        For intI As Integer = 1 To 60
            If Directory.Exists(strDir) Then strFile = Directory.GetFiles(strDir, "*.pdf").FirstOrDefault(Function(f) File.GetLastWriteTime(f) >= dtmStart)
            If strFile IsNot Nothing Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(strFile)
        ' Gives the file time to be completed before pdftotext reads it.
        Threading.Thread.Sleep(500)
        subAssertLedger(FncPdfText(strFile))
    End Sub

    <Fact>
    Public Sub F7_WritesThePdf_AndWrongExtensionOrReadOnlyShowTheirMessages()
        ' A random name with an upper-case .PDF extension, to show the extension check ignores
        ' case.
        Dim strPdf As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".PDF")
        ' GetTempFileName creates a .tmp file; the .pdf name is a separate file, created and made
        ' read-only on the next lines.
        Dim strRO As String = Path.GetTempFileName.Replace(".tmp", ".pdf")
        File.WriteAllText(strRO, "x")
        File.SetAttributes(strRO, FileAttributes.ReadOnly)
        Dim strMsg As New List(Of String)
        FncReports(Sub(frm)
                       ' Three chooser answers in turn: a new PDF, a .txt file and the read-only
                       ' PDF. Each one gives one message below.
                       For Each strAnswer As String In {strPdf, "/tmp/ld.txt", strRO}
                           gstrAnswerFile = strAnswer
                           frm.gFrmプリント範囲_Out(7)
                           strMsg.Add(gFrmプリント範囲.CntFP.mcntFPstrMsg)
                       Next
                   End Sub)
        ' The name and folder recorded on the last chooser call.
        Assert.Equal("売掛元帳_LD0904.PDF", gstrOfferedName)
        Assert.Equal("/tmp", gstrOfferedPath)
        Assert.Equal({"ＰＤＦデータに書き込みました。", "CSVファイル以外はＣＳＶ書出しできません。", "PDFは上書き禁止のファイル名です。"}, strMsg)
        subAssertLedger(FncPdfText(strPdf))
        ' The refused overwrite leaves the read-only file's content as it was.
        Assert.Equal("x", File.ReadAllText(strRO))
    End Sub

    <Fact>
    Public Sub F5F6F7_NoData_ShowMessage15AndOpenNothing()
        Dim lst As List(Of mFrmRptPrint) = FncReports(Sub(frm)
                                                          ' Customers 5000 to 6000 have no slips, so every
                                                          ' output finds no data.
                                                          gFrmプリント範囲.txt得意先From.Text = "5000"
                                                          gFrmプリント範囲.txt得意先To.Text = "6000"
                                                          ' The chooser answer is set so that F7 could write a
                                                          ' file; the last assert checks it never did.
                                                          gstrAnswerFile = "/tmp/none.PDF"
                                                          For Each intKey As Integer In {5, 6, 7}
                                                              frm.gFrmプリント範囲_Out(intKey)
                                                          Next
                                                      End Sub)
        Assert.Empty(lst)
        ' One no-data message for each of F5, F6 and F7.
        Assert.Equal(Enumerable.Repeat("対象データがありません。", 3), glstMsgBox)
        Assert.False(File.Exists("/tmp/none.PDF"))
    End Sub

    <Fact>
    Public Sub Layout_PageBreakRepeatsHeaders_HeadingPerStoreAndCustomer_BalanceRunsOn()
        ' Adds 60 sales of 100 each for customer 1002 at store 1 on 2026/12/20, enough rows to run
        ' past one page.
        subSQL("INSERT INTO URTZT (KAISYA, TENPO, DENP_DATE, REGNO, DENP, KYAKU, KUBN, DKUBN, URI) " &
               "SELECT 1, 1, 20261220, 2, 1000 + i, 1002, 1, 1, 100 FROM generate_series(1, 60) i")
        Dim lst As List(Of mFrmRptPrint) = FncReports(Sub(frm)
                                                          ' Checking chk1_1 gives per-store headings as well
                                                          ' as the 店舗合計 (99999) ones.
                                                          gFrmプリント範囲.chk1_1.Checked = True
                                                          frm.gFrmプリント範囲_Out(5)
                                                      End Sub)
        Dim lstPage = lst(0).mlstPage
        ' The extra rows spread the report over exactly three pages.
        Assert.Equal(3, lstPage.Count)
        Dim strAll As String = String.Join("|", lstPage.Select(Function(p) FncText(p)))
        For Each strHead As String In {"店舗: 1 本店　　得意先: 1001 かもめ商店", "店舗: 1 本店　　得意先: 1002 すずめ工業",
                                       "店舗: 2 駅前店　　得意先: 1001 かもめ商店", "店舗: 99999 店舗合計　　得意先: 1002 すずめ工業"}
            Assert.Contains("|" & strHead & "|", strAll)
        Next
        ' Page 2 starts with the page header, the column headings and the heading of the customer it continues.
        Dim strPage2 As String = FncText(lstPage(1))
        Assert.StartsWith("売掛元帳|期間: 2026/12/01 ～ 2026/12/31|", strPage2)
        Assert.Contains("2 頁|伝票日付|", strPage2)
        Assert.Contains("|備考|店舗: 1 本店　　得意先: 1002 すずめ工業|2026/12/20|", strPage2)
        ' 3,000 + 4,000 + 60 × 100 at store 1.
        Assert.Contains("|13,000|", strAll)
        ' No item on any page is placed lower than y = 800.
        Assert.True(lstPage.All(Function(p) p.Max(Function(u) u.sngY) <= 800))
    End Sub
End Class

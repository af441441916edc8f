''' <summary>⇧F5 設定.</summary>
Public Class LD0904SettingsTests
    Public Sub New()
        subData_Load()
    End Sub

    <Fact>
    Public Sub ShiftF5_ChoosingPrinterWritesDefinition_NextStartShowsIt_CancelChangesNothing()
        Dim strFile As String = Path.Combine(gstrINI, "LD0904_売掛元帳.xml")
        ' A first run makes sure the definition file exists; its text is kept as the baseline.
        Run(Sub(frm) Return)
        Dim strXml As String = File.ReadAllText(strFile, Sjis)
        Dim lstPrinter As New List(Of String)
        Try
            ' Cancel is tried first, so the unchanged file can be compared before OK writes to it.
            For Each blnOK As Boolean In {False, True}
                Dim blnChoose As Boolean = blnOK
                gsubOtherForm = Sub(frm)
                                    With CType(frm, FrmLD0904_設定)
                                        ' Records the printer choices offered: an empty entry and
                                        ' PDF.
                                        lstPrinter = .cmbプリンター.Items.Cast(Of String).ToList
                                        .cmbプリンター.SelectedItem = "PDF"
                                        If blnChoose Then .btnOK.PerformClick() Else .btnCancel.PerformClick()
                                    End With
                                End Sub
                Run(Sub(frm) frm.gFrmプリント範囲_Out(17))
                Assert.Equal({"", "PDF"}, lstPrinter)
                ' OK fills the empty Xmlプリンター element with PDF. Cancel leaves the file exactly as
                ' it was.
                Assert.Equal(If(blnOK, strXml.Replace("<Xmlプリンター />", "<Xmlプリンター>PDF</Xmlプリンター>"), strXml), File.ReadAllText(strFile, Sjis))
            Next
            gsubOtherForm = Nothing
            Dim strHead As String = ""
            ' On the next start, header index 11 shows the saved printer, and gstrPrinterNm holds
            ' it too.
            Run(Sub(frm) strHead = gFrmプリント範囲.CntHP.mcntHP_NAME(11))
            Assert.Equal("PDF", strHead)
            Assert.Equal("PDF", gstrPrinterNm)
        Finally
            gsubOtherForm = Nothing
            ' Puts the definition file back even if an assert failed.
            File.WriteAllText(strFile, strXml, Sjis)
        End Try
    End Sub
End Class

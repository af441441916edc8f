Imports System.Drawing.Printing
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

''' <summary>
''' 帳票フォーム: the ledger laid out from gdtbMain as A4 pages, in points, and then shown
''' (gintPrintType 1), printed at once on gstrPrinterNm (2) or written as a PDF to the chosen file (3).
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    ''' <summary>One text on a page, in points; right-aligned in (sngX, sngX + sngW) when blnRight.</summary>
    Public Structure udtItem
        Public strText As String
        Public sngX As Single
        Public sngY As Single
        Public sngW As Single
        Public sngSize As Single
        Public blnRight As Boolean
    End Structure

    ''' <summary>
    ''' One list of placed texts per page. subPages_Make rebuilds it on every ShowDialog, and
    ''' preview, printing and PDF all draw from these same lists.
    ''' </summary>
    Public mlstPage As New List(Of List(Of udtItem))

    Private Const FONT_NAME As String = "IPAGothic"
    ''' <summary>
    ''' A4 in points. Body lines start at TOP_ROW and step down by LINE_H. A line fits while its y
    ''' plus LINE_H stays within BOTTOM_ROW, so lines sit at 104, 117, … 780, 53 to a page, headings
    ''' included.
    ''' </summary>
    Private Const PAGE_W As Single = 595, PAGE_H As Single = 842, LINE_H As Single = 13, TOP_ROW As Single = 104, BOTTOM_ROW As Single = 800
    '列: 伝票日付, 伝票番号, 取引区分, 明細部, 売上, 返品, 入金, 残高, 備考 (左端, 幅, 右寄せ)
    Private Shared ReadOnly msngCol(,) As Single = {{28, 44, 0}, {80, 36, 1}, {122, 48, 0}, {172, 96, 0}, {270, 48, 1}, {320, 48, 1}, {370, 48, 1}, {420, 58, 1}, {486, 80, 0}}

    Private WithEvents mdoc As New PrintDocument
    Private mppc As New PrintPreviewControl With {.Dock = DockStyle.Fill, .Zoom = 1.0}
    Private mintPrintPage As Integer
    ''' <summary>
    ''' The page being filled. subText adds to it, so subPage_New must have run before any text is
    ''' placed.
    ''' </summary>
    Private mlstCurrent As List(Of udtItem)
    ''' <summary>
    ''' Y of the next body line. subColumns moves it down, and subPage_New sets it back to TOP_ROW.
    ''' </summary>
    Private msngY As Single

    ''' <summary>Lays out the pages, then shows them (1), prints them (2) or writes the PDF (3).</summary>
    Public Shadows Function ShowDialog() As DialogResult
        ' gdtbMain has to be filled first. A gintPrintType other than 1 to 3 lays out the pages,
        ' outputs nothing and still returns OK.
        subPages_Make()
        Select Case gintPrintType
            Case 1
                Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
                For Each strKey As String In {"前頁", "次頁", "閉じる"}
                    Dim btn As New Button With {.Text = strKey, .Tag = strKey}
                    AddHandler btn.Click, AddressOf subButton_Click
                    pnl.Controls.Add(btn)
                Next
                Me.Text = gHeaderTitle
                Me.ClientSize = New Size(900, 1000)
                Me.StartPosition = FormStartPosition.CenterScreen
                Me.Controls.Add(mppc)
                ' Docking is laid out from the last-added control, so the panel, added after the
                ' preview, takes its 34-pixel top strip first and the preview fills the rest.
                Me.Controls.Add(pnl)
                mppc.Document = mdoc
                Return MyBase.ShowDialog()
            Case 2
                If gstrPrinterNm <> "" Then mdoc.PrinterSettings.PrinterName = gstrPrinterNm
                ' StandardPrintController prints without the progress dialog that PrintDocument
                ' shows by default.
                mdoc.PrintController = New StandardPrintController
                mdoc.Print()
            Case 3
                ' The PDF path is gobjCommDB's write-file name, which must be set before this mode
                ' runs.
                subPdf_Write(gobjCommDB.mstrCSV_Write_File_Name)
        End Select
        Return DialogResult.OK
    End Function

    Private Sub subButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Select Case CStr(CType(sender, Button).Tag)
            Case "前頁" : mppc.StartPage = Math.Max(0, mppc.StartPage - 1)
            ' StartPage is held between 0 and the last page index. With 3 pages, 次頁 on index 2
            ' stays at 2.
            Case "次頁" : mppc.StartPage = Math.Min(mlstPage.Count - 1, mppc.StartPage + 1)
            Case Else : Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' A page header on each page; a heading at each change of store or customer (and at the top of
    ''' a page); a line a row, with the running balance reset at 前残 and moved by each slip total.
    ''' </summary>
    Private Sub subPages_Make()
        Dim strHead As String = ""
        Dim decZan As Decimal = 0
        ' -1 matches no store, so the first row always fetches a name. Later rows look the name up
        ' only when TENPO changes.
        Dim intBakTenpo As Integer = -1
        Dim strTenpoNm As String = ""
        mlstPage.Clear()
        mlstCurrent = Nothing
        For Each pROW As DataRow In gdtbMain.Rows
            Dim intTenpo As Integer = CInt(pROW.Item("TENPO"))
            If intTenpo <> intBakTenpo Then
                ' Rows with TENPO 99999 are titled 店舗合計 without a master lookup.
                strTenpoNm = If(intTenpo = 99999, "店舗合計", gFnc店舗名称取得(intTenpo))
                intBakTenpo = intTenpo
            End If
            Dim strGroup As String = "店舗: " & intTenpo & " " & strTenpoNm & "　　得意先: " & pROW.Item("KYAKUCD").ToString & " " & pROW.Item("KYAKUNM").ToString
            ' A page opens before the first row, and whenever this line, plus a heading line on a
            ' group change, would pass BOTTOM_ROW. At y 780 a plain line still fits (793), but a
            ' new group there needs 806 and moves to the next page.
            If mlstCurrent Is Nothing OrElse msngY + LINE_H * If(strGroup <> strHead, 2, 1) > BOTTOM_ROW Then subPage_New()
            ' msngY equals TOP_ROW only right after subPage_New, so the current group's heading is
            ' repeated at the top of each continued page.
            If strGroup <> strHead OrElse msngY = TOP_ROW Then
                subText(strGroup, 28, msngY, 0, 9, False)
                msngY += LINE_H
                strHead = strGroup
            End If
            Dim strCol(8) As String
            ' TYPE 0 sets and prints the balance. TYPE 1 is a detail line that leaves it alone.
            ' TYPE 2 adds URIAGE + HENPIN − NYUKIN, so HENPIN comes in signed: 15000 plus a 5500
            ' slip gives 20500, and a -1000 return then gives 19500. Any other TYPE prints a blank
            ' line. The balance is reset only at TYPE 0, so a group without one carries on from
            ' the group before.
            Select Case CInt(pROW.Item("TYPE"))
                Case 0
                    decZan = CDec(pROW.Item("ZAN"))
                    strCol(2) = "前残"
                    strCol(7) = Format(decZan, "#,##0")
                Case 1
                    strCol(3) = pROW.Item("JANNM").ToString
                    strCol(4) = Format(pROW.Item("URIAGE"), "#,##0")
                    strCol(5) = Format(pROW.Item("HENPIN"), "#,##0")
                Case 2
                    decZan += CDec(pROW.Item("URIAGE")) + CDec(pROW.Item("HENPIN")) - CDec(pROW.Item("NYUKIN"))
                    ' SDATE is a yyyyMMdd integer: 20261203 prints as 2026/12/03.
                    strCol(0) = Format(CInt(pROW.Item("SDATE")), "0000/00/00")
                    strCol(1) = pROW.Item("DENP").ToString
                    strCol(2) = pROW.Item("KUBNNM").ToString
                    strCol(4) = Format(pROW.Item("URIAGE"), "#,##0")
                    strCol(5) = Format(pROW.Item("HENPIN"), "#,##0")
                    strCol(6) = Format(pROW.Item("NYUKIN"), "#,##0")
                    strCol(7) = Format(decZan, "#,##0")
                    strCol(8) = pROW.Item("MEMO").ToString
            End Select
            subColumns(strCol)
        Next
    End Sub

    Private Sub subPage_New()
        mlstCurrent = New List(Of udtItem)
        mlstPage.Add(mlstCurrent)
        subText(gHeaderTitle, 28, 28, 0, 16, False)
        subText("期間: " & Format(gintDate_S, "0000/00/00") & " ～ " & Format(gintDate_E, "0000/00/00"), 28, 56, 0, 9, False)
        ' mlstPage.Count already includes this page, so the number is 1-based. The text is
        ' right-aligned to end at x 566.
        subText("作成日: " & Format(Now, "yyyy/MM/dd") & "　　" & mlstPage.Count & " 頁", 400, 56, 166, 9, True)
        With gudt帳票ヘッダー項目Data(1)
            ' Headings 1 to 9 of entry (1) fill the nine columns at y 80. Passing a y leaves msngY
            ' where it is.
            subColumns({ .mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5,
                         .mstrHeaderNm6, .mstrHeaderNm7, .mstrHeaderNm8, .mstrHeaderNm9}, 80)
        End With
        msngY = TOP_ROW
    End Sub

    Private Sub subColumns(ByVal strCol() As String, Optional ByVal sngY As Single = -1)
        For intI As Integer = 0 To 8
            ' Empty or Nothing entries are skipped, which lets each TYPE fill only its own
            ' columns. Text is trimmed and set at 8 points.
            If strCol(intI) <> "" Then subText(strCol(intI).Trim, msngCol(intI, 0), If(sngY < 0, msngY, sngY), msngCol(intI, 1), 8, msngCol(intI, 2) = 1)
        Next
        If sngY < 0 Then msngY += LINE_H
    End Sub

    Private Sub subText(ByVal strText As String, ByVal sngX As Single, ByVal sngY As Single, ByVal sngW As Single, ByVal sngSize As Single, ByVal blnRight As Boolean)
        mlstCurrent.Add(New udtItem With {.strText = strText, .sngX = sngX, .sngY = sngY, .sngW = sngW, .sngSize = sngSize, .blnRight = blnRight})
    End Sub

    ''' <summary>Draws one page in points on a preview or printer page.</summary>
    Private Sub mdoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mdoc.PrintPage
        e.Graphics.PageUnit = GraphicsUnit.Point
        For Each udt As udtItem In mlstPage(mintPrintPage)
            Using fnt As New Font(FONT_NAME, udt.sngSize, GraphicsUnit.Point)
                Dim sngX As Single = udt.sngX
                ' The measured width is taken off the column's right edge. It is measured with the
                ' same GenericTypographic format that DrawString uses, so the two agree.
                If udt.blnRight Then sngX += udt.sngW - e.Graphics.MeasureString(udt.strText, fnt, PointF.Empty, StringFormat.GenericTypographic).Width
                e.Graphics.DrawString(udt.strText, fnt, Brushes.Black, sngX, udt.sngY, StringFormat.GenericTypographic)
            End Using
        Next
        mintPrintPage += 1
        ' The counter is reset in BeginPrint, so each run, the preview's included, starts from
        ' page 0 and stops after the last list.
        e.HasMorePages = mintPrintPage < mlstPage.Count
    End Sub

    Private Sub mdoc_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mdoc.BeginPrint
        mintPrintPage = 0
    End Sub

    ''' <summary>Writes the same pages as a PDF, in points.</summary>
    Private Sub subPdf_Write(ByVal strFile As String)
        ' The resolver is global to PDFsharp. It is set only when none is set yet, so later
        ' reports reuse it.
        If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New clsFontResolver
        Using pdf As New PdfSharp.Pdf.PdfDocument
            For Each lstPage As List(Of udtItem) In mlstPage
                Dim pg As PdfSharp.Pdf.PdfPage = pdf.AddPage()
                pg.Width = XUnit.FromPoint(PAGE_W)
                pg.Height = XUnit.FromPoint(PAGE_H)
                Using g As XGraphics = XGraphics.FromPdfPage(pg)
                    For Each udt As udtItem In lstPage
                        Dim fnt As New XFont(FONT_NAME, udt.sngSize)
                        If udt.blnRight Then
                            g.DrawString(udt.strText, fnt, XBrushes.Black, New XRect(udt.sngX, udt.sngY, udt.sngW, LINE_H), XStringFormats.TopRight)
                        Else
                            ' Left texts are laid from sngX across the page width, so their sngW
                            ' plays no part in the PDF.
                            g.DrawString(udt.strText, fnt, XBrushes.Black, New XRect(udt.sngX, udt.sngY, PAGE_W, LINE_H), XStringFormats.TopLeft)
                        End If
                    Next
                End Using
            Next
            ' Save writes the file at strFile and replaces one that already exists.
            pdf.Save(strFile)
        End Using
    End Sub

    ''' <summary>The report's one font for PDFsharp: IPA Gothic from Debian's fonts-ipafont-gothic.</summary>
    Private Class clsFontResolver
        Implements IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            ' Every family, bold or italic request resolves to this one face, so all PDF text is
            ' regular IPAGothic.
            Return New FontResolverInfo(FONT_NAME)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            ' The font file is read from this fixed path each time PDFsharp asks for the face, so
            ' it has to be present there.
            Return IO.File.ReadAllBytes("/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf")
        End Function
    End Class
End Class

Imports System.Drawing.Printing

''' <summary>
''' 設定 (⇧F5): the printer that F6 prints on, kept as Xmlプリンター in the screen-definition file.
''' OK writes the choice there and into gstrPrinterNm; Cancel and Esc change nothing.
''' </summary>
Public Class FrmLD0904_設定
    Inherits Form

    Public cmbプリンター As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 20), .Width = 260}
    Public WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(200, 60)}
    ''' <summary>
    ''' A button with a DialogResult closes the modal dialog by itself, so Cancel needs no handler
    ''' and writes nothing.
    ''' </summary>
    Public btnCancel As New Button With {.Text = "取消", .Location = New Point(285, 60), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(380, 100)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange({New Label With {.Text = "プリンター", .Location = New Point(16, 24), .AutoSize = True}, cmbプリンター, btnOK, btnCancel})
        ' The empty first entry stands for no printer. It is also selected when gstrPrinterNm
        ' matches no installed printer, because IndexOf gives -1 and Math.Max raises that to 0.
        cmbプリンター.Items.Add("")
        For Each strPrinter As String In PrinterSettings.InstalledPrinters
            cmbプリンター.Items.Add(strPrinter)
        Next
        cmbプリンター.SelectedIndex = Math.Max(0, cmbプリンター.Items.IndexOf(gstrPrinterNm))
    End Sub

    ''' <summary>
    ''' This reads the whole definition file, changes only Xmlプリンター and writes everything back, so
    ''' the other settings survive. The file name comes from gFrmプリント範囲, which must hold an
    ''' instance.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Shift_JIS is used for both the read and the write, so the file keeps one encoding.
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmLD0904.XmlData))
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim udtXml As mFrmLD0904.XmlData
        Using sr As New IO.StreamReader(strFile, sjis)
            udtXml = CType(serializer.Deserialize(sr), mFrmLD0904.XmlData)
        End Using
        udtXml.Xmlプリンター = CStr(cmbプリンター.SelectedItem)
        ' The file is rewritten only after the read succeeds. If reading throws, neither the file
        ' nor gstrPrinterNm changes.
        Using sw As New IO.StreamWriter(strFile, False, sjis)
            serializer.Serialize(sw, udtXml)
        End Using
        gstrPrinterNm = udtXml.Xmlプリンター
        ' Setting DialogResult closes the modal form, so gstrPrinterNm already holds the new
        ' printer when ShowDialog returns OK.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class

Imports System.Data.OracleClient
Imports System.IO

''' <summary>
''' 共通クラス: the common settings file (INI\初期設定.xml), the connection, the system date,
''' messages, and the file chooser and writer used for CSV and PDF output.
''' </summary>
Public Class clsCommDB
    ''' <summary>The common settings, one String a field, read and written with XmlSerializer.</summary>
    Public Structure udtXml初期設定
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public XmlTotalPage As String
    End Structure

    Public mstrPATH As String
    Public Xml初期設定 As udtXml初期設定
    Public mcnnMate As OracleConnection
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String

    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(udtXml初期設定))

    Private ReadOnly Property mstr初期設定_File As String
        Get
            Return Path.Combine(mstrPATH, "INI", "初期設定.xml")
        End Get
    End Property

    ''' <summary>Reads the common settings file; False when it is missing or cannot be read.</summary>
    Public Function pfc共通開始(ByVal objPara As Object) As Boolean
        Try
            Using sr As New StreamReader(mstr初期設定_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), udtXml初期設定)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Writes the common settings back.</summary>
    Public Sub psb共通終了()
        Using sw As New StreamWriter(mstr初期設定_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The database's date (yyyyMMdd) and time (HHmmss).</summary>
    Public Function pfcGetSysdate() As Boolean
        Dim dtb As New DataTable
        Call New OracleDataAdapter(New OracleCommand("SELECT TO_CHAR(CURRENT_TIMESTAMP, 'YYYYMMDD') AS SYSD, TO_CHAR(CURRENT_TIMESTAMP, 'HH24MISS') AS SYST FROM DUAL", mcnnMate)).Fill(dtb)
        mintSYSDATE = CInt(dtb.Rows(0).Item(0))
        mintSYSDATE_Time = CInt(dtb.Rows(0).Item(1))
        Return True
    End Function

    ''' <summary>Sets mstrMsg_1 to message (n1, n2); False when there is no such message.</summary>
    Public Function FncGET_MSG(ByVal intNo1 As Integer, ByVal intNo2 As Integer) As Boolean
        mstrMsg_1 = Convert.ToString(gFncScalar(mcnnMate, "SELECT MSG_TEXT FROM MSG WHERE MSG_NO1 = :p0 AND MSG_NO2 = :p1", intNo1, intNo2))
        Return mstrMsg_1 <> ""
    End Function

    ''' <summary>
    ''' The save-file chooser. Status 0: a file to write; 1: the extension is not
    ''' mstrCSV_Write_Filter_Chk; 2: the file exists read-only; 9: nothing chosen.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Dim strFile As String = FncCSV_Write_Dialog()
        If strFile = "" Then
            mintCSV_Write_Status = 9
            Exit Sub
        End If
        mstrCSV_Write_File_Name = strFile
        mstrCSV_Write_Path = Path.GetDirectoryName(strFile)
        If String.Compare(Path.GetExtension(strFile), mstrCSV_Write_Filter_Chk, True) <> 0 Then
            mintCSV_Write_Status = 1
        ElseIf File.Exists(strFile) AndAlso (File.GetAttributes(strFile) And FileAttributes.ReadOnly) <> 0 Then
            mintCSV_Write_Status = 2
        Else
            mintCSV_Write_Status = 0
        End If
    End Sub

    ''' <summary>Shows the chooser; the chosen file, or empty when cancelled.</summary>
    Protected Overridable Function FncCSV_Write_Dialog() As String
        Using dlg As New SaveFileDialog
            dlg.Title = mstrCSV_Write_Title
            dlg.InitialDirectory = mstrCSV_Write_Path
            dlg.FileName = mstrCSV_Write_Name
            dlg.Filter = mstrCSV_Write_Filter
            dlg.OverwritePrompt = False
            If dlg.ShowDialog() <> DialogResult.OK Then Return ""
            Return dlg.FileName
        End Using
    End Function

    ''' <summary>Writes strText as one Shift_JIS line to the chosen file, starting it anew when blnAppend is False.</summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Try
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                sw.Write(strText.TrimEnd(ControlChars.Cr, ControlChars.Lf) & vbCrLf)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

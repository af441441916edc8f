Imports System.Data.OracleClient
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs the program as its Main does, on the test data, answering its choosers and message boxes.</summary>
Friend Module LD0904Run
    ''' <summary>The chooser's answer; empty cancels.</summary>
    Public gstrAnswerFile As String = ""
    ''' <summary>The folder and name the chooser last offered.</summary>
    Public gstrOfferedPath, gstrOfferedName As String
    ''' <summary>The texts of the message boxes the program showed.</summary>
    Public glstMsgBox As New List(Of String)
    ''' <summary>Other forms the program opens are handed to this (when set) and closed.</summary>
    Public gsubOtherForm As Action(Of Form)

    Friend Class clsCommDBTest
        Inherits clsCommDB
        Protected Overrides Function FncCSV_Write_Dialog() As String
            gstrOfferedPath = mstrCSV_Write_Path
            gstrOfferedName = mstrCSV_Write_Name
            Return gstrAnswerFile
        End Function
    End Class

    Friend Class Frmプリント範囲Test
        Inherits Frmプリント範囲
        Public mstrAnswer As String = ""
        Protected Overrides Function FncInput担当者() As String
            Return mstrAnswer
        End Function
    End Class

    Public ReadOnly Property gstrINI As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INI")
        End Get
    End Property

    Public Sub subSQL(ByVal strSQL As String)
        Dim cnn As New OracleConnection("Host=127.0.0.1;Port=54329;Database=ld0904;Username=ld0904")
        cnn.Open()
        Call New OracleCommand(strSQL, cnn).ExecuteNonQuery()
        cnn.Close()
    End Sub

    Public Sub subData_Load()
        subSQL(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LD0904_data.sql")))
    End Sub

    Private mstrSettings As String

    ''' <summary>
    ''' Starts the program as Main does and runs subAct in its dialog once shown; then F1 ends it.
    ''' The settings file is put back as it was first, unless blnKeepSettings.
    ''' </summary>
    Public Sub Run(ByVal subAct As Action(Of mFrmLD0904), Optional ByVal blnKeepSettings As Boolean = False)
        Dim strIni As String = Path.Combine(gstrINI, "初期設定.xml")
        If mstrSettings Is Nothing Then mstrSettings = File.ReadAllText(strIni, Sjis)
        If Not blnKeepSettings Then File.WriteAllText(strIni, mstrSettings, Sjis)
        Dim exErr As Exception = Nothing
        Dim thr As New Threading.Thread(Sub()
                                            Try
                                                subRun(subAct)
                                            Catch ex As Exception
                                                exErr = ex
                                            End Try
                                        End Sub)
        thr.SetApartmentState(Threading.ApartmentState.STA)
        thr.Start()
        thr.Join()
        If exErr IsNot Nothing Then Throw New Exception(exErr.Message, exErr)
    End Sub

    Private Sub subRun(ByVal subAct As Action(Of mFrmLD0904))
        gobjCommDB = New clsCommDBTest : gobjTenpo = New cls店舗 : gobjBumon = New cls部門
        gobjSyohn = New cls商品 : gobjSname = New clsその他名 : gobjKmf = New cls顧客 : gobjSystm = New clsシステム
        gFrmMs_Get = New FrmMs_Get : gFrm買掛売掛明細 = New Frm買掛売掛明細 : gFrmプリント範囲 = New Frmプリント範囲Test
        mcnnMate = New OracleConnection : gdtbMain = New DataTable
        ReDim gudt項目Data(15) : ReDim gudtチェックボックス項目Data(2) : ReDim gudtラジオボックス項目Data(3)
        glstMsgBox.Clear()

        Dim frm As New mFrmLD0904
        Dim exErr As Exception = Nothing
        AddHandler gFrmプリント範囲.Shown,
            Sub()
                Try
                    subAct(frm)
                Catch ex As Exception
                    exErr = ex
                End Try
                If gFrmプリント範囲 IsNot Nothing Then frm.gFrmプリント範囲_Out(1)
            End Sub
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub() subAnswer(frm)
        tmr.Start()
        Application.Run(frm)
        tmr.Dispose()
        If exErr IsNot Nothing Then Throw New Exception(exErr.Message, exErr)
    End Sub

    ''' <summary>Closes message boxes, keeping their texts, and hands other new forms to gsubOtherForm.</summary>
    Private Sub subAnswer(ByVal frmMain As Form)
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If frm Is frmMain OrElse frm Is gFrmプリント範囲 OrElse Not frm.Visible Then Continue For
            If frm.GetType.Name = "MessageBoxForm" Then
                glstMsgBox.Add(CStr(frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                frm.Controls.OfType(Of Button).First.PerformClick()
            ElseIf TypeOf frm IsNot Frm買掛売掛明細 Then
                If gsubOtherForm IsNot Nothing Then gsubOtherForm(frm)
                frm.Close()
            End If
        Next
    End Sub

    Public ReadOnly Sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>Runs F8 with the chooser answering a new file in a new folder; the lines written.</summary>
    Public Function FncF8(ByVal frm As mFrmLD0904) As String()
        gstrAnswerFile = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName, "ld.csv")
        frm.gFrmプリント範囲_Out(8)
        Return File.ReadAllLines(gstrAnswerFile, Sjis)
    End Function

    ''' <summary>The dialog's radio box with this caption.</summary>
    Public Function FncBox(ByVal strText As String) As RadioButton
        Return gFrmプリント範囲.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of RadioButton)).First(Function(b) b.Text = strText)
    End Function
End Module

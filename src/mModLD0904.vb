Imports System.Data.OracleClient

''' <summary>
''' Globals shared by mFrmLD0904 and its dialogs: settings copies, run state, screen definitions and
''' the shared objects, all on one connection.
''' </summary>
Public Module mModLD0904
    Public Const gstrPGMID As String = "LD0904"

    '初期設定（共通設定ファイルの写し）
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer

    ''' <summary>Header line 2: the 名称 setting.</summary>
    Public ReadOnly Property gstrName As String
        Get
            Return gstrIni名称
        End Get
    End Property

    '実行条件
    Public gintDate_S As Integer
    Public gintDate_SS As Integer
    Public gintDate_E As Integer
    Public gintTenpo_S As Integer
    Public gintTenpo_E As Integer
    Public glngKmf_S As Long
    Public glngKmf_E As Long
    Public gblnTenpo_Item As Boolean
    Public gblnTenpo_All As Boolean
    Public gblnItem As Boolean
    Public gblnZanariOnly As Boolean
    Public gintSortType As Integer
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    ''' <summary>
    ''' Output chosen for mFrmRptPrint.ShowDialog: 1 preview, 2 direct print, 3 PDF file.
    ''' </summary>
    Public gintPrintType As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gdtmS_Date As Date
    Public gdtmE_Date As Date
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintSyohnTenpoLock As Integer
    Public gintParTenpoFlag As Integer
    ''' <summary>
    ''' Window title of the preview and the 16-point headline of every report page.
    ''' </summary>
    Public gHeaderTitle As String
    ''' <summary>
    ''' Empty keeps the system's default printer for direct printing.
    ''' </summary>
    Public gstrPrinterNm As String = ""
    Public gstrAPL_PATH As String
    Public gstrVER As String

    ''' <summary>
    ''' Created here with no connection string. It must be given one and opened before gFncScalar
    ''' runs, since ExecuteScalar does not open a connection itself.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Rows for mFrmRptPrint. It reads TENPO, KYAKUCD, KYAKUNM and TYPE on every row, and the
    ''' amount, date and text columns by TYPE. Rows of one store and customer must be next to each
    ''' other, since a heading is printed at each change.
    ''' </summary>
    Public gdtbMain As New DataTable

    Public Enum SortType
        コード = 0
        名称 = 1
        カナ = 2
    End Enum

    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black

    '画面定義（一行の各項目）
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    'チェックボックス・ラジオボックスのグループ
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
    End Structure

    ''' <summary>
    ''' Thirty heading names. The report uses names 1 to 9 of entry (1) as its column headings.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Public mstrCommand As String
    End Structure

    Public Structure udtKyaku_Item
        Public lngKyaku As Long
        Public intSime_DateS As Integer
        Public intSime_DateE As Integer
    End Structure

    ''' <summary>
    ''' VB takes the upper bound, so these arrays hold 16, 3, 4, 5 and 6 entries.
    ''' </summary>
    Public gudt項目Data(15) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
    ''' <summary>
    ''' Declared without a size, so it is Nothing until it is dimensioned.
    ''' </summary>
    Public gKyaku_Item() As udtKyaku_Item
    Public gKyaku_Max As Integer

    '共通オブジェクト（FormClosed で解放）
    Public gobjCommDB As New clsCommDB
    Public gobjTenpo As New cls店舗
    Public gobjBumon As New cls部門
    Public gobjSyohn As New cls商品
    Public gobjSname As New clsその他名
    Public gobjKmf As New cls顧客
    Public gobjSystm As New clsシステム
    Public gobj日付管理 As New cls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm買掛売掛明細 As New Frm買掛売掛明細
    Public gFrmプリント範囲 As New Frmプリント範囲

    ''' <summary>
    ''' These three wrappers return an empty string for an unknown code, since the lookups go
    ''' through gFncScalar and Convert.ToString.
    ''' </summary>
    Public Function gFnc店舗名称取得(ByVal intTenpo As Integer) As String
        Return gobjTenpo.Fnc店舗名称取得(intTenpo)
    End Function

    Public Function gFnc顧客名称取得(ByVal lngKyaku As Long) As String
        Return gobjKmf.Fnc顧客_Get(lngKyaku, "KYAKU_NAME")
    End Function

    Public Function gFnc顧客カナ氏名取得(ByVal lngKyaku As Long) As String
        Return gobjKmf.Fnc顧客_Get(lngKyaku, "KYAKU_KANA")
    End Function

    ''' <summary>
    ''' The first column of the first row, or Nothing when there is none. Values go in as :p0, :p1, ….
    ''' </summary>
    Friend Function gFncScalar(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray objPara() As Object) As Object
        ' The SQL must name its placeholders :p0, :p1, … in the order the values are given.
        ' gFncScalar(cnn, "… KAISYA = :p0 AND TENPO = :p1", 1, 2) binds 1 to :p0 and 2 to :p1.
        Dim cmd As New OracleCommand(strSQL, cnn)
        For intI As Integer = 0 To objPara.Length - 1
            cmd.Parameters.AddWithValue(":p" & intI, objPara(intI))
        Next
        Dim objRtn As Object = cmd.ExecuteScalar()
        ' ExecuteScalar gives Nothing for no row and DBNull for a NULL value. Turning DBNull into
        ' Nothing lets callers test a single case.
        If IsDBNull(objRtn) Then Return Nothing
        Return objRtn
    End Function
End Module

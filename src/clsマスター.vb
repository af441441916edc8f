Imports System.Data.OracleClient

''' <summary>店舗マスター</summary>
Public Class cls店舗
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    ''' <summary>
    ''' Company key read only by Fnc店舗をDataTableへ; the name lookup uses the module's gintIni会社
    ''' instead.
    ''' </summary>
    Public mintKAISYA As Integer

    ''' <summary>The store's name for the program's company, or empty when the code is unknown.</summary>
    Public Function Fnc店舗名称取得(ByVal intTenpo As Integer) As String
        ' gFncScalar gives Nothing both for no row and for a NULL name, and Convert.ToString turns
        ' Nothing into an empty string, which is how an unknown code ends up as "".
        Return Convert.ToString(gFncScalar(mcnnMate, "SELECT TENPO_NAME FROM TENPO WHERE KAISYA = :p0 AND TENPO = :p1", gintIni会社, intTenpo))
    End Function

    ''' <summary>Adds a row with TENPO set for each store of mintKAISYA in the range that the table does not hold yet.</summary>
    Public Sub Fnc店舗をDataTableへ(ByVal dtb As DataTable, ByVal intFrom As Integer, ByVal intTo As Integer)
        Dim dtbTenpo As New DataTable
        ' BETWEEN includes both ends, so intFrom = intTo asks for one store, and ORDER BY makes
        ' new rows arrive in ascending code order after what dtb already holds.
        Dim cmd As New OracleCommand("SELECT TENPO FROM TENPO WHERE KAISYA = :p0 AND TENPO BETWEEN :p1 AND :p2 ORDER BY TENPO", mcnnMate)
        cmd.Parameters.AddWithValue(":p0", mintKAISYA)
        cmd.Parameters.AddWithValue(":p1", intFrom)
        cmd.Parameters.AddWithValue(":p2", intTo)
        Call New OracleDataAdapter(cmd).Fill(dtbTenpo)
        For Each pROW As DataRow In dtbTenpo.Rows
            ' dtb needs a numeric TENPO column for this filter. Rows added earlier in this loop
            ' are searched too, so a code returned twice is added once. Example: dtb holding 1 and
            ' 3, with stores 1, 2 and 3 in the range, gains one row, TENPO 2.
            If dtb.Select("TENPO = " & CInt(pROW.Item("TENPO"))).Length = 0 Then
                Dim pNew As DataRow = dtb.NewRow
                pNew.Item("TENPO") = pROW.Item("TENPO")
                dtb.Rows.Add(pNew)
            End If
        Next
    End Sub
End Class

''' <summary>顧客マスター</summary>
Public Class cls顧客
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

    ''' <summary>One column (KYAKU_NAME or KYAKU_KANA) of the customer, or empty when the code is unknown.</summary>
    Public Function Fnc顧客_Get(ByVal lngKyaku As Long, ByVal strColumn As String) As String
        ' strColumn goes into the SQL text itself, not as a bound value, so it has to be a column
        ' of KMF. The module's wrappers pass only KYAKU_NAME or KYAKU_KANA.
        Return Convert.ToString(gFncScalar(mcnnMate, "SELECT " & strColumn & " FROM KMF WHERE KAISYA = :p0 AND KYAKU = :p1", gintIni会社, lngKyaku))
    End Function
End Class

''' <summary>部門マスター</summary>
Public Class cls部門
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mintKaisya As Integer
    Public mintCd As Integer
    Public mstrBumon_Name As String

    ''' <summary>
    ''' Set mintKaisya and mintCd first. A department whose name is blank counts as not found, the
    ''' same as a missing row.
    ''' </summary>
    Public Function fncBumon_Check() As Boolean
        mstrBumon_Name = Convert.ToString(gFncScalar(mcnnMate, "SELECT BUMON_NAME FROM BUMON WHERE KAISYA = :p0 AND BUMON = :p1", mintKaisya, mintCd))
        Return mstrBumon_Name <> ""
    End Function
End Class

''' <summary>商品マスター（店舗別）</summary>
Public Class cls商品
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mintKaisya As Integer
    Public mintTenpo As Integer
    Public mlngCd As Long
    ''' <summary>Nonzero: every product is read under this store instead of mintTenpo.</summary>
    Public mintSyohnTenpoLock As Integer
    Public mstrSyohn_Name As String

    Public Function fncSyohn_Check() As Boolean
        ' A nonzero lock wins: with lock 5 and mintTenpo 2 the product is read under store 5, and
        ' with lock 0 under store 2.
        Dim intTenpo As Integer = If(mintSyohnTenpoLock <> 0, mintSyohnTenpoLock, mintTenpo)
        mstrSyohn_Name = Convert.ToString(gFncScalar(mcnnMate, "SELECT SYOHN_NAME FROM SYOHN WHERE KAISYA = :p0 AND TENPO = :p1 AND JAN = :p2", mintKaisya, intTenpo, mlngCd))
        Return mstrSyohn_Name <> ""
    End Function
End Class

''' <summary>その他名マスター（会社・メイン・サブ）</summary>
Public Class clsその他名
    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
    End Structure

    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    ''' <summary>
    ''' A one-entry array. fncその他名_get reads its key from element 0 and writes VALUE1 back there, so
    ''' callers fill mintKAISYA, mintMAIN and mlngSUB of (0) first. The key fields below are a
    ''' separate set, read only by fncSname_Check.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME
    Public mintKaisya As Integer
    Public mintMain As Integer
    Public mlngSub As Long
    Public mstrSname_Name As String

    ''' <summary>Sets mdecVALUE1 of mudtSNAME(0); False when the entry is missing.</summary>
    Public Function fncその他名_get() As Boolean
        With mudtSNAME(0)
            Dim objValue As Object = gFncScalar(mcnnMate, "SELECT VALUE1 FROM SNAME WHERE KAISYA = :p0 AND MAIN = :p1 AND SUB = :p2", .mintKAISYA, .mintMAIN, .mlngSUB)
            ' No row and a NULL VALUE1 both return here, and mdecVALUE1 keeps whatever it held
            ' before.
            If objValue Is Nothing Then Return False
            .mdecVALUE1 = CDec(objValue)
        End With
        Return True
    End Function

    Public Function fncSname_Check() As Boolean
        mstrSname_Name = Convert.ToString(gFncScalar(mcnnMate, "SELECT SNAME_NAME FROM SNAME WHERE KAISYA = :p0 AND MAIN = :p1 AND SUB = :p2", mintKaisya, mintMain, mlngSub))
        Return mstrSname_Name <> ""
    End Function
End Class

''' <summary>システムマスター（期首・締日）</summary>
Public Class clsシステム
    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ' Replaces the whole entry, the company key included, so mintKAISYA must be set again
        ' before fncシステム_get.
        mudtSYSTM(0) = New udtSYSTM
    End Sub

    Public Function fncシステム_get() As Boolean
        Dim dtb As New DataTable
        Dim cmd As New OracleCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :p0", mcnnMate)
        cmd.Parameters.AddWithValue(":p0", mudtSYSTM(0).mintKAISYA)
        Call New OracleDataAdapter(cmd).Fill(dtb)
        ' With no SYSTM row for the company, HAJIME and SIME keep their earlier values. Only the
        ' first row is read.
        If dtb.Rows.Count = 0 Then Return False
        mudtSYSTM(0).mintHAJIME = CInt(dtb.Rows(0).Item("HAJIME"))
        mudtSYSTM(0).mintSIME = CInt(dtb.Rows(0).Item("SIME"))
        Return True
    End Function
End Class

''' <summary>日付管理：締日から月度の初日と締めの日を求める</summary>
Public Class cls日付管理
    Public mint期首 As Integer
    Public mint締日 As Integer
    ''' <summary>
    ''' Months are yyyyMM integers, e.g. 202612. \ 100 gives the year and Mod 100 the month.
    ''' </summary>
    Public mintStart年月度 As Integer
    Public mintEnd年月度 As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer

    ''' <summary>mintStart月日付: the day after the previous month's closing day; mintEnd月日付: the end month's closing day (yyyyMMdd).</summary>
    Public Sub Fnc年月範囲取得()
        ' Steps back to the 1st of the month before the start month, takes that month's closing
        ' day and adds one. With 締日 20 and start 202612: 2026/11/20 + 1 gives 20261121. With 締日
        ' 99: 2026/11/30 + 1 gives 20261201.
        Dim dtmStart As Date = Fnc締め日(DateSerial(mintStart年月度 \ 100, mintStart年月度 Mod 100, 1).AddMonths(-1)).AddDays(1)
        mintStart月日付 = CInt(dtmStart.ToString("yyyyMMdd"))
        ' The end month's own closing day: 202612 gives 20261220 with 締日 20 and 20261231 with 締日
        ' 99.
        mintEnd月日付 = CInt(Fnc締め日(DateSerial(mintEnd年月度 \ 100, mintEnd年月度 Mod 100, 1)).ToString("yyyyMMdd"))
    End Sub

    ''' <summary>The closing day in the month of dtmMonth; 99 or a day past the month's end means month end.</summary>
    Private Function Fnc締め日(ByVal dtmMonth As Date) As Date
        Dim intLast As Integer = Date.DaysInMonth(dtmMonth.Year, dtmMonth.Month)
        ' A day above the month's length is cut to its last day. 締日 31 in February 2026 gives
        ' 2026/02/28.
        Return New Date(dtmMonth.Year, dtmMonth.Month, If(mint締日 > intLast, intLast, mint締日))
    End Function
End Class

Imports System.Data.OracleClient

''' <summary>
''' 問合せフォーム: subPara_new clears the parameters, the caller sets them, and ShowDialog runs one
''' query for gintIni会社 into gudtOutTable_1 (gblnCancel False when it ran, True when it failed).
''' </summary>
Public Class Frm買掛売掛明細
    Inherits Form

    Public Structure udtParaヒント
        Public strHinto As String
    End Structure

    Public Structure udtPara基本
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
        ''' <summary>Position among the grouping columns; -1 when not grouped.</summary>
        Public intGroup As Integer
    End Structure

    Public Structure udtPara取得
        ''' <summary>
        ''' For 56 and 57, a value of 1 puts that part into the 41 union.
        ''' </summary>
        Public blnGetFlag As Boolean
        Public intTotal41 As Integer
    End Structure

    Public Structure udtPara明細
        Public blnGetFlag As Boolean
    End Structure

    Public gcnnMate As OracleConnection
    Public gintIni会社 As Integer
    ''' <summary>
    ''' The hints are joined without separators, in index order, and go straight after SELECT.
    ''' </summary>
    Public gParaヒント(10) As udtParaヒント
    ''' <summary>
    ''' Only the item numbers listed in mstr基本 are read. For 41, item 1 carries the closing date and
    ''' end date.
    ''' </summary>
    Public gPara基本(10) As udtPara基本
    ''' <summary>
    ''' The query reads only 41, 56, 57, 58 and 59.
    ''' </summary>
    Public gPara取得(60) As udtPara取得
    ''' <summary>
    ''' Indexed by the second number of each mstr明細 entry.
    ''' </summary>
    Public gPara明細(30) As udtPara明細
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gblnCancel As Boolean
    Public gudtOutTable_1 As New DataTable
    Public mtrnOracle As OracleTransaction

    '基本項目: 番号, 列, 返す名前
    Private Shared ReadOnly mstr基本() As String = {
        "1,T.DENP_DATE,GDATE", "2,T.TENPO,GTENPO", "4,T.KYAKU,GKYAKU", "5,T.DENP,GDENP",
        "6,T.KUBN,GKUBN", "8,T.DKUBN,GDKUBN", "9,T.REGNO,GREGNO", "10,M.GYO,GGYO"}

    '取得項目: 取得番号, 明細番号, 列
    Private Shared ReadOnly mstr明細() As String = {
        "41,1,SUM(T.KURI) AS TOT1_KURI",
        "58,3,SUM(T.URI) AS URL_MEISAI_URI", "58,7,SUM(T.HENPIN) AS URL_MEISAI_HENPIN",
        "58,8,SUM(T.NYUKIN) AS URL_MEISAI_NYUKIN", "58,4,SUM(T.TAX) AS URL_MEISAI_TAX",
        "58,16,MAX(T.BIKOU) AS URL_MEISAI_BIKOU", "58,17,MAX(T.BIKOU1) AS URL_MEISAI_BIKOU1",
        "59,9,MAX(M.JAN) AS URL_URTZM_JAN", "59,10,MAX(M.BUMON) AS URL_URTZM_BUMON",
        "59,11,MAX(M.TAXKUBN) AS URL_URTZM_TAXKUBN", "59,12,SUM(M.KOSU) AS URL_URTZM_KOSU",
        "59,3,SUM(M.URI) AS URL_URTZM_URI", "59,7,SUM(M.HENPIN) AS URL_URTZM_HENPIN",
        "59,21,SUM(M.URI_ZEINUKI) AS URL_URTZM_URI_ZEINUKI", "59,22,SUM(M.HENPIN_ZEINUKI) AS URL_URTZM_HENPIN_ZEINUKI"}

    ''' <summary>
    ''' Call this before each query. ReDim without Preserve clears every flag, and intGroup is set
    ''' to -1 because 0 would mean the first grouping column. The previous result table is also
    ''' dropped.
    ''' </summary>
    Public Sub subPara_new()
        ReDim gParaヒント(10)
        ReDim gPara基本(10)
        ReDim gPara取得(60)
        ReDim gPara明細(30)
        For intI As Integer = 0 To gPara基本.Length - 1
            gPara基本(intI).intGroup = -1
        Next
        gintDataTableNo = 0
        gintBaraType = 0
        gblnFrmDisp = False
        gudtOutTable_1 = New DataTable
    End Sub

    ''' <summary>Runs the query; shows this form while it runs only when gblnFrmDisp is True.</summary>
    Public Shadows Function ShowDialog() As DialogResult
        ' Show is not modal, and the query then runs on this thread; Refresh paints the form
        ' before the wait.
        If gblnFrmDisp Then
            Me.Show()
            Me.Refresh()
        End If
        sub問合せ()
        ' The result is always OK; whether the query ran is in gblnCancel.
        Me.Hide()
        Return DialogResult.OK
    End Function

    Private Sub sub問合せ()
        Try
            ' A fresh table each run, so no rows from an earlier query remain.
            gudtOutTable_1 = New DataTable
            Call New OracleDataAdapter(FncSQL作成()).Fill(gudtOutTable_1)
            gblnCancel = False
        Catch ex As Exception
            gblnCancel = True
        End Try
    End Sub

    ''' <summary>
    ''' 41 (with 56 the balance at the closing date gPara基本(1).lngFrom, with 57 the slips after it and
    ''' before lngTo), 58 slip totals, 59 slip lines; grouped by the gPara基本 items in intGroup order.
    ''' </summary>
    Private Function FncSQL作成() As OracleCommand
        Dim cmd As New OracleCommand("", gcnnMate)
        Dim blnOpen As Boolean = gPara取得(41).blnGetFlag
        ' 41 wins over 59, and 59 over 58; with flags 41 and 59 both set, 41 is used.
        Dim intGet As Integer = If(blnOpen, 41, If(gPara取得(59).blnGetFlag, 59, 58))
        Dim lstSelect As New List(Of String)
        Dim lstGroup As New SortedList(Of Integer, String)
        ' Every query is limited to gintIni会社.
        Dim lstWhere As New List(Of String) From {"T.KAISYA = :KAISYA"}
        Dim strFrom As String = "URTZT T"

        cmd.Parameters.AddWithValue(":KAISYA", gintIni会社)
        If blnOpen Then
            Dim lstUnion As New List(Of String)
            If gPara取得(56).blnGetFlag And gPara取得(56).intTotal41 = 1 Then
                ' UNION ALL takes its column names from its first SELECT, which names the balance
                ' column KURI.
                lstUnion.Add("SELECT KAISYA, TENPO, KYAKU, ZAN AS KURI FROM URKSIME WHERE SIME_DATE = :DATE_F")
            End If
            If gPara取得(57).blnGetFlag And gPara取得(57).intTotal41 = 1 Then
                ' For each slip strictly between the two dates, this gives sales plus returns
                ' minus payments.
                lstUnion.Add("SELECT KAISYA, TENPO, KYAKU, URI + HENPIN - NYUKIN FROM URTZT WHERE DENP_DATE > :DATE_F AND DENP_DATE < :DATE_T")
            End If
            ' The union is wrapped as inline view T, so the T. columns and the company filter
            ' apply to it unchanged.
            strFrom = "(" & String.Join(" UNION ALL ", lstUnion) & ") T"
            cmd.Parameters.AddWithValue(":DATE_F", gPara基本(1).lngFrom)
            cmd.Parameters.AddWithValue(":DATE_T", gPara基本(1).lngTo)
        ElseIf intGet = 59 Then
            ' Slip lines are joined to their slip on all five key columns.
            strFrom = "URTZT T JOIN URTZM M ON M.KAISYA = T.KAISYA AND M.TENPO = T.TENPO AND M.DENP_DATE = T.DENP_DATE AND M.REGNO = T.REGNO AND M.DENP = T.DENP"
        End If

        For Each strItem As String In mstr基本
            Dim str() As String = strItem.Split(","c)
            Dim intNo As Integer = CInt(str(0))
            With gPara基本(intNo)
                ' With 41, item 1 has already set the union's dates, and the union rows have no
                ' DENP_DATE, so it is not added as a filter.
                If .blnWhereFlag And Not (blnOpen And intNo = 1) Then
                    ' Both ends are inclusive: item 4 with 100 and 200 adds T.KYAKU BETWEEN :F4
                    ' AND :T4, bound to 100 and 200.
                    lstWhere.Add(str(1) & " BETWEEN :F" & intNo & " AND :T" & intNo)
                    cmd.Parameters.AddWithValue(":F" & intNo, .lngFrom)
                    cmd.Parameters.AddWithValue(":T" & intNo, .lngTo)
                End If
                ' The SortedList orders the grouping columns by intGroup. Two items with the same
                ' intGroup make Add throw, which sub問合せ reports as gblnCancel True.
                If .intGroup >= 0 Then lstGroup.Add(.intGroup, str(1) & "," & str(2))
            End With
        Next

        Dim lstGroupCol As New List(Of String)
        For Each strGroup As String In lstGroup.Values
            ' "T.TENPO,GTENPO" yields T.TENPO for GROUP BY and "T.TENPO AS GTENPO" for the select.
            lstGroupCol.Add(strGroup.Split(","c)(0))
            lstSelect.Add(strGroup.Replace(",", " AS "))
        Next
        For Each strItem As String In mstr明細
            ' Splitting into at most three parts keeps the column text whole.
            Dim str() As String = strItem.Split(New Char() {","c}, 3)
            ' This adds only entries of the chosen query whose 明細 flag is set; 58 with gPara明細(3)
            ' set adds SUM(T.URI).
            If CInt(str(0)) = intGet AndAlso gPara明細(CInt(str(1))).blnGetFlag Then lstSelect.Add(str(2))
        Next

        Dim strHint As String = ""
        For Each udtHint As udtParaヒント In gParaヒント
            strHint &= udtHint.strHinto
        Next

        cmd.CommandText = "SELECT " & strHint & String.Join(", ", lstSelect) & " FROM " & strFrom &
            " WHERE " & String.Join(" AND ", lstWhere)
        If lstGroupCol.Count > 0 Then
            ' Rows are sorted by the same columns they are grouped by, in intGroup order.
            cmd.CommandText &= " GROUP BY " & String.Join(", ", lstGroupCol) & " ORDER BY " & String.Join(", ", lstGroupCol)
        End If
        Return cmd
    End Function

    ''' <summary>The latest closing date before intDate for the company (yyyyMMdd), or 0.</summary>
    Public Function FncURL売掛締日_DownGet(ByVal intDate As Integer) As Integer
        Return CInt(If(gFncScalar(gcnnMate, "SELECT MAX(SIME_DATE) FROM URKSIME WHERE KAISYA = :p0 AND SIME_DATE < :p1", gintIni会社, intDate), 0))
    End Function

    ''' <summary>Inserts one row into the work table KAURKAN within mtrnOracle; False when it fails.</summary>
    Public Function FncKAURKAN_URInsert(ByVal intTenpo As Integer, ByVal intTanmatu As Integer, ByVal lngKyaku As Long,
                                        ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer,
                                        ByVal intSime_S As Integer, ByVal intSime_E As Integer) As Boolean
        ' Any failure is reported as False, and the exception is dropped.
        Try
            gFncScalar(gcnnMate, "INSERT INTO KAURKAN (KAISYA, TENPO, TANMATU, KYAKU, TENPO_S, TENPO_E, SIME_S, SIME_E) VALUES (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7)",
                       gintIni会社, intTenpo, intTanmatu, lngKyaku, intTenpo_S, intTenpo_E, intSime_S, intSime_E)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

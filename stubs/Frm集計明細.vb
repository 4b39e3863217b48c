' Stand-in for the company's aggregation form Frm集計明細 (a general query engine; this plain
' stand-in answers only what SK0722 asks of it). ShowDialog computes and closes itself: one row of
' gudtOutTable_1 per group of the dimensions whose intGroup is 0 or more (store → GTENPO, product →
' GSYOHN, department → GBUMON), within the store and product ranges whose blnWhereFlag is set, from
' the movement tables URTZM (sales), SITZM (purchases) and IDOTZ (transfers, signed):
' TOT1_KOSU/_DKEI/_UKEI = stock as of the date's lngTo (purchases + transfers − sales; from lngFrom
' on when the date's blnWhereFlag is set) and SIR_KOSU/_DKEI/_UKEI = purchases from lngFrom to lngTo.

Namespace Frm集計明細

    Public Enum E_基本
        日付 = 1
        店舗 = 3
        C_集計 = 6                       '部門
        商品 = 10
    End Enum

    Public Enum E_取得
        U売上個数 = 2
        U売上金額 = 3
        D売価金額 = 4
        C粗利SG金額 = 5
        S仕入金額 = 6
        Cマスター表示座標 = 12
        C売上年月日 = 13
    End Enum

    Public Enum E_明細
        客数 = 1
        D決済高 = 2
        U売上高 = 3
    End Enum

    Public Structure udtPara基本
        Public intGroup As Integer
        Public lngFrom As Long
        Public lngTo As Long
        Public blnWhereFlag As Boolean
    End Structure

    Public Structure udtPara取得
        Public blnGetFlag As Boolean
        Public intTotal41 As Integer
    End Structure

    Public Structure udtPara明細
        Public blnGetFlag As Boolean
    End Structure

    Public Structure udtParaヒント
        Public strHinto As String
    End Structure

    Public Class mFrm集計明細
        Inherits Form

        Public gPara基本(20) As udtPara基本
        Public gPara取得(50) As udtPara取得
        Public gPara明細(10) As udtPara明細
        Public gParaヒント(10) As udtParaヒント
        Public gintDataTableNo As Integer
        Public gintBaraType As Integer
        Public gblnFrmDisp As Boolean
        Public gintTanaDate As Integer
        Public gcnnMate As System.Data.OracleClient.OracleConnection
        Public gblnCancel As Boolean
        Public gudtOutTable_1 As New DataTable

        ''' <summary>条件を初期化する（グループ無し・範囲指定無し）</summary>
        Public Sub subPara_new()
            ReDim gPara基本(20), gPara取得(50), gPara明細(10), gParaヒント(10)
            For ii As Integer = 0 To gPara基本.Length - 1
                gPara基本(ii).intGroup = -1
            Next
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            gblnCancel = False
            gudtOutTable_1 = fnc集計()
            Me.DialogResult = DialogResult.OK
        End Sub

        Private Function fnc集計() As DataTable
            Dim obj As New clsCommDB.clsTable
            obj.mcnnMate = gcnnMate
            Dim strCols As New List(Of String)
            Dim strGroup As New List(Of String)
            If gPara基本(E_基本.店舗).intGroup >= 0 Then strCols.Add("TENPO AS GTENPO") : strGroup.Add("TENPO")
            If gPara基本(E_基本.商品).intGroup >= 0 Then strCols.Add("CD AS GSYOHN") : strGroup.Add("CD")
            If gPara基本(E_基本.C_集計).intGroup >= 0 Then strCols.Add("BUMON AS GBUMON") : strGroup.Add("BUMON")
            ' 在庫は STOCK_F（日付指定時のみ lngFrom、他は 0）から lngTo まで、仕入は lngFrom から lngTo まで
            Dim strWhere As String = " WHERE HIDUKE <= :DATE_T"
            If gPara基本(E_基本.店舗).blnWhereFlag Then strWhere &= " AND TENPO BETWEEN :TENPO_F AND :TENPO_T"
            If gPara基本(E_基本.商品).blnWhereFlag Then strWhere &= " AND CD BETWEEN :CD_F AND :CD_T"
            Dim strSQL As String = _
                "SELECT " & Join(strCols.ToArray(), ", ") & ", SUM(TOT1_KOSU) AS TOT1_KOSU, SUM(TOT1_DKEI) AS TOT1_DKEI, " & _
                "SUM(TOT1_UKEI) AS TOT1_UKEI, SUM(SIR_KOSU) AS SIR_KOSU, SUM(SIR_DKEI) AS SIR_DKEI, SUM(SIR_UKEI) AS SIR_UKEI FROM (" & _
                "SELECT TENPO, CD, BUMON, CASE WHEN HIDUKE >= :STOCK_F THEN KOSU ELSE 0 END AS TOT1_KOSU, " & _
                "CASE WHEN HIDUKE >= :STOCK_F THEN DKEI ELSE 0 END AS TOT1_DKEI, CASE WHEN HIDUKE >= :STOCK_F THEN UKEI ELSE 0 END AS TOT1_UKEI, " & _
                "CASE WHEN HIDUKE >= :DATE_F THEN KOSU ELSE 0 END AS SIR_KOSU, CASE WHEN HIDUKE >= :DATE_F THEN DKEI ELSE 0 END AS SIR_DKEI, " & _
                "CASE WHEN HIDUKE >= :DATE_F THEN UKEI ELSE 0 END AS SIR_UKEI FROM SITZM" & strWhere & _
                " UNION ALL SELECT TENPO, CD, BUMON, KOSU, DKEI, UKEI, 0, 0, 0 FROM IDOTZ" & strWhere & " AND HIDUKE >= :STOCK_F" & _
                " UNION ALL SELECT TENPO, CD, BUMON, -KOSU, -DKEI, -UKEI, 0, 0, 0 FROM URTZM" & strWhere & " AND HIDUKE >= :STOCK_F" & _
                ") MOVE GROUP BY " & Join(strGroup.ToArray(), ", ") & " ORDER BY " & Join(strGroup.ToArray(), ", ")
            With gPara基本(E_基本.日付)
                Return obj.fncSelect(strSQL, "DATE_F", .lngFrom, "DATE_T", .lngTo, "STOCK_F", If(.blnWhereFlag, .lngFrom, 0L), _
                                     "TENPO_F", gPara基本(E_基本.店舗).lngFrom, "TENPO_T", gPara基本(E_基本.店舗).lngTo, _
                                     "CD_F", gPara基本(E_基本.商品).lngFrom, "CD_T", gPara基本(E_基本.商品).lngTo)
            End With
        End Function
    End Class

End Namespace

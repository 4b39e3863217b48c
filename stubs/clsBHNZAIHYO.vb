' Stand-in for the company's selling-price stock valuation class clsBHNZAIHYO (a plain stand-in):
' price-change slips (BHNDEN, one line a product) due on a date are applied one slip at a time,
' recording on each line the change of stock value at selling price (stock × (new − old price))
' and marking the slip applied; Fnc売変移動TRN洗替 re-totals those records per store and date into
' BHNIDOTRN.

Namespace clsBHNZAIHYO
    Public Class mclsBHNZAIHYO
        Inherits clsCommDB.clsTable

        Public mblnAutoRun As Boolean
        Public mintKaisya As Integer
        Public mintTENPO As Integer
        Public mintDENP As Integer
        Public mintSTRDATE As Integer
        Public mintKIJUNBI As Integer
        Public mlngTANTO As Long
        Public mintTNMTNO As Integer
        Public mstrPGMID As String

        ''' <summary>店舗範囲で適用日が intDate の未適用の売変伝票（TENPO, DENP）を dtb へ</summary>
        Public Function Fnc売変適用取得(ByVal dtb As DataTable, ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, _
                                        ByVal intDate As Integer) As Boolean
            subLoad(dtb, "SELECT DISTINCT TENPO, DENP FROM BHNDEN WHERE KAISYA = :KAISYA AND STRDATE = :STRDATE AND TEKIYO = 0 " & _
                         "AND TENPO BETWEEN :TS AND :TE ORDER BY TENPO, DENP", _
                    "KAISYA", mintKaisya, "STRDATE", intDate, "TS", intTenpo_S, "TE", intTenpo_E)
            Return True
        End Function

        ''' <summary>伝票 mintTENPO / mintDENP を適用する：各行に売価在庫の増減を記録し適用済にする</summary>
        Public Function FncBaihen_Tekiyo() As Boolean
            Return fnc更新(New String() {"UPDATE BHNDEN b SET TEKIYO = 1, KIJUNBI = :KIJUNBI, TANTO = :TANTO, TNMTNO = :TNMTNO, PGMID = :PGMID, " & _
                           "ZAIHYO = (b.NUKIN - b.OUKIN) * COALESCE((SELECT s.ZKOSU FROM SYOHN s WHERE s.KAISYA = b.KAISYA " & _
                           "AND s.TENPO = b.TENPO AND s.CD = b.CD), 0) " & _
                           "WHERE b.KAISYA = :KAISYA AND b.TENPO = :TENPO AND b.DENP = :DENP AND b.STRDATE = :STRDATE AND b.TEKIYO = 0"}, _
                          "KIJUNBI", mintKIJUNBI, "TANTO", mlngTANTO, "TNMTNO", mintTNMTNO, "PGMID", mstrPGMID, _
                          "KAISYA", mintKaisya, "TENPO", mintTENPO, "DENP", mintDENP, "STRDATE", mintSTRDATE)
        End Function

        ''' <summary>店舗範囲の適用済伝票の売価在庫増減を店舗・基準日ごとに集計し直す</summary>
        Public Function Fnc売変移動TRN洗替(ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer) As Boolean
            Return fnc更新(New String() {"DELETE FROM BHNIDOTRN WHERE KAISYA = :KAISYA AND TENPO BETWEEN :TS AND :TE", _
                "INSERT INTO BHNIDOTRN (KAISYA, TENPO, KIJUNBI, ZAIHYO) SELECT KAISYA, TENPO, KIJUNBI, SUM(ZAIHYO) FROM BHNDEN " & _
                "WHERE KAISYA = :KAISYA AND TENPO BETWEEN :TS AND :TE AND TEKIYO = 1 GROUP BY KAISYA, TENPO, KIJUNBI"}, _
                          "KAISYA", mintKaisya, "TS", intTenpo_S, "TE", intTenpo_E)
        End Function

        ''' <summary>SQL を順に自分のトランザクションで実行する。エラー時はロールバックして False</summary>
        Private Function fnc更新(ByVal strSQL() As String, ByVal ParamArray objPara() As Object) As Boolean
            mtrnOracle = mcnnMate.BeginTransaction()
            Try
                For Each strOne As String In strSQL
                    fncExecute(strOne, objPara)
                Next
                mtrnOracle.Commit()
            Catch ex As Exception
                mtrnOracle.Rollback()
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace

' Stand-in for the company's product-master class clsSYOHN (table SYOHN), with only the members
' SK0722 calls. Fnc送信商品ファイル処理 stands in for the hand-over to the store registers (a device):
' it only records the product in table SOUSIN.

Namespace clsSYOHN

    ''' <summary>商品マスタの1行（呼び出し側が使う項目のみ）</summary>
    Public Structure udtSYOHN_Main_TBL
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mlngCD As Long
        Public mintSIIRE As Integer
        Public mdecUKINS As Decimal
        Public mdecUKIN As Decimal
        Public mdecDKINS As Decimal
        Public mdecDKIN As Decimal
        Public mintSIIRE1 As Integer
        Public mdecUKINS1 As Decimal
        Public mdecUKIN1 As Decimal
        Public mdecDKINS1 As Decimal
        Public mdecDKIN1 As Decimal
        Public mintSIIRE2 As Integer
        Public mdecUKINS2 As Decimal
        Public mdecUKIN2 As Decimal
        Public mdecDKINS2 As Decimal
        Public mdecDKIN2 As Decimal
        Public mintTNMTNO As Integer
        Public mstrPGMID As String
    End Structure

    ''' <summary>mbln有効 の番号：SYOHN の n 番目の列（KAISYA = 1）</summary>
    Public Enum SYOHN_Index
        C_SIIRE = 32
        C_UKINS = 33
        C_UKIN = 34
        C_DKINS = 35
        C_DKIN = 36
        C_SIIRE1 = 41
        C_UKINS1 = 42
        C_UKIN1 = 43
        C_DKINS1 = 44
        C_DKIN1 = 45
        C_SIIRE2 = 46
        C_UKINS2 = 47
        C_UKIN2 = 48
        C_DKINS2 = 49
        C_DKIN2 = 50
    End Enum

    Public Class mclsSYOHN
        Inherits clsCommDB.clsTable

        ''' <summary>32 番目（SIIRE）からの列名。37〜40 は呼び出し側が使わない</summary>
        Private Shared ReadOnly mstr列名() As String = Split("SIIRE,UKINS,UKIN,DKINS,DKIN,,,,,SIIRE1,UKINS1,UKIN1,DKINS1,DKIN1,SIIRE2,UKINS2,UKIN2,DKINS2,DKIN2", ",")
        Private Const C_列開始 As Integer = 32

        Public mudtSYOHN(0) As udtSYOHN_Main_TBL
        Public mbln有効(80) As Boolean
        Public mintKaisya As Integer
        Public mintTenpo As Integer
        Public mlngCd As Long
        Public mintTenpo_S As Integer
        Public mintTenpo_E As Integer
        Public mintSyohnTenpoLock As Integer

        Public Sub sub商品_Clear_All()
            mudtSYOHN(0) = New udtSYOHN_Main_TBL
        End Sub

        ''' <summary>mudtSYOHN(0) の会社・店舗・CD の行を読む。無い時は False</summary>
        Public Function fnc商品_get() As Boolean
            Dim dtb As DataTable = fncSelect("SELECT * FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD", _
                                             "KAISYA", mudtSYOHN(0).mintKAISYA, "TENPO", mudtSYOHN(0).mintTENPO, "CD", mudtSYOHN(0).mlngCD)
            If dtb.Rows.Count = 0 Then Return False
            Dim drw As DataRow = dtb.Rows(0)
            With mudtSYOHN(0)
                .mintSIIRE = fncNum(drw("SIIRE")) : .mdecUKINS = fncNum(drw("UKINS")) : .mdecUKIN = fncNum(drw("UKIN"))
                .mdecDKINS = fncNum(drw("DKINS")) : .mdecDKIN = fncNum(drw("DKIN"))
                .mintSIIRE1 = fncNum(drw("SIIRE1")) : .mdecUKINS1 = fncNum(drw("UKINS1")) : .mdecUKIN1 = fncNum(drw("UKIN1"))
                .mdecDKINS1 = fncNum(drw("DKINS1")) : .mdecDKIN1 = fncNum(drw("DKIN1"))
                .mintSIIRE2 = fncNum(drw("SIIRE2")) : .mdecUKINS2 = fncNum(drw("UKINS2")) : .mdecUKIN2 = fncNum(drw("UKIN2"))
                .mdecDKINS2 = fncNum(drw("DKINS2")) : .mdecDKIN2 = fncNum(drw("DKIN2"))
            End With
            Return True
        End Function

        Private Shared Function fncNum(ByVal obj As Object) As Decimal
            If IsDBNull(obj) Then Return 0
            Return CDec(obj)
        End Function

        Private Function fnc列値(ByVal strCol As String) As Object
            With mudtSYOHN(0)
                Select Case strCol
                    Case "SIIRE" : Return .mintSIIRE
                    Case "UKINS" : Return .mdecUKINS
                    Case "UKIN" : Return .mdecUKIN
                    Case "DKINS" : Return .mdecDKINS
                    Case "DKIN" : Return .mdecDKIN
                    Case "SIIRE1" : Return .mintSIIRE1
                    Case "UKINS1" : Return .mdecUKINS1
                    Case "UKIN1" : Return .mdecUKIN1
                    Case "DKINS1" : Return .mdecDKINS1
                    Case "DKIN1" : Return .mdecDKIN1
                    Case "SIIRE2" : Return .mintSIIRE2
                    Case "UKINS2" : Return .mdecUKINS2
                    Case "UKIN2" : Return .mdecUKIN2
                    Case "DKINS2" : Return .mdecDKINS2
                    Case Else : Return .mdecDKIN2
                End Select
            End With
        End Function

        ''' <summary>有効フラグの立った列と更新印の UPDATE 文（値は :列名 のパラメータ）</summary>
        Public Sub subSYOHN_UpDate_SQL(ByRef strSQL As String)
            strSQL = "UPDATE SYOHN SET HENDATE = :KOSDATE, KOSDATE = :KOSDATE, KOSTIME = :KOSTIME, TNMTNO = :TNMTNO, PGMID = :PGMID"
            For ii As Integer = 0 To mstr列名.Length - 1
                If mstr列名(ii) <> "" AndAlso mbln有効(C_列開始 + ii) Then
                    strSQL = strSQL & ", " & mstr列名(ii) & " = :" & mstr列名(ii)
                End If
            Next
            strSQL = strSQL & " WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD"
        End Sub

        ''' <summary>subSYOHN_UpDate_SQL の文を mtrnOracle の中で実行する。エラー時は False</summary>
        Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
            Dim objPara As New List(Of Object)
            With mudtSYOHN(0)
                objPara.AddRange(New Object() {"KAISYA", .mintKAISYA, "TENPO", .mintTENPO, "CD", .mlngCD, "TNMTNO", .mintTNMTNO, "PGMID", .mstrPGMID, _
                                               "KOSDATE", CInt(Format(Now, "yyyyMMdd")), "KOSTIME", CInt(Format(Now, "HHmmss"))})
            End With
            For ii As Integer = 0 To mstr列名.Length - 1
                If mstr列名(ii) <> "" AndAlso mbln有効(C_列開始 + ii) Then
                    objPara.Add(mstr列名(ii))
                    objPara.Add(fnc列値(mstr列名(ii)))
                End If
            Next
            Return fncWrite(strSQL, objPara.ToArray())
        End Function

        ''' <summary>レジへの商品送信（装置）の代わり：送信対象として SOUSIN に記録する</summary>
        Public Function Fnc送信商品ファイル処理(ByVal intKubun As Integer) As Boolean
            Return fncWrite("INSERT INTO SOUSIN (KAISYA, TENPO, CD, KUBUN, PGMID) VALUES (:KAISYA, :TENPO, :CD, :KUBUN, :PGMID)", _
                       "KAISYA", mudtSYOHN(0).mintKAISYA, "TENPO", mudtSYOHN(0).mintTENPO, "CD", mudtSYOHN(0).mlngCD, _
                       "KUBUN", intKubun, "PGMID", mudtSYOHN(0).mstrPGMID)
        End Function

        ''' <summary>商品が有り削除されていないか（店舗固定時は店舗 0 の商品）</summary>
        Public Function fncSyohn_Check() As Boolean
            Dim intTenpo As Integer = mintTenpo
            If mintSyohnTenpoLock <> 0 Then intTenpo = 0
            Return fncSelect("SELECT CD FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD AND COALESCE(DELDATE, 0) = 0", _
                             "KAISYA", mintKaisya, "TENPO", intTenpo, "CD", mlngCd).Rows.Count > 0
        End Function

        ''' <summary>店舗範囲の在庫（ZKOSU, ZDKEI, ZUKEI）を 0 にする。店舗固定時の店舗 0（共通の行）は範囲が 0 だけの時のみ</summary>
        Public Function Fnc商品在庫_初期化() As Boolean
            Return fncWrite("UPDATE SYOHN SET ZKOSU = 0, ZDKEI = 0, ZUKEI = 0, TNMTNO = :TNMTNO, PGMID = :PGMID " & _
                       "WHERE KAISYA = :KAISYA AND TENPO BETWEEN :S AND :E AND (TENPO <> 0 OR :E = 0 OR :LOCK = 0)", _
                       "TNMTNO", mudtSYOHN(0).mintTNMTNO, "PGMID", mudtSYOHN(0).mstrPGMID, "KAISYA", mintKaisya, "S", mintTenpo_S, "E", mintTenpo_E, _
                       "LOCK", mintSyohnTenpoLock)
        End Function

        ''' <summary>行の在庫をその商品へ書く（FLAG が True の行のみ）</summary>
        Public Function Fnc商品在庫_設定(ByVal drw As DataRow) As Boolean
            If CBool(drw("FLAG")) = False Then Return True
            Return fnc在庫書込(drw)
        End Function

        Private Function fnc在庫書込(ByVal drw As DataRow) As Boolean
            Return fncWrite("UPDATE SYOHN SET ZKOSU = :ZKOSU, ZDKEI = :ZDKEI, ZUKEI = :ZUKEI, TNMTNO = :TNMTNO, PGMID = :PGMID " & _
                       "WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD", _
                       "ZKOSU", drw("ZKOSU"), "ZDKEI", drw("ZDKEI"), "ZUKEI", drw("ZUKEI"), "TNMTNO", mudtSYOHN(0).mintTNMTNO, _
                       "PGMID", mudtSYOHN(0).mstrPGMID, "KAISYA", mintKaisya, "TENPO", drw("TENPO"), "CD", drw("CD"))
        End Function

        ''' <summary>店舗自身の商品行へ在庫を書く。行が無ければ店舗 0 の商品から作る</summary>
        Public Function Fnc店舗固定_処理(ByVal drw As DataRow) As Boolean
            Dim strCols As New List(Of String)
            Dim strVals As New List(Of String)
            For Each col As DataColumn In fncSelect("SELECT * FROM SYOHN WHERE 1 = 0").Columns
                strCols.Add(col.ColumnName)
                strVals.Add(If(col.ColumnName.ToUpper = "TENPO", ":TENPO", col.ColumnName))
            Next
            If Not fncWrite("INSERT INTO SYOHN (" & Join(strCols.ToArray(), ", ") & ") SELECT " & Join(strVals.ToArray(), ", ") & _
                            " FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = 0 AND CD = :CD AND NOT EXISTS " & _
                            "(SELECT 1 FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD)", _
                            "TENPO", drw("TENPO"), "KAISYA", mintKaisya, "CD", drw("CD")) Then Return False
            Return fnc在庫書込(drw)
        End Function

        ''' <summary>店舗範囲の店舗自身の行（店舗 0 以外）で在庫が 0 のものを消す</summary>
        Public Function Fnc店舗固定_ZeroSyohn_Delete() As Boolean
            Return fncWrite("DELETE FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO BETWEEN :S AND :E AND TENPO <> 0 " & _
                       "AND ZKOSU = 0 AND ZDKEI = 0 AND ZUKEI = 0", "KAISYA", mintKaisya, "S", mintTenpo_S, "E", mintTenpo_E)
        End Function
    End Class

End Namespace

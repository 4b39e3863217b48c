' Stand-ins for the company's master-table classes that SK0722 calls, with only the members it
' uses: clsLASTSIIRE (last purchase, LASTSIIRE), clsBAIHN (selling-price reservations, BAIHN),
' clsTANTO (staff, TANTO), clsSNAME (company switches, SNAME), clsSYSTM (system values, SYSTM),
' clsBUMON (departments, BUMON) and FrmMs_Get (the master lookup form; only its connection is set).

Namespace clsLASTSIIRE
    Public Class mclsLASTSIIRE
        Inherits clsCommDB.clsTable

        Public mintKAISYA As Integer
        Public mintLDate_S As Integer
        Public mintLDate_E As Integer
        Public minttenpo_S As Integer
        Public mintTenpo_E As Integer
        Public gintSyohnTenpoLock As Integer
        Public mintTENPO As Integer
        Public mlngJAN As Long
        Public mintLDATE As Integer
        Public mintSIIRE As Integer
        Public mdecDKIN As Decimal
        Public mdecDKINS As Decimal
        Public mdecUKIN As Decimal
        Public mdecUKINS As Decimal
        Public mintKosDate As Integer
        Public mintKosTime As Integer
        Public mintTNMTNO As Integer
        Public mstrPGMID As String

        ''' <summary>期間・店舗範囲の最終仕入を日付順に読む（店舗固定時は店舗 0 として）</summary>
        Public Function Fnc最終仕入読込(ByVal dtb As DataTable) As Boolean
            Try
                subLoad(dtb, "SELECT CASE WHEN :LOCK = 0 THEN TENPO ELSE 0 END AS TENPO, JAN, SIIRE, DKIN, DKINS, UKIN, UKINS FROM LASTSIIRE " & _
                                    "WHERE KAISYA = :KAISYA AND TENPO BETWEEN :TS AND :TE AND LDATE BETWEEN :LS AND :LE ORDER BY LDATE", _
                                    "LOCK", gintSyohnTenpoLock, "KAISYA", mintKAISYA, "TS", minttenpo_S, "TE", mintTenpo_E, "LS", mintLDate_S, "LE", mintLDate_E)
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>会社・店舗・JAN・日付の行を書く（有れば更新、無ければ追加）</summary>
        Public Function Fnc最終仕入書込み() As Boolean
            Dim objPara() As Object = {"KAISYA", mintKAISYA, "TENPO", mintTENPO, "JAN", mlngJAN, "LDATE", mintLDATE, "SIIRE", mintSIIRE, _
                                       "DKIN", mdecDKIN, "DKINS", mdecDKINS, "UKIN", mdecUKIN, "UKINS", mdecUKINS, "KOSDATE", mintKosDate, _
                                       "KOSTIME", mintKosTime, "TNMTNO", mintTNMTNO, "PGMID", mstrPGMID}
            Try
                If fncExecute("UPDATE LASTSIIRE SET SIIRE = :SIIRE, DKIN = :DKIN, DKINS = :DKINS, UKIN = :UKIN, UKINS = :UKINS, KOSDATE = :KOSDATE, " & _
                              "KOSTIME = :KOSTIME, TNMTNO = :TNMTNO, PGMID = :PGMID WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND JAN = :JAN AND LDATE = :LDATE", objPara) = 0 Then
                    fncExecute("INSERT INTO LASTSIIRE (KAISYA, TENPO, JAN, LDATE, SIIRE, DKIN, DKINS, UKIN, UKINS, KOSDATE, KOSTIME, TNMTNO, PGMID) " & _
                               "VALUES (:KAISYA, :TENPO, :JAN, :LDATE, :SIIRE, :DKIN, :DKINS, :UKIN, :UKINS, :KOSDATE, :KOSTIME, :TNMTNO, :PGMID)", objPara)
                End If
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace

Namespace clsBAIHN
    Public Class mclsBAIHN
        Inherits clsCommDB.clsTable

        Public mintKaisya As Integer

        ''' <summary>適用日が intDate の売価予約を dtb（TENPO, CD, JAN, UKINS, UKIN, DKINS, DKIN）へ</summary>
        Public Function Fnc売変適用取得(ByVal dtb As DataTable, ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, _
                                        ByVal intDate As Integer, ByVal intCD_S As Integer, ByVal intCD_E As Integer) As Boolean
            subLoad(dtb, "SELECT TENPO, CD, JAN, UKINS, UKIN, DKINS, DKIN FROM BAIHN WHERE KAISYA = :KAISYA AND STRDATE = :STRDATE " & _
                                "AND TENPO BETWEEN :TS AND :TE AND CD BETWEEN :CS AND :CE ORDER BY TENPO, CD, JAN", _
                                "KAISYA", mintKaisya, "STRDATE", intDate, "TS", intTenpo_S, "TE", intTenpo_E, "CS", intCD_S, "CE", intCD_E)
            Return True
        End Function
    End Class
End Namespace

Namespace clsTANTO
    Public Structure udtTANTO
        Public mintKAISYA As Integer
        Public mlngCD As Long
        Public mintLEVELNO As Integer
    End Structure

    Public Class mclsTANTO
        Inherits clsCommDB.clsTable

        Public mintKAISYA As Integer
        Public mlngCD As Long
        Public mlngTANTO As Long
        Public mudtTANTO(0) As udtTANTO

        ''' <summary>会社の担当者 mlngCD が有るか</summary>
        Public Function fncTANTO_Check() As Boolean
            Return fncSelect("SELECT CD FROM TANTO WHERE KAISYA = :KAISYA AND CD = :CD", "KAISYA", mintKAISYA, "CD", mlngCD).Rows.Count > 0
        End Function

        ''' <summary>会社の担当者コード（列 CD）をコード順に dtb へ。無い時は False</summary>
        Public Function fncSQL_DataTable_Index_Get(ByVal dtb As DataTable) As Boolean
            subLoad(dtb, "SELECT CD FROM TANTO WHERE KAISYA = :KAISYA ORDER BY CD", "KAISYA", mintKAISYA)
            Return dtb.Rows.Count > 0
        End Function

        Public Sub sub_Clear_All()
            mudtTANTO(0) = New udtTANTO
        End Sub

        ''' <summary>mudtTANTO(0) の会社・コードの担当者のレベルを読む。無い時は False</summary>
        Public Function fnc担当者_get() As Boolean
            Dim dtb As DataTable = fncSelect("SELECT LEVELNO FROM TANTO WHERE KAISYA = :KAISYA AND CD = :CD", _
                                             "KAISYA", mudtTANTO(0).mintKAISYA, "CD", mudtTANTO(0).mlngCD)
            If dtb.Rows.Count = 0 Then Return False
            mudtTANTO(0).mintLEVELNO = CInt(dtb.Rows(0)("LEVELNO"))
            Return True
        End Function
    End Class
End Namespace

Namespace clsSNAME
    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public Class mclsSNAME
        Inherits clsCommDB.clsTable

        Public mudtSNAME(0) As udtSNAME

        ''' <summary>会社・主・副コードの VALUE1, VALUE2 を読む。無い時は False</summary>
        Public Function fncその他名_get() As Boolean
            Dim dtb As DataTable = fncSelect("SELECT VALUE1, VALUE2 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB", _
                                             "KAISYA", mudtSNAME(0).mintKAISYA, "MAIN", mudtSNAME(0).mintMAIN, "SUB", mudtSNAME(0).mlngSUB)
            If dtb.Rows.Count = 0 Then Return False
            mudtSNAME(0).mdecVALUE1 = CDec(dtb.Rows(0)("VALUE1"))
            mudtSNAME(0).mdecVALUE2 = CDec(dtb.Rows(0)("VALUE2"))
            Return True
        End Function
    End Class
End Namespace

Namespace clsSYSTM
    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer             '期首月
        Public mintSIME As Integer               '締日
    End Structure

    Public Class mclsSYSTM
        Inherits clsCommDB.clsTable

        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            mudtSYSTM(0) = New udtSYSTM
        End Sub

        ''' <summary>会社の期首月と締日を読む。無い時は False</summary>
        Public Function fncシステム_get() As Boolean
            Dim dtb As DataTable = fncSelect("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", "KAISYA", mudtSYSTM(0).mintKAISYA)
            If dtb.Rows.Count = 0 Then Return False
            mudtSYSTM(0).mintHAJIME = CInt(dtb.Rows(0)("HAJIME"))
            mudtSYSTM(0).mintSIME = CInt(dtb.Rows(0)("SIME"))
            Return True
        End Function
    End Class
End Namespace

Namespace clsBUMON
    Public Structure udtBUMON
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mdecGENKARITU As Decimal
        Public mintTNMTNO As Integer
        Public mstrPGMID As String
    End Structure

    Public Class mclsBUMON
        Inherits clsCommDB.clsTable

        Public mudtBUMON(0) As udtBUMON
        ''' <summary>部門のレジ送信指定（送信は装置側のため、この代用品では使わない）</summary>
        Public gintBumon_Send As Integer

        Public Sub sub部門_Clear_All()
            mudtBUMON(0) = New udtBUMON
        End Sub

        ''' <summary>部門の原価率を書く（mtrnOracle の中で）。エラー時は False</summary>
        Public Function Fnc原価率セット() As Boolean
            With mudtBUMON(0)
                Return fncWrite("UPDATE BUMON SET GENKARITU = :GENKARITU, KOSDATE = :KOSDATE, KOSTIME = :KOSTIME, TNMTNO = :TNMTNO, PGMID = :PGMID " & _
                           "WHERE KAISYA = :KAISYA AND CD = :CD", "GENKARITU", .mdecGENKARITU, "KOSDATE", CInt(Format(Now, "yyyyMMdd")), _
                           "KOSTIME", CInt(Format(Now, "HHmmss")), "TNMTNO", .mintTNMTNO, "PGMID", .mstrPGMID, "KAISYA", .mintKAISYA, "CD", .mintCD)
            End With
        End Function
    End Class
End Namespace

Namespace FrmMs_Get
    Public Class mFrmMs_Get
        Inherits Form
        Public mcnnMate As System.Data.OracleClient.OracleConnection
    End Class
End Namespace

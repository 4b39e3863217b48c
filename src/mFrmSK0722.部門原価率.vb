' Runs three batch jobs from the gFrmプリント範囲 progress form: Fnc最終仕入処理 copies rows read by
' gobjLastSiire into the product master, Fnc格下格上実行処理 opens the gobj格下格上実行 dialog, and
' Fnc部門原価率_Main writes a cost rate for each department into the department master. Each job takes
' its target day from mintAutoMode, using the entered From date, the day before or after it, or
' the clock in mode 3. Data moves through shared global tables. gdtbSub is summed into
' gdtbLastSiire, which is written row by row through gobjSyohn. The gudtOutTable_1 results of the
' gFrm集計明細 dialog are summed per department into gdtbBumon_Genka, which is written through
' gobjBUMON. Each write loop runs in one transaction on mcnnMate, so the first failed row rolls
' back all of that job's rows.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient

Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

    Private Const C_サイズF As Integer = 35
    Private Const C_年月日２F As Integer = 41
    Private Const C_年月日３F As Integer = 43
    Private Const C_年月日４F As Integer = 45
    Private Const C_品番T As Integer = 32
    Private Const C_サイズT As Integer = 36
    Private Const C_年月日２T As Integer = 42
    Private Const C_年月日３T As Integer = 44
    Private Const C_年月日４T As Integer = 46

    ''' <summary>
    ''' Reads records for one end day and a store range into gdtbSub. When there are rows, it sums
    ''' them into gdtbLastSiire and writes them to the product master. It returns False only if the
    ''' read or the write fails. No data is logged and counts as success.
    ''' </summary>
    Private Function Fnc最終仕入処理() As Boolean
        Dim intDate As Integer
        Dim blnRtn As Boolean = True
        ' CDate throws if the From text is not a valid date, so the job stops before any status is
        ' shown.
        Dim dtmWORK As Date = CDate(gFrmプリント範囲.txt日付From.Text)
        Dim intI As Integer = 0

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = "最終仕入処理"
            .CntHP.mcntHP_Disp()
        End With

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ取得中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '更新日付の設定
        Select Case (mintAutoMode)
            ' Modes 0 and 1 use the entered day, and mode 2 uses the day before it. Mode 3 ignores
            ' the text box and reads the clock.
            Case 0, 1
                intDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 2
                dtmWORK = dtmWORK.AddDays(-1)
                intDate = CInt(Format(dtmWORK, "yyyyMMdd"))
            Case 3
                ' HHmm turns 11:59 into 1159, which is below 1200, so yesterday is used. At 12:00
                ' the value is 1200, which is not below, so today is used.
                If (CInt(Format(Now, "HHmm")) < 1200) Then
                    intDate = CInt(Format(Now.AddDays(-1), "yyyyMMdd"))
                Else
                    intDate = CInt(Format(Now, "yyyyMMdd"))
                End If
        End Select

        ' Cleared so that Fnc最終仕入読込 fills an empty table and no rows from an earlier run are
        ' summed again.
        gdtbSub.Clear()

        '最終仕入処理
        With gobjLastSiire
            .mintKAISYA = gintIni会社
            .mintLDate_E = intDate
            .gintSyohnTenpoLock = gintSyohnTenpoLock
            ' The yyyyMMdd integer is formatted with 0000/00/00, which puts slashes between year,
            ' month and day so that CDate can parse it.
            dtmWORK = CDate(Format(intDate, "0000/00/00"))
            ' The start day is the end day shifted by gint最終仕入_Date days. A setting of -7 gives a
            ' window that starts seven days before intDate.
            dtmWORK = dtmWORK.AddDays(gint最終仕入_Date)
            .mintLDate_S = CInt(Format(dtmWORK, "yyyyMMdd"))
            ' When the configured store is 99999, the From and To store boxes give a range.
            ' Otherwise the From store is used as both ends, so only one store is read.
            If (gintIni処理店舗 = 99999) Then
                .minttenpo_S = CInt(gFrmプリント範囲.txt店舗From.Text)
                .mintTenpo_E = CInt(gFrmプリント範囲.txt店舗To.Text)
            Else
                .minttenpo_S = CInt(gFrmプリント範囲.txt店舗From.Text)
                .mintTenpo_E = CInt(gFrmプリント範囲.txt店舗From.Text)
            End If

            '取得処理
            blnRtn = .Fnc最終仕入読込(gdtbSub)
        End With

        If (blnRtn) Then
            ' An empty read is logged and blnRtn stays True, so the caller sees success.
            If (gdtbSub.Rows.Count = 0) Then
                gobjCommDB.psbログ出力(gstrPGMID & ",最終仕入処理 対象データありませんでした。")
            Else
                gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ集計中です。"
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                gFrmプリント範囲.CntFP.Refresh()

                'データ集計(最終仕入→最終仕入テーブル)
                gdtbLastSiire.Clear()
                Call subdtbSub_To_dtbLastSiire_Syori()

                'データ更新(最終仕入→商品マスター)
                gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ更新中です。"
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                gFrmプリント範囲.CntFP.Refresh()
                ' Clears column flags 0 to 80 on gobjSyohn, so only the flags that
                ' Fnc最終仕入_To_Syohn sets go into the update.
                For intI = 0 To 80
                    gobjSyohn.mbln有効(intI) = False
                Next

                blnRtn = Fnc最終仕入_To_Syohn()
            End If
        End If

        Return (blnRtn)
    End Function

    ''' <summary>
    ''' Writes each gdtbLastSiire row as an update of one product-master record, keyed by company,
    ''' TENPO and JAN. All rows share one transaction, which commits only if every update succeeds.
    ''' </summary>
    Private Function Fnc最終仕入_To_Syohn() As Boolean
        Dim udtSYOHN_TBL As udtSYOHN_Main_TBL
        Dim objTable As clsSYOHN.mclsSYOHN = gobjSyohn
        Dim blnRtn As Boolean = True
        Dim strSQL_W As String
        Dim intTbl_rec, intROW As Integer
        Dim tran As OracleTransaction


        With objTable
            intTbl_rec = gdtbLastSiire.Rows.Count
            ' An empty table exits before any transaction begins, and the function returns False
            ' because no return value was assigned.
            If (intTbl_rec = 0) Then
                Exit Function
            End If

            ' Assigning the transaction to mtrnOracle makes the class's later SQL calls part of
            ' it. Commit or Rollback below ends it.
            tran = mcnnMate.BeginTransaction()
            .mtrnOracle = tran

            For intROW = 0 To intTbl_rec - 1
                Dim drwWORK As DataRow = gdtbLastSiire.Rows(intROW)

                'ヘッダー部
                .sub商品_Clear_All()
                ' The record is read into a local, given its key and audit fields, and then stored
                ' back, because changes to the local would not reach mudtSYOHN(0) otherwise.
                udtSYOHN_TBL = .mudtSYOHN(0)
                udtSYOHN_TBL.mintKAISYA = gintIni会社
                udtSYOHN_TBL.mintTENPO = drwWORK("TENPO")
                udtSYOHN_TBL.mlngCD = drwWORK("JAN")
                udtSYOHN_TBL.mintTNMTNO = gintIni端末
                udtSYOHN_TBL.mstrPGMID = gstrPGMID
                .mudtSYOHN(0) = udtSYOHN_TBL


                '有効フラグの設定
                .mbln有効(SYOHN_Index.C_SIIRE) = True
                ' Together with C_SIIRE above, thirteen columns are enabled. They are set again
                ' for every row after sub商品_Clear_All and match the thirteen values copied below.
                .mbln有効(SYOHN_Index.C_DKINS) = True
                .mbln有効(SYOHN_Index.C_DKIN) = True
                .mbln有効(SYOHN_Index.C_SIIRE1) = True
                .mbln有効(SYOHN_Index.C_UKINS1) = True
                .mbln有効(SYOHN_Index.C_UKIN1) = True
                .mbln有効(SYOHN_Index.C_DKINS1) = True
                .mbln有効(SYOHN_Index.C_DKIN1) = True
                .mbln有効(SYOHN_Index.C_SIIRE2) = True
                .mbln有効(SYOHN_Index.C_UKINS2) = True
                .mbln有効(SYOHN_Index.C_UKIN2) = True
                .mbln有効(SYOHN_Index.C_DKINS2) = True
                .mbln有効(SYOHN_Index.C_DKIN2) = True


                ' Option Strict Off lets these DataRow values convert implicitly. A DBNull in any
                ' of these columns would fail the conversion.
                udtSYOHN_TBL = .mudtSYOHN(0)
                udtSYOHN_TBL.mintSIIRE = drwWORK("SIIRE")
                udtSYOHN_TBL.mdecDKIN = drwWORK("DKIN")
                udtSYOHN_TBL.mdecDKINS = drwWORK("DKINS")
                udtSYOHN_TBL.mintSIIRE1 = drwWORK("SIIRE1")
                udtSYOHN_TBL.mdecDKIN1 = drwWORK("DKIN1")
                udtSYOHN_TBL.mdecDKINS1 = drwWORK("DKINS1")
                udtSYOHN_TBL.mdecUKIN1 = drwWORK("UKIN1")
                udtSYOHN_TBL.mdecUKINS1 = drwWORK("UKINS1")
                udtSYOHN_TBL.mintSIIRE2 = drwWORK("SIIRE2")
                udtSYOHN_TBL.mdecDKIN2 = drwWORK("DKIN2")
                udtSYOHN_TBL.mdecDKINS2 = drwWORK("DKINS2")
                udtSYOHN_TBL.mdecUKIN2 = drwWORK("UKIN2")
                udtSYOHN_TBL.mdecUKINS2 = drwWORK("UKINS2")
                .mudtSYOHN(0) = udtSYOHN_TBL

                'SQL文設定
                strSQL_W = ""
                ' subSYOHN_UpDate_SQL builds the statement into strSQL_W from mudtSYOHN(0) and the
                ' enabled flags, so the string is reset before each call.
                Call .subSYOHN_UpDate_SQL(strSQL_W)

                'SQL文実行
                If (.FncSQL_write_Exec_No(strSQL_W) = False) Then
                    blnRtn = False
                    Exit For
                End If

            Next

        End With

        If (blnRtn) Then
            tran.Commit()

            With gobjCommDB
                ' The logged update count is the table's row count, which equals the rows written
                ' because this branch runs only when all of them succeeded.
                .psbログ出力(gstrPGMID & _
                             ",最終仕入処理 " & _
                             ",開始取得店舗 : " & Format(gobjLastSiire.minttenpo_S, "00000") & _
                             ",終了取得店舗 : " & Format(gobjLastSiire.mintTenpo_E, "00000") & _
                             ",開始範囲日付 : " & Format(gobjLastSiire.mintLDate_S, "00000") & _
                             ",終了範囲日付 : " & Format(gobjLastSiire.mintLDate_E, "00000") & _
                             ",担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者)), "#0") & _
                             ",更新件数 : " & Format(intTbl_rec, "#######0"))
            End With
        Else
            tran.Rollback()
        End If


        ' The finished message is shown after both commit and rollback.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "最終仕入終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        Return blnRtn
    End Function

    ''' <summary>
    ''' Picks a run day and passes it to the gobj格下格上実行 dialog. It always returns True because
    ''' blnRtn is never changed.
    ''' </summary>
    Private Function Fnc格下格上実行処理() As Boolean
        Dim blnRtn As Boolean = True
        Dim intDate As Integer
        Dim dtmWORK As Date = CDate(gFrmプリント範囲.txt日付From.Text)

        '処理年月の設定
        Select Case (mintAutoMode)
            ' The offsets are the mirror of the other jobs. Mode 1 uses the day after the entered
            ' date, and mode 3 uses today before noon and tomorrow from noon on.
            Case 0, 2
                intDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 1
                dtmWORK = dtmWORK.AddDays(1)
                intDate = CInt(Format(dtmWORK, "yyyyMMdd"))
            Case 3
                ' At 1159 the run day is today. At 1200 or later it is tomorrow.
                If (CInt(Format(Now, "HHmm")) < 1200) Then
                    intDate = CInt(Format(Now, "yyyyMMdd"))
                Else
                    intDate = CInt(Format(Now.AddDays(1), "yyyyMMdd"))
                End If
        End Select

        With gobj格下格上実行
            If mintAutoMode = 0 Then
                .PblnAutoRun = True
            Else
                .PblnAutoRun = True
            End If

            .PintRunDate = intDate
            ' ShowDialog is modal, so this function returns only after the dialog closes.
            Call .ShowDialog()
        End With

        Return (blnRtn)
    End Function

    ''' <summary>
    ''' Builds a date window ending on the target day, fetches department totals into
    ''' gdtbBumon_Genka, and then writes each department's cost rate.
    ''' </summary>
    Private Function Fnc部門原価率_Main() As Boolean
        Dim intDate As Integer
        Dim intDate_S As Integer
        Dim blnRtn As Boolean = True
        Dim dtmWORK As Date = CDate(gFrmプリント範囲.txt日付From.Text)

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = "部門原価率作成処理"
            .CntHP.mcntHP_Disp()
        End With

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ取得中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


        '範囲日付の設定
        Select Case (mintAutoMode)
            ' The end day follows the same mode rules as Fnc最終仕入処理.
            Case 0, 1
                intDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 2
                dtmWORK = dtmWORK.AddDays(-1)
                intDate = CInt(Format(dtmWORK, "yyyyMMdd"))
            Case 3
                If (CInt(Format(Now, "HHmm")) < 1200) Then
                    intDate = CInt(Format(Now.AddDays(-1), "yyyyMMdd"))
                Else
                    intDate = CInt(Format(Now, "yyyyMMdd"))
                End If
        End Select

        '開始更新日付の設定
        dtmWORK = CDate(Format(intDate, "0000/00/00"))
        ' The window goes back gintINI部門原価率 whole months. With a setting of 3, an end day of May
        ' 31 gives a start of Feb 28 or 29, because AddMonths moves the day back to the last day
        ' of a shorter month. The settings 91 and 92 choose special fetches in Fnc部門データ取得, and
        ' neither uses this start value. The log still shows it.
        dtmWORK = dtmWORK.AddMonths(gintINI部門原価率 * -1)
        intDate_S = CInt(Format(dtmWORK, "yyyyMMdd"))

        gdtbMain.Clear()
        '部門データ取得
        If (Fnc部門データ取得(intDate_S, intDate) = True) Then
            '処理
            If (Fnc部門原価率設定() = True) Then
                '成功時、ログの出力
                With gobjCommDB
                    .psbログ出力(gstrPGMID & _
                                ",部門原価率作成処理 " & _
                                ",開始範囲日付 : " & Format(intDate_S, "00000") & _
                                ",終了範囲日付 : " & Format(intDate, "00000") & _
                                ",担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者)), "#0"))
                End With
            Else
                ' Only a failed master update gives False. A fetch that finds no data or is
                ' cancelled skips the update and the log, and blnRtn stays True.
                blnRtn = False
            End If
        End If


        ' This message is shown in every outcome.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "部門原価率作成終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        Return blnRtn
    End Function

    ''' <summary>
    ''' Turns each gdtbBumon_Genka row into a cost rate of DKEI divided by UKEI times 100, capped at
    ''' 100, and writes it through gobjBUMON in one transaction.
    ''' </summary>
    Private Function Fnc部門原価率設定() As Boolean
        Dim blnRtn As Boolean = True

        '部門マスター更新処理
        Dim _部門 As Integer
        Dim _Genka As Decimal
        Dim _Dkei As Decimal
        Dim _Ukei As Decimal
        Dim intI As Integer
        ' An empty table makes the last index -1, so the loop does not run and an empty
        ' transaction is committed with a True result.
        Dim intROW As Integer = gdtbBumon_Genka.Rows.Count - 1
        Dim tran As OracleTransaction

        With gobjBUMON
            tran = mcnnMate.BeginTransaction()
            .mtrnOracle = tran
            .gintBumon_Send = gintSBumon_Send

            For intI = 0 To intROW
                Dim drwWORK As DataRow = gdtbBumon_Genka.Rows(intI)
                _部門 = CInt(drwWORK("BUMON"))
                _Dkei = CDec(drwWORK("DKEI"))
                _Ukei = CDec(drwWORK("UKEI"))
                .sub部門_Clear_All()
                .mudtBUMON(0).mintKAISYA = gintIni会社
                .mudtBUMON(0).mintCD = _部門
                ' If either total is below 1, the rate is 0. This also keeps a zero UKEI out of
                ' the division.
                If (_Dkei < 1) Or (_Ukei < 1) Then
                    .mudtBUMON(0).mdecGENKARITU = 0
                Else
                    ' DKEI 7000 with UKEI 10000 gives 70. DKEI 12000 with UKEI 10000 gives 120,
                    ' which is cut to 100.
                    _Genka = (_Dkei / _Ukei) * 100
                    If (_Genka > 100) Then
                        _Genka = 100
                    End If
                    .mudtBUMON(0).mdecGENKARITU = _Genka
                End If
                .mudtBUMON(0).mintTNMTNO = gintIni端末
                .mudtBUMON(0).mstrPGMID = gstrPGMID
                If (.Fnc原価率セット() = False) Then
                    blnRtn = False
                    Exit For
                End If
            Next
        End With

        If (blnRtn) Then
            ' One commit covers every department, so a failed Fnc原価率セット leaves no rate changed.
            tran.Commit()
        Else
            tran.Rollback()
        End If

        Return (blnRtn)

    End Function

    ''' <summary>
    ''' Opens gFrm集計明細 for the single day intDate_E with total-level items requested, and sums its
    ''' TOT1_ columns into gdtbBumon_Genka. It returns False when the user cancels or no rows come
    ''' back.
    ''' </summary>
    Private Function Fnc部門データ取得_91(ByVal intDate_E As Integer) As Boolean
        Dim blnRtn As Boolean = True
        With gFrm集計明細
            Call .subPara_new()
            .gintDataTableNo = 1    'テーブル取得選択(1:時間帯別売上データ)
            .gintBaraType = C_バラ       '0:すべて 1:売単位 2:仕入単位
            .gblnFrmDisp = True    '画面から呼ばれた時に、True(Else False)

            .gintTanaDate = 0

            .gPara基本(E_基本.C_集計).intGroup = 0
            ' From and To are both the end day, so one day is requested.
            .gPara基本(E_基本.日付).lngFrom = intDate_E
            .gPara基本(E_基本.日付).lngTo = intDate_E
            ' blnWhereFlag is False here but True in Fnc部門データ取得_Else.
            .gPara基本(E_基本.日付).blnWhereFlag = False

            '合計指定
            .gPara取得(E_取得.Cマスター表示座標).blnGetFlag = True
            ' Each requested item is flagged for fetch and given intTotal41 = 1.
            .gPara取得(E_取得.Cマスター表示座標).intTotal41 = 1

            .gPara取得(E_取得.C粗利SG金額).blnGetFlag = True
            .gPara取得(E_取得.C粗利SG金額).intTotal41 = 1

            .gPara取得(E_取得.U売上個数).blnGetFlag = True
            .gPara取得(E_取得.U売上個数).intTotal41 = 1

            .gPara取得(E_取得.D売価金額).blnGetFlag = True
            .gPara取得(E_取得.D売価金額).intTotal41 = 1

            .gPara取得(E_取得.U売上金額).blnGetFlag = True
            .gPara取得(E_取得.U売上金額).intTotal41 = 1

            .gPara取得(E_取得.C売上年月日).blnGetFlag = True

            '明細指定
            .gPara明細(E_明細.客数).blnGetFlag = True
            .gPara明細(E_明細.D決済高).blnGetFlag = True
            .gPara明細(E_明細.U売上高).blnGetFlag = True

            Call .ShowDialog()

            ' gblnCancel and gudtOutTable_1 are read only after the modal dialog closes.
            If (.gblnCancel = False) Then
                If (.gudtOutTable_1.Rows.Count = 0) Then
                    gobjCommDB.psbログ出力(gstrPGMID & ",部門原価率処理 対象データありませんでした。")
                    blnRtn = False
                Else
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = "部門原価率データ集計中です。"
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gFrmプリント範囲.CntFP.Refresh()
                    Call subdtbData_To_gdtbBumon_Genka_Syori91()
                End If
            Else
                gobjCommDB.psbログ出力(gstrPGMID & ",部門原価率処理　中止されました。")
                blnRtn = False
            End If

        End With
        Return blnRtn
    End Function

    ''' <summary>
    ''' Steps the progress bar through gudtOutTable_1 and adds each row into gdtbBumon_Genka.
    ''' </summary>
    Private Sub subdtbData_To_gdtbBumon_Genka_Syori91()
        Dim intI As Integer
        Dim intMax As Integer

        With gFrm集計明細
            'プログレスー表示設定
            gFrmプリント範囲.CntFP.mcntFPintPbar(0) = .gudtOutTable_1.Rows.Count - 1

            intMax = .gudtOutTable_1.Rows.Count
            For intI = 0 To intMax - 1
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intI
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                Call subRowData_Bumon_Genka91(.gudtOutTable_1.Rows(intI))
            Next
        End With

    End Sub

    ''' <summary>
    ''' Adds one result row's TOT1_ totals into the gdtbBumon_Genka row for its GBUMON department,
    ''' and creates that row on first sight.
    ''' </summary>
    Private Sub subRowData_Bumon_Genka91(ByVal dROW As DataRow)
        Dim _row As DataRow

        Dim _parmary(0) As Object
        Dim _部門 As Integer
        _部門 = CInt(dROW("GBUMON"))
        _parmary(0) = _部門
        ' Rows.Find needs gdtbBumon_Genka to have BUMON as its primary key, or it throws. A
        ' missing key returns Nothing.
        _row = gdtbBumon_Genka.Rows.Find(_parmary)

        If (_row Is Nothing) Then
            _row = gdtbBumon_Genka.NewRow()
            _row("BUMON") = _部門
            _row("KOSU") = CDec(dROW("TOT1_KOSU"))
            _row("DKEI") = CDec(dROW("TOT1_DKEI"))
            _row("UKEI") = CDec(dROW("TOT1_UKEI"))
            gdtbBumon_Genka.Rows.Add(_row)
        Else
            ' Two rows for the same department with TOT1_DKEI 100 and 250 leave one row with DKEI
            ' 350. CDec throws on DBNull, so these columns must hold values.
            _row("KOSU") = CDec(_row("KOSU")) + CDec(dROW("TOT1_KOSU"))
            _row("DKEI") = CDec(_row("DKEI")) + CDec(dROW("TOT1_DKEI"))
            _row("UKEI") = CDec(_row("UKEI")) + CDec(dROW("TOT1_UKEI"))
        End If

    End Sub
    ''' <summary>
    ''' Uses gobj日付管理 with the period start setting and closing day to find the start day of the
    ''' year period that contains intDate_E. It then runs the single-day fetch for the day before
    ''' that start and the range fetch from the start to intDate_E, both adding into the same table.
    ''' </summary>
    Private Function Fnc部門データ取得_92(ByVal intDate_E As Integer) As Boolean
        Dim blnRtn As Boolean = True


        '集計処理
        Dim dtmWORK_Date As Date
        Dim intDate_S As Integer
        Dim intDate As Integer
        Dim objMAT As cls共通.mCls日付管理

        'クラスの初期処理

        objMAT = gobj日付管理
        ' gobj日付管理 is a shared object, so these settings stay on it after this call.
        objMAT.mint期首 = gint期首
        objMAT.mint締日 = gint締日
        objMAT.mintStartDate = intDate_E
        objMAT.mintEndDate = intDate_E
        objMAT.Fnc日付範囲取得()
        objMAT.Fnc年月範囲取得()
        ' mintStart年日付 is read after both range calls have run on the end day.
        intDate_S = objMAT.mintStart年日付
        dtmWORK_Date = CDate(Format(intDate_S, "0000/00/00"))
        ' Steps back one calendar day from the period start through a Date, so month and year
        ' boundaries are handled.
        dtmWORK_Date = dtmWORK_Date.AddDays(-1)
        intDate = CInt(Format(dtmWORK_Date, "yyyyMMdd"))


        ' If the single-day fetch fails, the range fetch is skipped. Either failure returns False.
        If Fnc部門データ取得_91(intDate) Then
            If Fnc部門データ取得_Else(intDate_S, intDate_E) = False Then
                blnRtn = False
                Exit Function
            End If
        Else
            blnRtn = False
            Exit Function
        End If

        Return blnRtn
    End Function

    ''' <summary>
    ''' Clears gdtbBumon_Genka once, then chooses the fetch by gintINI部門原価率. Setting 92 can add two
    ''' fetches into the same table because the clear happens only here.
    ''' </summary>
    Private Function Fnc部門データ取得(ByVal intDate_S As Integer, ByVal intDate_E As Integer) As Boolean
        Dim blnRtn As Boolean = True

        gdtbBumon_Genka.Clear()

        Select Case (gintINI部門原価率)
            Case 91
                blnRtn = Fnc部門データ取得_91(intDate_E)
            Case 92
                blnRtn = Fnc部門データ取得_92(intDate_E)
            Case Else
                blnRtn = Fnc部門データ取得_Else(intDate_S, intDate_E)
        End Select

        Return blnRtn
    End Function
    ''' <summary>
    ''' Opens gFrm集計明細 for intDate_S to intDate_E with the S仕入金額 item requested, and sums its SIR_
    ''' columns into gdtbBumon_Genka. It returns False when the user cancels or no rows come back.
    ''' </summary>
    Private Function Fnc部門データ取得_Else(ByVal intDate_S As Integer, ByVal intDate_E As Integer) As Boolean
        Dim blnRtn As Boolean = True

        With gFrm集計明細
            Call .subPara_new()
            .gintDataTableNo = 1    'テーブル取得選択(1:時間帯別売上データ)
            .gintBaraType = C_バラ       '0:すべて 1:売単位 2:仕入単位
            .gblnFrmDisp = True    '画面から呼ばれた時に、True(Else False)

            .gintTanaDate = 0

            .gPara基本(E_基本.C_集計).intGroup = 0
            .gPara基本(E_基本.日付).lngFrom = intDate_S
            .gPara基本(E_基本.日付).lngTo = intDate_E
            ' With the flag True, the dialog is given the full range from intDate_S to intDate_E.
            .gPara基本(E_基本.日付).blnWhereFlag = True

            'item指定
            .gPara取得(E_取得.S仕入金額).blnGetFlag = True

            '明細指定
            .gPara明細(E_明細.客数).blnGetFlag = True
            .gPara明細(E_明細.D決済高).blnGetFlag = True
            .gPara明細(E_明細.U売上高).blnGetFlag = True

            Call .ShowDialog()

            If (.gblnCancel = False) Then
                If (.gudtOutTable_1.Rows.Count = 0) Then
                    gobjCommDB.psbログ出力(gstrPGMID & ",部門原価率処理 対象データありませんでした。")
                    blnRtn = False
                Else
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = "部門原価率データ集計中です。"
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gFrmプリント範囲.CntFP.Refresh()
                    ' Rows are added to gdtbBumon_Genka without clearing it first, so results from
                    ' an earlier fetch in the same run stay.
                    Call subdtbData_To_gdtbBumon_Genka_Syori()
                End If
            Else
                gobjCommDB.psbログ出力(gstrPGMID & ",部門原価率処理　中止されました。")
                blnRtn = False
            End If

        End With

        Return blnRtn
    End Function

    ''' <summary>
    ''' Same progress and loop as the TOT1_ version, but each row goes to subRowData_Bumon_Genka.
    ''' </summary>
    Private Sub subdtbData_To_gdtbBumon_Genka_Syori()
        Dim intI As Integer
        Dim intMax As Integer

        With gFrm集計明細
            'プログレスー表示設定
            gFrmプリント範囲.CntFP.mcntFPintPbar(0) = .gudtOutTable_1.Rows.Count - 1

            intMax = .gudtOutTable_1.Rows.Count
            For intI = 0 To intMax - 1
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intI
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                Call subRowData_Bumon_Genka(.gudtOutTable_1.Rows(intI))
            Next
        End With

    End Sub

    ''' <summary>
    ''' Adds one result row's SIR_ totals into its department's gdtbBumon_Genka row, using the same
    ''' Find, create or add rules as subRowData_Bumon_Genka91.
    ''' </summary>
    Private Sub subRowData_Bumon_Genka(ByVal dROW As DataRow)
        Dim _row As DataRow

        Dim _parmary(0) As Object
        Dim _部門 As Integer
        _部門 = CInt(dROW("GBUMON"))
        _parmary(0) = _部門
        _row = gdtbBumon_Genka.Rows.Find(_parmary)

        If (_row Is Nothing) Then
            _row = gdtbBumon_Genka.NewRow()
            _row("BUMON") = _部門
            ' The SIR_ columns fill the same KOSU, DKEI and UKEI fields that the TOT1_ columns
            ' fill in the setting 91 path, so Fnc部門原価率設定 reads both the same way.
            _row("KOSU") = CDec(dROW("SIR_KOSU"))
            _row("DKEI") = CDec(dROW("SIR_DKEI"))
            _row("UKEI") = CDec(dROW("SIR_UKEI"))
            gdtbBumon_Genka.Rows.Add(_row)
        Else
            _row("KOSU") = CDec(_row("KOSU")) + CDec(dROW("SIR_KOSU"))
            _row("DKEI") = CDec(_row("DKEI")) + CDec(dROW("SIR_DKEI"))
            _row("UKEI") = CDec(_row("UKEI")) + CDec(dROW("SIR_UKEI"))
        End If

    End Sub

End Class

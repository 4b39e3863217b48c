' Part of the mFrmSK0722 form that runs its batch steps. It works out a run date as an eight-digit
' yyyyMMdd integer, from the print-range form's From date or from the clock, and passes it to the
' rank update and DM setting dialogs. It defines the in-memory DataTables the main processing
' fills, then folds each row of the summary-detail form's output table into gdtbMain, keyed by
' store and product code, and in one mode also into gdtbMainSub. It also applies reserved prices
' from BAIHN_TAX to SYOHN inside one Oracle transaction. The table builders must run before the
' aggregation, because Rows.Find needs their primary keys and the summing relies on their zero
' defaults.
Option Strict Off
Option Explicit On

Imports NnsTextBox
Imports System.Data.OracleClient

Imports SK0722.ModSK0722_Main
Imports SK1091
Imports SK1092
Imports SK1093

Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

    '========================================================================================
    '   機能      : ランクマスター新規作成・更新処理
    '
    '   返り      :   True  = 正常終了  False = 異常終了
    '========================================================================================
    Private Function Fnc顧客ランク自動更新処理() As Boolean

        '戻り値
        Fnc顧客ランク自動更新処理 = True

        ' Throws if the From text is not a valid date, even in mode 3, where only the clock
        ' decides the run date.
        Dim w_dtDateFrom As Date = CType(gFrmプリント範囲.txt日付From.Text, Date)
        ' Receives the run date as a yyyyMMdd integer. A mintAutoMode outside 0 to 3 leaves it at
        ' 0.
        Dim w_intGetDate As Integer

        '更新日 設定
        '------------------------------------------------------
        Select Case mintAutoMode
            ' Modes 0 and 1 use the From date as typed, with the slashes removed, so yyyy/MM/dd
            ' becomes the integer yyyyMMdd through Option Strict Off conversion.
            Case 0, 1
                w_intGetDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            ' Mode 2 builds the rank for the day before the From date.
            Case 2
                '1日前に戻す
                w_dtDateFrom = w_dtDateFrom.AddDays(-1)
                w_intGetDate = Format(w_dtDateFrom, "yyyyMMdd")
            ' Mode 3 follows the clock. At 11:59 HHmm is 1159, below 1200, so yesterday's date is
            ' used. At 12:00 it is 1200, so today's date is used.
            Case 3
                '実行日時が12時前なら1日前のランクを作成
                If CInt(Format(Now, "HHmm")) < 1200 Then
                    '1日前に戻す
                    w_intGetDate = Format(Now.AddDays(-1), "yyyyMMdd")
                Else
                    w_intGetDate = Format(Now, "yyyyMMdd")
                End If
        End Select

        ' Only values 1 and 2 open a dialog. Any other value skips the rank update. The function
        ' returns True in every case, because its result is never set to False.
        Select Case gintKMF_RANK_UP_Go
            ' Option 1 also passes the store range from the print-range form, so both store texts
            ' must parse as integers or CType throws.
            Case 1
                With gobjランク自動更新
                    .PblnAutoRun = True
                    .PintRunDate = w_intGetDate
                    .PintTenpo_S = CType(gFrmプリント範囲.txt店舗From.Text, Integer)
                    .PintTenpo_E = CType(gFrmプリント範囲.txt店舗To.Text, Integer)

                    ' The properties are set before ShowDialog. ShowDialog is modal, so control
                    ' returns here only after the dialog closes and the update has run.
                    .ShowDialog()

                End With
            ' Option 2 passes only the run date; this dialog gets no store range.
            Case 2
                With gobjランク自動更新２
                    .PblnAutoRun = True
                    .PintRunDate = w_intGetDate

                    .ShowDialog()

                End With

        End Select


    End Function


    ''' <summary>
    ''' Uses the same date rules as the rank update, then runs an SK1093 form modally with that
    ''' date. The result is always True.
    ''' </summary>
    Private Function Fnc顧客企画DM送付設定処理() As Boolean

        '戻り値
        Fnc顧客企画DM送付設定処理 = True

        Dim w_dtDateFrom As Date = CType(gFrmプリント範囲.txt日付From.Text, Date)
        Dim w_intGetDate As Integer

        '更新日 設定
        '------------------------------------------------------
        Select Case mintAutoMode
            ' These date cases match Fnc顧客ランク自動更新処理: the From date as typed, the day before it, or
            ' a date chosen by the noon cutoff.
            Case 0, 1
                w_intGetDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            Case 2
                '1日前に戻す
                w_dtDateFrom = w_dtDateFrom.AddDays(-1)
                w_intGetDate = Format(w_dtDateFrom, "yyyyMMdd")
            Case 3
                '実行日時が12時前なら1日前の日付で処理
                If CInt(Format(Now, "HHmm")) < 1200 Then
                    '1日前に戻す
                    w_intGetDate = Format(Now.AddDays(-1), "yyyyMMdd")
                Else
                    w_intGetDate = Format(Now, "yyyyMMdd")
                End If
        End Select

        Dim objSK1093 As SK1093.mFrmSK1093

        ' A new instance is made for each call and disposed right after it closes, so no form
        ' state carries between runs. The rank dialogs, by contrast, are reused objects held in
        ' the gobjランク自動更新 fields.
        objSK1093 = New SK1093.mFrmSK1093

        With objSK1093
            .PblnAutoRun = True
            .PintRunDate = w_intGetDate
            .ShowDialog()
            .Dispose()

        End With


    End Function

    '========================================================================================
    '   機能      : メイン処理で使用するデータテーブルを作成する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subMainDataTable_Set()

        ' Two elements because the primary key is the pair TENPO, CD. Rows.Find later takes its
        ' values in this same order.
        Dim dataCol(1) As DataColumn

        ' Clear removes rows only. The columns added below must not exist yet, so this builder
        ' expects a table with no columns and would fail on duplicate names if run twice on the
        ' same table.
        gdtbMain.Clear()

        '##########################################
        'テーブル作成
        '========================================================================================
        dataCol(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))         '店舗
        dataCol(1) = gdtbMain.Columns.Add("CD", GetType(Long))               '商品CD
        gdtbMain.PrimaryKey = dataCol

        ' Key defaults of 0 keep a NewRow valid before its key values are assigned.
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("CD").DefaultValue = 0

        gdtbMain.Columns.Add("FLAG", GetType(Boolean))                       '本明細書作成対象商品フラグ
        gdtbMain.Columns.Add("ZKOSU", GetType(Decimal))                          '売上点数
        gdtbMain.Columns.Add("ZDKEI", GetType(Decimal))                          '売上売価金額
        gdtbMain.Columns.Add("ZUKEI", GetType(Decimal))                          '売上下代金額

        ' The zero defaults matter: subMain_Insert adds onto ZKOSU, ZDKEI and ZUKEI of a fresh
        ' NewRow, and CDec would throw on DBNull without them.
        gdtbMain.Columns("FLAG").DefaultValue = False                        '本明細書作成フラグ
        gdtbMain.Columns("ZKOSU").DefaultValue = 0
        gdtbMain.Columns("ZDKEI").DefaultValue = 0
        gdtbMain.Columns("ZUKEI").DefaultValue = 0

    End Sub
    '========================================================================================
    '   機能      : メイン処理で使用するセルフ在庫データテーブルを作成する
    '
    '   返り      : 
    '========================================================================================
    Private Sub SubMainSubDataTable_Set()

        ' Same schema as gdtbMain. This table keeps the per-store breakdown when store codes are
        ' folded to 0 in gdtbMain.
        Dim dataCol(1) As DataColumn

        gdtbMainSub.Clear()

        '##########################################
        'テーブル作成
        '========================================================================================
        dataCol(0) = gdtbMainSub.Columns.Add("TENPO", GetType(Integer))         '店舗
        dataCol(1) = gdtbMainSub.Columns.Add("CD", GetType(Long))               '商品CD
        gdtbMainSub.PrimaryKey = dataCol

        gdtbMainSub.Columns("TENPO").DefaultValue = 0
        gdtbMainSub.Columns("CD").DefaultValue = 0

        gdtbMainSub.Columns.Add("FLAG", GetType(Boolean))                       '本明細書作成対象商品フラグ
        gdtbMainSub.Columns.Add("ZKOSU", GetType(Decimal))                          '売上点数
        gdtbMainSub.Columns.Add("ZDKEI", GetType(Decimal))                          '売上売価金額
        gdtbMainSub.Columns.Add("ZUKEI", GetType(Decimal))                          '売上下代金額

        ' As in gdtbMain, zero defaults let subMainSub_Insert add onto a new row.
        gdtbMainSub.Columns("FLAG").DefaultValue = False                        '本明細書作成フラグ
        gdtbMainSub.Columns("ZKOSU").DefaultValue = 0
        gdtbMainSub.Columns("ZDKEI").DefaultValue = 0
        gdtbMainSub.Columns("ZUKEI").DefaultValue = 0
    End Sub
    '========================================================================================
    '   機能      : 売上データから在庫マスタとラスト仕入マスターに更新する日付の
    '               商品コードをセットする
    '
    '   返り      : 
    '========================================================================================
    Private Sub subLastSiire_Set()

        ' The key is TENPO plus a column named JAN, not CD, so lookups must pass store then JAN.
        Dim dataCol(1) As DataColumn

        gdtbLastSiire.Clear()

        'テーブル作成
        dataCol(0) = gdtbLastSiire.Columns.Add("TENPO", GetType(Integer))         '店舗
        dataCol(1) = gdtbLastSiire.Columns.Add("JAN", GetType(Long))               '商品CD
        gdtbLastSiire.PrimaryKey = dataCol

        gdtbLastSiire.Columns("TENPO").DefaultValue = 0
        gdtbLastSiire.Columns("JAN").DefaultValue = 0

        ' Three parallel groups of supplier and amount columns (no suffix, 1 and 2) follow, each
        ' defaulting to 0 below.
        gdtbLastSiire.Columns.Add("SIIRE", GetType(Integer))                       'マスター仕入先
        gdtbLastSiire.Columns.Add("DKIN", GetType(Decimal))                          '返品売価金額
        gdtbLastSiire.Columns.Add("DKINS", GetType(Decimal))                          '返品下代金額
        gdtbLastSiire.Columns.Add("UKIN", GetType(Decimal))                          '売上売価金額
        gdtbLastSiire.Columns.Add("UKINS", GetType(Decimal))                          '売上下代金額

        gdtbLastSiire.Columns.Add("SIIRE1", GetType(Integer))                       'マスター仕入先
        gdtbLastSiire.Columns.Add("DKIN1", GetType(Decimal))                          '返品売価金額
        gdtbLastSiire.Columns.Add("DKINS1", GetType(Decimal))                          '返品下代金額
        gdtbLastSiire.Columns.Add("UKIN1", GetType(Decimal))                          '売上売価金額
        gdtbLastSiire.Columns.Add("UKINS1", GetType(Decimal))                          '売上下代金額

        gdtbLastSiire.Columns.Add("SIIRE2", GetType(Integer))                       'マスター仕入先
        gdtbLastSiire.Columns.Add("DKIN2", GetType(Decimal))                          '返品売価金額
        gdtbLastSiire.Columns.Add("DKINS2", GetType(Decimal))                          '返品下代金額
        gdtbLastSiire.Columns.Add("UKIN2", GetType(Decimal))                          '売上売価金額
        gdtbLastSiire.Columns.Add("UKINS2", GetType(Decimal))                          '売上下代金額

        ' Every non-key column defaults to 0, so new rows can be summed into directly.
        gdtbLastSiire.Columns("SIIRE").DefaultValue = 0
        gdtbLastSiire.Columns("DKIN").DefaultValue = 0
        gdtbLastSiire.Columns("DKINS").DefaultValue = 0
        gdtbLastSiire.Columns("UKIN").DefaultValue = 0
        gdtbLastSiire.Columns("UKINS").DefaultValue = 0

        gdtbLastSiire.Columns("SIIRE1").DefaultValue = 0
        gdtbLastSiire.Columns("DKIN1").DefaultValue = 0
        gdtbLastSiire.Columns("DKINS1").DefaultValue = 0
        gdtbLastSiire.Columns("UKIN1").DefaultValue = 0
        gdtbLastSiire.Columns("UKINS1").DefaultValue = 0

        gdtbLastSiire.Columns("SIIRE2").DefaultValue = 0
        gdtbLastSiire.Columns("DKIN2").DefaultValue = 0
        gdtbLastSiire.Columns("DKINS2").DefaultValue = 0
        gdtbLastSiire.Columns("UKIN2").DefaultValue = 0
        gdtbLastSiire.Columns("UKINS2").DefaultValue = 0

    End Sub

    '========================================================================================
    '   機能      : 予約売価取得テーブルを作成
    '========================================================================================
    Private Sub subdtbBAIHN_Set()

        ' Three-column key of store, product code and JAN. CD is Integer here, whereas the other
        ' tables type product codes as Long.
        Dim dataCol(2) As DataColumn

        mdtbBAIHN.Clear()

        'テーブル作成
        dataCol(0) = mdtbBAIHN.Columns.Add("TENPO", GetType(Integer))        '店舗
        dataCol(1) = mdtbBAIHN.Columns.Add("CD", GetType(Integer))           '商品CD
        dataCol(2) = mdtbBAIHN.Columns.Add("JAN", GetType(Long))         'JAN
        mdtbBAIHN.PrimaryKey = dataCol

        mdtbBAIHN.Columns("TENPO").DefaultValue = 0
        mdtbBAIHN.Columns("CD").DefaultValue = 0
        mdtbBAIHN.Columns("JAN").DefaultValue = 0

        mdtbBAIHN.Columns.Add("UKINS", GetType(Decimal))              '売価下代金額
        mdtbBAIHN.Columns.Add("UKIN", GetType(Decimal))               '売上売価金額
        mdtbBAIHN.Columns.Add("DKINS", GetType(Decimal))              '返品下代金額
        mdtbBAIHN.Columns.Add("DKIN", GetType(Decimal))               '返品売価金額

        ' Zero defaults let price amounts be added to new rows without null checks.
        mdtbBAIHN.Columns("UKINS").DefaultValue = 0
        mdtbBAIHN.Columns("UKIN").DefaultValue = 0
        mdtbBAIHN.Columns("DKINS").DefaultValue = 0
        mdtbBAIHN.Columns("DKIN").DefaultValue = 0

    End Sub

    '========================================================================================
    '   機能      : 部門別原価処理にて使用するデータテーブルを作成する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subgdtbBumon_Genka_Set()

        ' Single-column key, so there is one row per department.
        Dim dataCol(0) As DataColumn

        gdtbBumon_Genka.Clear()

        '##########################################
        'テーブル作成
        '========================================================================================
        dataCol(0) = gdtbBumon_Genka.Columns.Add("BUMON", GetType(Integer))         '部門
        gdtbBumon_Genka.PrimaryKey = dataCol

        gdtbBumon_Genka.Columns("BUMON").DefaultValue = 0

        gdtbBumon_Genka.Columns.Add("KOSU", GetType(Decimal))                          '点数
        gdtbBumon_Genka.Columns.Add("DKEI", GetType(Decimal))                          '売価金額
        gdtbBumon_Genka.Columns.Add("UKEI", GetType(Decimal))                          '下代金額

        ' Zero defaults let department totals be accumulated without null checks.
        gdtbBumon_Genka.Columns("KOSU").DefaultValue = 0
        gdtbBumon_Genka.Columns("DKEI").DefaultValue = 0
        gdtbBumon_Genka.Columns("UKEI").DefaultValue = 0

    End Sub
    '========================================================================================
    '   機能      : 集計明細データを使用する処理データテーブルに格納する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subdtbData_To_dtbMain_Syori()

        Dim intRow As Integer
        Dim frm As Frm集計明細.mFrm集計明細


        frm = gFrm集計明細
        ' The progress maximum is the last row index. A 10-row table sets 9 and the loop reports 0
        ' to 9; an empty table sets -1 and the loop does not run.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = frm.gudtOutTable_1.Rows.Count - 1

        For intRow = 0 To frm.gudtOutTable_1.Rows.Count - 1

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intRow
            ' Refreshes the progress display before each row is processed.
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            ' Each summary row is folded in by subRowData_Syori, in table order.
            subRowData_Syori(frm.gudtOutTable_1.Rows(intRow))
        Next

        ' Only drops the local reference; gFrm集計明細 itself stays alive.
        frm = Nothing


    End Sub


    '========================================================================================
    '   機能      : 集計明細の1行分のデータをメインデータテーブルに集計する処理
    '
    '   返り      : 
    '========================================================================================
    Private Sub subRowData_Syori(ByVal dROW As DataRow)

        Dim w_ROW As DataRow

        Dim w_intTenpo As Integer
        Dim w_lngCD As Long
        Dim w_obj(1) As Object

        ' When gintSyohnTenpoLock is non-zero, every store is folded to store 0. Rows for (5, 100)
        ' and (7, 100) then land in one (0, 100) row, and their totals add up.
        If gintSyohnTenpoLock = 0 Then
            w_intTenpo = dROW.Item("GTENPO")
        Else
            w_intTenpo = 0
        End If

        ' GSYOHN must convert to Long; a DBNull value throws here.
        w_lngCD = dROW.Item("GSYOHN")
        ' The order must match the primary key: TENPO, then CD.
        w_obj(0) = w_intTenpo
        w_obj(1) = w_lngCD

        ' Find uses the composite primary key set in subMainDataTable_Set. Without that key it
        ' throws MissingPrimaryKeyException.
        w_ROW = gdtbMain.Rows.Find(w_obj)
        If w_ROW Is Nothing Then  '新規データ登録

            ' First time this key is seen: the row is created, checked and given its first totals.
            subMain_Insert(w_intTenpo, w_lngCD, dROW)

        Else  '加算更新

            ' The key already exists, so the row's totals are added onto the found row.
            subMain_Update(w_ROW, dROW)

        End If

        '自計の時 かつ 在庫計算の時は自計の暖簾分けの処理を行う
        If gintSyohnTenpoLock <> 0 AndAlso gintSyohnTenpoLock_Zaiko = 1 Then

            'データテーブルに設定する
            w_intTenpo = dROW.Item("GTENPO")
            ' Here the real store from the row is kept, so gdtbMainSub holds per-store totals next
            ' to the folded totals in gdtbMain. In the example above it gets separate (5, 100) and
            ' (7, 100) rows.
            w_lngCD = dROW.Item("GSYOHN")
            w_obj(0) = w_intTenpo
            w_obj(1) = w_lngCD

            w_ROW = gdtbMainSub.Rows.Find(w_obj)
            If w_ROW Is Nothing Then  '新規データ登録

                subMainSub_Insert(w_intTenpo, w_lngCD, dROW)

            Else  '加算更新

                subMainsub_Update(w_ROW, dROW)

            End If

        End If


    End Sub

    '========================================================================================
    '   機能      : 新規データをメインデータテーブルに登録する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subMain_Insert(ByVal intTenpo As Integer, ByVal lngCD As Long, ByVal drow As DataRow)

        Dim w_Row As DataRow

        ' NewRow applies the column defaults, so FLAG starts False and the totals start at 0.
        w_Row = gdtbMain.NewRow

        '主キーのデータをセットする
        w_Row("TENPO") = intTenpo
        w_Row("CD") = lngCD

        'FLAG情報にDB情報を保存する

        With gobjSyohn
            ' gobjSyohn is loaded with company, store and code before fncSyohn_Check, and its
            ' result goes into FLAG. When stores are folded, intTenpo is 0 here.
            .mintKaisya = gintIni会社
            .mintTenpo = intTenpo
            .mlngCd = lngCD
            w_Row("FLAG") = .fncSyohn_Check()                      '終売チェック
        End With

        'データの加算を行う
        subMain_Update(w_Row, drow)

        ' The row is added only after its key and totals are filled. Rows.Add enforces the primary
        ' key, which the caller's Find has just shown to be free.
        gdtbMain.Rows.Add(w_Row)

    End Sub

    '========================================================================================
    '   機能      : 検索データをメインデータテーブルを加算する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subMain_Update(ByVal Findrow As DataRow, ByVal drow As DataRow)

        ' Adds the row's TOT1 totals. An existing ZKOSU of 3 plus a TOT1_KOSU of 2 gives 5. New
        ' rows start from the 0 defaults, and found rows from their running totals.
        Findrow("ZKOSU") = CDec(Findrow("ZKOSU")) + CDec(drow("TOT1_KOSU"))
        Findrow("ZDKEI") = CDec(Findrow("ZDKEI")) + CDec(drow("TOT1_DKEI"))
        Findrow("ZUKEI") = CDec(Findrow("ZUKEI")) + CDec(drow("TOT1_UKEI"))

    End Sub

    '========================================================================================
    '   機能      : 新規データをセルフ在庫メインデータテーブルに登録する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subMainSub_Insert(ByVal intTenpo As Integer, ByVal lngCD As Long, ByVal drow As DataRow)

        Dim w_Row As DataRow

        w_Row = gdtbMainSub.NewRow

        '主キーのデータをセットする
        w_Row("TENPO") = intTenpo
        w_Row("CD") = lngCD

        'FLAG情報にDB情報を保存する

        With gobjSyohn
            ' The check runs with mintSyohnTenpoLock at 0, so it sees the real store. The field is
            ' then set to 1, whatever it held before.
            .mintSyohnTenpoLock = 0
            .mintKaisya = gintIni会社
            .mintTenpo = intTenpo
            .mlngCd = lngCD
            w_Row("FLAG") = .fncSyohn_Check()                      '終売チェック
            .mintSyohnTenpoLock = 1
        End With

        'データの加算を行う
        subMainsub_Update(w_Row, drow)

        ' Added after the totals are set. The caller's Find on gdtbMainSub showed this key is
        ' free.
        gdtbMainSub.Rows.Add(w_Row)

    End Sub
    '========================================================================================
    '   機能      : 検索データをセルフ在庫メインデータテーブルを加算する
    '
    '   返り      : 
    '========================================================================================
    Private Sub subMainsub_Update(ByVal Findrow As DataRow, ByVal drow As DataRow)

        ' Same accumulation as subMain_Update, applied to gdtbMainSub rows.
        Findrow("ZKOSU") = CDec(Findrow("ZKOSU")) + CDec(drow("TOT1_KOSU"))
        Findrow("ZDKEI") = CDec(Findrow("ZDKEI")) + CDec(drow("TOT1_DKEI"))
        Findrow("ZUKEI") = CDec(Findrow("ZUKEI")) + CDec(drow("TOT1_UKEI"))

    End Sub


    '========================================================================================
    '   機能      : 予約価格変更処理
    '
    '   返り      :   True  = 正常終了  False = 異常終了
    '========================================================================================
    Private Function Fnc予約価格変更処理() As Boolean

        '戻り値
        Fnc予約価格変更処理 = True

        Dim w_intCnt As Integer
        Dim w_strSQL As String = ""
        ' Stays 0 if the existence query returns no row, which leads to the no-op exit below.
        Dim w_intKENSU As Integer = 0

        ' Throws if the From text is not a date, before any database work starts.
        Dim w_dtDateFrom As Date = CType(gFrmプリント範囲.txt日付From.Text, Date)

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = "予約価格変更処理"
            .CntHP.mcntHP_Disp()
        End With

        '前提状況
        'BAIHN_TAXテーブルが存在しない場合は処理が正常に終了したとする
        '       当処理とBAIHNの裏処理が行われていないのでSYOHN,SSYOHNがチグハグになる

        Select Case mintAutoMode
            ' Effective-price date: modes 0 and 2 use the From date itself and mode 1 the next
            ' day. Mode 3 uses today before noon and tomorrow from noon on. The rank and DM steps
            ' instead use the same day or the day before.
            Case 0, 2
                mintGetDate_Tax = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            Case 1
                '1日後に進める
                w_dtDateFrom = w_dtDateFrom.AddDays(1)
                mintGetDate_Tax = Format(w_dtDateFrom, "yyyyMMdd")
            Case 3
                '実行日時が12時前なら当日
                If CInt(Format(Now, "HHmm")) < 1200 Then
                    mintGetDate_Tax = Format(Now, "yyyyMMdd")
                Else
                    mintGetDate_Tax = Format(Now.AddDays(+1), "yyyyMMdd")
                End If
        End Select

        '前提条件
        'BAIHN_TAXテーブルが存在するかチェックする
        w_intCnt = gobjCommDB.pfcGetSysdate()
        ' The database system date and time are read once, so every merged row gets the same
        ' HENDATE, KOSDATE and KOSTIME.
        mintSYSDATE_Tax = gobjCommDB.mintSYSDATE
        mintSYSDATE_Time_Tax = gobjCommDB.mintSYSDATE_Time

        ' The command is bound to mcnnMate, the same connection the transaction below is started
        ' on.
        mcmdMate_Tax.Connection = mcnnMate

        w_strSQL = ""
        ' Counts BAIHN_TAX among the tables owned by the connected user. A count of 0 means there
        ' is nothing to apply.
        w_strSQL = w_strSQL & "SELECT COUNT(*) AS KENSU"
        w_strSQL = w_strSQL & " FROM USER_TABLES"
        w_strSQL = w_strSQL & " WHERE UPPER(TABLE_NAME) = UPPER('BAIHN_TAX')"
        Try

            mcmdMate_Tax.CommandType = CommandType.Text
            mcmdMate_Tax.CommandText = w_strSQL
            mdrdMate_Tax = mcmdMate_Tax.ExecuteReader

            If mdrdMate_Tax.Read() = True Then
                w_intKENSU = CType(mdrdMate_Tax("KENSU"), Integer)
            Else
                w_intKENSU = 0
            End If

        Catch objException As Exception
            ' On error, both the message and the SQL are logged and the result becomes False. The
            ' reader is still closed below before the function exits.
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更処理 , " & objException.Message)
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更処理 , " & w_strSQL)
            Fnc予約価格変更処理 = False
        End Try
        'OracleDataReaderクローズ
        If Not mdrdMate_Tax Is Nothing Then
            ' The reader is closed before any further command runs on this connection, on both the
            ' success and the failure path.
            If Not mdrdMate_Tax.IsClosed Then
                mdrdMate_Tax.Close()
            End If
        End If
        ' An error in the existence check ends the function here, before any transaction is
        ' started.
        If Fnc予約価格変更処理 = False Then
            Exit Function
        End If

        ' A missing table counts as success: it is logged, and the function returns True without
        ' touching SYOHN.
        If w_intKENSU = 0 Then
            gobjCommDB.psbログ出力(gstrPGMID & ",予約価格変更処理 BAIHN_TAXテーブルが存在しないため無処理とする," &
                                       "対象日付 : " & Format(mintGetDate_Tax, "00000000") & "," &
                                       "担当者 : " & Format(CType(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者), Long), "#0"))
            Exit Function
        End If

        'トランザクション開始
        mtrnOra_Tax = mcnnMate.BeginTransaction
        ' Enlisting mcmdMate_Tax in the transaction ties the statements run through it, such as
        ' the SYOHN merge, to the commit or rollback below.
        mcmdMate_Tax.Transaction = mtrnOra_Tax

        '-------------------------------------------------------------------------------------------------
        '　商品マスタ(SYOHN)・特売商品マスタ（SSYOHN)・商品在庫マスタ(ZAIKO) の更新
        '-------------------------------------------------------------------------------------------------
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "予約売価変更処理 商品マスタの更新"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        ' The steps run in order SYOHN, SSYOHN, LASTSIIRE. Each runs only if the previous one
        ' returned True, though the progress message for a skipped step is still shown.
        Fnc予約価格変更処理 = Fnc予約価格変更_SYOHN()

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "予約売価変更処理 商品送信ファイルの更新"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        If Fnc予約価格変更処理 = True Then
            Fnc予約価格変更処理 = Fnc予約価格変更_SSYOHN()
        End If

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "予約売価変更処理 最終仕入の更新"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        If Fnc予約価格変更処理 = True Then
            Fnc予約価格変更処理 = Fnc予約価格変更_LASTSIIRE()
        End If

        '正常な終了の場合はコミットする
        If Fnc予約価格変更処理 = True Then
            ' Commits only when all three steps returned True. Otherwise the work run in this
            ' transaction is rolled back together.
            mtrnOra_Tax.Commit()

            ' The date is padded to eight digits and the staff value from the header control is
            ' converted to Long for the log line. That CType throws if the value is not numeric.
            gobjCommDB.psbログ出力(gstrPGMID & ",予約価格変更処理 正常終了," &
                                       "対象日付 : " & Format(mintGetDate_Tax, "00000000") & "," &
                                       "担当者 : " & Format(CType(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者), Long), "#0"))

        Else
            mtrnOra_Tax.Rollback()

            gobjCommDB.psbログ出力(gstrPGMID & ",予約価格変更処理 異常終了," &
                                       "対象日付 : " & Format(mintGetDate_Tax, "00000000") & "," &
                                       "担当者 : " & Format(CType(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者), Long), "#0"))

        End If
        ' This closing message is shown after both commit and rollback.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "予約価格変更処理終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

    End Function


    '========================================================================================
    '   機能      : 商品マスターに対するMERGE処理
    '
    '   返り      :   True  = 正常終了  False = 異常終了
    '========================================================================================
    Private Function Fnc予約価格変更_SYOHN() As Boolean

        '戻り値
        Fnc予約価格変更_SYOHN = True

        Dim w_intCount As Integer
        Dim w_strSQL As String = ""

        '商品マスターに対するMERGE処理
        '****************************************************************************************************************
        w_strSQL = ""
        ' There is only a WHEN MATCHED branch, so BAIHN_TAX rows whose company, store and JAN have
        ' no SYOHN row are ignored, not inserted.
        w_strSQL = w_strSQL & "MERGE INTO SYOHN dst                                                  " & vbCrLf
        w_strSQL = w_strSQL & "    USING (                                                           " & vbCrLf
        w_strSQL = w_strSQL & "        SELECT     bh.KAISYA         AS KAISYA                        " & vbCrLf
        w_strSQL = w_strSQL & "                 , bh.TENPO          AS TENPO                         " & vbCrLf
        w_strSQL = w_strSQL & "                 , bh.JAN            AS JAN                           " & vbCrLf
        ' NVL turns missing prices into 0. The DECODE below reads 0 as "keep the current value"
        ' for the return prices.
        w_strSQL = w_strSQL & "                 , NVL(bh.UKINS,0)   AS UKINS                         " & vbCrLf
        w_strSQL = w_strSQL & "                 , NVL(bh.DKINS,0)   AS DKINS                         " & vbCrLf
        w_strSQL = w_strSQL & "                 , NVL(bh.UKIN ,0)   AS UKIN                          " & vbCrLf
        w_strSQL = w_strSQL & "                 , NVL(bh.DKIN ,0)   AS DKIN                          " & vbCrLf
        w_strSQL = w_strSQL & "                 , NVL(bh.URITAX,0)  AS URITAX                        " & vbCrLf
        ' These values go into the SQL as literals: the stamp date and time read from the
        ' database, the terminal number and the program ID.
        w_strSQL = w_strSQL & "                 , " & mintSYSDATE_Tax.ToString & "      AS HENDATE " & vbCrLf
        w_strSQL = w_strSQL & "                 , " & mintSYSDATE_Tax.ToString & "      AS KOSDATE " & vbCrLf
        w_strSQL = w_strSQL & "                 , " & mintSYSDATE_Time_Tax.ToString & " AS KOSTIME " & vbCrLf
        w_strSQL = w_strSQL & "                 , 0                 AS DELDATE                       " & vbCrLf
        w_strSQL = w_strSQL & "                 , " & gintIni端末.ToString & "                 AS TNMTNO  " & vbCrLf
        w_strSQL = w_strSQL & "                 , '" & gstrPGMID & "'                          AS PGMID   " & vbCrLf
        w_strSQL = w_strSQL & "          FROM     BAIHN_TAX bh                                       " & vbCrLf
        ' Only this company's rows whose STRDATE equals the date chosen in Fnc予約価格変更処理 are
        ' applied.
        w_strSQL = w_strSQL & "          WHERE    bh.KAISYA  = " & gintIni会社.ToString & "          " & vbCrLf
        w_strSQL = w_strSQL & "            AND    bh.STRDATE = " & mintGetDate_Tax.ToString & "      " & vbCrLf
        w_strSQL = w_strSQL & "    ) src                                                             " & vbCrLf
        w_strSQL = w_strSQL & "    ON (                                                              " & vbCrLf
        w_strSQL = w_strSQL & "            dst.KAISYA = src.KAISYA                                   " & vbCrLf
        w_strSQL = w_strSQL & "        AND dst.TENPO  = src.TENPO                                    " & vbCrLf
        ' SYOHN's CD is matched against JAN in BAIHN_TAX. If the source holds two rows for the
        ' same company, store and JAN on that date, Oracle rejects the MERGE as unstable and the
        ' step returns False.
        w_strSQL = w_strSQL & "        AND dst.CD     = src.JAN                                      " & vbCrLf
        w_strSQL = w_strSQL & "    )                                                                 " & vbCrLf

        '予約売価
        w_strSQL = w_strSQL & "    WHEN MATCHED THEN UPDATE                                          " & vbCrLf
        ' UKINS, UKIN and URITAX are overwritten on every match, even with 0.
        w_strSQL = w_strSQL & "        SET  UKINS     = src.UKINS                                    " & vbCrLf
        w_strSQL = w_strSQL & "           , UKIN      = src.UKIN                                     " & vbCrLf
        ' DECODE keeps the current return price when the new one is 0. A source value of 0 over a
        ' stored 480 leaves 480; a source of 500 sets 500.
        w_strSQL = w_strSQL & "           , DKINS     = DECODE(src.DKINS, 0, dst.DKINS, src.DKINS)   " & vbCrLf
        w_strSQL = w_strSQL & "           , DKIN      = DECODE(src.DKIN , 0, dst.DKIN , src.DKIN)    " & vbCrLf
        w_strSQL = w_strSQL & "           , URITAX    = src.URITAX                                   " & vbCrLf
        w_strSQL = w_strSQL & "           , HENDATE   = src.HENDATE                                  " & vbCrLf
        w_strSQL = w_strSQL & "           , KOSDATE   = src.KOSDATE                                  " & vbCrLf
        w_strSQL = w_strSQL & "           , KOSTIME   = src.KOSTIME                                  " & vbCrLf
        ' DELDATE is reset to 0 on every updated row.
        w_strSQL = w_strSQL & "           , DELDATE   = src.DELDATE                                  " & vbCrLf
        w_strSQL = w_strSQL & "           , TNMTNO    = src.TNMTNO                                   " & vbCrLf
        w_strSQL = w_strSQL & "           , PGMID     = src.PGMID                                    "

        Try
            With mcmdMate_Tax
                .CommandType = CommandType.Text
                .CommandText = w_strSQL
                ' ExecuteNonQuery returns the number of SYOHN rows merged, which is then logged.
                w_intCount = .ExecuteNonQuery()
            End With

            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_SYOHN , " & _
                                    "更新件数 : " & w_intCount.ToString)

        Catch objException As Exception

            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_SYOHN , " & objException.Message)
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_SYOHN , " & w_strSQL)

            ' With False returned, the caller skips the remaining steps and rolls back the
            ' transaction.
            Fnc予約価格変更_SYOHN = False

        End Try

    End Function


End Class

' Runs a chain of nightly batch steps started from the shared print-range form, and each step runs
' only while every earlier step has reported success. Most steps derive one target date from the
' form's date field and the run mode in mintAutoMode. A step then either applies the due
' price-change rows itself, or sets up another form with auto-run settings and reads its dialog
' result. The reserved selling-price step writes product rows and last-purchase rows under one
' Oracle transaction, so a single failing row rolls back the whole batch. Progress and outcome go
' to the form's status display and to the common log.
Imports System.Data.OracleClient

Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

    Private Const C_カラーF As Integer = 33
    Private Const C_カラーT As Integer = 34

#Region "売変予約変更処理"
    '予約訂正データ取得
    ''' <summary>
    ''' Applies the selling-price changes due on the target date to the product master and the
    ''' last-purchase records. Returns False if any row fails.
    ''' </summary>
    Private Function Fnc予約売価変更処理() As Boolean
        ' Starts True so that an empty batch counts as success and the chain in Sub処理実行 carries
        ' on.
        Dim blnRet As Boolean = True
        Dim OraTrn As OracleTransaction
        Dim row As DataRow
        Dim strSQL As String
        Dim intCo As Integer
        Dim Kakutei As Date
        ' CDate runs before the mode is checked, so the date field must hold a parsable date in
        ' every mode, including mode 3, which does not use it; otherwise this throws.
        Kakutei = CDate(gFrmプリント範囲.txt日付From.Text)

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = "予約売価変更処理"
            .CntHP.mcntHP_Disp()
        End With

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ取得中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' Picks the target date as a yyyyMMdd integer. Modes 0 and 2 take the field with its
        ' slashes removed, and mode 1 takes the day after the field. Mode 3 uses the clock: 11:59
        ' gives 1159, below 1200, so today; 12:00 gives 1200, so tomorrow. Any other mode leaves
        ' mintGetDate at its previous value.
        Select Case mintAutoMode
            Case 0, 2
                mintGetDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 1
                Kakutei = Kakutei.AddDays(1)
                mintGetDate = Format(Kakutei, "yyyyMMdd")
            Case 3
                If CInt(Format(Now(), "HHmm")) < 1200 Then
                    mintGetDate = Format(Now(), "yyyyMMdd")
                Else
                    mintGetDate = Format(Now().AddDays(1), "yyyyMMdd")
                End If
        End Select

        '予約訂正データ取得
        mdtbBAIHN.Clear()
        ' Fills mdtbBAIHN with the change rows due on mintGetDate, so the date must be set before
        ' this call.
        Sub予約売価取得()
        ' The fetched row count is kept in a field and used below both as the loop bound and as
        ' the logged count.
        mintYoyaku_Co = mdtbBAIHN.Rows.Count
        If mintYoyaku_Co = 0 Then
            gobjCommDB.psbログ出力(gstrPGMID & ",予約売価変更処理処理対象なし ," & _
                                                        "対象日付 : " & Format(mintGetDate, "00000") & "," & _
                                                          "担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者)), "#0"))
        Else

            With gobjSyohn
                ' The same transaction is handed to the product object and the last-purchase
                ' object, so the product update and the last-purchase write for every row commit
                ' or roll back together.
                OraTrn = mcnnMate.BeginTransaction()
                .mtrnOracle = OraTrn
                gobjLastSiire.mtrnOracle = OraTrn
                ' Resets flags 0 to 80 once, before the loop. Inside the loop the DKINS and DKIN
                ' flags are set again for each row.
                For intCo = 0 To 80
                    .mbln有効(intCo) = False
                Next

                ' The loop exits on the first failing step, and the rollback below then undoes the
                ' rows already written in this loop.
                For intCo = 0 To mintYoyaku_Co - 1
                    Row = mdtbBAIHN.Rows(intCo)
                    ' Each row starts from a cleared buffer; only company, store, JAN, terminal
                    ' and program id are keyed in before the prices.
                    .sub商品_Clear_All()
                    .mudtSYOHN(0).mintKAISYA = gintIni会社
                    .mudtSYOHN(0).mintTENPO = Row.Item("TENPO")
                    .mudtSYOHN(0).mlngCD = Row.Item("JAN")
                    .mudtSYOHN(0).mintTNMTNO = gintIni端末
                    .mudtSYOHN(0).mstrPGMID = gstrPGMID
                    ' UKINS and UKIN are always written. The DKINS and DKIN flags are set only for a
                    ' non-zero DKINS or DKIN; a zero leaves that value unassigned.
                    .mbln有効(SYOHN_Index.C_UKINS) = True
                    .mbln有効(SYOHN_Index.C_UKIN) = True
                    .mudtSYOHN(0).mdecUKINS = Row.Item("UKINS")
                    .mudtSYOHN(0).mdecUKIN = Row.Item("UKIN")
                    ' CDec lets a numeric cell of any type be compared to zero; a null cell makes
                    ' CDec throw.
                    If CDec(Row.Item("DKINS")) = 0 Then
                        .mbln有効(SYOHN_Index.C_DKINS) = False
                    Else
                        .mbln有効(SYOHN_Index.C_DKINS) = True
                        .mudtSYOHN(0).mdecDKINS = Row.Item("DKINS")
                    End If

                    If CDec(Row.Item("DKIN")) = 0 Then
                        .mbln有効(SYOHN_Index.C_DKIN) = False
                    Else
                        .mbln有効(SYOHN_Index.C_DKIN) = True
                        .mudtSYOHN(0).mdecDKIN = Row.Item("DKIN")
                    End If

                    strSQL = ""
                    ' strSQL is passed in empty and filled by the product object from the buffer
                    ' and valid flags set above.
                    .subSYOHN_UpDate_SQL(strSQL)
                    If .FncSQL_write_Exec_No(strSQL) = False Then
                        blnRet = False
                        Exit For
                    End If

                    If .Fnc送信商品ファイル処理(1) = False Then
                        blnRet = False
                        Exit For
                    End If

                    ' Writes the last-purchase record for the same row inside the same
                    ' transaction; a product that cannot be read back fails the whole batch.
                    If Fnc予約売価_To_LastSiire(Row) = False Then
                        blnRet = False
                        Exit For
                    End If
                Next

            End With

            If blnRet = True Then
                OraTrn.Commit()
                ' The logged count is the number of rows fetched, and it equals the rows updated
                ' because any failure would have rolled back instead.
                gobjCommDB.psbログ出力(gstrPGMID & ",予約売価変更処理処理 " & _
                                                         ",対象日付 : " & Format(mintGetDate, "00000000") & "," & _
                                                            "担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者)), "#0") & "," & _
                                                             "更新件数 : " & Format(mintYoyaku_Co, "#######0"))
            Else
                ' No log line is written on rollback; the False result stops the later nightly
                ' steps.
                OraTrn.Rollback()
            End If
        End If

        ' This message is shown whether the run committed, rolled back or found no rows.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "予約売価変更処理終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        Return blnRet
    End Function

    ''' <summary>
    ''' 予約売価取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Sub予約売価取得()
        gobjBaihn.mintKaisya = gintIni会社
        ' Reads the rows for company gintIni会社 due on mintGetDate into mdtbBAIHN; the caller
        ' clears the table first so rows do not pile up across runs.
        gobjBaihn.Fnc売変適用取得(mdtbBAIHN, 0, 99999, mintGetDate, 0, 999)
    End Sub

    ''' <summary>
    ''' Reads the product back after its prices were updated and copies the supplier and all four
    ''' prices into a last-purchase record dated on the target date. Returns False when the product
    ''' is not found or the write fails.
    ''' </summary>
    Private Function Fnc予約売価_To_LastSiire(ByVal Row As DataRow) As Boolean
        Dim blnRet As Boolean = True

        With gobjLastSiire
            '商品マスタ取得
            gobjSyohn.sub商品_Clear_All()
            gobjSyohn.mudtSYOHN(0).mintKAISYA = gintIni会社
            gobjSyohn.mudtSYOHN(0).mintTENPO = CInt(Row("TENPO"))
            gobjSyohn.mudtSYOHN(0).mlngCD = CLng(Row("JAN"))
            If gobjSyohn.fnc商品_get() = True Then
                .mintKAISYA = gintIni会社                                       '会社コード()
                .mintTENPO = CInt(Row("TENPO"))                                 '店舗コード()
                .mlngJAN = CLng(Row("JAN"))
                .mintLDATE = mintGetDate                                        '最終仕入日付()
                .mintSIIRE = gobjSyohn.mudtSYOHN(0).mintSIIRE                   '仕入先コード()
                .mdecDKIN = gobjSyohn.mudtSYOHN(0).mdecDKIN                     '伝票単価()
                .mdecDKINS = gobjSyohn.mudtSYOHN(0).mdecDKINS                   '伝票単価_親()
                .mdecUKIN = gobjSyohn.mudtSYOHN(0).mdecUKIN                     '売上単価()
                .mdecUKINS = gobjSyohn.mudtSYOHN(0).mdecUKINS                   '売上単価_親()
                ' Update date and time come from the clock at write time, not from the target
                ' date.
                .mintKosDate = Format(Now(), "yyyyMMdd")                        '更新処理日付()
                .mintKosTime = Format(Now(), "HHmmss")                          '更新処理時刻()
                .mintTNMTNO = gintIni端末                                       '端末番号()
                .mstrPGMID = gstrPGMID                                          'プログラムＩＤ()
            Else
                blnRet = False
            End If
            ' The write runs only when the product was found.
            If blnRet = True Then blnRet = .Fnc最終仕入書込み()
        End With

        Return blnRet
    End Function
#End Region

#Region "売変予約変更処理2"
    ''' <summary>
    ''' 売変予約単価の取得、引き戻し処理
    ''' </summary>
    ''' <returns></returns>
    Private Function Fnc予約売価変更処理2() As Boolean
        Dim blnRet As Boolean = True
        Dim intDate As Integer
        Dim Kakutei As Date
        Kakutei = CDate(gFrmプリント範囲.txt日付From.Text)
        ' Same target-date rule as the first reserved-price step, but the result stays local and
        ' mintGetDate is not changed; an unknown mode leaves intDate at 0.
        Select Case mintAutoMode
            Case 0, 2
                intDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 1
                Kakutei = Kakutei.AddDays(1)
                intDate = Format(Kakutei, "yyyyMMdd")
            Case 3
                If CInt(Format(Now(), "HHmm")) < 1200 Then
                    intDate = Format(Now(), "yyyyMMdd")
                Else
                    intDate = Format(Now().AddDays(1), "yyyyMMdd")
                End If
        End Select
        ' Sets up the other form for an unattended run over the store range typed in the
        ' print-range form and the code range 0 to 9999; CInt throws if either store field is not
        ' numeric.
        With gobjMH0529
            .PblnAutoRun = True
            .PintRunDate = intDate
            .PstrTenpoBara = ""
            .PintTenpo_S = CInt(gFrmプリント範囲.txt店舗From.Text)
            .PintTenpo_E = CInt(gFrmプリント範囲.txt店舗To.Text)
            .PintCD_S = 0
            .PintCD_E = 9999
            .ShowDialog()
            ' Only a Yes result counts as success; any other way the dialog closes returns False
            ' and halts the remaining nightly steps.
            If .DialogResult = Windows.Forms.DialogResult.Yes Then
                blnRet = True
            Else
                blnRet = False
            End If
        End With

        Return blnRet
    End Function

    ''' <summary>
    ''' 予約売価取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Sub予約売価取得2()
        gobjBaihn2.mintKaisya = gintIni会社
        ' Same fetch as Sub予約売価取得 but through gobjBaihn2. It also reads mintGetDate and fills
        ' mdtbBAIHN, so that date must be set before calling.
        gobjBaihn2.Fnc売変適用取得(mdtbBAIHN, 0, 99999, mintGetDate, 0, 999)
    End Sub
#End Region

#Region "売変適用時評価処理"
    ''' <summary>
    ''' 売変適用時評価処理
    ''' </summary>
    ''' <returns></returns>
    Private Function Fnc予約売価変更_売価在庫評価処理() As Boolean
        Dim Kakutei As Date
        Kakutei = CDate(gFrmプリント範囲.txt日付From.Text)
        Dim blnRet As Boolean = True

        ' When the setting check reports the evaluation as off, returns True, so the nightly chain
        ' continues as if this step had succeeded.
        If fncBAIHEN_ZAIHYO_CHECK() = False Then
            Return True
        End If

        Dim row As DataRow
        Dim intCo As Integer

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = "予約売価変更_売価在庫評価処理"
            .CntHP.mcntHP_Disp()
        End With

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ取得中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' Same target-date rule, stored in mintBHNZAIHYO_GetDate, which the fetch below reads.
        Select Case mintAutoMode
            Case 0, 2
                mintBHNZAIHYO_GetDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 1
                Kakutei = Kakutei.AddDays(1)
                mintBHNZAIHYO_GetDate = Format(Kakutei, "yyyyMMdd")
            Case 3
                If CInt(Format(Now(), "HHmm")) < 1200 Then
                    mintBHNZAIHYO_GetDate = Format(Now(), "yyyyMMdd")
                Else
                    mintBHNZAIHYO_GetDate = Format(Now().AddDays(1), "yyyyMMdd")
                End If
        End Select

        mdtbBHNZAIHYO.Clear()
        SubBHNZAIHYO_予約売価取得()
        mintBHNZAIHYO_Yoyaku_Co = mdtbBHNZAIHYO.Rows.Count
        If mintBHNZAIHYO_Yoyaku_Co = 0 Then
            gobjCommDB.psbログ出力(gstrPGMID & ",売価在庫評価_予約売価変更処理対象なし ," & _
                                                        "対象日付 : " & Format(mintBHNZAIHYO_GetDate, "00000") & "," & _
                                                          "担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者)), "#0"))
        Else

            With gobjBHNZAIHYO
                ' Each due slip is applied by store and slip number, with the target date as both
                ' base date and start date. The loop logs a failure and then stops at it.
                For intCo = 0 To mintBHNZAIHYO_Yoyaku_Co - 1
                    Row = mdtbBHNZAIHYO.Rows(intCo)
                    .mblnAutoRun = True
                    .mintKIJUNBI = mintBHNZAIHYO_GetDate
                    .mintKaisya = gintIni会社
                    .mintTENPO = Row.Item("TENPO")
                    .mintSTRDATE = mintBHNZAIHYO_GetDate
                    .mintDENP = Row.Item("DENP")
                    .mlngTANTO = 0
                    .mintTNMTNO = gintIni端末
                    .mstrPGMID = gstrPGMID
                    ' This method begins no transaction of its own; each slip's result is checked
                    ' one row at a time, before the next slip is set up.
                    blnRet = .FncBaihen_Tekiyo()
                    If blnRet = True Then
                        gobjCommDB.psbログ出力(gstrPGMID & ",売価在庫評価_予約売価変更処理 正常終了" & _
                            ",対象日付 : " & Format(.mintSTRDATE, "00000000") & "," & _
                            "店舗コード : " & Format(.mintTENPO, "00000000") & "," & _
                            "伝票番号 : " & Format(.mintDENP, "00000000"))
                    Else
                        gobjCommDB.psbログ出力(gstrPGMID & ",売価在庫評価_予約売価変更処理 異常終了," & _
                            "対象日付 : " & Format(.mintSTRDATE, "00000000") & "," & _
                            "店舗コード : " & Format(.mintTENPO, "00000000") & "," & _
                            "伝票番号 : " & Format(.mintDENP, "00000000"))
                        Exit For
                    End If
                Next
            End With
        End If
        ' The stock recompute also runs when there were no rows, because blnRet then stays True.
        If blnRet = True Then
            '在庫洗替を行う
            With gobjBHNZAIHYO
                .mblnAutoRun = True
                .mintKIJUNBI = mintBHNZAIHYO_GetDate
                .mintKaisya = gintIni会社
                ' blnRet takes the recompute result, and that is what Sub処理実行 sees.
                blnRet = .Fnc売変移動TRN洗替(0, 99999)
                gobjCommDB.psbログ出力(gstrPGMID & ",売価在庫評価_売変移動TRN洗替 正常終了")
            End With
        End If

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "予約売価変更_売価在庫評価処理終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        Return blnRet
    End Function

    ''' <summary>
    ''' 売価在庫評価チェック
    ''' </summary>
    ''' <returns></returns>
    Private Function fncBAIHEN_ZAIHYO_CHECK() As Boolean
        Dim blnRet As Boolean = True
        Dim intCheck As Integer = 0
        ' Looks up a company setting by fixed keys and treats a non-zero VALUE1 as switched on; a
        ' failed lookup leaves intCheck at 0, so the evaluation is skipped.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 146
            If .fncその他名_get = True Then
                ' Convert.ToInt32 rounds to the nearest even number, so 0.5 gives 0 (off) while
                ' 1.5 gives 2 (on).
                intCheck = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        If intCheck = 0 Then
            blnRet = False
        Else
            blnRet = True
        End If

        Return blnRet
    End Function

    ''' <summary>
    ''' 予約売価取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SubBHNZAIHYO_予約売価取得()
        gobjBHNZAIHYO.mintKaisya = gintIni会社
        ' Fills mdtbBHNZAIHYO for the date in mintBHNZAIHYO_GetDate; unlike the other fetches,
        ' this call passes no trailing range arguments.
        gobjBHNZAIHYO.Fnc売変適用取得(mdtbBHNZAIHYO, 0, 99999, mintBHNZAIHYO_GetDate)
    End Sub
#End Region

#Region "フォームボタンイベント"
    ''' <summary>
    ''' Frmプリント範囲.vb
    ''' </summary>
    ''' <param name="e">I:押下ボタン</param>
    ''' <remarks></remarks>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        With gFrmプリント範囲

            ' Every button press first zeroes both progress bar values, clears the message and
            ' resets the four gintRbnFlag globals before the button is handled.
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            gintRbnFlag1 = 0
            gintRbnFlag2 = 0
            gintRbnFlag3 = 0
            gintRbnFlag4 = 0

            Select Case e

                Case C_F設定     '17:拡張メニュー
                    Dim frmItem As New FrmSK0722_設定
                    frmItem.ShowDialog()
                    frmItem = Nothing
                    .CntFP.cntsubFP_Disp(1)

                Case C_F終了      '終了
                    ' Copies the staff code from the range form back to the global before both
                    ' forms close.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                ' The nightly chain runs only when fnc実行条件チェック passes.
                Case C_F実行

                    '実行処理
                    If fnc実行条件チェック() Then Call Sub処理実行()

            End Select

            e = 0


        End With

    End Sub

    ''' <summary>
    ''' 入力条件チェック()
    ''' </summary>
    ''' <returns>True:必須入力ＯＫ　False:必須入力ＮＧ</returns>
    ''' <remarks></remarks>
    Private Function fnc実行条件チェック() As Boolean

        Dim blnRet As Boolean = True

        With gFrmプリント範囲

            ' The range form's error flag blocks the run. The message is replaced only if the
            ' message lookup succeeds, and the function returns False either way.
            If .mblnERR_On Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnRet = False
                Exit Function
            End If


        End With

        Return blnRet
    End Function

    ''' <summary>
    ''' 各処理実行部分
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Sub処理実行()
        Dim blnRet As Boolean = True

        ' Logs the start together with the run mode, which decides how each step picks its target
        ' date.
        gobjCommDB.psbログ出力(gstrPGMID & ",夜間処理を開始しました。" & _
                            ", 実行モードは " & Format(mintAutoMode, "0"))

        '売価在庫評価_売変予約変更処理
        If blnRet = True Then
            blnRet = Fnc予約売価変更_売価在庫評価処理()
        End If

        '在庫取得_実行処理
        If blnRet = True Then
            ' This step has no result, so it cannot stop the chain; it runs only while the earlier
            ' steps have succeeded.
            Call sub在庫取得_実行処理()
        End If

        '最終仕入処理
        If gintINI最終仕入Ref <> 0 Then
            If blnRet = True Then
                blnRet = Fnc最終仕入処理_パフォーマンス改善()
            End If
        End If

        ' The dialog-driven reserved-price step runs before Fnc予約売価変更処理, and a non-Yes dialog
        ' result cancels everything after it.
        If gintMH0529_Auto_Go <> 0 Then
            If blnRet = True Then
                blnRet = Fnc予約売価変更処理2()
            End If
        End If

        '予約売価変更処理
        If blnRet = True Then
            blnRet = Fnc予約売価変更処理()
        End If

        '予約価格変更処理
        If blnRet = True Then
            blnRet = Fnc予約価格変更処理()
        End If

        '売価差額在庫
        If gintMT0556_Auto_Go <> 0 Then
            If blnRet = True Then
                blnRet = Fnc売価差額在庫データ作成処理()
            End If
        End If

        If gintINI部門原価率 <> 0 Then
            If blnRet = True Then
                blnRet = Fnc部門原価率_Main()
            End If
        End If

        '品番割引
        If gintHinWari_Go <> 0 Then
            If blnRet = True Then
                blnRet = Fnc品番割引処理()
            End If
        End If
        '顧客自動ランク付処理と顧客企画DM時自動振分設定処理とは連動
        If gintKMF_RANK_UP_Go <> 0 Then
            '顧客自動ランク付処理
            If blnRet = True Then
                ' The DM setting step runs only when ranking succeeded, and a ranking failure also
                ' stops every step after this block.
                blnRet = Fnc顧客ランク自動更新処理()
                '顧客企画DM送付設定処理
                If blnRet = True Then
                    blnRet = Fnc顧客企画DM送付設定処理()
                End If
            End If
        End If
        '委託売上仕入処理
        If gintItakUriSir_Go <> 0 Then
            If blnRet = True Then
                blnRet = Fnc委託売上仕入処理()
            End If
        End If

        '格下格上自動実行
        If gintKAKUDOUP_Auto_Go <> 0 Then
            If blnRet = True Then
                blnRet = Fnc格下格上実行処理()
            End If
        End If

        'レシート画像配信
        If gintRCTBMP_Auto_Go <> 0 Then
            If blnRet = True Then
                blnRet = Fncレシート画像配信実行処理()
            End If
        End If


        ' The final message and log show only whether the chain succeeded; which step failed is
        ' not recorded here.
        If blnRet = True Then
            gFrmプリント範囲.CntFP.mcntFPstrMsg = "夜間処理 " & "正常終了しました。"
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            gFrmプリント範囲.CntFP.Refresh()
            gobjCommDB.psbログ出力(gstrPGMID & ",夜間処理 " & "正常終了しました。 ")
        Else
            gFrmプリント範囲.CntFP.mcntFPstrMsg = "夜間処理 " & "異常終了しました。。"
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            gFrmプリント範囲.CntFP.Refresh()
            gobjCommDB.psbログ出力(gstrPGMID & ",夜間処理 " & "異常終了しました。 ")
        End If

    End Sub
#End Region

#Region "売価差額在庫データ作成処理"
    Private Function Fnc売価差額在庫データ作成処理() As Boolean
        Dim Kakutei As Date
        Kakutei = CDate(gFrmプリント範囲.txt日付From.Text)
        Dim blnRet As Boolean = True
        Dim intDate As Integer
        ' Same target-date rule as the other steps; any other mode leaves intDate at 0.
        Select Case mintAutoMode
            Case 0, 2
                intDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            Case 1
                Kakutei = Kakutei.AddDays(1)
                intDate = Format(Kakutei, "yyyyMMdd")
            Case 3
                If CInt(Format(Now(), "HHmm")) < 1200 Then
                    intDate = Format(Now(), "yyyyMMdd")
                Else
                    intDate = Format(Now().AddDays(1), "yyyyMMdd")
                End If
        End Select
        ' Set up like the gobjMH0529 step, with the same store range and the code range 0 to 9999;
        ' only a Yes dialog result counts as success.
        With gobj売価差額在庫
            .PblnAutoRun = True
            .PintRunDate = intDate
            .PstrTenpoBara = ""
            .PintTenpo_S = CInt(gFrmプリント範囲.txt店舗From.Text)
            .PintTenpo_E = CInt(gFrmプリント範囲.txt店舗To.Text)
            .PintCD_S = 0
            .PintCD_E = 9999
            .ShowDialog()
            If .DialogResult = Windows.Forms.DialogResult.Yes Then
                blnRet = True
            Else
                blnRet = False
            End If
        End With
        Return blnRet
    End Function
#End Region

End Class

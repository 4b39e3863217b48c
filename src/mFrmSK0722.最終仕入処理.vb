' Rolls the supplier history of product-master rows (SYOHN) forward from purchase records
' (LASTSIIRE) with a single Oracle MERGE. The run mode fixes the end day of the purchase range
' from the screen date or the clock, and a configured day offset fixes its start. The store range
' comes from the screen, and all of these values are stored in gobjLastSiire before they are
' concatenated into the SQL. The statement ranks each item's suppliers by their latest purchase,
' writes the newest into the main slot and shifts older suppliers into slots 1 and 2. An execution
' error is logged together with the SQL text and gives a False return, and progress messages are
' shown before and after.
Imports System.Data.OracleClient
Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

    '************************************************************************************************
    '*　処理概要     :  最終仕入処理（パフォーマンス改善）                  
    '*  引数         :  
    '*  戻り値       :  True  = 正常終了
    '*               :  False = 異常終了
    '*  機能説明     :  商品マスタの更新処理（パフォーマンス改善）
    '*  備考         :  
    '************************************************************************************************
    Private Function Fnc最終仕入処理_パフォーマンス改善() As Boolean

        ' Every runtime value (company, store and date ranges, system date and time) is
        ' concatenated into this text as an integer literal, so the finished statement has no bind
        ' parameters and can be written to the log verbatim when execution fails.
        Dim strSQL As String                    '// SQL文

        ' Created up front but given its connection, type and text only inside the Try block,
        ' where it runs the one MERGE this method issues.
        Dim objCmd As New OracleCommand         '// OracleCommand
        ' Reused for three values in turn: the screen date, then in batch mode the day before it,
        ' and finally the start of the purchase date range that is stored in mintLDate_S.
        Dim dtmCDate As Date                    '// 処理日付
        ' Holds the end of the purchase range as an eight-digit yyyyMMdd number. The Select Case
        ' below fills it through implicit string-to-Integer conversion, and it keeps its initial 0
        ' when mintAutoMode matches none of the listed modes.
        Dim intIDate As Integer                 '// 処理日付（数値型）
        ' Receives the affected-row count returned by ExecuteNonQuery, which the success log
        ' reports as the number of updated product rows.
        Dim intIndex As Integer                 '// インデックス

        '//------------------------//
        '// 初期処理               //
        '//------------------------//
        Fnc最終仕入処理_パフォーマンス改善 = True

        '// 処理中画面の表示
        dtmCDate = CDate(gFrmプリント範囲.txt日付From.Text)     '　指定された出力先日付を取得する

        '// 抽出先
        With gFrmプリント範囲
            ' The process name goes into entry 0 before mcntHP_Disp is called, so the display call
            ' sees the new text.
            .CntHP.mcntHP_NAME.Item(0) = "最終仕入処理"
            ' Called after the name assignment above; the same form's other display, CntFP, is
            ' driven separately below.
            .CntHP.mcntHP_Disp()
        End With

        '// プログレスバー
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ取得中です。"
        ' mcntFPstrMsg is assigned before cntsubFP_Disp so the call shows the loading message. The
        ' same message-then-display pair, with a finishing message, runs again after the Try
        ' block.
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '// 対象日付設定
        Select Case mintAutoMode
            ' Manual and automatic runs use the screen date as typed. Replace strips the slashes
            ' and VB converts the remaining digits to Integer, so an entry of the form yyyy/MM/dd
            ' becomes yyyyMMdd. Text that does not reduce to digits cannot be converted.
            Case procControl.処理モード.手動処理, procControl.処理モード.自動処理
                '// 手動処理, 自動処理
                intIDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")      ' 画面処理
            ' Batch runs end the range one day before the screen date. dtmCDate keeps this shifted
            ' value until it is overwritten when the start date is computed.
            Case procControl.処理モード.一括処理
                '// 一括処理（一括処理1日前からの仕入れがあるとは考えられない）
                dtmCDate = dtmCDate.AddDays(-1)                                ' 一日前
                ' Format with yyyyMMdd yields an eight-digit string, which VB converts implicitly
                ' into intIDate.
                intIDate = Format(dtmCDate, "yyyyMMdd")
            ' Timed runs ignore the screen date and read the clock. Format returns a four-digit
            ' HHmm string that VB converts to a number for the comparison with 1200. At 11:59 the
            ' value 1159 is below 1200 and the previous day is used; at 12:00 the value 1200 is
            ' not below it and the current day is used.
            Case procControl.処理モード.定時間処理
                '// 12時前なら、前日（12時以降なら、当日）             
                If Format(Now, "HHmm") < 1200 Then
                    ' Before noon the range ends yesterday, taken from Now minus one day and
                    ' formatted as yyyyMMdd.
                    intIDate = Format(Now.AddDays(-1), "yyyyMMdd")
                Else
                    ' From noon on, the range ends today.
                    intIDate = Format(Now, "yyyyMMdd")
                End If
        End Select

        '// データ設定
        With gobjLastSiire
            ' gobjLastSiire carries the extraction settings. Every field assigned in this block is
            ' read back both when the SQL text is assembled and in the success log line.
            .mintKAISYA = gintIni会社
            ' The end of the purchase date range is stored in the same yyyyMMdd integer form as
            ' intIDate.
            .mintLDate_E = intIDate
            ' Copied so the SQL builder below can choose between the per-store form and the
            ' store-0 form of lt_list by testing .gintSyohnTenpoLock.
            .gintSyohnTenpoLock = gintSyohnTenpoLock

            ' Turns the yyyyMMdd integer back into a Date. The numeric format 0000/00/00 places
            ' the digit groups around literal slashes, which gives text in yyyy/MM/dd form that
            ' CDate can parse.
            dtmCDate = CDate(Format(intIDate, "0000/00/00"))
            ' The configured day offset is added to the end date to obtain the start date. With an
            ' offset of -7 the range covers the end day and the seven days before it, eight days
            ' inclusive, because both ends are used with BETWEEN. A positive offset would put the
            ' start after the end, and BETWEEN would then match nothing.
            dtmCDate = dtmCDate.AddDays(gint最終仕入_Date)
            ' The start is stored in the same yyyyMMdd integer form as mintLDate_E, so both bounds
            ' compare numerically against LASTSIIRE.LDATE in the SQL.
            .mintLDate_S = Format(dtmCDate, "yyyyMMdd")
            ' When gintIni処理店舗 equals 99999, the From and To store boxes give the range. Otherwise
            ' start and end both come from the From box, which limits the per-store query to one
            ' store. CInt raises an exception for non-numeric text, and this block sits outside
            ' the Try.
            If gintIni処理店舗 = 99999 Then
                ' The From and To texts are taken as typed; the code does not check that From is
                ' not above To, and a reversed pair makes the store BETWEEN match nothing.
                .minttenpo_S = CInt(gFrmプリント範囲.txt店舗From.Text)
                .mintTenpo_E = CInt(gFrmプリント範囲.txt店舗To.Text)
            Else
                ' Both bounds come from txt店舗From, so txt店舗To has no effect in this case.
                .minttenpo_S = CInt(gFrmプリント範囲.txt店舗From.Text)
                ' The same From value is used as the end, giving a single-store range such as 12
                ' to 12.
                .mintTenpo_E = CInt(gFrmプリント範囲.txt店舗From.Text)
            End If
        End With

        '// 更新データ作成
        gobjCommDB.pfcGetSysdate()
        ' Starts the MERGE text. The pfcGetSysdate call just above precedes the reads of
        ' mintSYSDATE and mintSYSDATE_Time that stamp HENDATE, KOSDATE and KOSTIME on the updated
        ' rows.
        strSQL = ""
        ' The gobjLastSiire fields are read at concatenation time, so they must be set before this
        ' block, as done above.
        With gobjLastSiire
            ' The target is SYOHN, and the source is built from SYOHN itself joined to lt_list, so
            ' every source row stands for an existing live product row. Oracle rejects a MERGE in
            ' which one target row meets more than one source row, so the source must keep one row
            ' per KAISYA, TENPO and CD.
            strSQL = strSQL & "MERGE INTO SYOHN dst                                                             " & vbCrLf
            strSQL = strSQL & "  USING (                                                                        " & vbCrLf
            strSQL = strSQL & "    -- LASTSIIREから直近３個の仕入先を検索する ----------------------------------" & vbCrLf
            ' lt_list gives, per item and supplier, the latest purchase in the range with its
            ' amounts and a SEQ rank: 1 for the newest supplier, 2 and 3 for the next ones. The
            ' outer query reads it three times, once for each of these ranks.
            strSQL = strSQL & "    WITH lt_list AS (                                                            " & vbCrLf
            ' The value 0 keeps store-level rows limited to the chosen store range. Any other
            ' value merges the purchases of all stores into rows with TENPO 0.
            If .gintSyohnTenpoLock = 0 Then
                ' In this form each lt_list row keeps the real TENPO of the purchase, so the final
                ' join updates SYOHN rows store by store.
                strSQL = strSQL & "        -- SyohnTenpoLock = 0 ---------------------------------------------------" & vbCrLf
                strSQL = strSQL & "        SELECT     t1.KAISYA         AS KAISYA                                   " & vbCrLf
                strSQL = strSQL & "                 , t1.TENPO          AS TENPO                                    " & vbCrLf
                strSQL = strSQL & "                 , t1.JAN            AS JAN                                      " & vbCrLf
                ' Ranks the suppliers of each company, store and item by their latest purchase
                ' date, newest first, and by the larger supplier code on equal dates. Example:
                ' supplier 10 last bought on day 5, and suppliers 20 and 30 both on day 8.
                ' Supplier 30 gets SEQ 1, supplier 20 gets SEQ 2 and supplier 10 gets SEQ 3.
                strSQL = strSQL & "                 , ROW_NUMBER()                                                  " & vbCrLf
                strSQL = strSQL & "                     OVER (PARTITION BY t1.KAISYA, t1.TENPO, t1.JAN              " & vbCrLf
                strSQL = strSQL & "                               ORDER BY t1.LDATE DESC, NVL(t1.SIIRE,0) DESC      " & vbCrLf
                strSQL = strSQL & "                                  )  AS SEQ                                      " & vbCrLf
                strSQL = strSQL & "                 , t1.LDATE          AS LDATE                                    " & vbCrLf
                ' A NULL supplier code becomes 0 here, in the grouping and in the join, so rows
                ' without a supplier form their own supplier 0. Comparisons against the master in
                ' the outer query therefore never meet NULL on the lt_list side.
                strSQL = strSQL & "                 , NVL(t1.SIIRE,0)   AS SIIRE                                    " & vbCrLf
                ' Missing amounts become 0, so the values written into DKIN, DKINS and the history
                ' slots are never NULL when they come from lt_list.
                strSQL = strSQL & "                 , NVL(lt.DKIN ,0)   AS DKIN                                     " & vbCrLf
                strSQL = strSQL & "                 , NVL(lt.DKINS,0)   AS DKINS                                    " & vbCrLf
                strSQL = strSQL & "                 , NVL(lt.UKIN ,0)   AS UKIN                                     " & vbCrLf
                strSQL = strSQL & "                 , NVL(lt.UKINS,0)   AS UKINS                                    " & vbCrLf
                strSQL = strSQL & "          FROM     (                                                             " & vbCrLf
                ' Collapses the range's LASTSIIRE rows to one per company, store, item and
                ' supplier and keeps only the latest LDATE. The amounts are not aggregated here;
                ' they are fetched by joining LASTSIIRE again on that date.
                strSQL = strSQL & "                     SELECT     lt.KAISYA         AS KAISYA                      " & vbCrLf
                strSQL = strSQL & "                              , lt.TENPO          AS TENPO                       " & vbCrLf
                strSQL = strSQL & "                              , lt.JAN            AS JAN                         " & vbCrLf
                strSQL = strSQL & "                              , MAX(lt.LDATE)     AS LDATE                       " & vbCrLf
                strSQL = strSQL & "                              , NVL(lt.SIIRE,0)   AS SIIRE                       " & vbCrLf
                strSQL = strSQL & "                       FROM     LASTSIIRE  lt                                    " & vbCrLf
                strSQL = strSQL & "                       WHERE    lt.KAISYA  = " & .mintKAISYA.ToString & vbCrLf
                ' The store range from the screen applies only in this per-store form; the other
                ' form reads every store of the company.
                strSQL = strSQL & "                         AND    lt.TENPO   BETWEEN " & .minttenpo_S.ToString & " AND " & .mintTenpo_E.ToString & vbCrLf
                ' Both date bounds are the yyyyMMdd integers prepared above, and they are
                ' inclusive.
                strSQL = strSQL & "                         AND    lt.LDATE   BETWEEN " & .mintLDate_S.ToString & " AND " & .mintLDate_E.ToString & vbCrLf
                strSQL = strSQL & "                       GROUP BY lt.KAISYA, lt.TENPO, lt.JAN, NVL(lt.SIIRE,0)     " & vbCrLf
                strSQL = strSQL & "                   ) t1                                                          " & vbCrLf
                ' LASTSIIRE is joined again on the grouping keys plus the latest date to pick up
                ' DKIN, DKINS, UKIN and UKINS of that purchase. If several LASTSIIRE rows share
                ' the key, supplier and date, each yields its own row, and ROW_NUMBER gives them
                ' separate ranks.
                strSQL = strSQL & "                 , LASTSIIRE  lt                                                 " & vbCrLf
                strSQL = strSQL & "                 , SYOHN      sy                                                 " & vbCrLf
                strSQL = strSQL & "          WHERE    t1.KAISYA  = lt.KAISYA                                        " & vbCrLf
                strSQL = strSQL & "            AND    t1.TENPO   = lt.TENPO                                         " & vbCrLf
                strSQL = strSQL & "            AND    t1.JAN     = lt.JAN                                           " & vbCrLf
                strSQL = strSQL & "            AND    t1.LDATE   = lt.LDATE                                         " & vbCrLf
                strSQL = strSQL & "            AND    NVL(t1.SIIRE,0) = NVL(lt.SIIRE,0)                             " & vbCrLf
                ' Only items that have a product-master row at the same company and store are
                ' ranked, so purchases of items missing from SYOHN never enter lt_list.
                strSQL = strSQL & "            AND    t1.KAISYA  = sy.KAISYA                                        " & vbCrLf
                strSQL = strSQL & "            AND    t1.TENPO   = sy.TENPO                                         " & vbCrLf
                strSQL = strSQL & "            AND    t1.JAN     = sy.CD                                            " & vbCrLf
                ' Rows whose DELDATE is non-zero are excluded here and again in the outer query,
                ' so deleted products are neither ranked nor updated.
                strSQL = strSQL & "            AND    NVL(sy.DELDATE,0) = 0                                         " & vbCrLf
            Else
                ' Builds store-independent ranks. Purchases from every store of the company count,
                ' the screen store range is not applied, and every resulting row carries TENPO 0.
                ' The final join on TENPO therefore updates only SYOHN rows whose TENPO is 0.
                strSQL = strSQL & "        -- SyohnTenpoLock <> 0 --------------------------------------------------" & vbCrLf
                strSQL = strSQL & "        SELECT     t3.KAISYA         AS KAISYA                                   " & vbCrLf
                strSQL = strSQL & "                 , t3.TENPO          AS TENPO                                    " & vbCrLf
                strSQL = strSQL & "                 , t3.JAN            AS JAN                                      " & vbCrLf
                strSQL = strSQL & "                 , ROW_NUMBER()                                                  " & vbCrLf
                strSQL = strSQL & "                     OVER (PARTITION BY t3.KAISYA, t3.TENPO, t3.JAN              " & vbCrLf
                ' Same ordering rule as the per-store form: latest date first, then the larger
                ' supplier code. SIIRE is already NVL-ed inside t2, so no NVL is needed here.
                strSQL = strSQL & "                               ORDER BY t3.LDATE DESC, t3.SIIRE DESC             " & vbCrLf
                strSQL = strSQL & "                                     )  AS SEQ                                   " & vbCrLf
                strSQL = strSQL & "                 , t3.LDATE          AS LDATE                                    " & vbCrLf
                strSQL = strSQL & "                 , t3.SIIRE          AS SIIRE                                    " & vbCrLf
                strSQL = strSQL & "                 , t3.DKIN           AS DKIN                                     " & vbCrLf
                strSQL = strSQL & "                 , t3.DKINS          AS DKINS                                    " & vbCrLf
                strSQL = strSQL & "                 , t3.UKIN           AS UKIN                                     " & vbCrLf
                strSQL = strSQL & "                 , t3.UKINS          AS UKINS                                    " & vbCrLf
                strSQL = strSQL & "          FROM     (                                                             " & vbCrLf
                ' t2 repeats the same per-supplier values on every row of its partition, and TENPO
                ' is the constant 0 here. DISTINCT therefore reduces t2 to one row per company,
                ' item and supplier before ranking.
                strSQL = strSQL & "                    SELECT  DISTINCT                                             " & vbCrLf
                strSQL = strSQL & "                               t2.KAISYA         AS KAISYA                       " & vbCrLf
                strSQL = strSQL & "                             , 0                 AS TENPO                        " & vbCrLf
                strSQL = strSQL & "                             , t2.JAN            AS JAN                          " & vbCrLf
                strSQL = strSQL & "                             , t2.LDATE          AS LDATE                        " & vbCrLf
                strSQL = strSQL & "                             , t2.SIIRE          AS SIIRE                        " & vbCrLf
                strSQL = strSQL & "                             , t2.DKIN           AS DKIN                         " & vbCrLf
                strSQL = strSQL & "                             , t2.DKINS          AS DKINS                        " & vbCrLf
                strSQL = strSQL & "                             , t2.UKIN           AS UKIN                         " & vbCrLf
                strSQL = strSQL & "                             , t2.UKINS          AS UKINS                        " & vbCrLf
                strSQL = strSQL & "                      FROM     (                                                                            " & vbCrLf
                strSQL = strSQL & "                                 SELECT     t1.KAISYA         AS KAISYA                                     " & vbCrLf
                strSQL = strSQL & "                                          , t1.TENPO          AS TENPO                                      " & vbCrLf
                strSQL = strSQL & "                                          , t1.JAN            AS JAN                                        " & vbCrLf
                strSQL = strSQL & "                                          , NVL(t1.SIIRE,0)   AS SIIRE                                      " & vbCrLf
                ' With the frame spanning the whole partition, LAST_VALUE returns the value from
                ' the row with the greatest LDATE across all stores, and on equal dates from the
                ' highest TENPO. Example: supplier 10 bought at store 1 on day 5 and at store 2 on
                ' day 7; every row of that partition gets day 7.
                strSQL = strSQL & "                                          , LAST_VALUE(t1.LDATE)                                            " & vbCrLf
                strSQL = strSQL & "                                             OVER (PARTITION BY t1.KAISYA, t1.JAN, NVL(t1.SIIRE,0)          " & vbCrLf
                strSQL = strSQL & "                                                       ORDER BY t1.LDATE, t1.TENPO                          " & vbCrLf
                strSQL = strSQL & "                                                   ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING " & vbCrLf
                strSQL = strSQL & "                                             )                AS LDATE                                      " & vbCrLf
                ' Each amount uses the same partition, order and frame as LDATE, so the date and
                ' all four amounts of a supplier come from one purchase row. In the example above,
                ' these are store 2's day-7 amounts.
                strSQL = strSQL & "                                          , LAST_VALUE(lt.DKIN)                                             " & vbCrLf
                strSQL = strSQL & "                                             OVER (PARTITION BY t1.KAISYA, t1.JAN, NVL(t1.SIIRE,0)          " & vbCrLf
                strSQL = strSQL & "                                                       ORDER BY t1.LDATE, t1.TENPO                          " & vbCrLf
                strSQL = strSQL & "                                                   ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING " & vbCrLf
                strSQL = strSQL & "                                             )                AS DKIN                                       " & vbCrLf
                strSQL = strSQL & "                                          , LAST_VALUE(lt.DKINS)                                            " & vbCrLf
                strSQL = strSQL & "                                             OVER (PARTITION BY t1.KAISYA, t1.JAN, NVL(t1.SIIRE,0)          " & vbCrLf
                strSQL = strSQL & "                                                       ORDER BY t1.LDATE, t1.TENPO                          " & vbCrLf
                strSQL = strSQL & "                                                   ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING " & vbCrLf
                strSQL = strSQL & "                                             )                AS DKINS                                      " & vbCrLf
                strSQL = strSQL & "                                          , LAST_VALUE(lt.UKIN)                                             " & vbCrLf
                strSQL = strSQL & "                                             OVER (PARTITION BY t1.KAISYA, t1.JAN, NVL(t1.SIIRE,0)          " & vbCrLf
                strSQL = strSQL & "                                                       ORDER BY t1.LDATE, t1.TENPO                          " & vbCrLf
                strSQL = strSQL & "                                                   ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING " & vbCrLf
                strSQL = strSQL & "                                             )                AS UKIN                                       " & vbCrLf
                strSQL = strSQL & "                                          , LAST_VALUE(lt.UKINS)                                            " & vbCrLf
                strSQL = strSQL & "                                             OVER (PARTITION BY t1.KAISYA, t1.JAN, NVL(t1.SIIRE,0)          " & vbCrLf
                strSQL = strSQL & "                                                       ORDER BY t1.LDATE, t1.TENPO                          " & vbCrLf
                strSQL = strSQL & "                                                   ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING " & vbCrLf
                strSQL = strSQL & "                                             )                AS UKINS                                      " & vbCrLf
                strSQL = strSQL & "                                   FROM     (                                                             " & vbCrLf
                ' Same per-store grouping as in the other form: the latest date per company,
                ' store, item and supplier, later merged across stores by the LAST_VALUE window.
                strSQL = strSQL & "                                              SELECT     lt.KAISYA         AS KAISYA                      " & vbCrLf
                strSQL = strSQL & "                                                       , lt.TENPO          AS TENPO                       " & vbCrLf
                strSQL = strSQL & "                                                       , lt.JAN            AS JAN                         " & vbCrLf
                strSQL = strSQL & "                                                       , MAX(lt.LDATE)     AS LDATE                       " & vbCrLf
                strSQL = strSQL & "                                                       , NVL(lt.SIIRE,0)   AS SIIRE                       " & vbCrLf
                strSQL = strSQL & "                                                FROM     LASTSIIRE  lt                                    " & vbCrLf
                ' Only company and date restrict LASTSIIRE here; the store bounds in gobjLastSiire
                ' are not used in this form.
                strSQL = strSQL & "                                                WHERE    lt.KAISYA  = " & .mintKAISYA.ToString & vbCrLf
                strSQL = strSQL & "                                                  AND    lt.LDATE   BETWEEN " & .mintLDate_S.ToString & " AND " & .mintLDate_E.ToString & vbCrLf
                strSQL = strSQL & "                                                GROUP BY lt.KAISYA, lt.TENPO, lt.JAN, NVL(lt.SIIRE,0)     " & vbCrLf
                strSQL = strSQL & "                                            ) t1                                                          " & vbCrLf
                ' LASTSIIRE is joined back on the grouping keys and the latest date to fetch the
                ' amounts of that purchase, as in the per-store form.
                strSQL = strSQL & "                                          , LASTSIIRE  lt                                                 " & vbCrLf
                strSQL = strSQL & "                                          , SYOHN      sy                                                 " & vbCrLf
                strSQL = strSQL & "                                   WHERE    t1.KAISYA  = lt.KAISYA                                        " & vbCrLf
                strSQL = strSQL & "                                     AND    t1.TENPO   = lt.TENPO                                         " & vbCrLf
                strSQL = strSQL & "                                     AND    t1.JAN     = lt.JAN                                           " & vbCrLf
                strSQL = strSQL & "                                     AND    t1.LDATE   = lt.LDATE                                         " & vbCrLf
                strSQL = strSQL & "                                     AND    NVL(t1.SIIRE,0) = NVL(lt.SIIRE,0)                             " & vbCrLf
                ' SYOHN is matched on company and item only, without store, so each purchase row
                ' repeats once per live SYOHN row of that item; the DISTINCT above removes these
                ' repeats. An item still needs at least one live master row at some store to be
                ' ranked.
                strSQL = strSQL & "                                     AND    t1.KAISYA  = sy.KAISYA                                        " & vbCrLf
                strSQL = strSQL & "                                     AND    t1.JAN     = sy.CD                                            " & vbCrLf
                strSQL = strSQL & "                                     AND    NVL(sy.DELDATE,0) = 0                                         " & vbCrLf
                strSQL = strSQL & "                                ) t2                                                                      " & vbCrLf
                strSQL = strSQL & "                   ) t3                                                                                   " & vbCrLf
            End If
            ' Closes lt_list. The query that follows is the same for both forms and depends only
            ' on KAISYA, TENPO, JAN, SEQ and the selected values.
            strSQL = strSQL & "    )                                                                                                     " & vbCrLf
            strSQL = strSQL & "    -- 商品マスタ更新データ ------------------------------------" & vbCrLf
            ' Produces one row per live SYOHN row that has a SEQ 1 entry in lt_list. t1 is the
            ' newest supplier, t2 and t3 are the second and third ones, and t2 and t3 are NULL
            ' when the item had fewer suppliers in the range.
            strSQL = strSQL & "    SELECT     sy.KAISYA         AS KAISYA                      " & vbCrLf
            strSQL = strSQL & "             , sy.TENPO          AS TENPO                       " & vbCrLf
            strSQL = strSQL & "             , sy.CD             AS CD                          " & vbCrLf
            strSQL = strSQL & "             -- 仕入 -------------------------------------      " & vbCrLf
            ' The newest supplier and its DKIN and DKINS go into the main slot for every source
            ' row. Its UKIN and UKINS are selected into lt_list but are not written to SYOHN.
            strSQL = strSQL & "             , t1.SIIRE          AS SIIRE                       " & vbCrLf
            strSQL = strSQL & "             , t1.DKIN           AS DKIN                        " & vbCrLf
            strSQL = strSQL & "             , t1.DKINS          AS DKINS                       " & vbCrLf
            strSQL = strSQL & "             -- 仕入1 ------------------------------------      " & vbCrLf
            ' When a second supplier exists in the range, it fills slot 1. Otherwise, if the
            ' newest supplier was already the main supplier, slot 1 is kept; if not, the old main
            ' supplier shifts down into slot 1. With a master of 100, 200, 300 and only supplier
            ' 400 bought, SIIRE1 becomes 100; with only 100 bought, it stays 200.
            strSQL = strSQL & "             , CASE WHEN t2.SIIRE IS NOT NULL                   " & vbCrLf
            strSQL = strSQL & "                 THEN    t2.SIIRE                               " & vbCrLf
            strSQL = strSQL & "                 ELSE                                           " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN NVL(sy.SIIRE ,0) = t1.SIIRE        " & vbCrLf
            strSQL = strSQL & "                     THEN    NVL(sy.SIIRE1,0)                   " & vbCrLf
            strSQL = strSQL & "                     ELSE    NVL(sy.SIIRE ,0)                   " & vbCrLf
            strSQL = strSQL & "                   END                                          " & vbCrLf
            strSQL = strSQL & "               END               AS SIIRE1                      " & vbCrLf
            strSQL = strSQL & "             --                                                 " & vbCrLf
            ' DKIN1 and DKINS1 follow exactly the same choice as SIIRE1, so the slot 1 amounts
            ' stay with the supplier chosen for that slot.
            strSQL = strSQL & "             , CASE WHEN t2.SIIRE IS NOT NULL                   " & vbCrLf
            strSQL = strSQL & "                 THEN    t2.DKIN                                " & vbCrLf
            strSQL = strSQL & "                 ELSE                                           " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN NVL(sy.SIIRE ,0) = t1.SIIRE        " & vbCrLf
            strSQL = strSQL & "                     THEN    NVL(sy.DKIN1 ,0)                   " & vbCrLf
            strSQL = strSQL & "                     ELSE    NVL(sy.DKIN  ,0)                   " & vbCrLf
            strSQL = strSQL & "                   END                                          " & vbCrLf
            strSQL = strSQL & "               END               AS DKIN1                       " & vbCrLf
            strSQL = strSQL & "             --                                                 " & vbCrLf
            strSQL = strSQL & "             , CASE WHEN t2.SIIRE IS NOT NULL                   " & vbCrLf
            strSQL = strSQL & "                 THEN    t2.DKINS                               " & vbCrLf
            strSQL = strSQL & "                 ELSE                                           " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN NVL(sy.SIIRE ,0) = t1.SIIRE        " & vbCrLf
            strSQL = strSQL & "                     THEN    NVL(sy.DKINS1,0)                   " & vbCrLf
            strSQL = strSQL & "                     ELSE    NVL(sy.DKINS ,0)                   " & vbCrLf
            strSQL = strSQL & "                   END                                          " & vbCrLf
            strSQL = strSQL & "               END               AS DKINS1                      " & vbCrLf
            strSQL = strSQL & "             --                                                 " & vbCrLf
            ' Unlike the other slot 1 values, UKIN1 and UKINS1 do not come from t2 when a second
            ' supplier exists; they take the master's current UKIN and UKINS instead. Without t2
            ' they follow the same keep-or-shift rule as SIIRE1.
            strSQL = strSQL & "             , CASE WHEN t2.SIIRE IS NOT NULL                   " & vbCrLf
            strSQL = strSQL & "                 THEN    NVL(sy.UKIN  ,0)                       " & vbCrLf
            strSQL = strSQL & "                 ELSE                                           " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN NVL(sy.SIIRE ,0) = t1.SIIRE        " & vbCrLf
            strSQL = strSQL & "                     THEN    NVL(sy.UKIN1 ,0)                   " & vbCrLf
            strSQL = strSQL & "                     ELSE    NVL(sy.UKIN  ,0)                   " & vbCrLf
            strSQL = strSQL & "                   END                                          " & vbCrLf
            strSQL = strSQL & "               END               AS UKIN1                       " & vbCrLf
            strSQL = strSQL & "             --                                                 " & vbCrLf
            strSQL = strSQL & "             , CASE WHEN t2.SIIRE IS NOT NULL                   " & vbCrLf
            strSQL = strSQL & "                 THEN    NVL(sy.UKINS ,0)                       " & vbCrLf
            strSQL = strSQL & "                 ELSE                                           " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN NVL(sy.SIIRE ,0) = t1.SIIRE        " & vbCrLf
            strSQL = strSQL & "                     THEN    NVL(sy.UKINS1,0)                   " & vbCrLf
            strSQL = strSQL & "                     ELSE    NVL(sy.UKINS ,0)                   " & vbCrLf
            strSQL = strSQL & "                   END                                          " & vbCrLf
            strSQL = strSQL & "               END               AS UKINS1                      " & vbCrLf
            strSQL = strSQL & "             -- 仕入2 ------------------------------------                                                 " & vbCrLf
            ' Slot 2 takes the third-ranked supplier when there is one. Without a second supplier,
            ' it keeps SIIRE2 if the newest supplier was already in the main slot or slot 1, and
            ' otherwise takes the old SIIRE1. With a second but no third supplier, it compares the
            ' two new suppliers with the old SIIRE and SIIRE1, as the next branches show.
            strSQL = strSQL & "             , CASE WHEN t3.SIIRE IS NOT NULL                                                              " & vbCrLf
            strSQL = strSQL & "                 THEN    t3.SIIRE                                                                          " & vbCrLf
            strSQL = strSQL & "                 ELSE                                                                                      " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN t2.SIIRE IS NULL                                                              " & vbCrLf
            strSQL = strSQL & "                     THEN                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)                " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.SIIRE2,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE    NVL(sy.SIIRE1,0)                                                          " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                     ELSE                                                                                  " & vbCrLf
            ' If both new suppliers are among the old main supplier and slot 1, SIIRE2 is kept. If
            ' neither is, the old main supplier moves here. If exactly one is, the other of the
            ' old pair moves here. Trace with a master of 100, 200, 300: buying 400 then 500 gives
            ' 500, 400, 100; 100 then 400 gives 400, 100, 200; 200 then 100 gives 100, 200, 300.
            strSQL = strSQL & "                       CASE WHEN ( t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0) ) AND        " & vbCrLf
            strSQL = strSQL & "                                 ( t2.SIIRE = NVL(sy.SIIRE ,0) OR t2.SIIRE = NVL(sy.SIIRE1,0) )            " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.SIIRE2,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE                                                                              " & vbCrLf
            strSQL = strSQL & "                           CASE WHEN ( t1.SIIRE <> NVL(sy.SIIRE ,0) AND t1.SIIRE <> NVL(sy.SIIRE1,0) ) AND " & vbCrLf
            strSQL = strSQL & "                                     ( t2.SIIRE <> NVL(sy.SIIRE ,0) AND t2.SIIRE <> NVL(sy.SIIRE1,0) )     " & vbCrLf
            strSQL = strSQL & "                             THEN    NVL(sy.SIIRE ,0)                                                      " & vbCrLf
            strSQL = strSQL & "                             ELSE                                                                          " & vbCrLf
            ' Reached only when exactly one of t1 and t2 matches the old main supplier or slot 1.
            ' The matched supplier is found first in t1, otherwise in t2, and the old entry it did
            ' not match becomes slot 2.
            strSQL = strSQL & "                               CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)        " & vbCrLf
            strSQL = strSQL & "                                 THEN                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.SIIRE1,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.SIIRE ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                                 ELSE                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t2.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.SIIRE1,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.SIIRE ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                               END                                                                         " & vbCrLf
            strSQL = strSQL & "                           END                                                                             " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                   END                                                                                     " & vbCrLf
            strSQL = strSQL & "               END               AS SIIRE2                                                                 " & vbCrLf
            strSQL = strSQL & "             --                                                                                            " & vbCrLf
            ' DKIN2 and DKINS2 repeat the SIIRE2 decision with the corresponding amount columns,
            ' so the slot 2 amounts always belong to the supplier chosen for SIIRE2 by the same
            ' branch.
            strSQL = strSQL & "             , CASE WHEN t3.SIIRE IS NOT NULL                                                              " & vbCrLf
            strSQL = strSQL & "                 THEN    t3.DKIN                                                                           " & vbCrLf
            strSQL = strSQL & "                 ELSE                                                                                      " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN t2.SIIRE IS NULL                                                              " & vbCrLf
            strSQL = strSQL & "                     THEN                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)                " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.DKIN2 ,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE    NVL(sy.DKIN1 ,0)                                                          " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                     ELSE                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN ( t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0) ) AND        " & vbCrLf
            strSQL = strSQL & "                                 ( t2.SIIRE = NVL(sy.SIIRE ,0) OR t2.SIIRE = NVL(sy.SIIRE1,0) )            " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.DKIN2 ,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE                                                                              " & vbCrLf
            strSQL = strSQL & "                           CASE WHEN ( t1.SIIRE <> NVL(sy.SIIRE ,0) AND t1.SIIRE <> NVL(sy.SIIRE1,0) ) AND " & vbCrLf
            strSQL = strSQL & "                                     ( t2.SIIRE <> NVL(sy.SIIRE ,0) AND t2.SIIRE <> NVL(sy.SIIRE1,0) )     " & vbCrLf
            strSQL = strSQL & "                             THEN    NVL(sy.DKIN  ,0)                                                      " & vbCrLf
            strSQL = strSQL & "                             ELSE                                                                          " & vbCrLf
            strSQL = strSQL & "                               CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)        " & vbCrLf
            strSQL = strSQL & "                                 THEN                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.DKIN1 ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.DKIN  ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                                 ELSE                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t2.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.DKIN1 ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.DKIN  ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                               END                                                                         " & vbCrLf
            strSQL = strSQL & "                           END                                                                             " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                   END                                                                                     " & vbCrLf
            strSQL = strSQL & "               END               AS DKIN2                                                                  " & vbCrLf
            strSQL = strSQL & "             --                                                                                            " & vbCrLf
            strSQL = strSQL & "             , CASE WHEN t3.SIIRE IS NOT NULL                                                              " & vbCrLf
            strSQL = strSQL & "                 THEN    t3.DKINS                                                                          " & vbCrLf
            strSQL = strSQL & "                 ELSE                                                                                      " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN t2.SIIRE IS NULL                                                              " & vbCrLf
            strSQL = strSQL & "                     THEN                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)                " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.DKINS2,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE    NVL(sy.DKINS1,0)                                                          " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                     ELSE                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN ( t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0) ) AND        " & vbCrLf
            strSQL = strSQL & "                                 ( t2.SIIRE = NVL(sy.SIIRE ,0) OR t2.SIIRE = NVL(sy.SIIRE1,0) )            " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.DKINS2,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE                                                                              " & vbCrLf
            strSQL = strSQL & "                           CASE WHEN ( t1.SIIRE <> NVL(sy.SIIRE ,0) AND t1.SIIRE <> NVL(sy.SIIRE1,0) ) AND " & vbCrLf
            strSQL = strSQL & "                                     ( t2.SIIRE <> NVL(sy.SIIRE ,0) AND t2.SIIRE <> NVL(sy.SIIRE1,0) )     " & vbCrLf
            strSQL = strSQL & "                             THEN    NVL(sy.DKINS ,0)                                                      " & vbCrLf
            strSQL = strSQL & "                             ELSE                                                                          " & vbCrLf
            strSQL = strSQL & "                               CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)        " & vbCrLf
            strSQL = strSQL & "                                 THEN                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.DKINS1,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.DKINS ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                                 ELSE                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t2.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.DKINS1,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.DKINS ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                               END                                                                         " & vbCrLf
            strSQL = strSQL & "                           END                                                                             " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                   END                                                                                     " & vbCrLf
            strSQL = strSQL & "               END               AS DKINS2                                                                 " & vbCrLf
            strSQL = strSQL & "             --                                                                                            " & vbCrLf
            ' When a third supplier exists, UKIN2 and UKINS2 take the master's current UKIN and
            ' UKINS rather than t3's values. In every other case they follow the same branches as
            ' SIIRE2, using the UKIN and UKINS columns.
            strSQL = strSQL & "             , CASE WHEN t3.SIIRE IS NOT NULL                                                              " & vbCrLf
            strSQL = strSQL & "                 THEN    NVL(sy.UKIN  ,0)                                                                  " & vbCrLf
            strSQL = strSQL & "                 ELSE                                                                                      " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN t2.SIIRE IS NULL                                                              " & vbCrLf
            strSQL = strSQL & "                     THEN                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)                " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.UKIN2 ,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE    NVL(sy.UKIN1 ,0)                                                          " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                     ELSE                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN ( t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0) ) AND        " & vbCrLf
            strSQL = strSQL & "                                 ( t2.SIIRE = NVL(sy.SIIRE ,0) OR t2.SIIRE = NVL(sy.SIIRE1,0) )            " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.UKIN2 ,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE                                                                              " & vbCrLf
            strSQL = strSQL & "                           CASE WHEN ( t1.SIIRE <> NVL(sy.SIIRE ,0) AND t1.SIIRE <> NVL(sy.SIIRE1,0) ) AND " & vbCrLf
            strSQL = strSQL & "                                     ( t2.SIIRE <> NVL(sy.SIIRE ,0) AND t2.SIIRE <> NVL(sy.SIIRE1,0) )     " & vbCrLf
            strSQL = strSQL & "                             THEN    NVL(sy.UKIN  ,0)                                                      " & vbCrLf
            strSQL = strSQL & "                             ELSE                                                                          " & vbCrLf
            strSQL = strSQL & "                               CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)        " & vbCrLf
            strSQL = strSQL & "                                 THEN                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.UKIN1 ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.UKIN  ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                                 ELSE                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t2.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.UKIN1 ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.UKIN  ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                               END                                                                         " & vbCrLf
            strSQL = strSQL & "                           END                                                                             " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                   END                                                                                     " & vbCrLf
            strSQL = strSQL & "               END               AS UKIN2                                                                  " & vbCrLf
            strSQL = strSQL & "             --                                                                                            " & vbCrLf
            strSQL = strSQL & "             , CASE WHEN t3.SIIRE IS NOT NULL                                                              " & vbCrLf
            strSQL = strSQL & "                 THEN    NVL(sy.UKINS ,0)                                                                  " & vbCrLf
            strSQL = strSQL & "                 ELSE                                                                                      " & vbCrLf
            strSQL = strSQL & "                   CASE WHEN t2.SIIRE IS NULL                                                              " & vbCrLf
            strSQL = strSQL & "                     THEN                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)                " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.UKINS2,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE    NVL(sy.UKINS1,0)                                                          " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                     ELSE                                                                                  " & vbCrLf
            strSQL = strSQL & "                       CASE WHEN ( t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0) ) AND        " & vbCrLf
            strSQL = strSQL & "                                 ( t2.SIIRE = NVL(sy.SIIRE ,0) OR t2.SIIRE = NVL(sy.SIIRE1,0) )            " & vbCrLf
            strSQL = strSQL & "                         THEN    NVL(sy.UKINS2,0)                                                          " & vbCrLf
            strSQL = strSQL & "                         ELSE                                                                              " & vbCrLf
            strSQL = strSQL & "                           CASE WHEN ( t1.SIIRE <> NVL(sy.SIIRE ,0) AND t1.SIIRE <> NVL(sy.SIIRE1,0) ) AND " & vbCrLf
            strSQL = strSQL & "                                     ( t2.SIIRE <> NVL(sy.SIIRE ,0) AND t2.SIIRE <> NVL(sy.SIIRE1,0) )     " & vbCrLf
            strSQL = strSQL & "                             THEN    NVL(sy.UKINS ,0)                                                      " & vbCrLf
            strSQL = strSQL & "                             ELSE                                                                          " & vbCrLf
            strSQL = strSQL & "                               CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0) OR t1.SIIRE = NVL(sy.SIIRE1,0)        " & vbCrLf
            strSQL = strSQL & "                                 THEN                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t1.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.UKINS1,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.UKINS ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                                 ELSE                                                                      " & vbCrLf
            strSQL = strSQL & "                                   CASE WHEN t2.SIIRE = NVL(sy.SIIRE ,0)                                   " & vbCrLf
            strSQL = strSQL & "                                     THEN    NVL(sy.UKINS1,0)                                              " & vbCrLf
            strSQL = strSQL & "                                     ELSE    NVL(sy.UKINS ,0)                                              " & vbCrLf
            strSQL = strSQL & "                                   END                                                                     " & vbCrLf
            strSQL = strSQL & "                               END                                                                         " & vbCrLf
            strSQL = strSQL & "                           END                                                                             " & vbCrLf
            strSQL = strSQL & "                       END                                                                                 " & vbCrLf
            strSQL = strSQL & "                   END                                                                                     " & vbCrLf
            strSQL = strSQL & "               END               AS UKINS2                                                                 " & vbCrLf
            ' Old-style comma joins: the join rules are in the WHERE clause below, where the
            ' markers decide which tables are optional.
            strSQL = strSQL & "      FROM     SYOHN    sy                                      " & vbCrLf
            strSQL = strSQL & "             , lt_list  t1                                      " & vbCrLf
            strSQL = strSQL & "             , lt_list  t2                                      " & vbCrLf
            strSQL = strSQL & "             , lt_list  t3                                      " & vbCrLf
            strSQL = strSQL & "      WHERE    sy.KAISYA         = t1.KAISYA                    " & vbCrLf
            strSQL = strSQL & "        AND    sy.TENPO          = t1.TENPO                     " & vbCrLf
            strSQL = strSQL & "        AND    sy.CD             = t1.JAN                       " & vbCrLf
            strSQL = strSQL & "        AND    NVL(sy.DELDATE,0) = 0                            " & vbCrLf
            ' The inner condition SEQ = 1 drops every SYOHN row without purchases in the range, so
            ' such rows are not in the source and stay untouched.
            strSQL = strSQL & "        AND    t1.SEQ            = 1                            " & vbCrLf
            ' The (+) markers make t2 and t3 optional. The SEQ conditions must carry the marker
            ' too; otherwise the rank test would filter out items with only one or two suppliers
            ' instead of leaving t2 or t3 NULL.
            strSQL = strSQL & "        AND    t2.KAISYA(+)      = t1.KAISYA                    " & vbCrLf
            strSQL = strSQL & "        AND    t2.TENPO(+)       = t1.TENPO                     " & vbCrLf
            strSQL = strSQL & "        AND    t2.JAN(+)         = t1.JAN                       " & vbCrLf
            strSQL = strSQL & "        AND    t2.SEQ(+)         = 2                            " & vbCrLf
            strSQL = strSQL & "        AND    t3.KAISYA(+)      = t1.KAISYA                    " & vbCrLf
            strSQL = strSQL & "        AND    t3.TENPO(+)       = t1.TENPO                     " & vbCrLf
            strSQL = strSQL & "        AND    t3.JAN(+)         = t1.JAN                       " & vbCrLf
            strSQL = strSQL & "        AND    t3.SEQ(+)         = 3                            " & vbCrLf
            strSQL = strSQL & "    ) src                                                       " & vbCrLf
            ' The MERGE matches on the same key the source was read from, so every source row
            ' finds its own SYOHN row.
            strSQL = strSQL & "    ON (                                           " & vbCrLf
            strSQL = strSQL & "            dst.KAISYA = src.KAISYA                " & vbCrLf
            strSQL = strSQL & "        AND dst.TENPO  = src.TENPO                 " & vbCrLf
            strSQL = strSQL & "        AND dst.CD     = src.CD                    " & vbCrLf
            strSQL = strSQL & "    )                                              " & vbCrLf
            ' There is no WHEN NOT MATCHED branch, so the statement never inserts rows; it only
            ' updates product rows that already exist.
            strSQL = strSQL & "    WHEN MATCHED THEN UPDATE                       " & vbCrLf
            strSQL = strSQL & "      SET   SIIRE   = src.SIIRE                    " & vbCrLf
            strSQL = strSQL & "          , DKIN    = src.DKIN                     " & vbCrLf
            strSQL = strSQL & "          , DKINS   = src.DKINS                    " & vbCrLf
            strSQL = strSQL & "          --                                       " & vbCrLf
            strSQL = strSQL & "          , SIIRE1  = src.SIIRE1                   " & vbCrLf
            strSQL = strSQL & "          , DKIN1   = src.DKIN1                    " & vbCrLf
            strSQL = strSQL & "          , DKINS1  = src.DKINS1                   " & vbCrLf
            strSQL = strSQL & "          , UKIN1   = src.UKIN1                    " & vbCrLf
            strSQL = strSQL & "          , UKINS1  = src.UKINS1                   " & vbCrLf
            strSQL = strSQL & "          --                                       " & vbCrLf
            strSQL = strSQL & "          , SIIRE2  = src.SIIRE2                   " & vbCrLf
            strSQL = strSQL & "          , DKIN2   = src.DKIN2                    " & vbCrLf
            strSQL = strSQL & "          , DKINS2  = src.DKINS2                   " & vbCrLf
            strSQL = strSQL & "          , UKIN2   = src.UKIN2                    " & vbCrLf
            strSQL = strSQL & "          , UKINS2  = src.UKINS2                   " & vbCrLf
            ' The three stamp columns take the system date and time concatenated as integer
            ' literals, so every row updated in one run gets the same stamp.
            strSQL = strSQL & "          , HENDATE = " & gobjCommDB.mintSYSDATE.ToString & vbCrLf
            strSQL = strSQL & "          , KOSDATE = " & gobjCommDB.mintSYSDATE.ToString & vbCrLf
            strSQL = strSQL & "          , KOSTIME = " & gobjCommDB.mintSYSDATE_Time.ToString & vbCrLf
            ' Rows whose values would not change are skipped, so ExecuteNonQuery counts only
            ' changed rows and unchanged rows keep their old stamps. A NULL in a dst column makes
            ' its <> test unknown, so that column alone does not trigger an update.
            strSQL = strSQL & "      WHERE (                                      " & vbCrLf
            strSQL = strSQL & "                dst.SIIRE  <> src.SIIRE            " & vbCrLf
            strSQL = strSQL & "             OR dst.DKIN   <> src.DKIN             " & vbCrLf
            strSQL = strSQL & "             OR dst.DKINS  <> src.DKINS            " & vbCrLf
            strSQL = strSQL & "             --                                    " & vbCrLf
            strSQL = strSQL & "             OR dst.SIIRE1 <> src.SIIRE1           " & vbCrLf
            strSQL = strSQL & "             OR dst.DKIN1  <> src.DKIN1            " & vbCrLf
            strSQL = strSQL & "             OR dst.DKINS1 <> src.DKINS1           " & vbCrLf
            strSQL = strSQL & "             OR dst.UKIN1  <> src.UKIN1            " & vbCrLf
            strSQL = strSQL & "             OR dst.UKINS1 <> src.UKINS1           " & vbCrLf
            strSQL = strSQL & "             --                                    " & vbCrLf
            strSQL = strSQL & "             OR dst.SIIRE2 <> src.SIIRE2           " & vbCrLf
            strSQL = strSQL & "             OR dst.DKIN2  <> src.DKIN2            " & vbCrLf
            strSQL = strSQL & "             OR dst.DKINS2 <> src.DKINS2           " & vbCrLf
            strSQL = strSQL & "             OR dst.UKIN2  <> src.UKIN2            " & vbCrLf
            strSQL = strSQL & "             OR dst.UKINS2 <> src.UKINS2           " & vbCrLf
            strSQL = strSQL & "        )                                          " & vbCrLf
        End With

        '// SQL実行   
        Try
            ' The command uses mcnnMate as it stands. This method does not open that connection,
            ' so it has to be open when the function is called.
            With objCmd
                .Connection = mcnnMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                ' For a MERGE, ExecuteNonQuery returns the number of rows the WHEN MATCHED branch
                ' updated; that number is kept for the log.
                intIndex = .ExecuteNonQuery()
            End With
            ' Logs the store and date ranges, the operator entry of mcntHP_NAME converted with
            ' CLng, and the update count. The 00000 format only sets a minimum width, so
            ' eight-digit dates print in full. This line is inside the Try, so an entry CLng
            ' cannot convert sends control to the Catch after the MERGE has run.
            gobjCommDB.psbログ出力(gstrPGMID & ",最終仕入処理 ,開始取得店舗 : " & Format(gobjLastSiire.minttenpo_S, "00000") & ",終了取得店舗 : " & Format(gobjLastSiire.mintTenpo_E, "00000") & ",開始範囲日付 : " & Format(gobjLastSiire.mintLDate_S, "00000") & ",終了範囲日付 : " & Format(gobjLastSiire.mintLDate_E, "00000") & ",担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME.Item(HP2_NAME.C_HP_NAME_担当者)), "#0") & ",更新件数 : " & intIndex.ToString)
        Catch Err As Exception
            ' Any exception from setting up the command, executing it or writing the success log
            ' lands here. The message is logged first and then the full SQL text, which is
            ' complete because every value was embedded in strSQL.
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc最終仕入処理_パフォーマンス改善 , " & Err.Message)
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc最終仕入処理_パフォーマンス改善 , " & strSQL)
            ' The one place where the return value changes from the True set at the start, so
            ' False always means an exception inside this Try.
            Fnc最終仕入処理_パフォーマンス改善 = False
        End Try

        ' These lines run after both success and failure, so the finishing message appears even
        ' when the function returns False.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "最終仕入終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ' Refresh makes the control repaint at once, so the final message is visible before
        ' control returns to the caller.
        gFrmプリント範囲.CntFP.Refresh()
    End Function

End Class

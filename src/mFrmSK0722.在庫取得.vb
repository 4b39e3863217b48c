' Fetches current stock into the item-stock tables inside one Oracle transaction. sub在庫取得_実行処理
' clears gdtbMain and fills gFrm集計明細's parameters through sub集計明細_共通項目作成. It shows that dialog
' modally and returns if cancelled, then runs subdtbData_To_dtbMain_Syori. Next it opens a
' transaction on mcnnMate, hands it to gobjSyohn, initialises stock and writes each gdtbMain row.
' When both store-lock flags are 1, Fnc店舗固定_Main makes a second pass over gdtbMainSub. The
' transaction commits only if every step succeeded, otherwise it rolls back, and progress is
' reported through gFrmプリント範囲's function-key panel.
Imports System.Data.OracleClient

Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

#Region "メンバー定数"
    ''' <summary>
    ''' Holds one string per report setting: name, title, range items, date fields, check and radio
    ''' states, and printer header and printer values.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String

        Public Xml年月日 As String
        Public Xml年月日２ As String
        Public Xml年月日３ As String
        Public Xml年月日４ As String
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        'プリンター設定
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String

    End Structure

#End Region

#Region "メンバー変数"
    '集計処理用
#End Region

#Region "集計明細_共通項目作成"
    ''' <summary>
    ''' Must run before gFrm集計明細.ShowDialog, because the dialog works from the parameters set here.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()

        ' The date text is converted whatever the mode, so text that is not a valid date throws
        ' here, even though only mode 1 uses dtmDate.
        Dim dtmDate As Date = gFrmプリント範囲.txt日付From.Text

        With gFrm集計明細

            .subPara_new()
            .gintDataTableNo = 1
            .gintBaraType = C_バラ         'バラデータ型取得
            .gblnFrmDisp = True
            .gintTanaDate = 0

            ' Hints go into slots 4, 6 and 8 only; the other slots keep whatever subPara_new
            ' leaves in them.
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_3) */ "
            .gParaヒント(6).strHinto = " /*+ INDEX(sitzm sitzm_idx_3) */ "
            .gParaヒント(8).strHinto = " /*+ INDEX(idotz idotz_idx_3) */ "

            .gPara基本(E_基本.店舗).intGroup = 0
            .gPara基本(E_基本.商品).intGroup = 1

            ' From and To always get the same day, so one day is fetched. Modes 0 and 2 strip the
            ' slashes from the entered yyyy/MM/dd text, and mode 1 uses the day after it.
            Select Case mintAutoMode
                Case 0, 2
                    .gPara基本(E_基本.日付).lngFrom = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")    '集計日付（自）
                    .gPara基本(E_基本.日付).lngTo = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")    '集計日付（至）
                    .gPara基本(E_基本.日付).blnWhereFlag = False
                Case 1
                    dtmDate = dtmDate.AddDays(1)
                    .gPara基本(E_基本.日付).lngFrom = Format(dtmDate, "yyyyMMdd") '集計日付（自）
                    .gPara基本(E_基本.日付).lngTo = Format(dtmDate, "yyyyMMdd")   '集計日付（至）
                    .gPara基本(E_基本.日付).blnWhereFlag = False
                Case 3
                    ' HHmm is read as a number, so 11:59 gives 1159 < 1200 and yesterday is used,
                    ' while 12:00 gives 1200 and today is used.
                    If CInt(Format(Now, "HHmm")) < 1200 Then
                        .gPara基本(E_基本.日付).lngFrom = Format(Now.AddDays(-1), "yyyyMMdd")   '集計日付（自）
                        .gPara基本(E_基本.日付).lngTo = Format(Now.AddDays(-1), "yyyyMMdd")   '集計日付（至）
                        .gPara基本(E_基本.日付).blnWhereFlag = False
                    Else
                        .gPara基本(E_基本.日付).lngFrom = Format(Now, "yyyyMMdd") '集計日付（自）
                        .gPara基本(E_基本.日付).lngTo = Format(Now, "yyyyMMdd")   '集計日付（至）
                        .gPara基本(E_基本.日付).blnWhereFlag = False
                    End If
            End Select
            ' 99999 lets the screen choose the stores. The store filter is dropped only for From =
            ' 0 and To ≥ 99999; for example, From 1 To 99999 keeps it on. Any other setting pins
            ' both ends to the configured store.
            If gintIni処理店舗 = 99999 Then
                If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                    .gPara基本(E_基本.店舗).blnWhereFlag = False
                Else
                    .gPara基本(E_基本.店舗).blnWhereFlag = True
                End If
                .gPara基本(E_基本.店舗).lngFrom = gFrmプリント範囲.txt店舗From.Text
                .gPara基本(E_基本.店舗).lngTo = gFrmプリント範囲.txt店舗To.Text
            Else
                .gPara基本(E_基本.店舗).blnWhereFlag = True
                .gPara基本(E_基本.店舗).lngFrom = gintIni処理店舗
                .gPara基本(E_基本.店舗).lngTo = gintIni処理店舗
            End If
            .gPara基本(E_基本.商品).blnWhereFlag = True
            .gPara基本(E_基本.商品).lngFrom = 1
            .gPara基本(E_基本.商品).lngTo = 99999999999999

            ' Slots 1 and 7–10 take the sign 1 and slot 11 (cost) takes −1.
            .gPara取得(1).blnGetFlag = True
            .gPara取得(1).intTotal41 = 1    '件数

            .gPara取得(7).blnGetFlag = True
            .gPara取得(7).intTotal41 = 1    '数量
            .gPara取得(8).blnGetFlag = True
            .gPara取得(8).intTotal41 = 1    '売上額
            .gPara取得(9).blnGetFlag = True
            .gPara取得(9).intTotal41 = 1    '粗利額
            .gPara取得(10).blnGetFlag = True 'オーナー料額
            .gPara取得(10).intTotal41 = 1
            .gPara取得(11).blnGetFlag = True
            .gPara取得(11).intTotal41 = -1    '原価金額

            .gPara取得(C_年月日２F).blnGetFlag = True

            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True
        End With
    End Sub
#End Region

#Region "現在在庫取得実行処理"
    Private Sub sub在庫取得_実行処理()

        ' This is the single success flag. Any failing step sets it to False, and the transaction
        ' is then rolled back.
        Dim bolSub As Boolean = True                        '関数戻り値：True=>処理結果ＯＫ、False=>処理結果ＮＧ

        '在庫取得中メッセージの表示（５）

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = "在庫取得処理"
            .CntHP.mcntHP_Disp()
        End With

        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ取得中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        '在庫更新用に、データテーブル作成///////////////////////////////////////////
        gdtbMain.Clear()

        With gFrm集計明細
            Call sub集計明細_共通項目作成()

            .ShowDialog()         'モーダルで指定されたフォームを起動する。
            ' A cancelled dialog is logged and left before the transaction exists, so nothing is
            ' written.
            If .gblnCancel = False Then
            Else
                gobjCommDB.psbログ出力(gstrPGMID & ",在庫取得処理　中止されました。")
                Exit Sub
            End If
            '///////////////////////////////////////////////////////////////////////
        End With

        Dim trnOracle As OracleTransaction
        '**********************************************************
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ集計中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        subdtbData_To_dtbMain_Syori()

        '**********************************************************

        '在庫更新中メッセージの表示（５）
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "データ更新中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        '更新処理開始
        With gobjSyohn
            trnOracle = mcnnMate.BeginTransaction
            .mtrnOracle = trnOracle
            .mintKaisya = gintIni会社

            ' With the store lock on, the first pass runs with store range 0..0, and the real
            ' range is applied later in Fnc店舗固定_Main.
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo_S = 0
                .mintTenpo_E = 0
            Else
                .mintTenpo_S = gFrm集計明細.gPara基本(E_基本.店舗).lngFrom
                .mintTenpo_E = gFrm集計明細.gPara基本(E_基本.店舗).lngTo
            End If
            .sub商品_Clear_All()

            .mudtSYOHN(0).mintTNMTNO = gintIni端末
            .mudtSYOHN(0).mstrPGMID = gstrPGMID

            If .Fnc商品在庫_初期化() = True Then

                '************************************
                gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count - 1
                Dim drwMain As DataRow
                For ii As Integer = 0 To gdtbMain.Rows.Count - 1
                    gFrmプリント範囲.CntFP.mcntFPintPbar(1) = ii
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                    drwMain = gdtbMain.Rows(ii)
                    ' The first row that fails stops the loop, so later rows are skipped and the
                    ' whole transaction rolls back.
                    If .Fnc商品在庫_設定(drwMain) = False Then
                        bolSub = False
                        Exit For
                    End If
                Next

            Else
                bolSub = False
            End If
        End With

        '************************************
        If bolSub = True Then
            ' The second pass runs only if the first pass succeeded and both lock flags are 1.
            If gintSyohnTenpoLock = 1 Then
                If gintSyohnTenpoLock_Zaiko = 1 Then
                    bolSub = Fnc店舗固定_Main()
                End If
            End If
        End If

        If bolSub = True Then
            trnOracle.Commit()
            ' The log is written only after a commit. The staff header text goes through CLng, so
            ' it must be numeric.
            gobjCommDB.psbログ出力(gstrPGMID & ",在庫取得処理 ," &
                                    "開始取得店舗 : " & Format(gobjSyohn.mintTenpo_S, "00000") &
                                    ",終了取得店舗 : " & Format(gobjSyohn.mintTenpo_E, "00000") &
                                    ",取得日付 : " & gFrmプリント範囲.txt日付From.Text &
                                    ",担当者 : " & Format(CLng(gFrmプリント範囲.CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者)), "#0") & "," &
                                    "更新件数 : " & Format(gdtbMain.Rows.Count, "#######0"))
        Else
            trnOracle.Rollback()
        End If
        ' This message appears after a commit or a rollback alike, so it does not show whether the
        ' update succeeded.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "在庫更新終了しました。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gFrmプリント範囲.CntFP.Refresh()

    End Sub
#End Region

#Region "店舗固定の場合に、処理する"
    ''' <summary>
    ''' Reloads the item stock object with the dialog's real store range and applies each
    ''' gdtbMainSub row. It then deletes zero-stock items, returning True only when every step
    ''' succeeds.
    ''' </summary>
    Private Function Fnc店舗固定_Main() As Boolean

        Fnc店舗固定_Main = True

        Dim ii As Integer
        Dim drwMain As DataRow
        '********************************************
        With gobjSyohn
            ' CInt narrows the Long range, so a store number above the Integer range throws here.
            .mintTenpo_S = CInt(gFrm集計明細.gPara基本(E_基本.店舗).lngFrom)
            .mintTenpo_E = CInt(gFrm集計明細.gPara基本(E_基本.店舗).lngTo)

            .sub商品_Clear_All()

            .mudtSYOHN(0).mintTNMTNO = gintIni端末
            .mudtSYOHN(0).mstrPGMID = gstrPGMID

            If .Fnc商品在庫_初期化() = True Then

                '************************************
                gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMainSub.Rows.Count - 1
                For ii = 0 To gdtbMainSub.Rows.Count - 1
                    gFrmプリント範囲.CntFP.mcntFPintPbar(1) = ii
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                    drwMain = gdtbMainSub.Rows(ii)
                    If .Fnc店舗固定_処理(drwMain) = False Then
                        Fnc店舗固定_Main = False
                        Exit For
                    End If
                Next
                ' Zero-stock items are deleted only when every row succeeded; otherwise False goes
                ' back to the caller, which rolls back.
                If Fnc店舗固定_Main = True Then
                    Fnc店舗固定_Main = .Fnc店舗固定_ZeroSyohn_Delete()
                End If
            Else
                Fnc店舗固定_Main = False
            End If
        End With

    End Function
#End Region

End Class

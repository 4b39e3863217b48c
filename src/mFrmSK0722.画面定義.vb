' Prepares and opens the print-range dialog held in gFrmプリント範囲 once this form is shown, and
' supplies the XML screen definition it relies on. subXml_画面定義_Read loads the definition file from
' gstrAPL_PATH. When that file is absent, subXML_NoFile writes a default one instead, and in both
' cases the result goes to subXml_to_項目Data; a failed read closes this form. The Shown handler
' then wires the child's events to this form's handlers, shares the definition arrays with it, and
' fills its header and function-key bar. It also sets default check and radio states, applies the
' command-driven period choice from subCommand_処理, and shows the dialog modally. This form closes
' itself as soon as the dialog returns.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml.Serialization


Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

    '******************************************************************************
    '処理概要:  フォーム初期処理（プリント範囲画面の設定と表示）
    '関 数 名:  Private Sub FrmSK0722_Shown()
    '返    却:  
    '機能説明:  プリント範囲画面へ定義体を渡し、ヘッダー・ファンクションを設定して表示する
    '備    考:  
    '******************************************************************************
    Private Sub FrmSK0722_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim ii As Integer
        ' Load で閉じた時（画面定義が読めない時）は範囲画面を出さない
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        ' Create and configure the child form.
        With gFrmプリント範囲
            'イベントを発生させるオブジェクトに自分を関連付け
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            ' The child's events are routed to handlers of this form, so text entry, focus loss
            ' and check/radio changes in the dialog are handled here. They must be attached before
            ' ShowDialog, because that call blocks until the dialog closes.
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg

            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg


            'ファイル名あて込み
            .mstr画面定義_File = Me.mstr画面定義_File

            '画面定義書（コマンド事項設定項目数分だけ定義）
            ReDim .gudtCommandData(gudtCommandData.Length)
            ' Arrays are reference types, so after this assignment the child holds the same array
            ' object as this form, and the array made by the ReDim above is replaced. The same
            ' holds for the three assignments below. Writes made through either form, such as
            ' those in subCommand_処理, are therefore seen by both.
            .gudtCommandData = gudtCommandData

            '画面定義書（チェック項目数分だけ定義）
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            '画面定義書（ラジオボタン項目数分だけ定義）
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            'APPL Nameの設定
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            ' The caption is the program ID followed by the title with full-width and half-width
            ' spaces removed. For example, a title of "在庫 取得" gives gstrPGMID & "在庫取得".
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            'ヘッダー処理
            .CntHP.mcntHP_Init()
            ' Header slots 0 to 7 hold title, name, version, and label/value pairs for store,
            ' terminal and person in charge. Slot 11 is filled below only when a printer is
            ' defined.
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            ' At this point the person-in-charge number is formatted with "####0", so 42 shows as
            ' "42". It is rewritten zero-padded after the function bar is drawn.
            .CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者) = Format(glngIni担当者, "####0")

            ' The default definition written by subXML_NoFile sets Xmlプリンター to an empty string, so
            ' with that file slot 11 keeps whatever mcntHP_Init left there.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター

            End If

            .CntHP.mcntHP_Disp()

            '-----------------------------------------------
            '    FUNCTION (NAVI MENU BUTTON SET) 
            '-----------------------------------------------
            .CntFP.mcntFP_Init()

            ' Index 0 is switched on here, but the copy loop below starts at 1, so this flag never
            ' reaches Fkey.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(C_F終了) = True 'F1
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了"
            .CntFP.mcntFPcolBColor(C_F終了) = System.Drawing.Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = System.Drawing.Color.Black

            .CntFP.mcntFPintF_FUNC(C_F中止) = True 'F3
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止"
            .CntFP.mcntFPcolBColor(C_F中止) = System.Drawing.Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止) = System.Drawing.Color.Red

            ' F5 to F8 (display, immediate print, PDF, CSV) are drawn disabled on this screen.
            ' Their Fkey entries are also set False further down.
            .CntFP.mcntFPintF_FUNC(C_F印刷) = False 'F5
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示"
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示

            .CntFP.mcntFPintF_FUNC(C_F即印刷) = False 'F6
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ) = False 'F7
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ) = False 'F8
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ


            .CntFP.mcntFPintF_FUNC(C_F実行) = True 'F12
            .CntFP.mcntFPstrL_NAME(C_F実行) = "F12"
            .CntFP.mcntFPstrB_NAME(C_F実行) = "実行"
            .CntFP.mcntFPcolBColor(C_F実行) = System.Drawing.Color.WhiteSmoke
            .CntFP.mcntFPcolFColor(C_F実行) = System.Drawing.Color.DarkGreen

            ' Ctrl+F1 and Ctrl+F5 are drawn disabled in the bar. Their Fkey entries are still set
            ' True after the bar is displayed, so the drawn state and Fkey differ for these two
            ' keys.
            .CntFP.mcntFPintF_FUNC(C_F担当) = False 'ctrl+F1
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1 "
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者"
            .CntFP.mcntFPcolBColor(C_F担当) = System.Drawing.Color.LightGray
            .CntFP.mcntFPcolFColor(C_F担当) = System.Drawing.Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定) = False 'ctrl+F5
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5 "
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定"
            .CntFP.mcntFPcolBColor(C_F設定) = System.Drawing.Color.LightGray
            .CntFP.mcntFPcolFColor(C_F設定) = System.Drawing.Color.Black


            ' C_クラスT is 24, so every CntFP flag array must hold at least 25 entries. The ctrl keys
            ' sit at 12+n (ctrl+F1 at 13, ctrl+F5 at 17).
            For ii = 1 To C_クラスT
                ' Copies the bar's enable flags into the child's Fkey array for indexes 1 to
                ' C_クラスT. Fkey then mirrors the bar until the explicit assignments below override
                ' it.
                .Fkey(ii) = .CntFP.mcntFPintF_FUNC(ii)
            Next

            .CntFP.cntsubFP_Disp(1)

            '中止スイッチをOFFにしておく
            .mblnChk_Cancel = False

            ' Zero-padded to five digits, so 42 becomes "00042". The header is redrawn so the new
            ' value appears.
            .CntHP.mcntHP_NAME(HP2_NAME.C_HP_NAME_担当者) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()


            ' These explicit settings replace the copied values for the listed keys and are made
            ' before the child's subFkey_Function is called.
            .Fkey(C_F終了) = True
            .Fkey(C_F中止) = True
            .Fkey(C_F印刷) = False
            .Fkey(C_F即印刷) = False
            .Fkey(C_FＰＤＦ) = False
            .Fkey(C_FＣＳＶ) = False
            .Fkey(C_F実行) = True
            .Fkey(C_F担当) = True
            .Fkey(C_F設定) = True
            .subFkey_Function()
            ' With the default definition from subXML_NoFile, these are the 個別店舗 and 店舗合計 boxes of
            ' check group 1 and the 部門別 item of radio group 1.
            .gudtチェックボックス項目Data(C_チェック1).mblnchkNm1_Chk = True
            .gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = True
            .gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True


            ' Must run after the radio array is shared with the child above, because it writes the
            ' period choice straight into the child's array.
            Call subCommand_処理()

            'メインスレッドで動かす
            .ShowDialog()
            ' ShowDialog returns only when the dialog closes. This form is then closed as well, so
            ' it never stays open without the dialog.
            Me.Close()
        End With

    End Sub

    ''' <summary>
    ''' Does nothing unless radio group 2 has mintFlag = 1. It reads the second command item (index
    ''' 1) and sets exactly one period flag to True. It does not clear the other flags, which keep
    ''' the values they had in the definition.
    ''' </summary>
    Private Sub subCommand_処理()

        '----------------------------------------------------------------------------------------
        '機能：コマンド事項から期間指定ラジオボタンの初期選択を設定する
        '入力項目：
        '　　　コマンド事項
        '       ｺﾏﾝﾄﾞ２：ラジオボタン
        '　　　　（日、週、月、4半期。年）
        '　　　　１：日
        '　　　　２：週
        '　　　　３：月
        '　　　　４：４半期
        '　　　　５：年
        '　　　　６：期間
        '　　　　上記以外・未指定：期間
        '----------------------------------------------------------------------------------------
        'ラジオボタン（スイッチ取得処理(集計項目ラジオボタン)）
        '集計項目選択有りの場合
        With gFrmプリント範囲
            If .gudtラジオボックス項目Data(C_ラジオ2).mintFlag = 1 Then
                ' In Visual Basic, a String compared with = Nothing is also True for "", so an
                ' empty command item takes this branch as well.
                If gudtCommandData(1).mstrConnand = Nothing Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                ElseIf IsNumeric(gudtCommandData(1).mstrConnand) = False Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                ElseIf CInt(gudtCommandData(1).mstrConnand) = 0 Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                Else
                    ' Values pass IsNumeric first, so " 3 " selects item 3 (月次). CInt rounds
                    ' halves to even, so "2.5" selects item 2 and "3.5" selects item 4. Values
                    ' such as "-1" or "7" fall to Case Else and select item 6, the 期間指定 entry in
                    ' the default definition.
                    Select Case CInt(gudtCommandData(1).mstrConnand)
                        Case 1
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm1_Chk = True
                        Case 2
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm2_Chk = True
                        Case 3
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm3_Chk = True
                        Case 4
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm4_Chk = True
                        Case 5
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm5_Chk = True
                        Case 6
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                        Case Else
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    End Select
                End If
            End If
        End With
        Exit Sub

    End Sub

    '********************************************************************************
    '処理概要:  Xml画面定義体の読込処理
    '関 数 名:  Private Sub subXml_画面定義_Read()
    '返    却:  なし
    '機能説明:  Xml画面定義体の読込処理
    '備    考:  
    '********************************************************************************
    Private Sub subXml_画面定義_Read()

        Dim objStreamreader As StreamReader
        ' The definition path is the application folder plus the file name set on this form. For
        ' the Shown handler to pass a file name to the child, mstr画面定義_File must be set before
        ' this method runs.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        ' XML 項目定義は存在しない？  
        If File.Exists(mstrXml画面定義_File) = False Then
            ' When no definition file exists, a default one is written to this same path, so the
            ' next start finds it and takes the deserialize branch instead.
            Call subXML_NoFile()
            '項目Dataへカラルデータを移し変える
            Call subXml_to_項目Data()

            Exit Sub
        End If

        ' XML 項目定義の読み込み
        objStreamreader = New StreamReader(mstrXml画面定義_File, Shift_JIS)

        Try
            ' Deserialize returns Object. The assignment without a cast compiles because Option
            ' Strict is Off, and the conversion to the definition type happens at run time.
            mXml画面定義 = serializer.Deserialize(objStreamreader)
            ' The reader is closed before the definition is converted, so the file is not held
            ' open while the item data is built.
            objStreamreader.Close()

            '項目Dataへカラルデータを移し変える
            Call subXml_to_項目Data()

        Catch ex As Exception

            ' On any read or conversion error, message number 90 is looked up through the shared
            ' database object and shown only if the lookup succeeds.
            With gobjCommDB
                'メッセージ番号(90) 
                If .FncGET_MSG(90, 90) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With

            objStreamreader.Close()
            ' Closing here ends this form while it is still loading. The Shown handler's check on
            ' gFrmプリント範囲 covers the case where the dialog form does not exist.
            Me.Close()
        End Try

    End Sub

    '********************************************************************************
    '処理概要:  Xmlファイルが無い時の処理
    '関 数 名:  Private Sub subXML_NoFile()
    '返    却:  なし
    '機能説明:  Xmlファイルが無いため、ダミーディフォルト定義を作成して保存する
    '備    考:  
    '********************************************************************************
    Private Sub subXML_NoFile()

        '****************************************** 　　    0123456789 12345678 12345678 1234 123 123 12345 12345 12345678911234567892123456789312345678941234567895123456789612
        With Me.mXml画面定義
            ' Each entry is one comma-separated record whose columns follow this first row. For
            ' example, the 店舗 record has Key 003, PosX 0220, PosY 0124, a range of 0 to 99999 and
            ' NnsMaxByte 5, which matches the five digits of its upper limit.
            .Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
            .Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,在庫取得・最終仕入                                               ,                  ,"
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            .Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
            .Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0176,0000,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
            .Xml日付 = "Dummy,基準日付*:     ,0001,001,0220,0202,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000008,00000000,日付を設定してください。                                   ,                  ,"
            .Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0234,0003,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
            .Xml分類 = "Dummy,分類*:         ,0000,005,0220,0286,0004,0001,0006,00000,0000,分類                  ,000000000,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
            .Xml部門 = "Dummy,部門*:         ,0000,006,0220,0336,0005,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
            .Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0006,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
            .Xmlメーカー = "Dummy,ブランド*: ,0000,008,0220,0386,0007,0001,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
            .Xml商品 = "Dummy,商品*:         ,0000,010,0220,0498,0000,0001,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
            .Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"

            .Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
            .Xml委託 = "Dummy,委託   :     　,0000,019,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
            .Xmlレポート = "Dummy,レポート : ,0000,015,0220,0582,0000,0001,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
            .Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

            ' Unlike the numeric rows, 品番 leaves InitFrom blank and uses a 15-character InitTo,
            ' which matches its NnsMaxByte of 15.
            .Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0006,0001,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
            .Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0436,0007,0001,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
            .Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0486,0008,0001,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
            .Xml季節 = "Dummy,シーズン*: 　　,0000,021,0220,0486,0009,0001,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
            .Xml年月日 = "Dummy,年月日*:     ,0000,001,0220,0386,0010,0001,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
            .Xml年月日２ = "Dummy,年月日２*: ,0000,001,0220,0436,0011,0001,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
            .Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0012,0001,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
            .Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0013,0001,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

            ' Check and radio records use a different layout: a flag, a caption and four numbers
            ' for the group, then up to six groups of flag, X, Y and label.
            .Xmlチェック1 = "Dummy,0,プリント店舗,220,410,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            .Xmlチェック2 = "Dummy,0,プリント店舗,222,400,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            .Xmlラジオ1 = "　Dummy,0,プリント明細,220,480,590,062,1,152,024,部門別  ,1,388,024,分類別  ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            ' The six items of radio group 2 are 日次, 週, 月次, ４半期, 年次 and 期間指定, each 40 apart on Y
            ' (40 to 240). This order is what subCommand_処理 assumes when it maps command values 1
            ' to 6 to mblnchkNm1_Chk through mblnchkNm6_Chk.
            .Xmlラジオ2 = "　Dummy,0,期間指定    ,220,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"
            '------------------------------------------------------------------------------------------------------
            .Xml帳票ヘッダーA = "Dummy,日売上,週売上,月売上,9999/99/99,9999/99/99-9999/99/99,9999/99/99-9999/99/99,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,"
            .Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーC = "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
            ' An empty printer means the Shown handler leaves header slot 11 unset.
            .Xmlプリンター = ""
        End With

        ' XMLファイルの生成
        Dim objStreamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        ' The StreamWriter is opened with append False, so any existing file is overwritten.
        ' Writing with Shift_JIS matches the encoding that subXml_画面定義_Read uses to read the file
        ' back.
        serializer.Serialize(objStreamWriter, mXml画面定義)
        objStreamWriter.Close()


    End Sub

#Region " 共通変数定義 "

    'XML 定義体

#End Region

#Region " 共通定数定義 "

    ''' <summary>
    ''' Upper bound of the loop that copies function-key flags into Fkey in the Shown handler. Each
    ''' array indexed by that loop must reach at least this index.
    ''' </summary>
    Private Const C_クラスT As Integer = 24

#End Region


End Class

' Starts and shuts down the program from a small, disabled form. On load, it runs the common
' start-up in gobjCommDB and opens a database connection or reuses one that is already open. It
' then gives that connection and gobjCommDB to every helper object and copies the XML start-up
' settings into globals. Next it reads a series of settings rows and the system record, and builds
' the data tables. On close, it writes some values back to the settings and runs the common
' shutdown. It closes the connection only if the load opened it, then releases the shared objects.
Option Strict Off
Option Explicit On

Imports clsCommDB.clsCommDB
Imports System.Xml.Serialization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

#Region "定数"

    ''' <summary>
    ''' True only when the load opened the connection itself; the close handler uses it to leave a
    ''' borrowed connection open.
    ''' </summary>
    Private mblnDBOpen As Boolean
    Private mstrXml画面定義_File As String               'ファイル名

    ''' <summary>
    ''' Screen definition that subXml_画面定義_Read fills; it is public so other code can read it.
    ''' </summary>
    Public mXml画面定義 As XmlData                       '画面情報

    '************************************
    Private mTxtBox As NnsTextBox.NnsTextBox    'テキストボックス
    Private mintTag As Integer              'フォームタグ
    Private mstrCommand As String           '引き数
    Private mintAutoMode As Integer         'オートモード
    Private mintSiire_Co As Integer         '仕入データー取得数
    Private mintGetDate As Integer          '対象データー日付
    Private mintYoyaku_Co As Integer        '予約データー取得数


    Private mintGetDate_Tax As Integer '消費税切換え日付取得
    Private mdrdMate_Tax As OracleClient.OracleDataReader
    Private mtrnOra_Tax As OracleClient.OracleTransaction

    Private mintSYSDATE_Tax As Integer   '業務日付保存
    Private mintSYSDATE_Time_Tax As Integer

    Private mintBHNZAIHYO_GetDate As Integer          '対象データー日付
    Private mintBHNZAIHYO_Yoyaku_Co As Integer        '予約データー取得数

#Region "ファンクションキー"
    ''' <summary>
    ''' Function-key numbers used to pick the action for a pressed key.
    ''' </summary>
    Private Const C_F終了 = 1
    Private Const C_F中止 = 3
    Private Const C_F印刷 = 5
    Private Const C_F即印刷 = 6
    Private Const C_FＰＤＦ = 7
    Private Const C_FＣＳＶ = 8
    Private Const C_F実行 = 12
    Private Const C_F担当 = 13
    Private Const C_F設定 = 17
#End Region
#Region "コントロール"
    ''' <summary>
    ''' Control identifiers; 担当者変更 uses 91, outside the 1–23 run of the others.
    ''' </summary>
    Private Const C_店舗 = 1
    Private Const C_年月 = 2
    Private Const C_日付 = 3
    Private Const C_大分 = 4
    Private Const C_分類 = 5
    Private Const C_部門 = 6
    Private Const C_仕入先 = 7
    Private Const C_メーカー = 8
    Private Const C_商品 = 9
    Private Const C_得意先 = 10
    Private Const C_担当者 = 11
    Private Const C_担当者変更 = 91
    Private Const C_クラス = 12
    Private Const C_委託 = 13
    Private Const C_レポート = 14
    Private Const C_レジ = 15
    Private Const C_品番 = 16
    Private Const C_カラー = 17
    Private Const C_サイズ = 18
    Private Const C_季節 = 19
    Private Const C_年月日 = 20
    Private Const C_年月日２ = 21
    Private Const C_年月日３ = 22
    Private Const C_年月日４ = 23

    ''' <summary>
    ''' Paired numbers: each T constant below is its F partner plus one (店舗 1/2, 季節 37/38, 年月日
    ''' 39/40); クラス, 品番 and 年月日２–４ have no T partner.
    ''' </summary>
    Private Const C_店舗F = 1
    Private Const C_年月F = 3
    Private Const C_日付F = 5
    Private Const C_大分F = 7
    Private Const C_分類F = 9
    Private Const C_部門F = 11
    Private Const C_仕入先F = 13
    Private Const C_メーカーF = 15
    Private Const C_商品F = 17
    Private Const C_得意先F = 19
    Private Const C_担当者F = 21
    Private Const C_クラスF = 23
    Private Const C_品番F = 31
    Private Const C_季節F = 37
    Private Const C_年月日F = 39

    Private Const C_店舗T = 2
    Private Const C_年月T = 4
    Private Const C_日付T = 6
    Private Const C_大分T = 8
    Private Const C_分類T = 10
    Private Const C_部門T = 12
    Private Const C_仕入先T = 14
    Private Const C_メーカーT = 16
    Private Const C_商品T = 18
    Private Const C_得意先T = 20
    Private Const C_担当者T = 22
    Private Const C_季節T = 38
    Private Const C_年月日T = 40

    Private Const C_チェック1 = 1
    Private Const C_チェック2 = 2
    Private Const C_ラジオ1 = 1
    Private Const C_ラジオ2 = 2

    Private Const C_ヘッダー1 = 1
    Private Const C_ヘッダー2 = 2
    Private Const C_ヘッダー3 = 3
    Private Const C_ヘッダー4 = 4

#End Region
    ''' <summary>
    ''' Two codes, 0 and 1, told apart by the names 基本 and バラ.
    ''' </summary>
    Private Const C_基本 = 0
    Private Const C_バラ = 1
#End Region

#Region "Windows フォーム デザイナで生成されたコード "
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes designer components only on an explicit Dispose call, not from a finalizer.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'mFrmSK0722
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(104, 19)
        Me.ControlBox = False
        Me.Enabled = False
        Me.ForeColor = System.Drawing.Color.White
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mFrmSK0722"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.TransparencyKey = System.Drawing.Color.White
        Me.ResumeLayout(False)

    End Sub
#End Region

    Private Sub mFrmSK0722_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Format pads the staff code to five digits (42 becomes "00042"). These write-backs happen
        ' before psb共通終了 runs and before gobjCommDB is set to Nothing below.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.psb共通終了()
        ' A connection borrowed in the load is not closed here, so its opener can keep using it.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If
        ' Releases every shared object; nothing may use them after this handler.
        gobjCommDB = Nothing
        gobjSyohn = Nothing
        gobjLastSiire = Nothing
        gobjBaihn = Nothing
        gobjBHNZAIHYO = Nothing
        gobjTanto = Nothing
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing
        gobjSNAME = Nothing
        gobjBUMON = Nothing
        gobjBaihn2 = Nothing
    End Sub

    Private Sub mFrmSK0722_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills the shared version text, and passes the start-up folder to the common object
        ' before pfc共通開始 runs.
        gstrVER = "Ver " & Me.ProductVersion
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' If the common start-up fails, End stops the whole application at once, without running
        ' the close handler.
        If Not gobjCommDB.pfc共通開始(Nothing) Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。", MsgBoxStyle.OkOnly)
            End
            Exit Sub
        End If
        ' Opens a new connection only if none is open, and records that this form owns it;
        ' otherwise it gives the existing open connection to gobjCommDB.
        If mcnnMate.State = ConnectionState.Closed Then
            If Not gobjCommDB.pfcDBOpen() Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。", MsgBoxStyle.OkOnly)
                End
                Exit Sub
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If
        ' Every helper must get the connection and gobjCommDB here, before the first settings
        ' lookup and the system read below use them.
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjLastSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjBaihn.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gobjBUMON.mcnnMate = gobjCommDB.mcnnMate
        gobjBHNZAIHYO.mcnnMate = gobjCommDB.mcnnMate
        gobjBaihn2.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjLastSiire.mobjcommDB = gobjCommDB
        gobjBaihn.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB
        gobjBUMON.mobjcommDB = gobjCommDB
        gobjBHNZAIHYO.mobjcommDB = gobjCommDB
        gobjBaihn2.mobjcommDB = gobjCommDB
        ' Takes the database system date and time as the program's start date and time.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time
        ' CInt and CLng turn the setting strings into numbers; a value that is not numeric raises
        ' an InvalidCastException and stops the load.
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintIni複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintINI最終仕入Set = CInt(gobjCommDB.Xml初期設定.Xml最終仕入Set)
        gintINI最終仕入Ref = CInt(gobjCommDB.Xml初期設定.Xml最終仕入Ref)
        gintINI原価GetType = CInt(gobjCommDB.Xml初期設定.Xml原価GetType)
        ' The defaults are set first, so a failed lookup leaves them at 0.
        gintSBumon_Send = 0
        gintINI部門原価率 = 0
        ' Each settings lookup fills row 0 of mudtSNAME with the company, main key 999 and a sub
        ' key, then calls fncその他名_get. On success, CInt rounds the decimal values, using banker's
        ' rounding for halves (2.5 gives 2).
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 36
            If .fncその他名_get() Then
                gintINI部門原価率 = CInt(.mudtSNAME(0).mdecVALUE1)
                gintSBumon_Send = CInt(.mudtSNAME(0).mdecVALUE2)
            End If
        End With
        gintSyohnTenpoLock = 0
        gintSyohnTenpoLock_Zaiko = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get() Then
                gintSyohnTenpoLock = CInt(.mudtSNAME(0).mdecVALUE1)
                gintSyohnTenpoLock_Zaiko = CInt(.mudtSNAME(0).mdecVALUE2)
            End If
        End With
        ' Passes the store-lock value to the product object, which keeps its own copy of this
        ' setting.
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock
        ' The default is -30. A non-zero VALUE1 under sub key 59 is stored negated, so 45 becomes
        ' -45; zero or a failed lookup keeps -30.
        gint最終仕入_Date = -30
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 59
            If .fncその他名_get() AndAlso CInt(.mudtSNAME(0).mdecVALUE1) <> 0 Then
                gint最終仕入_Date = CInt(.mudtSNAME(0).mdecVALUE1) * -1
            End If
        End With
        gintHinWari_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 143
            If .fncその他名_get() Then
                gintHinWari_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gintKMF_RANK_UP_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 156
            If .fncその他名_get() Then
                gintKMF_RANK_UP_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gintItakUriSir_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 260
            If .fncその他名_get() Then
                gintItakUriSir_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gintKAKUDOUP_Auto_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 191
            If .fncその他名_get() Then
                gintKAKUDOUP_Auto_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gintMT0556_Auto_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 369
            If .fncその他名_get() Then
                gintMT0556_Auto_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gintRCTBMP_Auto_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 370
            If .fncその他名_get() Then
                gintRCTBMP_Auto_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gintMH0529_Auto_Go = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 373
            If .fncその他名_get() Then
                gintMH0529_Auto_Go = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' Keeps the raw command-line argument string for later use.
        mstrCommand = Command()
        subXml_画面定義_Read()
        ' 画面定義が読めずに閉じた時は、解放済みの共通オブジェクトを使わずに終える
        If gobjCommDB Is Nothing Then Exit Sub
        ' Clears the system object before reading, so only this company's record, set in row 0, is
        ' fetched. 期首 and 締日 come from that record.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        ' The table set-up routines run only after the settings and system values above are
        ' loaded, and the staff check runs last.
        subMainDataTable_Set()
        subLastSiire_Set()
        subdtbBAIHN_Set()
        subgdtbBumon_Genka_Set()
        SubMainSubDataTable_Set()
        subTANTO_Check()
    End Sub
End Class

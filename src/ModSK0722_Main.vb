Option Strict Off
Option Explicit On

''' <summary>
''' SK0722 の共通変数（設定値・会社スイッチ・共通オブジェクト・起動する他プログラム）
''' </summary>
Public Module ModSK0722_Main

    ''' <summary>
    ''' 起動処理。Mono の WinForms は使用不可（Enabled = False）のフォームへの Close を無視し、入れ子の
    ''' モーダル表示中に閉じたメインフォームでは Application.Run が終わらないため、起動フォームを
    ''' 使用可にしてモーダルで表示する。
    ''' </summary>
    <STAThread()> Public Sub Main()
        Dim frm As New mFrmSK0722
        frm.Enabled = True
        ' ShowDialog returns only after this form has closed, so Main ends only once the whole run
        ' inside the form is over.
        frm.ShowDialog()
    End Sub

#Region "帳票ヘッダー項目"
    ''' <summary>
    ''' Each entry holds thirty header name strings. The array gudt帳票ヘッダー項目Data below has five such
    ''' entries, indices 0 to 4.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure
#End Region

#Region "共通オブジェクト"
    ''' <summary>
    ''' Each object here is created once and shared by all code that uses this module, so a setting
    ''' left on one object carries over to its next user.
    ''' </summary>
    Public gobjCommDB As New clsCommDB.clsCommDB
    ''' <summary>
    ''' Fnc予約価格変更処理 begins its transaction on this connection and enlists its command in it. No
    ''' connection string is set on this line.
    ''' </summary>
    Public mcnnMate As New System.Data.OracleClient.OracleConnection
    Public gFrmプリント範囲 As New Frmプリント範囲.mFrmプリント範囲
    Public gFrm集計明細 As New Frm集計明細.mFrm集計明細
    Public gFrmMs_Get As New FrmMs_Get.mFrmMs_Get
    ''' <summary>
    ''' subMainSub_Insert sets this object's store lock to 0 for its check and leaves it at 1
    ''' afterwards, so any later caller sees 1.
    ''' </summary>
    Public gobjSyohn As New clsSYOHN.mclsSYOHN
    Public gobjLastSiire As New clsLASTSIIRE.mclsLASTSIIRE
    Public gobjBaihn As New clsBAIHN.mclsBAIHN
    ''' <summary>
    ''' This is a second, separate instance of the same class, so values set on gobjBaihn do not
    ''' change it.
    ''' </summary>
    Public gobjBaihn2 As New clsBAIHN.mclsBAIHN
    Public gobjBHNZAIHYO As New clsBHNZAIHYO.mclsBHNZAIHYO
    Public gobjTanto As New clsTANTO.mclsTANTO
    Public gobjSNAME As New clsSNAME.mclsSNAME
    Public gobjBUMON As New clsBUMON.mclsBUMON
    Public gobjSystm As New clsSYSTM.mclsSYSTM
    Public gobj日付管理 As New cls共通.mCls日付管理
    Public gobjPassWord As New FrmPassWord.mFrmPassWord
#End Region

#Region "夜間処理から起動するプログラム"
    ''' <summary>
    ''' Fnc顧客ランク自動更新処理 shows this form modally when gintKMF_RANK_UP_Go is 1, and shows gobjランク自動更新２
    ''' when it is 2.
    ''' </summary>
    Public gobjランク自動更新 As New SK1091.mFrmSK1091
    Public gobjランク自動更新２ As New SK1092.mFrmSK1092
    ''' <summary>
    ''' These six objects share one form class and differ only in the string passed to its
    ''' constructor.
    ''' </summary>
    Public gobjMH0529 As New 夜間連携.mFrm夜間連携("MH0529")
    Public gobj売価差額在庫 As New 夜間連携.mFrm夜間連携("MT0556")
    Public gobj品番割引 As New 夜間連携.mFrm夜間連携("品番割引")
    Public gobj委託売上仕入 As New 夜間連携.mFrm夜間連携("委託売上仕入")
    Public gobj格下格上実行 As New 夜間連携.mFrm夜間連携("格下格上")
    Public gobjMT0140 As New 夜間連携.mFrm夜間連携("MT0140")
#End Region

#Region "データテーブル・画面定義"
    ''' <summary>
    ''' gdtbMain totals sales points and amounts per store and product code. subMainDataTable_Set
    ''' builds its columns and key.
    ''' </summary>
    Public gdtbMain As New DataTable
    ''' <summary>
    ''' This table is filled only when gintSyohnTenpoLock is non-zero and gintSyohnTenpoLock_Zaiko
    ''' is 1. It keeps the real store that gdtbMain folds to 0.
    ''' </summary>
    Public gdtbMainSub As New DataTable
    Public gdtbLastSiire As New DataTable
    Public gdtbBumon_Genka As New DataTable
    Public gdtbSub As New DataTable

    ''' <summary>
    ''' In Visual Basic the number is the upper bound, so this array has 24 entries, indices 0 to
    ''' 23. The next four arrays hold 3, 3, 6 and 5 entries.
    ''' </summary>
    Public gudt項目Data(23) As Frmプリント範囲.udt項目Data
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.udtボックス項目Data
    Public gudtラジオボックス項目Data(2) As Frmプリント範囲.udtボックス項目Data
    Public gudtCommandData(5) As Frmプリント範囲.udtCommandData
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
#End Region

#Region "画面・キー"
    ''' <summary>
    ''' This value starts every log line written by Fnc予約価格変更処理 and Fnc予約価格変更_SYOHN. The MERGE also
    ''' writes it to the PGMID column of SYOHN.
    ''' </summary>
    Public gstrPGMID As String = "SK0722"
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    Public gcolB表示 As Color = Color.WhiteSmoke
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.WhiteSmoke
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.WhiteSmoke
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.WhiteSmoke
    Public gcolFＣＳＶ As Color = Color.Black
    Public gintRbnFlag1, gintRbnFlag2, gintRbnFlag3, gintRbnFlag4 As Integer
#End Region

#Region "初期設定"
    ''' <summary>
    ''' The MERGE filters BAIHN_TAX by KAISYA with this value, and it is set on gobjSyohn before
    ''' each product check.
    ''' </summary>
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    ''' <summary>
    ''' The MERGE writes this value to TNMTNO on every SYOHN row it updates.
    ''' </summary>
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintINI最終仕入Set As Integer
    Public gintINI最終仕入Ref As Integer
    Public gintINI原価GetType As Integer
#End Region

#Region "会社スイッチ（SNAME 999）・システム値"
    Public gintINI部門原価率 As Integer         '36 VALUE1
    Public gintSBumon_Send As Integer           '36 VALUE2
    ''' <summary>
    ''' A non-zero value folds every store into store 0 in gdtbMain. With it non-zero, a
    ''' gintSyohnTenpoLock_Zaiko of 1 also fills gdtbMainSub per store.
    ''' </summary>
    Public gintSyohnTenpoLock As Integer        '40 VALUE1
    Public gintSyohnTenpoLock_Zaiko As Integer  '40 VALUE2
    Public gint最終仕入_Date As Integer         '59
    Public gintHinWari_Go As Integer            '143
    ''' <summary>
    ''' A value of 1 runs gobjランク自動更新 with the store range, and 2 runs gobjランク自動更新２ with only the
    ''' date. Any other value runs neither.
    ''' </summary>
    Public gintKMF_RANK_UP_Go As Integer        '156
    Public gintKAKUDOUP_Auto_Go As Integer      '191
    Public gintItakUriSir_Go As Integer         '260
    Public gintMT0556_Auto_Go As Integer        '369
    Public gintRCTBMP_Auto_Go As Integer        '370
    Public gintMH0529_Auto_Go As Integer        '373
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
#End Region

End Module

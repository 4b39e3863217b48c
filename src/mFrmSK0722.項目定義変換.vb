' Turns comma-separated screen-definition strings into entries of shared arrays: screen items,
' check-box and radio groups, report-header captions and command strings. subXml_to_項目Data drives
' the conversion: it splits each property of mXml画面定義 and passes the parts, with a target index,
' to the converter for that kind of entry. Every converter skips element 0 and reads fixed
' positions, so an entry with too few parts throws. The form must have loaded mXml画面定義 and set
' mstrCommand before that call. The file also re-validates the configured staff member and walks
' gdtbSub row by row while updating a progress display.
Imports NnsTextBox
Imports System.Data
Imports System.Data.OracleClient
Imports SK0722.ModSK0722_Main
Imports SK0722.ModSK0722_Mate
Imports SK0722.ModSK0722_Sbt
Imports SK0722.ModSK0722_Taxprint

Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

#Region " 変数定義 "

    ''' <summary>
    ''' Serializer bound to the XmlData type, created once for each form instance.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0
    Private mdtbBAIHN As New DataTable
    Private mcmdMate_Tax As New OracleCommand
    Private mdtbBHNZAIHYO As New DataTable

#End Region

    ''' <summary>
    ''' Location of the screen-definition XML, kept as a relative path with a leading backslash.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\SK0722_現在在庫取得.xml"

    ''' <summary>
    ''' Encoding object looked up once by name, so each later use shares the same instance.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding _
        = System.Text.Encoding.GetEncoding("Shift_JIS")

    'コントロール配列定数宣言
    Const C_委託F As Integer = 25
    ''' <summary>
    ''' The F/T constants occupy consecutive positions: 25/26, 27/28, 29/30. The converters below
    ''' also use them as plain array positions 25 to 30.
    ''' </summary>
    Const C_レポートF As Integer = 27
    Const C_レジF As Integer = 29

    Const C_委託T As Integer = 26
    Const C_レポートT As Integer = 28
    Const C_レジT As Integer = 30

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the shared definition arrays from the loaded screen definition. To add a screen item,
    ''' you need an XML property, an index constant and one Split-and-convert pair here. An entry
    ''' that is short or malformed raises an exception from its converter, and conversion stops at
    ''' that entry.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strData() As String

        gudt項目Data(0).mintHome = 14

        'タイトル
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(strData, 0)

        '店舗
        strData = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(strData, C_店舗)

        '年月
        strData = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(strData, C_年月)

        '日付
        strData = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(strData, C_日付)

        '大分類
        strData = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(strData, C_大分)

        '分類
        strData = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(strData, C_分類)

        '部門
        strData = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strData, C_部門)

        '仕入先
        strData = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strData, C_仕入先)

        'メーカー
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strData, C_メーカー)

        '商品
        strData = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strData, C_商品)

        '得意先
        strData = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(strData, C_得意先)

        '担当者
        strData = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strData, C_担当者)

        'クラス
        strData = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(strData, C_クラス)

        '委託
        strData = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strData, C_委託)

        'レポート
        strData = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(strData, C_レポート)

        'レジ
        strData = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(strData, C_レジ)

        '品番
        strData = Split(mXml画面定義.Xml品番, ",")
        sub各項目定義変換処理(strData, C_品番)

        'カラー(アイテム)
        strData = Split(mXml画面定義.Xmlカラー, ",")
        sub各項目定義変換処理(strData, C_カラー)

        'サイズ(スタイル)
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        sub各項目定義変換処理(strData, C_サイズ)

        '季節
        strData = Split(mXml画面定義.Xml季節, ",")
        sub各項目定義変換処理(strData, C_季節)

        '年月日
        strData = Split(mXml画面定義.Xml年月日, ",")
        sub各項目定義変換処理(strData, C_年月日)

        '年月日2
        strData = Split(mXml画面定義.Xml年月日２, ",")
        sub各項目定義変換処理(strData, C_年月日２)

        '年月日3
        strData = Split(mXml画面定義.Xml年月日３, ",")
        sub各項目定義変換処理(strData, C_年月日３)

        '年月日4
        strData = Split(mXml画面定義.Xml年月日４, ",")
        sub各項目定義変換処理(strData, C_年月日４)

        '---------------- ADD START     2010/03/11 現在在庫取得対応  --------------------
        'チェック1
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        ' Check-box and radio groups use their own field layout and go into separate arrays, not
        ' into gudt項目Data.
        subチェックボックス定義変換処理(strData, C_チェック1)

        'チェック2
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(strData, C_チェック2)

        'ラジオ1
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        subラジオボックス定義変換処理(strData, C_ラジオ1)

        'ラジオ2
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(strData, C_ラジオ2)
        '---------------- ADD END       2010/03/11 現在在庫取得対応  --------------------

        '帳票ヘッダー項目A
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Each header line A to D must supply 30 captions, at positions 1 through 30.
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー1)

        '帳票ヘッダー項目B
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー2)

        '帳票ヘッダー項目C
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー3)

        '帳票ヘッダー項目D
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー4)

        'プリンター名
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' The command string follows its own layout: up to five parts, with no leading unused
        ' element.
        strData = Split(mstrCommand, ",")
        subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

    ''' <summary>
    ''' Part i goes into command slot i+1, so slot 0 is never written. Parts beyond the fifth are
    ''' ignored, and slots with no matching part keep their earlier value. For example, "A,B" sets
    ''' slot 1 to "A" and slot 2 to "B" and leaves slots 3 to 5 unchanged.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copies header captions 1 to 30 from the same positions in strData, as text with no
    ''' conversion. The array needs at least 31 elements (indexes 0 to 30), or an
    ''' IndexOutOfRangeException is raised partway through and the earlier captions stay assigned.
    ''' Element 0 is never read.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intK As Integer)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm5 = strData(5)

        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm10 = strData(10)

        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm15 = strData(15)

        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm20 = strData(20)

        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm23 = strData(23)

        '-------  ADD START   2008/04/21 Ver.1.02  ----------'
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm24 = strData(C_クラスT)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm25 = strData(C_委託F)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm26 = strData(C_委託T)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm27 = strData(C_レポートF)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm28 = strData(C_レポートT)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm29 = strData(C_レジF)
        gudt帳票ヘッダー項目Data(intK).mstrHeaderNm30 = strData(C_レジT)
        '-------  ADD   END   2008/04/21 Ver.1.02  ----------'

    End Sub

#Region "チェックボックス情報設定処理"

    ''' <summary>
    ''' Layout: 1 flag, 2 group-box name, 3–4 location, 5–6 size. Then come six blocks of four
    ''' fields (shown flag, X, Y, caption), where block n starts at 7+4(n−1). For example, block 6
    ''' starts at 27 and ends at 30. Numeric and Boolean fields go through CInt and CBool, so text
    ''' that can't be converted throws InvalidCastException to the caller.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, _
                                                      ByVal intK As Integer)

        gudtチェックボックス項目Data(intK).mintFlag = CInt(strData(1))
        gudtチェックボックス項目Data(intK).mstrGbxNm = strData(2)
        gudtチェックボックス項目Data(intK).mintLocationX = CInt(strData(3))
        gudtチェックボックス項目Data(intK).mintLocationY = CInt(strData(4))
        gudtチェックボックス項目Data(intK).mintSizeWidth = CInt(strData(5))
        gudtチェックボックス項目Data(intK).mintSizeHeight = CInt(strData(6))
        gudtチェックボックス項目Data(intK).mblnchkNm1Flag = CBool(strData(7))
        gudtチェックボックス項目Data(intK).mintchkNm1_X = CInt(strData(8))
        gudtチェックボックス項目Data(intK).mintchkNm1_Y = CInt(strData(9))
        gudtチェックボックス項目Data(intK).mstrchkNm1 = strData(10)
        gudtチェックボックス項目Data(intK).mblnchkNm2Flag = CBool(strData(11))
        gudtチェックボックス項目Data(intK).mintchkNm2_X = CInt(strData(12))
        gudtチェックボックス項目Data(intK).mintchkNm2_Y = CInt(strData(13))
        gudtチェックボックス項目Data(intK).mstrchkNm2 = strData(14)
        gudtチェックボックス項目Data(intK).mblnchkNm3Flag = CBool(strData(15))
        gudtチェックボックス項目Data(intK).mintchkNm3_X = CInt(strData(16))
        gudtチェックボックス項目Data(intK).mintchkNm3_Y = CInt(strData(17))
        gudtチェックボックス項目Data(intK).mstrchkNm3 = strData(18)
        gudtチェックボックス項目Data(intK).mblnchkNm4Flag = CBool(strData(19))
        gudtチェックボックス項目Data(intK).mintchkNm4_X = CInt(strData(20))
        gudtチェックボックス項目Data(intK).mintchkNm4_Y = CInt(strData(21))
        gudtチェックボックス項目Data(intK).mstrchkNm4 = strData(22)
        gudtチェックボックス項目Data(intK).mblnchkNm5Flag = CBool(strData(23))
        ' From here the positions come from the constants, continuing block 5 (X, Y, caption) and
        ' then all of block 6.
        gudtチェックボックス項目Data(intK).mintchkNm5_X = CInt(strData(C_クラスT))
        gudtチェックボックス項目Data(intK).mintchkNm5_Y = CInt(strData(C_委託F))
        gudtチェックボックス項目Data(intK).mstrchkNm5 = strData(C_委託T)
        gudtチェックボックス項目Data(intK).mblnchkNm6Flag = CBool(strData(C_レポートF))
        gudtチェックボックス項目Data(intK).mintchkNm6_X = CInt(strData(C_レポートT))
        gudtチェックボックス項目Data(intK).mintchkNm6_Y = CInt(strData(C_レジF))
        gudtチェックボックス項目Data(intK).mstrchkNm6 = strData(C_レジT)

    End Sub

#End Region

#Region "ラジオボックス情報設定処理"

    ''' <summary>
    ''' Uses the same 31-element layout and conversions as the check-box converter, but writes into
    ''' the radio array.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, _
                                                      ByVal intK As Integer)

        gudtラジオボックス項目Data(intK).mintFlag = CInt(strData(1))
        gudtラジオボックス項目Data(intK).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(intK).mintLocationX = CInt(strData(3))
        gudtラジオボックス項目Data(intK).mintLocationY = CInt(strData(4))
        gudtラジオボックス項目Data(intK).mintSizeWidth = CInt(strData(5))
        gudtラジオボックス項目Data(intK).mintSizeHeight = CInt(strData(6))
        gudtラジオボックス項目Data(intK).mblnchkNm1Flag = CBool(strData(7))
        gudtラジオボックス項目Data(intK).mintchkNm1_X = CInt(strData(8))
        gudtラジオボックス項目Data(intK).mintchkNm1_Y = CInt(strData(9))
        gudtラジオボックス項目Data(intK).mstrchkNm1 = strData(10)
        gudtラジオボックス項目Data(intK).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(intK).mintchkNm2_X = CInt(strData(12))
        gudtラジオボックス項目Data(intK).mintchkNm2_Y = CInt(strData(13))
        gudtラジオボックス項目Data(intK).mstrchkNm2 = strData(14)
        gudtラジオボックス項目Data(intK).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(intK).mintchkNm3_X = CInt(strData(16))
        gudtラジオボックス項目Data(intK).mintchkNm3_Y = CInt(strData(17))
        gudtラジオボックス項目Data(intK).mstrchkNm3 = strData(18)
        gudtラジオボックス項目Data(intK).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(intK).mintchkNm4_X = CInt(strData(20))
        gudtラジオボックス項目Data(intK).mintchkNm4_Y = CInt(strData(21))
        gudtラジオボックス項目Data(intK).mstrchkNm4 = strData(22)
        gudtラジオボックス項目Data(intK).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(intK).mintchkNm5_X = CInt(strData(C_クラスT))
        gudtラジオボックス項目Data(intK).mintchkNm5_Y = CInt(strData(C_委託F))
        gudtラジオボックス項目Data(intK).mstrchkNm5 = strData(C_委託T)
        gudtラジオボックス項目Data(intK).mblnchkNm6Flag = CBool(strData(C_レポートF))
        gudtラジオボックス項目Data(intK).mintchkNm6_X = CInt(strData(C_レポートT))
        gudtラジオボックス項目Data(intK).mintchkNm6_Y = CInt(strData(C_レジF))
        gudtラジオボックス項目Data(intK).mstrchkNm6 = strData(C_レジT)

    End Sub

#End Region

    ''' <summary>
    ''' Reads item fields 1 to 18, so strData needs at least 19 elements. Numeric fields are
    ''' converted with CInt or CLng and throw on text that can't be converted.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intK As Integer)

        gudt項目Data(intK).mstrName = strData(1)
        gudt項目Data(intK).mintFlag = CInt(strData(2))
        gudt項目Data(intK).mintKey = CInt(strData(3))
        gudt項目Data(intK).mintPosX = CInt(strData(4))
        gudt項目Data(intK).mintPosY = CInt(strData(5))
        gudt項目Data(intK).mintIndex = CInt(strData(6))
        gudt項目Data(intK).mintTabStop = CInt(strData(7))
        gudt項目Data(intK).mintHome = CInt(strData(8))
        gudt項目Data(intK).mintOrder = CInt(strData(9))
        gudt項目Data(intK).mintNoteFlag = CInt(strData(10))
        gudt項目Data(intK).mstrNoteContents = strData(11)
        ' Field 12 is converted only when the item flag is 1; otherwise the value is forced to 0.
        ' For example, flag "0" with field 12 "x" gives 0 and raises no error.
        If gudt項目Data(intK).mintFlag = 1 Then
            gudt項目Data(intK).mintToTxtFlag = CInt(strData(12))
        Else
            gudt項目Data(intK).mintToTxtFlag = 0
        End If
        ' The 品番 item keeps its initial From/To values as trimmed text. Every other item converts
        ' fields 13 and 14 with CLng and fills the numeric pair instead.
        If intK = C_品番 Then
            gudt項目Data(intK).mstrInitFrom = strData(13).Trim()
            gudt項目Data(intK).mstrInitTo = strData(14).Trim()
        Else
            gudt項目Data(intK).mlngInitFrom = CLng(strData(13))
            gudt項目Data(intK).mlngInitTo = CLng(strData(14))
        End If
        gudt項目Data(intK).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intK).mintCopyFlag = CInt(strData(16))
        gudt項目Data(intK).mstrMemo1 = strData(17)
        gudt項目Data(intK).mstrMemo2 = strData(18)

    End Sub

    ''' <summary>
    ''' Confirms the configured staff code through gobjTanto. When the check fails, it replaces the
    ''' code with the first row of a lookup and saves the new code and level to the initial-settings
    ''' XML. If the lookup or the detail load fails, the globals and the XML stay as they were.
    ''' </summary>
    Private Sub subTANTO_Check()
        Dim dtbTemp担当者 As New DataTable
        Dim lng担当CD As Long = 0
        Dim drwTmp As DataRow

        With gobjTanto
            .mintKAISYA = gintIni会社
            .mlngCD = glngIni担当者

            If .fncTANTO_Check() = True Then
                '変更無し
            Else
                dtbTemp担当者.Clear()
                If .fncSQL_DataTable_Index_Get(dtbTemp担当者) = True Then
                    ' When the lookup reports success, the code takes it for granted that the
                    ' table has at least one row and a "CD" column.
                    drwTmp = dtbTemp担当者.Rows(0)
                    lng担当CD = CLng(drwTmp("CD"))
                    .mlngTANTO = lng担当CD

                    ' The object is cleared before its first detail slot is loaded, so the detail
                    ' load sees only the replacement code.
                    .sub_Clear_All()
                    .mudtTANTO(0).mintKAISYA = gintIni会社
                    .mudtTANTO(0).mlngCD = lng担当CD
                    If .fnc担当者_get() = True Then
                        glngIni担当者 = lng担当CD
                        gintIni担当Level = .mudtTANTO(0).mintLEVELNO
                        ' The code is saved padded to five digits, so 42 becomes "00042". The
                        ' level is saved with at least one digit.
                        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者 _
                                                                        , "00000")
                        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level _
                                                                        , "0")
                        ' Changes to the globals and to Xml初期設定 are persisted only by this write.
                        gobjCommDB.subXML初期設定_WRITE()
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Passes each gdtbSub row, in table order, to SubLastSiireData_syori and advances the progress
    ''' display before each row.
    ''' </summary>
    Private Sub subdtbSub_To_dtbLastSiire_Syori()
        Dim intK As Integer

        '進捗バー用
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbSub.Rows.Count - 1
        For intK = 0 To gdtbSub.Rows.Count - 1
            '進捗バー用
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intK
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            SubLastSiireData_syori(gdtbSub.Rows(intK))
        Next

    End Sub

End Class

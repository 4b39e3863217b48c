' Keeps an in-memory last-purchase table, gdtbLastSiire, keyed by TENPO and JAN, and runs the
' range form gFrmプリント範囲 when it is shown. Each row holds a current SIIRE price set plus two older
' sets with the suffixes 1 and 2. SubLastSiireData_syori takes one sales row at a time: it seeds a
' missing row from product data loaded through gobjSyohn, rotates the older slots, then writes the
' sale's values into the current slot through sublastsiire_Update. gFrmプリント範囲_ShownGo sets the
' shared mintAutoMode, and the three Fnc functions read it to turn the form's date into a yyyyMMdd
' run date before showing their dialogs.
Option Strict Off
Option Explicit On

Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

#Region "グローバル変数"

#End Region
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 最終仕入Table を更新
    ''' </summary>
    ''' <param name="dRow">売上データ</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub SubLastSiireData_syori(ByVal dRow As DataRow)
        Dim drows As DataRow = Nothing
        ' Four slots: index 0 is the sale's SIIRE, and indexes 1 to 3 are filled later from the
        ' existing row's SIIRE, SIIRE1 and SIIRE2 for comparison.
        Dim intChk_Siire(3) As Integer
        Dim intSiire_Tenpo As Integer
        Dim lngCd As Long

        ' With Option Strict Off these reads convert implicitly, so a DBNull or non-numeric value
        ' in TENPO, JAN or SIIRE throws here before any table change is made.
        intSiire_Tenpo = dRow.Item("TENPO")
        lngCd = dRow.Item("JAN")
        intChk_Siire(0) = dRow.Item("SIIRE")


        '■ 商品テーブルから仕入先コード取得する
        With gobjSyohn
            ' Clears earlier lookup results before the key is set, so fnc商品_get works only from
            ' company, store and JAN.
            Call .sub商品_Clear_All()
            .mudtSYOHN(0).mintKAISYA = gintIni会社
            .mudtSYOHN(0).mintTENPO = intSiire_Tenpo
            .mudtSYOHN(0).mlngCD = lngCd
            If .fnc商品_get() = True Then
                Dim keyValues(1) As Object
                keyValues(0) = intSiire_Tenpo
                keyValues(1) = lngCd
                ' Rows.Find with a two-value array needs gdtbLastSiire's primary key to be exactly
                ' two columns in the order TENPO, JAN, or Find throws.
                drows = gdtbLastSiire.Rows.Find(keyValues)

                ' Seeding happens only when the product lookup succeeded and no row exists yet, so
                ' all three slots start from the product data and are never reseeded for that key.
                If drows Is Nothing Then
                    drows = gdtbLastSiire.NewRow
                    drows.Item("TENPO") = intSiire_Tenpo
                    drows.Item("JAN") = lngCd
                    drows.Item("SIIRE") = .mudtSYOHN(0).mintSIIRE
                    drows.Item("DKIN") = .mudtSYOHN(0).mdecDKIN
                    drows.Item("DKINS") = .mudtSYOHN(0).mdecDKINS
                    drows.Item("UKIN") = .mudtSYOHN(0).mdecUKIN
                    drows.Item("UKINS") = .mudtSYOHN(0).mdecUKINS
                    drows.Item("SIIRE1") = .mudtSYOHN(0).mintSIIRE1
                    drows.Item("DKIN1") = .mudtSYOHN(0).mdecDKIN1
                    drows.Item("DKINS1") = .mudtSYOHN(0).mdecDKINS1
                    drows.Item("UKIN1") = .mudtSYOHN(0).mdecUKIN1
                    drows.Item("UKINS1") = .mudtSYOHN(0).mdecUKINS1
                    drows.Item("SIIRE2") = .mudtSYOHN(0).mintSIIRE2
                    drows.Item("DKIN2") = .mudtSYOHN(0).mdecDKIN2
                    drows.Item("DKINS2") = .mudtSYOHN(0).mdecDKINS2
                    drows.Item("UKIN2") = .mudtSYOHN(0).mdecUKIN2
                    drows.Item("UKINS2") = .mudtSYOHN(0).mdecUKINS2
                    'データに追加
                    gdtbLastSiire.Rows.Add(drows)
                End If
            End If
        End With

        '■ 最終仕入データに仕入を入れる
        Dim keyValue(1) As Object
        keyValue(0) = intSiire_Tenpo
        keyValue(1) = lngCd
        ' Looks the key up again. The result is the row seeded just above, an earlier row, or
        ' Nothing when the product lookup failed and no row existed.
        drows = gdtbLastSiire.Rows.Find(keyValue)

        ' When no row exists, only the current slot is filled from the sale, and the columns with
        ' suffixes 1 and 2 keep the table's defaults.
        If drows Is Nothing Then
            drows = gdtbLastSiire.NewRow
            drows.Item("TENPO") = intSiire_Tenpo
            drows.Item("JAN") = lngCd
            mintSiire_Co = 1
            sublastsiire_Update(drows, dRow, mintSiire_Co)
            'データに追加
            gdtbLastSiire.Rows.Add(drows)
        Else
            intChk_Siire(1) = drows.Item("SIIRE")
            intChk_Siire(2) = drows.Item("SIIRE1")
            intChk_Siire(3) = drows.Item("SIIRE2")
            ' When the sale's SIIRE equals the current SIIRE, no slot moves and only the current
            ' prices are overwritten below. Otherwise the current set is pushed down so the three
            ' codes stay distinct if they were distinct.
            If intChk_Siire(0) <> intChk_Siire(1) Then
                '仕入不一致の場合
                If intChk_Siire(0) = intChk_Siire(2) Then
                    '仕入１
                    drows.Item("SIIRE1") = CInt(drows.Item("SIIRE"))
                    ' Example: current 10, slot1 20, slot2 30, and the sale brings 20. Slot1 takes
                    ' 10's set, slot2 keeps 30, and the current slot then gets 20 from the sale,
                    ' so 20 is not held twice.
                    drows.Item("DKIN1") = CDec(drows.Item("DKIN"))
                    drows.Item("DKINS1") = CDec(drows.Item("DKINS"))
                    drows.Item("UKIN1") = CDec(drows.Item("UKIN"))
                    drows.Item("UKINS1") = CDec(drows.Item("UKINS"))
                ElseIf intChk_Siire(0) = intChk_Siire(3) Then
                    '仕入２
                    drows.Item("SIIRE2") = CInt(drows.Item("SIIRE1"))
                    ' Slot2 must take slot1's values before slot1 is overwritten from the current
                    ' slot, or slot2 would receive the current set. Example: sale 30 gives slot2
                    ' 20, slot1 10, current 30.
                    drows.Item("DKIN2") = CDec(drows.Item("DKIN1"))
                    drows.Item("DKINS2") = CDec(drows.Item("DKINS1"))
                    drows.Item("UKIN2") = CDec(drows.Item("UKIN1"))
                    drows.Item("UKINS2") = CDec(drows.Item("UKINS1"))
                    '仕入１
                    drows.Item("SIIRE1") = CInt(drows.Item("SIIRE"))
                    drows.Item("DKIN1") = CDec(drows.Item("DKIN"))
                    drows.Item("DKINS1") = CDec(drows.Item("DKINS"))
                    drows.Item("UKIN1") = CDec(drows.Item("UKIN"))
                    drows.Item("UKINS1") = CDec(drows.Item("UKINS"))
                Else
                    '仕入１→２へシフト
                    drows.Item("SIIRE2") = CInt(drows.Item("SIIRE1"))
                    ' A code found in no slot takes the same shift. Example: with current 10,
                    ' slot1 20, slot2 30 and sale 40, the result is current 40, slot1 10 and slot2
                    ' 20, and 30 is dropped.
                    drows.Item("DKIN2") = CDec(drows.Item("DKIN1"))
                    drows.Item("DKINS2") = CDec(drows.Item("DKINS1"))
                    drows.Item("UKIN2") = CDec(drows.Item("UKIN1"))
                    drows.Item("UKINS2") = CDec(drows.Item("UKINS1"))
                    '仕入１へセット
                    drows.Item("SIIRE1") = CInt(drows.Item("SIIRE"))
                    drows.Item("DKIN1") = CDec(drows.Item("DKIN"))
                    drows.Item("DKINS1") = CDec(drows.Item("DKINS"))
                    drows.Item("UKIN1") = CDec(drows.Item("UKIN"))
                    drows.Item("UKINS1") = CDec(drows.Item("UKINS"))
                End If

            End If
            ' Whichever branch ran, the current slot always ends with the sale's SIIRE and prices.
            mintSiire_Co = 1
            sublastsiire_Update(drows, dRow, mintSiire_Co)
        End If
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 最終仕入Table を更新
    ''' </summary>
    ''' <param name="Findrow">最終仕入データ</param>
    ''' <param name="drow">売上データ</param>
    ''' <param name="intCo">仕入データ№</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub sublastsiire_Update(ByVal Findrow As DataRow, ByVal drow As DataRow, ByVal intCo As Integer)
        ' intCo picks the target slot: 1 is the unsuffixed columns, 2 the suffix 1 columns, 3 the
        ' suffix 2 columns. Any other value leaves Findrow unchanged. The source columns in drow
        ' are always the unsuffixed ones.
        Select Case intCo
            Case 1
                '仕入データ
                Findrow.Item("SIIRE") = CInt(drow.Item("SIIRE"))
                Findrow.Item("DKIN") = CDec(drow.Item("DKIN"))
                Findrow.Item("DKINS") = CDec(drow.Item("DKINS"))
                Findrow.Item("UKIN") = CDec(drow.Item("UKIN"))
                Findrow.Item("UKINS") = CDec(drow.Item("UKINS"))
            Case 2
                '仕入データ
                Findrow.Item("SIIRE1") = CInt(drow.Item("SIIRE"))
                Findrow.Item("DKIN1") = CDec(drow.Item("DKIN"))
                Findrow.Item("DKINS1") = CDec(drow.Item("DKINS"))
                Findrow.Item("UKIN1") = CDec(drow.Item("UKIN"))
                Findrow.Item("UKINS1") = CDec(drow.Item("UKINS"))
            Case 3
                '仕入データ
                Findrow.Item("SIIRE2") = CInt(drow.Item("SIIRE"))
                Findrow.Item("DKIN2") = CDec(drow.Item("DKIN"))
                Findrow.Item("DKINS2") = CDec(drow.Item("DKINS"))
                Findrow.Item("UKIN2") = CDec(drow.Item("UKIN"))
                Findrow.Item("UKINS2") = CDec(drow.Item("UKINS"))
        End Select
    End Sub

#Region "フォーカス処理"
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' フォーカス取得時処理
    ''' </summary>
    ''' <param name="e">   取得コントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Select Case e
            Case Else

        End Select
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Form表示時の自動実行処理(AutoRun 定義時のみ)
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲
            ' In Visual Basic, comparing a String to Nothing with = is also true for an empty
            ' string, so a missing or empty command opens the form for manual entry.
            If gudtCommandData(1).mstrConnand = Nothing Then
                mintAutoMode = 0
                .txt店舗From.Focus()
            ElseIf gudtCommandData(1).mstrConnand = "1" Then
                ' Modes 1 to 3 run Sub処理実行 without waiting for input. mintAutoMode stays set, and
                ' the Fnc functions below read it to choose their run dates.
                mintAutoMode = 1
                Call Sub処理実行()
                ' The staff value is copied from the range form before that form is closed, then
                ' the range form and this form are closed in turn.
                glngIni担当者 = .glngIni担当者
                .Close()
                Me.Close()
            ElseIf gudtCommandData(1).mstrConnand = "2" Then
                mintAutoMode = 2
                Call Sub処理実行()
                glngIni担当者 = .glngIni担当者
                .Close()
                Me.Close()
            ElseIf gudtCommandData(1).mstrConnand = "3" Then
                mintAutoMode = 3
                Call Sub処理実行()
                glngIni担当者 = .glngIni担当者
                .Close()
                Me.Close()
            Else
                ' Any command text other than "1", "2" or "3" falls back to manual mode 0, the
                ' same as an empty command.
                mintAutoMode = 0
                .txt店舗From.Focus()
            End If
        End With
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' フォーカス喪失時の整合性チェック
    ''' </summary>
    ''' <param name="e">   フォーカス喪失コントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        With gFrmプリント範囲
            Select Case e
                Case Else
            End Select
        End With
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' フォーカス喪失時の変換処理
    ''' </summary>
    ''' <param name="e">   フォーカス喪失コントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        ' Exits quietly when the range form no longer exists, for example after the automatic run
        ' has closed it.
        If gFrmプリント範囲 Is Nothing = True Then Exit Sub
        With gFrmプリント範囲
            If .mblnChk_Cancel = False Then
                Select Case e
                    Case Else
                End Select
            End If
            ' The cancel flag is cleared whether or not the checks ran, so one cancel suppresses
            ' the checks for a single focus loss only.
            .mblnChk_Cancel = False 'キャンセルフラグクリア
        End With
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' ラジオボタン変更時処理
    ''' </summary>
    ''' <param name="e">ラジオボタンコントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' ラジオボタン変更時処理
    ''' </summary>
    ''' <param name="e">ラジオボタンコントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' ラジオボタン変更時処理
    ''' </summary>
    ''' <param name="e">ラジオボタンコントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' チェックボックス変更時処理
    ''' </summary>
    ''' <param name="e">チェックボックスコントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' チェックボックス変更時処理
    ''' </summary>
    ''' <param name="e">チェックボックスコントロール番号</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

#End Region
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' レシート画像配信実行処理
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Function Fncレシート画像配信実行処理() As Boolean
        Dim Fnc処理 As Boolean = True
        Dim dtmDateF As Date
        Dim intDate As Integer

        ' The date text is converted to Date before the mode is checked, so text that cannot be
        ' parsed throws even in mode 3, which never uses it.
        dtmDateF = gFrmプリント範囲.txt日付From.Text

        ' Date mapping by mode: 0 and 2 use the entered date, 1 uses the next day, and 3 depends
        ' on the clock. An eight-digit yyyyMMdd number fits within Integer's range.
        Select Case mintAutoMode
            Case 0, 2
                ' Removing the slashes from yyyy/MM/dd text gives the yyyyMMdd digits, which are
                ' converted implicitly to Integer.
                intDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            Case 1
                dtmDateF = dtmDateF.AddDays(1)
                intDate = Format(dtmDateF, "yyyyMMdd")
            Case 3
                ' HHmm makes the time a four-digit number. At 11:59 it is 1159, below 1200, so
                ' today is used; at 13:05 it is 1305, so tomorrow is used.
                If CInt(Format(Now, "HHmm")) < 1200 Then
                    intDate = Format(Now, "yyyyMMdd")
                Else
                    intDate = Format(Now.AddDays(1), "yyyyMMdd")
                End If
        End Select

        With gobjMT0140
            If mintAutoMode = 0 Then
                .PblnAutoRun = True
            Else
                .PblnAutoRun = True
            End If
            ' The run date is passed before ShowDialog, which blocks until that dialog closes.
            ' Fnc処理 is never changed, so the function always returns True whatever the dialog
            ' does.
            .PintRunDate = intDate

            .ShowDialog()
        End With
        Return Fnc処理
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 品番割引処理
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Function Fnc品番割引処理() As Boolean
        Dim Fnc処理 As Boolean = True
        Dim dtmDateF As Date
        Dim intDate As Integer

        dtmDateF = gFrmプリント範囲.txt日付From.Text


        ' Uses the same date mapping as Fncレシート画像配信実行処理: entered date for modes 0 and 2, next day
        ' for 1, and today or tomorrow by the noon cut-off for 3.
        Select Case mintAutoMode
            Case 0, 2
                intDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            Case 1
                dtmDateF = dtmDateF.AddDays(1)
                intDate = Format(dtmDateF, "yyyyMMdd")
            Case 3
                If CInt(Format(Now, "HHmm")) < 1200 Then
                    intDate = Format(Now, "yyyyMMdd")
                Else
                    intDate = Format(Now.AddDays(1), "yyyyMMdd")
                End If

        End Select
        With gobj品番割引
            .PblnAutoRun = True
            .PintRunDate = intDate
            ' The store range text is converted implicitly to the properties' type, so an empty or
            ' non-numeric store box throws here before the dialog opens.
            .PintTenpo_S = gFrmプリント範囲.txt店舗From.Text
            .PintTenpo_E = gFrmプリント範囲.txt店舗To.Text

            .ShowDialog()
        End With
        Return Fnc処理
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 委託売上仕入処理
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Function Fnc委託売上仕入処理() As Boolean
        Dim Fnc処理 As Boolean = True
        Dim dtmDateF As Date
        Dim intDate As Integer

        dtmDateF = gFrmプリント範囲.txt日付From.Text

        ' The mapping is one day earlier than in the other two functions: modes 0 and 1 use the
        ' entered date, mode 2 the previous day, and mode 3 yesterday before noon and today from
        ' noon on.
        Select Case mintAutoMode
            Case 0, 1
                intDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            Case 2
                dtmDateF = dtmDateF.AddDays(-1)
                intDate = Format(dtmDateF, "yyyyMMdd")
            Case 3
                If CInt(Format(Now, "HHmm")) < 1200 Then
                    ' Example: at 09:30, HHmm gives 930, which is below 1200, so yesterday's date
                    ' is used. At 12:00 it gives exactly 1200, which is not below the cut-off, so
                    ' today's date is used.
                    intDate = Format(Now.AddDays(-1), "yyyyMMdd")
                Else
                    intDate = Format(Now, "yyyyMMdd")
                End If

        End Select
        With gobj委託売上仕入
            .PblnAutoRun = True
            .PintRunDate = intDate
            ' The store range and run date are all set before ShowDialog. As in the other two
            ' functions, the result is always True.
            .PintTenpo_S = gFrmプリント範囲.txt店舗From.Text
            .PintTenpo_E = gFrmプリント範囲.txt店舗To.Text

            .ShowDialog()
        End With
        Return Fnc処理
    End Function
End Class

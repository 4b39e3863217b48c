' Range screen, settings screen and screen definition: the range screen and what hangs on it.
Imports System.Text

<TestFixture()> Public Class ScreenTests
    Private Shared ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    <SetUp()> Public Sub SetUp()
        ResetDb()
    End Sub

    Private Shared Function DefFile(ByVal app As App) As String
        Return Path.Combine(app.Dir, "INI", "SK0722_現在在庫取得.xml")
    End Function

    ''' <summary>初回起動で書かれた画面定義の文字列 strOld を strNew に置き換える</summary>
    Private Shared Sub EditDef(ByVal app As App, ByVal strOld As String, ByVal strNew As String)
        Dim strXml As String = File.ReadAllText(DefFile(app), Shift_JIS)
        ' Checking that strOld is present before replacing makes a mistyped search string fail the
        ' test instead of silently leaving the definition unchanged.
        StringAssert.Contains(strOld, strXml)
        File.WriteAllText(DefFile(app), strXml.Replace(strOld, strNew), Shift_JIS)
    End Sub

    ''' <summary>
    ''' The first start writes the definition file, and the edited header then shows as HP0 on the
    ''' second start, so the file is read back rather than rebuilt.
    ''' </summary>
    <Test()> Public Sub Definition_WrittenInShiftJisOnFirstStart_ReadOnTheNext()
        Dim app As New App
        app.Drive("F1")
        StringAssert.Contains("在庫取得・最終仕入", File.ReadAllText(DefFile(app), Shift_JIS))
        EditDef(app, "在庫取得・最終仕入", "在庫取得テスト")
        StringAssert.Contains("HP0:在庫取得テスト", app.Drive("report;F1"))
    End Sub

    <Test()> Public Sub Definition_Unreadable_ShowsMessage90AndCloses()
        Dim app As New App
        ' A cut-off XML is written before the first start, so the program must show the message
        ' and exit without reaching the night chain.
        File.WriteAllText(DefFile(app), "<XmlData><Xml名称>", Shift_JIS)
        Dim strOut As String = app.Drive("msg")
        StringAssert.Contains("MSGBOX:画面定義ファイルが読めません。", strOut)
        StringAssert.Contains("EXIT", strOut)
        StringAssert.DoesNotContain("夜間処理", app.Log)
    End Sub

    <Test()> Public Sub RadioGroup2_On_FirstArgumentPicksThePeriod()
        Dim app As New App
        app.Drive("F1")
        ' Changing the leading 0 to 1 on the period option turns on the second radio group, and
        ' the argument 4 then checks the quarter option.
        EditDef(app, "0,期間指定", "1,期間指定")
        Dim strOut As String = app.Drive("report;F1", "4")
        StringAssert.Contains("CHECKED:４半期", strOut)
        StringAssert.DoesNotContain("CHECKED:期間指定", strOut)
    End Sub

    <Test()> Public Sub F12_RunsTheNightChainInManualMode()
        Dim app As New App
        app.Drive("F12;F1")
        StringAssert.Contains("夜間処理を開始しました。, 実行モードは 0", app.Log)
        StringAssert.Contains("夜間処理 正常終了しました。", app.Log)
    End Sub

    <Test()> Public Sub F12_WithStoreOutsideItsRange_ShowsMessage17AndRunsNothing()
        Dim app As New App
        ' 100000 has six digits, one more than the store codes in the logs, so the entry is
        ' rejected, the error flag is set and nothing runs.
        Dim strOut As String = app.Drive("txt店舗To=100000;F12;report;F1")
        StringAssert.Contains("MSG:入力内容に誤りがあります。", strOut)
        StringAssert.Contains("ERR:True", strOut)
        StringAssert.DoesNotContain("夜間処理", app.Log)
    End Sub

    <Test()> Public Sub F3_SetsTheCancelSwitch()
        StringAssert.Contains("CANCEL:True", New App().Drive("F3;report;F1"))
    End Sub

    <Test()> Public Sub CtrlF5_SuperPassWordOpensTheSettingsScreen_F1ClosesIt()
        ' Settings opens with the super password, F1 closes it back to the range screen, and the
        ' last F1 exits.
        Dim strOut As String = New App().Drive("^F5;pw=7220;report;F1;report;F1")
        StringAssert.Contains("HP0:現在在庫取得　設定", strOut)
        StringAssert.Contains("HP0:在庫取得・最終仕入", strOut)
        StringAssert.Contains("EXIT", strOut)
    End Sub

    <Test()> Public Sub CtrlF5_WrongPassword_IsRefused()
        Dim strOut As String = New App().Drive("^F5;pw=1234;msg;report;F1")
        StringAssert.Contains("MSGBOX:パスワードが違います。処理を終了します。", strOut)
        StringAssert.DoesNotContain("HP0:現在在庫取得　設定", strOut)
    End Sub

    <Test()> Public Sub UnknownStaff_IsReplacedByTheCompanysFirstStaffMember()
        ' Company 1 has codes 0 (level 3) and 7, and code 1 is removed, so 99 is unknown; the
        ' replacement is 00000 with level 3, so code 0 wins over 7 and the level comes from
        ' company 1, not company 2.
        Exec("INSERT INTO TANTO (KAISYA, CD, LEVELNO) VALUES (1, 0, 3), (2, 0, 1)")
        Exec("DELETE FROM TANTO WHERE CD = 1")
        Exec("INSERT INTO TANTO (KAISYA, CD, LEVELNO) VALUES (1, 7, 2)")
        Dim app As New App
        app.SetIni("Xml担当者", "99")
        StringAssert.Contains("HP8:00000", app.Drive("report;F1"))
        Assert.AreEqual("00000", app.Ini("Xml担当者"))
        Assert.AreEqual("3", app.Ini("Xml担当Level"))
    End Sub

    <Test()> Public Sub CtrlF1_StaffOfTheCompany_IsLoggedAndSaved_OtherCodesChangeNothing()
        ' Code 43 exists only for company 2, so it is refused and the saved staff stays 00001;
        ' code 42 is shown, logged by the F12 run and saved.
        Exec("INSERT INTO TANTO (KAISYA, CD, LEVELNO) VALUES (1, 42, 1), (2, 43, 1)")
        Dim app As New App
        StringAssert.Contains("MSG:担当者 43 は登録されていません。", app.Drive("^F1;in=43;report;F1"))
        Assert.AreEqual("00001", app.Ini("Xml担当者"))
        StringAssert.Contains("HP8:00042", app.Drive("^F1;in=42;report;F12;F1"))
        StringAssert.Contains("担当者 : 42", app.Log)
        Assert.AreEqual("00042", app.Ini("Xml担当者"))
    End Sub
End Class

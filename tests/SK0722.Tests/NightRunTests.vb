' Unattended night runs and the programs the chain hands work to.
Imports System.Text.RegularExpressions

<TestFixture()> Public Class NightRunTests
    ''' <summary>
    ''' Sets VALUE1 1 (VALUE2 0) on seven SNAME 999 switches. With all of them on, every program
    ''' checked below is started.
    ''' </summary>
    Private Const C_全スイッチ As String = "373=1,369=1,143=1,156=1,260=1,191=1,370=1"

    ''' <summary>起動された他プログラムと渡された実行日（"SK1091=20261216" の形）</summary>
    Private Shared Function Programs(ByVal strOut As String) As Dictionary(Of String, String)
        Dim dic As New Dictionary(Of String, String)
        ' Reads the stub forms' "NAME RunDate=…" lines. A later line for the same name overwrites
        ' an earlier one.
        For Each m As Match In Regex.Matches(strOut, "^(\S+) RunDate=(\d+)", RegexOptions.Multiline)
            dic(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Return dic
    End Function

    Private Shared Function Day(ByVal intAdd As Integer) As String
        Return Format(Today.AddDays(intAdd), "yyyyMMdd")
    End Function

    ''' <summary>
    ''' Mode 1 gives tomorrow to the forward programs and today to the backward ones. Mode 2 gives
    ''' today and yesterday.
    ''' </summary>
    <TestCase("1", 1, 0)>
    <TestCase("2", 0, -1)>
    <TestCase("3", -1, -1)>
    Public Sub NightRun_HandsEachProgramItsDate_AndExits(ByVal strMode As String, ByVal intForward As Integer, ByVal intBackward As Integer)
        If strMode = "3" Then
            ' 正午より前は 2 と、正午からは 1 と同じ日付
            intForward = If(Now.Hour < 12, 0, 1)
            intBackward = intForward - 1
        End If
        ResetDb(C_全スイッチ)
        Dim app As New App
        ' The staff value is stored as "1" and must read back as "00001", padded to five digits by
        ' the run.
        app.SetIni("Xml担当者", "1")
        Dim dic As Dictionary(Of String, String) = Programs(app.Run(strMode))
        For Each strName As String In {"MH0529", "MT0556", "品番割引", "格下格上", "MT0140"}
            Assert.AreEqual(Day(intForward), dic(strName), strName)
        Next
        ' SK1092 is not listed: with switch 156 at 1, SK1091 is started instead.
        For Each strName As String In {"SK1091", "SK1093", "委託売上仕入"}
            Assert.AreEqual(Day(intBackward), dic(strName), strName)
        Next
        StringAssert.Contains("夜間処理を開始しました。, 実行モードは " & strMode, app.Log)
        StringAssert.Contains("夜間処理 正常終了しました。", app.Log)
        Assert.AreEqual(0, app.ExitCode)
        Assert.AreEqual("00001", app.Ini("Xml担当者"))
    End Sub

    <Test()> Public Sub Programs_HandedTheStoreRange_AndRank2StartsSK1092()
        ' 156=2 starts SK1092 rather than SK1091. 143=1 starts the product-number discount, which
        ' receives today and stores 0-99999.
        ResetDb("156=2,143=1")
        Dim strOut As String = New App().Run("2")
        StringAssert.Contains("品番割引 RunDate=" & Day(0) & " Tenpo=0-99999", strOut)
        StringAssert.Contains("SK1092 RunDate=" & Day(-1), strOut)
        StringAssert.DoesNotContain("SK1091", strOut)
    End Sub

    <Test()> Public Sub SwitchesOff_StartNoProgram()
        ResetDb()
        Dim app As New App
        ' With every switch off, no program prints a line, yet the run still ends normally.
        Assert.AreEqual(0, Programs(app.Run("2")).Count)
        StringAssert.Contains("夜間処理 正常終了しました。", app.Log)
    End Sub

    <Test()> Public Sub FailingStep_StopsTheStepsAfterIt()
        ResetDb(C_全スイッチ)
        ' The last-purchase step fails before any program is started, so none appears in the
        ' output.
        Exec("DROP TABLE LASTSIIRE")
        Dim app As New App
        Assert.AreEqual(0, Programs(app.Run("2")).Count)
        StringAssert.Contains("夜間処理 異常終了しました。", app.Log)
    End Sub
End Class

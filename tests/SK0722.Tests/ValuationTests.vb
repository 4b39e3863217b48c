' Selling-price stock valuation and department cost ratio.
Imports System.Text.RegularExpressions

<TestFixture()> Public Class ValuationTests
    Private ReadOnly mstrToday As String = Format(Today, "yyyyMMdd")

    ''' <summary>今日が適用日の売変伝票 1（2行）と 2、明日の伝票 3</summary>
    Private Sub SeedSlips(ByVal strNukin1 As String)
        ' Switch 146 set to 1 turns the reservation price-change step on;
        ' Valuation_SwitchOff_LeavesTheSlips sets it to 0.
        ResetDb("146=1")
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, ZKOSU) VALUES (1, 1, 501, 10), (1, 1, 502, 4)")
        ' Slip 1 moves 501 from 100 to strNukin1 and 502 from 50 to 60, slip 2 moves 502 from 60
        ' to 55, and slip 3 is dated tomorrow.
        Exec(String.Format("INSERT INTO BHNDEN (KAISYA, TENPO, DENP, CD, STRDATE, OUKIN, NUKIN) VALUES (1, 1, 1, 501, {0}, 100, {2}), " & _
                           "(1, 1, 1, 502, {0}, 50, 60), (1, 1, 2, 502, {0}, 60, 55), (1, 1, 3, 501, {1}, 80, 70)", mstrToday, Format(Today.AddDays(1), "yyyyMMdd"), strNukin1))
    End Sub

    <Test()> Public Sub Valuation_AppliesTheSlipsDueOneByOne_ThenReTotals()
        SeedSlips("80")
        Dim app As New App
        app.Run("2")
        ' Each applied ZAIHYO is the price change times the stock: (80-100)×10 = -200, (60-50)×4 =
        ' 40, (55-60)×4 = -20; tomorrow's row stays 0:0.
        Assert.AreEqual("1:-200,1:40,1:-20,0:0", String.Join(",", From r As DataRow In Rows("SELECT TEKIYO || ':' || ZAIHYO FROM BHNDEN ORDER BY DENP, CD").Rows Select CStr(r(0))))
        ' The re-total for store 1 today is -200+40-20 = -180.
        Assert.AreEqual(-180D, CDec(Scalar("SELECT ZAIHYO FROM BHNIDOTRN WHERE KAISYA = 1 AND TENPO = 1 AND KIJUNBI = " & mstrToday)))
        StringAssert.Contains("売価在庫評価_予約売価変更処理 正常終了,対象日付 : " & mstrToday & ",店舗コード : 00000001,伝票番号 : 00000002", app.Log)
        StringAssert.Contains("売価在庫評価_売変移動TRN洗替 正常終了", app.Log)
    End Sub

    <Test()> Public Sub Valuation_FirstFailingSlip_StopsTheSlipsAndTheChain()
        ' A NULL new price makes slip 1 fail, so none of its rows are marked applied, slip 2 is
        ' never tried, and the chain ends before stock acquisition.
        SeedSlips("NULL")
        Dim app As New App
        app.Run("2")
        Assert.AreEqual(0, CInt(Scalar("SELECT COUNT(*) FROM BHNDEN WHERE TEKIYO = 1")))
        StringAssert.Contains("売価在庫評価_予約売価変更処理 異常終了,対象日付 : " & mstrToday & ",店舗コード : 00000001,伝票番号 : 00000001", app.Log)
        StringAssert.DoesNotContain("伝票番号 : 00000002", app.Log)
        StringAssert.Contains("夜間処理 異常終了しました。", app.Log)
        StringAssert.DoesNotContain("在庫取得処理", app.Log)
    End Sub

    <Test()> Public Sub Valuation_SwitchOff_LeavesTheSlips()
        SeedSlips("80")
        Exec("UPDATE SNAME SET VALUE1 = 0 WHERE SUB = 146")
        Call New App().Run("2")
        Assert.AreEqual(0, CInt(Scalar("SELECT COUNT(*) FROM BHNDEN WHERE TEKIYO = 1")))
    End Sub

    ''' <summary>部門 10・20・30 と、部門原価率の指定 strMode で 2026/12/15 を F12 で実行する</summary>
    Private Shared Function RunCostRatio(ByVal strMode As String, ByVal intSime As Integer) As App
        ResetDb("36=" & strMode)
        ' With HAJIME 4, mode 92 starts the year on 4/1 when SIME is 31 and on 3/21 when SIME is
        ' 20.
        Exec("UPDATE SYSTM SET HAJIME = 4, SIME = " & intSime)
        Exec("INSERT INTO BUMON (KAISYA, CD, GENKARITU) VALUES (1, 10, 55), (1, 20, 55), (1, 30, 55)")
        ' The fourth value is the department: 20 buys above its selling amount, and 30 at a cost
        ' of 0.5 per 100.
        Exec("INSERT INTO SITZM VALUES (1, 20260301, 1, 10, 10, 1000, 2000), (1, 20260410, 1, 10, 3, 300, 1000), (1, 20261205, 1, 10, 1, 750, 1000), " & _
             "(1, 20261201, 2, 20, 1, 12000, 10000), (1, 20261202, 3, 30, 1, 0.5, 100)")
        ' The 12/20 sale falls after the run date of 12/15.
        Exec("INSERT INTO URTZM VALUES (1, 20260325, 1, 10, 5, 500, 1000), (1, 20261220, 1, 10, 1, 10, 10)")
        Dim app As New App
        app.Drive("txt日付From=2026/12/15;F12;F1")
        Return app
    End Function

    Private Shared Function Ratio(ByVal intBumon As Integer) As Decimal
        Return Math.Round(CDec(Scalar("SELECT GENKARITU FROM BUMON WHERE KAISYA = 1 AND CD = " & intBumon)), 2)
    End Function

    <Test()> Public Sub CostRatio_Months_PurchasesOfTheLastMonths_ZeroBelowOne_CappedAt100()
        Dim app As App = RunCostRatio("1", 31)
        ' Mode 1 takes 11/15 to 12/15: department 10 is 750/1000 = 75%, 20 is 120% capped at 100,
        ' and 30 is 0.5%, below one, so 0.
        Assert.AreEqual(75D, Ratio(10))
        Assert.AreEqual(100D, Ratio(20))
        Assert.AreEqual(0D, Ratio(30))
        StringAssert.Contains("部門原価率作成処理 ,開始範囲日付 : 20261115,終了範囲日付 : 20261215,担当者 : 1", app.Log)
    End Sub

    <Test()> Public Sub CostRatio_91_StockAsOfTheEndDate()
        Call RunCostRatio("91", 31)
        ' Purchases 2050/4000 less the 3/25 sale 500/1000 give 1550/3000; the 12/20 sale is
        ' ignored.
        Assert.AreEqual(Math.Round(1550D / 3000D * 100, 2), Ratio(10))
    End Sub

    <Test()> Public Sub CostRatio_92_MonthEndClosing_YearStartsOnTheFirst()
        Call RunCostRatio("92", 31)
        ' 3/31 の在庫 500/1000 と 4/1〜12/15 の仕入 1050/2000
        Assert.AreEqual(Math.Round(1550D / 3000D * 100, 2), Ratio(10))
    End Sub

    <Test()> Public Sub CostRatio_92_ClosingOnThe20th_YearStartsOnThe21st()
        Call RunCostRatio("92", 20)
        ' 3/20 の在庫 1000/2000 と 3/21〜12/15 の仕入 1050/2000
        Assert.AreEqual(Math.Round(2050D / 4000D * 100, 2), Ratio(10))
    End Sub

    <Test()> Public Sub CostRatio_FailingDepartment_WritesNone_FailsTheChain_AndF12RunsAgain()
        ResetDb("36=1")
        Exec("INSERT INTO BUMON (KAISYA, CD, GENKARITU) VALUES (1, 10, 55), (1, 20, 55)")
        Exec("INSERT INTO SITZM VALUES (1, 20261205, 1, 10, 1, 750, 1000), (1, 20261201, 2, 20, 1, 12000, 10000)")
        ' Department 20's capped 100 breaks this check, so nothing is written and department 10
        ' keeps 55 instead of 75.
        Exec("ALTER TABLE BUMON ADD CHECK (GENKARITU < 100) NOT VALID")
        Dim app As New App
        ' F12 twice shows that the chain can run again after a failure, logging two abnormal ends.
        app.Drive("txt日付From=2026/12/15;F12;F12;F1")
        Assert.AreEqual(55D, Ratio(10))
        StringAssert.DoesNotContain("部門原価率作成処理 ,", app.Log)
        Assert.AreEqual(2, Regex.Matches(app.Log, "夜間処理 異常終了しました。").Count)
    End Sub

    <Test()> Public Sub CostRatio_NoData_IsLoggedAndLeavesBumon()
        ResetDb("36=1")
        ' With no movements the step logs that there was no data and leaves 55 untouched.
        Exec("INSERT INTO BUMON (KAISYA, CD, GENKARITU) VALUES (1, 10, 55)")
        Dim app As New App
        app.Run("2")
        StringAssert.Contains("部門原価率処理 対象データありませんでした。", app.Log)
        Assert.AreEqual(55D, Ratio(10))
    End Sub
End Class

' Stock acquisition: sub在庫取得_実行処理 totals stock per store and product from the movements
' and writes it to SYOHN, under the three store-lock settings (SNAME 999/40).
<TestFixture()> Public Class StockTests
    Private ReadOnly mstrToday As String = Format(Today, "yyyyMMdd")

    ''' <summary>店舗 0（共通）・1・2 の商品と、今日までの仕入・売上・移動（明日の移動は対象外）</summary>
    Private Sub Seed(ByVal strSwitches As String)
        ResetDb(strSwitches)
        ' Store 1 starts with 99 of product 101 and 50 of 103, which the run must overwrite or
        ' reset; store 2 has only 101.
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, ZKOSU) VALUES (1, 0, 101, 0), (1, 0, 102, 0), (1, 1, 101, 99), (1, 1, 102, 0), (1, 1, 103, 50), (1, 2, 101, 0)")
        ' In each movement row the first value is the store and the last three are quantity, cost
        ' and selling amount, which end up in ZKOSU, ZDKEI and ZUKEI.
        Exec(String.Format("INSERT INTO SITZM VALUES (1, {0}, 101, 1, 10, 1000, 1500), (1, {1}, 102, 1, 4, 400, 600), (2, {1}, 101, 1, 2, 200, 300)", Day(-5), Day(-2)))
        Exec(String.Format("INSERT INTO URTZM VALUES (1, {0}, 101, 1, 3, 300, 450)", Day(0)))
        ' Store 1's move of 100 is dated tomorrow, after the acquisition date, and must not count.
        Exec(String.Format("INSERT INTO IDOTZ VALUES (2, {0}, 101, 1, 5, 500, 750), (2, {0}, 102, 1, 1, 100, 150), (1, {1}, 101, 1, 100, 100, 100)", Day(-1), Day(1)))
    End Sub

    Private Shared Function Day(ByVal intAdd As Integer) As String
        Return Format(Today.AddDays(intAdd), "yyyyMMdd")
    End Function

    Private Shared Function Stock(ByVal intTenpo As Integer, ByVal intCD As Integer) As String
        Dim dtb As DataTable = Rows(String.Format("SELECT ZKOSU, ZDKEI, ZUKEI FROM SYOHN WHERE KAISYA = 1 AND TENPO = {0} AND CD = {1}", intTenpo, intCD))
        ' A missing row gives "none", so tests can tell a removed or unwritten row from one set to
        ' zero.
        If dtb.Rows.Count = 0 Then Return "none"
        Return String.Format("{0:0}/{1:0}/{2:0}", dtb.Rows(0)(0), dtb.Rows(0)(1), dtb.Rows(0)(2))
    End Function

    <Test()> Public Sub StockLock0_WritesEachStoresStockAsOfTheDate()
        Seed("")
        Dim app As New App
        app.Run("2")
        ' Store 1 is 10 bought less 3 sold (1000-300, 1500-450); store 2 is 2 bought plus 5 moved
        ' in, giving the same 7/700/1050.
        Assert.AreEqual("7/700/1050", Stock(1, 101))
        Assert.AreEqual("4/400/600", Stock(1, 102))
        Assert.AreEqual("0/0/0", Stock(1, 103), "no movement: reset to 0")
        Assert.AreEqual("7/700/1050", Stock(2, 101))
        Assert.AreEqual("none", Stock(2, 102), "a product the store lacks is not written")
        ' The count of 4 is store 1's three products plus store 2's product 101.
        StringAssert.Contains("在庫取得処理 ,開始取得店舗 : 00000,終了取得店舗 : 99999,取得日付 : " & Format(Today, "yyyy/MM/dd") & ",担当者 : 1,更新件数 : 4", app.Log)
    End Sub

    <Test()> Public Sub StockLock1_FoldsAllStoresIntoStore0()
        Seed("40=1/0")
        Call New App().Run("2")
        ' Stores are summed into store 0: 7+7 for 101, and for 102 store 1's 4 bought plus store
        ' 2's 1 moved in.
        Assert.AreEqual("14/1400/2100", Stock(0, 101))
        Assert.AreEqual("5/500/750", Stock(0, 102))
        Assert.AreEqual("99/0/0", Stock(1, 101), "the stores' own rows stay as they were")
        Assert.AreEqual("50/0/0", Stock(1, 103))
    End Sub

    <Test()> Public Sub StockLock1Stock1_AlsoWritesEachStoresOwnRows_AndRemovesThoseAtZero()
        Seed("40=1/1")
        Call New App().Run("2")
        Assert.AreEqual("14/1400/2100", Stock(0, 101))
        Assert.AreEqual("5/500/750", Stock(0, 102))
        Assert.AreEqual("7/700/1050", Stock(1, 101))
        Assert.AreEqual("7/700/1050", Stock(2, 101))
        Assert.AreEqual("1/100/150", Stock(2, 102), "made from the store-0 product")
        Assert.AreEqual("none", Stock(1, 103), "left at zero: removed")
    End Sub

    <Test()> Public Sub OneProcessingStore_TakesOnlyThatStore()
        Seed("")
        Dim app As New App
        app.SetIni("Xml処理店舗", "2")
        app.Run("2")
        Assert.AreEqual("7/700/1050", Stock(2, 101))
        Assert.AreEqual("99/0/0", Stock(1, 101))
        StringAssert.Contains("在庫取得処理 ,開始取得店舗 : 00002,終了取得店舗 : 00002", app.Log)
    End Sub

    <Test()> Public Sub StockResetFailing_WritesAndLogsNothing_AndTheStepsAfterItRun()
        Seed("")
        ' The NOT VALID check keeps existing rows but rejects writing a zero stock, so the reset
        ' fails, store 1 keeps 99 and no acquisition is logged.
        Exec("ALTER TABLE SYOHN ADD CHECK (ZKOSU <> 0) NOT VALID")
        Dim app As New App
        app.Run("2")
        Assert.AreEqual("99/0/0", Stock(1, 101))
        StringAssert.DoesNotContain("在庫取得処理 ,", app.Log)
        StringAssert.Contains("夜間処理 正常終了しました。", app.Log, "the transaction was ended, so the last purchase step runs")
    End Sub
End Class

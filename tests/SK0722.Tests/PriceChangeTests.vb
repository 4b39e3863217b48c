' Reserved price changes: 予約売価変更 (BAIHN reservations) and 予約価格変更 (BAIHN_TAX merges),
' both for the entered date in a night run with argument 2.
Imports System.Text.RegularExpressions

<TestFixture()> Public Class PriceChangeTests
    Private ReadOnly mstrToday As String = Format(Today, "yyyyMMdd")

    Private Shared Function Prices(ByVal strTable As String, ByVal intCD As Integer) As String
        ' Prints UKINS/UKIN/DKINS/DKIN for store 1. Rows(0) throws if the product is missing.
        Dim drw As DataRow = Rows(String.Format("SELECT * FROM {0} WHERE KAISYA = 1 AND TENPO = 1 AND CD = {1}", strTable, intCD)).Rows(0)
        Return String.Format("{0:0}/{1:0}/{2:0}/{3:0}", drw("UKINS"), drw("UKIN"), drw("DKINS"), drw("DKIN"))
    End Function

    Private Function LastSiire(ByVal intJan As Integer) As String
        Dim dtb As DataTable = Rows(String.Format("SELECT * FROM LASTSIIRE WHERE KAISYA = 1 AND TENPO = 1 AND JAN = {0}", intJan))
        ' Requires exactly one LASTSIIRE row, dated today, so a repeated run must update the row,
        ' not add another.
        Assert.AreEqual(1, dtb.Rows.Count)
        Assert.AreEqual(mstrToday, dtb.Rows(0)("LDATE").ToString())
        Return String.Format("{0:0}/{1:0}/{2:0}/{3:0}/{4:0}", dtb.Rows(0)("SIIRE"), dtb.Rows(0)("UKINS"), dtb.Rows(0)("UKIN"), dtb.Rows(0)("DKINS"), dtb.Rows(0)("DKIN"))
    End Function

    <Test()> Public Sub ReservedSellingPrices_UpdateTheProducts_SendThem_AndRecordTheLastPurchase()
        ResetDb()
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, SIIRE, UKINS, UKIN, DKINS, DKIN) VALUES (1, 1, 301, 7, 100, 110, 60, 66), (1, 1, 302, 8, 200, 220, 120, 132)")
        ' The third reservation for 302 is dated tomorrow. It must be ignored, so 302 ends at
        ' 250/275, not 9.
        Exec(String.Format("INSERT INTO BAIHN VALUES (1, 1, 1, 301, {0}, 150, 165, 70, 77), (1, 1, 2, 302, {0}, 250, 275, 0, 0), (1, 1, 3, 302, {1}, 9, 9, 9, 9)", _
                           mstrToday, Format(Today.AddDays(1), "yyyyMMdd")))
        Dim app As New App
        app.Run("2")
        Assert.AreEqual("150/165/70/77", Prices("SYOHN", 301))
        Assert.AreEqual("250/275/120/132", Prices("SYOHN", 302), "a zero cost keeps the product's")
        ' One SOUSIN row per changed product.
        Assert.AreEqual(2, CInt(Scalar("SELECT COUNT(*) FROM SOUSIN WHERE KAISYA = 1 AND TENPO = 1 AND CD IN (301, 302)")))
        ' The supplier (7) comes from SYOHN, and the prices are the new ones.
        Assert.AreEqual("7/150/165/70/77", LastSiire(301))
        StringAssert.Contains("予約売価変更処理処理 ,対象日付 : " & mstrToday & ",担当者 : 1,更新件数 : 2", app.Log)
        app.Run("2")
        Assert.AreEqual("8/250/275/120/132", LastSiire(302), "a second run for the date updates the row")
    End Sub

    <Test()> Public Sub ReservedSellingPrices_AFailingRow_WritesNone_AndF12RunsAgain()
        ResetDb()
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, SIIRE, UKINS, UKIN, DKINS, DKIN) VALUES (1, 1, 301, 7, 100, 110, 60, 66), (1, 1, 302, 8, 200, 220, 120, 132)")
        Exec(String.Format("INSERT INTO BAIHN VALUES (1, 1, 1, 301, {0}, 150, 165, 70, 77), (1, 1, 2, 302, {0}, 250, 275, 0, 0)", mstrToday))
        ' NOT VALID leaves the existing rows unchecked, so only the update of 302 to 250 fails.
        ' The assertions below require that 301's change is not kept either.
        Exec("ALTER TABLE SYOHN ADD CHECK (UKINS <> 250) NOT VALID")
        Dim app As New App
        ' F12 is pressed twice. Two failures must appear in the log, so after the first failure
        ' the screen still lets the user run again.
        app.Drive("F12;F12;F1")
        Assert.AreEqual("100/110/60/66", Prices("SYOHN", 301))
        Assert.AreEqual(0, CInt(Scalar("SELECT COUNT(*) FROM LASTSIIRE")))
        Assert.AreEqual(2, Regex.Matches(app.Log, "夜間処理 異常終了しました。").Count)
    End Sub

    <Test()> Public Sub ReservedTaxPrices_MergeIntoSyohnSsyohnAndLastSiire()
        ResetDb()
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, SIIRE, UKINS, UKIN, DKINS, DKIN) VALUES (1, 1, 401, 'A', 4, 100, 110, 60, 66), (1, 1, 402, 'B', 5, 200, 220, 120, 132)")
        ' Product 402 already has a stale SSYOHN row (name 'old', DELFLAG 1). Product 401 has
        ' none.
        Exec("INSERT INTO SSYOHN (KAISYA, TENPO, CD, NM, DELFLAG) VALUES (1, 1, 402, 'old', 1)")
        ' BAIHN_TAX lists the prices in a different order from BAIHN: 150, 70, 165, 77 end up as
        ' UKINS, DKINS, UKIN and DKIN.
        Exec(String.Format("INSERT INTO BAIHN_TAX VALUES (1, 1, 401, {0}, 150, 70, 165, 77, 10), (1, 1, 402, {0}, 250, 0, 275, 0, 10)", mstrToday))
        Dim app As New App
        app.Run("2")
        ' The second run must leave the same values and still a single LASTSIIRE row, so the
        ' merges can be repeated.
        app.Run("2")
        Assert.AreEqual("150/165/70/77", Prices("SYOHN", 401))
        Assert.AreEqual("250/275/120/132", Prices("SYOHN", 402), "a zero source cost keeps the product's")
        Assert.AreEqual("150/165/70/77", Prices("SSYOHN", 401), "inserted from SYOHN")
        Assert.AreEqual("250/275/120/132", Prices("SSYOHN", 402), "updated from SYOHN")
        ' The merge copies the name from SYOHN and clears DELFLAG to 0.
        Assert.AreEqual("B/0", Rows("SELECT NM || '/' || DELFLAG FROM SSYOHN WHERE CD = 402").Rows(0)(0))
        Assert.AreEqual("5/250/275/120/132", LastSiire(402))
        StringAssert.Contains("予約価格変更処理 正常終了,対象日付 : " & mstrToday, app.Log)
        ' BAIHN has no rows here, so the reserved selling-price step logs that there is nothing to
        ' do.
        StringAssert.Contains("予約売価変更処理処理対象なし", app.Log)
    End Sub

    <Test()> Public Sub ReservedTaxPrices_WithoutTheTable_LogAndGoOn()
        ResetDb()
        ' Unlike a missing LASTSIIRE, a missing BAIHN_TAX is logged and skipped, and the run still
        ' ends normally.
        Exec("DROP TABLE BAIHN_TAX")
        Dim app As New App
        app.Run("2")
        StringAssert.Contains("予約価格変更処理 BAIHN_TAXテーブルが存在しないため無処理とする", app.Log)
        StringAssert.Contains("夜間処理 正常終了しました。", app.Log)
    End Sub
End Class

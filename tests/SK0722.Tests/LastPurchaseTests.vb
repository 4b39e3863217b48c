' Last purchase: Fnc最終仕入処理_パフォーマンス改善 puts the last three suppliers in the window
' into SYOHN's supplier slots; the OracleClient stand-in turns Oracle's (+) into LEFT JOIN.
Imports System.Data.OracleClient

<TestFixture()> Public Class LastPurchaseTests
    ' 一括処理（引数 2）の期間：前日まで 30 日
    Private ReadOnly mstrEnd As String = Day(-1)
    ''' <summary>
    ''' The argument-2 window runs from 31 days back to yesterday. Both ends appear in the expected
    ''' log line.
    ''' </summary>
    Private ReadOnly mstrStart As String = Day(-31)

    Private Shared Function Day(ByVal intAdd As Integer) As String
        ' For example, -1 gives yesterday as yyyyMMdd and 0 gives today.
        Return Format(Today.AddDays(intAdd), "yyyyMMdd")
    End Function

    Private Shared Sub Purchase(ByVal intTenpo As Integer, ByVal intJan As Integer, ByVal intDays As Integer, ByVal intSiire As Integer)
        ' The costs and prices are built from the supplier's digits: supplier 11 gives DKIN 110,
        ' DKINS 111, UKIN 112 and UKINS 113. So each expected slot reads "supplier/supplier×10".
        Exec(String.Format("INSERT INTO LASTSIIRE (KAISYA, TENPO, JAN, LDATE, SIIRE, DKIN, DKINS, UKIN, UKINS) VALUES (1, {0}, {1}, {2}, {3}, {3}0, {3}1, {3}2, {3}3)", _
                           intTenpo, intJan, Day(intDays), intSiire))
    End Sub

    ''' <summary>店舗・商品の仕入先スロット "SIIRE/DKIN,SIIRE1/DKIN1,SIIRE2/DKIN2"</summary>
    Private Shared Function Slots(ByVal intTenpo As Integer, ByVal intCD As Integer) As String
        Dim drw As DataRow = Rows(String.Format("SELECT * FROM SYOHN WHERE KAISYA = 1 AND TENPO = {0} AND CD = {1}", intTenpo, intCD)).Rows(0)
        ' Prints the three supplier/cost slots; Rows(0) throws if the product row is absent.
        Return String.Format("{0:0}/{1:0},{2:0}/{3:0},{4:0}/{5:0}", drw("SIIRE"), drw("DKIN"), drw("SIIRE1"), drw("DKIN1"), drw("SIIRE2"), drw("DKIN2"))
    End Function

    <Test()> Public Sub LastPurchase_OneTwoAndThreeSuppliersInTheWindow()
        ResetDb()
        ' All three products start with master suppliers 5 (cost 50) and 6 (cost 60) in the first
        ' two slots.
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, SIIRE, DKIN, SIIRE1, DKIN1) VALUES (1, 1, 201, 5, 50, 6, 60), (1, 1, 202, 5, 50, 6, 60), (1, 1, 203, 5, 50, 6, 60)")
        ' Product 201 has one purchase in the window (day -3). The day-0 purchase falls after the
        ' window, which ends yesterday.
        Purchase(1, 201, -3, 11) : Purchase(1, 201, 0, 19)
        ' Product 202 has two purchases in the window, newest first (22, then 21). Master supplier
        ' 5 fills the third slot, and 6 drops out.
        Purchase(1, 202, -5, 21) : Purchase(1, 202, -3, 22)
        ' For product 203, the day -40 purchase lies before day -31, so only 33, 32 and 31 fill
        ' the slots.
        Purchase(1, 203, -9, 31) : Purchase(1, 203, -7, 32) : Purchase(1, 203, -3, 33) : Purchase(1, 203, -40, 34)
        Dim app As New App
        app.Run("2")
        Assert.AreEqual("11/110,5/50,6/60", Slots(1, 201), "one supplier: the master's move down; today's purchase is after the window")
        Assert.AreEqual("22/220,21/210,5/50", Slots(1, 202))
        Assert.AreEqual("33/330,32/320,31/310", Slots(1, 203), "the purchase before the window is left out")
        ' The update count of 3 is one per product.
        StringAssert.Contains("最終仕入処理 ,開始取得店舗 : 00000,終了取得店舗 : 99999,開始範囲日付 : " & mstrStart & ",終了範囲日付 : " & mstrEnd & ",担当者 : 1,更新件数 : 3", app.Log)
    End Sub

    <Test()> Public Sub LastPurchaseStoreLock_PutsAllStoresPurchasesUnderStore0()
        ' Switch 40 is set to VALUE1 1. With it, purchases from stores 1 and 2 both go to the
        ' store-0 row, newest first: store 2's supplier 12 at day -3, then 11.
        ResetDb("40=1/0")
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD) VALUES (1, 0, 201), (1, 1, 201), (1, 2, 201)")
        Purchase(1, 201, -5, 11)
        Purchase(2, 201, -3, 12)
        Call New App().Run("2")
        Assert.AreEqual("12/120,11/110,0/0", Slots(0, 201))
        ' Store 1's own row stays at zeros even though its purchase was taken.
        Assert.AreEqual("0/0,0/0,0/0", Slots(1, 201))
    End Sub

    <Test()> Public Sub LastPurchaseFailure_LogsTheErrorAndTheSql_AndStopsTheChain()
        ResetDb()
        ' Without LASTSIIRE the MERGE fails. The log must hold the method name and the SQL, and
        ' the later reserved-price step must never start.
        Exec("DROP TABLE LASTSIIRE")
        Dim app As New App
        app.Run("2")
        StringAssert.Contains("Fnc最終仕入処理_パフォーマンス改善 , MERGE INTO SYOHN dst", app.Log)
        StringAssert.Contains("夜間処理 異常終了しました。", app.Log)
        StringAssert.DoesNotContain("予約売価変更処理", app.Log)
    End Sub

    <Test()> Public Sub OuterJoinMark_BecomesLeftJoin()
        ResetDb()
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD) VALUES (1, 1, 201), (1, 1, 202)")
        Purchase(1, 201, -1, 11)
        Purchase(1, 201, -2, 12)
        Using cnn As New OracleConnection(C_接続)
            cnn.Open()
            ' Because SIIRE(+) = 12 stays part of the outer join, 201 matches only its supplier-12
            ' purchase (day -2). Product 202, with no purchase at all, still appears with an empty
            ' LDATE.
            Dim cmd As New OracleCommand("SELECT sy.CD, lt.LDATE FROM SYOHN sy, LASTSIIRE lt WHERE sy.KAISYA = 1" & vbCrLf & _
                                         "  AND lt.JAN(+) = sy.CD AND lt.SIIRE(+) = 12 -- 仕入先 (12)" & vbCrLf & " ORDER BY sy.CD", cnn)
            Dim drd As OracleDataReader = cmd.ExecuteReader()
            Dim lst As New List(Of String)
            While drd.Read()
                lst.Add(drd("CD").ToString() & ":" & drd("LDATE").ToString())
            End While
            drd.Close()
            Assert.AreEqual(New String() {"201:" & Day(-2), "202:"}, lst.ToArray())
        End Using
    End Sub
End Class

' Build and start SK0722: the program starts as its users start it and shows the range screen.
<TestFixture()> Public Class StartTests

    <SetUp()> Public Sub SetUp()
        ResetDb()
    End Sub

    ''' <summary>
    ''' One start and F1 cover the header, the three key captions, a zero exit code, the staff
    ''' stored with five digits ("1" becomes "00001") and the definition file created under INI.
    ''' </summary>
    <Test()> Public Sub Start_ShowsRangeScreenWithHeaderAndKeys_F1Closes()
        Dim app As New App
        app.SetIni("Xml担当者", "1")
        Dim strOut As String = app.Drive("report;F1")
        StringAssert.Contains("HP0:在庫取得・最終仕入", strOut)
        StringAssert.Contains("HP1:本部", strOut)
        StringAssert.Contains("HP3:店舗番号:", strOut)
        StringAssert.Contains("HP5:端末番号:", strOut)
        StringAssert.Contains("HP8:00001", strOut)
        StringAssert.Contains("KEY1:終了", strOut)
        StringAssert.Contains("KEY3:中止", strOut)
        StringAssert.Contains("KEY12:実行", strOut)
        StringAssert.Contains("EXIT", strOut)
        Assert.AreEqual(0, app.ExitCode)
        Assert.AreEqual("00001", app.Ini("Xml担当者"))
        Assert.That(File.Exists(Path.Combine(app.Dir, "INI", "SK0722_現在在庫取得.xml")))
    End Sub
End Class

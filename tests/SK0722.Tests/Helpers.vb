' Test helpers: the test database (sk0722test, made by stubs/setup.sh), a fresh copy of the built
' program for each test, and running it as a process the way its users do.
Imports System.Diagnostics
Imports System.Xml.Linq
Imports Npgsql

''' <summary>
''' Each helper opens its own connection and closes it before returning, so no connection or
''' transaction is shared between calls or with the program under test.
''' </summary>
Public Module TestDb
    ''' <summary>
    ''' The same connection string is written into each App's copied settings file, so the tests and
    ''' the program see one database.
    ''' </summary>
    Public Const C_接続 As String = "Host=localhost;Database=sk0722test;Username=sk0722;Password=sk0722"

    ''' <summary>
    ''' The DataTable is filled completely before the reader and connection are disposed, so callers
    ''' may read it after the connection has closed.
    ''' </summary>
    Public Function Rows(ByVal strSQL As String) As DataTable
        Dim dtb As New DataTable
        Using cnn As New NpgsqlConnection(C_接続)
            cnn.Open()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                dtb.Load(cmd.ExecuteReader())
            End Using
        End Using
        Return dtb
    End Function

    Public Sub Exec(ByVal strSQL As String)
        Using cnn As New NpgsqlConnection(C_接続)
            cnn.Open()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Scalar(ByVal strSQL As String) As Object
        ' Returns the first column of the first row; an empty result throws instead of returning
        ' Nothing.
        Return Rows(strSQL).Rows(0)(0)
    End Function

    ''' <summary>スキーマと開始データを作り直し、SNAME 999 の指定を strSwitches ("40=1/1,59=10") で変える</summary>
    Public Sub ResetDb(Optional ByVal strSwitches As String = "")
        ' The client_min_messages setting keeps PostgreSQL notices out of the output while
        ' schema.sql rebuilds the tables and start data.
        Exec("SET client_min_messages = warning;" & File.ReadAllText(Path.Combine(TestContext.CurrentContext.TestDirectory, "schema.sql")))
        ' An empty strSwitches yields no entries, so the SNAME values stay as schema.sql set them.
        For Each strSw As String In strSwitches.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            ' Splitting on both "=" and "/" turns "40=1/1" into SUB 40, VALUE1 1 and VALUE2 1.
            ' "59=10" has no third part, so VALUE2 becomes 0. The parts go into the SQL unquoted,
            ' so they must be numbers.
            Dim strPart() As String = strSw.Split("="c, "/"c)
            Exec(String.Format("UPDATE SNAME SET VALUE1 = {1}, VALUE2 = {2} WHERE KAISYA = 1 AND MAIN = 999 AND SUB = {0}", _
                               strPart(0), strPart(1), If(strPart.Length > 2, strPart(2), "0")))
        Next
    End Sub
End Module

''' <summary>テスト1件分の実行フォルダ（ビルド済みプログラムと初期設定のコピー）</summary>
Public Class App
    ''' <summary>
    ''' The GUID gives every App its own folder, so INI and LOG files never carry over between
    ''' tests.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "sk0722-" & Guid.NewGuid().ToString("N"))
    Public ExitCode As Integer

    Public Sub New()
        Dim strBin As String = TestContext.CurrentContext.TestDirectory
        Directory.CreateDirectory(Path.Combine(Dir, "INI"))
        ' GetFiles copies only the top-level files. The INI folder is created above and its
        ' settings file is copied separately below.
        For Each strFile As String In Directory.GetFiles(strBin)
            File.Copy(strFile, Path.Combine(Dir, Path.GetFileName(strFile)))
        Next
        File.Copy(Path.Combine(strBin, "INI", "初期設定.xml"), IniFile)
        ' Writes the test connection string into the copy's Xmlオラクル element.
        SetIni("Xmlオラクル", C_接続)
    End Sub

    Public ReadOnly Property IniFile As String
        Get
            Return Path.Combine(Dir, "INI", "初期設定.xml")
        End Get
    End Property

    Public Function Ini(ByVal strName As String) As String
        ' Reads the file from disk on every call, so it sees values the program rewrote during a
        ' run. A missing element throws.
        Return XDocument.Load(IniFile).Root.Element(strName).Value
    End Function

    Public Sub SetIni(ByVal strName As String, ByVal strValue As String)
        Dim xdoc As XDocument = XDocument.Load(IniFile)
        xdoc.Root.Element(strName).Value = strValue
        xdoc.Save(IniFile)
    End Sub

    Public ReadOnly Property Log As String
        Get
            Dim strFile As String = Path.Combine(Dir, "LOG", "SK0722.log")
            ' When the program wrote no log, this returns "", so DoesNotContain still passes and
            ' Contains fails without an exception.
            Return If(File.Exists(strFile), File.ReadAllText(strFile), "")
        End Get
    End Property

    ''' <summary>SK0722.exe を引数付きで起動し、終了を待って標準出力を返す</summary>
    Public Function Run(ByVal ParamArray strArgs() As String) As String
        Return Start("SK0722.exe", "", strArgs)
    End Function

    ''' <summary>Driver.vb の手順 strSteps で画面を操作しながら SK0722 を動かし、その出力を返す</summary>
    Public Function Drive(ByVal strSteps As String, ByVal ParamArray strArgs() As String) As String
        Return Start("SK0722.Tests.exe", strSteps, strArgs)
    End Function

    Private Function Start(ByVal strExe As String, ByVal strSteps As String, ByVal strArgs() As String) As String
        ' Runs under Mono. The arguments are joined with spaces, so an argument that itself
        ' contains a space would arrive as two.
        Dim psi As New ProcessStartInfo("mono", strExe & " " & String.Join(" ", strArgs))
        psi.WorkingDirectory = Dir
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        ' MONO_IOMAP=all makes Mono map Windows-style paths: case-insensitive names and
        ' backslashes.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Only the driver executable started by Drive reads SK0722_STEPS. Run passes "", which
        ' leaves it with no steps.
        psi.EnvironmentVariables("SK0722_STEPS") = strSteps
        Using prc As Process = Process.Start(psi)
            ' Both streams are drained asynchronously before the wait, so a full output pipe
            ' cannot block the child and stall WaitForExit.
            Dim tskOut = prc.StandardOutput.ReadToEndAsync()
            Dim tskErr = prc.StandardError.ReadToEndAsync()
            ' The outer limit is 120 s. The driver gives up on its own, with exit code 2, after
            ' 100 ticks of 300 ms with no step done.
            If Not prc.WaitForExit(120000) Then
                prc.Kill()
                Assert.Fail("SK0722 did not end")
            End If
            ' Standard error reaches only the test log. Callers get standard output and can check
            ' ExitCode.
            ExitCode = prc.ExitCode
            TestContext.WriteLine(tskOut.Result & tskErr.Result)
            Return tskOut.Result
        End Using
    End Function
End Class

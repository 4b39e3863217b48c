' Stand-in for the company's common library clsCommDB: the settings file (INI\初期設定.xml beside
' the program), the database connection, the database clock, the log file and the message table.
' It also holds clsTable, the base of the master-table stand-ins (clsSYOHN, clsTANTO, …).
Imports System.IO
Imports System.Data.OracleClient
Imports System.Xml.Serialization

Namespace clsCommDB

    ''' <summary>初期設定ファイルの内容（各項目は文字列のまま持つ）</summary>
    Public Class XmlIniData
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public Xml最終仕入Set As String
        Public Xml最終仕入Ref As String
        Public Xml原価GetType As String
    End Class

    Public Class clsCommDB
        Private Const C_初期設定_File As String = "初期設定.xml"

        Public mstrPATH As String                       'プログラムのフォルダ
        Public Xml初期設定 As New XmlIniData
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer                   'データベース日付 yyyyMMdd
        Public mintSYSDATE_Time As Integer              'データベース時刻 HHmmss
        Public mstrMsg_1 As String

        Private mserializer As New XmlSerializer(GetType(XmlIniData))

        Private ReadOnly Property mstr初期設定_File() As String
            Get
                Return Path.Combine(Path.Combine(mstrPATH, "INI"), C_初期設定_File)
            End Get
        End Property

        ''' <summary>初期設定を読み込む。ファイルが無いか読めない時は False</summary>
        Public Function pfc共通開始(ByVal objCaller As Object) As Boolean
            If File.Exists(mstr初期設定_File) = False Then Return False
            Try
                Using objStream As New FileStream(mstr初期設定_File, FileMode.Open, FileAccess.Read)
                    Xml初期設定 = CType(mserializer.Deserialize(objStream), XmlIniData)
                End Using
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>初期設定を書き戻す</summary>
        Public Sub subXML初期設定_WRITE()
            Using objWriter As New StreamWriter(mstr初期設定_File, False, New System.Text.UTF8Encoding(False))
                mserializer.Serialize(objWriter, Xml初期設定)
            End Using
        End Sub

        ''' <summary>終了処理：初期設定を書き戻す</summary>
        Public Sub psb共通終了()
            subXML初期設定_WRITE()
        End Sub

        ''' <summary>設定のオラクル接続文字列で接続する。失敗時は False</summary>
        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                mcnnMate.Open()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>データベースの日時を取得する。0:正常 -1:異常</summary>
        Public Function pfcGetSysdate() As Integer
            Try
                Using cmd As New OracleCommand("SELECT TO_CHAR(LOCALTIMESTAMP, 'YYYYMMDD') AS D, TO_CHAR(LOCALTIMESTAMP, 'HH24MISS') AS T", mcnnMate)
                    Dim drd As OracleDataReader = cmd.ExecuteReader()
                    drd.Read()
                    mintSYSDATE = CInt(drd("D"))
                    mintSYSDATE_Time = CInt(drd("T"))
                    drd.Close()
                End Using
            Catch ex As Exception
                Return -1
            End Try
            Return 0
        End Function

        ''' <summary>ログファイル（LOG_PATH\LOG）に日時付きで1行追加する</summary>
        Public Sub psbログ出力(ByVal strText As String)
            Dim strDir As String = Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH)
            Directory.CreateDirectory(strDir)
            File.AppendAllText(Path.Combine(strDir, Xml初期設定.XmlLOG), _
                               Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strText & vbLf)
        End Sub

        ''' <summary>メッセージ番号 intFrom の文言を mstrMsg_1 へ。無い時は False</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            Dim obj As New clsTable
            obj.mcnnMate = mcnnMate
            Dim dtb As DataTable = obj.fncSelect("SELECT MSG FROM MESSAGE WHERE NO BETWEEN :F AND :T ORDER BY NO", "F", intFrom, "T", intTo)
            If dtb.Rows.Count = 0 Then Return False
            mstrMsg_1 = CStr(dtb.Rows(0)("MSG"))
            Return True
        End Function
    End Class

    ''' <summary>マスタ系クラスの共通部分：接続・共通オブジェクト・トランザクションとSQL実行</summary>
    Public Class clsTable
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB
        Public mtrnOracle As OracleTransaction

        ''' <summary>パラメータは名前と値の組で渡す（SQL側は :名前）</summary>
        Private Function fncCommand(ByVal strSQL As String, ByVal objPara() As Object) As OracleCommand
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            For ii As Integer = 0 To objPara.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(objPara(ii)), objPara(ii + 1))
            Next
            Return cmd
        End Function

        Friend Function fncSelect(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
            Dim dtb As New DataTable
            Using cmd As OracleCommand = fncCommand(strSQL, objPara)
                Dim drd As OracleDataReader = cmd.ExecuteReader()
                dtb.Load(drd.Npgsql)
                drd.Close()
            End Using
            Return dtb
        End Function

        ''' <summary>SELECT の結果を dtb へ行追加する（列が無ければ大文字の列名で作る）</summary>
        Friend Sub subLoad(ByVal dtb As DataTable, ByVal strSQL As String, ByVal ParamArray objPara() As Object)
            Dim dtbSrc As DataTable = fncSelect(strSQL, objPara)
            If dtb.Columns.Count = 0 Then
                For Each col As DataColumn In dtbSrc.Columns
                    dtb.Columns.Add(col.ColumnName.ToUpper, col.DataType)
                Next
            End If
            For Each drwSrc As DataRow In dtbSrc.Rows
                Dim drw As DataRow = dtb.NewRow
                For Each col As DataColumn In dtbSrc.Columns
                    drw(col.ColumnName) = drwSrc(col)
                Next
                dtb.Rows.Add(drw)
            Next
        End Sub

        ''' <summary>更新系SQLを実行し件数を返す（トランザクション中ならその中で）</summary>
        Friend Function fncExecute(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As Integer
            Using cmd As OracleCommand = fncCommand(strSQL, objPara)
                cmd.Transaction = mtrnOracle
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>更新系SQLを実行する。エラー時は False</summary>
        Friend Function fncWrite(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As Boolean
            Try
                fncExecute(strSQL, objPara)
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Class

End Namespace

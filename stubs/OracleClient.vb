' OracleClient.vb
' Stand-in for the Oracle client (System.Data.OracleClient) and for the Oracle server behind it.
' Neither can be had here, so these classes keep the names and members the program uses and hand
' the work to Npgsql over PostgreSQL 15 with the orafce extension (see pg_compat.sql).
' The SQL goes to PostgreSQL as written, with two exceptions: Oracle's old outer join mark (+)
' is rewritten into LEFT JOINs (OracleCommand.OuterJoinToAnsi), and the WHERE of a MERGE's
' update moves before its THEN (OracleCommand.MergeWhereToAnsi). Placeholders stay :NAME.

Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Namespace System.Data.OracleClient

    '==========================================================================================
    ' OracleConnection
    '==========================================================================================
    Public Class OracleConnection
        Implements IDisposable

        ' The PostgreSQL connection that does the work. Other stand-ins may use it directly.
        Friend ReadOnly Npgsql As NpgsqlConnection

        ' Kept here, because Npgsql drops the password from its own copy once opened.
        Private mstrConnectionString As String = ""

        Public Sub New()
            Npgsql = New NpgsqlConnection()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.New()
            Me.ConnectionString = connectionString
        End Sub

        ' Passed to Npgsql as it is (Host=...;Database=...;Username=...;Password=...).
        Public Property ConnectionString() As String
            Get
                Return mstrConnectionString
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                Npgsql.ConnectionString = value
                mstrConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If (Npgsql.State And ConnectionState.Open) = ConnectionState.Open Then
                    Return ConnectionState.Open
                End If
                Return ConnectionState.Closed
            End Get
        End Property

        Public Sub Open()
            Npgsql.Open()
        End Sub

        ' A transaction still pending is rolled back by the server.
        Public Sub Close()
            Npgsql.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(Npgsql.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Npgsql.Dispose()
        End Sub

    End Class

    '==========================================================================================
    ' OracleTransaction
    '==========================================================================================
    Public Class OracleTransaction

        ' The PostgreSQL transaction that does the work.
        Friend ReadOnly Npgsql As NpgsqlTransaction

        Friend Sub New(ByVal trn As NpgsqlTransaction)
            Npgsql = trn
        End Sub

        Public Sub Commit()
            Npgsql.Commit()
        End Sub

        Public Sub Rollback()
            Npgsql.Rollback()
        End Sub

    End Class

    '==========================================================================================
    ' OracleParameter / OracleParameterCollection
    '==========================================================================================
    Public Class OracleParameter

        Private mstrParameterName As String = ""
        Private mobjValue As Object

        Friend Sub New(ByVal parameterName As String, ByVal value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

        ' May be given as "NAME" or ":NAME".
        Public Property ParameterName() As String
            Get
                Return mstrParameterName
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                mstrParameterName = value
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return mobjValue
            End Get
            Set(ByVal value As Object)
                mobjValue = value
            End Set
        End Property

        ' Makes the Npgsql parameter. The name loses its colon; Npgsql matches :NAME in the SQL
        ' with it. Nothing goes as NULL. A String goes untyped, so that PostgreSQL reads it the
        ' way Oracle does a literal, as whatever type the column beside it has.
        Friend Function ToNpgsql() As NpgsqlParameter
            Dim strName As String = mstrParameterName.TrimStart(":"c, "@"c)
            Dim prm As New NpgsqlParameter()
            prm.ParameterName = strName
            If mobjValue Is Nothing Then
                prm.Value = DBNull.Value
            Else
                prm.Value = mobjValue
            End If
            If TypeOf mobjValue Is String Then
                prm.NpgsqlDbType = NpgsqlDbType.Unknown
            End If
            Return prm
        End Function

    End Class

    Public Class OracleParameterCollection

        Friend ReadOnly Items As New List(Of OracleParameter)

        Friend Sub New()
        End Sub

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OracleParameter
            Dim prm As New OracleParameter(parameterName, value)
            Items.Add(prm)
            Return prm
        End Function

    End Class

    '==========================================================================================
    ' OracleDataReader
    '==========================================================================================
    Public Class OracleDataReader

        Private ReadOnly mrdrReader As NpgsqlDataReader
        Private ReadOnly mcmdCommand As NpgsqlCommand

        Friend Sub New(ByVal rdr As NpgsqlDataReader, ByVal cmd As NpgsqlCommand)
            mrdrReader = rdr
            mcmdCommand = cmd
        End Sub

        ' The PostgreSQL reader, e.g. for DataTable.Load. Its column names are lower case.
        Friend ReadOnly Property Npgsql() As NpgsqlDataReader
            Get
                Return mrdrReader
            End Get
        End Property

        Public Function Read() As Boolean
            Return mrdrReader.Read()
        End Function

        ' PostgreSQL folds names to lower case, Oracle to upper case: the name is matched
        ' without regard to case. NULL comes back as DBNull.Value.
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim i As Integer
                For i = 0 To mrdrReader.FieldCount - 1
                    If String.Equals(mrdrReader.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then
                        Return mrdrReader.GetValue(i)
                    End If
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return mrdrReader.IsClosed
            End Get
        End Property

        ' Must be called before the connection runs anything else: PostgreSQL has only one
        ' statement going per connection.
        Public Sub Close()
            If Not mrdrReader.IsClosed Then
                mrdrReader.Close()
            End If
            mcmdCommand.Dispose()
        End Sub

    End Class

    '==========================================================================================
    ' OracleCommand
    '==========================================================================================
    Public Class OracleCommand
        Implements IDisposable

        Private mcnnConnection As OracleConnection
        Private mtrnTransaction As OracleTransaction
        Private mintCommandType As CommandType = Global.System.Data.CommandType.Text
        Private mstrCommandText As String = ""
        Private ReadOnly mprmParameters As New OracleParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OracleConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Property Connection() As OracleConnection
            Get
                Return mcnnConnection
            End Get
            Set(ByVal value As OracleConnection)
                mcnnConnection = value
            End Set
        End Property

        Public Property CommandType() As CommandType
            Get
                Return mintCommandType
            End Get
            Set(ByVal value As CommandType)
                mintCommandType = value
            End Set
        End Property

        Public Property CommandText() As String
            Get
                Return mstrCommandText
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                mstrCommandText = value
            End Set
        End Property

        ' May be left unset: the command then runs inside whatever transaction the connection
        ' has open, as PostgreSQL keeps the transaction per connection.
        Public Property Transaction() As OracleTransaction
            Get
                Return mtrnTransaction
            End Get
            Set(ByVal value As OracleTransaction)
                mtrnTransaction = value
            End Set
        End Property

        Public ReadOnly Property Parameters() As OracleParameterCollection
            Get
                Return mprmParameters
            End Get
        End Property

        ' Rows inserted, updated or deleted; for a MERGE the rows it inserted plus updated.
        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = MakeCommand()
                If cmd.Parameters.Count = 0 AndAlso IsMerge(cmd.CommandText) Then
                    Return ExecuteMerge(cmd)
                End If
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' Npgsql 5 does not read the "MERGE n" reply of PostgreSQL 15 and gives -1. So a MERGE
        ' without parameters runs through PL/pgSQL, which counts the rows, in the same
        ' transaction. (A MERGE with parameters still gives -1.)
        Private Shared Function ExecuteMerge(ByVal cmd As NpgsqlCommand) As Integer
            Const TAG_OUTER As String = "$sk0722_do$"
            Const TAG_INNER As String = "$sk0722_merge$"
            Dim strSql As String = cmd.CommandText
            If strSql.Contains(TAG_OUTER) OrElse strSql.Contains(TAG_INNER) Then
                Return cmd.ExecuteNonQuery()
            End If
            cmd.CommandText = "DO " & TAG_OUTER & " DECLARE intRows bigint; BEGIN EXECUTE " _
                & TAG_INNER & strSql & TAG_INNER & "; GET DIAGNOSTICS intRows = ROW_COUNT;" _
                & " PERFORM set_config('sk0722.merge_rows', intRows::text, false); END " & TAG_OUTER _
                & "; SELECT current_setting('sk0722.merge_rows')"
            Return CInt(cmd.ExecuteScalar())
        End Function

        ' True when the first word of the statement, after comments, is MERGE.
        Private Shared Function IsMerge(ByVal sql As String) As Boolean
            Dim strUp As String = MaskSql(sql, True).TrimStart()
            Return IsWordAt(strUp, 0, "MERGE")
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Dim cmd As NpgsqlCommand = MakeCommand()
            Try
                Return New OracleDataReader(cmd.ExecuteReader(), cmd)
            Catch
                cmd.Dispose()
                Throw
            End Try
        End Function

        ' Nothing to free: each Execute makes and frees its own NpgsqlCommand.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function MakeCommand() As NpgsqlCommand
            If mcnnConnection Is Nothing Then
                Throw New InvalidOperationException("OracleCommand: Connection is not set.")
            End If
            Dim cmd As New NpgsqlCommand(MergeWhereToAnsi(OuterJoinToAnsi(mstrCommandText)), mcnnConnection.Npgsql)
            cmd.CommandType = mintCommandType
            ' A transaction already committed or rolled back is left out (Npgsql then has no
            ' connection for it).
            If Not mtrnTransaction Is Nothing AndAlso Not mtrnTransaction.Npgsql.Connection Is Nothing Then
                cmd.Transaction = mtrnTransaction.Npgsql
            End If
            Dim prm As OracleParameter
            For Each prm In mprmParameters.Items
                cmd.Parameters.Add(prm.ToNpgsql())
            Next
            Return cmd
        End Function

        '--------------------------------------------------------------------------------------
        ' MERGE update condition
        '
        ' Oracle puts the condition of the update after its SET list:
        '     WHEN MATCHED THEN UPDATE SET a = src.a WHERE dst.a <> src.a
        ' PostgreSQL puts it before THEN:
        '     WHEN MATCHED AND (dst.a <> src.a) THEN UPDATE SET a = src.a
        ' The WHERE runs up to the next WHEN of the MERGE or the end. Text without it comes back
        ' unchanged.
        '--------------------------------------------------------------------------------------
        Friend Shared Function MergeWhereToAnsi(ByVal sql As String) As String
            If Not IsMerge(sql) Then Return sql
            Dim strUp As String = MaskSql(sql, True)
            Dim intThen As Integer = -1
            Dim intWhere As Integer = -1
            Dim intDepth As Integer = 0
            Dim i As Integer
            For i = 0 To strUp.Length - 1
                Dim c As Char = strUp.Chars(i)
                If c = "("c Then
                    intDepth += 1
                ElseIf c = ")"c Then
                    intDepth -= 1
                ElseIf intDepth = 0 Then
                    If IsWordAt(strUp, i, "WHEN") OrElse c = ";"c Then
                        If intWhere >= 0 Then Exit For
                        intThen = If(NextWordIs(strUp, i, "MATCHED"), strUp.IndexOf("THEN", i, StringComparison.Ordinal), -1)
                    ElseIf intThen >= 0 AndAlso intWhere < 0 AndAlso IsWordAt(strUp, i, "WHERE") Then
                        intWhere = i
                    End If
                End If
            Next
            If intWhere < 0 Then Return sql
            Dim strCond As String = MaskSql(sql, False).Substring(intWhere + 5, i - intWhere - 5)
            Return sql.Substring(0, intThen) & "AND (" & strCond & ") " & sql.Substring(intThen, intWhere - intThen) & sql.Substring(i)
        End Function

        '--------------------------------------------------------------------------------------
        ' Outer join rewrite
        '
        ' Oracle marks the optional side of a WHERE condition with (+):
        '     FROM a x, b y WHERE x.K = y.K(+) AND y.SEQ(+) = 2
        ' PostgreSQL has no (+). For each SELECT block, the top-level AND conditions of its WHERE
        ' that hold (+) are taken out, grouped by the alias that carries the mark, and the comma
        ' FROM list of that block is rebuilt as
        '     a x CROSS JOIN ... LEFT JOIN b y ON (x.K = y.K AND y.SEQ = 2)
        ' with the outer tables after all inner ones, in their original order. Comments and
        ' quoted text are skipped. Text without (+) comes back unchanged. A block that cannot be
        ' read (a mark without "alias.", an alias not in the FROM list, no inner table left, or
        ' an ANSI JOIN already in the list) is left as it is.
        '--------------------------------------------------------------------------------------
        Friend Shared Function OuterJoinToAnsi(ByVal sql As String) As String
            If sql Is Nothing OrElse sql.IndexOf("+"c) < 0 Then
                Return sql
            End If

            Dim strUp As String = MaskSql(sql, True)
            Dim lstSelect As New List(Of Integer)
            Dim i As Integer
            For i = 0 To strUp.Length - 1
                If IsWordAt(strUp, i, "SELECT") Then
                    lstSelect.Add(i)
                End If
            Next

            ' From the last block to the first: a rewrite changes only text after its own SELECT,
            ' so the positions of the blocks before it stay right.
            Dim strResult As String = sql
            For i = lstSelect.Count - 1 To 0 Step -1
                strResult = RewriteBlock(strResult, lstSelect(i))
            Next
            Return strResult
        End Function

        ' Rewrites the one SELECT block that starts at intSelect, or returns sql as it was.
        Private Shared Function RewriteBlock(ByVal sql As String, ByVal intSelect As Integer) As String
            Dim strUp As String = MaskSql(sql, True)        ' upper case, comments and quoted text blanked
            Dim strPlain As String = MaskSql(sql, False)    ' comments blanked only
            Dim intFrom As Integer = -1
            Dim intWhere As Integer = -1
            Dim intEnd As Integer = strUp.Length
            Dim intDepth As Integer = 0
            Dim i As Integer

            ' Find FROM, WHERE and the end of the WHERE, all at the depth of this SELECT.
            For i = intSelect + 6 To strUp.Length - 1
                Dim c As Char = strUp.Chars(i)
                If c = "("c Then
                    intDepth += 1
                ElseIf c = ")"c Then
                    If intDepth = 0 Then
                        intEnd = i
                        Exit For
                    End If
                    intDepth -= 1
                ElseIf intDepth = 0 Then
                    If IsClauseEnd(strUp, i) Then
                        intEnd = i
                        Exit For
                    End If
                    If intFrom < 0 Then
                        If IsWordAt(strUp, i, "FROM") Then intFrom = i
                    ElseIf intWhere < 0 Then
                        If IsWordAt(strUp, i, "WHERE") Then intWhere = i
                    End If
                End If
            Next
            If intFrom < 0 OrElse intWhere < 0 Then
                Return sql
            End If

            ' Split the WHERE into its top-level AND conditions. The AND of a BETWEEN and those
            ' inside CASE ... END do not split.
            Dim lstStart As New List(Of Integer)
            Dim lstStop As New List(Of Integer)
            Dim intPiece As Integer = intWhere + 5
            Dim intCase As Integer = 0
            Dim blnBetween As Boolean = False
            intDepth = 0
            For i = intWhere + 5 To intEnd - 1
                Dim c As Char = strUp.Chars(i)
                If c = "("c Then
                    intDepth += 1
                ElseIf c = ")"c Then
                    intDepth -= 1
                ElseIf intDepth = 0 Then
                    If IsWordAt(strUp, i, "CASE") Then
                        intCase += 1
                    ElseIf IsWordAt(strUp, i, "END") AndAlso intCase > 0 Then
                        intCase -= 1
                    ElseIf intCase = 0 AndAlso IsWordAt(strUp, i, "BETWEEN") Then
                        blnBetween = True
                    ElseIf intCase = 0 AndAlso IsWordAt(strUp, i, "AND") Then
                        If blnBetween Then
                            blnBetween = False
                        Else
                            lstStart.Add(intPiece)
                            lstStop.Add(i)
                            intPiece = i + 3
                        End If
                    End If
                End If
            Next
            lstStart.Add(intPiece)
            lstStop.Add(intEnd)

            ' Conditions with (+) go to the ON of their alias; the others stay in the WHERE.
            Dim dicOn As New Dictionary(Of String, String)
            Dim lstKeep As New List(Of String)
            Dim k As Integer
            For k = 0 To lstStart.Count - 1
                Dim strCodeUp As String = strUp.Substring(lstStart(k), lstStop(k) - lstStart(k))
                Dim intMarkLen As Integer
                Dim intMark As Integer = FindMark(strCodeUp, 0, intMarkLen)
                If intMark < 0 Then
                    lstKeep.Add(sql.Substring(lstStart(k), lstStop(k) - lstStart(k)))
                Else
                    Dim strAlias As String = AliasBeforeMark(strCodeUp, intMark)
                    If strAlias = "" Then
                        Return sql
                    End If
                    ' Take the marks out, from the last one back.
                    Dim strCond As String = strPlain.Substring(lstStart(k), lstStop(k) - lstStart(k))
                    Dim lstMark As New List(Of Integer)
                    Dim lstLen As New List(Of Integer)
                    Do While intMark >= 0
                        lstMark.Add(intMark)
                        lstLen.Add(intMarkLen)
                        intMark = FindMark(strCodeUp, intMark + intMarkLen, intMarkLen)
                    Loop
                    Dim m As Integer
                    For m = lstMark.Count - 1 To 0 Step -1
                        strCond = strCond.Remove(lstMark(m), lstLen(m))
                    Next
                    strCond = strCond.Trim()
                    If dicOn.ContainsKey(strAlias) Then
                        dicOn(strAlias) = dicOn(strAlias) & " AND " & strCond
                    Else
                        dicOn.Add(strAlias, strCond)
                    End If
                End If
            Next
            If dicOn.Count = 0 Then
                Return sql
            End If

            ' Split the FROM list at its top-level commas.
            Dim lstItem As New List(Of String)
            Dim lstAlias As New List(Of String)
            intPiece = intFrom + 4
            intDepth = 0
            For i = intFrom + 4 To intWhere
                Dim c As Char = strUp.Chars(i)
                If c = "("c Then
                    intDepth += 1
                ElseIf c = ")"c Then
                    intDepth -= 1
                ElseIf intDepth = 0 AndAlso (c = ","c OrElse i = intWhere) Then
                    Dim strItemUp As String = strUp.Substring(intPiece, i - intPiece).Trim()
                    lstItem.Add(strPlain.Substring(intPiece, i - intPiece).Trim())
                    lstAlias.Add(LastName(strItemUp))
                    intPiece = i + 1
                ElseIf intDepth = 0 AndAlso IsWordAt(strUp, i, "JOIN") Then
                    Return sql
                End If
            Next

            ' Inner tables first, joined by CROSS JOIN, then the outer ones with their ON.
            Dim sbFrom As New StringBuilder()
            Dim intOuter As Integer = 0
            For k = 0 To lstItem.Count - 1
                If Not dicOn.ContainsKey(lstAlias(k)) Then
                    If sbFrom.Length > 0 Then sbFrom.Append(" CROSS JOIN ")
                    sbFrom.Append(lstItem(k))
                End If
            Next
            If sbFrom.Length = 0 Then
                Return sql
            End If
            For k = 0 To lstItem.Count - 1
                If dicOn.ContainsKey(lstAlias(k)) Then
                    sbFrom.Append(" LEFT JOIN ").Append(lstItem(k))
                    sbFrom.Append(" ON (").Append(dicOn(lstAlias(k))).Append(")")
                    intOuter += 1
                End If
            Next
            If intOuter <> dicOn.Count Then
                Return sql
            End If

            ' The WHERE keeps its other conditions as they were written; without any, it goes.
            Dim strWhere As String = ""
            If lstKeep.Count > 0 Then
                strWhere = "WHERE" & String.Join("AND", lstKeep.ToArray())
            End If

            Return sql.Substring(0, intFrom + 4) & " " & sbFrom.ToString() & " " & strWhere & sql.Substring(intEnd)
        End Function

        ' Same length as sql. Comments become spaces; with blnUpper the text is upper-cased and
        ' the insides of quoted strings become spaces too.
        Private Shared Function MaskSql(ByVal sql As String, ByVal blnUpper As Boolean) As String
            Dim chrText() As Char = sql.ToCharArray()
            Dim intLen As Integer = chrText.Length
            Dim i As Integer = 0
            Dim j As Integer
            Do While i < intLen
                Dim c As Char = chrText(i)
                If c = "-"c AndAlso i + 1 < intLen AndAlso chrText(i + 1) = "-"c Then
                    ' Line comment, up to the end of the line.
                    Do While i < intLen AndAlso chrText(i) <> ControlChars.Lf AndAlso chrText(i) <> ControlChars.Cr
                        chrText(i) = " "c
                        i += 1
                    Loop
                ElseIf c = "/"c AndAlso i + 1 < intLen AndAlso chrText(i + 1) = "*"c Then
                    ' Block comment.
                    j = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    If j < 0 Then j = intLen - 2
                    Do While i < intLen AndAlso i <= j + 1
                        chrText(i) = " "c
                        i += 1
                    Loop
                ElseIf c = "'"c OrElse c = """"c Then
                    ' Quoted string or name; a doubled quote stays inside.
                    j = i + 1
                    Do While j < intLen
                        If chrText(j) = c Then
                            If j + 1 < intLen AndAlso chrText(j + 1) = c Then
                                j += 2
                            Else
                                Exit Do
                            End If
                        Else
                            j += 1
                        End If
                    Loop
                    If blnUpper Then
                        Dim m As Integer
                        For m = i + 1 To Math.Min(j, intLen) - 1
                            If c = "'"c Then
                                chrText(m) = " "c
                            Else
                                chrText(m) = Char.ToUpperInvariant(chrText(m))
                            End If
                        Next
                    End If
                    i = j + 1
                Else
                    If blnUpper Then chrText(i) = Char.ToUpperInvariant(c)
                    i += 1
                End If
            Loop
            Return New String(chrText)
        End Function

        Private Shared Function IsNameChar(ByVal c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c OrElse c = "#"c OrElse c = """"c
        End Function

        ' True when the upper-case word stands at i as a whole word.
        Private Shared Function IsWordAt(ByVal strUp As String, ByVal i As Integer, ByVal strWord As String) As Boolean
            If i < 0 OrElse i + strWord.Length > strUp.Length Then Return False
            If String.CompareOrdinal(strUp, i, strWord, 0, strWord.Length) <> 0 Then Return False
            If i > 0 Then
                Dim c As Char = strUp.Chars(i - 1)
                If IsNameChar(c) OrElse c = "."c OrElse c = ":"c OrElse c = "@"c Then Return False
            End If
            If i + strWord.Length < strUp.Length Then
                If IsNameChar(strUp.Chars(i + strWord.Length)) Then Return False
            End If
            Return True
        End Function

        ' True when the word after the one at i is strWord.
        Private Shared Function NextWordIs(ByVal strUp As String, ByVal i As Integer, ByVal strWord As String) As Boolean
            Do While i < strUp.Length AndAlso IsNameChar(strUp.Chars(i))
                i += 1
            Loop
            Do While i < strUp.Length AndAlso Char.IsWhiteSpace(strUp.Chars(i))
                i += 1
            Loop
            Return IsWordAt(strUp, i, strWord)
        End Function

        ' What ends a WHERE at its own depth.
        Private Shared Function IsClauseEnd(ByVal strUp As String, ByVal i As Integer) As Boolean
            If strUp.Chars(i) = ";"c Then Return True
            If IsWordAt(strUp, i, "HAVING") OrElse IsWordAt(strUp, i, "UNION") OrElse IsWordAt(strUp, i, "INTERSECT") _
               OrElse IsWordAt(strUp, i, "MINUS") OrElse IsWordAt(strUp, i, "EXCEPT") Then
                Return True
            End If
            If IsWordAt(strUp, i, "GROUP") OrElse IsWordAt(strUp, i, "ORDER") OrElse IsWordAt(strUp, i, "CONNECT") Then
                Return NextWordIs(strUp, i, "BY")
            End If
            If IsWordAt(strUp, i, "START") Then Return NextWordIs(strUp, i, "WITH")
            If IsWordAt(strUp, i, "FOR") Then Return NextWordIs(strUp, i, "UPDATE")
            Return False
        End Function

        ' Position of the next (+) from intStart (spaces allowed inside), or -1; intLen gets its length.
        Private Shared Function FindMark(ByVal strUp As String, ByVal intStart As Integer, ByRef intLen As Integer) As Integer
            Dim i As Integer
            For i = intStart To strUp.Length - 1
                If strUp.Chars(i) = "("c Then
                    Dim j As Integer = i + 1
                    Do While j < strUp.Length AndAlso Char.IsWhiteSpace(strUp.Chars(j))
                        j += 1
                    Loop
                    If j < strUp.Length AndAlso strUp.Chars(j) = "+"c Then
                        j += 1
                        Do While j < strUp.Length AndAlso Char.IsWhiteSpace(strUp.Chars(j))
                            j += 1
                        Loop
                        If j < strUp.Length AndAlso strUp.Chars(j) = ")"c Then
                            intLen = j - i + 1
                            Return i
                        End If
                    End If
                End If
            Next
            intLen = 0
            Return -1
        End Function

        ' The alias in "alias.column(+)", or "" when the column has no alias before it.
        Private Shared Function AliasBeforeMark(ByVal strUp As String, ByVal intMark As Integer) As String
            Dim i As Integer = intMark - 1
            Do While i >= 0 AndAlso Char.IsWhiteSpace(strUp.Chars(i))
                i -= 1
            Loop
            Do While i >= 0 AndAlso IsNameChar(strUp.Chars(i))
                i -= 1
            Loop
            If i < 0 OrElse strUp.Chars(i) <> "."c Then Return ""
            Return LastName(strUp.Substring(0, i))
        End Function

        ' The last name in the text (an alias, or a table name after its schema), without quotes.
        Private Shared Function LastName(ByVal strUp As String) As String
            Dim intEnd As Integer = strUp.Length
            Dim i As Integer = intEnd - 1
            Do While i >= 0 AndAlso IsNameChar(strUp.Chars(i))
                i -= 1
            Loop
            Return strUp.Substring(i + 1, intEnd - i - 1).Replace("""", "")
        End Function

    End Class

End Namespace

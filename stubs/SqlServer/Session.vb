' A stand-in for SQL Server, for this project's tests and tries.
' One client connection's state (current database, transaction, variables) and the running of
' T-SQL batches and procedures on SQLite, writing the results as TDS tokens.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Mono.Data.Sqlite

Public Class TableCol
    Public Name As String
    Public Decl As String
    Public IsRowId As Boolean
End Class

Public Class Variable
    Public Name As String            ' lower case, with its @
    Public Type As ColType
    Public Value As Object
    Public IsOutput As Boolean
End Class

''' <summary>Stops a batch whose error has already been written (an inner EXEC batch failed).</summary>
Public Class AlreadyReported
    Inherits Exception
End Class

''' <summary>Stops a batch without an error (RETURN).</summary>
Public Class ReturnSignal
    Inherits Exception
End Class

Public Class Session
    Public ReadOnly Catalog As Catalog
    Public ReadOnly Spid As Integer
    Public CurrentDb As String = "master"
    Public LoginDb As String = "master"
    Public LastRowCount As Long
    Public Vars As New Dictionary(Of String, Variable)

    Private conn As SqliteConnection
    Private ReadOnly attachedSchemas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly columnCache As New Dictionary(Of String, List(Of TableCol))(StringComparer.OrdinalIgnoreCase)
    Private tranCount As Integer
    Private tranDescriptor As Long
    Private Shared nextDescriptor As Long = 0

    ' The response being written and whether the statements run inside a procedure call.
    Private w As TdsWriter
    Private inProc As Boolean

    Public Sub New(catalog As Catalog, spid As Integer)
        Me.Catalog = catalog
        Me.Spid = spid
    End Sub

    Public ReadOnly Property InTransaction As Boolean
        Get
            Return tranCount > 0
        End Get
    End Property

    Public ReadOnly Property TransactionDescriptor As Long
        Get
            Return tranDescriptor
        End Get
    End Property

    ' ================= databases =================

    ''' <summary>Makes a database current (LOGIN7's catalog, USE): one SQLite connection on its file.</summary>
    Public Sub OpenDatabase(name As String)
        Dim canonical As String = Nothing
        Dim file = Catalog.Find(name, canonical)
        If file Is Nothing Then
            Throw New SqlError(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        End If
        If InTransaction Then Throw New SqlError(226, "USE statement not allowed within multi-statement transaction.")
        Close()
        Dim source = If(file = "", ":memory:", file)
        conn = New SqliteConnection("Data Source=" & source & ";Version=3;Default Timeout=60")
        conn.Open()
        ' With synchronous = OFF, SQLite skips flushing to disk, so a committed transaction can be
        ' lost on a system crash, unlike a committed SQL Server transaction. The busy_timeout ends
        ' a lock wait after 60 seconds, whereas SQL Server waits without limit by default.
        RunPlain("PRAGMA foreign_keys = ON; PRAGMA synchronous = OFF; PRAGMA busy_timeout = 60000;")
        CurrentDb = canonical
    End Sub

    Public Sub Close()
        If conn IsNot Nothing Then
            Try
                conn.Close()
            Catch
            End Try
            conn = Nothing
        End If
        attachedSchemas.Clear()
        tranCount = 0
    End Sub

    Private Sub RunPlain(sql As String)
        Using cmd = conn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The SQLite schema that reaches a database: main for the current one, else an ATTACH made on first use.</summary>
    Public Function SchemaFor(db As String) As String
        If String.IsNullOrEmpty(db) OrElse String.Equals(db, CurrentDb, StringComparison.OrdinalIgnoreCase) Then Return "main"
        Dim schema As String = Nothing
        If attachedSchemas.TryGetValue(db, schema) Then Return schema
        Dim canonical As String = Nothing
        Dim file = Catalog.Find(db, canonical)
        If file Is Nothing OrElse file = "" Then
            Throw New SqlError(911, "Database '" & db & "' does not exist. Make sure that the name is entered correctly.")
        End If
        If InTransaction Then
            ' SQL Server lets a transaction reach any database at any time. Here a database that
            ' this connection has not attached yet cannot be reached once a transaction is open,
            ' because SQLite refuses ATTACH inside a transaction.
            Throw New SqlError(50000, "The stand-in cannot reach database '" & db & "' for the first time inside a transaction.")
        End If
        schema = Translator.Quote(canonical)
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "ATTACH DATABASE @file AS " & schema
            cmd.Parameters.Add(New SqliteParameter("@file", file))
            cmd.ExecuteNonQuery()
        End Using
        attachedSchemas(db) = schema
        Return schema
    End Function

    ''' <summary>A table's columns in order, or Nothing when there is no such table.</summary>
    Public Function TableColumns(db As String, table As String) As List(Of TableCol)
        Dim schema = SchemaFor(db)
        Dim key = schema & "." & table
        Dim cols As List(Of TableCol) = Nothing
        If columnCache.TryGetValue(key, cols) Then Return cols
        cols = New List(Of TableCol)
        Dim pkCount = 0
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "PRAGMA " & schema & ".table_info(" & Translator.Quote(table) & ")"
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim c As New TableCol With {.Name = Convert.ToString(r.GetValue(1)), .Decl = Convert.ToString(r.GetValue(2))}
                    If Convert.ToInt64(r.GetValue(5)) > 0 Then
                        pkCount += 1
                        c.IsRowId = c.Decl.Trim().Equals("INTEGER", StringComparison.OrdinalIgnoreCase)
                    End If
                    cols.Add(c)
                End While
            End Using
        End Using
        If pkCount <> 1 Then cols.ForEach(Sub(c) c.IsRowId = False)
        If cols.Count = 0 Then cols = Nothing
        columnCache(key) = cols
        Return cols
    End Function

    Public Function VariableType(name As String) As ColType
        Dim v As Variable = Nothing
        If Vars.TryGetValue(name.ToLowerInvariant(), v) Then Return v.Type
        Return Nothing
    End Function

    ''' <summary>The table that keeps disabled triggers (SQLite cannot disable one, so it is dropped and kept here).</summary>
    Public Sub EnsureDisabledTriggersTable(schema As String)
        ' This bookkeeping table shows up as an ordinary user table in the database. A disabled
        ' trigger vanishes from sqlite_master until it is enabled, whereas SQL Server keeps a
        ' disabled trigger listed with is_disabled set.
        RunPlain("CREATE TABLE IF NOT EXISTS " & schema & ".""__disabled_triggers"" (name TEXT COLLATE NOCASE PRIMARY KEY, tbl_name TEXT COLLATE NOCASE, sql TEXT)")
    End Sub

    ' ================= transactions =================

    Public Function BeginTransaction() As Long
        If tranCount = 0 Then
            RunPlain("BEGIN")
            tranDescriptor = Threading.Interlocked.Increment(nextDescriptor)
        End If
        tranCount += 1
        Return tranDescriptor
    End Function

    Public Function CommitTransaction() As Boolean
        If tranCount = 0 Then Throw New SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        tranCount -= 1
        If tranCount = 0 Then
            RunPlain("COMMIT")
            Return True
        End If
        Return False
    End Function

    Public Sub RollbackTransaction()
        If tranCount = 0 Then Throw New SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        tranCount = 0
        Try
            RunPlain("ROLLBACK")
        Catch
        End Try
    End Sub

    ''' <summary>A pooled connection handed to a new user: no transaction, the login's database.</summary>
    Public Sub Reset()
        If tranCount > 0 Then RollbackTransaction()
        Vars.Clear()
        ' Only the transaction, the variables and the database are reset. SQL Server's connection
        ' reset also restores session SET options and drops temporary tables.
        If Not String.Equals(CurrentDb, LoginDb, StringComparison.OrdinalIgnoreCase) Then OpenDatabase(LoginDb)
    End Sub

    ' ================= batches =================

    ''' <summary>Runs a batch; writes results and DONE tokens (DONEINPROC inside a procedure call). Returns False after an error.</summary>
    Public Function RunBatch(text As String, writer As TdsWriter, procedure As Boolean) As Boolean
        w = writer
        inProc = procedure
        Dim parser As New TSql160Parser(True)
        Dim errors As IList(Of ParseError) = Nothing
        Dim script = TryCast(parser.Parse(New StringReader(text), errors), TSqlScript)
        If errors IsNot Nothing AndAlso errors.Count > 0 Then
            ' SQL Server names the text where parsing stopped.
            Dim pe = errors(0)
            Dim near = Regex.Match(text.Substring(Math.Min(Math.Max(0, pe.Offset), text.Length)), "^\s*([A-Za-z0-9_@#$.]+|'[^']*'?|\S)").Groups(1).Value
            WriteError(New SqlError(102, If(near <> "", "Incorrect syntax near '" & near & "'.", "Incorrect syntax near the end of the batch."), 15))
            StatementDone(0, False, True)
            Return False
        End If
        Try
            For Each batch In script.Batches
                For Each stmt In batch.Statements
                    ' The first failing statement ends the whole batch. In SQL Server, most
                    ' statement errors, such as a constraint violation, end only that statement,
                    ' and the batch goes on unless XACT_ABORT is on.
                    If Not RunStatement(stmt, script.ScriptTokenStream) Then Return False
                Next
            Next
        Catch ex As ReturnSignal
        End Try
        Return True
    End Function

    ''' <summary>The statement's DONE; curCmd tells the client which kind of statement counted the rows (SELECT rows are no "records affected").</summary>
    Private Sub StatementDone(count As Long, hasCount As Boolean, isError As Boolean, Optional curCmd As Integer = 0)
        Dim status = DoneMore Or If(hasCount, DoneCount, 0US) Or If(isError, DoneError, 0US)
        w.DoneLater(If(inProc, &HFF, &HFD), status, count, curCmd)
    End Sub

    Public Sub SetWriter(writer As TdsWriter, procedure As Boolean)
        w = writer
        inProc = procedure
    End Sub

    Public Sub WriteErrorTo(writer As TdsWriter, e As SqlError)
        writer.Message(True, e.Number, e.State, e.Severity, e.Message, Environment.MachineName)
    End Sub

    Public Sub WriteError(e As SqlError)
        w.Message(True, e.Number, e.State, e.Severity, e.Message, Environment.MachineName)
    End Sub

    Public Sub WriteInfo(number As Integer, text As String)
        w.Message(False, number, 1, 0, text, Environment.MachineName)
    End Sub

    ''' <summary>Runs one statement; an error is written and False returned (the batch stops).</summary>
    Private Function RunStatement(stmt As TSqlStatement, tokens As IList(Of TSqlParserToken)) As Boolean
        columnCache.Clear()
        Try
            Execute(stmt, tokens)
            Return True
        Catch ex As ReturnSignal
            Throw
        Catch ex As AlreadyReported
            Return False
        Catch ex As Exception
            Dim e = MapError(ex, stmt, tokens)
            WriteError(e)
            StatementDone(0, False, True)
            Return False
        End Try
    End Function

    Private Function NewTranslator(stmt As TSqlFragment, tokens As IList(Of TSqlParserToken)) As Translator
        Dim tr As New Translator(Me, tokens)
        tr.Prepare(stmt)
        Return tr
    End Function

    Private Sub Execute(stmt As TSqlStatement, tokens As IList(Of TSqlParserToken))
        Select Case True
            Case TypeOf stmt Is SelectStatement
                RunSelect(CType(stmt, SelectStatement), tokens)
            Case TypeOf stmt Is InsertStatement, TypeOf stmt Is UpdateStatement, TypeOf stmt Is DeleteStatement
                Dim tr = NewTranslator(stmt, tokens)
                Dim n = NonQuery(tr.EmitStatement(stmt), tr)
                StatementDone(n, True, False, If(TypeOf stmt Is InsertStatement, &HC3, If(TypeOf stmt Is DeleteStatement, &HC4, &HC5)))
            Case TypeOf stmt Is IfStatement
                Dim s = CType(stmt, IfStatement)
                Dim tr = NewTranslator(s.Predicate, tokens)
                ' The predicate's tokens after IF (ScriptDom leaves a leading EXISTS outside the predicate node).
                Dim v = Scalar("SELECT CASE WHEN " & tr.EmitRange(s.FirstTokenIndex + 1, s.Predicate.LastTokenIndex, s) & " THEN 1 ELSE 0 END", tr)
                If Values.ToLong(v, "int") = 1 Then
                    RunNested(s.ThenStatement, tokens)
                ElseIf s.ElseStatement IsNot Nothing Then
                    RunNested(s.ElseStatement, tokens)
                End If
            Case TypeOf stmt Is BeginEndBlockStatement
                For Each inner In CType(stmt, BeginEndBlockStatement).StatementList.Statements
                    RunNested(inner, tokens)
                Next
            Case TypeOf stmt Is DropTableStatement
                Dim s = CType(stmt, DropTableStatement)
                Dim tr = NewTranslator(stmt, tokens)
                For Each o In s.Objects
                    Dim cols = TableColumns(If(o.DatabaseIdentifier IsNot Nothing, o.DatabaseIdentifier.Value, Nothing), o.BaseIdentifier.Value)
                    If cols Is Nothing Then
                        If s.IsIfExists Then Continue For
                        Throw New SqlError(3701, "Cannot drop the table '" & o.BaseIdentifier.Value & "', because it does not exist or you do not have permission.", 11)
                    End If
                    NonQuery("DROP TABLE " & tr.EmitName(o), tr)
                Next
                StatementDone(0, False, False)
            Case TypeOf stmt Is TruncateTableStatement
                Dim s = CType(stmt, TruncateTableStatement)
                Dim tr = NewTranslator(stmt, tokens)
                ' A plain DELETE fires the table's delete triggers and is checked row by row
                ' against foreign keys. SQL Server's TRUNCATE TABLE fires no triggers and is
                ' refused outright on a table that a foreign key references.
                NonQuery("DELETE FROM " & tr.EmitName(s.TableName), tr)
                StatementDone(0, False, False)
            Case TypeOf stmt Is UseStatement
                ChangeDatabase(CType(stmt, UseStatement).DatabaseName.Value)
                StatementDone(0, False, False)
            Case TypeOf stmt Is ExecuteStatement
                RunExecute(CType(stmt, ExecuteStatement), tokens)
            Case TypeOf stmt Is EnableDisableTriggerStatement
                RunTriggerSwitch(CType(stmt, EnableDisableTriggerStatement), tokens)
                StatementDone(0, False, False)
            Case TypeOf stmt Is DeclareVariableStatement
                For Each d In CType(stmt, DeclareVariableStatement).Declarations
                    Dim v As New Variable With {.Name = d.VariableName.Value.ToLowerInvariant(), .Type = Translator.FromDataType(d.DataType)}
                    If d.Value IsNot Nothing Then v.Value = Evaluate(d.Value, tokens, v.Type)
                    ' Variables live in the session until Reset, so they outlast the batch and are
                    ' visible inside EXEC ('...'). A repeated DECLARE silently replaces the
                    ' variable. In SQL Server, a variable is scoped to its batch and declaring it
                    ' twice is an error.
                    Vars(v.Name) = v
                Next
            Case TypeOf stmt Is SetVariableStatement
                Dim s = CType(stmt, SetVariableStatement)
                Dim v = GetVariable(s.Variable.Name)
                Dim value = Evaluate(s.Expression, tokens, v.Type)
                v.Value = Combine(v, value, s.AssignmentKind)
            Case TypeOf stmt Is BeginTransactionStatement
                Dim wasIn = InTransaction
                Dim d = BeginTransaction()
                If Not wasIn Then w.EnvBeginTran(d)
                StatementDone(0, False, False)
            Case TypeOf stmt Is CommitTransactionStatement
                Dim d = tranDescriptor
                If CommitTransaction() Then w.EnvCommitTran(d)
                StatementDone(0, False, False)
            Case TypeOf stmt Is RollbackTransactionStatement
                Dim d = tranDescriptor
                ' Every ROLLBACK goes back to the start of the outermost transaction, with any
                ' savepoint name ignored, whereas SQL Server's ROLLBACK TRANSACTION savepoint_name
                ' undoes only the work since that savepoint.
                RollbackTransaction()
                w.EnvRollbackTran(d)
                StatementDone(0, False, False)
            Case TypeOf stmt Is PrintStatement
                Dim v = Evaluate(CType(stmt, PrintStatement).Expression, tokens, New ColType(TypeKind.NVarChar))
                WriteInfo(0, If(v Is Nothing, "", Values.ToText(v)))
            Case TypeOf stmt Is ReturnStatement
                Throw New ReturnSignal()
            ' Settings such as SET NOCOUNT, SET XACT_ABORT and isolation levels have no effect
            ' here, so row counts are still reported and locking stays SQLite's own.
            Case TypeOf stmt Is ReconfigureStatement, TypeOf stmt Is AlterDatabaseStatement, TypeOf stmt Is DbccStatement,
                 TypeOf stmt Is BackupStatement, TypeOf stmt Is SetCommandStatement, TypeOf stmt Is PredicateSetStatement,
                 TypeOf stmt Is SetTransactionIsolationLevelStatement, TypeOf stmt Is SetOnOffStatement
                ' Server settings and maintenance: accepted, nothing to do on SQLite.
                StatementDone(0, False, False)
            Case Else
                Dim tr = NewTranslator(stmt, tokens)
                NonQuery(tr.EmitStatement(stmt), tr)
                StatementDone(0, False, False)
        End Select
    End Sub

    Private Sub RunNested(stmt As TSqlStatement, tokens As IList(Of TSqlParserToken))
        columnCache.Clear()
        Execute(stmt, tokens)
    End Sub

    Public Sub ChangeDatabase(name As String)
        Dim old = CurrentDb
        OpenDatabase(name)
        w.EnvDatabase(CurrentDb, old)
        WriteInfo(5701, "Changed database context to '" & CurrentDb & "'.")
    End Sub

    Private Function GetVariable(name As String) As Variable
        Dim v As Variable = Nothing
        If Not Vars.TryGetValue(name.ToLowerInvariant(), v) Then
            Throw New SqlError(137, "Must declare the scalar variable """ & name & """.", 15)
        End If
        Return v
    End Function

    Private Shared Function Combine(v As Variable, value As Object, kind As AssignmentKind) As Object
        If kind = AssignmentKind.Equals Then Return value
        If v.Value Is Nothing OrElse value Is Nothing Then Return Nothing
        Select Case kind
            Case AssignmentKind.AddEquals
                If v.Type IsNot Nothing AndAlso v.Type.Kind = TypeKind.NVarChar Then Return Values.ToText(v.Value) & Values.ToText(value)
                Return Values.Coerce(Values.ToDouble(v.Value) + Values.ToDouble(value), v.Type)
            Case AssignmentKind.SubtractEquals : Return Values.Coerce(Values.ToDouble(v.Value) - Values.ToDouble(value), v.Type)
            Case AssignmentKind.MultiplyEquals : Return Values.Coerce(Values.ToDouble(v.Value) * Values.ToDouble(value), v.Type)
            Case AssignmentKind.DivideEquals : Return Values.Coerce(Values.ToDouble(v.Value) / Values.ToDouble(value), v.Type)
        End Select
        Return value
    End Function

    ''' <summary>The value of an expression (SET @v = ..., EXEC arguments, PRINT), as the given type.</summary>
    Private Function Evaluate(e As ScalarExpression, tokens As IList(Of TSqlParserToken), t As ColType) As Object
        If TypeOf e Is StringLiteral Then
            Dim s = CType(e, StringLiteral).Value
            If t IsNot Nothing Then Return Values.Coerce(s, t)
            Return s
        End If
        If TypeOf e Is NullLiteral Then Return Nothing
        If TypeOf e Is VariableReference Then
            Dim v = GetVariable(CType(e, VariableReference).Name).Value
            Return If(t IsNot Nothing, Values.Coerce(v, t), v)
        End If
        Dim tr = NewTranslator(e, tokens)
        Dim r = Scalar("SELECT " & tr.Emit(e), tr)
        If r Is Nothing Then Return Nothing
        Dim typ = If(t, tr.Infer(e, New Scope()))
        Return If(typ IsNot Nothing, Values.Coerce(r, typ), r)
    End Function

    ' ================= SQLite commands =================

    Private running As SqliteCommand

    ''' <summary>An attention from the client: the running SQLite statement is interrupted.</summary>
    Public Sub Cancel()
        Dim c = running
        If c IsNot Nothing Then
            Try
                c.Cancel()
            Catch
            End Try
        End If
    End Sub

    Private Function NewCommand(sql As String, tr As Translator) As SqliteCommand
        Dim cmd = conn.CreateCommand()
        running = cmd
        cmd.CommandText = sql
        cmd.CommandTimeout = 0
        If tr IsNot Nothing Then
            For Each name In tr.UsedVariables
                Dim v = GetVariable(name)
                cmd.Parameters.Add(New SqliteParameter(name, Values.ToSqlite(v.Value)))
            Next
        End If
        Return cmd
    End Function

    Private Function NonQuery(sql As String, tr As Translator) As Long
        Log(sql)
        Using cmd = NewCommand(sql, tr)
            Dim n = cmd.ExecuteNonQuery()
            LastRowCount = Math.Max(0, n)
            Return LastRowCount
        End Using
    End Function

    Private Function Scalar(sql As String, tr As Translator) As Object
        Log(sql)
        Using cmd = NewCommand(sql, tr)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return Nothing
                Return ReadCell(r, 0)
            End Using
        End Using
    End Function

    Public Shared Verbose As Boolean = Environment.GetEnvironmentVariable("SQLSTANDIN_LOG") = "1"

    Private Sub Log(sql As String)
        If Verbose Then Console.Error.WriteLine("[" & Spid & " " & CurrentDb & "] " & sql)
    End Sub

    ''' <summary>One cell as SQLite holds it (declared types guide Mono's reader; odd contents fall back to text).</summary>
    Private Shared Function ReadCell(r As SqliteDataReader, i As Integer) As Object
        If r.IsDBNull(i) Then Return Nothing
        Try
            Return r.GetValue(i)
        Catch
            Try
                Return r.GetString(i)
            Catch
                Return Nothing
            End Try
        End Try
    End Function

    ' ================= SELECT =================

    Private Sub RunSelect(s As SelectStatement, tokens As IList(Of TSqlParserToken))
        If s.Into IsNot Nothing Then
            RunSelectInto(s, tokens)
            Return
        End If
        Dim qs = TryCast(s.QueryExpression, QuerySpecification)
        If qs IsNot Nothing AndAlso qs.SelectElements.Count > 0 AndAlso qs.SelectElements.All(Function(e) TypeOf e Is SelectSetVariable) Then
            RunSelectAssign(s, qs, tokens)
            Return
        End If
        Dim tr = NewTranslator(s, tokens)
        Dim cols = tr.QueryColumns(s.QueryExpression)
        Dim sql = tr.EmitStatement(s)
        Dim count = Query(sql, tr, cols)
        StatementDone(count, True, False, &HC1)
    End Sub

    ''' <summary>Runs a query and writes COLMETADATA and its rows; returns the row count.</summary>
    Private Function Query(sql As String, tr As Translator, cols As List(Of ColInfo)) As Long
        Log(sql)
        Dim rows As New List(Of Object())
        Dim names As New List(Of String)
        Dim types As New List(Of ColType)
        Using cmd = NewCommand(sql, tr)
            Using r = cmd.ExecuteReader()
                Dim n = r.FieldCount
                Dim useInferred = cols IsNot Nothing AndAlso cols.Count = n
                For i = 0 To n - 1
                    names.Add(If(useInferred, cols(i).Name, r.GetName(i)))
                    Dim t As ColType = If(useInferred, cols(i).Type, Nothing)
                    If t Is Nothing Then t = ColType.FromDeclared(r.GetDataTypeName(i))
                    types.Add(t)
                Next
                While r.Read()
                    Dim row(n - 1) As Object
                    For i = 0 To n - 1
                        row(i) = ReadCell(r, i)
                    Next
                    rows.Add(row)
                End While
            End Using
        End Using
        WriteResult(names, types, rows)
        LastRowCount = rows.Count
        Return rows.Count
    End Function

    ''' <summary>Writes a result set; columns without a known type take one from their values.</summary>
    Public Sub WriteResult(names As List(Of String), types As List(Of ColType), rows As List(Of Object()))
        Dim n = names.Count
        Dim scales(n - 1) As Integer
        Dim wide(n - 1) As Boolean
        For i = 0 To n - 1
            Dim k = i
            Dim t = types(i)
            If t Is Nothing Then t = TypeFromValues(rows, i)
            If t.Kind = TypeKind.Int AndAlso rows.Any(Function(r) r(k) IsNot Nothing AndAlso IsBig(r(k))) Then
                t = New ColType(TypeKind.BigInt)
            End If
            types(i) = t
        Next
        ' Values are converted to the column's type before the metadata goes out, so a failed conversion is a clean error.
        For Each row In rows
            For i = 0 To n - 1
                row(i) = Values.Coerce(row(i), types(i))
            Next
        Next
        For i = 0 To n - 1
            Dim t = types(i)
            If t.Kind = TypeKind.Decimal Then
                If t.Scale >= 0 Then
                    scales(i) = Math.Min(t.Scale, 38)
                Else
                    Dim s = 0
                    For Each row In rows
                        If row(i) IsNot Nothing Then s = Math.Max(s, (Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF)
                    Next
                    scales(i) = Math.Min(s, 10)
                End If
            End If
            If t.Kind = TypeKind.NVarChar Then
                Dim k = i
                wide(i) = rows.Any(Function(r) r(k) IsNot Nothing AndAlso CStr(r(k)).Length > 4000)
            End If
        Next
        w.FlushPending()
        w.U8(&H81)
        w.U16(n)
        For i = 0 To n - 1
            w.I32(0)
            ' Every column is sent with only the nullable flag set, whereas SQL Server reports
            ' each column's real nullability, identity and updatable bits.
            w.U16(1)
            w.TypeInfo(types(i), scales(i), wide(i))
            w.BVarChar(names(i))
        Next
        For Each row In rows
            w.U8(&HD1)
            For i = 0 To n - 1
                w.Value(types(i), scales(i), wide(i), row(i))
            Next
        Next
    End Sub

    Private Shared Function IsBig(v As Object) As Boolean
        If TypeOf v Is Long Then Return CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue
        Return False
    End Function

    Private Shared Function TypeFromValues(rows As List(Of Object()), i As Integer) As ColType
        Dim result As ColType = Nothing
        For Each row In rows
            Dim v = row(i)
            If v Is Nothing Then Continue For
            Dim t As ColType
            Select Case True
                Case TypeOf v Is Long, TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte : t = New ColType(TypeKind.Int)
                Case TypeOf v Is Double, TypeOf v Is Single : t = New ColType(TypeKind.Float)
                Case TypeOf v Is Decimal : t = New ColType(TypeKind.Decimal)
                Case TypeOf v Is Boolean : t = New ColType(TypeKind.Bit)
                Case TypeOf v Is DateTime : t = New ColType(TypeKind.DateTime)
                Case Else : Return New ColType(TypeKind.NVarChar)
            End Select
            result = ColType.Higher(result, t)
        Next
        Return If(result, New ColType(TypeKind.NVarChar))
    End Function

    ''' <summary>SELECT ... INTO t: a new table with the query's declared column types (text without regard to case), then the rows.</summary>
    Private Sub RunSelectInto(s As SelectStatement, tokens As IList(Of TSqlParserToken))
        Dim tr = NewTranslator(s, tokens)
        Dim intoIdx = s.Into.FirstTokenIndex - 1
        While intoIdx >= 0 AndAlso tokens(intoIdx).TokenType <> TSqlTokenType.Into
            intoIdx -= 1
        End While
        tr.SkipTokens(intoIdx, s.Into.LastTokenIndex)
        Dim cols = tr.QueryColumns(s.QueryExpression)
        Dim target = tr.EmitName(s.Into)
        Dim sql = tr.EmitStatement(s)
        Dim defs As New List(Of String)
        Using cmd = NewCommand("SELECT * FROM (" & sql & ") LIMIT 0", tr)
            Using r = cmd.ExecuteReader()
                For i = 0 To r.FieldCount - 1
                    Dim decl = r.GetDataTypeName(i)
                    If String.IsNullOrEmpty(decl) AndAlso cols IsNot Nothing AndAlso cols.Count = r.FieldCount AndAlso cols(i).Type IsNot Nothing Then
                        decl = DeclFor(cols(i).Type)
                    End If
                    Dim t = ColType.FromDeclared(decl)
                    ' Only the declared type is copied. SQL Server's SELECT INTO also carries over
                    ' each source column's nullability and IDENTITY property.
                    Dim def = Translator.Quote(r.GetName(i)) & " " & If(String.IsNullOrEmpty(decl), "", decl)
                    If t Is Nothing OrElse t.Kind = TypeKind.NVarChar Then def &= " COLLATE NOCASE"
                    defs.Add(def)
                Next
            End Using
        End Using
        NonQuery("CREATE TABLE " & target & " (" & String.Join(", ", defs) & ")", Nothing)
        Dim n = NonQuery("INSERT INTO " & target & " " & sql, tr)
        StatementDone(n, True, False, &HC3)
    End Sub

    Private Shared Function DeclFor(t As ColType) As String
        Select Case t.Kind
            Case TypeKind.Int : Return "int"
            Case TypeKind.BigInt : Return "bigint"
            Case TypeKind.Float : Return "float"
            Case TypeKind.Decimal : Return If(t.Scale >= 0, "decimal(" & t.Precision & "," & t.Scale & ")", "decimal")
            Case TypeKind.Bit : Return "bit"
            Case TypeKind.DateTime : Return "datetime"
            Case Else : Return If(t.Length > 0, "nvarchar(" & t.Length & ")", "nvarchar")
        End Select
    End Function

    ''' <summary>SELECT @a = x, @b = y FROM ...: the variables take the last row's values.</summary>
    Private Sub RunSelectAssign(s As SelectStatement, qs As QuerySpecification, tokens As IList(Of TSqlParserToken))
        Dim tr = NewTranslator(s, tokens)
        Dim sets = qs.SelectElements.Cast(Of SelectSetVariable)().ToList()
        Dim first = sets(0).FirstTokenIndex
        Dim last = sets(sets.Count - 1).LastTokenIndex
        Dim exprs = String.Join(", ", sets.Select(Function(x) tr.Emit(x.Expression)))
        Dim sql = tr.EmitRange(s.FirstTokenIndex, first - 1, s) & " " & exprs & " " & tr.EmitRange(last + 1, s.LastTokenIndex, s)
        sql = sql.Trim().TrimEnd(";"c)
        Log(sql)
        Dim count = 0
        Using cmd = NewCommand(sql, tr)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    count += 1
                    For i = 0 To sets.Count - 1
                        Dim v = GetVariable(sets(i).Variable.Name)
                        Dim value = ReadCell(r, i)
                        v.Value = Combine(v, If(v.Type IsNot Nothing, Values.Coerce(value, v.Type), value), sets(i).AssignmentKind)
                    Next
                End While
            End Using
        End Using
        LastRowCount = count
        StatementDone(count, True, False, &HC1)
    End Sub

    ' ================= triggers =================

    ''' <summary>ENABLE/DISABLE TRIGGER: a disabled trigger is dropped and its SQL kept, to be created again when enabled.</summary>
    Private Sub RunTriggerSwitch(s As EnableDisableTriggerStatement, tokens As IList(Of TSqlParserToken))
        Dim table = s.TriggerObject?.Name
        Dim schema = SchemaFor(If(table IsNot Nothing AndAlso table.DatabaseIdentifier IsNot Nothing, table.DatabaseIdentifier.Value, Nothing))
        EnsureDisabledTriggersTable(schema)
        Dim tableName = If(table IsNot Nothing, table.BaseIdentifier.Value, Nothing)
        Dim names As New List(Of String)
        If s.All Then
            Dim src = If(s.TriggerEnforcement = TriggerEnforcement.Disable, "sqlite_master WHERE type = 'trigger' AND", """__disabled_triggers"" WHERE")
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT name FROM " & schema & "." & src & " tbl_name = @t COLLATE NOCASE"
                cmd.Parameters.Add(New SqliteParameter("@t", tableName))
                Using r = cmd.ExecuteReader()
                    While r.Read() : names.Add(r.GetString(0)) : End While
                End Using
            End Using
        Else
            names.AddRange(s.TriggerNames.Select(Function(n) n.BaseIdentifier.Value))
        End If
        For Each name In names
            If s.TriggerEnforcement = TriggerEnforcement.Disable Then
                Dim sql As String = Nothing, tbl As String = Nothing
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = "SELECT sql, tbl_name FROM " & schema & ".sqlite_master WHERE type = 'trigger' AND name = @n COLLATE NOCASE"
                    cmd.Parameters.Add(New SqliteParameter("@n", name))
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then sql = r.GetString(0) : tbl = r.GetString(1)
                    End Using
                End Using
                If sql Is Nothing Then
                    If Scalar("SELECT count(*) FROM " & schema & ".""__disabled_triggers"" WHERE name = '" & name.Replace("'", "''") & "'", Nothing) > 0 Then Continue For
                    Throw New SqlError(3701, "Cannot find the object """ & name & """ because it does not exist or you do not have permissions.")
                End If
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = "INSERT OR REPLACE INTO " & schema & ".""__disabled_triggers"" (name, tbl_name, sql) VALUES (@n, @t, @s); DROP TRIGGER " & schema & "." & Translator.Quote(name)
                    cmd.Parameters.Add(New SqliteParameter("@n", name))
                    cmd.Parameters.Add(New SqliteParameter("@t", tbl))
                    cmd.Parameters.Add(New SqliteParameter("@s", sql))
                    cmd.ExecuteNonQuery()
                End Using
            Else
                Dim sql As String = Nothing
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = "SELECT sql FROM " & schema & ".""__disabled_triggers"" WHERE name = @n COLLATE NOCASE"
                    cmd.Parameters.Add(New SqliteParameter("@n", name))
                    Dim o = cmd.ExecuteScalar()
                    If o IsNot Nothing AndAlso Not TypeOf o Is DBNull Then sql = CStr(o)
                End Using
                ' A name with no kept definition is skipped silently, whether it is an already
                ' enabled trigger or no trigger at all, whereas SQL Server reports an error for an
                ' unknown trigger.
                If sql Is Nothing Then Continue For
                If schema <> "main" Then sql = Regex.Replace(sql, "^\s*CREATE\s+TRIGGER\s+", "CREATE TRIGGER " & schema & ".", RegexOptions.IgnoreCase)
                RunPlain(sql)
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = "DELETE FROM " & schema & ".""__disabled_triggers"" WHERE name = @n COLLATE NOCASE"
                    cmd.Parameters.Add(New SqliteParameter("@n", name))
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub

    ' ================= procedures =================

    Private Sub RunExecute(s As ExecuteStatement, tokens As IList(Of TSqlParserToken))
        Dim pr = TryCast(s.ExecuteSpecification.ExecutableEntity, ExecutableProcedureReference)
        If pr Is Nothing OrElse pr.ProcedureReference?.ProcedureReference Is Nothing Then
            ' EXEC ('sql'): the string is a batch of its own.
            Dim ss = TryCast(s.ExecuteSpecification.ExecutableEntity, ExecutableStringList)
            If ss Is Nothing Then Throw New SqlError(50000, "This EXECUTE form is not supported by the stand-in.")
            Dim text = String.Concat(ss.Strings.Select(Function(x) Values.ToText(Evaluate(x, tokens, Nothing))))
            Dim saved = inProc
            Dim ok = RunBatch(text, w, saved)
            inProc = saved
            If Not ok Then Throw New AlreadyReported()
            Return
        End If
        Dim name = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value
        Dim args As New List(Of Object)
        For Each p In pr.Parameters
            args.Add(Evaluate(p.ParameterValue, tokens, Nothing))
        Next
        RunProcedure(name, args)
        w.ReturnStatus(0)
        w.DoneLater(&HFE, DoneMore, 0)
    End Sub

    ''' <summary>The system procedures the program calls by name.</summary>
    Public Sub RunProcedure(name As String, args As List(Of Object))
        Select Case name.ToLowerInvariant()
            Case "sp_databases"
                Dim names As New List(Of String) From {"DATABASE_NAME", "DATABASE_SIZE", "REMARKS"}
                Dim types As New List(Of ColType) From {New ColType(TypeKind.NVarChar), New ColType(TypeKind.Int), New ColType(TypeKind.NVarChar)}
                Dim rows As New List(Of Object())
                For Each kv In Catalog.List()
                    ' An in-memory database always reports the fixed size shown, rather than a
                    ' measured one.
                    Dim size = If(kv.Value = "", 6208L, Math.Max(1L, New FileInfo(kv.Value).Length \ 1024))
                    rows.Add(New Object() {kv.Key, size, Nothing})
                Next
                WriteResult(names, types, rows)
                w.DoneLater(&HFF, DoneMore Or DoneCount, rows.Count, &HC1)
            Case "sp_attach_db"
                If args.Count < 2 Then Throw New SqlError(201, "Procedure or function 'sp_attach_db' expects parameter '@filename1', which was not supplied.")
                ' Only the first file argument is used, whereas SQL Server's sp_attach_db takes
                ' several file parameters.
                Catalog.Attach(Values.ToText(args(0)), Values.ToText(args(1)))
            Case "sp_configure"
                If args.Count >= 2 Then
                    ' The message always claims an old value of 0, and nothing is stored, whereas
                    ' SQL Server reports the option's actual previous value.
                    WriteInfo(15457, "Configuration option '" & Values.ToText(args(0)) & "' changed from 0 to " & Values.ToText(args(1)) & ". Run the RECONFIGURE statement to install.")
                End If
            Case "sp_changedbowner", "sp_dboption", "sp_addlogin", "sp_grantdbaccess", "sp_addrolemember", "sp_defaultdb"
                ' Ownership and logins: accepted, nothing to do.
            Case Else
                Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
        End Select
    End Sub

    ' ================= errors =================

    ''' <summary>SQLite's error as SQL Server words it where the program reads the text.</summary>
    Private Function MapError(ex As Exception, stmt As TSqlStatement, tokens As IList(Of TSqlParserToken)) As SqlError
        While TypeOf ex Is System.Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing
            ex = ex.InnerException
        End While
        If TypeOf ex Is SqlError Then Return CType(ex, SqlError)
        If Not TypeOf ex Is SqliteException Then
            If TypeOf ex.InnerException Is SqlError Then Return CType(ex.InnerException, SqlError)
            Return New SqlError(50000, ex.Message)
        End If
        Dim lines = ex.Message.Replace(vbCr, "").Split(ControlChars.Lf)
        Dim msg = lines.Last().Trim()
        Dim verb = If(TypeOf stmt Is UpdateStatement, "UPDATE", If(TypeOf stmt Is DeleteStatement, "DELETE", "INSERT"))
        Dim m = Regex.Match(msg, "^UNIQUE constraint failed: (.+)$")
        If m.Success Then Return UniqueError(m.Groups(1).Value, stmt, tokens)
        m = Regex.Match(msg, "^NOT NULL constraint failed: ([^.]+)\.(.+)$")
        If m.Success Then
            ' Every table is named under dbo, whatever schema SQL Server would report.
            Return New SqlError(515, "Cannot insert the value NULL into column '" & m.Groups(2).Value & "', table '" & CurrentDb & ".dbo." & m.Groups(1).Value & "'; column does not allow nulls. " & verb & " fails.")
        End If
        If msg.StartsWith("FOREIGN KEY constraint failed") Then Return ForeignKeyError(stmt, verb)
        m = Regex.Match(msg, "^CHECK constraint failed: (.+)$")
        If m.Success Then
            Return New SqlError(547, "The " & verb & " statement conflicted with the CHECK constraint """ & m.Groups(1).Value & """. The conflict occurred in database """ & CurrentDb & """.")
        End If
        m = Regex.Match(msg, "no such table: (?:[^.]+\.)?(.+)$")
        If m.Success Then Return New SqlError(208, "Invalid object name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "no such column: (?:.+\.)?(.+)$")
        If m.Success Then Return New SqlError(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "table (?:""?[^ ]+""?\.)?""?([^"" ]+)""? already exists")
        If m.Success Then Return New SqlError(2714, "There is already an object named '" & m.Groups(1).Value & "' in the database.")
        m = Regex.Match(msg, "near ""([^""]*)"": syntax error")
        If m.Success Then Return New SqlError(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.", 15)
        If msg.Contains("database is locked") OrElse msg.Contains("database table is locked") Then
            ' SQLite locks the whole database file, so two sessions writing different rows or
            ' tables can block each other here, where SQL Server's row and page locks would let
            ' both proceed.
            Return New SqlError(1222, "Lock request time out period exceeded.")
        End If
        Return New SqlError(50000, msg)
    End Function

    Private Class KeyConstraint
        Public Name As String
        Public Primary As Boolean
        Public Index As Boolean
        Public Columns As New List(Of String)
    End Class

    ''' <summary>The CREATE TABLE text of a table (in any attached database).</summary>
    Private Function TableSql(table As String, ByRef schema As String) As String
        Dim schemas As New List(Of String) From {"main"}
        schemas.AddRange(attachedSchemas.Values)
        For Each s In schemas
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT sql FROM " & s & ".sqlite_master WHERE type = 'table' AND name = @t COLLATE NOCASE"
                cmd.Parameters.Add(New SqliteParameter("@t", table))
                Dim o = cmd.ExecuteScalar()
                If o IsNot Nothing AndAlso Not TypeOf o Is DBNull Then schema = s : Return CStr(o)
            End Using
        Next
        Return Nothing
    End Function

    Private Shared Function CleanName(s As String) As String
        Return s.Trim().Trim("["c, "]"c, """"c, "`"c)
    End Function

    ''' <summary>The PRIMARY KEY and UNIQUE constraints of a table's CREATE TABLE text, and its unique indexes.</summary>
    Private Function KeyConstraints(table As String) As List(Of KeyConstraint)
        Dim result As New List(Of KeyConstraint)
        Dim schema As String = "main"
        Dim sql = TableSql(table, schema)
        If sql Is Nothing Then Return result
        Dim open = sql.IndexOf("("c)
        Dim body = sql.Substring(open + 1, sql.LastIndexOf(")"c) - open - 1)
        ' Top-level comma split of the table body.
        Dim parts As New List(Of String)
        Dim depth = 0, start = 0
        For i = 0 To body.Length - 1
            If body(i) = "("c Then depth += 1
            If body(i) = ")"c Then depth -= 1
            If body(i) = ","c AndAlso depth = 0 Then parts.Add(body.Substring(start, i - start)) : start = i + 1
        Next
        parts.Add(body.Substring(start))
        Dim keyRe As New Regex("(?:CONSTRAINT\s+(""[^""]+""|\[[^\]]+\]|`[^`]+`|\S+)\s+)?(PRIMARY\s+KEY|UNIQUE)", RegexOptions.IgnoreCase)
        For Each raw In parts
            Dim p = raw.Trim()
            Dim km = keyRe.Match(p)
            If Not km.Success Then Continue For
            Dim kc As New KeyConstraint With {.Primary = km.Groups(2).Value.ToUpperInvariant().StartsWith("PRIMARY")}
            If km.Groups(1).Success Then kc.Name = CleanName(km.Groups(1).Value)
            Dim isTableConstraint = Regex.IsMatch(p, "^(CONSTRAINT|PRIMARY|UNIQUE)\b", RegexOptions.IgnoreCase)
            If isTableConstraint Then
                Dim cm = Regex.Match(p.Substring(km.Index), "\(([^)]*)\)")
                If Not cm.Success Then Continue For
                For Each c In cm.Groups(1).Value.Split(","c)
                    kc.Columns.Add(CleanName(Regex.Replace(c.Trim(), "\s+(ASC|DESC)$", "", RegexOptions.IgnoreCase)))
                Next
            Else
                Dim nm = Regex.Match(p, "^(""[^""]+""|\[[^\]]+\]|`[^`]+`|\S+)")
                kc.Columns.Add(CleanName(nm.Value))
            End If
            result.Add(kc)
        Next
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "PRAGMA " & schema & ".index_list(" & Translator.Quote(table) & ")"
            Dim indexes As New List(Of String)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    If Convert.ToInt64(r.GetValue(2)) = 1 AndAlso Convert.ToString(r.GetValue(3)) = "c" Then indexes.Add(Convert.ToString(r.GetValue(1)))
                End While
            End Using
            For Each ix In indexes
                Dim kc As New KeyConstraint With {.Name = ix, .Index = True, .Primary = ix.StartsWith("PK_", StringComparison.OrdinalIgnoreCase)}
                cmd.CommandText = "PRAGMA " & schema & ".index_info(" & Translator.Quote(ix) & ")"
                Using r = cmd.ExecuteReader()
                    While r.Read() : kc.Columns.Add(Convert.ToString(r.GetValue(2))) : End While
                End Using
                result.Add(kc)
            Next
        End Using
        Return result
    End Function

    Private Function UniqueError(detail As String, stmt As TSqlStatement, tokens As IList(Of TSqlParserToken)) As SqlError
        Dim pairs = detail.Split(","c).Select(Function(x) x.Trim()).ToList()
        Dim table = pairs(0).Substring(0, Math.Max(0, pairs(0).LastIndexOf("."c)))
        Dim columns = pairs.Select(Function(x) x.Substring(x.LastIndexOf("."c) + 1)).ToList()
        Dim found As KeyConstraint = Nothing
        For Each kc In KeyConstraints(table)
            Dim candidate = kc
            If candidate.Columns.Count = columns.Count AndAlso candidate.Columns.All(Function(c) columns.Any(Function(x) String.Equals(x, c, StringComparison.OrdinalIgnoreCase))) Then
                found = candidate : Exit For
            End If
        Next
        If found Is Nothing Then found = New KeyConstraint With {.Primary = False}
        ' A name made up here is the prefix plus the table name, whereas SQL Server's generated
        ' constraint names also carry a hexadecimal suffix.
        If found.Name Is Nothing Then found.Name = If(found.Primary, "PK__", "UQ__") & table
        Dim keyValue = DuplicateValue(stmt, tokens, columns)
        Dim tail = If(keyValue IsNot Nothing, " The duplicate key value is (" & keyValue & ").", "")
        If found.Primary OrElse found.Name.StartsWith("PK_", StringComparison.OrdinalIgnoreCase) Then
            Return New SqlError(2627, "Violation of PRIMARY KEY constraint '" & found.Name & "'. Cannot insert duplicate key in object 'dbo." & table & "'." & tail, 14)
        End If
        If found.Index Then
            Return New SqlError(2601, "Cannot insert duplicate key row in object 'dbo." & table & "' with unique index '" & found.Name & "'." & tail, 14)
        End If
        Return New SqlError(2627, "Violation of UNIQUE KEY constraint '" & found.Name & "'. Cannot insert duplicate key in object 'dbo." & table & "'." & tail, 14)
    End Function

    ''' <summary>For a one-row INSERT ... VALUES, the values given for the key's columns, as SQL Server lists them.</summary>
    Private Function DuplicateValue(stmt As TSqlStatement, tokens As IList(Of TSqlParserToken), columns As List(Of String)) As String
        Try
            Dim ins = TryCast(stmt, InsertStatement)
            If ins Is Nothing Then Return Nothing
            Dim vals = TryCast(ins.InsertSpecification.InsertSource, ValuesInsertSource)
            If vals Is Nothing OrElse vals.RowValues.Count <> 1 OrElse ins.InsertSpecification.Columns.Count = 0 Then Return Nothing
            Dim names = ins.InsertSpecification.Columns.Select(Function(c) c.MultiPartIdentifier.Identifiers.Last().Value).ToList()
            Dim parts As New List(Of String)
            For Each c In columns
                Dim col = c
                Dim idx = names.FindIndex(Function(n) String.Equals(n, col, StringComparison.OrdinalIgnoreCase))
                If idx < 0 Then Return Nothing
                Dim v = Evaluate(vals.RowValues(0).ColumnValues(idx), tokens, Nothing)
                parts.Add(If(v Is Nothing, "<NULL>", Values.ToText(v)))
            Next
            Return String.Join(", ", parts)
        Catch
            Return Nothing
        End Try
    End Function

    Private Function ForeignKeyError(stmt As TSqlStatement, verb As String) As SqlError
        Dim table As String = Nothing
        Dim target As TableReference = Nothing
        If TypeOf stmt Is InsertStatement Then target = CType(stmt, InsertStatement).InsertSpecification.Target
        If TypeOf stmt Is UpdateStatement Then target = CType(stmt, UpdateStatement).UpdateSpecification.Target
        If TypeOf stmt Is DeleteStatement Then target = CType(stmt, DeleteStatement).DeleteSpecification.Target
        Dim nt = TryCast(target, NamedTableReference)
        If nt IsNot Nothing Then table = nt.SchemaObject.BaseIdentifier.Value
        Dim fkName = "FK_" & If(table, "table")
        Dim parent = table, parentCol As String = Nothing
        If table IsNot Nothing Then
            Dim schema As String = "main"
            Dim sql = TableSql(table, schema)
            If sql IsNot Nothing Then
                ' The first FOREIGN KEY of the table: SQLite does not say which one failed.
                Dim m = Regex.Match(sql, "CONSTRAINT\s+(""[^""]+""|\[[^\]]+\]|\S+)\s+FOREIGN\s+KEY\s*\([^)]*\)\s*REFERENCES\s+(""[^""]+""|\[[^\]]+\]|[^\s(]+)\s*(?:\(([^)]*)\))?", RegexOptions.IgnoreCase)
                If m.Success Then
                    fkName = CleanName(m.Groups(1).Value)
                    parent = CleanName(m.Groups(2).Value)
                    If m.Groups(3).Success Then parentCol = CleanName(m.Groups(3).Value.Split(","c)(0))
                End If
            End If
        End If
        If verb = "DELETE" Then
            ' The child table whose FOREIGN KEY references the deleted rows' table.
            Dim child = table, childCol As String = Nothing
            fkName = "FK_" & If(table, "table")
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT name, sql FROM sqlite_master WHERE type = 'table' AND sql LIKE '%REFERENCES%'"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim m = Regex.Match(r.GetString(1), "CONSTRAINT\s+(""[^""]+""|\[[^\]]+\]|\S+)\s+FOREIGN\s+KEY\s*\(([^)]*)\)\s*REFERENCES\s+[""\[]?" & Regex.Escape(If(table, "")) & "[""\]]?[\s(]", RegexOptions.IgnoreCase)
                        If m.Success Then
                            fkName = CleanName(m.Groups(1).Value)
                            child = r.GetString(0)
                            childCol = CleanName(m.Groups(2).Value.Split(","c)(0))
                            Exit While
                        End If
                    End While
                End Using
            End Using
            Return New SqlError(547, "The DELETE statement conflicted with the REFERENCE constraint """ & fkName & """. The conflict occurred in database """ & CurrentDb & """, table ""dbo." & If(child, "") & """" & If(childCol IsNot Nothing, ", column '" & childCol & "'", "") & ".")
        End If
        Return New SqlError(547, "The " & verb & " statement conflicted with the FOREIGN KEY constraint """ & fkName & """. The conflict occurred in database """ & CurrentDb & """, table ""dbo." & If(parent, "") & """" & If(parentCol IsNot Nothing, ", column '" & parentCol & "'", "") & ".")
    End Function
End Class

' A stand-in for SQL Server, for this project's tests and tries.
' Turns one T-SQL statement (parsed by ScriptDom) into SQLite text. The statement's own tokens are
' copied; only the constructs SQLite lacks are rewritten (functions, CONVERT/CAST, '+' on text, TOP,
' database-qualified names, catalog views, and the typing of values written into date and text columns).
Imports System.Globalization
Imports System.Text
Imports Microsoft.SqlServer.TransactSql.ScriptDom

''' <summary>A result column as the statement names and types it (Type Nothing: decided at run time).</summary>
Public Class ColInfo
    Public Name As String
    Public Type As ColType
    Public Sub New(name As String, type As ColType)
        Me.Name = name
        Me.Type = type
    End Sub
End Class

''' <summary>A table or derived table that names columns in a query.</summary>
Public Class Source
    Public [Alias] As String
    Public Table As String
    Public Db As String
    Public Derived As List(Of ColInfo)
    Public Session As Session
    Private cols As List(Of ColInfo)

    Public Function Matches(q As String) As Boolean
        If [Alias] IsNot Nothing Then Return String.Equals([Alias], q, StringComparison.OrdinalIgnoreCase)
        Return String.Equals(Table, q, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The columns in order, or Nothing when they cannot be known (no such table, catalog views).</summary>
    Public Function Columns() As List(Of ColInfo)
        If Derived IsNot Nothing Then Return Derived
        If cols Is Nothing AndAlso Table IsNot Nothing Then
            Dim t = Session.TableColumns(Db, Table)
            If t IsNot Nothing Then cols = t.Select(Function(c) New ColInfo(c.Name, ColType.FromDeclared(c.Decl))).ToList()
        End If
        Return cols
    End Function
End Class

Public Class Scope
    Public ReadOnly Sources As New List(Of Source)
    Public Parent As Scope
    Public Owner As TSqlFragment
End Class

Public Class Translator
    Private ReadOnly session As Session
    Private ReadOnly tokens As IList(Of TSqlParserToken)
    Private ReadOnly specials As New Dictionary(Of Integer, List(Of TSqlFragment))
    Private ReadOnly kinds As New Dictionary(Of TSqlFragment, String)(ReferenceEqualityComparer.Instance)
    Private ReadOnly wraps As New Dictionary(Of TSqlFragment, ColType)(ReferenceEqualityComparer.Instance)
    Private ReadOnly skips As New Dictionary(Of Integer, Integer)
    Private ReadOnly replaceText As New Dictionary(Of TSqlFragment, String)(ReferenceEqualityComparer.Instance)
    Private ReadOnly active As New HashSet(Of TSqlFragment)(ReferenceEqualityComparer.Instance)
    Private ReadOnly owners As New List(Of TSqlFragment)
    Private ReadOnly scopes As New Dictionary(Of TSqlFragment, Scope)(ReferenceEqualityComparer.Instance)

    ''' <summary>Variables (@names, lower case) the emitted text refers to.</summary>
    Public ReadOnly UsedVariables As New HashSet(Of String)

    Public Sub New(session As Session, tokens As IList(Of TSqlParserToken))
        Me.session = session
        Me.tokens = tokens
    End Sub

    ' ================= preparation =================

    Private Class Collector
        Inherits TSqlFragmentVisitor
        Public Found As New List(Of TSqlFragment)
        Public Overrides Sub Visit(node As TSqlFragment)
            Found.Add(node)
        End Sub
    End Class

    ''' <summary>Finds the nodes to rewrite and the query scopes in a statement (or expression).</summary>
    Public Sub Prepare(root As TSqlFragment)
        Dim c As New Collector()
        root.Accept(c)
        For Each node In c.Found
            If TypeOf node Is QuerySpecification OrElse TypeOf node Is UpdateSpecification OrElse
               TypeOf node Is DeleteSpecification OrElse TypeOf node Is InsertSpecification Then
                owners.Add(node)
            End If
        Next
        For Each node In c.Found
            Dim kind = ClassifyNode(node)
            If kind IsNot Nothing Then Register(node, kind)
        Next
        For Each node In c.Found
            If TypeOf node Is InsertSpecification Then PrepareInsert(CType(node, InsertSpecification))
            If TypeOf node Is UpdateSpecification Then PrepareUpdate(CType(node, UpdateSpecification))
        Next
    End Sub

    Private Sub Register(node As TSqlFragment, kind As String)
        If node.FirstTokenIndex < 0 Then Return
        If kinds.ContainsKey(node) Then
            If kind <> "wrap" Then kinds(node) = kind
            Return
        End If
        kinds(node) = kind
        Dim list As List(Of TSqlFragment) = Nothing
        If Not specials.TryGetValue(node.FirstTokenIndex, list) Then
            list = New List(Of TSqlFragment)
            specials(node.FirstTokenIndex) = list
        End If
        list.Add(node)
    End Sub

    Private Function ClassifyNode(node As TSqlFragment) As String
        If TypeOf node Is DataTypeReference Then Return "raw"
        If TypeOf node Is FunctionCall Then
            Dim f = CType(node, FunctionCall)
            If f.CallTarget Is Nothing Then Return "func"
            Return Nothing
        End If
        If TypeOf node Is ConvertCall OrElse TypeOf node Is CastCall OrElse TypeOf node Is TryConvertCall OrElse TypeOf node Is TryCastCall Then Return "convert"
        If TypeOf node Is BinaryExpression AndAlso CType(node, BinaryExpression).BinaryExpressionType = BinaryExpressionType.Add Then Return "plus"
        If TypeOf node Is SchemaObjectName Then Return "name"
        If TypeOf node Is NamedTableReference AndAlso CType(node, NamedTableReference).TableHints.Count > 0 Then Return "hints"
        If TypeOf node Is QuerySpecification AndAlso CType(node, QuerySpecification).TopRowFilter IsNot Nothing Then Return "top"
        If TypeOf node Is GlobalVariableExpression Then Return "global"
        If TypeOf node Is UpdateSpecification AndAlso CType(node, UpdateSpecification).FromClause IsNot Nothing Then Return "updatefrom"
        If TypeOf node Is ParameterlessCall Then Return "parameterless"
        If TypeOf node Is IIfCall Then Return "iif"
        Return Nothing
    End Function

    ''' <summary>Values written into date and length-limited text columns are converted and checked as SQL Server would.</summary>
    Private Sub PrepareInsert(ins As InsertSpecification)
        Dim target = TryCast(ins.Target, NamedTableReference)
        If target Is Nothing Then Return
        Dim src = SourceOf(target)
        Dim cols = src.Columns()
        If cols Is Nothing Then Return
        Dim values = TryCast(ins.InsertSource, ValuesInsertSource)
        If values Is Nothing OrElse values.RowValues.Count = 0 Then Return
        Dim targetCols As New List(Of ColInfo)
        If ins.Columns.Count > 0 Then
            For Each cr In ins.Columns
                Dim n = cr.MultiPartIdentifier.Identifiers.Last().Value
                targetCols.Add(cols.FirstOrDefault(Function(x) String.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase)))
            Next
        Else
            Dim all = session.TableColumns(src.Db, src.Table)
            Dim n = values.RowValues(0).ColumnValues.Count
            If n = all.Count - 1 Then
                ' SQL Server leaves the identity column out of a VALUES list without column names.
                Dim idCol = all.FirstOrDefault(Function(x) x.IsRowId)
                If idCol IsNot Nothing Then
                    Dim names = all.Where(Function(x) x IsNot idCol).Select(Function(x) """" & x.Name & """")
                    replaceText(target) = EmitName(target.SchemaObject) & If(target.Alias IsNot Nothing, " AS " & Quote(target.Alias.Value), "") & " (" & String.Join(", ", names) & ")"
                    Register(target, "replace")
                    targetCols = all.Where(Function(x) x IsNot idCol).Select(Function(x) New ColInfo(x.Name, ColType.FromDeclared(x.Decl))).ToList()
                End If
            End If
            If targetCols.Count = 0 Then targetCols = cols
        End If
        For Each row In values.RowValues
            For i = 0 To Math.Min(row.ColumnValues.Count, targetCols.Count) - 1
                If targetCols(i) IsNot Nothing AndAlso NeedsWrap(targetCols(i).Type) Then
                    wraps(row.ColumnValues(i)) = targetCols(i).Type
                    Register(row.ColumnValues(i), "wrap")
                End If
            Next
        Next
    End Sub

    Private Sub PrepareUpdate(upd As UpdateSpecification)
        Dim scope = ScopeOf(upd)
        Dim targetSrc = TargetSource(upd.Target, scope)
        If targetSrc Is Nothing Then Return
        Dim cols = targetSrc.Columns()
        If cols Is Nothing Then Return
        For Each sc In upd.SetClauses
            Dim a = TryCast(sc, AssignmentSetClause)
            If a Is Nothing OrElse a.Column Is Nothing OrElse a.NewValue Is Nothing Then Continue For
            Dim n = a.Column.MultiPartIdentifier.Identifiers.Last().Value
            Dim col = cols.FirstOrDefault(Function(x) String.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase))
            If col IsNot Nothing AndAlso NeedsWrap(col.Type) AndAlso a.AssignmentKind = AssignmentKind.Equals Then
                wraps(a.NewValue) = col.Type
                Register(a.NewValue, "wrap")
            End If
        Next
    End Sub

    Private Function NeedsWrap(t As ColType) As Boolean
        If t Is Nothing Then Return False
        Return t.Kind = TypeKind.DateTime OrElse (t.Kind = TypeKind.NVarChar AndAlso t.Length > 0)
    End Function

    ''' <summary>The source an UPDATE or DELETE target names: an alias of its FROM, or the table itself.</summary>
    Private Function TargetSource(target As TableReference, scope As Scope) As Source
        Dim nt = TryCast(target, NamedTableReference)
        If nt Is Nothing Then Return Nothing
        If nt.SchemaObject.SchemaIdentifier Is Nothing AndAlso nt.SchemaObject.DatabaseIdentifier Is Nothing Then
            Dim n = nt.SchemaObject.BaseIdentifier.Value
            For Each s In scope.Sources
                If s.Alias IsNot Nothing AndAlso String.Equals(s.Alias, n, StringComparison.OrdinalIgnoreCase) Then Return s
            Next
        End If
        Return SourceOf(nt)
    End Function

    ' ================= scopes and types =================

    Private Function SourceOf(nt As NamedTableReference) As Source
        Dim s As New Source With {.Session = session}
        s.Table = nt.SchemaObject.BaseIdentifier.Value
        s.Db = If(nt.SchemaObject.DatabaseIdentifier IsNot Nothing, nt.SchemaObject.DatabaseIdentifier.Value, Nothing)
        If nt.Alias IsNot Nothing Then s.Alias = nt.Alias.Value
        If IsCatalogView(nt.SchemaObject) Then s.Table = Nothing
        Return s
    End Function

    Private Sub AddSources(tr As TableReference, scope As Scope)
        If TypeOf tr Is NamedTableReference Then
            scope.Sources.Add(SourceOf(CType(tr, NamedTableReference)))
        ElseIf TypeOf tr Is QueryDerivedTable Then
            Dim qd = CType(tr, QueryDerivedTable)
            Dim s As New Source With {.Session = session, .Alias = qd.Alias?.Value}
            s.Derived = If(QueryColumns(qd.QueryExpression), New List(Of ColInfo))
            scope.Sources.Add(s)
        ElseIf TypeOf tr Is JoinTableReference Then
            Dim j = CType(tr, JoinTableReference)
            AddSources(j.FirstTableReference, scope)
            AddSources(j.SecondTableReference, scope)
        ElseIf TypeOf tr Is JoinParenthesisTableReference Then
            AddSources(CType(tr, JoinParenthesisTableReference).Join, scope)
        End If
    End Sub

    ''' <summary>The scope of a query block: its FROM sources, inside the enclosing block's scope.</summary>
    Private Function ScopeOf(owner As TSqlFragment) As Scope
        If owner Is Nothing Then Return New Scope()
        Dim s As Scope = Nothing
        If scopes.TryGetValue(owner, s) Then Return s
        s = New Scope With {.Owner = owner}
        scopes(owner) = s
        s.Parent = ScopeOf(EnclosingOwner(owner.FirstTokenIndex, owner.LastTokenIndex, owner))
        Dim from As FromClause = Nothing
        If TypeOf owner Is QuerySpecification Then
            from = CType(owner, QuerySpecification).FromClause
        ElseIf TypeOf owner Is UpdateSpecification Then
            Dim u = CType(owner, UpdateSpecification)
            from = u.FromClause
            If from Is Nothing Then AddSources(u.Target, s)
        ElseIf TypeOf owner Is DeleteSpecification Then
            Dim d = CType(owner, DeleteSpecification)
            from = d.FromClause
            If from Is Nothing Then AddSources(d.Target, s)
        ElseIf TypeOf owner Is InsertSpecification Then
            AddSources(CType(owner, InsertSpecification).Target, s)
        End If
        If from IsNot Nothing Then
            For Each tr In from.TableReferences
                AddSources(tr, s)
            Next
        End If
        Return s
    End Function

    ''' <summary>The innermost query block around a token range (other than the node itself).</summary>
    Private Function EnclosingOwner(first As Integer, last As Integer, self As TSqlFragment) As TSqlFragment
        Dim best As TSqlFragment = Nothing
        For Each o In owners
            If o Is self Then Continue For
            If o.FirstTokenIndex <= first AndAlso o.LastTokenIndex >= last Then
                If best Is Nothing OrElse (o.LastTokenIndex - o.FirstTokenIndex) < (best.LastTokenIndex - best.FirstTokenIndex) Then best = o
            End If
        Next
        Return best
    End Function

    Private Function ScopeAt(node As TSqlFragment) As Scope
        Return ScopeOf(EnclosingOwner(node.FirstTokenIndex, node.LastTokenIndex, node))
    End Function

    ''' <summary>Names and types of a query's result columns; Nothing when a * cannot be expanded.</summary>
    Public Function QueryColumns(q As QueryExpression) As List(Of ColInfo)
        If TypeOf q Is QueryParenthesisExpression Then Return QueryColumns(CType(q, QueryParenthesisExpression).QueryExpression)
        If TypeOf q Is BinaryQueryExpression Then Return QueryColumns(CType(q, BinaryQueryExpression).FirstQueryExpression)
        Dim qs = TryCast(q, QuerySpecification)
        If qs Is Nothing Then Return Nothing
        Dim scope = ScopeOf(qs)
        Dim result As New List(Of ColInfo)
        For Each el In qs.SelectElements
            If TypeOf el Is SelectScalarExpression Then
                Dim se = CType(el, SelectScalarExpression)
                Dim name As String = ""
                If se.ColumnName IsNot Nothing Then
                    name = se.ColumnName.Value
                ElseIf TypeOf se.Expression Is ColumnReferenceExpression Then
                    Dim ids = CType(se.Expression, ColumnReferenceExpression).MultiPartIdentifier?.Identifiers
                    If ids IsNot Nothing AndAlso ids.Count > 0 Then name = ids.Last().Value
                End If
                result.Add(New ColInfo(name, Infer(se.Expression, scope)))
            ElseIf TypeOf el Is SelectStarExpression Then
                Dim st = CType(el, SelectStarExpression)
                Dim srcs As IEnumerable(Of Source) = scope.Sources
                If st.Qualifier IsNot Nothing AndAlso st.Qualifier.Identifiers.Count > 0 Then
                    Dim q1 = st.Qualifier.Identifiers.Last().Value
                    srcs = scope.Sources.Where(Function(s) s.Matches(q1)).Take(1)
                End If
                If Not srcs.Any() Then Return Nothing
                For Each s In srcs
                    Dim cols = s.Columns()
                    If cols Is Nothing Then Return Nothing
                    result.AddRange(cols.Select(Function(c) New ColInfo(c.Name, c.Type)))
                Next
            Else
                Return Nothing
            End If
        Next
        Return result
    End Function

    Private Shared Function T(kind As TypeKind) As ColType
        Return New ColType(kind)
    End Function

    ''' <summary>The T-SQL type of an expression, or Nothing when it is not known before running.</summary>
    Public Function Infer(e As ScalarExpression, scope As Scope) As ColType
        If e Is Nothing Then Return Nothing
        Select Case True
            Case TypeOf e Is ColumnReferenceExpression
                Return ResolveColumn(CType(e, ColumnReferenceExpression), scope)
            Case TypeOf e Is IntegerLiteral
                Dim v As Long
                ' An integer literal outside the int range is typed BIGINT here. SQL Server types
                ' such a literal as numeric with scale 0, not as bigint.
                If Long.TryParse(CType(e, IntegerLiteral).Value, v) AndAlso (v > Integer.MaxValue OrElse v < Integer.MinValue) Then Return T(TypeKind.BigInt)
                Return T(TypeKind.Int)
            Case TypeOf e Is NumericLiteral, TypeOf e Is MoneyLiteral
                Dim s = CType(e, Literal).Value
                Dim ct = T(TypeKind.Decimal)
                Dim dot = s.IndexOf("."c)
                ct.Scale = If(dot >= 0, s.Length - dot - 1, 0)
                Return ct
            Case TypeOf e Is RealLiteral
                Return T(TypeKind.Float)
            Case TypeOf e Is StringLiteral
                ' Every string literal is typed NVARCHAR here. SQL Server types a plain 'x' as
                ' varchar and only N'x' as nvarchar.
                Return T(TypeKind.NVarChar)
            Case TypeOf e Is NullLiteral
                Return Nothing
            Case TypeOf e Is VariableReference
                Return session.VariableType(CType(e, VariableReference).Name)
            Case TypeOf e Is ParenthesisExpression
                Return Infer(CType(e, ParenthesisExpression).Expression, scope)
            Case TypeOf e Is UnaryExpression
                Return Infer(CType(e, UnaryExpression).Expression, scope)
            Case TypeOf e Is BinaryExpression
                Dim b = CType(e, BinaryExpression)
                Dim l = Infer(b.FirstExpression, scope), r = Infer(b.SecondExpression, scope)
                If b.BinaryExpressionType = BinaryExpressionType.Add AndAlso IsText(l) AndAlso IsText(r) Then Return T(TypeKind.NVarChar)
                If l Is Nothing OrElse r Is Nothing Then
                    Dim known = If(l, r)
                    If known IsNot Nothing AndAlso known.IsNumeric() AndAlso known.Kind <> TypeKind.Bit Then Return known
                    Return Nothing
                End If
                Dim h = ColType.Higher(l, r)
                If h.Kind = TypeKind.Bit Then Return T(TypeKind.Int)
                Return h
            Case TypeOf e Is ConvertCall
                Return FromDataType(CType(e, ConvertCall).DataType)
            Case TypeOf e Is CastCall
                Return FromDataType(CType(e, CastCall).DataType)
            Case TypeOf e Is TryConvertCall
                Return FromDataType(CType(e, TryConvertCall).DataType)
            Case TypeOf e Is TryCastCall
                Return FromDataType(CType(e, TryCastCall).DataType)
            Case TypeOf e Is SearchedCaseExpression
                Dim c = CType(e, SearchedCaseExpression)
                Dim r As ColType = Infer(c.ElseExpression, scope)
                For Each w In c.WhenClauses : r = ColType.Higher(r, Infer(w.ThenExpression, scope)) : Next
                Return r
            Case TypeOf e Is SimpleCaseExpression
                Dim c = CType(e, SimpleCaseExpression)
                Dim r As ColType = Infer(c.ElseExpression, scope)
                For Each w In c.WhenClauses : r = ColType.Higher(r, Infer(w.ThenExpression, scope)) : Next
                Return r
            Case TypeOf e Is CoalesceExpression
                Dim r As ColType = Nothing
                For Each x In CType(e, CoalesceExpression).Expressions : r = ColType.Higher(r, Infer(x, scope)) : Next
                Return r
            Case TypeOf e Is NullIfExpression
                Return Infer(CType(e, NullIfExpression).FirstExpression, scope)
            Case TypeOf e Is IIfCall
                Dim c = CType(e, IIfCall)
                Return ColType.Higher(Infer(c.ThenExpression, scope), Infer(c.ElseExpression, scope))
            Case TypeOf e Is ScalarSubquery
                Dim cols = QueryColumns(CType(e, ScalarSubquery).QueryExpression)
                If cols IsNot Nothing AndAlso cols.Count = 1 Then Return cols(0).Type
                Return Nothing
            Case TypeOf e Is GlobalVariableExpression
                Dim n = CType(e, GlobalVariableExpression).Name.ToUpperInvariant()
                If n = "@@IDENTITY" Then Dim ct = T(TypeKind.Decimal) : ct.Scale = 0 : Return ct
                If n = "@@ROWCOUNT" OrElse n = "@@TRANCOUNT" OrElse n = "@@ERROR" OrElse n = "@@SPID" Then Return T(TypeKind.Int)
                Return T(TypeKind.NVarChar)
            Case TypeOf e Is ParameterlessCall
                Return T(TypeKind.DateTime)
            Case TypeOf e Is FunctionCall
                Return InferFunction(CType(e, FunctionCall), scope)
        End Select
        Return Nothing
    End Function

    Private Shared Function IsText(t As ColType) As Boolean
        Return t IsNot Nothing AndAlso t.Kind = TypeKind.NVarChar
    End Function

    Private Function InferFunction(f As FunctionCall, scope As Scope) As ColType
        Dim name = f.FunctionName.Value.ToUpperInvariant()
        Dim arg0 = If(f.Parameters.Count > 0, Infer(f.Parameters(0), scope), Nothing)
        Select Case name
            Case "ISNULL"
                If arg0 IsNot Nothing Then Return arg0
                Return If(f.Parameters.Count > 1, Infer(f.Parameters(1), scope), Nothing)
            Case "COUNT", "LEN", "DATALENGTH", "CHARINDEX", "YEAR", "MONTH", "DAY", "DATEPART", "DATEDIFF", "PATINDEX", "SIGN", "ISNUMERIC", "ISDATE", "OBJECT_ID", "DB_ID"
                Return T(TypeKind.Int)
            Case "SCOPE_IDENTITY", "IDENT_CURRENT"
                Dim ct = T(TypeKind.Decimal) : ct.Scale = 0 : Return ct
            Case "COUNT_BIG"
                Return T(TypeKind.BigInt)
            Case "SUM", "AVG"
                If arg0 IsNot Nothing AndAlso arg0.Kind = TypeKind.Decimal Then
                    Dim ct = T(TypeKind.Decimal) : ct.Scale = If(name = "AVG", Math.Max(arg0.Scale, 6), arg0.Scale) : Return ct
                End If
                If arg0 IsNot Nothing AndAlso arg0.Kind = TypeKind.Bit Then Return T(TypeKind.Int)
                Return arg0
            Case "MAX", "MIN", "ABS", "ROUND", "FLOOR", "CEILING"
                Return arg0
            Case "GETDATE", "SYSDATETIME", "GETUTCDATE", "DATEADD", "CURRENT_TIMESTAMP"
                Return T(TypeKind.DateTime)
            Case "SUBSTRING", "LTRIM", "RTRIM", "REPLACE", "UPPER", "LOWER", "LEFT", "RIGHT", "STR", "DB_NAME", "OBJECT_NAME", "SPACE", "REPLICATE", "CHAR", "NCHAR", "CONCAT", "TRIM", "QUOTENAME", "REVERSE"
                Return T(TypeKind.NVarChar)
            Case "SQRT", "POWER", "EXP", "LOG", "RAND", "PI"
                Return T(TypeKind.Float)
        End Select
        Return Nothing
    End Function

    Public Shared Function FromDataType(dt As DataTypeReference) As ColType
        Dim sd = TryCast(dt, SqlDataTypeReference)
        If sd Is Nothing Then Return T(TypeKind.NVarChar)
        Dim p = sd.Parameters
        Select Case sd.SqlDataTypeOption
            Case SqlDataTypeOption.Int, SqlDataTypeOption.SmallInt, SqlDataTypeOption.TinyInt : Return T(TypeKind.Int)
            Case SqlDataTypeOption.BigInt : Return T(TypeKind.BigInt)
            Case SqlDataTypeOption.Float, SqlDataTypeOption.Real : Return T(TypeKind.Float)
            Case SqlDataTypeOption.Bit : Return T(TypeKind.Bit)
            Case SqlDataTypeOption.Decimal, SqlDataTypeOption.Numeric
                Dim ct = T(TypeKind.Decimal)
                ct.Precision = If(p.Count > 0, CInt(p(0).Value), 18)
                ct.Scale = If(p.Count > 1, CInt(p(1).Value), 0)
                Return ct
            Case SqlDataTypeOption.Money, SqlDataTypeOption.SmallMoney
                ' SMALLMONEY gets precision 19, the same as MONEY, in this stub. SQL Server's
                ' smallmoney is narrower (precision 10, scale 4), so its smaller range is never
                ' enforced here.
                Dim ct = T(TypeKind.Decimal) : ct.Precision = 19 : ct.Scale = 4 : Return ct
            Case SqlDataTypeOption.DateTime, SqlDataTypeOption.DateTime2, SqlDataTypeOption.DateTimeOffset
                Return T(TypeKind.DateTime)
            Case SqlDataTypeOption.SmallDateTime
                Dim ct = T(TypeKind.DateTime) : ct.SmallDate = True : Return ct
            Case SqlDataTypeOption.Date
                Dim ct = T(TypeKind.DateTime) : ct.DateOnly = True : Return ct
            Case Else
                Dim ct = T(TypeKind.NVarChar)
                If p.Count > 0 AndAlso TypeOf p(0) Is IntegerLiteral Then ct.Length = CInt(p(0).Value)
                Return ct
        End Select
    End Function

    Private Function ResolveColumn(cr As ColumnReferenceExpression, scope As Scope) As ColType
        Dim ids = cr.MultiPartIdentifier?.Identifiers
        If ids Is Nothing OrElse ids.Count = 0 Then Return Nothing
        Dim col = ids.Last().Value
        Dim qual = If(ids.Count >= 2, ids(ids.Count - 2).Value, Nothing)
        Dim s = scope
        While s IsNot Nothing
            For Each src In s.Sources
                If qual IsNot Nothing AndAlso Not src.Matches(qual) Then Continue For
                Dim cols = src.Columns()
                If cols Is Nothing Then
                    If qual IsNot Nothing Then Return Nothing
                    Continue For
                End If
                Dim c = cols.FirstOrDefault(Function(x) String.Equals(x.Name, col, StringComparison.OrdinalIgnoreCase))
                If c IsNot Nothing Then Return c.Type
                If qual IsNot Nothing Then Return Nothing
            Next
            s = s.Parent
        End While
        Return Nothing
    End Function

    ' ================= emission =================

    ''' <summary>A node's SQLite text (its rewrite when it has one).</summary>
    Public Function Emit(f As TSqlFragment) As String
        If kinds.ContainsKey(f) AndAlso Not active.Contains(f) Then
            active.Add(f)
            Try
                Return Rewrite(f)
            Finally
                active.Remove(f)
            End Try
        End If
        Return EmitRange(f.FirstTokenIndex, f.LastTokenIndex, f)
    End Function

    ''' <summary>A statement's text without its closing semicolons.</summary>
    Public Function EmitStatement(f As TSqlFragment) As String
        Dim last = f.LastTokenIndex
        While last > f.FirstTokenIndex AndAlso (tokens(last).TokenType = TSqlTokenType.Semicolon OrElse tokens(last).TokenType = TSqlTokenType.WhiteSpace)
            last -= 1
        End While
        Return EmitRange(f.FirstTokenIndex, last, f).Trim()
    End Function

    Public Sub SkipTokens(first As Integer, last As Integer)
        skips(first) = last
    End Sub

    Public Function EmitRange(first As Integer, last As Integer, self As TSqlFragment) As String
        Dim sb As New StringBuilder()
        Dim i = first
        While i <= last
            Dim skipEnd As Integer
            If skips.TryGetValue(i, skipEnd) AndAlso skipEnd <= last Then
                i = skipEnd + 1
                Continue While
            End If
            Dim node = FindSpecial(i, last, self)
            If node IsNot Nothing Then
                active.Add(node)
                Try
                    Append(sb, Rewrite(node))
                Finally
                    active.Remove(node)
                End Try
                i = node.LastTokenIndex + 1
            Else
                Append(sb, TokenText(tokens(i)))
                i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    Private Function FindSpecial(i As Integer, last As Integer, self As TSqlFragment) As TSqlFragment
        Dim list As List(Of TSqlFragment) = Nothing
        If Not specials.TryGetValue(i, list) Then Return Nothing
        Dim best As TSqlFragment = Nothing
        For Each n In list
            If n Is self OrElse active.Contains(n) OrElse n.LastTokenIndex > last Then Continue For
            If best Is Nothing OrElse n.LastTokenIndex > best.LastTokenIndex Then best = n
        Next
        Return best
    End Function

    Private Shared Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "$"c OrElse c = "#"c
    End Function

    Private Shared Sub Append(sb As StringBuilder, text As String)
        If text.Length = 0 Then Return
        If sb.Length > 0 AndAlso IsWordChar(sb(sb.Length - 1)) AndAlso IsWordChar(text(0)) Then sb.Append(" "c)
        sb.Append(text)
    End Sub

    Private Function TokenText(t As TSqlParserToken) As String
        Select Case t.TokenType
            Case TSqlTokenType.UnicodeStringLiteral
                Return StringLiteralText(t.Text.Substring(1))
            Case TSqlTokenType.AsciiStringLiteral
                Return StringLiteralText(t.Text)
            Case TSqlTokenType.QuotedIdentifier
                If t.Text.StartsWith("[") Then Return Quote(t.Text.Substring(1, t.Text.Length - 2).Replace("]]", "]"))
                Return t.Text
            Case TSqlTokenType.Variable
                UsedVariables.Add(t.Text.ToLowerInvariant())
                Return t.Text.ToLowerInvariant()
            Case Else
                Return t.Text
        End Select
    End Function

    ''' <summary>A quoted string literal; a date in one of the forms the program writes becomes the stored date form.</summary>
    Private Shared Function StringLiteralText(quoted As String) As String
        Dim inner = quoted.Substring(1, quoted.Length - 2).Replace("''", "'")
        If Dates.LooksLikeDate(inner) Then
            Dim d As DateTime
            If Dates.TryParse(inner, d) Then Return Lit(Dates.Format(d))
        End If
        Return quoted
    End Function

    Public Shared Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Public Shared Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Private Function Rewrite(node As TSqlFragment) As String
        Dim text As String
        Select Case kinds(node)
            Case "raw" : text = RawRange(node)
            Case "func" : text = RewriteFunction(CType(node, FunctionCall))
            Case "convert" : text = RewriteConvert(node)
            Case "plus" : text = RewritePlus(CType(node, BinaryExpression))
            Case "name" : text = EmitName(CType(node, SchemaObjectName))
            Case "hints"
                Dim nt = CType(node, NamedTableReference)
                ' Table hints such as NOLOCK are dropped, leaving only the name and alias. SQL
                ' Server applies them to locking and plan choice.
                text = EmitName(nt.SchemaObject) & If(nt.Alias IsNot Nothing, " AS " & Quote(nt.Alias.Value), "")
            Case "top" : text = RewriteTop(CType(node, QuerySpecification))
            Case "global" : text = RewriteGlobal(CType(node, GlobalVariableExpression))
            Case "updatefrom" : text = RewriteUpdateFrom(CType(node, UpdateSpecification))
            Case "parameterless"
                ' Every parameterless call other than CURRENT_TIMESTAMP (such as CURRENT_USER or
                ' SYSTEM_USER) yields the fixed text 'dbo' here. SQL Server returns the name of
                ' the current user or login.
                text = If(CType(node, ParameterlessCall).ParameterlessCallType = ParameterlessCallType.CurrentTimestamp, Lit(Dates.Format(Now)), Lit("dbo"))
            Case "iif"
                Dim c = CType(node, IIfCall)
                text = "(CASE WHEN " & Emit(c.Predicate) & " THEN " & Emit(c.ThenExpression) & " ELSE " & Emit(c.ElseExpression) & " END)"
            Case "replace" : text = replaceText(node)
            Case Else : text = Emit(node)
        End Select
        Dim wt As ColType = Nothing
        If wraps.TryGetValue(node, wt) Then text = WrapValue(node, text, wt)
        Return text
    End Function

    Private Function RawRange(node As TSqlFragment) As String
        Dim sb As New StringBuilder()
        For i = node.FirstTokenIndex To node.LastTokenIndex
            Append(sb, TokenText(tokens(i)))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>A value written into a date or length-limited text column, converted as SQL Server converts it.</summary>
    Private Function WrapValue(node As TSqlFragment, text As String, t As ColType) As String
        If TypeOf node Is NullLiteral Then Return text
        If t.Kind = TypeKind.DateTime Then
            If TypeOf node Is StringLiteral Then
                Dim d As DateTime
                If Not Dates.TryParse(CType(node, StringLiteral).Value, d) Then
                    Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
                End If
                If t.SmallDate AndAlso (d < Dates.BaseDate OrElse d >= New DateTime(2079, 6, 7)) Then
                    Throw New SqlError(242, "The conversion of a varchar data type to a smalldatetime data type resulted in an out-of-range value.")
                End If
                Return Lit(Dates.Format(d))
            End If
            Return If(t.SmallDate, "tsql_smalldatetime(", "tsql_datetime(") & text & ")"
        End If
        If TypeOf node Is StringLiteral Then
            If CType(node, StringLiteral).Value.TrimEnd(" "c).Length > t.Length Then
                Throw New SqlError(8152, "String or binary data would be truncated.")
            End If
            Return text
        End If
        If TypeOf node Is IntegerLiteral OrElse TypeOf node Is NumericLiteral Then Return text
        Return "tsql_str(" & text & ", " & t.Length.ToString(CultureInfo.InvariantCulture) & ")"
    End Function

    Private Function Args(f As FunctionCall) As List(Of String)
        Return f.Parameters.Select(Function(p) Emit(p)).ToList()
    End Function

    Private Function RewriteFunction(f As FunctionCall) As String
        Dim name = f.FunctionName.Value.ToUpperInvariant()
        Select Case name
            Case "ISNULL"
                Dim a = Args(f)
                Return "ifnull(" & a(0) & ", " & a(1) & ")"
            Case "LEN"
                Return "length(rtrim(" & Emit(f.Parameters(0)) & "))"
            Case "DATALENGTH"
                ' SQLite counts the bytes of its own text encoding, so plain ASCII text gives half
                ' the figure SQL Server's DATALENGTH gives for nvarchar. SQL Server counts two
                ' bytes per nvarchar character.
                Return "length(CAST(" & Emit(f.Parameters(0)) & " AS BLOB))"
            Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP"
                Return Lit(Dates.Format(Now))
            Case "GETUTCDATE"
                Return Lit(Dates.Format(DateTime.UtcNow))
            Case "YEAR", "MONTH", "DAY"
                Return "tsql_datepart('" & name.ToLowerInvariant() & "', " & Emit(f.Parameters(0)) & ")"
            Case "DATEPART"
                Return "tsql_datepart('" & DatePartArg(f.Parameters(0)) & "', " & Emit(f.Parameters(1)) & ")"
            Case "DATEADD"
                Return "tsql_dateadd('" & DatePartArg(f.Parameters(0)) & "', " & Emit(f.Parameters(1)) & ", " & Emit(f.Parameters(2)) & ")"
            Case "DATEDIFF"
                Return "tsql_datediff('" & DatePartArg(f.Parameters(0)) & "', " & Emit(f.Parameters(1)) & ", " & Emit(f.Parameters(2)) & ")"
            Case "CHARINDEX"
                Dim a = Args(f)
                ' instr is case-sensitive, so CHARINDEX('A', 'abc') gives 0 here. SQL Server's
                ' CHARINDEX follows the input's collation and finds it at 1 under the common
                ' case-insensitive collations.
                If a.Count > 2 Then Return "(CASE WHEN instr(substr(" & a(1) & ", " & a(2) & "), " & a(0) & ") > 0 THEN instr(substr(" & a(1) & ", " & a(2) & "), " & a(0) & ") + " & a(2) & " - 1 ELSE 0 END)"
                Return "instr(" & a(1) & ", " & a(0) & ")"
            Case "LEFT"
                Dim a = Args(f)
                Return "substr(" & a(0) & ", 1, " & a(1) & ")"
            Case "RIGHT"
                Dim a = Args(f)
                Return "(CASE WHEN " & a(1) & " <= 0 THEN '' ELSE substr(" & a(0) & ", -(" & a(1) & ")) END)"
            Case "SUBSTRING"
                Dim a = Args(f)
                Return "substr(" & a(0) & ", " & a(1) & ", " & a(2) & ")"
            Case "REPLICATE"
                Dim a = Args(f)
                Return "replace(hex(zeroblob(" & a(1) & ")), '00', " & a(0) & ")"
            Case "SPACE"
                ' The padding source is a literal of 200 spaces, so SPACE gives at most 200
                ' characters here. SQL Server's SPACE returns as many spaces as asked for.
                Return "substr('" & New String(" "c, 200) & "', 1, " & Emit(f.Parameters(0)) & ")"
            Case "CEILING"
                ' CEILING and FLOOR come back as SQLite integers here. SQL Server keeps the
                ' argument's type: CEILING(1.5) is the decimal 2, and CEILING of a float stays
                ' float. Infer still reports the argument's type for both.
                Return "(CAST(" & Emit(f.Parameters(0)) & " AS INTEGER) + (" & Emit(f.Parameters(0)) & " > CAST(" & Emit(f.Parameters(0)) & " AS INTEGER)))"
            Case "FLOOR"
                Return "(CAST(" & Emit(f.Parameters(0)) & " AS INTEGER) - (" & Emit(f.Parameters(0)) & " < CAST(" & Emit(f.Parameters(0)) & " AS INTEGER)))"
            Case "OBJECT_ID"
                ' The optional object-type argument is ignored, and ObjectNameArg drops any
                ' database or schema part, so the lookup always runs against the main database's
                ' sqlite_master and returns its rowid. SQL Server's OBJECT_ID filters by the given
                ' type and resolves names in other databases.
                Return "(SELECT rowid FROM sqlite_master WHERE type IN ('table','view','trigger') AND name = " & ObjectNameArg(f.Parameters(0)) & " COLLATE NOCASE)"
            Case "DB_NAME"
                ' Any argument is ignored, so DB_NAME(5) returns the current database's name here.
                ' SQL Server returns the name of the database with that id.
                Return Lit(session.CurrentDb)
            Case "SCOPE_IDENTITY", "IDENT_CURRENT"
                ' IDENT_CURRENT's table argument is ignored, and both calls give the connection's
                ' last inserted rowid. SQL Server's IDENT_CURRENT returns the last identity value
                ' generated for the named table by any session.
                Return "last_insert_rowid()"
            Case "NEWID"
                ' The GUID is built as lowercase hex text from random bytes in the 8-4-4-4-12
                ' layout. SQL Server's NEWID returns a uniqueidentifier, which converts to
                ' uppercase text.
                Return "lower(hex(randomblob(4)) || '-' || hex(randomblob(2)) || '-' || hex(randomblob(2)) || '-' || hex(randomblob(2)) || '-' || hex(randomblob(6)))"
            Case "ISNUMERIC"
                Dim a = Emit(f.Parameters(0))
                Return "(CASE WHEN CAST(" & a & " AS REAL) || '' = CAST(CAST(" & a & " AS REAL) AS TEXT) AND trim(" & a & ") GLOB '*[0-9]*' AND NOT trim(" & a & ") GLOB '*[^0-9.+-]*' THEN 1 ELSE 0 END)"
            Case "STR"
                ' Length and decimal arguments are ignored and the text is not padded. SQL
                ' Server's STR rounds to the given decimals (0 by default) and right-justifies in
                ' the given length (10 by default), so STR(3.7) there is nine spaces followed by
                ' 4.
                Return "CAST(" & Emit(f.Parameters(0)) & " AS TEXT)"
        End Select
        Return EmitRange(f.FirstTokenIndex, f.LastTokenIndex, f)
    End Function

    Private Function DatePartArg(p As ScalarExpression) As String
        Dim s = RawRange(p).Trim().Trim("'"c)
        Return DatePartName(s)
    End Function

    ''' <summary>OBJECT_ID's argument as the bare object name ('[dbo].[X]' is X).</summary>
    Private Function ObjectNameArg(p As ScalarExpression) As String
        If TypeOf p Is StringLiteral Then
            Dim v = CType(p, StringLiteral).Value
            Dim parts = v.Split("."c)
            Return Lit(parts.Last().Trim().Trim("["c, "]"c, """"c))
        End If
        Return Emit(p)
    End Function

    Private Function RewriteConvert(node As TSqlFragment) As String
        Dim dt As DataTypeReference, expr As ScalarExpression, style As ScalarExpression = Nothing
        If TypeOf node Is ConvertCall Then
            Dim c = CType(node, ConvertCall) : dt = c.DataType : expr = c.Parameter : style = c.Style
        ElseIf TypeOf node Is TryConvertCall Then
            Dim c = CType(node, TryConvertCall) : dt = c.DataType : expr = c.Parameter : style = c.Style
        ElseIf TypeOf node Is TryCastCall Then
            Dim c = CType(node, TryCastCall) : dt = c.DataType : expr = c.Parameter
        Else
            Dim c = CType(node, CastCall) : dt = c.DataType : expr = c.Parameter
        End If
        Dim target = FromDataType(dt)
        Dim e = Emit(expr)
        Select Case target.Kind
            Case TypeKind.Int, TypeKind.BigInt
                ' SQLite's CAST never fails: text such as 'abc' becomes 0, so CONVERT, CAST,
                ' TRY_CONVERT and TRY_CAST to an integer all yield 0 here. SQL Server's CONVERT
                ' and CAST raise a conversion error, and the TRY_ forms return NULL.
                Return "CAST(" & e & " AS INTEGER)"
            Case TypeKind.Float
                Return "CAST(" & e & " AS REAL)"
            Case TypeKind.Bit
                ' Text such as 'true' casts to REAL 0.0, so it converts to bit 0 here. SQL Server
                ' converts the strings 'TRUE' to 1 and 'FALSE' to 0.
                Return "(CAST(" & e & " AS REAL) <> 0)"
            Case TypeKind.Decimal
                ' Rounding is done on a floating-point value and the declared precision is never
                ' checked. A value too large for decimal(5,2), which SQL Server rejects with an
                ' arithmetic overflow, passes through here, and digits beyond double precision are
                ' lost.
                Return "ROUND(CAST(" & e & " AS REAL), " & Math.Max(0, target.Scale).ToString(CultureInfo.InvariantCulture) & ")"
            Case TypeKind.DateTime
                If target.DateOnly Then Return "tsql_datetime(date(tsql_datetime(" & e & ")))"
                If target.SmallDate Then Return "tsql_smalldatetime(" & e & ")"
                Return "tsql_datetime(" & e & ")"
            Case Else
                Dim source = Infer(expr, ScopeAt(node))
                Dim text As String
                If style IsNot Nothing OrElse (source IsNot Nothing AndAlso source.Kind = TypeKind.DateTime) Then
                    text = "tsql_fmtdate(" & e & ", " & If(style IsNot Nothing, Emit(style), "0") & ")"
                Else
                    text = "CAST(" & e & " AS TEXT)"
                End If
                If target.Length > 0 Then text = "substr(" & text & ", 1, " & target.Length.ToString(CultureInfo.InvariantCulture) & ")"
                Return text
        End Select
    End Function

    ''' <summary>T-SQL '+': text and text concatenate; numbers add; unknown types decide at run time.</summary>
    Private Function RewritePlus(b As BinaryExpression) As String
        Dim scope = ScopeAt(b)
        Dim l = Infer(b.FirstExpression, scope), r = Infer(b.SecondExpression, scope)
        Dim le = Emit(b.FirstExpression), re = Emit(b.SecondExpression)
        If IsText(l) AndAlso IsText(r) Then Return "(" & le & " || " & re & ")"
        If (l IsNot Nothing AndAlso l.IsNumeric()) OrElse (r IsNot Nothing AndAlso r.IsNumeric()) Then
            If Not (l IsNot Nothing AndAlso l.Kind = TypeKind.DateTime) AndAlso Not (r IsNot Nothing AndAlso r.Kind = TypeKind.DateTime) Then
                Return le & " + " & re
            End If
        End If
        Return "tsql_plus(" & le & ", " & re & ")"
    End Function

    Private Function RewriteTop(q As QuerySpecification) As String
        Dim top = q.TopRowFilter
        Dim topExpr = Emit(top.Expression)
        ' Only the TOP expression is kept, so TOP 10 PERCENT returns 10 rows and WITH TIES is
        ' dropped. SQL Server returns that percentage of the rows and adds rows that tie on the
        ' ORDER BY.
        Dim text = EmitRange(q.FirstTokenIndex, top.FirstTokenIndex - 1, q) & " " & EmitRange(top.LastTokenIndex + 1, q.LastTokenIndex, q)
        Return text & " LIMIT " & topExpr
    End Function

    Private Function RewriteGlobal(g As GlobalVariableExpression) As String
        Select Case g.Name.ToUpperInvariant()
            Case "@@IDENTITY" : Return "last_insert_rowid()"
            Case "@@ROWCOUNT" : Return session.LastRowCount.ToString(CultureInfo.InvariantCulture)
            ' Nesting is not counted, so @@TRANCOUNT is only ever 0 or 1 here. SQL Server raises
            ' it once for each nested BEGIN TRANSACTION.
            Case "@@TRANCOUNT" : Return If(session.InTransaction, "1", "0")
            ' @@ERROR is always 0 here. SQL Server gives the error number of the previous
            ' statement, which is nonzero after a failure.
            Case "@@ERROR" : Return "0"
            Case "@@SPID" : Return session.Spid.ToString(CultureInfo.InvariantCulture)
            ' The version text is fixed. SQL Server reports its real version, build and edition.
            Case "@@VERSION" : Return Lit("Microsoft SQL Server 2019 (stand-in)")
            Case "@@SERVERNAME" : Return Lit(Environment.MachineName)
        End Select
        ' Any other global variable, such as @@FETCH_STATUS or @@LANGUAGE, becomes NULL here. SQL
        ' Server returns a value for each of them.
        Return "NULL"
    End Function

    ''' <summary>UPDATE t SET ... FROM t JOIN u ON c ... WHERE w becomes SQLite's UPDATE t SET ... FROM u WHERE c AND w.</summary>
    Private Function RewriteUpdateFrom(u As UpdateSpecification) As String
        Dim scope = ScopeOf(u)
        Dim targetName = CType(u.Target, NamedTableReference)
        Dim from = u.FromClause
        ' The FROM's table that is the target: found by alias, else by name.
        Dim n = targetName.SchemaObject.BaseIdentifier.Value
        Dim targetRef As NamedTableReference = Nothing
        Dim conditions As New List(Of String)
        Dim rest As New List(Of String)
        For Each tr In from.TableReferences
            Dim flat = FlattenJoin(tr, n, targetRef, conditions)
            If flat IsNot Nothing Then rest.Add(flat)
        Next
        Dim sb As New StringBuilder("UPDATE ")
        If targetRef Is Nothing Then
            sb.Append(Emit(u.Target))
        Else
            sb.Append(EmitName(targetRef.SchemaObject))
            If targetRef.Alias IsNot Nothing Then sb.Append(" AS " & Quote(targetRef.Alias.Value))
        End If
        sb.Append(" SET ")
        sb.Append(String.Join(", ", u.SetClauses.Select(Function(s) Emit(s))))
        If rest.Count > 0 Then sb.Append(" FROM " & String.Join(", ", rest))
        If u.WhereClause IsNot Nothing Then conditions.Add("(" & Emit(u.WhereClause.SearchCondition) & ")")
        If conditions.Count > 0 Then sb.Append(" WHERE " & String.Join(" AND ", conditions))
        Return sb.ToString()
    End Function

    ''' <summary>Takes the update target out of a FROM entry; the ON conditions of inner joins on it move to WHERE.</summary>
    Private Function FlattenJoin(tr As TableReference, target As String, ByRef targetRef As NamedTableReference, conditions As List(Of String)) As String
        If TypeOf tr Is NamedTableReference Then
            Dim nt = CType(tr, NamedTableReference)
            Dim isTarget = targetRef Is Nothing AndAlso (
                (nt.Alias IsNot Nothing AndAlso String.Equals(nt.Alias.Value, target, StringComparison.OrdinalIgnoreCase)) OrElse
                (nt.Alias Is Nothing AndAlso String.Equals(nt.SchemaObject.BaseIdentifier.Value, target, StringComparison.OrdinalIgnoreCase)))
            If isTarget Then targetRef = nt : Return Nothing
            Return Emit(nt)
        End If
        If TypeOf tr Is QualifiedJoin Then
            Dim j = CType(tr, QualifiedJoin)
            If j.QualifiedJoinType = QualifiedJoinType.Inner Then
                Dim left = FlattenJoin(j.FirstTableReference, target, targetRef, conditions)
                Dim right = FlattenJoin(j.SecondTableReference, target, targetRef, conditions)
                If left Is Nothing OrElse right Is Nothing Then
                    conditions.Add("(" & Emit(j.SearchCondition) & ")")
                    Return If(left, right)
                End If
                Return left & " INNER JOIN " & right & " ON " & Emit(j.SearchCondition)
            End If
        End If
        Return Emit(tr)
    End Function

    ''' <summary>Catalog views SQL Server has and SQLite does not.</summary>
    Public Shared Function IsCatalogView(n As SchemaObjectName) As Boolean
        Return CatalogViewKey(n) IsNot Nothing
    End Function

    Private Shared Function CatalogViewKey(n As SchemaObjectName) As String
        Dim b = n.BaseIdentifier.Value.ToLowerInvariant()
        Dim s = If(n.SchemaIdentifier IsNot Nothing, n.SchemaIdentifier.Value.ToLowerInvariant(), "")
        If s = "sys" AndAlso (b = "objects" OrElse b = "tables" OrElse b = "triggers" OrElse b = "columns" OrElse b = "databases" OrElse b = "sysobjects" OrElse b = "syscolumns") Then Return "sys." & b
        If (s = "" OrElse s = "dbo") AndAlso (b = "sysobjects" OrElse b = "syscolumns") Then Return "sys." & b
        Return Nothing
    End Function

    Private Const HiddenFilter As String = " AND name NOT LIKE 'sqlite\_%' ESCAPE '\' AND name NOT LIKE '\_\_%' ESCAPE '\'"

    Private Function CatalogView(key As String, schema As String) As String
        Dim m = schema & ".sqlite_master"
        Select Case key
            Case "sys.objects"
                ' Only tables, views and triggers are listed, all with is_ms_shipped 0. SQL
                ' Server's sys.objects also lists procedures, functions, constraints and other
                ' object kinds.
                Return "(SELECT name COLLATE NOCASE AS name, rowid AS object_id, 1 AS schema_id, " &
                       "CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS type, " &
                       "CASE type WHEN 'table' THEN 'USER_TABLE' WHEN 'view' THEN 'VIEW' ELSE 'SQL_TRIGGER' END AS type_desc, 0 AS is_ms_shipped " &
                       "FROM " & m & " WHERE type IN ('table','view','trigger')" & HiddenFilter & ")"
            Case "sys.tables"
                Return "(SELECT name COLLATE NOCASE AS name, rowid AS object_id, 1 AS schema_id, 'U' AS type, 'USER_TABLE' AS type_desc " &
                       "FROM " & m & " WHERE type = 'table'" & HiddenFilter & ")"
            Case "sys.triggers"
                session.EnsureDisabledTriggersTable(schema)
                Return "(SELECT t.name COLLATE NOCASE AS name, t.rowid AS object_id, " &
                       "(SELECT p.rowid FROM " & m & " p WHERE p.type = 'table' AND p.name = t.tbl_name COLLATE NOCASE) AS parent_id, 0 AS is_disabled " &
                       "FROM " & m & " t WHERE t.type = 'trigger' UNION ALL " &
                       "SELECT d.name, -1, (SELECT p.rowid FROM " & m & " p WHERE p.type = 'table' AND p.name = d.tbl_name COLLATE NOCASE), 1 " &
                       "FROM " & schema & ".""__disabled_triggers"" d)"
            Case "sys.sysobjects"
                ' crdate is the same fixed date for every object here. SQL Server's sysobjects
                ' records each object's actual creation time.
                Return "(SELECT name COLLATE NOCASE AS name, rowid AS id, " &
                       "CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS xtype, " &
                       "CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS type, 1 AS uid, 0 AS parent_obj, '1900-01-01 00:00:00' AS crdate " &
                       "FROM " & m & " WHERE type IN ('table','view','trigger')" & HiddenFilter & ")"
            Case "sys.syscolumns"
                Return "(SELECT c.name COLLATE NOCASE AS name, o.rowid AS id, c.cid + 1 AS colid, 0 AS iscomputed, c.type AS typename, c.""notnull"" = 0 AS isnullable " &
                       "FROM " & m & " o JOIN pragma_table_info(o.name, '" & schema.Trim(""""c) & "') c WHERE o.type IN ('table','view'))"
            Case "sys.columns"
                Return "(SELECT c.name COLLATE NOCASE AS name, o.rowid AS object_id, c.cid + 1 AS column_id, 0 AS is_computed, c.""notnull"" = 0 AS is_nullable " &
                       "FROM " & m & " o JOIN pragma_table_info(o.name, '" & schema.Trim(""""c) & "') c WHERE o.type IN ('table','view'))"
            Case "sys.databases"
                Dim rows = session.Catalog.List().Select(Function(kv, i) "SELECT " & Lit(kv.Key) & " AS name, " & (i + 1).ToString() & " AS database_id")
                Return "(" & String.Join(" UNION ALL ", rows) & ")"
        End Select
        Return Nothing
    End Function

    ''' <summary>A table name: the database part becomes an attached SQLite schema, the schema part (dbo) goes.</summary>
    Public Function EmitName(n As SchemaObjectName) As String
        Dim schema = "main"
        If n.DatabaseIdentifier IsNot Nothing Then schema = session.SchemaFor(n.DatabaseIdentifier.Value)
        Dim key = CatalogViewKey(n)
        If key IsNot Nothing Then Return CatalogView(key, If(schema = "main", "main", schema))
        Dim b = n.BaseIdentifier
        Dim baseText = If(b.QuoteType = QuoteType.NotQuoted, b.Value, Quote(b.Value))
        If schema = "main" Then Return baseText
        Return schema & "." & baseText
    End Function
End Class

''' <summary>Compares nodes by reference.</summary>
Public Class ReferenceEqualityComparer
    Implements IEqualityComparer(Of TSqlFragment)
    Public Shared ReadOnly Instance As New ReferenceEqualityComparer()
    Public Overloads Function Equals(x As TSqlFragment, y As TSqlFragment) As Boolean Implements IEqualityComparer(Of TSqlFragment).Equals
        Return Object.ReferenceEquals(x, y)
    End Function
    Public Overloads Function GetHashCode(obj As TSqlFragment) As Integer Implements IEqualityComparer(Of TSqlFragment).GetHashCode
        Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
    End Function
End Class

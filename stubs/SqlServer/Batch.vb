' Stands in for SQL Server's T-SQL engine (see SqlServerStandIn.vb). It runs a batch statement by statement, the
' subset that the framework sends:
'   SELECT [TOP n] *|expr [[AS] alias|'alias'|[alias]], ... | @var = expr, ... [FROM name|(SELECT ...) [[AS] a]]
'     [WHERE cond] [UNION [ALL] SELECT ...] [ORDER BY expr [ASC|DESC], ...]; (SELECT ...) as a value: the first column of
'     its first row, where table.column names a column of an enclosing query's row
'   INSERT INTO name (cols) VALUES (...), (...);  UPDATE name SET col = expr, ... [WHERE cond];
'   DELETE [FROM] name [WHERE cond];  [EXEC] proc [arg, ... | @name = arg, ...];  CREATE TABLE (a column's DEFAULT may be
'   GETDATE());  CREATE VIEW name AS SELECT;  ALTER TABLE name ADD column, ...
' Names may be db..obj, db.dbo.obj, [db].dbo.obj (only the last part counts). Expressions: literals ('text', N'text',
' numbers, NULL, -n), @parameters, columns, COUNT(*), SCOPE_IDENTITY(), @@IDENTITY, (...), comparisons, LIKE,
' IS [NOT] NULL, NOT, AND, OR. Statements are separated by ; or by nothing (a newline). Text compares ignoring case.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SqlServerStandIn

    ''' <summary>
    ''' Parses and runs a T-SQL batch against the in-memory Database in place of SQL Server. The
    ''' constructor tokenizes the whole text once. Run then dispatches each statement on its first
    ''' word, and every parse method reads and advances the shared token position m_iPos. SELECT
    ''' expressions are compiled into delegates over a Scope and evaluated per row only when the
    ''' query runs. INSERT, UPDATE, DELETE, CREATE and ALTER change the Database's tables directly
    ''' and set Dirty.
    ''' </summary>
    Friend Class Batch

        Private Enum Kind
            Word
            QuotedName
            Var
            Number
            Text
            Symbol
            EndOfText
        End Enum

        Private Class Token
            Public Kind As Kind
            Public Text As String
            Public Pos As Integer
        End Class

        ''' <summary>The row an expression is evaluated on: a source row, a result row (ORDER BY), the COUNT(*) of a group.</summary>
        Private Class Scope
            Public Row As DataRow
            Public Out As DataRow
            Public Count As Integer
            ''' <summary>The row's table name (or alias), and the scope of the query enclosing a sub-query.</summary>
            Public Source As String
            Public Outer As Scope

            Public Function Value(ByVal Name As String, Optional ByVal Table As String = Nothing) As Object
                ' A table qualifier that matches nothing is ignored once there is no enclosing
                ' query, whereas SQL Server rejects such a name with a "multi-part identifier
                ' could not be bound" error.
                If Outer IsNot Nothing AndAlso Table IsNot Nothing AndAlso Not String.Equals(Table, Source, StringComparison.OrdinalIgnoreCase) Then Return Outer.Value(Name, Table)
                If Out IsNot Nothing AndAlso Out.Table.Columns.Contains(Name) Then Return Out(Name)
                If Row IsNot Nothing AndAlso Row.Table.Columns.Contains(Name) Then Return Row(Name)
                If Outer IsNot Nothing Then Return Outer.Value(Name, Table)
                Throw New DataException("Invalid column name '" & Name & "'.")
            End Function
        End Class

        Private Class SelectItem
            Public Star As Boolean
            Public Expr As Func(Of Scope, Object)
            Public Name As String = ""
            Public Column As String
            Public Target As DbParameter
        End Class

        Private Class SelectPart
            Public Top As Integer = -1
            Public Items As New List(Of SelectItem)
            Public Source As Func(Of DataTable)
            Public Where As Func(Of Scope, Object)
            Public Aggregate As Boolean
            Public [Alias] As String
        End Class

        Private Class Query
            Public Parts As New List(Of SelectPart)
            Public UnionAll As New List(Of Boolean)
            Public OrderBy As New List(Of Func(Of Scope, Object))
            Public Descending As New List(Of Boolean)
        End Class

        Private Shared ReadOnly StatementWords As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "EXEC", "EXECUTE", "CREATE", "ALTER"}
        Private Shared ReadOnly ClauseWords As String() = {"FROM", "WHERE", "ORDER", "UNION", "AS", "AND", "OR", "NOT", "LIKE", "IS", "ASC", "DESC"}
        Private Shared ReadOnly Comparisons As String() = {"=", "<>", "!=", "<", ">", "<=", ">="}
        Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

        Private ReadOnly m_oDb As Database
        Private ReadOnly m_sSQL As String
        Private ReadOnly m_cParameters As List(Of DbParameter)
        Private ReadOnly m_cTokens As New List(Of Token)
        Private m_iPos As Integer
        Private m_oIdentity As Object = DBNull.Value
        Private m_bAggregate As Boolean
        Private m_iColumnStart, m_iColumnEnd As Integer

        Public ReadOnly Results As New List(Of DataTable)
        Public RowsAffected As Integer = -1

        Public Sub New(ByVal Db As Database, ByVal SQL As String, ByVal Parameters As List(Of DbParameter))
            m_oDb = Db
            m_sSQL = SQL
            m_cParameters = Parameters
            Tokenize()
        End Sub

        Public Sub Run()
            Do
                While Accept(";")
                End While
                If Peek().Kind = Kind.EndOfText Then Exit Do
                Select Case If(Peek().Kind = Kind.Word, Peek().Text.ToUpperInvariant(), "")
                    Case "SELECT"
                        Dim result As DataTable = RunQuery(ParseQuery())
                        If result IsNot Nothing Then Results.Add(result)
                    Case "INSERT" : RunInsert()
                    Case "UPDATE" : RunUpdate()
                    Case "DELETE" : RunDelete()
                    Case "CREATE" : RunCreate()
                    Case "ALTER" : RunAlter()
                    Case Else : RunProcedure()
                End Select
            Loop
        End Sub

#Region "Tokens"

        Private Sub Tokenize()
            Dim s As String = m_sSQL
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Dim start As Integer = i
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                    While i < s.Length AndAlso s(i) <> ControlChars.Lf
                        i += 1
                    End While
                ElseIf c = "'"c OrElse (Char.ToUpperInvariant(c) = "N"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c) Then
                    i = s.IndexOf("'"c, i) + 1
                    Dim text As New StringBuilder()
                    Do
                        If i >= s.Length Then Throw New DataException("Unclosed quotation mark after the character string '" & text.ToString() & "'.")
                        If s(i) = "'"c Then
                            If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then
                                i += 1
                            Else
                                Exit Do
                            End If
                        End If
                        text.Append(s(i))
                        i += 1
                    Loop
                    i += 1
                    Add(Kind.Text, text.ToString(), start)
                ElseIf c = "["c Then
                    i = s.IndexOf("]"c, i) + 1
                    Add(Kind.QuotedName, s.Substring(start + 1, i - start - 2), start)
                ElseIf Char.IsDigit(c) Then
                    While i < s.Length AndAlso (Char.IsDigit(s(i)) OrElse s(i) = "."c)
                        i += 1
                    End While
                    Add(Kind.Number, s.Substring(start, i - start), start)
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                    i += 1
                    While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_@#$".IndexOf(s(i)) >= 0)
                        i += 1
                    End While
                    Add(If(c = "@"c, Kind.Var, Kind.Word), s.Substring(start, i - start), start)
                Else
                    i += If(i + 1 < s.Length AndAlso Comparisons.Contains(s.Substring(i, 2)), 2, 1)
                    Add(Kind.Symbol, s.Substring(start, i - start), start)
                End If
            End While
            Add(Kind.EndOfText, "", s.Length)
        End Sub

        Private Sub Add(ByVal Kind As Kind, ByVal Text As String, ByVal Pos As Integer)
            m_cTokens.Add(New Token() With {.Kind = Kind, .Text = Text, .Pos = Pos})
        End Sub

        Private Function Peek(Optional ByVal Ahead As Integer = 0) As Token
            Return m_cTokens(Math.Min(m_iPos + Ahead, m_cTokens.Count - 1))
        End Function

        Private Function NextToken() As Token
            Dim t As Token = Peek()
            If t.Kind <> Kind.EndOfText Then m_iPos += 1
            Return t
        End Function

        Private Function IsWord(ByVal Words As String(), Optional ByVal Ahead As Integer = 0) As Boolean
            Return Peek(Ahead).Kind = Kind.Word AndAlso Words.Contains(Peek(Ahead).Text.ToUpperInvariant())
        End Function

        ''' <summary>Takes the next token when it is this keyword or symbol.</summary>
        Private Function Accept(ByVal Text As String) As Boolean
            Dim t As Token = Peek()
            If (t.Kind = Kind.Word OrElse t.Kind = Kind.Symbol) AndAlso String.Equals(t.Text, Text, StringComparison.OrdinalIgnoreCase) Then
                m_iPos += 1
                Return True
            End If
            Return False
        End Function

        Private Sub Expect(ByVal Text As String)
            If Not Accept(Text) Then Throw SyntaxError()
        End Sub

        Private Function SyntaxError() As Exception
            Return New DataException("Incorrect syntax near '" & Peek().Text & "'.")
        End Function

        Private Function ExpectName() As String
            Dim t As Token = NextToken()
            If t.Kind <> Kind.Word AndAlso t.Kind <> Kind.QuotedName Then m_iPos -= 1 : Throw SyntaxError()
            Return t.Text
        End Function

        ''' <summary>Reads name, db..name, db.dbo.name or [db].dbo.name and gives the last part.</summary>
        Private Function ParseObjectName() As String
            Dim name As String = ExpectName()
            While Accept(".")
                While Accept(".")
                End While
                name = ExpectName()
            End While
            Return name
        End Function

        ''' <summary>An optional [AS] alias: a name, [name] or 'name'.</summary>
        Private Function ParseAlias() As String
            Dim t As Token = Peek()
            If Accept("AS") OrElse t.Kind = Kind.QuotedName OrElse t.Kind = Kind.Text OrElse (t.Kind = Kind.Word AndAlso Not IsWord(ClauseWords) AndAlso Not IsWord(StatementWords)) Then
                Return NextToken().Text
            End If
            Return Nothing
        End Function

#End Region

#Region "Expressions"

        Private Function ParseExpr() As Func(Of Scope, Object)
            Dim left As Func(Of Scope, Object) = ParseAnd()
            While Accept("OR")
                Dim l As Func(Of Scope, Object) = left, r As Func(Of Scope, Object) = ParseAnd()
                left = Function(s)
                           Dim a As Object = l(s), b As Object = r(s)
                           If True.Equals(a) OrElse True.Equals(b) Then Return True
                           Return If(IsDBNull(a) OrElse IsDBNull(b), DBNull.Value, CObj(False))
                       End Function
            End While
            Return left
        End Function

        Private Function ParseAnd() As Func(Of Scope, Object)
            Dim left As Func(Of Scope, Object) = ParseNot()
            While Accept("AND")
                Dim l As Func(Of Scope, Object) = left, r As Func(Of Scope, Object) = ParseNot()
                left = Function(s)
                           Dim a As Object = l(s), b As Object = r(s)
                           If False.Equals(a) OrElse False.Equals(b) Then Return False
                           Return If(IsDBNull(a) OrElse IsDBNull(b), DBNull.Value, CObj(True))
                       End Function
            End While
            Return left
        End Function

        Private Function ParseNot() As Func(Of Scope, Object)
            If Not Accept("NOT") Then Return ParsePredicate()
            Dim inner As Func(Of Scope, Object) = ParseNot()
            Return Function(s) NotValue(inner(s))
        End Function

        Private Shared Function NotValue(ByVal Value As Object) As Object
            Return If(IsDBNull(Value), DBNull.Value, CObj(Not CBool(Value)))
        End Function

        Private Function ParsePredicate() As Func(Of Scope, Object)
            Dim left As Func(Of Scope, Object) = ParsePrimary()
            Dim op As String = Peek().Text
            If Peek().Kind = Kind.Symbol AndAlso Comparisons.Contains(op) Then
                NextToken()
                Dim right As Func(Of Scope, Object) = ParsePrimary()
                Return Function(s) CompareValues(op, left(s), right(s))
            End If
            If Accept("IS") Then
                Dim negate As Boolean = Accept("NOT")
                Expect("NULL")
                Return Function(s) IsDBNull(left(s)) Xor negate
            End If
            If IsWord({"NOT"}) AndAlso IsWord({"LIKE"}, 1) OrElse IsWord({"LIKE"}) Then
                Dim negate As Boolean = Accept("NOT")
                Expect("LIKE")
                Dim pattern As Func(Of Scope, Object) = ParsePrimary()
                Return Function(s)
                           Dim result As Object = LikeValue(left(s), pattern(s))
                           Return If(negate, NotValue(result), result)
                       End Function
            End If
            Return left
        End Function

        Private Function ParsePrimary() As Func(Of Scope, Object)
            Dim start As Integer = m_iPos
            Dim t As Token = NextToken()
            Select Case t.Kind
                Case Kind.Number
                    Dim value As Object
                    If t.Text.Contains(".") Then
                        value = Decimal.Parse(t.Text, Invariant)
                    ElseIf Long.Parse(t.Text, Invariant) <= Integer.MaxValue Then
                        value = Integer.Parse(t.Text, Invariant)
                    Else
                        value = Long.Parse(t.Text, Invariant)
                    End If
                    Return Function(s) value
                Case Kind.Text
                    Return Function(s) t.Text
                Case Kind.Var
                    ' @@IDENTITY and SCOPE_IDENTITY() read the same field, which starts as DBNull
                    ' for each Batch. In SQL Server, @@IDENTITY keeps the session's last identity
                    ' across batches and also sees identities made in other scopes, which
                    ' SCOPE_IDENTITY does not.
                    If String.Equals(t.Text, "@@IDENTITY", StringComparison.OrdinalIgnoreCase) Then Return Function(s) m_oIdentity
                    Dim p As DbParameter = Parameter(t.Text)
                    Return Function(s) If(p.Value, DBNull.Value)
                Case Kind.Symbol
                    If t.Text = "(" AndAlso IsWord({"SELECT"}) Then
                        Dim aggregate As Boolean = m_bAggregate
                        Dim subQuery As Query = ParseQuery()
                        m_bAggregate = aggregate
                        Expect(")")
                        Return Function(s)
                                   Dim dt As DataTable = RunQuery(subQuery, s)
                                   ' Takes the first row and ignores any others. SQL Server raises
                                   ' an error when a sub-query used as a value returns more than
                                   ' one row.
                                   Return If(dt.Rows.Count = 0, DBNull.Value, dt.Rows(0)(0))
                               End Function
                    ElseIf t.Text = "(" Then
                        Dim inner As Func(Of Scope, Object) = ParseExpr()
                        Expect(")")
                        Return inner
                    ElseIf t.Text = "-" Then
                        Dim inner As Func(Of Scope, Object) = ParsePrimary()
                        Return Function(s)
                                   Dim v As Object = inner(s)
                                   Return If(IsDBNull(v), v, CompilerServices.Operators.NegateObject(v))
                               End Function
                    End If
                Case Kind.Word, Kind.QuotedName
                    If t.Kind = Kind.Word Then
                        Select Case t.Text.ToUpperInvariant()
                            Case "NULL"
                                Return Function(s) DBNull.Value
                            Case "COUNT"
                                Expect("(") : Expect("*") : Expect(")")
                                m_bAggregate = True
                                Return Function(s) s.Count
                            Case "SCOPE_IDENTITY"
                                Expect("(") : Expect(")")
                                Return Function(s) m_oIdentity
                        End Select
                        If IsWord(ClauseWords, -1) OrElse IsWord(StatementWords, -1) Then Exit Select
                    End If
                    Dim name As String = t.Text, table As String = Nothing
                    While Accept(".")
                        table = name
                        name = ExpectName()
                    End While
                    m_iColumnStart = start
                    m_iColumnEnd = m_iPos
                    Return Function(s) s.Value(name, table)
            End Select
            m_iPos = start
            Throw SyntaxError()
        End Function

        Private Function Parameter(ByVal Name As String) As DbParameter
            Dim p As DbParameter = m_cParameters.FirstOrDefault(Function(x) String.Equals(x.ParameterName.TrimStart("@"c), Name.TrimStart("@"c), StringComparison.OrdinalIgnoreCase))
            If p Is Nothing Then Throw New DataException("Must declare the scalar variable """ & Name & """.")
            Return p
        End Function

        ''' <summary>Evaluates an expression that needs no row (arguments, inserted values, defaults).</summary>
        Private Function ParseValue() As Object
            Return ParseExpr()(New Scope())
        End Function

        ''' <summary>Orders two non-null values as SQL Server does: numbers as numbers, text ignoring case and trailing blanks.</summary>
        Private Shared Function Compare(ByVal a As Object, ByVal b As Object) As Integer
            If TypeOf a Is String AndAlso TypeOf b Is String Then
                Return String.Compare(CStr(a).TrimEnd(), CStr(b).TrimEnd(), StringComparison.InvariantCultureIgnoreCase)
            ElseIf TypeOf a Is DateTime OrElse TypeOf b Is DateTime Then
                Return Convert.ToDateTime(a, Invariant).CompareTo(Convert.ToDateTime(b, Invariant))
            ElseIf TypeOf a Is Double OrElse TypeOf b Is Double OrElse TypeOf a Is Single OrElse TypeOf b Is Single Then
                Return Convert.ToDouble(a, Invariant).CompareTo(Convert.ToDouble(b, Invariant))
            ElseIf TypeOf a Is Guid OrElse TypeOf b Is Guid Then
                Return a.ToString().CompareTo(b.ToString())
            End If
            Return Convert.ToDecimal(a, Invariant).CompareTo(Convert.ToDecimal(b, Invariant))
        End Function

        ''' <summary>Orders values for ORDER BY: NULL first.</summary>
        Private Shared Function CompareKeys(ByVal a As Object, ByVal b As Object) As Integer
            If IsDBNull(a) OrElse IsDBNull(b) Then Return If(IsDBNull(a), 0, 1) - If(IsDBNull(b), 0, 1)
            Return Compare(a, b)
        End Function

        Private Shared Function CompareValues(ByVal Op As String, ByVal a As Object, ByVal b As Object) As Object
            If IsDBNull(a) OrElse IsDBNull(b) Then Return DBNull.Value
            Dim c As Integer = Compare(a, b)
            Select Case Op
                Case "=" : Return c = 0
                Case "<" : Return c < 0
                Case ">" : Return c > 0
                Case "<=" : Return c <= 0
                Case ">=" : Return c >= 0
                Case Else : Return c <> 0
            End Select
        End Function

        Private Shared Function LikeValue(ByVal Value As Object, ByVal Pattern As Object) As Object
            If IsDBNull(Value) OrElse IsDBNull(Pattern) Then Return DBNull.Value
            Dim rx As String = Regex.Replace(CStr(Pattern), "%|_|\[[^\]]*\]|[^%_\[]+",
                                             Function(m) If(m.Value = "%", ".*", If(m.Value = "_", ".", If(m.Value.StartsWith("["), m.Value, Regex.Escape(m.Value)))))
            Return Regex.IsMatch(Convert.ToString(Value, Invariant), "^" & rx & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function

#End Region

#Region "SELECT"

        Private Function ParseQuery() As Query
            Dim q As New Query()
            q.Parts.Add(ParseSelectPart())
            While Accept("UNION")
                q.UnionAll.Add(Accept("ALL"))
                q.Parts.Add(ParseSelectPart())
            End While
            If Accept("ORDER") Then
                Expect("BY")
                Do
                    q.OrderBy.Add(ParseExpr())
                    q.Descending.Add(Accept("DESC") OrElse (Accept("ASC") AndAlso False))
                Loop While Accept(",")
            End If
            Return q
        End Function

        Private Function ParseSelectPart() As SelectPart
            Expect("SELECT")
            Dim part As New SelectPart()
            If Accept("TOP") Then part.Top = CInt(ParseValue())
            m_bAggregate = False
            Do
                Dim item As New SelectItem()
                If Accept("*") Then
                    item.Star = True
                ElseIf Peek().Kind = Kind.Var AndAlso Peek(1).Text = "=" Then
                    item.Target = Parameter(NextToken().Text)
                    NextToken()
                    item.Expr = ParseExpr()
                Else
                    Dim start As Integer = m_iPos
                    item.Expr = ParseExpr()
                    If m_iColumnStart = start AndAlso m_iColumnEnd = m_iPos Then
                        item.Column = m_cTokens(m_iPos - 1).Text
                        item.Name = item.Column
                    End If
                    item.Name = If(ParseAlias(), item.Name)
                End If
                part.Items.Add(item)
            Loop While Accept(",")
            part.Aggregate = m_bAggregate
            If Accept("FROM") Then
                If Accept("(") Then
                    Dim inner As Query = ParseQuery()
                    Expect(")")
                    part.Source = Function() RunQuery(inner)
                Else
                    Dim name As String = ParseObjectName()
                    part.Source = Function() Source(name)
                    part.Alias = name
                End If
                part.Alias = If(ParseAlias(), part.Alias)
            End If
            If Accept("WHERE") Then part.Where = ParseExpr()
            Return part
        End Function

        ''' <summary>A table, or a view run as its SELECT.</summary>
        Private Function Source(ByVal Name As String) As DataTable
            Dim view As String = m_oDb.View(Name)
            If view Is Nothing Then Return m_oDb.Table(Name)
            Dim b As New Batch(m_oDb, view, New List(Of DbParameter))
            Return b.RunQuery(b.ParseQuery())
        End Function

        ''' <summary>Runs a query; Nothing for a SELECT that assigns variables.</summary>
        Private Function RunQuery(ByVal q As Query, Optional ByVal Outer As Scope = Nothing) As DataTable
            Dim result As DataTable = RunPart(q.Parts(0), q.OrderBy, q.Descending, q.Parts.Count = 1, Outer)
            For i As Integer = 1 To q.Parts.Count - 1
                result = Union(result, RunPart(q.Parts(i), Nothing, Nothing, False, Outer), q.UnionAll(i - 1))
            Next
            If q.Parts.Count > 1 AndAlso q.OrderBy.Count > 0 Then
                result = Sorted(result, result.Rows.Cast(Of DataRow)().Select(Function(r) New Scope() With {.Out = r}), q.OrderBy, q.Descending, -1)
            End If
            Return result
        End Function

        Private Function RunPart(ByVal Part As SelectPart, ByVal OrderBy As List(Of Func(Of Scope, Object)), ByVal Descending As List(Of Boolean), ByVal Sort As Boolean, ByVal Outer As Scope) As DataTable
            Dim source As DataTable = If(Part.Source Is Nothing, Nothing, Part.Source())
            Dim scopes As New List(Of Scope)
            If source Is Nothing Then
                scopes.Add(New Scope() With {.Count = 1, .Outer = Outer})
            Else
                For Each row As DataRow In source.Rows
                    Dim s As New Scope() With {.Row = row, .Source = Part.Alias, .Outer = Outer}
                    If Part.Where Is Nothing OrElse True.Equals(Part.Where(s)) Then scopes.Add(s)
                Next
            End If
            ' COUNT(*) is the only aggregate and there is no GROUP BY, so all rows collapse into
            ' one scope whose Row is the first matching row. A plain column next to COUNT(*)
            ' yields that row's value, where SQL Server rejects a column that is neither
            ' aggregated nor grouped.
            If Part.Aggregate Then scopes = New List(Of Scope) From {New Scope() With {.Row = scopes.Select(Function(s) s.Row).FirstOrDefault(), .Count = scopes.Count, .Source = Part.Alias, .Outer = Outer}}

            If Part.Items.Any(Function(i) i.Target IsNot Nothing) Then
                For Each s As Scope In scopes
                    For Each item As SelectItem In Part.Items
                        item.Target.Value = item.Expr(s)
                    Next
                Next
                Return Nothing
            End If

            ' Values first, then the columns: a column's type is its source column's, else that of its first value.
            Dim rows As New List(Of Object())
            For Each s As Scope In scopes
                Dim values As New List(Of Object)
                For Each item As SelectItem In Part.Items
                    If item.Star Then values.AddRange(s.Row.ItemArray) Else values.Add(item.Expr(s))
                Next
                rows.Add(values.ToArray())
            Next
            Dim result As New DataTable()
            For Each item As SelectItem In Part.Items
                If item.Star Then
                    For Each c As DataColumn In source.Columns
                        AddColumn(result, c.ColumnName, c.DataType)
                    Next
                ElseIf item.Column IsNot Nothing AndAlso source IsNot Nothing AndAlso source.Columns.Contains(item.Column) Then
                    AddColumn(result, item.Name, source.Columns(item.Column).DataType)
                Else
                    Dim index As Integer = result.Columns.Count
                    Dim first As Object = rows.Select(Function(r) r(index)).FirstOrDefault(Function(v) Not IsDBNull(v))
                    AddColumn(result, item.Name, If(first Is Nothing, GetType(Object), first.GetType()))
                End If
            Next
            For i As Integer = 0 To rows.Count - 1
                scopes(i).Out = result.Rows.Add(rows(i))
            Next
            If (Sort AndAlso OrderBy.Count > 0) OrElse Part.Top >= 0 Then
                result = Sorted(result, scopes, If(Sort, OrderBy, New List(Of Func(Of Scope, Object))), Descending, Part.Top)
            End If
            Return result
        End Function

        Private Shared Sub AddColumn(ByVal Table As DataTable, ByVal Name As String, ByVal Type As Type)
            If Name = "" Then Name = "Column" & (Table.Columns.Count + 1)
            Dim unique As String = Name
            Dim n As Integer = 0
            While Table.Columns.Contains(unique)
                n += 1
                unique = Name & n
            End While
            Table.Columns.Add(unique, Type)
        End Sub

        ''' <summary>The result rows in ORDER BY order (a stable sort), the first Top of them when Top is not -1.</summary>
        Private Shared Function Sorted(ByVal Table As DataTable, ByVal Scopes As IEnumerable(Of Scope), ByVal OrderBy As List(Of Func(Of Scope, Object)), ByVal Descending As List(Of Boolean), ByVal Top As Integer) As DataTable
            Dim keyed As List(Of Tuple(Of DataRow, Object())) = Scopes.Select(Function(s) Tuple.Create(s.Out, OrderBy.Select(Function(e) e(s)).ToArray())).ToList()
            Dim ordered As IEnumerable(Of Tuple(Of DataRow, Object())) = keyed.OrderBy(Function(k) k.Item2, Comparer(Of Object()).Create(
                Function(x, y)
                    For i As Integer = 0 To OrderBy.Count - 1
                        Dim c As Integer = CompareKeys(x(i), y(i))
                        If c <> 0 Then Return If(Descending(i), -c, c)
                    Next
                    Return 0
                End Function))
            If Top >= 0 Then ordered = ordered.Take(Top)
            Dim result As DataTable = Table.Clone()
            For Each k As Tuple(Of DataRow, Object()) In ordered
                result.ImportRow(k.Item1)
            Next
            Return result
        End Function

        ''' <summary>UNION [ALL]: the first part's column names, each column of the wider type of the two.</summary>
        Private Shared Function Union(ByVal a As DataTable, ByVal b As DataTable, ByVal All As Boolean) As DataTable
            If a.Columns.Count <> b.Columns.Count Then Throw New DataException("All queries combined using a UNION operator must have an equal number of expressions in their target lists.")
            Dim order As Type() = {GetType(Object), GetType(String), GetType(Boolean), GetType(Byte), GetType(Short), GetType(Integer), GetType(Long), GetType(Decimal), GetType(Single), GetType(Double), GetType(DateTime)}
            Dim result As New DataTable()
            For i As Integer = 0 To a.Columns.Count - 1
                Dim ta As Type = a.Columns(i).DataType, tb As Type = b.Columns(i).DataType
                result.Columns.Add(a.Columns(i).ColumnName, If(Array.IndexOf(order, tb) > Array.IndexOf(order, ta), tb, ta))
            Next
            Dim seen As New HashSet(Of String)
            For Each row As DataRow In a.Rows.Cast(Of DataRow)().Concat(b.Rows.Cast(Of DataRow)())
                Dim key As String = String.Join(ChrW(0), row.ItemArray.Select(Function(v) If(IsDBNull(v), ChrW(1), Convert.ToString(v, Invariant).TrimEnd().ToUpperInvariant())))
                If All OrElse seen.Add(key) Then result.Rows.Add(row.ItemArray)
            Next
            Return result
        End Function

#End Region

#Region "INSERT, UPDATE, DELETE, CREATE, EXEC"

        Private Sub Changed(ByVal Rows As Integer)
            RowsAffected = Math.Max(RowsAffected, 0) + Rows
            m_oDb.Dirty = True
        End Sub

        Private Sub RunInsert()
            Expect("INSERT")
            Accept("INTO")
            Dim table As DataTable = m_oDb.Table(ParseObjectName())
            Dim columns As New List(Of String)
            ' The column list is required here, and only VALUES rows may follow. SQL Server also
            ' allows leaving the list out and also accepts INSERT ... SELECT.
            Expect("(")
            Do
                columns.Add(ExpectName())
            Loop While Accept(",")
            Expect(")")
            Expect("VALUES")
            Dim identity As DataColumn = table.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) c.AutoIncrement)
            Dim count As Integer = 0
            Do
                Dim row As DataRow = table.NewRow()
                ' As in SQL Server, the next identity follows the last one given out (kept in the data file), not the highest one left.
                If identity IsNot Nothing AndAlso identity.ExtendedProperties.Contains("LastIdentity") Then row(identity) = CLng(identity.ExtendedProperties("LastIdentity")) + identity.AutoIncrementStep
                For Each c As DataColumn In table.Columns
                    If "GETDATE()".Equals(c.ExtendedProperties("Default")) Then row(c) = Date.Now
                Next
                Expect("(")
                For i As Integer = 0 To columns.Count - 1
                    If i > 0 Then Expect(",")
                    ' A value given for the identity column is taken as is. SQL Server refuses it
                    ' unless IDENTITY_INSERT is ON for the table.
                    row(columns(i)) = ParseValue()
                Next
                Expect(")")
                ' Each row is added as soon as it is built, so when a later row of the same INSERT
                ' fails, the earlier ones stay in the table. SQL Server undoes the whole
                ' statement.
                table.Rows.Add(row)
                count += 1
                If identity IsNot Nothing Then m_oIdentity = Convert.ToDecimal(row(identity))
                If identity IsNot Nothing Then identity.ExtendedProperties("LastIdentity") = CStr(Math.Max(CLng(row(identity)), CLng(If(identity.ExtendedProperties("LastIdentity"), 0))))
            Loop While Accept(",")
            Changed(count)
        End Sub

        Private Sub RunUpdate()
            Expect("UPDATE")
            Dim table As DataTable = m_oDb.Table(ParseObjectName())
            Expect("SET")
            Dim columns As New List(Of String), values As New List(Of Func(Of Scope, Object))
            Do
                columns.Add(ParseObjectName())
                Expect("=")
                values.Add(ParseExpr())
            Loop While Accept(",")
            Dim where As Func(Of Scope, Object) = If(Accept("WHERE"), ParseExpr(), Nothing)
            Dim count As Integer = 0
            For Each row As DataRow In table.Rows
                Dim s As New Scope() With {.Row = row}
                If where IsNot Nothing AndAlso Not True.Equals(where(s)) Then Continue For
                Dim newValues As Object() = values.Select(Function(v) v(s)).ToArray()
                For i As Integer = 0 To columns.Count - 1
                    row(columns(i)) = newValues(i)
                Next
                count += 1
            Next
            Changed(count)
        End Sub

        Private Sub RunDelete()
            Expect("DELETE")
            Accept("FROM")
            Dim table As DataTable = m_oDb.Table(ParseObjectName())
            Dim where As Func(Of Scope, Object) = If(Accept("WHERE"), ParseExpr(), Nothing)
            Dim doomed As List(Of DataRow) = table.Rows.Cast(Of DataRow)().Where(Function(r) where Is Nothing OrElse True.Equals(where(New Scope() With {.Row = r}))).ToList()
            For Each row As DataRow In doomed
                table.Rows.Remove(row)
            Next
            Changed(doomed.Count)
        End Sub

        Private Sub RunCreate()
            Expect("CREATE")
            If Accept("VIEW") Then
                Dim name As String = ParseObjectName()
                Expect("AS")
                Dim start As Integer = Peek().Pos
                ParseQuery()
                m_oDb.View(name) = m_sSQL.Substring(start, Peek().Pos - start)
                m_oDb.Dirty = True
                Return
            End If
            Expect("TABLE")
            Dim table As New DataTable(ParseObjectName())
            Expect("(")
            Do
                ParseColumn(table)
            Loop While Accept(",")
            Expect(")")
            m_oDb.Tables.Add(table)
            m_oDb.Dirty = True
        End Sub

        ''' <summary>ALTER TABLE name ADD column, ...: the new columns are empty (or their default) in the rows there are.</summary>
        Private Sub RunAlter()
            Expect("ALTER")
            Expect("TABLE")
            Dim table As DataTable = m_oDb.Table(ParseObjectName())
            Expect("ADD")
            Do
                ParseColumn(table)
            Loop While Accept(",")
            m_oDb.Dirty = True
        End Sub

        ''' <summary>name type [(size)] [IDENTITY[(seed, step)]] [PRIMARY KEY] [NOT NULL|NULL] [DEFAULT literal|GETDATE()]</summary>
        Private Sub ParseColumn(ByVal Table As DataTable)
            Dim column As DataColumn = Table.Columns.Add(ExpectName(), ClrType(ExpectName()))
            ' The length or precision in parentheses is read and ignored, so a varchar(10) column
            ' holds text of any length, where SQL Server would report truncation.
            If Accept("(") Then
                While Not Accept(")")
                    NextToken()
                End While
            End If
            Do
                If Accept("IDENTITY") Then
                    ' IDENTITY without (seed, step) keeps DataColumn's defaults of seed 0 and step
                    ' 1, so the first row gets 0 unless LastIdentity is already set. SQL Server
                    ' starts such a column at 1.
                    column.AutoIncrement = True
                    If Accept("(") Then
                        column.AutoIncrementSeed = CLng(ParseValue())
                        Expect(",")
                        column.AutoIncrementStep = CLng(ParseValue())
                        Expect(")")
                    End If
                ElseIf Accept("PRIMARY") Then
                    Expect("KEY")
                    Table.PrimaryKey = {column}
                ElseIf Accept("NOT") Then
                    Expect("NULL")
                    column.AllowDBNull = False
                ElseIf Accept("DEFAULT") Then
                    If Accept("GETDATE") Then
                        Expect("(") : Expect(")")
                        column.ExtendedProperties("Default") = "GETDATE()"
                    Else
                        column.DefaultValue = ParseValue()
                    End If
                ElseIf Not Accept("NULL") Then
                    Exit Do
                End If
            Loop
        End Sub

        Private Shared Function ClrType(ByVal SqlType As String) As Type
            Select Case SqlType.ToLowerInvariant()
                Case "int" : Return GetType(Integer)
                Case "bigint" : Return GetType(Long)
                Case "smallint" : Return GetType(Short)
                Case "tinyint" : Return GetType(Byte)
                Case "bit" : Return GetType(Boolean)
                Case "decimal", "numeric", "money", "smallmoney" : Return GetType(Decimal)
                Case "float" : Return GetType(Double)
                Case "real" : Return GetType(Single)
                Case "datetime", "smalldatetime", "date", "datetime2" : Return GetType(DateTime)
                Case "uniqueidentifier" : Return GetType(Guid)
                Case "varbinary", "binary", "image" : Return GetType(Byte())
                ' Every type name not listed, the character types among them, becomes String, so a
                ' misspelled type is accepted. SQL Server rejects a type name it does not know.
                Case Else : Return GetType(String)
            End Select
        End Function

        ''' <summary>EXEC proc, or a bare proc call, with positional or @name=value arguments.</summary>
        Private Sub RunProcedure()
            ' Any statement whose first word Run does not handle arrives here as a procedure call,
            ' DECLARE, SET and IF included. SQL Server allows a call without EXEC only as the
            ' first statement of a batch.
            If Not Accept("EXEC") Then Accept("EXECUTE")
            Dim name As String = ParseObjectName()
            Dim positional As New List(Of Object)
            Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            If Peek().Kind <> Kind.EndOfText AndAlso Peek().Text <> ";" AndAlso Not IsWord(StatementWords) Then
                Do
                    If Peek().Kind = Kind.Var AndAlso Peek(1).Text = "=" Then
                        Dim argName As String = NextToken().Text.TrimStart("@"c)
                        NextToken()
                        named(argName) = ParseValue()
                    Else
                        positional.Add(ParseValue())
                    End If
                Loop While Accept(",")
            End If
            Results.AddRange(m_oDb.CallProcedure(name, positional, named))
        End Sub

#End Region

    End Class

End Namespace

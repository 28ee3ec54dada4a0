' Stand-in for Microsoft SQL Server: reads T-SQL and writes the SQLite text that does the same.
' It splits a batch into statements, rewrites the T-SQL forms the parts send ([names], dbo.,
' + joining text, 'True'/'False' for bit, CONVERT, PATINDEX, REPLACE, GETDATE, IDENT_CURRENT,
' TOP n, INFORMATION_SCHEMA, scalar user functions) and translates CREATE TABLE.
Imports System.Globalization

Friend Enum TokenKind
    Word
    Name
    Text
    Number
    Variable
    Symbol
    Raw
End Enum

Friend Class Token
    Public Kind As TokenKind
    Public Value As String
    Public Start As Integer
    Public [End] As Integer
    ''' <summary>The word was written with a schema, as in dbo.IIf.</summary>
    Public Qualified As Boolean

    Sub New(kind As TokenKind, value As String)
        Me.Kind = kind
        Me.Value = value
    End Sub

    Function IsWord(ParamArray words As String()) As Boolean
        Return Kind = TokenKind.Word AndAlso words.Any(Function(w) String.Equals(w, Value, StringComparison.OrdinalIgnoreCase))
    End Function

    Function IsSymbol(symbol As String) As Boolean
        Return Kind = TokenKind.Symbol AndAlso Value = symbol
    End Function

    ''' <summary>An identifier, written plain or in brackets.</summary>
    ReadOnly Property IsIdentifier As Boolean
        Get
            Return Kind = TokenKind.Name OrElse (Kind = TokenKind.Word AndAlso Not Keywords.Contains(Value))
        End Get
    End Property

    Function Render() As String
        Select Case Kind
            Case TokenKind.Name : Return """" & Value.Replace("""", """""") & """"
            Case TokenKind.Text : Return "'" & Value.Replace("'", "''") & "'"
            Case TokenKind.Variable : Return Value.ToLowerInvariant()
            Case Else : Return Value
        End Select
    End Function

    ''' <summary>Words that end an operand of + and never name a column.</summary>
    Friend Shared ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "DISTINCT", "TOP", "FROM", "WHERE", "AND", "OR", "NOT", "ON", "AS", "CASE", "WHEN", "THEN",
        "ELSE", "END", "SET", "VALUES", "ORDER", "GROUP", "BY", "HAVING", "IS", "IN", "LIKE", "BETWEEN", "JOIN",
        "INNER", "LEFT", "RIGHT", "OUTER", "FULL", "CROSS", "UNION", "ALL", "INTO", "INSERT", "UPDATE", "DELETE",
        "ESCAPE", "COLLATE", "ASC", "DESC", "EXISTS", "LIMIT", "RETURN", "WITH", "CREATE", "VIEW", "TABLE"}
End Class

''' <summary>A scalar function made by CREATE FUNCTION: its parameters and the expression it returns.</summary>
Friend Class UserFunction
    Public Parameters As New List(Of String)
    Public Body As List(Of Token)
End Class

Friend Class TSql
    ''' <summary>The catalog that INFORMATION_SCHEMA reports.</summary>
    Private ReadOnly Catalog As String
    ''' <summary>Scalar user functions of the catalog, by name.</summary>
    Friend ReadOnly Functions As New Dictionary(Of String, UserFunction)(StringComparer.OrdinalIgnoreCase)

    Sub New(catalog As String)
        Me.Catalog = catalog
    End Sub

    Shared Function Tokenize(sql As String) As List(Of Token)
        Dim tokens As New List(Of Token)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            Dim start As Integer = i
            Dim t As Token
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = "-"c AndAlso At(sql, i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : End While
                Continue While
            ElseIf c = "/"c AndAlso At(sql, i + 1) = "*"c Then
                Dim close As Integer = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(close < 0, sql.Length, close + 2)
                Continue While
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso At(sql, i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                t = New Token(TokenKind.Text, Quoted(sql, i, "'"c))
            ElseIf c = "["c Then
                t = New Token(TokenKind.Name, Quoted(sql, i, "]"c))
            ElseIf c = """"c Then
                t = New Token(TokenKind.Name, Quoted(sql, i, """"c))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(At(sql, i + 1))) Then
                If c = "0"c AndAlso (At(sql, i + 1) = "x"c OrElse At(sql, i + 1) = "X"c) Then
                    i += 2
                    While Uri.IsHexDigit(At(sql, i)) : i += 1 : End While
                    ' An odd count of hex digits, as in 0x1, gives a blob literal that SQLite
                    ' rejects, while SQL Server reads it with a leading zero.
                    t = New Token(TokenKind.Raw, "X'" & sql.Substring(start + 2, i - start - 2) & "'")
                Else
                    While Char.IsDigit(At(sql, i)) OrElse At(sql, i) = "."c : i += 1 : End While
                    If At(sql, i) = "e"c OrElse At(sql, i) = "E"c Then
                        i += 1
                        If At(sql, i) = "+"c OrElse At(sql, i) = "-"c Then i += 1
                        While Char.IsDigit(At(sql, i)) : i += 1 : End While
                    End If
                    t = New Token(TokenKind.Number, sql.Substring(start, i - start))
                End If
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                i += 1
                While Char.IsLetterOrDigit(At(sql, i)) OrElse "_@#$".IndexOf(At(sql, i)) >= 0 : i += 1 : End While
                t = New Token(If(c = "@"c, TokenKind.Variable, TokenKind.Word), sql.Substring(start, i - start))
            Else
                Dim pair As String = sql.Substring(i, Math.Min(2, sql.Length - i))
                Dim two As Boolean = {"<>", "!=", "<=", ">=", "!<", "!>"}.Contains(pair)
                i += If(two, 2, 1)
                t = New Token(TokenKind.Symbol, sql.Substring(start, i - start))
            End If
            t.Start = start
            t.End = i
            tokens.Add(t)
        End While
        Return tokens
    End Function

    Private Shared Function At(s As String, i As Integer) As Char
        Return If(i < s.Length, s(i), ChrW(0))
    End Function

    ''' <summary>Reads a quoted string or name from its opening character; a doubled close stands for one.</summary>
    Private Shared Function Quoted(sql As String, ByRef i As Integer, close As Char) As String
        Dim text As New StringBuilder
        i += 1
        Do
            If i >= sql.Length Then Throw New SqlError(105, "Unclosed quotation mark after the character string '" & text.ToString() & "'.")
            If sql(i) = close Then
                If At(sql, i + 1) <> close Then Exit Do
                i += 1
            End If
            text.Append(sql(i))
            i += 1
        Loop
        i += 1
        Return text.ToString()
    End Function

    ''' <summary>
    ''' Splits a batch into statements, at semicolons and where a statement keyword begins a new
    ''' statement. CREATE VIEW and CREATE FUNCTION take the rest of the batch, as in SQL Server.
    ''' </summary>
    Shared Function Statements(tokens As List(Of Token)) As List(Of List(Of Token))
        Dim all As New List(Of List(Of Token))
        Dim current As New List(Of Token)
        Dim depth As Integer = 0
        For Each t As Token In tokens
            If t.IsSymbol("(") Then depth += 1
            If t.IsSymbol(")") Then depth -= 1
            If depth = 0 AndAlso t.IsSymbol(";") Then
                If current.Count > 0 Then all.Add(current)
                current = New List(Of Token)
                Continue For
            End If
            If depth = 0 AndAlso current.Count > 0 AndAlso StartsStatement(current, t) Then
                all.Add(current)
                current = New List(Of Token)
            End If
            current.Add(t)
        Next
        If current.Count > 0 Then all.Add(current)
        Return all
    End Function

    Private Shared Function StartsStatement(current As List(Of Token), t As Token) As Boolean
        If Not t.IsWord("SELECT", "INSERT", "UPDATE", "DELETE", "SET", "EXEC", "EXECUTE", "CREATE", "DROP", "ALTER", "DECLARE", "USE", "PRINT", "TRUNCATE") Then Return False
        Dim first As Token = current(0)
        If first.IsWord("CREATE", "ALTER") AndAlso current.Count > 1 AndAlso current(1).IsWord("VIEW", "FUNCTION", "PROCEDURE", "PROC") Then Return False
        Dim previous As Token = current(current.Count - 1)
        If t.IsWord("SELECT") Then Return Not (first.IsWord("INSERT") OrElse previous.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT"))
        If t.IsWord("SET") Then Return Not (first.IsWord("UPDATE") AndAlso Not current.Any(Function(x) x.IsWord("SET")))
        Return True
    End Function

    ''' <summary>Index of the parenthesis that closes the one at open.</summary>
    Shared Function Closing(tokens As List(Of Token), open As Integer) As Integer
        Dim depth As Integer = 0
        For i As Integer = open To tokens.Count - 1
            If tokens(i).IsSymbol("(") Then depth += 1
            If tokens(i).IsSymbol(")") Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Throw New SqlError(102, "Incorrect syntax: a parenthesis is not closed.")
    End Function

    ''' <summary>Splits tokens at the commas outside parentheses.</summary>
    Shared Function SplitCommas(tokens As List(Of Token)) As List(Of List(Of Token))
        Dim parts As New List(Of List(Of Token))
        If tokens.Count = 0 Then Return parts
        Dim current As New List(Of Token)
        Dim depth As Integer = 0
        For Each t As Token In tokens
            If t.IsSymbol("(") Then depth += 1
            If t.IsSymbol(")") Then depth -= 1
            If depth = 0 AndAlso t.IsSymbol(",") Then
                parts.Add(current)
                current = New List(Of Token)
            Else
                current.Add(t)
            End If
        Next
        parts.Add(current)
        Return parts
    End Function

    Shared Function Join(tokens As IEnumerable(Of Token)) As String
        Dim text As New StringBuilder
        Dim previous As Token = Nothing
        For Each t As Token In tokens
            If previous IsNot Nothing AndAlso Not previous.IsSymbol(".") AndAlso Not t.IsSymbol(".") Then text.Append(" "c)
            text.Append(t.Render())
            previous = t
        Next
        Return text.ToString()
    End Function

    ''' <summary>The SQLite text of a statement, clause or expression.</summary>
    Function Translate(tokens As List(Of Token)) As String
        Dim level As New List(Of Token)
        Dim i As Integer = 0
        While i < tokens.Count
            Dim t As Token = tokens(i)
            Dim nextToken As Token = If(i + 1 < tokens.Count, tokens(i + 1), Nothing)
            If t.IsSymbol("(") Then
                Dim close As Integer = Closing(tokens, i)
                Dim inner As List(Of Token) = tokens.GetRange(i + 1, close - i - 1)
                Dim callee As Token = If(level.Count > 0, level(level.Count - 1), Nothing)
                If callee IsNot Nothing AndAlso callee.IsIdentifier Then
                    level(level.Count - 1) = Raw(CallText(callee, SplitCommas(inner)))
                Else
                    level.Add(Raw("(" & Translate(inner) & ")"))
                End If
                i = close + 1
            ElseIf t.IsWord("CASE") Then
                Dim depth As Integer = 0, parens As Integer = 0, last As Integer = i
                For last = i To tokens.Count - 1
                    If tokens(last).IsSymbol("(") Then parens += 1
                    If tokens(last).IsSymbol(")") Then parens -= 1
                    If parens = 0 AndAlso tokens(last).IsWord("CASE") Then depth += 1
                    If parens = 0 AndAlso tokens(last).IsWord("END") Then depth -= 1
                    If depth = 0 Then Exit For
                Next
                level.Add(Raw("CASE " & Translate(tokens.GetRange(i + 1, last - i - 1)) & " END"))
                i = last + 1
            ElseIf (t.IsWord("dbo") OrElse (t.Kind = TokenKind.Name AndAlso t.Value.Equals("dbo", StringComparison.OrdinalIgnoreCase))) AndAlso nextToken IsNot Nothing AndAlso nextToken.IsSymbol(".") Then
                ' Only the dbo schema is removed. Any other schema prefix passes through, and
                ' SQLite reads it as the name of an attached database.
                If i + 2 < tokens.Count Then tokens(i + 2).Qualified = True
                i += 2
            ElseIf t.IsWord("INFORMATION_SCHEMA") AndAlso nextToken IsNot Nothing AndAlso nextToken.IsSymbol(".") AndAlso i + 2 < tokens.Count Then
                Dim view As String = tokens(i + 2).Value
                Dim after As Token = If(i + 3 < tokens.Count, tokens(i + 3), Nothing)
                Dim aliased As Boolean = after IsNot Nothing AndAlso (after.IsWord("AS") OrElse after.IsIdentifier)
                level.Add(Raw("(" & SchemaView(view) & ")" & If(aliased, "", " AS " & view)))
                i += 3
            Else
                level.Add(Simple(t))
                i += 1
            End If
        End While
        MoveTop(level)
        Return Join(Concatenate(level))
    End Function

    Private Shared Function Raw(text As String) As Token
        Return New Token(TokenKind.Raw, text)
    End Function

    ''' <summary>Literals and variables whose T-SQL meaning differs from SQLite's.</summary>
    Private Shared Function Simple(t As Token) As Token
        ' Every 'True' or 'False' literal becomes a number, also where SQL Server would keep it as
        ' text, as in SELECT 'True'.
        If t.Kind = TokenKind.Text AndAlso t.Value.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return Raw("1")
        If t.Kind = TokenKind.Text AndAlso t.Value.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return Raw("0")
        If t.Kind = TokenKind.Variable AndAlso t.Value.StartsWith("@@") Then
            Select Case t.Value.ToUpperInvariant()
                Case "@@IDENTITY" : Return Raw("last_insert_rowid()")
                ' changes() counts only rows written by INSERT, UPDATE or DELETE. After a SELECT
                ' this differs from SQL Server, which counts the rows returned.
                Case "@@ROWCOUNT" : Return Raw("changes()")
                ' Always 0, even inside an open transaction, where SQL Server counts the nesting.
                Case "@@TRANCOUNT" : Return Raw("0")
            End Select
        End If
        Return t
    End Function

    ''' <summary>SELECT TOP n becomes LIMIT n at the end of the same query.</summary>
    Private Shared Sub MoveTop(level As List(Of Token))
        ' Only the first TOP of a level moves. Its LIMIT lands after the last query of a UNION and
        ' so limits the whole result, while SQL Server's TOP limits only its own SELECT.
        For i As Integer = 1 To level.Count - 2
            If level(i).IsWord("TOP") AndAlso (level(i - 1).IsWord("SELECT", "DISTINCT", "ALL")) Then
                Dim count As String = level(i + 1).Render()
                level.RemoveRange(i, 2)
                level.Add(New Token(TokenKind.Word, "LIMIT"))
                level.Add(Raw(count))
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' T-SQL's + joins text and adds numbers; SQLite's only adds. Each chain a + b - c that holds
    ''' a + becomes tsql_add calls, which decide by the values.
    ''' </summary>
    Private Shared Function Concatenate(level As List(Of Token)) As List(Of Token)
        Dim result As New List(Of Token)
        Dim i As Integer = 0
        While i < level.Count
            If EndsOperand(level(i)) = False AndAlso Not IsOperandPart(level(i)) Then
                result.Add(level(i))
                i += 1
                Continue While
            End If
            Dim parts As New List(Of List(Of Token)) From {New List(Of Token)}
            Dim operators As New List(Of String)
            While i < level.Count AndAlso (EndsOperand(level(i)) OrElse IsOperandPart(level(i)))
                Dim t As Token = level(i)
                Dim current As List(Of Token) = parts(parts.Count - 1)
                If (t.IsSymbol("+") OrElse t.IsSymbol("-")) AndAlso current.Count > 0 AndAlso EndsOperand(current(current.Count - 1)) Then
                    operators.Add(t.Value)
                    parts.Add(New List(Of Token))
                Else
                    current.Add(t)
                End If
                i += 1
            End While
            If operators.Contains("+") Then
                Dim sum As String = Join(parts(0))
                For k As Integer = 0 To operators.Count - 1
                    sum = If(operators(k) = "+", "tsql_add(" & sum & ", " & Join(parts(k + 1)) & ")", sum & " - " & Join(parts(k + 1)))
                Next
                result.Add(Raw(sum))
            Else
                For k As Integer = 0 To parts.Count - 1
                    result.AddRange(parts(k))
                    If k < operators.Count Then result.Add(New Token(TokenKind.Symbol, operators(k)))
                Next
            End If
        End While
        Return result
    End Function

    Private Shared Function EndsOperand(t As Token) As Boolean
        Select Case t.Kind
            Case TokenKind.Word : Return Not Token.Keywords.Contains(t.Value)
            Case TokenKind.Symbol : Return False
            Case Else : Return True
        End Select
    End Function

    Private Shared Function IsOperandPart(t As Token) As Boolean
        Return t.Kind = TokenKind.Symbol AndAlso "+-*/%.".Contains(t.Value)
    End Function

    ''' <summary>A function call, or any word followed by a parenthesised list.</summary>
    Private Function CallText(callee As Token, args As List(Of List(Of Token))) As String
        Select Case callee.Value.ToUpperInvariant()
            Case "CONVERT" : Return ConvertText(args)
            Case "PATINDEX" : Return "tsql_patindex(" & Translate(args(0)) & ", " & Translate(args(1)) & ")"
            Case "REPLACE" : Return "tsql_replace(" & Translate(args(0)) & ", " & Translate(args(1)) & ", " & Translate(args(2)) & ")"
            Case "GETDATE" : Return "strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime')"
            Case "SCOPE_IDENTITY" : Return "last_insert_rowid()"
            Case "IDENT_CURRENT"
                Dim table As String = Translate(args(0))
                Return "(SELECT coalesce((SELECT seq FROM sqlite_sequence WHERE name = " & table & " COLLATE NOCASE), 1) FROM sqlite_master WHERE type = 'table' AND name = " & table & " COLLATE NOCASE)"
        End Select
        Dim f As UserFunction = Nothing
        ' User functions are expanded inline: each use of a parameter is replaced by the
        ' argument's text. An argument is therefore evaluated once per use, where SQL Server
        ' evaluates it once per call.
        If callee.Qualified AndAlso Functions.TryGetValue(callee.Value, f) Then
            If args.Count <> f.Parameters.Count Then Throw New SqlError(313, "An insufficient number of arguments were supplied for the procedure or function dbo." & callee.Value & ".")
            Dim body As New List(Of Token)
            For Each t As Token In f.Body
                Dim k As Integer = If(t.Kind = TokenKind.Variable, f.Parameters.FindIndex(Function(p) p.Equals(t.Value, StringComparison.OrdinalIgnoreCase)), -1)
                body.Add(If(k >= 0, Raw("(" & Translate(args(k)) & ")"), t))
            Next
            Return "(" & Translate(body) & ")"
        End If
        Return callee.Render() & "(" & String.Join(", ", args.Select(Function(a) Translate(a))) & ")"
    End Function

    ''' <summary>CONVERT(type, value[, style]) for the text, date and number types.</summary>
    Private Function ConvertText(args As List(Of List(Of Token))) As String
        Dim type As String = args(0)(0).Value.ToLowerInvariant()
        Dim size As Token = args(0).FirstOrDefault(Function(t) t.Kind = TokenKind.Number OrElse t.IsWord("max"))
        Dim value As String = Translate(args(1))
        Select Case type
            ' The style argument is ignored for text types, so CONVERT(varchar, date, 103) keeps
            ' the stored form. Also, char(n) is not padded with spaces as SQL Server pads it.
            Case "nvarchar", "varchar", "nchar", "char"
                If size IsNot Nothing AndAlso size.IsWord("max") Then Return "CAST(" & value & " AS TEXT)"
                Return "substr(CAST(" & value & " AS TEXT), 1, " & If(size Is Nothing, "30", size.Value) & ")"
            Case "datetime", "smalldatetime", "datetime2", "date"
                Return "tsql_datetime(" & value & ", " & If(args.Count > 2, Translate(args(2)), "NULL") & ")"
            Case "int", "bigint", "smallint", "tinyint", "bit"
                ' SQLite keeps the leading digits of text such as '12ab' where SQL Server fails.
                ' bit is not reduced to 0 or 1, so CONVERT(bit, 5) gives 5 instead of 1.
                Return "CAST(" & value & " AS INTEGER)"
            Case "float", "real", "decimal", "numeric", "money"
                ' Exact types such as decimal and money become floating point here, so their scale
                ' is lost.
                Return "CAST(" & value & " AS REAL)"
        End Select
        Throw New SqlError(243, "Type " & type & " is not a defined system type.")
    End Function

    ''' <summary>The views INFORMATION_SCHEMA.TABLES and INFORMATION_SCHEMA.VIEWS over sqlite_master.</summary>
    Private Function SchemaView(view As String) As String
        Dim catalogText As String = "'" & Catalog.Replace("'", "''") & "'"
        Select Case view.ToUpperInvariant()
            Case "TABLES"
                Return "SELECT " & catalogText & " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, " &
                       "CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sqlite_master " &
                       "WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite!_%' ESCAPE '!' AND name NOT LIKE '!_!_%' ESCAPE '!'"
            Case "VIEWS"
                Return "SELECT " & catalogText & " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name AS TABLE_NAME, " &
                       "coalesce(o.definition, m.sql) AS VIEW_DEFINITION, 'NONE' AS CHECK_OPTION, 'NO' AS IS_UPDATABLE " &
                       "FROM sqlite_master m LEFT JOIN __objects o ON o.name = m.name AND o.type = 'V' WHERE m.type = 'view'"
        End Select
        Throw New SqlError(208, "Invalid object name 'INFORMATION_SCHEMA." & view & "'.")
    End Function

    ''' <summary>The table name of "[dbo.]name" at tokens(i); i moves past it.</summary>
    Shared Function ObjectName(tokens As List(Of Token), ByRef i As Integer) As String
        While i + 1 < tokens.Count AndAlso tokens(i + 1).IsSymbol(".")
            i += 2
        End While
        i += 1
        Return tokens(i - 1).Value
    End Function

    ''' <summary>
    ''' CREATE TABLE in SQLite terms. An IDENTITY column becomes INTEGER PRIMARY KEY AUTOINCREMENT
    ''' (its SQL Server type is returned in identityType), text columns compare without case,
    ''' and CLUSTERED, WITH (...) and ON [filegroup] are dropped.
    ''' </summary>
    Function CreateTable(tokens As List(Of Token), ByRef table As String, ByRef identity As String, ByRef identityType As String) As String
        Dim i As Integer = 2
        table = ObjectName(tokens, i)
        Dim close As Integer = Closing(tokens, i)
        Dim definitions As New List(Of String)
        Dim keys As New List(Of String)
        identity = Nothing
        For Each item As List(Of Token) In SplitCommas(tokens.GetRange(i + 1, close - i - 1))
            Dim k As Integer = 0
            If item(0).IsWord("CONSTRAINT") Then k = 2
            If item(k).IsWord("PRIMARY", "UNIQUE") Then
                Dim open As Integer = item.FindIndex(Function(t) t.IsSymbol("("))
                Dim names As List(Of String) = item.GetRange(open + 1, Closing(item, open) - open - 1).Where(Function(t) t.IsIdentifier).Select(Function(t) t.Render()).ToList()
                keys.Add(If(item(k).IsWord("UNIQUE"), "UNIQUE", "PRIMARY KEY") & " (" & String.Join(", ", names) & ")")
                Continue For
            End If
            If Not item(0).IsIdentifier Then Throw New SqlError(102, "Incorrect syntax near '" & item(0).Value & "' in CREATE TABLE.")
            Dim column As String = item(0).Render()
            Dim type As String = item(1).Value
            k = 2
            If k < item.Count AndAlso item(k).IsSymbol("(") Then
                Dim shut As Integer = Closing(item, k)
                ' SQLite takes numbers only there: nvarchar(max) is declared plain nvarchar.
                If item(k + 1).Kind = TokenKind.Number Then type &= "(" & String.Join(",", item.GetRange(k + 1, shut - k - 1).Select(Function(t) t.Value)) & ")"
                k = shut + 1
            End If
            ' COLLATE NOCASE folds only ASCII letters, so accented letters still compare by case,
            ' unlike SQL Server's case-insensitive collations.
            Dim text As Boolean = {"char", "text", "xml"}.Any(Function(s) type.ToLowerInvariant().Contains(s))
            Dim options As New StringBuilder
            Dim isIdentity As Boolean = False
            While k < item.Count
                Dim t As Token = item(k)
                If t.IsWord("IDENTITY") Then
                    isIdentity = True
                    ' The seed and increment of IDENTITY(seed, increment) are skipped, so the
                    ' column always counts from 1 in steps of 1 under SQLite's AUTOINCREMENT.
                    If k + 1 < item.Count AndAlso item(k + 1).IsSymbol("(") Then k = Closing(item, k + 1)
                ElseIf t.IsWord("NOT") Then
                    options.Append(" NOT NULL")
                    k += 1
                ElseIf t.IsWord("DEFAULT") Then
                    Dim last As Integer = k + 1
                    If item(last).IsSymbol("(") Then
                        last = Closing(item, last)
                    ElseIf last + 1 < item.Count AndAlso item(last + 1).IsSymbol("(") Then
                        last = Closing(item, last + 1)
                    End If
                    options.Append(" DEFAULT (" & Translate(item.GetRange(k + 1, last - k)) & ")")
                    k = last
                ElseIf t.IsWord("CONSTRAINT", "COLLATE") Then
                    ' Only a collation name holding _CS_ keeps case. A binary collation still gets
                    ' NOCASE, unlike SQL Server, and the collation name itself is dropped.
                    If t.IsWord("COLLATE") AndAlso item(k + 1).Value.ToUpperInvariant().Contains("_CS_") Then text = False
                    k += 1
                ElseIf t.IsWord("PRIMARY") Then
                    options.Append(" PRIMARY KEY")
                    k += 1
                ElseIf t.IsWord("UNIQUE") Then
                    options.Append(" UNIQUE")
                ElseIf Not t.IsWord("NULL", "CLUSTERED", "NONCLUSTERED", "ASC", "DESC", "ROWGUIDCOL") Then
                    Throw New SqlError(102, "Incorrect syntax near '" & t.Value & "' in CREATE TABLE.")
                End If
                k += 1
            End While
            If isIdentity Then
                identity = item(0).Value
                identityType = type.ToLowerInvariant()
                definitions.Add(column & " INTEGER PRIMARY KEY AUTOINCREMENT")
            Else
                definitions.Add(column & " " & type & options.ToString() & If(text, " COLLATE NOCASE", ""))
            End If
        Next
        Dim identityKey As String = If(identity Is Nothing, Nothing, "PRIMARY KEY (" & New Token(TokenKind.Name, identity).Render() & ")")
        definitions.AddRange(keys.Where(Function(key) Not String.Equals(key, identityKey, StringComparison.OrdinalIgnoreCase)))
        Return "CREATE TABLE " & New Token(TokenKind.Name, table).Render() & " (" & String.Join(", ", definitions) & ")"
    End Function

    ''' <summary>Reads CREATE FUNCTION [dbo.]name (@a type, ...) RETURNS type AS [BEGIN] RETURN expr [END].</summary>
    Shared Function ParseFunction(tokens As List(Of Token), ByRef name As String) As UserFunction
        Dim i As Integer = 2
        name = ObjectName(tokens, i)
        Dim f As New UserFunction
        Dim close As Integer = Closing(tokens, i)
        f.Parameters.AddRange(SplitCommas(tokens.GetRange(i + 1, close - i - 1)).Select(Function(p) p(0).Value))
        Dim start As Integer = tokens.FindIndex(close, Function(t) t.IsWord("RETURN"))
        If start < 0 Then Throw New SqlError(50000, "The SQL Server stand-in takes only scalar functions made of one RETURN expression.")
        Dim last As Integer = tokens.Count
        If tokens.Skip(close).Take(start - close).Any(Function(t) t.IsWord("BEGIN")) Then last = tokens.FindLastIndex(Function(t) t.IsWord("END"))
        f.Body = tokens.GetRange(start + 1, last - start - 1)
        Return f
    End Function
End Class

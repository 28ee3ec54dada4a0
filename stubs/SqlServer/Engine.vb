' Stand-in for Microsoft SQL Server: one connection's catalog, a SQLite file. It carries out a
' T-SQL batch statement by statement and gives back each statement's rows with the SQL Server
' types of the declared columns. The table __objects keeps what SQLite cannot: the text of
' views and functions (sp_helptext, INFORMATION_SCHEMA.VIEWS) and the declared type of each
' IDENTITY column, which SQLite must declare INTEGER.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Carries out each statement of a batch on a SQLite file and reports result columns under SQL
''' Server type names, but narrows types where SQL Server keeps them exact. Decimal, numeric and
''' money come back as float. Every date type comes back as datetime. Every character type and
''' uniqueidentifier comes back as nvarchar. Only sp_helptext and the two sp_tablecollations
''' procedures can be executed. A SQLite failure other than a missing table or column surfaces as
''' error 50000 with SQLite's own text, not SQL Server's error number and message.
''' </summary>
Friend Class Engine
    Implements IDisposable

    Friend ReadOnly Catalog As String
    Private ReadOnly Db As SqliteConnection
    Private ReadOnly Sql As TSql
    ''' <summary>SET FMTONLY ON: queries return their columns only and other statements do nothing.</summary>
    Private FmtOnly As Boolean
    ''' <summary>SET NO_BROWSETABLE ON: result sets carry their base tables and key columns.</summary>
    Private BrowseInfo As Boolean
    ''' <summary>The table named by the last "insert bulk", which the next bulk load fills.</summary>
    Private BulkTable As String

    Sub New(catalog As String, file As String)
        Me.Catalog = catalog
        Sql = New TSql(catalog)
        Db = New SqliteConnection("Data Source=" & file)
        Db.Open()
        NonQuery("CREATE TABLE IF NOT EXISTS __objects (name TEXT PRIMARY KEY COLLATE NOCASE, type TEXT, definition TEXT)")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Db.Dispose()
    End Sub

    ''' <summary>The session options go back to their defaults when the client resets a pooled connection.</summary>
    Sub Reset()
        FmtOnly = False
        BrowseInfo = False
        BulkTable = Nothing
    End Sub

    ''' <summary>Runs a batch; results gets one entry per statement until one fails with a SqlError.</summary>
    Sub Execute(batch As String, parameters As Dictionary(Of String, Object), results As List(Of Result))
        Try
            LoadFunctions()
            For Each statement As List(Of Token) In TSql.Statements(TSql.Tokenize(batch))
                Dim result As Result = Run(statement, batch, parameters)
                If result IsNot Nothing Then results.Add(result)
            Next
        Catch ex As SqlError
            Throw
        Catch ex As Exception
            Dim message As String = ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last()
            Dim missing As Match = Regex.Match(message, "^no such (table|column): (?:\w+\.)?(.*)$")
            If missing.Success AndAlso missing.Groups(1).Value = "table" Then Throw New SqlError(208, "Invalid object name '" & missing.Groups(2).Value & "'.")
            If missing.Success Then Throw New SqlError(207, "Invalid column name '" & missing.Groups(2).Value & "'.")
            Throw New SqlError(50000, message)
        End Try
    End Sub

    Private Function Run(statement As List(Of Token), batch As String, parameters As Dictionary(Of String, Object)) As Result
        Dim first As Token = statement(0)
        Dim second As Token = If(statement.Count > 1, statement(1), first)
        If first.IsWord("SET") Then
            Dim setting As Boolean = statement.Count > 2 AndAlso statement(2).IsWord("ON")
            If second.IsWord("FMTONLY") Then FmtOnly = setting
            If second.IsWord("NO_BROWSETABLE") Then BrowseInfo = setting
            Return Nothing
        End If
        If first.IsWord("EXEC", "EXECUTE") Then Return Procedure(statement, parameters)
        ' EXEC is handled before this check, so under FMTONLY a system procedure still returns its
        ' rows, where SQL Server returns only the columns.
        If FmtOnly AndAlso Not first.IsWord("SELECT") Then Return New Result
        If first.IsWord("CREATE") AndAlso second.IsWord("TABLE") Then
            Dim table As String = Nothing, identity As String = Nothing, identityType As String = Nothing
            NonQuery(Sql.CreateTable(statement, table, identity, identityType))
            If identity IsNot Nothing Then NonQuery("INSERT OR REPLACE INTO __objects VALUES (@name, 'ID', @type)", table & "." & identity, identityType)
            Return New Result
        End If
        If first.IsWord("CREATE") AndAlso second.IsWord("VIEW", "FUNCTION") Then
            Dim name As String = Nothing
            Dim definition As String = batch.Substring(first.Start, statement(statement.Count - 1).End - first.Start)
            If second.IsWord("FUNCTION") Then
                Dim f As UserFunction = TSql.ParseFunction(statement, name)
                Sql.Functions(name) = f
            Else
                Dim i As Integer = 2
                name = TSql.ObjectName(statement, i)
                Dim body As Integer = statement.FindIndex(i, Function(t) t.IsWord("AS"))
                NonQuery("CREATE VIEW " & New Token(TokenKind.Name, name).Render() & " " & Sql.Translate(statement.GetRange(i, body - i)) &
                         " AS " & Sql.Translate(statement.GetRange(body + 1, statement.Count - body - 1)))
            End If
            NonQuery("INSERT OR REPLACE INTO __objects VALUES (@name, @type, @definition)", name, If(second.IsWord("VIEW"), "V", "FN"), definition)
            Return New Result
        End If
        If first.IsWord("INSERT") AndAlso second.IsWord("BULK") Then
            Dim i As Integer = 2
            BulkTable = TSql.ObjectName(statement, i)
            Return New Result
        End If
        Dim command As Integer = If(first.IsWord("INSERT"), &HC3, If(first.IsWord("UPDATE"), &HC5, If(first.IsWord("DELETE"), &HC4, &HC1)))
        Return Query(Sql.Translate(statement), parameters, command)
    End Function

    ''' <summary>Scalar functions made by CREATE FUNCTION, read afresh for every batch.</summary>
    Private Sub LoadFunctions()
        Sql.Functions.Clear()
        Using command As New SqliteCommand("SELECT definition FROM __objects WHERE type = 'FN'", Db), reader As SqliteDataReader = command.ExecuteReader()
            While reader.Read()
                Dim name As String = Nothing
                Dim f As UserFunction = TSql.ParseFunction(TSql.Tokenize(reader.GetString(0)), name)
                Sql.Functions(name) = f
            End While
        End Using
    End Sub

    Private Sub NonQuery(text As String, ParamArray values As Object())
        Using command As New SqliteCommand(text, Db)
            Dim names As MatchCollection = Regex.Matches(text, "@\w+")
            For i As Integer = 0 To values.Length - 1
                command.Parameters.Add(New SqliteParameter(names(i).Value, values(i)))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A value from the client as SQLite keeps it: bit as 1/0, dates as text in the stored form.</summary>
    Private Shared Function Bindable(value As Object) As Object
        If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
        If TypeOf value Is DateTime Then Return DateText(CDate(value))
        ' A decimal is bound as a Double, so digits beyond a Double's precision are lost, unlike
        ' SQL Server, which keeps decimal values exact.
        If TypeOf value Is Decimal Then Return CDbl(value)
        If TypeOf value Is Guid Then Return value.ToString()
        Return value
    End Function

    Private Function Query(text As String, parameters As Dictionary(Of String, Object), command As Integer) As Result
        Using sqlite As New SqliteCommand(text, Db)
            For Each p As KeyValuePair(Of String, Object) In parameters
                sqlite.Parameters.Add(New SqliteParameter(p.Key, Bindable(p.Value)))
            Next
            Using reader As SqliteDataReader = sqlite.ExecuteReader(If(FmtOnly, CommandBehavior.SchemaOnly, CommandBehavior.Default))
                If reader.FieldCount = 0 Then Return New Result With {.Count = reader.RecordsAffected, .Command = command}
                Dim result As New Result With {.Command = &HC1, .Browse = BrowseInfo}
                Dim schema As DataTable = reader.GetSchemaTable()
                While Not FmtOnly AndAlso reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    For i As Integer = 0 To values.Length - 1
                        values(i) = RawValue(reader, i)
                    Next
                    result.Rows.Add(values)
                End While
                result.Columns = New List(Of Column)
                For i As Integer = 0 To reader.FieldCount - 1
                    Dim c As Column = Describe(reader, schema.Rows(i), result, i)
                    result.Columns.Add(c)
                    For Each row As Object() In result.Rows
                        row(i) = Coerce(row(i), c.Type)
                    Next
                Next
                If Not FmtOnly Then result.Count = result.Rows.Count
                Return result
            End Using
        End Using
    End Function

    Private Shared Function RawValue(reader As SqliteDataReader, i As Integer) As Object
        If reader.IsDBNull(i) Then Return DBNull.Value
        Try
            Return reader.GetValue(i)
        Catch ex As FormatException
            ' A date column holding text that is not in the stored form.
            Return reader.GetString(i)
        End Try
    End Function

    ''' <summary>The SQL Server column for result column i: from the declared type, or from the values of an expression.</summary>
    Private Function Describe(reader As SqliteDataReader, schema As DataRow, result As Result, i As Integer) As Column
        Dim c As New Column With {.Name = reader.GetName(i)}
        Dim declared As String = reader.GetDataTypeName(i).ToLowerInvariant()
        Dim table As String = If(TypeOf schema("BaseTableName") Is String, CStr(schema("BaseTableName")), "")
        ' SQLite names an unnamed expression by its text; SQL Server leaves it without a name.
        If table = "" AndAlso Not Regex.IsMatch(c.Name, "^[^\d\W][\w@#$]*$") Then c.Name = ""
        If table <> "" Then
            c.BaseName = CStr(schema("BaseColumnName"))
            c.Nullable = CBool(schema("AllowDBNull"))
            c.Key = CBool(schema("IsKey"))
            c.Identity = CBool(schema("IsAutoIncrement"))
            If c.Identity Then declared = If(Lookup(table & "." & c.BaseName), "bigint")
            c.Table = result.Tables.FindIndex(Function(t) t.Equals(table, StringComparison.OrdinalIgnoreCase)) + 1
            If c.Table = 0 Then
                result.Tables.Add(table)
                c.Table = result.Tables.Count
            End If
        End If
        Dim size As String = Regex.Match(declared, "\((\w+)").Groups(1).Value
        Select Case Regex.Match(declared, "^\w*").Value
            Case "bit", "tinyint", "smallint", "int", "bigint", "float", "real"
                c.Type = Regex.Match(declared, "^\w*").Value
            Case "integer"
                c.Type = "bigint"
            Case "datetime", "smalldatetime", "datetime2", "date"
                c.Type = "datetime"
            Case "decimal", "numeric", "money", "smallmoney"
                c.Type = "float"
            Case "nvarchar", "varchar", "nchar", "char"
                c.Type = "nvarchar"
                ' char and nchar become variable-length nvarchar here, so values are not padded
                ' with blanks to the declared length as SQL Server pads them.
                If IsNumeric(size) AndAlso CInt(size) <= 4000 Then c.Length = CInt(size)
            Case "ntext", "text", "xml", "uniqueidentifier"
                ' A uniqueidentifier comes back as its text, where SQL Server returns a Guid.
                c.Type = "nvarchar"
            Case "varbinary", "binary", "image"
                c.Type = "varbinary"
            Case Else
                Dim values As List(Of Object) = result.Rows.Select(Function(r) r(i)).Where(Function(v) v IsNot DBNull.Value).ToList()
                c.Type = If(values.Any(Function(v) TypeOf v Is String), "nvarchar",
                         If(values.Any(Function(v) TypeOf v Is Double), "float",
                         If(values.Any(Function(v) TypeOf v Is Byte()), "varbinary",
                         If(values.Count > 0, "bigint", "int"))))
        End Select
        If c.Type = "nvarchar" AndAlso result.Rows.Any(Function(r) TypeOf r(i) Is String AndAlso CStr(r(i)).Length > c.Length) Then c.Length = -1
        Return c
    End Function

    ''' <summary>A value turned into the .NET type of its column; a value the type cannot hold becomes NULL.</summary>
    Private Shared Function Coerce(value As Object, type As String) As Object
        If value Is DBNull.Value Then Return value
        Try
            Select Case type
                Case "bigint" : Return CLng(value)
                Case "int" : Return CInt(value)
                Case "smallint" : Return CShort(value)
                Case "tinyint" : Return CByte(value)
                Case "bit"
                    If TypeOf value Is String Then Return CStr(value).Equals("true", StringComparison.OrdinalIgnoreCase) OrElse CStr(value) = "1"
                    Return CBool(value)
                Case "float", "real" : Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
                Case "datetime"
                    If TypeOf value Is DateTime Then Return value
                    Return ParseDate(CStr(value), 0)
                Case "varbinary"
                    If TypeOf value Is Byte() Then Return value
                    Return Encoding.UTF8.GetBytes(CStr(value))
                Case Else
                    If TypeOf value Is Byte() Then Return Encoding.UTF8.GetString(CType(value, Byte()))
                    If TypeOf value Is DateTime Then Return DateText(CDate(value))
                    Return Convert.ToString(value, CultureInfo.InvariantCulture)
            End Select
        Catch ex As Exception
            ' SQL Server rejects such a value when it is stored, so it never reads one back;
            ' SQLite keeps any value in any column, and this stub turns it into NULL instead of
            ' raising an error.
            Return DBNull.Value
        End Try
    End Function

    Private Function Lookup(name As String) As String
        Using command As New SqliteCommand("SELECT definition FROM __objects WHERE name = @name", Db)
            command.Parameters.Add(New SqliteParameter("@name", name))
            Dim value As Object = command.ExecuteScalar()
            Return If(value Is Nothing OrElse value Is DBNull.Value, Nothing, CStr(value))
        End Using
    End Function

    ''' <summary>EXEC of the system procedures that the client and the parts call.</summary>
    Private Function Procedure(statement As List(Of Token), parameters As Dictionary(Of String, Object)) As Result
        Dim k As Integer = 1
        Dim name As String = ""
        While k < statement.Count AndAlso (statement(k).IsSymbol(".") OrElse statement(k).Kind = TokenKind.Word OrElse statement(k).Kind = TokenKind.Name)
            If Not statement(k).IsSymbol(".") Then name = statement(k).Value
            k += 1
        End While
        Dim args As New List(Of String)
        For Each arg As List(Of Token) In TSql.SplitCommas(statement.GetRange(k, statement.Count - k))
            Dim value As Object = Nothing
            If arg(0).Kind = TokenKind.Variable Then parameters.TryGetValue(arg(0).Value.ToLowerInvariant(), value) Else value = arg(0).Value
            ' The object name may come as [dbo].[Name]; its last part is the name.
            args.Add(TSql.Tokenize(CStr(value)).Last(Function(t) t.Kind <> TokenKind.Symbol).Value)
        Next
        Dim result As New Result With {.Command = &HC1, .Columns = New List(Of Column)}
        Select Case name.ToLowerInvariant()
            Case "sp_helptext"
                Dim definition As String = Nothing
                Using command As New SqliteCommand("SELECT definition FROM __objects WHERE name = @name AND type IN ('V', 'FN')", Db)
                    command.Parameters.Add(New SqliteParameter("@name", args(0)))
                    definition = TryCast(command.ExecuteScalar(), String)
                End Using
                If definition Is Nothing Then Throw New SqlError(15009, "The object '" & args(0) & "' does not exist in database '" & Catalog & "' or is invalid for this operation.")
                result.Columns.Add(New Column With {.Name = "Text", .Type = "nvarchar", .Length = 255})
                For Each line As Match In Regex.Matches(definition, "[^\n]{1,255}\n?|\n")
                    result.Rows.Add({line.Value})
                Next
            Case "sp_tablecollations_100", "sp_tablecollations_90"
                result.Columns.Add(New Column With {.Name = "colid", .Type = "int"})
                result.Columns.Add(New Column With {.Name = "name", .Type = "nvarchar", .Length = 128})
                result.Columns.Add(New Column With {.Name = "tds_collation", .Type = "varbinary"})
                result.Columns.Add(New Column With {.Name = "collation_name", .Type = "nvarchar", .Length = 128})
                Using command As New SqliteCommand("PRAGMA table_info(" & New Token(TokenKind.Name, args(0)).Render() & ")", Db), reader As SqliteDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' Both collation columns are NULL for every column here; SQL Server fills
                        ' them for character columns.
                        result.Rows.Add({CInt(reader.GetInt64(0)) + 1, reader.GetString(1), DBNull.Value, DBNull.Value})
                    End While
                End Using
                If result.Rows.Count = 0 Then Throw New SqlError(208, "Invalid object name '" & args(0) & "'.")
            Case Else
                Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
        End Select
        result.Count = result.Rows.Count
        Return result
    End Function

    ''' <summary>Inserts the rows of a bulk load into the table of the preceding "insert bulk".</summary>
    Function BulkInsert(columns As List(Of String), rows As List(Of Object())) As Long
        If BulkTable Is Nothing Then Throw New SqlError(4861, "A bulk load came without an insert bulk statement.")
        Dim text As String = "INSERT INTO " & New Token(TokenKind.Name, BulkTable).Render() &
                             " (" & String.Join(", ", columns.Select(Function(c) New Token(TokenKind.Name, c).Render())) & ") VALUES (" &
                             String.Join(", ", columns.Select(Function(c, i) "@p" & i)) & ")"
        BulkTable = Nothing
        Try
            Using transaction As SqliteTransaction = Db.BeginTransaction(), command As New SqliteCommand(text, Db, transaction)
                For Each row As Object() In rows
                    command.Parameters.Clear()
                    For i As Integer = 0 To row.Length - 1
                        command.Parameters.Add(New SqliteParameter("@p" & i, Bindable(row(i))))
                    Next
                    command.ExecuteNonQuery()
                Next
                transaction.Commit()
            End Using
        Catch ex As SqliteException
            Throw New SqlError(50000, ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last())
        End Try
        Return rows.Count
    End Function

End Class

' Stand-in for Microsoft's Jet OLE DB provider ("Microsoft.Jet.OLEDB.4.0" through System.Data.OleDb),
' which Mono does not have: its OleDbConnection.Open throws NotImplementedException and its finalizer
' throws too, ending the process. Declared in source, these classes take the place of the referenced
' ones. The connection opens its Data Source file (an .mdb path) as a SQLite database through
' Mono.Data.Sqlite, and commands rewrite the Jet SQL the parts send into SQLite's.
' Only the members the parts call are carried; members a base class requires but no part calls
' throw NotSupportedException.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' A Jet connection over the SQLite file named by Data Source. It keeps Component's finalizer,
    ''' which does not throw.
    ''' </summary>
    Public Class OleDbConnection
        Inherits DbConnection

        Friend Sqlite As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetPlus))
            SqliteFunction.RegisterFunction(GetType(JetIsNull))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String

        ''' <summary>The Data Source path, with "\" read as "/".</summary>
        Public Overrides ReadOnly Property DataSource As String
            Get
                Dim builder As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
                Return CStr(builder("Data Source")).Replace("\"c, "/"c)
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, Sqlite.State)
            End Get
        End Property

        ''' <summary>As with Jet, a missing file fails rather than becoming an empty database.</summary>
        Public Overrides Sub Open()
            Sqlite = New SqliteConnection("Data Source=" & DataSource & ";FailIfMissing=True")
            Sqlite.Open()
        End Sub

        Public Overrides Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Overrides ReadOnly Property Database As String
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Throw New NotSupportedException()
        End Function
    End Class

    ''' <summary>
    ''' Jet SQL run on the connection's SQLite database. A query is read in full when it runs, so an
    ''' open reader never holds the database.
    ''' </summary>
    Public Class OleDbCommand
        Inherits DbCommand

        Private ReadOnly statement As New SqliteCommand()

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
            Parameters = New OleDbParameterCollection(statement.Parameters)
        End Sub

        Public Overrides Property CommandText As String
        Public Shadows Property Connection As OleDbConnection
        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
        Public Overrides Property CommandTimeout As Integer
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbTransaction As DbTransaction

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
            Set(ByVal value As DbConnection)
                Connection = DirectCast(value, OleDbConnection)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return statement.Parameters
            End Get
        End Property

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Load())
        End Function

        ''' <summary>What DbDataAdapter.Fill reads.</summary>
        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return Load().CreateDataReader()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub Prepare()
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Cancel()
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Throw New NotSupportedException()
        End Function

        Private Function Prepared() As SqliteCommand
            statement.Connection = Connection.Sqlite
            statement.CommandText = JetSql.ToSqlite(CommandText)
            Return statement
        End Function

        ''' <summary>
        ''' The result as a table with Jet's column types (JetSql.JetType). A column name the result
        ''' repeats becomes Table.Column, as Jet names it. A column with no declared type (an
        ''' expression) takes the type of its first value that is not Null.
        ''' </summary>
        Private Function Load() As DataTable
            Dim table As New DataTable()
            Using reader As SqliteDataReader = Prepared().ExecuteReader()
                Dim names As New List(Of String)
                Dim types As New List(Of Type)
                For column As Integer = 0 To reader.FieldCount - 1
                    names.Add(reader.GetName(column))
                    types.Add(JetSql.JetType(reader.GetDataTypeName(column)))
                Next
                Dim schema As DataTable = If(names.Distinct(StringComparer.OrdinalIgnoreCase).Count() < names.Count, reader.GetSchemaTable(), Nothing)
                Dim rows As New List(Of Object())
                Do While reader.Read()
                    Dim values(names.Count - 1) As Object
                    reader.GetValues(values)
                    rows.Add(values)
                Loop
                For column As Integer = 0 To names.Count - 1
                    Dim name As String = names(column), index As Integer = column
                    If names.Where(Function(other) String.Equals(other, name, StringComparison.OrdinalIgnoreCase)).Count() > 1 Then
                        name = schema.Rows(index)("BaseTableName").ToString() & "." & name
                    End If
                    Dim first As Object = rows.Select(Function(row) row(index)).FirstOrDefault(Function(value) Not TypeOf value Is DBNull)
                    table.Columns.Add(name, If(types(index), If(first Is Nothing, GetType(String), first.GetType())))
                Next
                For Each values As Object() In rows
                    table.Rows.Add(values)
                Next
            End Using
            Return table
        End Function
    End Class

    ''' <summary>
    ''' Jet binds parameters by position whatever their names, so a value is bound to the next "?"
    ''' (or @name) of the SQL and its name is dropped.
    ''' </summary>
    Public Class OleDbParameterCollection
        Private ReadOnly list As DbParameterCollection

        Friend Sub New(ByVal list As DbParameterCollection)
            Me.list = list
        End Sub

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As DbParameter
            Dim parameter As New SqliteParameter() With {.Value = value}
            list.Add(parameter)
            Return parameter
        End Function
    End Class

    ''' <summary>The rows of a query, already read in full by OleDbCommand.</summary>
    Public Class OleDbDataReader
        Private ReadOnly rows As DataTableReader

        Friend Sub New(ByVal table As DataTable)
            rows = table.CreateDataReader()
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return rows.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return rows(name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return rows.Read()
        End Function

        Public Sub Close()
            rows.Close()
        End Sub
    End Class

    ''' <summary>Fills from an OleDbCommand; a connection given as a string is the adapter's own.</summary>
    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.New(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub
    End Class

    ''' <summary>The parts create one over an adapter and never ask it for a command or call Update.</summary>
    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub
    End Class

    ''' <summary>Jet SQL rewritten for SQLite, and Jet's column types.</summary>
    Friend Module JetSql
        ''' <summary>One token with the blanks before it: a 'text', [name], #date#, name or @name, number or symbol.</summary>
        Private ReadOnly Tokens As New Regex("\s*('(?:[^']|'')*'|\[[^\]]*\]|#[^#]*#|@?[^\W\d]\w*|\d+(?:\.\d+)?|<>|<=|>=|\S)")

        ''' <summary>Words that end an operand of +.</summary>
        Private ReadOnly Keywords As New HashSet(Of String)(
            "SELECT FROM WHERE AND OR NOT AS ON SET BY ORDER GROUP HAVING IS LIKE IN BETWEEN JOIN INNER LEFT RIGHT OUTER VALUES INTO UPDATE INSERT DELETE DISTINCT ASC DESC CASE WHEN THEN ELSE END".Split(" "c),
            StringComparer.OrdinalIgnoreCase)

        ''' <summary>The .NET type of a column by its declared type (the name before any "("); Jet's Long is 32-bit.</summary>
        Private ReadOnly JetTypes As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase) From {
            {"BIT", GetType(Boolean)}, {"YESNO", GetType(Boolean)}, {"BOOLEAN", GetType(Boolean)},
            {"DATETIME", GetType(Date)}, {"DATE", GetType(Date)}, {"SMALLDATETIME", GetType(Date)},
            {"INTEGER", GetType(Integer)}, {"INT", GetType(Integer)}, {"LONG", GetType(Integer)}, {"COUNTER", GetType(Integer)},
            {"SMALLINT", GetType(Short)}, {"BIGINT", GetType(Long)},
            {"TEXT", GetType(String)}, {"MEMO", GetType(String)}, {"VARCHAR", GetType(String)}, {"NVARCHAR", GetType(String)}, {"NTEXT", GetType(String)},
            {"DOUBLE", GetType(Double)}, {"FLOAT", GetType(Double)}, {"CURRENCY", GetType(Decimal)}, {"DECIMAL", GetType(Decimal)}}

        ''' <summary>Nothing when the declared type is not in JetTypes, as for an expression.</summary>
        Function JetType(ByVal declared As String) As Type
            Dim type As Type = Nothing
            JetTypes.TryGetValue(If(declared, "").Split("("c)(0).Trim(), type)
            Return type
        End Function

        Function ToSqlite(ByVal sql As String) As String
            Dim parts As List(Of String) = Tokens.Matches(sql).Cast(Of Match)().Select(Function(m) Translate(m.Value)).ToList()
            JoinPlus(parts)
            Return String.Concat(parts)
        End Function

        ''' <summary>
        ''' True and False (bare or quoted, so that a bit compared with 'True' works) become 1 and 0;
        ''' a ? or @name becomes a positional ?; IsNull becomes JetIsNull (SQLite reads ISNULL as an
        ''' operator); #MM/dd/yyyy [HH:mm:ss]# becomes 'yyyy-MM-dd[ HH:mm:ss]'; and text compares
        ''' without case, as in Jet.
        ''' </summary>
        Private Function Translate(ByVal token As String) As String
            Dim bare As String = token.TrimStart()
            Dim lead As String = token.Substring(0, token.Length - bare.Length)
            Select Case bare.ToUpperInvariant()
                Case "TRUE", "'TRUE'"
                    bare = "1"
                Case "FALSE", "'FALSE'"
                    bare = "0"
                Case "ISNULL"
                    bare = "JetIsNull"
                Case Else
                    If bare = "?" OrElse bare.StartsWith("@") Then
                        bare = "?"
                    ElseIf bare.Length > 1 AndAlso bare.StartsWith("#") Then
                        Dim value As Date = Date.Parse(bare.Trim("#"c), CultureInfo.InvariantCulture)
                        bare = "'" & value.ToString(If(value.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture) & "'"
                    ElseIf bare.StartsWith("'") Then
                        bare &= " COLLATE NOCASE"
                    End If
            End Select
            Return lead & bare
        End Function

        ''' <summary>
        ''' Turns each a + b into JetPlus(a, b), the deepest first and then from the left, so that an
        ''' operand already holds its own rewritten +.
        ''' </summary>
        Private Sub JoinPlus(ByVal parts As List(Of String))
            Do
                Dim plus As Integer = -1, deepest As Integer = -1, depth As Integer = 0
                For index As Integer = 0 To parts.Count - 1
                    Select Case parts(index).TrimStart()
                        Case "("
                            depth += 1
                        Case ")"
                            depth -= 1
                        Case "+"
                            Dim binary As Boolean = index > 0 AndAlso (parts(index - 1).TrimStart() = ")" OrElse IsOperand(parts(index - 1)))
                            If binary AndAlso depth > deepest Then plus = index : deepest = depth
                    End Select
                Next
                If plus < 0 Then Return
                Dim first As Integer = OperandStart(parts, plus - 1), last As Integer = OperandEnd(parts, plus + 1)
                Dim left As String = String.Concat(parts.GetRange(first, plus - first))
                Dim joined As String = left.Substring(0, left.Length - left.TrimStart().Length) & "JetPlus(" & left.TrimStart() & "," & String.Concat(parts.GetRange(plus + 1, last - plus)) & ")"
                parts.RemoveRange(first, last - first + 1)
                parts.Insert(first, joined)
            Loop
        End Sub

        Private Function IsOperand(ByVal token As String) As Boolean
            Dim bare As String = token.TrimStart()
            Return Not Keywords.Contains(bare) AndAlso (Char.IsLetterOrDigit(bare(0)) OrElse "'[_?".Contains(bare(0)))
        End Function

        ''' <summary>
        ''' The first token of the left operand ending at index: names, literals, calls and groups joined
        ''' by ".", "*", "/" or "-" (which shares the precedence of + and binds to the left).
        ''' </summary>
        Private Function OperandStart(ByVal parts As List(Of String), ByVal index As Integer) As Integer
            Dim wantOperand As Boolean = True
            Do While index >= 0
                Dim bare As String = parts(index).TrimStart()
                If wantOperand Then
                    If bare = ")" Then
                        index = Matching(parts, index, -1)
                        If index > 0 AndAlso IsOperand(parts(index - 1)) Then index -= 1
                    ElseIf Not IsOperand(bare) Then
                        Exit Do
                    End If
                ElseIf bare <> "." AndAlso bare <> "*" AndAlso bare <> "/" AndAlso bare <> "-" Then
                    Exit Do
                End If
                wantOperand = Not wantOperand
                index -= 1
            Loop
            Return index + 1
        End Function

        ''' <summary>The last token of the right operand starting at index: a sign, then as above without "-".</summary>
        Private Function OperandEnd(ByVal parts As List(Of String), ByVal index As Integer) As Integer
            Dim wantOperand As Boolean = True
            Do While index < parts.Count
                Dim bare As String = parts(index).TrimStart()
                If wantOperand Then
                    If bare = "-" OrElse bare = "+" Then
                        index += 1
                        Continue Do
                    ElseIf bare = "(" Then
                        index = Matching(parts, index, 1)
                    ElseIf IsOperand(bare) Then
                        If index + 1 < parts.Count AndAlso parts(index + 1).TrimStart() = "(" Then index = Matching(parts, index + 1, 1)
                    Else
                        Exit Do
                    End If
                ElseIf bare <> "." AndAlso bare <> "*" AndAlso bare <> "/" Then
                    Exit Do
                End If
                wantOperand = Not wantOperand
                index += 1
            Loop
            Return index - 1
        End Function

        ''' <summary>The parenthesis matching the one at index, searching forward (step 1) or back (-1).</summary>
        Private Function Matching(ByVal parts As List(Of String), ByVal index As Integer, ByVal stepBy As Integer) As Integer
            Dim depth As Integer = 0
            Do
                Select Case parts(index).TrimStart()
                    Case "("
                        depth += 1
                    Case ")"
                        depth -= 1
                End Select
                If depth = 0 Then Return index
                index += stepBy
            Loop
        End Function
    End Module

    ''' <summary>Jet's +: Null if either side is Null, the sum of two numbers, otherwise the joined text.</summary>
    <SqliteFunction(Name:="JetPlus", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetPlus
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args As Object()) As Object
            If TypeOf args(0) Is DBNull OrElse TypeOf args(1) Is DBNull Then Return DBNull.Value
            If TypeOf args(0) Is String OrElse TypeOf args(1) Is String Then Return String.Concat(args(0), args(1))
            If TypeOf args(0) Is Long AndAlso TypeOf args(1) Is Long Then Return CLng(args(0)) + CLng(args(1))
            Return Convert.ToDouble(args(0)) + Convert.ToDouble(args(1))
        End Function
    End Class

    ''' <summary>Jet's IsNull(x), as 1 or 0.</summary>
    <SqliteFunction(Name:="JetIsNull", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetIsNull
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args As Object()) As Object
            Return If(TypeOf args(0) Is DBNull, 1L, 0L)
        End Function
    End Class

End Namespace

' Stand-in for Microsoft SQL Server: the T-SQL built-ins that SQLite lacks or does differently,
' registered as SQLite functions. Dates are kept as text in one form, yyyy-MM-dd HH:mm:ss.fff.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module SqlFunctions

    Friend Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    Sub Register()
        SqliteFunction.RegisterFunction(GetType(AddFunction))
        SqliteFunction.RegisterFunction(GetType(ReplaceFunction))
        SqliteFunction.RegisterFunction(GetType(PatIndexFunction))
        SqliteFunction.RegisterFunction(GetType(DateTimeFunction))
    End Sub

    Friend Function DateText(value As DateTime) As String
        ' The fff pattern cuts the time to whole milliseconds, while SQL Server's datetime rounds
        ' to steps of 1/300 second.
        Return value.ToString(DateFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Text to a date as CONVERT(DATETIME, text, style) reads it; '' is 1900-01-01.</summary>
    Friend Function ParseDate(text As String, style As Integer) As DateTime
        text = text.Trim()
        If text = "" Then Return New DateTime(1900, 1, 1)
        Dim formats As String()
        Select Case style
            Case 101 : formats = {"M/d/yyyy", "M-d-yyyy", "M.d.yyyy"}
            Case 103, 104, 105 : formats = {"d/M/yyyy", "d-M-yyyy", "d.M.yyyy", "d/M/yyyy H:m:s", "d-M-yyyy H:m:s"}
            Case Else : formats = {"yyyy-M-d H:m:s.FFFFFFF", "yyyy-M-d H:m:s", "yyyy-M-d H:m", "yyyy-M-d", "yyyyMMdd", "yyyy-M-dTH:m:s.FFFFFFF", "yyyyMMdd H:m:s"}
        End Select
        Dim result As DateTime
        If DateTime.TryParseExact(text, formats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result) Then Return result
        Throw New FormatException("Conversion failed when converting date and/or time from character string.")
    End Function

    ''' <summary>T-SQL's +: joins when either side is text, adds otherwise.</summary>
    <SqliteFunction(Name:="tsql_add", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class AddFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            Dim a As Object = args(0), b As Object = args(1)
            If a Is DBNull.Value OrElse b Is DBNull.Value Then Return DBNull.Value
            ' Any text operand makes this a join, so '1' + 2 gives '12'. SQL Server converts the
            ' text to the number's type by type precedence and gives 3, or fails on text that is
            ' no number.
            If TypeOf a Is String OrElse TypeOf b Is String Then Return CStr(a) & CStr(b)
            If TypeOf a Is Double OrElse TypeOf b Is Double Then Return CDbl(a) + CDbl(b)
            Return CLng(a) + CLng(b)
        End Function
    End Class

    ''' <summary>REPLACE under a case-insensitive collation.</summary>
    <SqliteFunction(Name:="tsql_replace", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class ReplaceFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If args.Any(Function(a) a Is DBNull.Value) Then Return DBNull.Value
            If CStr(args(1)) = "" Then Return CStr(args(0))
            Return Regex.Replace(CStr(args(0)), Regex.Escape(CStr(args(1))), CStr(args(2)).Replace("$", "$$"), RegexOptions.IgnoreCase)
        End Function
    End Class

    ''' <summary>PATINDEX(pattern, text): 1-based start of the first match of a LIKE pattern, or 0.</summary>
    <SqliteFunction(Name:="tsql_patindex", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class PatIndexFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If args.Any(Function(a) a Is DBNull.Value) Then Return DBNull.Value
            Dim pattern As String = CStr(args(0))
            Dim expression As New StringBuilder(If(pattern.StartsWith("%"), "", "^"))
            Dim i As Integer = If(pattern.StartsWith("%"), 1, 0)
            Dim last As Integer = If(pattern.Length > i AndAlso pattern.EndsWith("%"), pattern.Length - 1, pattern.Length)
            While i < last
                Dim c As Char = pattern(i)
                If c = "%"c Then
                    expression.Append(".*?")
                ElseIf c = "_"c Then
                    expression.Append("."c)
                ElseIf c = "["c AndAlso pattern.IndexOf("]"c, i) > i Then
                    Dim close As Integer = pattern.IndexOf("]"c, i)
                    expression.Append("["c).Append(pattern.Substring(i + 1, close - i - 1).Replace("\", "\\")).Append("]"c)
                    i = close
                Else
                    expression.Append(Regex.Escape(c.ToString()))
                End If
                i += 1
            End While
            If last = pattern.Length Then expression.Append("$"c)
            Dim found As Match = Regex.Match(CStr(args(1)), expression.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Return If(found.Success, CLng(found.Index + 1), 0L)
        End Function
    End Class

    ''' <summary>CONVERT(DATETIME, value, style): the date as text in the stored form.</summary>
    <SqliteFunction(Name:="tsql_datetime", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class DateTimeFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If args(0) Is DBNull.Value Then Return DBNull.Value
            If TypeOf args(0) Is Long OrElse TypeOf args(0) Is Double Then Return DateText(New DateTime(1900, 1, 1).AddDays(CDbl(args(0))))
            Return DateText(ParseDate(CStr(args(0)), If(args(1) Is DBNull.Value, 0, CInt(args(1)))))
        End Function
    End Class

End Module

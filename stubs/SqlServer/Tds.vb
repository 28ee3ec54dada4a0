' Stand-in for Microsoft SQL Server: the TDS 7.4 wire format. TdsReader reads the client's
' messages (LOGIN7, SQL batch, RPC, bulk load) and TdsWriter builds the token stream of the
' replies.
Imports System.Globalization

''' <summary>A column of a result set as the client sees it.</summary>
Friend Class Column
    Public Name As String
    ''' <summary>bigint, int, smallint, tinyint, bit, float, real, datetime, nvarchar or varbinary.</summary>
    Public Type As String
    ''' <summary>Characters of an nvarchar column; -1 means nvarchar(max).</summary>
    Public Length As Integer = -1
    Public Nullable As Boolean = True
    Public Identity As Boolean
    Public Key As Boolean
    ''' <summary>1-based index into Result.Tables; 0 for an expression.</summary>
    Public Table As Integer
    Public BaseName As String
End Class

''' <summary>What one statement gives back: rows with their columns, or only a row count.</summary>
Friend Class Result
    ''' <summary>Nothing when the statement returns no result set.</summary>
    Public Columns As List(Of Column)
    Public Rows As New List(Of Object())
    ''' <summary>Rows returned or affected; -1 when there is no count to report.</summary>
    Public Count As Long = -1
    ''' <summary>CurCmd of the DONE token: &amp;HC1 SELECT, &amp;HC3 INSERT, &amp;HC4 DELETE, &amp;HC5 UPDATE.</summary>
    Public Command As Integer
    Public Tables As New List(Of String)
    ''' <summary>Made under SET NO_BROWSETABLE ON: the reply carries TABNAME and COLINFO.</summary>
    Public Browse As Boolean
End Class

''' <summary>An error that reaches the client as an ERROR token, and there as a SqlException.</summary>
Friend Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

''' <summary>TYPE_INFO of a value that the client sends.</summary>
Friend Class TdsType
    Public Code As Integer
    Public Length As Integer
    Public Scale As Integer
End Class

Friend Class TdsReader
    Private ReadOnly Data As Byte()
    Public Pos As Integer

    Sub New(data As Byte())
        Me.Data = data
    End Sub

    ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Function U8() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(Data, Pos - 8)
    End Function

    Function Bytes(count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Array.Copy(Data, Pos, result, 0, count)
        Pos += count
        Return result
    End Function

    Function Unicode(chars As Integer) As String
        Pos += chars * 2
        Return Encoding.Unicode.GetString(Data, Pos - chars * 2, chars * 2)
    End Function

    Function BVarChar() As String
        Return Unicode(U8())
    End Function

    ''' <summary>Skips the ALL_HEADERS block at the start of a batch or RPC request.</summary>
    Sub SkipAllHeaders()
        Dim total As Integer = I32()
        Pos += total - 4
    End Sub

    Function TypeInfo() As TdsType
        Dim t As New TdsType With {.Code = U8()}
        Select Case t.Code
            Case &H30, &H32 : t.Length = 1
            Case &H34 : t.Length = 2
            Case &H38, &H3A, &H3B, &H7A : t.Length = 4
            Case &H3C, &H3D, &H3E, &H7F : t.Length = 8
            Case &H1F, &H28
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : t.Length = U8()
            Case &H6A, &H6C
                t.Length = U8()
                U8()
                t.Scale = U8()
            Case &H2A : t.Scale = U8()
            Case &HA5, &HAD : t.Length = U16()
            Case &HA7, &HAF, &HE7, &HEF
                t.Length = U16()
                Pos += 5
            Case &H23, &H63
                t.Length = I32()
                Pos += 5
            Case &H22 : t.Length = I32()
            Case Else : Throw New SqlError(50000, "TDS type 0x" & t.Code.ToString("X2") & " is not supported by the SQL Server stand-in.")
        End Select
        Return t
    End Function

    ''' <summary>
    ''' Reads one value of type t as a .NET value (DBNull for NULL). inRow is True in a ROW
    ''' token, where text, ntext and image values carry a text pointer.
    ''' </summary>
    Function Value(t As TdsType, Optional inRow As Boolean = False) As Object
        Dim length As Integer = t.Length
        Select Case t.Code
            Case &H1F : Return DBNull.Value
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C, &H28, &H2A
                length = U8()
                If length = 0 Then Return DBNull.Value
        End Select
        Select Case t.Code
            Case &H30, &H32, &H34, &H38, &H7F, &H26, &H68
                Dim raw As Byte() = Bytes(length)
                Select Case length
                    Case 1 : Return If(t.Code = &H32 OrElse t.Code = &H68, CObj(raw(0) <> 0), CObj(CLng(raw(0))))
                    Case 2 : Return CLng(BitConverter.ToInt16(raw, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(raw, 0))
                    Case Else : Return BitConverter.ToInt64(raw, 0)
                End Select
            Case &H3B, &H3E, &H6D
                If length = 4 Then Pos += 4 : Return CDbl(BitConverter.ToSingle(Data, Pos - 4))
                Pos += 8
                Return BitConverter.ToDouble(Data, Pos - 8)
            Case &H3C, &H7A, &H6E
                If length = 4 Then Return I32() / 10000D
                Dim high As Long = I32()
                Return CDec((high << 32) Or (I32() And &HFFFFFFFFL)) / 10000D
            Case &H3A, &H3D, &H6F
                If length = 4 Then Return New DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16())
                Dim days As Integer = I32()
                Return New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(CUInt(I32())) * 100000L / 3L)
            Case &H6A, &H6C
                Dim positive As Boolean = U8() = 1
                Dim magnitude(15) As Byte
                Array.Copy(Bytes(length - 1), magnitude, length - 1)
                Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), Not positive, CByte(t.Scale))
            Case &H28
                Return DateFrom3(Bytes(3))
            Case &H2A
                Dim time As Byte() = Bytes(length - 3)
                Dim units As Long = 0
                For i As Integer = time.Length - 1 To 0 Step -1
                    units = (units << 8) Or time(i)
                Next
                Return DateFrom3(Bytes(3)).AddTicks(units * CLng(10 ^ (7 - t.Scale)))
            Case &H24
                Return New Guid(Bytes(16))
            Case &H23, &H63, &H22
                If inRow Then
                    Dim pointer As Integer = U8()
                    If pointer = 0 Then Return DBNull.Value
                    Pos += pointer + 8
                End If
                length = I32()
                If length = -1 Then Return DBNull.Value
                Return Decode(t.Code, Bytes(length))
            Case Else
                If length = &HFFFF Then Return Plp(t.Code)
                length = U16()
                If length = &HFFFF Then Return DBNull.Value
                Return Decode(t.Code, Bytes(length))
        End Select
    End Function

    Private Shared Function DateFrom3(b As Byte()) As DateTime
        Return New DateTime(1, 1, 1).AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
    End Function

    ''' <summary>A partially length-prefixed value: varchar(max), nvarchar(max), varbinary(max).</summary>
    Private Function Plp(code As Integer) As Object
        If I64() = -1 Then Return DBNull.Value
        Dim all As New MemoryStream
        Do
            Dim chunk As Integer = I32()
            If chunk = 0 Then Exit Do
            all.Write(Data, Pos, chunk)
            Pos += chunk
        Loop
        Return Decode(code, all.ToArray())
    End Function

    Private Shared Function Decode(code As Integer, raw As Byte()) As Object
        Select Case code
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(raw)
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(1252).GetString(raw)
            Case Else : Return raw
        End Select
    End Function
End Class

Friend Class TdsWriter
    Private ReadOnly Buffer As New MemoryStream

    ''' <summary>SQL_Latin1_General_CP1_CI_AS, the collation of every text column and of the catalog.</summary>
    Friend Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    ReadOnly Property Length As Integer
        Get
            Return CInt(Buffer.Length)
        End Get
    End Property

    Function ToArray() As Byte()
        Return Buffer.ToArray()
    End Function

    Sub U8(value As Integer)
        Buffer.WriteByte(CByte(value And &HFF))
    End Sub

    Sub U16(value As Integer)
        U8(value)
        U8(value >> 8)
    End Sub

    Sub I32(value As Integer)
        Raw(BitConverter.GetBytes(value))
    End Sub

    Sub I64(value As Long)
        Raw(BitConverter.GetBytes(value))
    End Sub

    Sub Raw(bytes As Byte())
        Buffer.Write(bytes, 0, bytes.Length)
    End Sub

    Sub BVarChar(text As String)
        U8(text.Length)
        Raw(Encoding.Unicode.GetBytes(text))
    End Sub

    Sub USVarChar(text As String)
        U16(text.Length)
        Raw(Encoding.Unicode.GetBytes(text))
    End Sub

    ''' <summary>Writes a token whose body is preceded by its length in two bytes.</summary>
    Sub Token(type As Integer, body As Action(Of TdsWriter))
        Dim inner As New TdsWriter
        body(inner)
        U8(type)
        U16(inner.Length)
        Raw(inner.ToArray())
    End Sub

    Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Token(&HE3, Sub(w)
                        w.U8(type)
                        w.BVarChar(newValue)
                        w.BVarChar(oldValue)
                    End Sub)
    End Sub

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Sub Done(token As Integer, status As Integer, command As Integer, count As Long)
        U8(token)
        U16(status)
        U16(command)
        I64(count)
    End Sub

    Sub [Error](number As Integer, message As String)
        Token(&HAA, Sub(w)
                        w.I32(number)
                        w.U8(1)
                        w.U8(16)
                        w.USVarChar(message)
                        w.BVarChar("SQLSTANDIN")
                        w.BVarChar("")
                        w.I32(1)
                    End Sub)
    End Sub

    ''' <summary>Nullable type code, NOT NULL type code and size of the fixed-size types.</summary>
    Private Shared ReadOnly Fixed As New Dictionary(Of String, Integer()) From {
        {"bigint", {&H26, &H7F, 8}}, {"int", {&H26, &H38, 4}}, {"smallint", {&H26, &H34, 2}}, {"tinyint", {&H26, &H30, 1}},
        {"bit", {&H68, &H32, 1}}, {"float", {&H6D, &H3E, 8}}, {"real", {&H6D, &H3B, 4}}, {"datetime", {&H6F, &H3D, 8}}}

    Sub ColumnMetadata(columns As List(Of Column))
        U8(&H81)
        U16(columns.Count)
        For Each c As Column In columns
            I32(0)
            U16(If(c.Nullable, 1, 0) Or If(c.Identity, &H10, If(c.Table > 0, &H8, 0)))
            Dim fixedType As Integer() = Nothing
            If Fixed.TryGetValue(c.Type, fixedType) Then
                ' The client reads a NOT NULL column by the fixed-length type, with no length byte.
                U8(If(c.Nullable, fixedType(0), fixedType(1)))
                If c.Nullable Then U8(fixedType(2))
            ElseIf c.Type = "varbinary" Then
                U8(&HA5)
                U16(&HFFFF)
            Else
                U8(&HE7)
                U16(If(c.Length < 0, &HFFFF, c.Length * 2))
                Raw(Collation)
            End If
            BVarChar(c.Name)
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO: the base table and key of each column, for browse mode.</summary>
    Sub BrowseInfo(result As Result)
        Token(&HA4, Sub(w)
                        For Each table As String In result.Tables
                            w.U8(2)
                            w.USVarChar("dbo")
                            w.USVarChar(table)
                        Next
                    End Sub)
        Token(&HA5, Sub(w)
                        For i As Integer = 0 To result.Columns.Count - 1
                            Dim c As Column = result.Columns(i)
                            Dim different As Boolean = c.Table > 0 AndAlso c.BaseName <> c.Name
                            w.U8(i + 1)
                            w.U8(c.Table)
                            w.U8(If(c.Table = 0, &H4, 0) Or If(c.Key, &H8, 0) Or If(different, &H20, 0))
                            If different Then w.BVarChar(c.BaseName)
                        Next
                    End Sub)
    End Sub

    Sub Row(columns As List(Of Column), values As Object())
        U8(&HD1)
        For i As Integer = 0 To columns.Count - 1
            Dim c As Column = columns(i)
            Dim v As Object = values(i)
            If v Is Nothing OrElse v Is DBNull.Value Then
                If c.Type = "nvarchar" OrElse c.Type = "varbinary" Then
                    If c.Length < 0 Then I64(-1) Else U16(&HFFFF)
                    Continue For
                End If
                If c.Nullable Then
                    U8(0)
                    Continue For
                End If
                ' A NOT NULL column whose stored value its type cannot hold.
                v = If(c.Type = "datetime", CObj(New DateTime(1900, 1, 1)), 0)
            End If
            If c.Nullable AndAlso Fixed.ContainsKey(c.Type) Then U8(Fixed(c.Type)(2))
            Select Case c.Type
                Case "bigint" : I64(v)
                Case "int" : I32(v)
                Case "smallint" : U16(v)
                Case "tinyint" : U8(v)
                Case "bit" : U8(If(v, 1, 0))
                Case "float" : Raw(BitConverter.GetBytes(CDbl(v)))
                Case "real" : Raw(BitConverter.GetBytes(CSng(v)))
                Case "datetime"
                    Dim d As DateTime = v
                    Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))
                    I32(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays + ticks \ 25920000L))
                    I32(CInt(ticks Mod 25920000L))
                Case Else
                    Dim bytes As Byte() = If(TypeOf v Is Byte(), v, Encoding.Unicode.GetBytes(CStr(v)))
                    If c.Length < 0 Then
                        I64(bytes.Length)
                        If bytes.Length > 0 Then I32(bytes.Length) : Raw(bytes)
                        I32(0)
                    Else
                        U16(bytes.Length)
                        Raw(bytes)
                    End If
            End Select
        Next
    End Sub
End Class

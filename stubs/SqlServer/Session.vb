' Stand-in for Microsoft SQL Server: one client connection. It answers PRELOGIN (encryption not
' supported, so the client logs in without TLS), LOGIN7 (any SQL login; the catalog from the
' login's database), SQL batches, RPC calls of sp_executesql, bulk loads and attention.
Imports System.Net.Sockets

Friend Class Session
    Private ReadOnly Client As TcpClient
    Private Stream As NetworkStream
    Private Engine As Engine
    Private PacketSize As Integer = 4096

    Sub New(client As TcpClient)
        Me.Client = client
    End Sub

    Sub Run()
        Try
            Stream = Client.GetStream()
            Dim type As Integer
            Dim data As Byte() = Nothing
            While Receive(type, data)
                Dim reply As New TdsWriter
                Try
                    Select Case type
                        Case &H12 : Prelogin(reply)
                        Case &H10 : Login(data, reply)
                        Case &H1
                            Dim batch As New TdsReader(data)
                            batch.SkipAllHeaders()
                            Execute(batch.Unicode((data.Length - batch.Pos) \ 2), New Dictionary(Of String, Object), reply, False)
                        Case &H3 : Rpc(data, reply)
                        Case &H7 : Bulk(data, reply)
                        Case &H6 : reply.Done(&HFD, &H20, 0, 0)
                        Case Else : Throw New SqlError(50000, "TDS message type " & type & " is not supported by the SQL Server stand-in.")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    reply = New TdsWriter
                    ' Exceptions other than SqlError come back as error 50000 with the .NET
                    ' message, where SQL Server would report its own error number.
                    reply.Error(If(TypeOf ex Is SqlError, CType(ex, SqlError).Number, 50000), ex.Message)
                    reply.Done(&HFD, &H2, 0, 0)
                End Try
                Send(reply)
            End While
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            If Engine IsNot Nothing Then Engine.Dispose()
            Client.Close()
        End Try
    End Sub

    ''' <summary>Reads one message, packet by packet up to the one marked end of message.</summary>
    Private Function Receive(ByRef type As Integer, ByRef data As Byte()) As Boolean
        Dim message As New MemoryStream
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return False
            type = header(0)
            ' RESETCONNECTION: a pooled connection is being reused.
            If (header(1) And &H18) <> 0 AndAlso Engine IsNot Nothing Then Engine.Reset()
            Dim body As Byte() = ReadExactly(((CInt(header(2)) << 8) Or header(3)) - 8)
            If body Is Nothing Then Return False
            message.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        data = message.ToArray()
        Return True
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = Stream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    ''' <summary>Sends a reply as tabular-result packets of the negotiated size.</summary>
    Private Sub Send(reply As TdsWriter)
        Dim data As Byte() = reply.ToArray()
        Dim offset As Integer = 0
        Dim packet As Integer = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            ' Bytes 4 and 5 of the header hold the session id. They are always 0 here, whereas SQL
            ' Server puts the server process id of the connection there.
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, CByte(packet And &HFF), 0}
            Stream.Write(header, 0, 8)
            Stream.Write(data, offset, size)
            offset += size
            packet += 1
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION 11.0, ENCRYPTION not supported, INSTOPT ok, MARS off.</summary>
    Private Shared Sub Prelogin(reply As TdsWriter)
        reply.Raw({0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                   11, 0, 12, 28, 0, 0, 2, 0, 0})
    End Sub

    Private Sub Login(data As Byte(), reply As TdsWriter)
        Dim login As New TdsReader(data) With {.Pos = 8}
        Dim requestedSize As Integer = login.I32()
        login.Pos = 68
        Dim offset As Integer = login.U16()
        Dim length As Integer = login.U16()
        login.Pos = offset
        Dim catalog As String = login.Unicode(length)
        If catalog = "" Then catalog = "master"
        If Not File.Exists(CatalogFile(catalog)) Then Throw New SqlError(4060, "Cannot open database """ & catalog & """ requested by the login. The login failed.")
        SyncLock Gate
            Engine = New Engine(catalog, CatalogFile(catalog))
        End SyncLock
        reply.EnvChange(1, catalog, "master")
        reply.Token(&HE3, Sub(w)
                              w.U8(7)
                              w.U8(5)
                              w.Raw(TdsWriter.Collation)
                              w.U8(0)
                          End Sub)
        ' The acknowledged TDS version is always 7.4, whatever version the client asked for in
        ' LOGIN7. SQL Server instead answers with the version it agrees to.
        reply.Token(&HAD, Sub(w)
                              w.U8(1)
                              w.Raw({&H74, 0, 0, 4})
                              w.BVarChar("Microsoft SQL Server")
                              w.Raw({11, 0, 12, 28})
                          End Sub)
        reply.EnvChange(4, Math.Max(512, Math.Min(32767, requestedSize)).ToString(), PacketSize.ToString())
        reply.Done(&HFD, 0, 0, 0)
        ' The reply fits in one packet, so the new size can take effect already.
        PacketSize = Math.Max(512, Math.Min(32767, requestedSize))
    End Sub

    ''' <summary>An RPC request: sp_executesql with the statement, its parameter list and the values.</summary>
    Private Sub Rpc(data As Byte(), reply As TdsWriter)
        Dim request As New TdsReader(data)
        request.SkipAllHeaders()
        Dim nameLength As Integer = request.U16()
        Dim procedure As String = If(nameLength = &HFFFF, "#" & request.U16(), request.Unicode(nameLength))
        request.U16()
        Dim names As New List(Of String)
        Dim values As New List(Of Object)
        While Not request.AtEnd
            names.Add(request.BVarChar())
            ' The status byte of each parameter is skipped, so output parameters are never sent
            ' back. SQL Server returns them in RETURNVALUE tokens.
            request.U8()
            values.Add(request.Value(request.TypeInfo()))
        End While
        ' Only sp_executesql is run, whether named or given as procedure id 10. SQL Server would
        ' run any stored procedure, including the other special procedures that this code answers
        ' with error 2812.
        If procedure <> "#10" AndAlso Not procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Throw New SqlError(2812, "Could not find stored procedure '" & procedure & "'.")
        End If
        Dim parameters As New Dictionary(Of String, Object)
        For i As Integer = 2 To values.Count - 1
            parameters(names(i).ToLowerInvariant()) = values(i)
        Next
        Execute(CStr(values(0)), parameters, reply, True)
    End Sub

    ''' <summary>Runs a batch and writes its results; an error ends the batch and becomes an ERROR token.</summary>
    Private Sub Execute(sql As String, parameters As Dictionary(Of String, Object), reply As TdsWriter, rpc As Boolean)
        Dim results As New List(Of Result)
        Dim failure As SqlError = Nothing
        SyncLock Gate
            Try
                Engine.Execute(sql, parameters, results)
            Catch ex As SqlError
                failure = ex
            End Try
        End SyncLock
        For Each result As Result In results
            If result.Columns IsNot Nothing Then
                reply.ColumnMetadata(result.Columns)
                If result.Browse AndAlso result.Tables.Count > 0 Then reply.BrowseInfo(result)
                For Each row As Object() In result.Rows
                    reply.Row(result.Columns, row)
                Next
            End If
            reply.Done(If(rpc, &HFF, &HFD), &H1 Or If(result.Count >= 0, &H10, 0), result.Command, Math.Max(result.Count, 0))
        Next
        If failure IsNot Nothing Then reply.Error(failure.Number, failure.Message)
        Dim status As Integer = If(failure Is Nothing, 0, &H2)
        If rpc Then
            reply.U8(&H79)
            reply.I32(If(failure Is Nothing, 0, -6))
            reply.Done(&HFE, status, 0, 0)
        Else
            reply.Done(&HFD, status, 0, 0)
        End If
    End Sub

    ''' <summary>A bulk load: COLMETADATA of the columns sent, then ROW tokens, then DONE.</summary>
    Private Sub Bulk(data As Byte(), reply As TdsWriter)
        Dim load As New TdsReader(data)
        Dim names As New List(Of String)
        Dim types As New List(Of TdsType)
        Dim rows As New List(Of Object())
        While Not load.AtEnd
            Dim token As Integer = load.U8()
            If token = &HFD Then Exit While
            If token = &H81 Then
                For i As Integer = 1 To load.U16()
                    load.I32()
                    load.U16()
                    Dim type As TdsType = load.TypeInfo()
                    If type.Code = &H22 OrElse type.Code = &H23 OrElse type.Code = &H63 Then
                        For part As Integer = 1 To load.U8()
                            load.Unicode(load.U16())
                        Next
                    End If
                    types.Add(type)
                    names.Add(load.BVarChar())
                Next
            ElseIf token = &HD1 Then
                Dim row(types.Count - 1) As Object
                For i As Integer = 0 To types.Count - 1
                    row(i) = load.Value(types(i), True)
                Next
                rows.Add(row)
            Else
                Throw New SqlError(4804, "The bulk load holds an unexpected token 0x" & token.ToString("X2") & ".")
            End If
        End While
        Dim count As Long
        SyncLock Gate
            count = Engine.BulkInsert(names, rows)
        End SyncLock
        reply.Done(&HFD, &H10, 0, count)
    End Sub

End Class

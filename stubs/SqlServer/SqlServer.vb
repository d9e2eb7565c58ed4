' Stand-in for Microsoft SQL Server, which can't be had here: it listens on 127.0.0.1:1433, speaks the
' part of TDS that the program's SqlClient uses, and hands each statement to SQLite. A database is
' the file <Database>.db in the data folder named on the command line; a missing one is created from
' sql/<Database>.sql. Any user and password are taken.
Module SqlServer
    Dim DataFolder As String

    Sub Main(args As String())
        DataFolder = args(0)
        Directory.CreateDirectory(DataFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim connection As New Thread(Sub() Serve(client))
            connection.IsBackground = True
            connection.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Dim db As SqliteConnection = Nothing
        Try
            Using client
                Dim stream = client.GetStream()
                Dim type As Byte
                Dim body = ReadMessage(stream, type)
                While body IsNot Nothing
                    Dim reply As New BinaryWriter(New MemoryStream())
                    ' Any other message type, such as an attention, gets an empty reply here,
                    ' whereas SQL Server acknowledges an attention with a done token.
                    Select Case type
                        Case &H12 ' PRELOGIN: version, no encryption, instance, thread id, no MARS
                            ' This reply is the same fixed block whatever options the client sent,
                            ' so encryption is turned down on every connection; a real SQL Server
                            ' answers according to the client's request and its own settings.
                            reply.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
                                                    16, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
                        Case &H10 ' LOGIN7
                            Dim database = Encoding.Unicode.GetString(body, BitConverter.ToUInt16(body, 68), BitConverter.ToUInt16(body, 70) * 2)
                            db = Open(database)
                            Token(reply, &HE3, Sub(t)
                                                   t.Write(CByte(1))
                                                   BVarchar(t, database)
                                                   BVarchar(t, "")
                                               End Sub)
                            Token(reply, &HE3, Sub(t) t.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0}))
                            Token(reply, &HAD, Sub(t)
                                                   t.Write(New Byte() {1, &H74, 0, 0, 4})
                                                   BVarchar(t, "SqlServer stand-in")
                                                   t.Write(1)
                                               End Sub)
                            Token(reply, &HE3, Sub(t)
                                                   t.Write(CByte(4))
                                                   BVarchar(t, "4096")
                                                   BVarchar(t, "")
                                               End Sub)
                            Done(reply, &HFD, 0, 0)
                        Case &H1 ' SQL_BATCH
                            Dim skip = BitConverter.ToInt32(body, 0)
                            Execute(db, Encoding.Unicode.GetString(body, skip, body.Length - skip), New Dictionary(Of String, Object), reply, &HFD)
                        Case &H3 ' RPC sp_executesql: statement, declarations, then the values by name
                            Dim position = BitConverter.ToInt32(body, 0) + 6
                            Dim statement As String = Nothing
                            Dim parameters As New Dictionary(Of String, Object)
                            While position < body.Length
                                Dim name = Encoding.Unicode.GetString(body, position + 1, body(position) * 2)
                                ' Every parameter is read as NVARCHAR with this fixed layout, so
                                ' only string values come through; SQL Server takes parameters of
                                ' any type and reads each one by its own type info.
                                position += 1 + body(position) * 2 + 1 + 1 + 2 + 5 ' name, status, NVARCHAR, maximum, collation
                                Dim length As Integer = BitConverter.ToUInt16(body, position)
                                Dim value As Object = DBNull.Value
                                If length <> &HFFFF Then value = Encoding.Unicode.GetString(body, position + 2, length) Else length = 0
                                If statement Is Nothing Then statement = value Else If name <> "" Then parameters(name) = value
                                position += 2 + length
                            End While
                            Execute(db, statement, parameters, reply, &HFF)
                            reply.Write(New Byte() {&H79, 0, 0, 0, 0})
                            Done(reply, &HFE, 0, 0)
                    End Select
                    Send(stream, DirectCast(reply.BaseStream, MemoryStream).ToArray())
                    body = ReadMessage(stream, type)
                End While
            End Using
        Catch ex As IOException
        Finally
            db?.Dispose()
        End Try
    End Sub

    Function Open(database As String) As SqliteConnection
        Dim file = Path.Combine(DataFolder, database & ".db")
        Dim isNew = Not IO.File.Exists(file)
        Dim db As New SqliteConnection("Data Source=" & file)
        db.Open()
        If isNew Then
            Using create = db.CreateCommand()
                create.CommandText = IO.File.ReadAllText(Path.Combine(AppContext.BaseDirectory, database & ".sql"))
                create.ExecuteNonQuery()
            End Using
        End If
        Return db
    End Function

    ' Runs one statement and writes its result set, if any, and its done token with the row count,
    ' or an error token where SQLite refuses it.
    Sub Execute(db As SqliteConnection, sql As String, parameters As Dictionary(Of String, Object), reply As BinaryWriter, doneToken As Byte)
        Using command = db.CreateCommand()
            command.CommandText = sql
            For Each parameter In parameters
                command.Parameters.AddWithValue(parameter.Key, parameter.Value)
            Next
            Try
                Using reader = command.ExecuteReader()
                    If reader.FieldCount = 0 Then
                        Done(reply, doneToken, &H10, reader.RecordsAffected)
                        Return
                    End If
                    Dim rows As New List(Of Object())
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        reader.GetValues(row)
                        rows.Add(row)
                    End While
                    ' A column is int where every value it holds is an integer, else nvarchar.
                    Dim isInt(reader.FieldCount - 1) As Boolean
                    reply.Write(CByte(&H81))
                    reply.Write(CShort(reader.FieldCount))
                    For i = 0 To reader.FieldCount - 1
                        Dim column = i
                        isInt(i) = rows.Count > 0 AndAlso rows.All(Function(r) TypeOf r(column) Is Long OrElse r(column) Is DBNull.Value)
                        reply.Write(New Byte() {0, 0, 0, 0, 9, 0})
                        If isInt(i) Then reply.Write(New Byte() {&H26, 4}) Else reply.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                        BVarchar(reply, reader.GetName(i))
                    Next
                    For Each row In rows
                        reply.Write(CByte(&HD1))
                        For i = 0 To row.Length - 1
                            If row(i) Is DBNull.Value Then
                                If isInt(i) Then reply.Write(CByte(0)) Else reply.Write(CUShort(&HFFFF))
                            ElseIf isInt(i) Then
                                reply.Write(CByte(4))
                                reply.Write(CInt(row(i)))
                            Else
                                Dim text = Encoding.Unicode.GetBytes(Convert.ToString(row(i)))
                                reply.Write(CUShort(text.Length))
                                reply.Write(text)
                            End If
                        Next
                    Next
                    Done(reply, doneToken, &H10, rows.Count)
                End Using
            Catch ex As SqliteException
                Token(reply, &HAA, Sub(t)
                                       ' Every SQLite error goes out as error number 50000, class
                                       ' 16, state 1, whereas SQL Server gives each error its own
                                       ' number.
                                       t.Write(50000)
                                       t.Write(New Byte() {1, 16})
                                       t.Write(CUShort(ex.Message.Length))
                                       t.Write(Encoding.Unicode.GetBytes(ex.Message))
                                       BVarchar(t, "SqlServer stand-in")
                                       BVarchar(t, "")
                                       t.Write(1)
                                   End Sub)
                Done(reply, doneToken, 2, 0)
            End Try
        End Using
    End Sub

    Sub Done(reply As BinaryWriter, token As Byte, status As Short, count As Long)
        reply.Write(token)
        reply.Write(status)
        reply.Write(CShort(0))
        reply.Write(count)
    End Sub

    ' Writes a token whose 2-byte length comes before its data.
    Sub Token(reply As BinaryWriter, id As Byte, write As Action(Of BinaryWriter))
        Dim data As New BinaryWriter(New MemoryStream())
        write(data)
        Dim bytes = DirectCast(data.BaseStream, MemoryStream).ToArray()
        reply.Write(id)
        reply.Write(CUShort(bytes.Length))
        reply.Write(bytes)
    End Sub

    Sub BVarchar(writer As BinaryWriter, text As String)
        writer.Write(CByte(text.Length))
        writer.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' Reads one message, joined from its packets; Nothing when the client has gone.
    Function ReadMessage(stream As NetworkStream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            Try
                stream.ReadExactly(header, 0, 8)
            Catch ex As EndOfStreamException
                Return Nothing
            End Try
            type = header(0)
            Dim data((header(2) * 256 + header(3)) - 8 - 1) As Byte
            stream.ReadExactly(data, 0, data.Length)
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ' Sends a message in packets of at most 4096 bytes, the last marked as such.
    Sub Send(stream As NetworkStream, message As Byte())
        Dim position = 0
        Dim packet As Byte = 1
        Do
            Dim size = Math.Min(4088, message.Length - position)
            Dim isLast = position + size = message.Length
            stream.Write(New Byte() {4, CByte(If(isLast, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, packet, 0}, 0, 8)
            stream.Write(message, position, size)
            position += size
            packet = CByte((packet + 1) Mod 256)
        Loop Until position = message.Length
    End Sub
End Module

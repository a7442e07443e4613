' Stand-in for SQL Server: a small TDS server that runs each statement on an SQLite database file. It speaks only what
' Mono's SqlClient uses: pre-login without encryption, login, SQL batches, sp_executesql RPCs with string, integer,
' float and NULL parameters, result sets (integers as int, text as nvarchar), row counts and errors.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module TdsServer

    Private ReadOnly Gate As New Object()
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim thread As New Threading.Thread(Sub() Serve(client, args(1))) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient, databaseFile As String)
        Using connection As TcpClient = client, stream As NetworkStream = client.GetStream(), database As New SqliteConnection("Data Source=" & databaseFile)
            database.Open()
            Do
                Dim type As Byte
                Dim message As Byte() = ReadMessage(stream, type)
                If message Is Nothing Then Exit Do
                Dim reply As New MemoryStream()
                Dim writer As New BinaryWriter(reply)
                Select Case type
                    Case &H12 ' pre-login: version, and no encryption
                        writer.Write(New Byte() {0, 0, &HB, 0, 6, 1, 0, &H11, 0, 1, &HFF, &H10, 0, 7, &HD0, 0, 0, 2})
                    ' Any login is accepted without its name or password being read, unlike SQL
                    ' Server, which refuses a login it cannot authenticate.
                    Case &H10 ' login: the collation, the login acknowledgement, done
                        writer.Write(New Byte() {&HE3, 8, 0, 7, 5})
                        writer.Write(Collation)
                        writer.Write(New Byte() {0, &HAD, &H32, 0, 1, &H74, 0, 0, 4, &H14})
                        writer.Write(Encoding.Unicode.GetBytes("Microsoft SQL Server"))
                        writer.Write(New Byte() {&H10, 0, 0, 0})
                        WriteDone(writer, 0, 0)
                    Case 1 ' SQL batch
                        Dim headers As Integer = BitConverter.ToInt32(message, 0)
                        Execute(database, Encoding.Unicode.GetString(message, headers, message.Length - headers), New List(Of KeyValuePair(Of String, Object)), writer)
                    Case 3 ' RPC: sp_executesql with the statement, its declarations, then the values
                        Dim reader As New BinaryReader(New MemoryStream(message))
                        reader.ReadBytes(BitConverter.ToInt32(message, 0))
                        If reader.ReadUInt16() = &HFFFF Then reader.ReadUInt16()
                        reader.ReadUInt16()
                        Dim parameters As New List(Of KeyValuePair(Of String, Object))
                        Do While reader.BaseStream.Position < message.Length
                            Dim name As String = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2))
                            reader.ReadByte()
                            parameters.Add(New KeyValuePair(Of String, Object)(name, ReadValue(reader)))
                        Loop
                        ' The first parameter is run as the statement, and the declarations in the
                        ' second are dropped. The values bind by name with the types they arrived
                        ' in, whereas SQL Server binds them by the declared types.
                        Execute(database, parameters(0).Value, parameters.Skip(2).ToList(), writer)
                    ' Transaction requests get a bare done token and change nothing in SQLite. A
                    ' transaction begun or rolled back this way has no effect, unlike in SQL
                    ' Server.
                    Case Else ' transaction requests and the like
                        WriteDone(writer, 0, 0)
                End Select
                WritePackets(stream, reply.ToArray())
            Loop
        End Using
    End Sub

    ' One message: its packets joined until the one with the end-of-message bit.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Do
            Dim header As Byte() = ReadExactly(stream, 8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            message.Write(ReadExactly(stream, (header(2) * 256 + header(3)) - 8))
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(stream As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Try
            stream.ReadExactly(buffer, 0, count)
        Catch ex As EndOfStreamException
            Return Nothing
        End Try
        Return buffer
    End Function

    Private Sub WritePackets(stream As Stream, data As Byte())
        Dim offset As Integer = 0
        Do
            Dim length As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + length = data.Length
            stream.Write(New Byte() {4, If(last, 1, 0), CByte((length + 8) >> 8), CByte((length + 8) And &HFF), 0, 0, 1, 0}.Concat(data.Skip(offset).Take(length)).ToArray())
            offset += length
            If last Then Exit Do
        Loop
    End Sub

    Private Function ReadValue(reader As BinaryReader) As Object
        Dim type As Byte = reader.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                reader.ReadByte()
                Dim bytes As Byte() = reader.ReadBytes(reader.ReadByte())
                Select Case bytes.Length
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CLng(bytes(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(bytes, 0))
                    Case 4 : Return If(type = &H6D, CDbl(BitConverter.ToSingle(bytes, 0)), CLng(BitConverter.ToInt32(bytes, 0)))
                    Case Else : Return If(type = &H6D, BitConverter.ToDouble(bytes, 0), BitConverter.ToInt64(bytes, 0))
                End Select
            Case &HE7 ' NVARCHAR, or PLP when its maximum length is FFFF
                Dim maximum As UShort = reader.ReadUInt16()
                reader.ReadBytes(5)
                If maximum <> &HFFFF Then
                    Dim length As UShort = reader.ReadUInt16()
                    Return If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(reader.ReadBytes(length)))
                End If
                If reader.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                Dim text As New MemoryStream()
                Do
                    Dim chunk As Integer = reader.ReadInt32()
                    If chunk = 0 Then Return Encoding.Unicode.GetString(text.ToArray())
                    text.Write(reader.ReadBytes(chunk))
                Loop
            Case &H63 ' NTEXT
                reader.ReadInt32()
                reader.ReadBytes(5)
                Dim length As Integer = reader.ReadInt32()
                Return If(length = -1, DBNull.Value, Encoding.Unicode.GetString(reader.ReadBytes(length)))
            Case Else
                ' Parameters of any other TDS type are refused here, where SQL Server accepts
                ' them.
                Throw New NotSupportedException("TDS type " & type.ToString("X2"))
        End Select
    End Function

    ' Runs the statement on SQLite and writes its result set or its row count; a failure goes back as an SQL error.
    Private Sub Execute(database As SqliteConnection, sql As String, parameters As List(Of KeyValuePair(Of String, Object)), writer As BinaryWriter)
        ' T-SQL joins strings with +, SQLite with ||.
        sql = Regex.Replace(sql, "(?<='\s*)\+|\+(?=\s*')", "||")
        Try
            ' One lock serves all connections, so statements from different clients run one at a
            ' time; SQL Server runs sessions side by side.
            SyncLock Gate
                Using command As New SqliteCommand(sql, database)
                    For Each parameter In parameters
                        command.Parameters.AddWithValue(parameter.Key, parameter.Value)
                    Next
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        If reader.FieldCount = 0 Then
                            WriteDone(writer, &H10, reader.RecordsAffected)
                        Else
                            WriteResults(reader, writer)
                        End If
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            ' Every failure goes back with SQLite's message, the fixed number 50000 and the same
            ' class and state bytes. SQL Server sends each error with its own number.
            Dim message As Byte() = Encoding.Unicode.GetBytes(ex.Message)
            writer.Write(CByte(&HAA))
            writer.Write(CUShort(4 + 1 + 1 + 2 + message.Length + 1 + 1 + 4))
            writer.Write(50000)
            writer.Write(New Byte() {1, 16})
            writer.Write(CUShort(ex.Message.Length))
            writer.Write(message)
            writer.Write(New Byte() {0, 0})
            writer.Write(0)
            WriteDone(writer, 2, 0)
        End Try
    End Sub

    Private Sub WriteResults(reader As SqliteDataReader, writer As BinaryWriter)
        Dim rows As New List(Of Object())
        Do While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        Loop
        ' A column is int when its values are integers (or, with no values, when it is declared so), else nvarchar.
        Dim integers(reader.FieldCount - 1) As Boolean
        writer.Write(CByte(&H81))
        writer.Write(CUShort(reader.FieldCount))
        For column As Integer = 0 To reader.FieldCount - 1
            Dim index As Integer = column
            Dim values = rows.Select(Function(row) row(index)).Where(Function(value) value IsNot DBNull.Value).ToList()
            Dim declared As String = reader.GetDataTypeName(column).ToUpperInvariant()
            integers(column) = If(values.Count = 0, declared.Contains("INT") OrElse declared = "BIT", values.All(Function(value) TypeOf value Is Long))
            writer.Write(0)
            writer.Write(CUShort(1))
            If integers(column) Then
                writer.Write(New Byte() {&H26, 4})
            Else
                writer.Write(New Byte() {&HE7, &H40, &H1F})
                writer.Write(Collation)
            End If
            writer.Write(CByte(reader.GetName(column).Length))
            writer.Write(Encoding.Unicode.GetBytes(reader.GetName(column)))
        Next
        For Each row In rows
            writer.Write(CByte(&HD1))
            For column As Integer = 0 To row.Length - 1
                If row(column) Is DBNull.Value Then
                    writer.Write(If(integers(column), New Byte() {0}, New Byte() {&HFF, &HFF}))
                ElseIf integers(column) Then
                    writer.Write(CByte(4))
                    writer.Write(CInt(row(column)))
                Else
                    Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture))
                    writer.Write(CUShort(text.Length))
                    writer.Write(text)
                End If
            Next
        Next
        WriteDone(writer, &H10, rows.Count)
    End Sub

    Private Sub WriteDone(writer As BinaryWriter, status As UShort, count As Long)
        writer.Write(CByte(&HFD))
        writer.Write(status)
        writer.Write(CUShort(&HC1))
        writer.Write(count)
    End Sub

End Module

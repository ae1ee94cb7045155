' Stand-in for the SQL Server that holds the database Cottages; it is not SQL Server. It listens on
' 127.0.0.1:1433, answers the TDS that the site's SqlClient sends (no encryption, any SQL login is taken)
' and hands each statement with its parameters to an in-memory SQLite database, which does the work.
' The script named on the command line (db/Cottages.sql) runs when it starts.
Module TdsServer
    ReadOnly Db As New SqliteConnection("Data Source=:memory:")
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(ByVal args As String())
        Db.Open()
        Call New SqliteCommand(File.ReadAllText(args(0)), Db).ExecuteNonQuery()
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    ' Reads each message, packet by packet up to the one marked last, and sends back the answer in one packet.
    Sub Serve(ByVal client As TcpClient)
        Using client
            Try
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New BinaryReader(stream)
                Do
                    Dim message As New MemoryStream
                    Dim head As Byte()
                    Do
                        head = reader.ReadBytes(8)
                        If head.Length < 8 Then Return
                        message.Write(reader.ReadBytes(head(2) * 256 + head(3) - 8))
                    Loop Until (head(1) And 1) = 1
                    message.Position = 0
                    Dim body As Byte()
                    SyncLock Db
                        body = Answer(head(0), New BinaryReader(message))
                    End SyncLock
                    Dim length As Integer = body.Length + 8
                    stream.Write(New Byte() {4, 1, CByte(length >> 8), CByte(length And 255), 0, 0, 1, 0})
                    stream.Write(body)
                Loop
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    Function Answer(ByVal type As Byte, ByVal message As BinaryReader) As Byte()
        Dim output As New MemoryStream
        Dim w As New BinaryWriter(output)
        Select Case type
            Case &H12 ' PRELOGIN: option VERSION, and option ENCRYPTION = not supported
                w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
            Case &H10 ' LOGIN7: ENVCHANGE to the SQL collation, LOGINACK for TDS 7.4, DONE
                w.Write(New Byte() {&HE3, 8, 0, 7, 5})
                w.Write(Collation)
                w.Write(New Byte() {0, &HAD, 26, 0, 1, &H74, 0, 0, 4})
                WriteName(w, "Cottages")
                w.Write(New Byte() {16, 0, 0, 0})
                WriteDone(w, 0)
            Case &H1 ' SQL batch: ALL_HEADERS, then the text
                message.BaseStream.Position = message.ReadInt32()
                Query(w, New SqliteCommand(Encoding.Unicode.GetString(message.ReadBytes(CInt(message.BaseStream.Length))), Db))
            Case &H3 ' RPC of sp_executesql: the statement, the declarations, then the values by name
                message.BaseStream.Position = message.ReadInt32() + 6
                Dim command As New SqliteCommand("", Db)
                Dim index As Integer = 0
                While message.BaseStream.Position < message.BaseStream.Length
                    Dim name As String = Encoding.Unicode.GetString(message.ReadBytes(message.ReadByte() * 2))
                    message.ReadBytes(9) ' status, type nvarchar, max length, collation
                    Dim size As UShort = message.ReadUInt16()
                    Dim value As Object = DBNull.Value
                    If size <> &HFFFFUS Then value = Encoding.Unicode.GetString(message.ReadBytes(size))
                    If index = 0 Then command.CommandText = value
                    If index > 1 Then command.Parameters.AddWithValue(name, value)
                    index += 1
                End While
                Query(w, command)
        End Select
        Return output.ToArray()
    End Function

    ' Sends the rows as COLMETADATA and ROW tokens: bit columns as BITN, the others as nvarchar.
    Sub Query(ByVal w As BinaryWriter, ByVal command As SqliteCommand)
        Using reader As SqliteDataReader = command.ExecuteReader()
            Dim count As Long = 0
            w.Write(CByte(&H81))
            w.Write(CShort(reader.FieldCount))
            For i As Integer = 0 To reader.FieldCount - 1
                w.Write(New Byte() {0, 0, 0, 0, 1, 0})
                If IsBit(reader, i) Then
                    w.Write(New Byte() {&H68, 1})
                Else
                    w.Write(New Byte() {&HE7, &H40, &H1F})
                    w.Write(Collation)
                End If
                WriteName(w, reader.GetName(i))
            Next
            While reader.Read()
                w.Write(CByte(&HD1))
                For i As Integer = 0 To reader.FieldCount - 1
                    If IsBit(reader, i) Then
                        w.Write(New Byte() {1, reader.GetByte(i)})
                    ElseIf reader.IsDBNull(i) Then
                        w.Write(&HFFFFUS)
                    Else
                        Dim text As Byte() = Encoding.Unicode.GetBytes(reader.GetString(i))
                        w.Write(CUShort(text.Length))
                        w.Write(text)
                    End If
                Next
                count += 1
            End While
            WriteDone(w, count)
        End Using
    End Sub

    Function IsBit(ByVal reader As SqliteDataReader, ByVal i As Integer) As Boolean
        Return reader.GetDataTypeName(i) = "bit"
    End Function

    Sub WriteName(ByVal w As BinaryWriter, ByVal name As String)
        w.Write(CByte(name.Length))
        w.Write(Encoding.Unicode.GetBytes(name))
    End Sub

    Sub WriteDone(ByVal w As BinaryWriter, ByVal count As Long)
        w.Write(New Byte() {&HFD, &H10, 0, &HC1, 0})
        w.Write(count)
    End Sub
End Module

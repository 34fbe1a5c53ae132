' Stand-in for SQL Server (none is to be had here): a small TDS server for System.Data.SqlClient.
' It listens on 127.0.0.1, answers pre-login and login, and runs each sp_executesql call with its
' parameters on a SQLite file attached as the schema dbo; it answers the rows changed, or the error
' as SQL Server does. Usage: mono SqlServerStandIn.exe <port> <data file> <schema script for a new file>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Module SqlServerStandIn
    Private db As SqliteConnection

    Sub Main(args As String())
        Dim isNew = Not File.Exists(args(1))
        db = New SqliteConnection("Data Source=:memory:")
        db.Open()
        Execute("ATTACH @file AS dbo", New Dictionary(Of String, Object) From {{"@file", args(1)}})
        If isNew Then Execute(File.ReadAllText(args(2)), New Dictionary(Of String, Object))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0) & ", data in " & args(1))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim connection As New Thread(Sub() Serve(client))
            connection.IsBackground = True
            connection.Start()
        Loop
    End Sub

    ' One pooled connection carries many messages, until the client closes it.
    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Select Case type
                        Case &H12 : Send(stream, PreLoginAnswer())
                        Case &H10 : Send(stream, LoginAnswer(message))
                        Case &H3 : Send(stream, RpcAnswer(message))
                        Case Else : Send(stream, Failure("Message type " & type & " is not supported"))
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' Joins the packets of one message: 8-byte header (type, status, length big-endian, ...), then data.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFull(stream, header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(stream, data) Then Return Nothing
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFull(stream As Stream, buffer As Byte()) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim count = stream.Read(buffer, read, buffer.Length - read)
            If count = 0 Then Return False
            read += count
        End While
        Return True
    End Function

    ' Answers are small: one reply packet (type 4) each.
    Private Sub Send(stream As Stream, message As Byte())
        Dim length = message.Length + 8
        stream.Write(New Byte() {4, 1, CByte(length >> 8), CByte(length And 255), 0, 0, 1, 0}, 0, 8)
        stream.Write(message, 0, message.Length)
    End Sub

    Private Function PreLoginAnswer() As Byte()
        ' Options (number, offset, length): VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS; then their data.
        Return New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                           16, 0, 0, 0, 0, 0, 2, 0, 0}
    End Function

    Private Function LoginAnswer(login As Byte()) As Byte()
        Dim database = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), 2 * BitConverter.ToUInt16(login, 70))
        Dim tokens As New MemoryStream(), w As New BinaryWriter(tokens)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + 2 * database.Length)) : w.Write(CByte(1))
        WriteBVarChar(w, database) : w.Write(CByte(0))
        w.Write(CByte(&HE3)) : w.Write(CUShort(8)) : w.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0})
        Const program = "SQL Server stand-in"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + 2 * program.Length)) : w.Write(New Byte() {1, &H74, 0, 0, 4})
        WriteBVarChar(w, program) : w.Write(New Byte() {16, 0, 0, 0})
        WriteDone(w, 0, 0)
        Return tokens.ToArray()
    End Function

    ' sp_executesql: the statement, its declarations, then the named values.
    Private Function RpcAnswer(message As Byte()) As Byte()
        Try
            Dim r As New BinaryReader(New MemoryStream(message))
            r.ReadBytes(r.ReadInt32() - 4 + 6)  ' ALL_HEADERS, procedure id, option flags
            Dim statement As String = Nothing
            Dim values As New Dictionary(Of String, Object)
            Dim index = 0
            While r.BaseStream.Position < message.Length
                Dim name = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte()))
                r.ReadByte()
                Dim value = ReadValue(r)
                If index = 0 Then statement = CStr(value)
                If index >= 2 Then values(name) = value
                index += 1
            End While
            Dim tokens As New MemoryStream(), w As New BinaryWriter(tokens)
            WriteDone(w, &H10, Execute(statement, values))
            Return tokens.ToArray()
        Catch ex As Exception
            Return Failure(ex.Message)
        End Try
    End Function

    Private Function ReadValue(r As BinaryReader) As Object
        Select Case r.ReadByte()
            Case &HE7 ' NVARCHAR: max length, collation, byte count, UTF-16 text
                r.ReadBytes(7)
                Dim size = r.ReadUInt16()
                If size = &HFFFF Then Return DBNull.Value
                Return Encoding.Unicode.GetString(r.ReadBytes(size))
            Case &H26 ' INTN: max length, then length and little-endian integer
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return r.ReadByte()
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case Else
                Throw New NotSupportedException("Parameter type is not supported")
        End Select
    End Function

    Private Function Execute(sql As String, values As Dictionary(Of String, Object)) As Integer
        SyncLock db
            Using cmd As New SqliteCommand(sql, db)
                For Each value In values
                    cmd.Parameters.AddWithValue(value.Key, value.Value)
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End SyncLock
    End Function

    ' ERROR token (number, state, class, message, server, procedure, line), then DONE with the error bit.
    Private Function Failure(message As String) As Byte()
        Dim tokens As New MemoryStream(), w As New BinaryWriter(tokens)
        w.Write(CByte(&HAA)) : w.Write(CUShort(14 + 2 * message.Length))
        w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
        w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(0)
        WriteDone(w, 2, 0)
        Return tokens.ToArray()
    End Function

    Private Sub WriteDone(w As BinaryWriter, status As Integer, rows As Long)
        w.Write(CByte(&HFD)) : w.Write(CUShort(status)) : w.Write(CUShort(0)) : w.Write(rows)
    End Sub

    Private Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Module

' Stand-in for Microsoft SQL Server, which cannot be had here. It listens on 127.0.0.1, speaks the
' part of TDS 7.4 that System.Data.SqlClient sends (PRELOGIN without encryption, LOGIN7, SQL
' batches, RPC sp_executesql, attention) and hands the SQL, turned from T-SQL into SQLite's
' dialect, to one SQLite database file through Microsoft.Data.Sqlite.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    Public DatabaseFile As String

    ''' <summary>
    ''' Arguments: port (1433), database file (WGRData.db), schema run on a new file.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        DatabaseFile = Path.GetFullPath(If(args.Length > 1, args(1), "WGRData.db"))
        If args.Length > 2 AndAlso Not File.Exists(DatabaseFile) Then
            Using db As New SqliteConnection("Data Source=" & DatabaseFile)
                db.Open()
                Using cmd As New SqliteCommand(File.ReadAllText(args(2)), db)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Call New TdsSession(client).Run())
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module

''' <summary>
''' One client connection: reads TDS messages and answers each one.
''' </summary>
Class TdsSession
    Private Const PACKET_SIZE As Integer = 4096
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream
    Private Db As SqliteConnection

    Public Sub New(ByVal client As TcpClient)
        Me.Client = client
        Stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Db = New SqliteConnection("Data Source=" & DatabaseFile)
            Db.Open()
            Dim type As Byte
            Dim message As Byte() = ReadMessage(type)
            While message IsNot Nothing
                Try
                    Send(Answer(type, message))
                Catch ex As Exception When Not TypeOf ex Is IOException
                    Send(New TokenWriter().Error(ex.Message).Done(&HFD, 2, 0, 0).ToArray())
                End Try
                message = ReadMessage(type)
            End While
        Catch ex As IOException
        Finally
            If Db IsNot Nothing Then Db.Dispose()
            Client.Close()
        End Try
    End Sub

    Private Function Answer(ByVal type As Byte, ByVal message As Byte()) As Byte()
        Select Case type
            Case 18 : Return PreloginResponse()
            Case 16 : Return LoginResponse()
            Case 1 : Return Execute(Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message)), New List(Of KeyValuePair(Of String, Object)), False)
            Case 3 : Return ExecuteRpc(message)
            ' Messages are answered one at a time, so an attention is read only after the running
            ' batch has finished and cannot stop it; SQL Server cancels the batch that is running.
            Case 6 : Return New TokenWriter().Done(&HFD, &H20, 0, 0).ToArray()
        End Select
        Return New TokenWriter().Error("TDS message type " & type & " is not supported").Done(&HFD, 2, 0, 0).ToArray()
    End Function

    ''' <summary>
    ''' Joins the packets of one message up to the one marked end of message; Nothing at the end
    ''' of the connection.
    ''' </summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(header) Then Return Nothing
            type = header(0)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not ReadFully(body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(ByVal buffer As Byte()) As Boolean
        Dim offset As Integer = 0
        While offset < buffer.Length
            Dim count As Integer = Stream.Read(buffer, offset, buffer.Length - offset)
            If count = 0 Then Return False
            offset += count
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a tabular result message, cut into packets.
    ''' </summary>
    Private Sub Send(ByVal payload As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(PACKET_SIZE - 8, payload.Length - offset)
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(offset + size = payload.Length, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = packetId
            Buffer.BlockCopy(payload, offset, packet, 8, size)
            Stream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
        Loop While offset < payload.Length
    End Sub

    Private Shared Function HeadersLength(ByVal message As Byte()) As Integer
        Return BitConverter.ToInt32(message, 0)
    End Function

    ''' <summary>
    ''' Version 15.0, no encryption, no instance check, no MARS.
    ''' </summary>
    Private Shared Function PreloginResponse() As Byte()
        Return New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                           15, 0, 7, &HD0, 0, 0, 2, 0, 0}
    End Function

    ''' <summary>
    ''' Every login is accepted without reading the LOGIN7 request. Any user name, password or
    ''' database succeeds, the session is always in WGRData and the packet size is always 4096. SQL
    ''' Server checks the credentials, opens the requested database and takes the packet size the
    ''' client asks for.
    ''' </summary>
    Private Shared Function LoginResponse() As Byte()
        Dim w As New TokenWriter()
        w.EnvChange(1, "WGRData", "master")
        w.U8(&HE3).U16(8).U8(7).U8(5).Bytes(TokenWriter.Collation).U8(0)
        w.EnvChange(4, PACKET_SIZE.ToString(), PACKET_SIZE.ToString())
        Dim name As String = "Microsoft SQL Server"
        w.U8(&HAD).U16(10 + name.Length * 2).U8(1).Bytes(New Byte() {&H74, 0, 0, 4}).BVarChar(name).Bytes(New Byte() {15, 0, 7, &HD0})
        Return w.Done(&HFD, 0, 0, 0).ToArray()
    End Function

    ''' <summary>
    ''' RPC: only sp_executesql, whose first parameter is the statement, the second the parameter
    ''' declarations and the rest the parameter values.
    ''' </summary>
    Private Function ExecuteRpc(ByVal message As Byte()) As Byte()
        Dim r As New TdsReader(message, HeadersLength(message))
        Dim nameLength As Integer = r.U16()
        Dim procedure As String = If(nameLength = &HFFFF, If(r.U16() = 10, "sp_executesql", "?"), r.Chars(nameLength))
        r.U16()
        If procedure.ToLowerInvariant() <> "sp_executesql" Then
            Return New TokenWriter().Error("Could not find stored procedure '" & procedure & "'.").Done(&HFE, 2, 0, 0).ToArray()
        End If
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While Not r.AtEnd
            Dim name As String = r.Chars(r.U8())
            r.U8()
            values.Add(New KeyValuePair(Of String, Object)(name, r.Value()))
        End While
        Dim statement As String = CStr(values(0).Value)
        Return Execute(statement, values.GetRange(2, values.Count - 2), True)
    End Function

    ''' <summary>
    ''' Runs the batch and answers with its result sets and row counts, or with the error.
    ''' </summary>
    Private Function Execute(ByVal sql As String, ByVal values As List(Of KeyValuePair(Of String, Object)), ByVal inProcedure As Boolean) As Byte()
        Dim w As New TokenWriter()
        Dim doneToken As Byte = If(inProcedure, CByte(&HFF), CByte(&HFD))
        Try
            Using cmd As New SqliteCommand(TSql.Translate(sql), Db)
                For Each value As KeyValuePair(Of String, Object) In values
                    cmd.Parameters.AddWithValue(value.Key, TSql.ToSqlite(value.Value))
                Next
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then w.ResultSet(reader, doneToken)
                    Loop While reader.NextResult()
                    If reader.RecordsAffected >= 0 Then w.Done(doneToken, &H11, &HC5, reader.RecordsAffected)
                End Using
            End Using
        Catch ex As Exception
            ' The SqlException the page sees carries SQLite's or Microsoft.Data.Sqlite's message
            ' text, not SQL Server's wording for the same fault.
            w.Error(ex.Message)
            Return If(inProcedure, w.Done(&HFE, 2, 0, 0), w.Done(&HFD, 2, 0, 0)).ToArray()
        End Try
        If inProcedure Then w.U8(&H79).I32(0).Done(&HFE, 0, 0, 0) Else w.Done(&HFD, 0, 0, 0)
        Return w.ToArray()
    End Function
End Class

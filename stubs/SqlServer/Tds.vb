' Part of the SQL Server stand-in: the TDS tokens it writes and the RPC parameters it reads.
Imports System.Globalization
Imports Microsoft.Data.Sqlite

''' <summary>
''' Builds the tokens of one tabular result message.
''' </summary>
Class TokenWriter
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Friend Const TYPE_INT As Byte = &H26, TYPE_BIT As Byte = &H68, TYPE_FLOAT As Byte = &H6D
    Friend Const TYPE_DATETIME As Byte = &H6F, TYPE_NVARCHAR As Byte = &HE7
    Private Const MAX_CHARS As Integer = 4000
    Private ReadOnly Buffer As New MemoryStream()

    Public Function U8(ByVal value As Integer) As TokenWriter
        Buffer.WriteByte(CByte(value And &HFF))
        Return Me
    End Function

    Public Function U16(ByVal value As Integer) As TokenWriter
        Return Bytes(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Function

    Public Function I32(ByVal value As Integer) As TokenWriter
        Return Bytes(BitConverter.GetBytes(value))
    End Function

    Public Function I64(ByVal value As Long) As TokenWriter
        Return Bytes(BitConverter.GetBytes(value))
    End Function

    Public Function Bytes(ByVal data As Byte()) As TokenWriter
        Buffer.Write(data, 0, data.Length)
        Return Me
    End Function

    Public Function BVarChar(ByVal text As String) As TokenWriter
        Return U8(text.Length).Bytes(Encoding.Unicode.GetBytes(text))
    End Function

    Public Function EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String) As TokenWriter
        Return U8(&HE3).U16(3 + 2 * (newValue.Length + oldValue.Length)).U8(type).BVarChar(newValue).BVarChar(oldValue)
    End Function

    Public Function Done(ByVal token As Integer, ByVal status As Integer, ByVal command As Integer, ByVal count As Long) As TokenWriter
        Return U8(token).U16(status).U16(command).I64(count)
    End Function

    ''' <summary>
    ''' An error of severity 16, which the client raises as a SqlException.
    ''' </summary>
    Public Function [Error](ByVal message As String) As TokenWriter
        If message.Length > MAX_CHARS Then message = message.Substring(0, MAX_CHARS)
        Dim server As String = "WGRSQL"
        U8(&HAA).U16(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4)
        I32(50000).U8(1).U8(16).U16(message.Length).Bytes(Encoding.Unicode.GetBytes(message))
        Return BVarChar(server).BVarChar("").I32(1)
    End Function

    ''' <summary>
    ''' Column metadata, the rows and their count. A column's type comes from its declared type,
    ''' or for an expression from the first row's value; a column whose values do not fit it is
    ''' sent as nvarchar.
    ''' </summary>
    Public Sub ResultSet(ByVal reader As SqliteDataReader, ByVal doneToken As Integer)
        ' Columns are sent only as int, bigint, bit, float, datetime or nvarchar(4000). A decimal
        ' column reaches the client as a Double, not a Decimal as from SQL Server.
        Dim count As Integer = reader.FieldCount
        Dim types(count - 1) As Byte
        Dim declared(count - 1) As String
        For i As Integer = 0 To count - 1
            declared(i) = reader.GetDataTypeName(i).ToUpperInvariant()
        Next
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(count - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
        End While
        U8(&H81).U16(count)
        For i As Integer = 0 To count - 1
            types(i) = ColumnType(declared(i))
            For Each row As Object() In rows
                If Not Fits(types(i), row(i)) Then types(i) = TYPE_NVARCHAR
            Next
            I32(0).U16(1).U8(types(i))
            Select Case types(i)
                Case TYPE_NVARCHAR : U16(MAX_CHARS * 2).Bytes(Collation)
                Case TYPE_INT : U8(If(declared(i) = "BIGINT", 8, 4))
                Case TYPE_BIT : U8(1)
                Case Else : U8(8)
            End Select
            BVarChar(reader.GetName(i))
        Next
        For Each row As Object() In rows
            U8(&HD1)
            For i As Integer = 0 To count - 1
                Cell(types(i), declared(i) = "BIGINT", row(i))
            Next
        Next
        Done(doneToken, &H11, &HC1, rows.Count)
    End Sub

    Private Shared Function ColumnType(ByVal declared As String) As Byte
        If declared = "BIT" Then Return TYPE_BIT
        If declared.Contains("DATE") Then Return TYPE_DATETIME
        If declared.Contains("INT") Then Return TYPE_INT
        If declared = "REAL" OrElse declared.Contains("FLOAT") OrElse declared.Contains("DECIMAL") OrElse declared.Contains("NUMERIC") Then Return TYPE_FLOAT
        Return TYPE_NVARCHAR
    End Function

    Private Shared Function Fits(ByVal type As Byte, ByVal value As Object) As Boolean
        If TypeOf value Is DBNull Then Return True
        Try
            Convert(type, value)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function Convert(ByVal type As Byte, ByVal value As Object) As Object
        Dim invariant As CultureInfo = CultureInfo.InvariantCulture
        Select Case type
            Case TYPE_INT : Return System.Convert.ToInt64(value, invariant)
            Case TYPE_BIT : Return System.Convert.ToInt64(value, invariant) <> 0
            Case TYPE_FLOAT : Return System.Convert.ToDouble(value, invariant)
            Case TYPE_DATETIME : Return DateTime.Parse(CStr(value), invariant)
            Case Else
                If TypeOf value Is Double Then Return CDbl(value).ToString("R", invariant)
                Return System.Convert.ToString(value, invariant)
        End Select
    End Function

    Private Sub Cell(ByVal type As Byte, ByVal isBig As Boolean, ByVal value As Object)
        If TypeOf value Is DBNull Then
            If type = TYPE_NVARCHAR Then U16(&HFFFF) Else U8(0)
            Return
        End If
        Dim converted As Object = Convert(type, value)
        Select Case type
            Case TYPE_INT
                If isBig Then U8(8).I64(CLng(converted)) Else U8(4).I32(CInt(converted))
            Case TYPE_BIT : U8(1).U8(If(CBool(converted), 1, 0))
            Case TYPE_FLOAT : U8(8).Bytes(BitConverter.GetBytes(CDbl(converted)))
            Case TYPE_DATETIME
                Dim time As DateTime = CDate(converted)
                U8(8).I32((time.Date - New DateTime(1900, 1, 1)).Days).I32(CInt(Math.Round(time.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim text As String = CStr(converted)
                ' Text longer than 4000 characters is cut off, while SQL Server returns the whole
                ' value of an nvarchar(max) column.
                If text.Length > MAX_CHARS Then text = text.Substring(0, MAX_CHARS)
                U16(text.Length * 2).Bytes(Encoding.Unicode.GetBytes(text))
        End Select
    End Sub

    Public Function ToArray() As Byte()
        Return Buffer.ToArray()
    End Function
End Class

''' <summary>
''' Reads the fields of an RPC request: names and the parameter values of the types the client
''' sends (int, bigint, decimal, float, bit, datetime, nvarchar, varchar, ntext, text,
''' NULL).
''' </summary>
Class TdsReader
    Private ReadOnly Data As Byte()
    Private Position As Integer

    Public Sub New(ByVal data As Byte(), ByVal position As Integer)
        Me.Data = data
        Me.Position = position
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Position >= Data.Length
        End Get
    End Property

    Public Function U8() As Integer
        Position += 1
        Return Data(Position - 1)
    End Function

    Public Function U16() As Integer
        Position += 2
        Return BitConverter.ToUInt16(Data, Position - 2)
    End Function

    Private Function Take(ByVal count As Integer) As Byte()
        Dim part(count - 1) As Byte
        Array.Copy(Data, Position, part, 0, count)
        Position += count
        Return part
    End Function

    Public Function Chars(ByVal count As Integer) As String
        Return Encoding.Unicode.GetString(Take(count * 2))
    End Function

    ''' <summary>
    ''' Any parameter type not handled below, such as varbinary or uniqueidentifier, ends the
    ''' request with an error, while SQL Server accepts them.
    ''' </summary>
    Public Function Value() As Object
        Dim type As Integer = U8()
        Select Case type
            Case TokenWriter.TYPE_INT, TokenWriter.TYPE_BIT, TokenWriter.TYPE_FLOAT, TokenWriter.TYPE_DATETIME
                U8()
                Dim length As Integer = U8()
                If length = 0 Then Return DBNull.Value
                Dim raw As Byte() = Take(length)
                Select Case type
                    Case TokenWriter.TYPE_BIT : Return raw(0) <> 0
                    Case TokenWriter.TYPE_FLOAT : Return If(length = 4, CDbl(BitConverter.ToSingle(raw, 0)), BitConverter.ToDouble(raw, 0))
                    Case TokenWriter.TYPE_DATETIME
                        If length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(raw, 0)).AddMinutes(BitConverter.ToUInt16(raw, 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(raw, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(raw, 4) / 0.3))
                    Case Else
                        Select Case length
                            Case 1 : Return CLng(raw(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(raw, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(raw, 0))
                            Case Else : Return BitConverter.ToInt64(raw, 0)
                        End Select
                End Select
            Case &H6A, &H6C
                U8() : U8()
                Dim scale As Integer = U8()
                Dim length As Integer = U8()
                If length = 0 Then Return DBNull.Value
                Dim positive As Boolean = U8() = 1
                Dim magnitude(15) As Byte
                Array.Copy(Take(length - 1), magnitude, length - 1)
                Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), Not positive, CByte(scale))
            Case TokenWriter.TYPE_NVARCHAR, &HA7, &HEF, &HAF
                Dim maxLength As Integer = U16()
                Take(5)
                Dim raw As Byte()
                If maxLength = &HFFFF Then
                    If BitConverter.ToInt64(Data, Position) = -1 Then
                        Position += 8
                        Return DBNull.Value
                    End If
                    Position += 8
                    Dim chunks As New MemoryStream()
                    Dim chunk As Integer = BitConverter.ToInt32(Take(4), 0)
                    While chunk > 0
                        chunks.Write(Take(chunk), 0, chunk)
                        chunk = BitConverter.ToInt32(Take(4), 0)
                    End While
                    raw = chunks.ToArray()
                Else
                    Dim length As Integer = U16()
                    If length = &HFFFF Then Return DBNull.Value
                    raw = Take(length)
                End If
                ' varchar and text bytes are decoded as ISO-8859-1 whatever the collation's code
                ' page. Bytes that a Windows code page maps differently therefore come out as
                ' other characters than SQL Server would store.
                Return If(type = TokenWriter.TYPE_NVARCHAR OrElse type = &HEF, Encoding.Unicode.GetString(raw), Encoding.Latin1.GetString(raw))
            Case &H63, &H23
                Position += 4
                Take(5)
                Dim length As Integer = BitConverter.ToInt32(Take(4), 0)
                If length = -1 Then Return DBNull.Value
                Return If(type = &H63, Encoding.Unicode.GetString(Take(length)), Encoding.Latin1.GetString(Take(length)))
            Case &H1F
                Return DBNull.Value
        End Select
        Throw New NotSupportedException("TDS type 0x" & type.ToString("X2") & " is not supported")
    End Function
End Class

' Part of the SQL Server stand-in: turns the T-SQL that the site sends into SQLite's dialect.
Imports System.Globalization
Imports System.Text.RegularExpressions

Module TSql
    Private ReadOnly Prefix As New Regex("(\[?WGRData\]?\.)?\[?\bdbo\]?\.", RegexOptions.IgnoreCase)
    Private ReadOnly Top As New Regex("^\s*SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
    Private ReadOnly DateLike As New Regex("^\s*\d{1,4}[-/.]\d{1,2}[-/.]\d{1,4}([ T].*)?$")
    Private ReadOnly StatementStart As String() = {"DELETE", "INSERT", "UPDATE", "SELECT"}

    ''' <summary>
    ''' Drops the database and schema names, ends each statement of a batch with a semicolon and
    ''' turns TOP n, also in each member of a UNION, into LIMIT n.
    ''' </summary>
    Public Function Translate(ByVal sql As String) As String
        ' Any other T-SQL syntax passes through unchanged, so it works only where SQLite accepts
        ' the same text.
        sql = Prefix.Replace(sql, "")
        Dim words As List(Of KeyValuePair(Of Integer, String)) = TopLevelWords(sql)
        Dim statements As New List(Of String)
        Dim start As Integer = 0
        For k As Integer = 1 To words.Count - 1
            Dim previous As String = words(k - 1).Value
            If Array.IndexOf(StatementStart, words(k).Value) >= 0 AndAlso previous <> "UNION" AndAlso previous <> "ALL" Then
                statements.Add(Statement(sql.Substring(start, words(k).Key - start)))
                start = words(k).Key
            End If
        Next
        statements.Add(Statement(sql.Substring(start)))
        Return String.Join(";" & vbLf, statements)
    End Function

    Private Function Statement(ByVal sql As String) As String
        Dim words As List(Of KeyValuePair(Of Integer, String)) = TopLevelWords(sql)
        Dim members As New List(Of String)
        Dim operators As New List(Of String)
        Dim start As Integer = 0
        For k As Integer = 0 To words.Count - 1
            If words(k).Value = "UNION" Then
                members.Add(sql.Substring(start, words(k).Key - start))
                Dim all As Boolean = k + 1 < words.Count AndAlso words(k + 1).Value = "ALL"
                operators.Add(If(all, " UNION ALL ", " UNION "))
                start = If(all, words(k + 1).Key + 3, words(k).Key + 5)
            End If
        Next
        members.Add(sql.Substring(start))
        Dim result As New StringBuilder()
        For k As Integer = 0 To members.Count - 1
            Dim member As String = members(k)
            Dim match As Match = Top.Match(member)
            If match.Success Then
                member = "SELECT " & match.Groups(1).Value & member.Substring(match.Length) & " LIMIT " & match.Groups(2).Value
                If members.Count > 1 Then member = "SELECT * FROM (" & member & ")"
            End If
            If k > 0 Then result.Append(operators(k - 1))
            result.Append(member)
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' The words outside quotes, brackets and parentheses, upper-cased, with their positions.
    ''' </summary>
    Private Function TopLevelWords(ByVal sql As String) As List(Of KeyValuePair(Of Integer, String))
        Dim words As New List(Of KeyValuePair(Of Integer, String))
        Dim depth As Integer = 0
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If c = "'"c Then
                Do
                    i = sql.IndexOf("'"c, i + 1)
                    If i < 0 Then i = sql.Length
                Loop While i + 1 < sql.Length AndAlso sql(i + 1) = "'"c AndAlso Increment(i)
            ElseIf c = "["c Then
                i = sql.IndexOf("]"c, i)
                If i < 0 Then i = sql.Length
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                depth -= 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c Then
                Dim first As Integer = i
                While i + 1 < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i + 1)) OrElse sql(i + 1) = "_"c OrElse sql(i + 1) = "@"c)
                    i += 1
                End While
                If depth = 0 Then words.Add(New KeyValuePair(Of Integer, String)(first, sql.Substring(first, i - first + 1).ToUpperInvariant()))
            End If
            i += 1
        End While
        Return words
    End Function

    Private Function Increment(ByRef i As Integer) As Boolean
        i += 1
        Return True
    End Function

    ''' <summary>
    ''' A parameter value as SQLite stores it. Times, and strings that SQL Server would convert to a
    ''' time, such as "12/14/2026 1:47:14 AM", become "yyyy-MM-dd HH:mm:ss.fff", which the
    ''' DATETIME columns hold and compare as text.
    ''' </summary>
    Public Function ToSqlite(ByVal value As Object) As Object
        Dim time As DateTime
        ' A string of this shape is converted even when it is bound to a text column, so a value
        ' like "1/2/2026" is stored as "2026-01-02 00:00:00.000"; SQL Server keeps an nvarchar
        ' parameter as it was sent.
        If TypeOf value Is String AndAlso DateLike.IsMatch(CStr(value)) AndAlso
                DateTime.TryParse(CStr(value), CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, time) Then
            value = time
        End If
        If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        ' Decimals become doubles, so digits beyond a double's precision are lost, unlike in a SQL
        ' Server decimal column.
        If TypeOf value Is Decimal Then Return CDbl(value)
        If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
        Return value
    End Function
End Module

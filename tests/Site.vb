Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the site with the README's start command once for all tests, and stops it at the end.
''' </summary>
Public Class Site
    Implements IDisposable
    ''' <summary>
    ''' The site has to listen on this address, and every Browser uses it as its base.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:8080/"
    Public Shared ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' The site's C:\WGRLog folder is this run folder, as AdminTests shows by writing here and
    ''' seeing the C:\WGRLog path on the page.
    ''' </summary>
    Public Shared ReadOnly LogFolder As String = Path.Combine(Root, "run", "C:", "WGRLog")
    Private ReadOnly Server As Process

    Public Sub New()
        ' start.sh is run by bash from the repository root.
        Server = Process.Start(New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root})
        Dim deadline As DateTime = DateTime.Now.AddMinutes(3)
        Using client As New HttpClient()
            ' Polls a page that needs no sign-in every 500 ms, for up to three minutes. A refused
            ' connection surfaces from .Result as an AggregateException and is swallowed, and a
            ' non-success status also keeps the loop going.
            Do
                Try
                    If client.GetAsync(Url & "NodeDetail_WSTM.aspx").Result.IsSuccessStatusCode Then Exit Do
                Catch ex As AggregateException
                End Try
                If DateTime.Now > deadline Then Throw New TimeoutException("The site did not answer.")
                Threading.Thread.Sleep(500)
            Loop
        End Using
    End Sub

    Private Shared Function FindRoot() As String
        Dim folder As String = AppContext.BaseDirectory
        ' Walks up from the test binaries to the first folder holding start.sh. If none exists up
        ' to the drive root, GetDirectoryName returns Nothing and Path.Combine throws.
        While Not File.Exists(Path.Combine(folder, "start.sh"))
            ' The trailing separator is trimmed, because GetDirectoryName of a path ending in a
            ' separator gives back the same folder.
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return folder
    End Function

    ''' <summary>
    ''' Runs SQL on the database file of the SQL Server stand-in; values are @p0, @p1...
    ''' </summary>
    Public Shared Function Sql(ByVal text As String, ParamArray values As Object()) As Object
        ' Opens a new connection to run/WGRData.db for each call, so nothing is held open between
        ' the test and the site.
        Using db As New SqliteConnection("Data Source=" & Path.Combine(Root, "run", "WGRData.db"))
            db.Open()
            Using cmd As New SqliteCommand(text, db)
                For i As Integer = 0 To values.Length - 1
                    ' The values are bound in order as @p0, @p1 and so on.
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                ' Returns the first column of the first row. Microsoft.Data.Sqlite gives integers
                ' as Long, which is why the tests compare with 2L, 6L and so on.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Empties the tables and the site settings, so that each test starts from its own rows.
    ''' </summary>
    Public Shared Sub Clear()
        ' SiteSettings keeps its row, and only the two columns the tests change are reset.
        For Each table As String In {"NodeSettings", "Readings", "Diagnostic", "Nodestatus", "WTRReadings", "WTRLastReadings",
                                     "WTRUPSLastReadings", "WTRExcursionDetect", "WTR2ExcursionDetect", "WTRUPSExcursionDetect"}
            Sql("DELETE FROM " & table)
        Next
        Sql("UPDATE SiteSettings SET Sitename='', Modem_PhoneNum=''")
    End Sub

    ''' <summary>
    ''' Inserts a row given as column name, value pairs.
    ''' </summary>
    Public Shared Sub Insert(ByVal table As String, ParamArray columns As Object())
        Dim names As New List(Of String)
        Dim values As New List(Of Object)
        ' Takes name and value pairs, so the count must be even or columns(i + 1) goes out of
        ' range.
        For i As Integer = 0 To columns.Length - 1 Step 2
            names.Add(CStr(columns(i)))
            ' Nothing becomes DBNull, so Unit(..., Nothing) stores a NULL timestamp, which the
            ' page shows as No Data.
            values.Add(If(columns(i + 1), DBNull.Value))
        Next
        ' Table and column names are joined into the SQL text, while the values go in as
        ' parameters.
        Sql("INSERT INTO " & table & " (" & String.Join(",", names) & ") VALUES (" &
            String.Join(",", Enumerable.Range(0, values.Count).Select(Function(i) "@p" & i)) & ")", values.ToArray())
    End Sub

    ''' <summary>
    ''' A unit of four channels, NodeID to NodeID+3, of precision 1 to 4, the fourth an open/close
    ''' switch; its last readings are given as column, value pairs over these defaults.
    ''' </summary>
    Public Shared Sub Unit(ByVal deviceDetail As String, ByVal nodeID As Integer, ByVal timeStamp As String, ByVal ParamArray columns As Object())
        ' Channel 0 gets precision 1, channel 3 precision 4, and only channel 3 is marked
        ' BINARY-O/C.
        For channel As Integer = 0 To 3
            Insert("NodeSettings", "NodeID", nodeID + channel, "DeviceDetail", deviceDetail, "SampleRateSec", 60, "Precision", channel + 1,
                   "NodeDetail", If(channel = 3, "BINARY-O/C", ""))
        Next
        ' A dictionary, so an override with an existing key replaces the default and a new key
        ' adds a column.
        Dim row As New Dictionary(Of String, Object) From {{"NodeID", nodeID}, {"Description", "Unit " & nodeID}, {"TimeStamp", timeStamp},
            {"Reading1", 12.345}, {"Reading2", 1.25}, {"Reading3", 30.5}, {"Reading4", 1}, {"Reading5", -20.5}, {"BatteryStatus", 50}}
        ' All ten limit flags start as 'FALSE', so a test only names the flags it wants 'TRUE'.
        For flag As Integer = 1 To 5
            row("Above_UCL" & flag) = "FALSE"
            row("Below_LCL" & flag) = "FALSE"
        Next
        For i As Integer = 0 To columns.Length - 1 Step 2
            row(CStr(columns(i))) = columns(i + 1)
        Next
        ' Flattens the dictionary back into name, value pairs for Insert.
        Insert("WTRLastReadings", row.SelectMany(Function(c) New Object() {c.Key, c.Value}).ToArray())
    End Sub

    Public Shared Function Now(ByVal secondsAgo As Integer) As String
        ' Local time, in the text form the tests also use for literal timestamps.
        Return DateTime.Now.AddSeconds(-secondsAgo).ToString("yyyy-MM-dd HH:mm:ss.fff")
    End Function

    Public Shared Function ReadLog(ByVal name As String) As String
        Dim file As String = Path.Combine(LogFolder, name & ".txt")
        ' A log that has not been written yet reads as "", so Contains and Substring still work on
        ' it.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) ends the whole process tree, including the server started under bash.
        Server.Kill(True)
        Server.WaitForExit()
    End Sub
End Class

''' <summary>
''' xUnit creates one Site for every class in the "site" collection and disposes of it after the
''' last one runs.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

''' <summary>
''' A browser without script: keeps cookies, and posts a page's form back as a browser would,
''' with the fields given.
''' </summary>
Public Class Browser
    Private ReadOnly Client As HttpClient
    Public Html As String = ""
    Public Response As HttpResponseMessage
    ''' <summary>
    ''' The path and query of the last final URL, after any redirects. Post and Upload send the form
    ''' back to it.
    ''' </summary>
    Private PagePath As String = ""

    Public Sub New()
        ' Each Browser has its own cookie container, so the sign-in cookie lasts for that Browser
        ' only.
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Site.Url)}
    End Sub

    Public Function Open(ByVal path As String) As String
        Return Receive(Client.GetAsync(path).Result)
    End Function

    ''' <summary>
    ''' Posts the form with its current values, changed by fields: "name", "value" pairs, where a
    ''' field whose name ends with a known control id is matched by that id; Nothing drops it.
    ''' </summary>
    Public Function Post(ByVal ParamArray fields As String()) As String
        Return Receive(Client.PostAsync(PagePath, New FormUrlEncodedContent(Form(fields))).Result)
    End Function

    Public Function SignIn(ByVal user As String, ByVal password As String, ByVal page As String) As String
        ' ReturnUrl makes a successful sign-in redirect to the page, and a refused one stays on
        ' login.
        Open("login.aspx?ReturnUrl=%2f" & page)
        Return Post("UserName", user, "Password", password, "Login_Button", "Sign in")
    End Function

    Public Function Upload(ByVal fileField As String, ByVal content As String, ByVal ParamArray fields As String()) As String
        Dim body As New MultipartFormDataContent()
        For Each field As KeyValuePair(Of String, String) In Form(fields)
            body.Add(New StringContent(field.Value), field.Key)
        Next
        ' The file goes under the control's full name, with the file name the import page is fed
        ' in the tests.
        body.Add(New ByteArrayContent(Text.Encoding.UTF8.GetBytes(content)), FullName(fileField), "Nodeconfiguration.xls")
        Return Receive(Client.PostAsync(PagePath, body).Result)
    End Function

    Private Function Receive(ByVal answer As HttpResponseMessage) As String
        Response = answer
        ' Taken from the answer, so it is the page the client ended up on.
        PagePath = answer.RequestMessage.RequestUri.PathAndQuery
        Html = answer.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Public Function FullName(ByVal id As String) As String
        ' Finds a name attribute equal to the id or ending in "$" plus the id. For example,
        ' DeviceType_CheckBoxList$1 resolves to
        ' ctl00$ContentPlaceHolder1$DeviceType_CheckBoxList$1. An id with no match, such as
        ' __EVENTTARGET, is used as given.
        Dim match As Match = Regex.Match(Html, "name=""([^""]*\$)?" & Regex.Escape(id) & """")
        Return If(match.Success, match.Groups(1).Value & id, id)
    End Function

    Private Function Form(ByVal fields As String()) As List(Of KeyValuePair(Of String, String))
        Dim values As New List(Of KeyValuePair(Of String, String))
        ' Hidden inputs such as the view state are sent back, while buttons, file inputs and
        ' unticked boxes are not. A button only posts when the caller names it. A ticked box with
        ' no value sends "on".
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim type As String = Attribute(tag.Value, "type")
            If {"submit", "button", "file"}.Contains(type) OrElse ((type = "checkbox" OrElse type = "radio") AndAlso Not tag.Value.Contains("checked=")) Then Continue For
            values.Add(New KeyValuePair(Of String, String)(Attribute(tag.Value, "name"), If(Attribute(tag.Value, "value"), If(type = "checkbox", "on", ""))))
        Next
        ' Only options written as selected="selected" followed by value are read, one pair for
        ' each. A select with no such option sends nothing, where a browser would send its first
        ' option.
        For Each tag As Match In Regex.Matches(Html, "<select [^>]*>(.*?)</select>", RegexOptions.Singleline)
            For Each selected As Match In Regex.Matches(tag.Groups(1).Value, "<option selected=""selected"" value=""([^""]*)""")
                values.Add(New KeyValuePair(Of String, String)(Attribute(tag.Value, "name"), WebUtility.HtmlDecode(selected.Groups(1).Value)))
            Next
        Next
        ' A named field replaces every pair with the same full name, and a Nothing value leaves
        ' the field out.
        For i As Integer = 0 To fields.Length - 1 Step 2
            Dim name As String = FullName(fields(i))
            values.RemoveAll(Function(v) v.Key = name)
            If fields(i + 1) IsNot Nothing Then values.Add(New KeyValuePair(Of String, String)(name, fields(i + 1)))
        Next
        Return values
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Matches only double-quoted attributes preceded by a space, and returns Nothing when the
        ' attribute is absent.
        Dim match As Match = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(match.Success, WebUtility.HtmlDecode(match.Groups(1).Value), Nothing)
    End Function

    ''' <summary>
    ''' The text of the element with this id, tags removed.
    ''' </summary>
    Public Function TextOf(ByVal id As String) As String
        ' Matches an id that ends with the given one and takes everything up to the first "</"
        ' after the tag. It returns Nothing when no element matches.
        Dim match As Match = Regex.Match(Html, "id=""[^""]*" & Regex.Escape(id) & """[^>]*>(.*?)</", RegexOptions.Singleline)
        Return If(match.Success, WebUtility.HtmlDecode(match.Groups(1).Value).Trim(), Nothing)
    End Function

    ''' <summary>
    ''' The grid row whose first cell holding text is this NodeID, as its HTML.
    ''' </summary>
    Public Function Row(ByVal nodeID As Integer) As String
        For Each tr As Match In Regex.Matches(Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            ' The cell must be written exactly as <td>NodeID</td>, so a cell with attributes or
            ' extra spaces does not count. The tests rely on Nothing to show that a row is not
            ' listed.
            If Regex.IsMatch(tr.Value, "<td>" & nodeID & "</td>") Then Return tr.Value
        Next
        Return Nothing
    End Function
End Class

' Lets signed-in administrators manage node settings rows in a SQL Server database and shows them
' in a grid. Users can add or delete nodes by ID, with each delete also removing that node's
' readings, status and diagnostic rows. They can export all settings as a tab-separated file that
' downloads to the browser, or import such a file, where each row updates an existing node or
' inserts a new one. Page_Load runs first on every request: it turns away other users, loads
' NodeList and sets the version label before any button or grid handler runs. The CGlobal instance
' does the logging, gives the generic error text and reads node lists, while import, export and
' upload share one fixed file path on the server.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Web.Security
Imports Microsoft.Win32

Partial Public Class NodeConfig
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The CGlobal instance does the logging, gives the generic error message text and reads node
    ''' lists from the database; each request's page object gets its own.
    ''' </summary>
    Dim globalObject As New CGlobal
    ''' <summary>
    ''' Filled from the database on every Page_Load and searched by GetNodeConfigDetails; stays
    ''' Nothing if that load fails.
    ''' </summary>
    Dim NodeList As CGlobal.NodeInfo()
    ''' <summary>
    ''' Scratch label references that GridView1_RowCreated points at controls inside the current
    ''' row; they carry no value from one row to the next.
    ''' </summary>
    Dim myLabel As New Label
    Dim myLabel1 As New Label
    ''' <summary>
    ''' Passed as the source name in every WGRWebApp log entry from this page.
    ''' </summary>
    Dim MainModule As String = "NodeConfig.aspx.vb"
    ''' <summary>
    ''' Only the name the browser is told to save the download as; the server-side file path is
    ''' written out separately in the upload, import and export code.
    ''' </summary>
    Const NodeConfigFileName As String = "Nodeconfiguration.xls" 'file name used to export the node configuration

    ''' <summary>
    ''' Server-side add path: parses the text box into IDs and inserts any that are new. Page_Load
    ''' also gives this button a client script ending in return false, which cancels the browser
    ''' postback whenever that script runs.
    ''' </summary>
    Protected Sub AddButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Dim NodeIDList As List(Of Integer)

        globalObject.Log("Enter AddButton_Click()", "WGRWebApp", MainModule)

        Try
            'Check the contents of the node id text box
            If NodeIDTextBox.Text = "" Then
                ' An empty box ends the handler with no message and without the exit log entry.
                Exit Sub
            End If

            'Get node ID list
            NodeIDList = globalObject.GetNodeList(NodeIDTextBox.Text)
            'Check if the list is empty
            If NodeIDList.Count = 0 Then
                ' Text that yields no IDs is handled the same way: nothing is written and no error
                ' is shown.
                Exit Sub
            End If

            'add the nodes
            AddNodes(NodeIDList)

        Catch ex As Exception
            ' Unlike the other handlers, failures here go to the event log rather than the
            ' WGRWebApp log; the user sees only the generic error text.
            globalObject.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message
        End Try

        ' Reached after a caught error too, but not after either early Exit Sub above.
        globalObject.Log("Exit AddButton_Click()", "WGRWebApp", MainModule)
    End Sub

    ''' <summary>
    ''' Reads every NodeID in NodeSettings and returns True if any of them, as text, equals the text
    ''' box contents exactly. For example, a box holding "12" matches NodeID 12, but "012" does not.
    ''' A database error is logged and shown, and the function then returns False.
    ''' </summary>
    Private Function NodeIDExists(ByVal NodeID As Integer) As Boolean
        Dim cn As SqlConnection 'database connection used to connect to WGRDB database
        Dim conStr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim sqlstr As String = "SELECT [NodeID] FROM [WGRData].[dbo].[NodeSettings]"
        Dim result As Boolean = False
        Dim cmdSpecificModule As SqlCommand
        Dim rdr As SqlDataReader


        cn = Nothing

        Try
            cn = New SqlConnection(conStr)

            'execute query
            cn.Open()
            cmdSpecificModule = New SqlCommand(sqlstr, cn)
            rdr = cmdSpecificModule.ExecuteReader()

            'Read elements
            While rdr.Read()
                NodeID = rdr.Item(0)
                ' The comparison uses the whole text box string, so a box holding several IDs
                ' matches no single row.
                If NodeID.ToString = NodeIDTextBox.Text Then
                    result = True
                End If
            End While

            cn.Close()
            cn = Nothing
            If result = True Then
                Return result
            End If

            sqlstr = String.Empty

        Catch ex As Exception

            If cn IsNot Nothing Then
                cn.Close()
            End If

            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Each listed NodeID that is not yet in NodeSettings gets a row; the columns not given take
    ''' their defaults, with Precision -1 ("Auto"). Errors reach the caller's Catch.
    ''' </summary>
    Private Sub AddNodes(ByVal NodeIDList As List(Of Integer))
        Dim conStr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        ' Snapshot of the IDs already stored; the loop adds to it, so an ID listed twice in
        ' NodeIDList is inserted only once.
        Dim NodeIDExistslist As List(Of Integer) = globalObject.GetNodeIDListFromDB()

        ' One connection serves all the inserts; Using closes it even when an insert throws, and
        ' rows inserted before the failure stay in place.
        Using cn As New SqlConnection(conStr)
            cn.Open()
            For Each NodeID As Integer In NodeIDList
                If NodeIDExistslist.Contains(NodeID) Then
                    Continue For
                End If
                Dim cmd As New SqlCommand("INSERT INTO [WGRData].[dbo].[NodeSettings]([NodeID],[Precision]) VALUES(@NodeID,-1)", cn)
                cmd.Parameters.AddWithValue("@NodeID", NodeID)
                cmd.ExecuteNonQuery()
                NodeIDExistslist.Add(NodeID)
                ' Trace entries go to the NodeConfig_Trace log with an empty module name, kept
                ' apart from the WGRWebApp error log.
                globalObject.Log("New NodeID " & NodeID & " added.", "NodeConfig_Trace", "")
            Next
        End Using

        'update grid view
        GridView1.DataBind()
    End Sub
    ''' <summary>
    ''' Deletes each listed node and its stored data, then rebinds the grid. DeleteNodes handles its
    ''' own errors, so the grid is rebound even when a delete stops part way.
    ''' </summary>
    Protected Sub Delete_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Delete_Button.Click
        Dim NodeIDList As List(Of Integer)

        globalObject.Log("Enter Delete_Button_Click()", "WGRWebApp", MainModule)

        Try

            'Check the contents of the node id text box
            If NodeIDTextBox.Text = "" Then
                Exit Sub
            End If

            'Get node ID list
            NodeIDList = globalObject.GetNodeList(NodeIDTextBox.Text)

            'remove the nodes from the database
            DeleteNodes(NodeIDList)

            'update grid view
            GridView1.DataBind()
            ' Logged only when nothing above threw.
            globalObject.Log("Exit Delete_Button_Click()", "WGRWebApp", MainModule)

        Catch ex As Exception
            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message
        End Try

    End Sub
    ''' <summary>
    ''' For each listed ID that already has a settings row, runs one batch of five DELETE
    ''' statements. IDs not in NodeSettings are skipped, so their rows in the other four tables are
    ''' left alone. An empty list does nothing.
    ''' </summary>
    Private Sub DeleteNodes(ByVal NodeIDList As List(Of Integer))
        Dim sqlstr As String
        Dim cn As SqlConnection 'database connection used to connect to WGRDB database
        Dim conStr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim sqlstr1 As String = ""
        Dim cmd As SqlCommand
        Dim obj
        Dim NodeIDExistslist As List(Of Integer)


        cn = Nothing

        Try
            'set up connection to db
            cn = New SqlConnection(conStr)

            'get list of nodes in the database
            NodeIDExistslist = globalObject.GetNodeIDListFromDB()

            'open db connection
            cn.Open()

            'delete the records of the input nodes
            Dim x As Integer = 0

            For x = 0 To NodeIDList.Count - 1
                ' Check if the nodeID in the list is already in the database. Ignore it if it is not
                If NodeIDExistslist.Contains(NodeIDList(x)) = False Then
                    Continue For
                End If

                'delete existing node record if it exists
                sqlstr1 = "DELETE from WGRData.dbo.Readings where NODEID=" & NodeIDList(x) _
                    & " " & "DELETE from WGRData.dbo.WTRReadings where NODEID=" & NodeIDList(x) _
                    & " " & "DELETE from WGRData.dbo.Nodestatus where NODEID=" & NodeIDList(x) _
                    & " " & "DELETE from WGRData.dbo.Diagnostic where NODEID=" & NodeIDList(x) _
                    & " " & "DELETE from WGRData.dbo.Nodesettings where NODEID=" & NodeIDList(x)
                ' The five statements go to the server as one batch: the Readings, WTRReadings,
                ' Nodestatus and Diagnostic rows for the ID are removed first, and the
                ' NodeSettings row last.
                cmd = New SqlCommand(sqlstr1, cn)
                obj = cmd.ExecuteScalar()
                cmd = Nothing
                ' A failure on one node ends the loop in the Catch, and nodes deleted before it
                ' stay deleted.
                globalObject.Log("NodeID " & NodeIDList(x) & " deleted.", "NodeConfig_Trace", "")
            Next x

            'close db connection
            cn.Close()

        Catch ex As Exception

            If cn IsNot Nothing Then
                cn.Close()
            End If

            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message

        End Try
    End Sub
    ''' <summary>
    ''' Runs on every request, postbacks included, before the button and grid handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' NoCache keeps the browser from showing a stored copy of this page, for example when
            ' going Back after leaving it.
            Response.Cache.SetCacheability(HttpCacheability.NoCache)
            'redirect to the login page if not logged in
            If Not User.Identity.IsAuthenticated Then
                ' Response.Redirect ends the request here, so the rest of Page_Load does not run
                ' for an unauthenticated user.
                Response.Redirect("login.aspx?ReturnUrl=%2fNodeconfig.aspx")

            Else

                ' Only two fixed user names may use this page; any other signed-in user is sent to
                ' the login page with this page as the return target.
                If Not User.Identity.Name = "admin" And Not User.Identity.Name = "master" Then
                    Response.Redirect("login.aspx?ReturnUrl=%2fNodeconfig.aspx")
                End If

            End If

            'Get the node information 
            NodeList = globalObject.GetNodeInfoListFromDB()

            'Get the keys
            Dim SubKey As RegistryKey
            ' OpenSubKey returns Nothing when the key is absent.
            SubKey = Registry.LocalMachine.OpenSubKey("Software\Cypress", False)
            ' The version text is set only when the key exists and its Version value is non-empty.
            ' A missing value compares equal to "" here and leaves the label as it was.
            If SubKey IsNot Nothing Then
                If SubKey.GetValue("Version") <> "" Then
                    Version_Label.Text = "Version - " & SubKey.GetValue("Version")
                End If

                ' Releases the registry handle; this line runs only when the key was opened.
                SubKey.Close()
            End If
            'set error message text to nothing
            Me.ErrorDisplay_Label.Text = ""


            Dim NodeID As Integer
            ' A box value that is not a whole number makes this conversion throw, so the Catch
            ' shows the generic error and the button script below is not attached on that request.
            If Not NodeIDTextBox.Text = "" Then
                'get node from the text box
                NodeID = NodeIDTextBox.Text
            End If

            'call the js that will open nodedetails.aspx
            AddButton.Attributes.Add("onclick", "javascript:NodeID=window.document.getElementById('ctl00_ContentPlaceHolder1_NodeIDTextBox').value;var str1='NodeDetails.aspx?NodeID='+NodeID;openPopup(str1);return false;")

        Catch ex As Exception
            ' Any failure above, including a database error while loading NodeList, is only logged
            ' and shown; the page still renders.
            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message
        End Try
    End Sub

    ''' <summary>
    ''' Runs as each row is created and, on a data-bound request, fills the min, max and precision
    ''' labels from the row's data. When rows are rebuilt on a postback without binding, DataItem is
    ''' Nothing and the handler returns without touching the labels.
    ''' </summary>
    Protected Sub GridView1_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowCreated
        ' -1 is the stored value for automatic precision. Starting here also covers a NULL
        ' Precision, so both cases show "Auto".
        Dim Precision As Integer = -1


        If (e.Row.RowType = DataControlRowType.DataRow) Then
            If e.Row.DataItem Is Nothing Then
                Exit Sub
            End If

            ' The DBNull check keeps CType from throwing on a NULL column.
            If DataBinder.Eval(e.Row.DataItem, "Precision") IsNot DBNull.Value Then

                Precision = CType(DataBinder.Eval(e.Row.DataItem, "Precision"), Integer)
            End If

            ' FindControl returns Nothing when the row's template lacks the named label, hence the
            ' Nothing checks before each write.
            myLabel = DirectCast(e.Row.FindControl("lblMin"), Label)
            If (myLabel IsNot Nothing) Then
                myLabel.Text = DataBinder.Eval(e.Row.DataItem, "MinValue")

            End If
            myLabel1 = DirectCast(e.Row.FindControl("lblMax"), Label)
            If (myLabel1 IsNot Nothing) Then
                myLabel1.Text = DataBinder.Eval(e.Row.DataItem, "MaxValue")
            End If

            ' Example: Precision 2 shows "2", while -1 or NULL shows "Auto". Only the exact value
            ' -1 is mapped; any other negative number prints as a number.
            If (Precision = -1) Then

                myLabel = DirectCast(e.Row.FindControl("lblPrecision"), Label)
                If (myLabel IsNot Nothing) Then
                    myLabel.Text = "Auto"
                End If
            Else
                myLabel = DirectCast(e.Row.FindControl("lblPrecision"), Label)
                If (myLabel IsNot Nothing) Then
                    myLabel.Text = Precision.ToString
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches NodeList in order for the first entry with the given NodeID and returns its
    ''' NodeConfigDetail. It returns "" when NodeList was never loaded, when no entry matches or
    ''' when an error occurs, so a caller cannot tell these cases from an empty detail.
    ''' </summary>
    Private Function GetNodeConfigDetails(NodeID As Integer) As String
        Dim x As Integer

        Try
            x = 0

            If NodeList Is Nothing = True Then
                ' Logged so a missing list leaves a trace, even though the caller only receives
                ' "".
                globalObject.Log("GetNodeConfigDetails() Error: NodeList in nothing", "WGRWebApp", MainModule)
                Return ""
            End If

            For x = 0 To NodeList.Length - 1
                If NodeID = NodeList(x).NodeID Then
                    Return NodeList(x).NodeConfigDetail
                End If
            Next


        Catch ex As Exception
            globalObject.Log("GetNodeConfigDetails() Error;" & ex.Message, "WGRWebApp", MainModule)
        End Try

        Return ""

    End Function

    ''' <summary>
    ''' Runs after the grid's data source has applied an edit. It joins the new values with ";",
    ''' looping over e.OldValues' count, so new values "Tank 3" and 60 give "Tank 3;60". A comma
    ''' anywhere in the joined text, including one typed inside a value, shows the generic error;
    ''' any other text is logged as the after-update trace.
    ''' </summary>
    Protected Sub GridView1_RowUpdated(sender As Object, e As System.Web.UI.WebControls.GridViewUpdatedEventArgs) Handles GridView1.RowUpdated
        Dim Result As String = ""
        Dim x As Integer

        'record updated values
        For x = 0 To e.OldValues.Count - 1
            ' The first value starts the string so there is no leading separator.
            If Result = "" Then
                Result = e.NewValues(x)
            Else
                Result = Result & ";" & e.NewValues(x)
            End If
        Next


        'if the value contains "," it indicates that the update did not happen correctly
        If Result.Contains(",") = True Then
            'Something went wrong and the node was not updated.
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message
        Else
            'log updated node information
            globalObject.Log("NodeID value after update: " & Result, "NodeConfig_Trace", "")

        End If
    End Sub

    ''' <summary>
    ''' Logs the row's current values, joined with ";" in the same way, before the update runs.
    ''' Paired with the RowUpdated entry, this gives a before/after trace in NodeConfig_Trace; the
    ''' handler does not cancel or change the update.
    ''' </summary>
    Protected Sub GridView1_RowUpdating(sender As Object, e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles GridView1.RowUpdating
        Dim Result As String = ""
        Dim x As Integer

        'record current informaion
        For x = 0 To e.OldValues.Count - 1
            If Result = "" Then
                Result = e.OldValues(x)
            Else
                Result = Result & ";" & e.OldValues(x)
            End If
        Next


        'log the records before any update
        globalObject.Log("NodeID value before update: " & Result, "NodeConfig_Trace", "")


    End Sub
    ''' <summary>
    ''' Reads twelve NodeSettings columns for one NodeID and returns them joined with ";", and fills
    ''' NodeInfo1's NodeID, MinValue and MaxValue through ByRef. With no matching row the result is
    ''' "" and NodeInfo1 is left untouched.
    ''' </summary>
    Private Function GetNodeConfigData(ByVal NodeID As Integer, ByRef NodeInfo1 As CGlobal.NodeInfo) As String
        Dim cn As SqlConnection 'database connection used to connect to WGRDB database
        Dim sqlstr As String
        Dim result As String = ""
        Dim conStr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim cmdSpecificModule As SqlCommand
        Dim rdr As SqlDataReader

        ' NodeID is an Integer, so CStr yields only an optional minus sign and digits.
        sqlstr = "SELECT [NodeID],[Description],[SampleRateSec],[Units],[MinValue],[MaxValue], " _
        & "[LCL],[UCL],[SMSAlarm],[LCL_Tripped],[UCL_Tripped], [Excursion_Limit] " _
        & " FROM [WGRData].[dbo].[NodeSettings] where NodeID=" & CStr(NodeID)

        cn = Nothing

        Try
            cn = New SqlConnection(conStr)

            'execute query
            cn.Open()
            cmdSpecificModule = New SqlCommand(sqlstr, cn)
            rdr = cmdSpecificModule.ExecuteReader()

            Dim CanWrite As Boolean

            CanWrite = False

            'Read elements
            While rdr.Read()
                ' If several rows share the NodeID, each one overwrites the previous, so the last
                ' row read wins. The string is built before the CDec calls, so when a NULL
                ' MinValue or MaxValue makes CDec throw, the text already built is still returned.
                result = rdr.Item(0) & ";" & rdr.Item(1) & ";" & rdr.Item(2) & ";" & rdr.Item(3) & ";" & rdr.Item(4) & ";" & rdr.Item(5) _
                    & ";" & rdr.Item(6) & ";" & rdr.Item(7) & ";" & rdr.Item(8) & ";" _
                    & rdr.Item(9) & ";" & rdr.Item(10) & ";" & rdr.Item(11)

                'save nodeinfo
                NodeInfo1.NodeID = NodeID
                NodeInfo1.MinValue = CDec(rdr.Item(4))
                NodeInfo1.MaxValue = CDec(rdr.Item(5))

            End While

            cn.Close()

        Catch ex As Exception
            cn.Close()
            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Shared helper that sets the control's client onClick to open PagePath in a new browser
    ''' window and return false, which keeps the click from posting back. Any onClick value set
    ''' earlier on the control is replaced.
    ''' </summary>
    Public Shared Sub OpenPopUp(ByVal opener As WebControl, ByVal PagePath As String, ByVal windowName As String, ByVal width As Integer, ByVal height As Integer)

        Dim options As String
        Dim script As String

        options = "width=" & width & "px,height=" & height & "px,left='+((screen.width -" & width & ") / 2)+',top='+ (screen.height - " & height & ") / 2+'"
        script = "window.open('" + PagePath & "');return false;"
        opener.Attributes.Add("onClick", script)
    End Sub
    Protected Sub GridView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.SelectedIndexChanged
        Dim NodeIDText As String = GridView1.SelectedRow.Cells(4).Text
    End Sub
    ''' <summary>
    ''' Wires the opener to the node details page with UPDATE=False through OpenPopUp, passing the
    ''' URL text exactly as written.
    ''' </summary>
    Private Sub ShowConfigPopup(ByVal opener As WebControl)

        OpenPopUp(opener, "NodeDetails.aspx?UPDATE=False&NodeID=<%# Eval('NodeIDTextBox.Text') %>", "Node Details", 676, 420)
    End Sub

    ''' <summary>
    ''' Saves the upload to a fixed server file and reads it back. For each data row it updates the
    ''' NodeSettings row if its NodeID already exists, or inserts a new row, and at the end calls
    ''' NodeIsDirty and rebinds the grid. Each row is written as its own command, so an error part
    ''' way leaves earlier rows written and skips the rest.
    ''' </summary>
    Protected Sub FileImport_Button_Click(sender As Object, e As EventArgs) Handles FileImport_Button.Click
        'This function uploads a node configuration file to the c:\wgrlog directory on the server and imports it
        Dim NodeInfoExistslist() As CGlobal.NodeInfo
        Dim cn As SqlConnection 'database connection used to connect to WGRDB database
        Dim cmd As SqlCommand
        Dim obj
        Dim sr As StreamReader


        globalObject.Log("Enter FileImport_Button_Click()", "WGRWebApp", MainModule)

        Try

            'Save the file to the c:\wgrlog directory
            If Not UploadFile() Then
                ' When nothing usable was posted or the file is too large, UploadFile returns
                ' False without a message, so the import ends silently.
                Exit Sub
            End If

            'Load the file
            sr = New StreamReader("c:\\WGRlog\\Nodeconfiguration.xls")
            ' Reads the copy that UploadFile has just saved at the same fixed path.
            Dim str As String = sr.ReadToEnd()
            ' Row 0 is the header line; the loop below skips it by starting at index 1.
            Dim rows() As String = str.Split(vbCrLf)
            sr.Close()
            Dim arr() As String = {""}
            Dim x As Integer
            Dim NodeID As Integer
            Dim Description As String
            Dim SampleRate As Integer
            Dim Units As String
            Dim MinValue As Decimal
            Dim MaxValue As Decimal
            Dim LCL As Decimal
            Dim UCL As Decimal
            Dim SMSAlarm As String
            Dim LCL_Tripped As String
            Dim UCL_Tripped As String
            Dim Excursion_Limit As Decimal
            Dim DeviceID As String
            Dim Precision As String
            Dim NodeDetail As String
            Dim NodeConfigDetail As String
            Dim DeviceType As String
            Dim DeviceDetail As String
            Dim IPAddress As String
            Dim APMacAddress As Integer
            Dim Foundflag As Boolean
            Dim y As Integer
            Dim precisionvalue As String

            x = 0
            ' Existing nodes are read once before the loop, so when a NodeID appears on two file
            ' rows that it was not already in the table, both rows take the insert path.
            NodeInfoExistslist = globalObject.GetNodeInfoListFromDB()

            Foundflag = False
            y = 0
            NodeID = 0
            Dim conStr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
            Dim sqlstr As String = ""
            'set up connection to db
            cn = New SqlConnection(conStr)

            'open db connection
            cn.Open()

            ' Process each line from the file 
            For x = 1 To rows.Length - 1
                IPAddress = ""
                APMacAddress = 0
                NodeDetail = ""
                NodeConfigDetail = ""
                DeviceType = ""
                DeviceDetail = ""
                precisionvalue = ""

                'check if line is not null
                If rows(x).Trim = "" Then
                    Continue For
                End If

                'remove any quotes
                rows(x) = rows(x).Replace(Chr(34), "")

                'break the line into an array by splitting at the tabs
                arr = rows(x).Trim.Split(Chr(9))

                'get the nodeID
                NodeID = Int(arr(0))

                'look if the nodeID exists
                y = 0
                Foundflag = False

                For y = 0 To NodeInfoExistslist.Length - 1
                    ' A NodeID of 0 in the existing list is treated as the end of the valid
                    ' entries, so nothing after it is compared. For example, with stored IDs 5, 7,
                    ' 0, 9, a file row for 9 is treated as new.
                    If NodeInfoExistslist(y).NodeID = 0 Then
                        Exit For
                    End If
                    'compare node with list
                    If NodeID = NodeInfoExistslist(y).NodeID Then
                        Foundflag = True
                        Exit For
                    End If
                Next y

                'handle missing fields in old modules
                If arr.Length = 14 Then
                    ' Field positions follow the export order: 0 NodeID through 13 Precision, then
                    ' 14 NodeDetail, 15 NodeConfigDetail, 16 DeviceType, 17 DeviceDetail, 18
                    ' IPAddress and 19 APMACAddress. A 14-field row carries none of the later
                    ' columns, so they keep the defaults set at the top of the loop.
                    IPAddress = ""
                    APMacAddress = 0
                ElseIf arr.Length = 17 Then
                    IPAddress = ""
                    APMacAddress = 0
                    NodeDetail = arr(14)
                    NodeConfigDetail = arr(15)
                    DeviceType = arr(16)
                ElseIf arr.Length = 18 Then
                    IPAddress = ""
                    APMacAddress = 0
                    NodeDetail = arr(14)
                    NodeConfigDetail = arr(15)
                    DeviceType = arr(16)
                    DeviceDetail = arr(17)
                Else
                    ' Every other field count lands here. A row with 15 or 16 fields, or fewer
                    ' than 14, raises an index error that ends the whole import in the Catch.
                    NodeDetail = arr(14)
                    NodeConfigDetail = arr(15)
                    DeviceType = arr(16)
                    DeviceDetail = arr(17)
                    IPAddress = arr(18)
                    ' A row without an APMACAddress ends at IPAddress (index 18) once trimmed, and
                    ' stores 0.
                    If arr.Length > 19 Then
                        ' APMacAddress is an Integer, so this text must convert to a whole number;
                        ' any other text throws and ends the import.
                        APMacAddress = arr(19)
                    End If
                End If

                ' An empty Precision field is stored as -1, which the grid shows as "Auto".
                If arr(13) = "" Then
                    precisionvalue = "-1"
                Else
                    precisionvalue = arr(13)
                End If

                'check if the node is in the database
                If Foundflag = True Then
                    'update Nodetable for the data above
                    sqlstr = "UPDATE [WGRData].[dbo].[NodeSettings]" _
                    & "Set [Description]=@Description," _
                    & "[SampleRateSec]=@SampleRateSec," _
                    & "[Units]=@Units," _
                    & "[MinValue]=@MinValue," _
                    & "[MaxValue]=@MaxValue," _
                    & "[LCL]=@LCL," _
                    & "[UCL]=@UCL," _
                    & "[SMSAlarm]=@SMSAlarm," _
                    & "[Excursion_Limit]=@Excursion_Limit," _
                    & "[DeviceID]=@DeviceID," _
                    & "[Precision]=@Precision," _
                    & "[NodeDetail]=@NodeDetail," _
                    & "[NodeConfigDetail]=@NodeConfigDetail," _
                    & "[DeviceType]=@DeviceType," _
                    & "[DeviceDetail]=@DeviceDetail," _
                    & "[IPAddress]=@IPAddress," _
                    & "[APMACAddress]=@APMACAddress" _
                    & " Where [NodeID]=@NodeID"
                    ' The update sets every imported column except LCL_Tripped and UCL_Tripped, so
                    ' the stored tripped flags are kept.
                    cmd = New SqlCommand(sqlstr, cn)
                    ' File fields are passed as text, and conversion to the column types happens
                    ' on the server, so a field that will not convert fails this row's command.
                    cmd.Parameters.AddWithValue("@Description", arr(1))
                    cmd.Parameters.AddWithValue("@SampleRateSec", arr(2))
                    cmd.Parameters.AddWithValue("@Units", arr(3))
                    cmd.Parameters.AddWithValue("@MinValue", arr(4))
                    cmd.Parameters.AddWithValue("@MaxValue", arr(5))
                    cmd.Parameters.AddWithValue("@LCL", arr(6))
                    cmd.Parameters.AddWithValue("@UCL", arr(7))
                    ' "FALSE" in any case, as the export writes "False", maps to 0. Any other text,
                    ' including an empty field, maps to 1.
                    cmd.Parameters.AddWithValue("@SMSAlarm", IIf(UCase(arr(8)) = "FALSE", "0", "1"))
                    cmd.Parameters.AddWithValue("@Excursion_Limit", arr(11))
                    cmd.Parameters.AddWithValue("@DeviceID", arr(12))
                    cmd.Parameters.AddWithValue("@Precision", precisionvalue)
                    cmd.Parameters.AddWithValue("@NodeDetail", NodeDetail)
                    cmd.Parameters.AddWithValue("@NodeConfigDetail", NodeConfigDetail)
                    cmd.Parameters.AddWithValue("@DeviceType", DeviceType)
                    cmd.Parameters.AddWithValue("@DeviceDetail", DeviceDetail)
                    cmd.Parameters.AddWithValue("@IPAddress", IPAddress)
                    cmd.Parameters.AddWithValue("@APMACAddress", APMacAddress)
                    ' The row is matched by the raw first field's text, not by the NodeID parsed
                    ' from it.
                    cmd.Parameters.AddWithValue("@NodeID", arr(0))
                    obj = cmd.ExecuteScalar()
                    globalObject.Log("NodeID " & NodeID & " updated.", "NodeConfig_Trace", "")
                Else
                    'insert the node into the NodeSettings table

                    sqlstr = "INSERT INTO [WGRData].[dbo].[NodeSettings]" _
                      & "([NodeID],[Description],[SampleRateSec],[Units],[MinValue],[MaxValue]," _
                      & "[LCL],[UCL],[SMSAlarm],[LCL_Tripped],[UCL_Tripped], [Excursion_Limit]," _
                      & " [DeviceID],[Precision],[NodeDetail], [NodeConfigDetail], [DeviceType]," _
                      & "[DeviceDetail],[IPAddress],[APMACAddress])" _
                      & "VALUES(@NodeID,@Description,@SampleRateSec,@Units,@MinValue,@MaxValue," _
                      & "@LCL,@UCL,@SMSAlarm,@LCL_Tripped,@UCL_Tripped,@Excursion_Limit," _
                      & "@DeviceID,@Precision,@NodeDetail,@NodeConfigDetail,@DeviceType," _
                      & "@DeviceDetail,@IPAddress,@APMACAddress)"
                    ' Inserts write all twenty columns. The two tripped flags map text to 0 or 1
                    ' in the same way as SMSAlarm.
                    cmd = New SqlCommand(sqlstr, cn)
                    cmd.Parameters.AddWithValue("@NodeID", arr(0))
                    cmd.Parameters.AddWithValue("@Description", arr(1))
                    cmd.Parameters.AddWithValue("@SampleRateSec", arr(2))
                    cmd.Parameters.AddWithValue("@Units", arr(3))
                    cmd.Parameters.AddWithValue("@MinValue", arr(4))
                    cmd.Parameters.AddWithValue("@MaxValue", arr(5))
                    cmd.Parameters.AddWithValue("@LCL", arr(6))
                    cmd.Parameters.AddWithValue("@UCL", arr(7))
                    cmd.Parameters.AddWithValue("@SMSAlarm", IIf(UCase(arr(8)) = "FALSE", "0", "1"))
                    cmd.Parameters.AddWithValue("@LCL_Tripped", IIf(UCase(arr(9)) = "FALSE", "0", "1"))
                    cmd.Parameters.AddWithValue("@UCL_Tripped", IIf(UCase(arr(10)) = "FALSE", "0", "1"))
                    cmd.Parameters.AddWithValue("@Excursion_Limit", arr(11))
                    cmd.Parameters.AddWithValue("@DeviceID", arr(12))
                    cmd.Parameters.AddWithValue("@Precision", precisionvalue)
                    cmd.Parameters.AddWithValue("@NodeDetail", NodeDetail)
                    cmd.Parameters.AddWithValue("@NodeConfigDetail", NodeConfigDetail)
                    cmd.Parameters.AddWithValue("@DeviceType", DeviceType)
                    cmd.Parameters.AddWithValue("@DeviceDetail", DeviceDetail)
                    cmd.Parameters.AddWithValue("@IPAddress", IPAddress)
                    cmd.Parameters.AddWithValue("@APMACAddress", APMacAddress)
                    obj = cmd.ExecuteScalar()
                    globalObject.Log("New NodeID " & NodeID & " added.", "NodeConfig_Trace", "")
                End If

                sqlstr = ""
            Next x

            'close db connection
            cn.Close()

            ' Reached only when every row was processed without error; a failed import skips this
            ' call and the grid rebind.
            globalObject.NodeIsDirty()

            'update grid view
            GridView1.DataBind()


        Catch ex As Exception
            ' The connection is Nothing here only if the failure came before it was created.
            If cn IsNot Nothing Then
                cn.Close()
            End If
            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message

        End Try

        globalObject.Log("Exit FileImport_Button_Click()", "WGRWebApp", MainModule)
    End Sub
    ''' <summary>
    ''' Saves the posted file over a fixed server path and returns True. It returns False with no
    ''' message when nothing was posted, the file is empty or it exceeds 10,000,000 bytes, and False
    ''' with the generic message when saving throws. The uploaded file's own name plays no part in
    ''' where it is saved.
    ''' </summary>
    Private Function UploadFile() As Boolean
        Dim nFileLen As Integer = 10000000
        Dim filename As String = "c:\wgrlog\Nodeconfiguration.xls"

        'get file name and save it
        If FileUpload1.PostedFile IsNot Nothing AndAlso FileUpload1.PostedFile.ContentLength > 0 Then

            'get the file name from the full path name
            Dim fn As String = System.IO.Path.GetFileName(FileUpload1.PostedFile.FileName)

            Try
                'save file to the c:\wgrlog folder
                If FileUpload1.PostedFile.ContentLength <= nFileLen Then
                    ' An earlier upload or export at this path is overwritten.
                    FileUpload1.PostedFile.SaveAs(filename)
                Else
                    Return False
                End If

            Catch ex As Exception
                globalObject.Log(ex.Message, "WGRWebApp", MainModule)
                Me.ErrorDisplay_Label.Text = globalObject.Error_Message
                Return False

            End Try

        Else
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Writes every NodeSettings row to the fixed server file as a tab-separated line after one
    ''' header line, then sends that file to the browser as a download. FileImport_Button_Click
    ''' reads this layout back: twenty fields per row in the same order, with the header skipped.
    ''' </summary>
    Protected Sub FileExport_Button_Click(sender As Object, e As EventArgs) Handles FileExport_Button.Click
        Dim cn As SqlConnection 'database connection used to connect to WGRDB database
        Dim conStr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim sqlstr As String = "SELECT [NodeID],[Description],[SampleRateSec],[Units],[MinValue],[MaxValue], " _
        & "[LCL],[UCL],[SMSAlarm],[LCL_Tripped],[UCL_Tripped], [Excursion_Limit], [DeviceID]," _
        & "[Precision],[NodeDetail], [NodeConfigDetail], [DeviceType],[DeviceDetail],[IPAddress],[APMACAddress] " _
        & " FROM [WGRData].[dbo].[NodeSettings]"
        Dim cmdModules As SqlCommand
        Dim rdr As SqlDataReader
        Dim outputstr As String = ""
        Dim tblModules As DataTable
        Dim fileName1, outputFilename As String

        cn = Nothing

        Try
            cn = New SqlConnection(conStr)

            'execute query
            cn.Open()
            cmdModules = New SqlCommand(sqlstr, cn)
            rdr = cmdModules.ExecuteReader()
            tblModules = New DataTable
            Dim sw As System.IO.StreamWriter
            sw = New System.IO.StreamWriter("c:\\WGRlog\\Nodeconfiguration.xls")

            'write the header
            outputstr = "[NodeID]    [Description]  [SampleRateSec]  [Units]  [MinValue]   [MaxValue]    [LCL]  [UCL]    [SMSAlarm] [LCL_Tripped]    [UCL_Tripped]   [Excursion_Limit]  [DeviceID]  [Precision] [NodeDetail]    [NodeConfigDetail]  [DeviceType]    [DeviceDetail]  [IPAddress] [APMACAddress]" & vbCrLf
            ' The header separates column names with spaces rather than tabs; the import never
            ' parses it, since it starts at row 1.
            sw.Write(outputstr)

            'write the data
            Dim str As String = Chr(9)
            While rdr.Read()
                outputstr = rdr(0) & str & rdr(1) & str & rdr(2) & str & rdr(3) & str & rdr(4) & _
                    str & rdr(5) & str & rdr(6) & str & rdr(7) & str & rdr(8) & str & rdr(9) _
                    & str & rdr(10) & str & rdr(11) & str & rdr(12) & str & rdr(13) & str & rdr(14) _
                    & str & rdr(15) & str & rdr(16) & str & rdr(17) & str & rdr(18) & str & rdr(19) & vbCrLf

                sw.Write(outputstr)

            End While

            ' The writer is closed before SendFile, so the whole file is on disk and its length is
            ' final when the Content-Length header is read.
            sw.Close()
            rdr.Close()
            cn.Close()

            'use the exported file
            fileName1 = "c:\\WGRlog\\Nodeconfiguration.xls"

            'Set the file name to be downloaded
            outputFilename = NodeConfigFileName

            'download the file
            SendFile(fileName1, outputFilename)


        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception

            ' Errors raised before the download starts are logged and shown, and the page then
            ' renders normally.
            cn.Close()
            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message
        End Try


    End Sub
    ''' <summary>
    ''' Streams the file at strPath to the browser as an attachment named strSuggestedName, with the
    ''' file's length as Content-Length. If the file is missing, it only logs, and the page renders
    ''' as usual.
    ''' </summary>
    Private Sub SendFile(strPath As String, strSuggestedName As String)
        Dim fileName As String
        Dim file As System.IO.FileInfo
        Try
            fileName = strPath

            'download the file from the server to the client browser
            file = New System.IO.FileInfo(fileName)

            If (file.Exists) Then
                'Add new header information
                With Response

                    ' Response.End raises ThreadAbortException. The Catches below and in
                    ' FileExport_Button_Click for it do nothing, and the runtime rethrows it at
                    ' the end of each, so the download still completes.
                    .ContentType = "application/octet-stream"
                    .AddHeader("Content-Disposition", "attachment; filename=" + strSuggestedName)
                    .AddHeader("Content-Length", file.Length.ToString())
                    ' WriteFile queues the file's bytes, and Flush pushes them to the client
                    ' before End stops the rest of the page.
                    .WriteFile(file.FullName)
                    .Flush()
                    .End()
                End With

            Else
                ' Not Found
                globalObject.Log("Error while saving the file.", "WGRWebApp", MainModule)
            End If
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception

            globalObject.Log(ex.Message, "WGRWebApp", MainModule)
            Me.ErrorDisplay_Label.Text = globalObject.Error_Message

        End Try

    End Sub

    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LoadComplete
    End Sub

End Class

' Code-behind for a status page that shows one grid row per sensor node and colours each row by
' the state of three readings. Page_Load reads two settings from the registry, loads the node list
' and a per-node count of distinct recent Reading5 values, and sets Button1's colour from the
' excursion table. As GridView1 builds each data row, RowCreated uses those fields to choose a row
' colour and a status message per reading, then formats the readings with each node's precision
' and overwrites out-of-range values. The fields are filled during Load and are expected to be
' ready before rows are bound. The export handler rebinds the grid without paging and sends its
' HTML as a spreadsheet attachment.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Syncfusion.Shared.Web
Imports Syncfusion.Chart.Web.UI
Imports Syncfusion.Calculate.Web.UI
Imports System.Web
Imports System.Web.Configuration
Imports System.Configuration
Imports System.IO
Imports System.Drawing
Imports System.Text


Partial Public Class Default_ST
    Inherits System.Web.UI.Page
    Private globalObject As New CGlobal
    ''' <summary>
    ''' Reused for every label lookup in RowCreated, so it holds whichever label was found last.
    ''' </summary>
    Private myLabel As Label = New Label()
    ''' <summary>
    ''' Overwritten for each row from the config of the node two IDs above the row's node.
    ''' </summary>
    Private EnableVerify As Boolean = False
    ''' <summary>
    ''' Node ID to the number of rows GetDuplicateData returned for it: 1 means one distinct nonzero
    ''' Reading5 value in the last two days, 2 means at least two.
    ''' </summary>
    Dim ServerNodeDetails As New SortedDictionary(Of Integer, Integer)
    ''' <summary>
    ''' Searched linearly by NodeID in the lookup helpers; it is reloaded from the database at
    ''' several points during a request.
    ''' </summary>
    Dim NodeList As CGlobal.NodeInfo()
    Dim CurrentNodeInfo As CGlobal.NodeInfo
    Const ModuleName As String = "Default_ST.aspx.vb"
    ''' <summary>
    ''' Set per row to sample rate times NodeSampleIntervalCount, in seconds; with a rate of 30 and
    ''' the default count of 4 it is 120.
    ''' </summary>
    Dim POT As Integer = 0 'period of time for no data indications
    Dim NodeSampleIntervalCount As Integer = 4
    ''' <summary>
    ''' A BatteryStatus at or below this marks low battery; left at 0, only statuses of 0 or less
    ''' trip it.
    ''' </summary>
    Dim BatteryVoltageTripLimit As Integer = 0
    ''' <summary>
    ''' Bounds that the range check in RowCreated applies to Reading3 and Reading4.
    ''' </summary>
    Const MAX_TEMPERATURE As Decimal = 1371.44D
    Const MIN_TEMPERATURE As Decimal = -199.93D

    Structure NodeDetails
        Dim NodeID As Integer
        Dim DataCount As Integer
        Dim Reading As Decimal
    End Structure
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim conStr As String = System.Configuration.ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString()
        Dim rowsUpdated As Integer
        Dim sqlCmd As String = ""
        rowsUpdated = 0
        globalObject.Log("Enter Page_Load()", "WGRWebApp", ModuleName)
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey
            ' Opened read-only; OpenSubKey gives Nothing when the key does not exist, which skips
            ' the settings block.
            RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cypress", False)
            NodeList = globalObject.GetNodeInfoListFromDB()
            If RegKey IsNot Nothing Then
                ' The default of 4 is kept when the key or the value is absent or empty. Any failure
                ' in this block is logged and also skips UpdateAlarmStatus.
                If (RegKey.GetValue("NodeSampleIntervalCount") <> "") Then
                    ' CInt throws on a non-numeric value, and the outer Catch then also skips
                    ' GetDuplicateData, leaving ServerNodeDetails empty so no row is marked
                    ' Verify.
                    NodeSampleIntervalCount = CInt(RegKey.GetValue("NodeSampleIntervalCount"))
                End If
                If (RegKey.GetValue("Low_Batt_Voltage_Trip_Limit") <> "") Then
                    ' Assigned through implicit conversion from the registry Object, so a
                    ' non-numeric value throws the same way.
                    BatteryVoltageTripLimit = RegKey.GetValue("Low_Batt_Voltage_Trip_Limit")
                End If
                RegKey.Close()
            End If
            ' ServerNodeDetails is not kept across requests, so it is filled on every request,
            ' postbacks such as the export included.
            NodeList = globalObject.GetNodeInfoListFromDB() 'load able NodeID list from the DB
            ' Must run before the grid binds, because IsDuplicate in RowCreated reads the counts
            ' it stores.
            GetDuplicateData()
            UpdateAlarmStatus()
        Catch ex As Exception
            globalObject.Log("Page_Load() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every row of WTR2ExcursionDetect. Button1 turns red if any row's second column is
    ''' exactly "TRUE" and lime otherwise, including when the table is empty. A failure is logged
    ''' and leaves the button as it was.
    ''' </summary>
    Private Sub UpdateAlarmStatus()
        Dim conStr As String = System.Configuration.ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString()
        Dim sqlCmd As String = "SELECT TOP 1 Sitename from SiteSettings"
        Try
            NodeList = globalObject.GetNodeInfoListFromDB()
            sqlCmd = "SELECT * FROM WTR2ExcursionDetect"
            Using sqlConnectionToDB As New SqlConnection(conStr)
                sqlConnectionToDB.Open()
                Dim sqlCmdToExecute As New SqlCommand(sqlCmd, sqlConnectionToDB)
                Dim myReader As SqlDataReader = sqlCmdToExecute.ExecuteReader
                Dim nodeID As Integer = 0
                Dim alarmstatus As Boolean = False
                Dim alarm_active As Boolean = False
                Dim alarmmessage As String = ""
                While myReader.Read = True
                    nodeID = myReader.Item(0)
                    If myReader.Item(1) = "TRUE" Then
                        alarmstatus = True
                    Else
                        alarmstatus = False
                    End If
                    If alarmstatus Then
                        ' Latches once set, so a single alarmed row is enough to make the whole
                        ' button red.
                        alarm_active = True
                    End If
                End While
                If alarm_active Then
                    Button1.BackColor = Color.Red
                    Button1.Text = "Alarm Status"
                Else
                    Button1.BackColor = Color.Lime
                    Button1.Text = "Alarm Status"
                End If
                sqlConnectionToDB.Close()
            End Using
        Catch ex As Exception
            globalObject.Log("Page_Load() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every row the grid creates. DataItem is Nothing when rows are rebuilt from view
    ''' state on a postback, so those rows get no colouring or formatting. The colouring and
    ''' formatting run only while data is being bound.
    ''' </summary>
    Protected Sub GridView1_RowCreated(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowCreated
        Dim NodeID As Integer
        Dim LastDataTime As DateTime
        If e.Row.RowType = DataControlRowType.DataRow Then
            If Not e.Row.DataItem Is Nothing Then
                ' Each row carries three readings that map to node IDs NodeID, NodeID+1 and
                ' NodeID+2, as the GetNodeIDDelta calls below show.
                NodeID = CInt(DataBinder.Eval(e.Row.DataItem, "NodeID"))
                Dim Delta As Integer
                Dim nodeInactive As Boolean = False
                ' A value of -1 marks an empty BatteryStatus so that the low-battery test is
                ' skipped.
                Dim BattStatus As Integer = -1
                If DataBinder.Eval(e.Row.DataItem, "BatteryStatus").ToString <> "" Then
                    BattStatus = CInt(DataBinder.Eval(e.Row.DataItem, "BatteryStatus"))
                End If

                Dim NodeSampleRate As Integer = 0
                globalObject.GetNodeSampleRate(NodeID, NodeSampleRate)
                ' If the node has no sample rate, POT stays 0 and the inactivity test is skipped
                ' entirely.
                POT = NodeSampleRate * NodeSampleIntervalCount
                If POT <> 0 Then
                    Dim currentTime As DateTime = Now
                    currentTime = Now.AddSeconds(-POT)
                    If DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString <> "" Then
                        ' The text is converted to a DateTime through implicit conversion. When
                        ' TimeStamp is empty, LastDataTime stays at its minimum value and counts
                        ' as inactive, but the No Data branch below takes precedence.
                        LastDataTime = DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString()
                    End If

                    If LastDataTime <= currentTime Then
                        nodeInactive = True
                    End If
                End If
                EnableVerify = IsVerifyEnabled(NodeID + 2)
                Dim message3, message4, message5 As String
                message3 = "OK"
                message4 = "OK"
                message5 = "OK"
                ' The first matching branch wins, in this order: No Data, Inactive, Verify, lower
                ' or upper limit for channel 3, then Low Battery. No Data, Inactive and Low
                ' Battery set all three messages, so the channel 4 and 5 checks below are skipped
                ' for those rows.
                If DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString = "" Then
                    e.Row.BackColor = Drawing.Color.LightGray
                    message3 = "No Data"
                    message4 = "No Data"
                    message5 = "No Data"
                ElseIf nodeInactive Then
                    e.Row.BackColor = Drawing.Color.LightBlue
                    message3 = "Inactive"
                    message4 = "Inactive"
                    message5 = "Inactive"
                ElseIf EnableVerify = True And IsDuplicate(CInt(DataBinder.Eval(e.Row.DataItem, "NodeID"))) Then
                    e.Row.BackColor = Drawing.Color.LightYellow
                    message3 = "Verify"
                ElseIf DataBinder.Eval(e.Row.DataItem, "Below_LCL3").ToString = "TRUE" Then
                    e.Row.BackColor = Drawing.Color.PeachPuff
                    message3 = "Lower Ctl Limit"
                ElseIf DataBinder.Eval(e.Row.DataItem, "Above_UCL3").ToString = "TRUE" Then
                    e.Row.BackColor = Drawing.Color.PeachPuff
                    message3 = "Upper Ctl Limit"
                ElseIf BattStatus <> -1 And BattStatus <= BatteryVoltageTripLimit Then
                    message3 = "Low Battery"
                    message4 = "Low Battery"
                    message5 = "Low Battery"
                    e.Row.BackColor = Drawing.Color.Yellow
                End If
                ' Runs only while message4 is still "OK". The background colour comes from
                ' whichever branch writes it last, so a channel 4 or 5 limit can override the
                ' colour set for channel 3.
                If DataBinder.Eval(e.Row.DataItem, "Below_LCL4").ToString = "TRUE" And message4 = "OK" Then
                    e.Row.BackColor = Drawing.Color.PeachPuff
                    message4 = "Lower Ctl Limit"
                ElseIf DataBinder.Eval(e.Row.DataItem, "Above_UCL4").ToString = "TRUE" And message4 = "OK" Then
                    e.Row.BackColor = Drawing.Color.PeachPuff
                    message4 = "Upper Ctl Limit"
                End If
                If DataBinder.Eval(e.Row.DataItem, "Below_LCL5").ToString = "TRUE" And message5 = "OK" Then
                    e.Row.BackColor = Drawing.Color.PeachPuff
                    message5 = "Lower Ctl Limit"
                ElseIf DataBinder.Eval(e.Row.DataItem, "Above_UCL5").ToString = "TRUE" And message5 = "OK" Then
                    e.Row.BackColor = Drawing.Color.PeachPuff
                    message5 = "Upper Ctl Limit"
                End If
                ' With no Reading3, the labels keep the template's text and no status is shown.
                If DataBinder.Eval(e.Row.DataItem, "Reading3") Is DBNull.Value Then
                    Return
                End If
                Dim Precision3 As Integer = 0
                Dim Precision4 As Integer = 0
                Dim Precision5 As Integer = 0
                Dim NodeDetail3 As String = ""
                Dim NodeDetail4 As String = ""
                Dim NodeDetail5 As String = ""
                Dim Delta3 As String = ""
                Dim Delta4 As String = ""
                Dim Delta5 As String = ""
                ' Fills each channel's precision and detail through ByRef. A node that is missing
                ' from NodeList leaves the precision at 0, which formats the reading with no
                ' decimals.
                Delta3 = GetNodeIDDelta(NodeID, Precision3, NodeDetail3)
                Delta4 = GetNodeIDDelta(NodeID + 1, Precision4, NodeDetail4)
                Delta5 = GetNodeIDDelta(NodeID + 2, Precision5, NodeDetail5)
                myLabel = e.Row.FindControl("lblReading3")
                If myLabel IsNot Nothing Then
                    ' A stored precision of -1 falls back to one decimal place. For example,
                    ' 23.456 at precision 2 shows as "23.46    -OK".
                    If Precision3 <> -1 Then
                        myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading3"), Precision3) + "    -" + message3
                    Else
                        myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading3"), 1) + "    -" + message3
                    End If

                End If
                myLabel = e.Row.FindControl("lblReading4")
                If myLabel IsNot Nothing Then
                    If Precision4 <> -1 Then
                        myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading4"), Precision4) + "    -" + message4
                    Else
                        myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading4"), 1) + "    -" + message4
                    End If

                End If
                myLabel = e.Row.FindControl("lblReading5")
                If myLabel IsNot Nothing Then
                    If Precision5 <> -1 Then
                        myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading5"), Precision5) + "    -" + message5
                    Else
                        myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading5"), 1) + "    -" + message5
                    End If

                End If

                'Range checking for INT-2 nodes
                If FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading3"), 2) < MIN_TEMPERATURE Then
                    myLabel = e.Row.FindControl("lblReading3")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR-Below Min"
                    End If
                    myLabel = e.Row.FindControl("lblReading5")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR"
                    End If
                ElseIf FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading3"), 2) > MAX_TEMPERATURE Then
                    myLabel = e.Row.FindControl("lblReading3")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR-Above Max"
                    End If
                    myLabel = e.Row.FindControl("lblReading5")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR"
                    End If
                End If
                ' Channel 4 gets the same check, and it also marks lblReading5. Reading5 itself
                ' has no range check here.
                If FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading4"), 2) < MIN_TEMPERATURE Then
                    myLabel = e.Row.FindControl("lblReading4")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR-Below Min"
                    End If
                    myLabel = e.Row.FindControl("lblReading5")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR"
                    End If
                ElseIf FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading4"), 2) > MAX_TEMPERATURE Then
                    myLabel = e.Row.FindControl("lblReading4")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR-Above Max"
                    End If
                    myLabel = e.Row.FindControl("lblReading5")
                    If myLabel IsNot Nothing Then
                        myLabel.Text = "ERROR"
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first NodeList entry matching NodeID, with Precision and NodeDetail set through
    ''' ByRef and MaxValue minus MinValue rounded by Convert.ToInt32 (100.6 becomes 101). When
    ''' nothing matches, or NodeList is Nothing and the exception is logged, the ByRef arguments are
    ''' unchanged and it returns 0.
    ''' </summary>
    Private Function GetNodeIDDelta(ByVal NodeID As Integer, ByRef Precision As Integer, ByRef NodeDetail As String) As Integer
        Dim Delta As Integer
        Dim x As Integer

        Try
            x = 0
            For x = 0 To NodeList.Length - 1
                If NodeID = NodeList(x).NodeID Then
                    Precision = NodeList(x).Precision
                    NodeDetail = NodeList(x).NodeDetail
                    Delta = Convert.ToInt32(NodeList(x).MaxValue - NodeList(x).MinValue)
                    Return Delta
                End If
            Next
        Catch ex As Exception
            globalObject.Log("GetNodeIDDelta() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Resets CurrentNodeInfo and then copies every field of the matching entry into it. The loop
    ''' does not stop at a match, so the last match wins, and no match leaves zeros and empty
    ''' strings. The result lives in the field; the return value is always 0.
    ''' </summary>
    Private Function GetCurrentNodeInfo(ByVal NodeID As Integer) As Integer
        Dim x As Integer

        Try
            CurrentNodeInfo.Precision = 0
            CurrentNodeInfo.MaxValue = 0
            CurrentNodeInfo.MinValue = 0
            CurrentNodeInfo.LCL = 0
            CurrentNodeInfo.UCL = 0
            CurrentNodeInfo.NodeDetail = ""
            CurrentNodeInfo.NodeConfigDetail = ""
            CurrentNodeInfo.Units = ""
            CurrentNodeInfo.NodeID = 0
            x = 0
            For x = 0 To NodeList.Length - 1
                If NodeID = NodeList(x).NodeID Then
                    CurrentNodeInfo.Precision = NodeList(x).Precision
                    CurrentNodeInfo.NodeDetail = NodeList(x).NodeDetail
                    CurrentNodeInfo.MaxValue = NodeList(x).MaxValue
                    CurrentNodeInfo.MinValue = NodeList(x).MinValue
                    CurrentNodeInfo.LCL = NodeList(x).LCL
                    CurrentNodeInfo.UCL = NodeList(x).UCL
                    CurrentNodeInfo.NodeDetail = NodeList(x).NodeDetail
                    CurrentNodeInfo.NodeConfigDetail = NodeList(x).NodeConfigDetail
                    CurrentNodeInfo.Units = NodeList(x).Units
                    CurrentNodeInfo.NodeID = NodeID
                End If
            Next
        Catch ex As Exception
            globalObject.Log("GetNodeIDDelta() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' True only when a matching node's config text contains "EnableVerify=True", using
    ''' case-sensitive Contains. Otherwise, or when the lookup throws, it returns False after
    ''' logging.
    ''' </summary>
    Private Function IsVerifyEnabled(ByVal NodeID As Integer) As Boolean
        Dim x As Integer

        Try
            x = 0
            For x = 0 To NodeList.Length - 1
                If NodeID = NodeList(x).NodeID Then
                    If NodeList(x).NodeConfigDetail <> "" And NodeList(x).NodeConfigDetail.Contains("EnableVerify=True") Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
            globalObject.Log("IsVerifyEnabled() Error;" + ex.Message, "WGRWebApp", ModuleName)

        End Try
        Return False
    End Function
    ''' <summary>
    ''' The result depends only on the lookup: True when the node's count is 1, meaning one distinct
    ''' nonzero Reading5 value in the window. It is False when the node is absent, when the count is
    ''' 2, or when the map is empty, because then the loop body never runs.
    ''' </summary>
    Private Function IsDuplicate(ByVal NodeID As Integer) As Boolean
        Dim x As Integer
        x = 0
        For x = 0 To ServerNodeDetails.Count - 1
            If Not ServerNodeDetails.ContainsKey(NodeID) Then
                Return False
            ElseIf ServerNodeDetails(NodeID) < 2 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds one UNION ALL query with a branch per node ID. Each branch groups the last two days
    ''' of readings by node and Reading5, skips '0.0' and keeps at most two groups. For example,
    ''' readings 12.1, 12.1, 12.3 form two groups, giving a count of 2 (not a duplicate), while all
    ''' 12.1 gives 1. An empty node ID list produces empty SQL, which throws and is logged.
    ''' </summary>
    Private Function GetDuplicateData() As Boolean
        ' BETWEEN needs the earlier bound first, and endTime is the earlier of the two here, so
        ' the window covers the last two days.
        Dim endTime As Date = Now.AddDays(-2)
        Dim startTime As Date = Now
        Dim ConStr As String
        Dim MyDataReader As SqlDataReader
        Dim cmd As SqlCommand
        Dim x As Integer
        Dim NodeCount As Integer
        Dim NodeIDList As List(Of Integer)
        Dim sb As StringBuilder
        Dim con As SqlConnection

        Try
            NodeIDList = globalObject.GetNodeIDListFromDB()
            ConStr = System.Configuration.ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString()
            sb = New StringBuilder()
            x = 0

            con = New SqlConnection(ConStr)

            For x = 0 To NodeIDList.Count - 1
                ' The loop index becomes part of the parameter name, so each branch binds its own
                ' node ID as a parameter instead of having it spliced into the SQL.
                sb.Append("select distinct TOP(2) count(*) datacount , nodeid, Reading5  from dbo.WTRReadings where  timestamp between @endTime and @startTime and nodeID=@nodeID" &
                         x & " and Reading5<>'0.0' group by Nodeid,Reading5 ")
                If x < NodeIDList.Count - 1 Then
                    sb.Append(" union all ")
                End If

            Next
            con.Open()

            cmd = New SqlCommand(sb.ToString(), con)
            cmd.Parameters.AddWithValue("@endTime", endTime)
            cmd.Parameters.AddWithValue("@startTime", startTime)
            For x = 0 To NodeIDList.Count - 1
                cmd.Parameters.AddWithValue("@nodeID" & x, NodeIDList(x))
            Next
            MyDataReader = cmd.ExecuteReader()
            NodeCount = 0
            While MyDataReader.Read()
                ' Column 1 is nodeid. The first row for a node stores 1 and a second row raises it
                ' to 2.
                If ServerNodeDetails.ContainsKey(MyDataReader(1)) Then
                    ServerNodeDetails.Item(MyDataReader(1)) = 2
                Else
                    ServerNodeDetails.Add(MyDataReader(1), 1)
                End If


            End While
            con.Close()

        Catch ex As Exception
            ' con can still be Nothing here if the failure happened before it was created.
            If con IsNot Nothing Then con.Close()
            globalObject.Log("GetDuplicateData() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
    End Function
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        globalObject.Log("Enter Page_LoadComplete()", "WGRWebApp", ModuleName)

    End Sub
    ''' <summary>
    ''' Disables paging so that every row is rendered, and rebinds so that RowCreated applies the
    ''' same colours and messages. It then writes the grid's HTML with a spreadsheet content type
    ''' and an attachment header.
    ''' </summary>
    Protected Sub Export_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Export_Button.Click
        globalObject.Log("Enter Export_Button_Click()", "WGRWebApp", ModuleName)
        Try
            Me.GridView1.AllowPaging = False
            Me.GridView1.DataBind()
            Response.Clear()
            Response.AddHeader("content-disposition", "attachment;filename=FileName.xls")
            Response.Charset = ""
            Response.ContentType = "application/vnd.xls"
            Dim stringWrite As StringWriter = New StringWriter()
            Dim htmlWrite As HtmlTextWriter = New HtmlTextWriter(stringWrite)
            ' Rendering a control outside a server form normally fails validation; the empty
            ' override below allows it.
            GridView1.RenderControl(htmlWrite)
            Response.Write(stringWrite.ToString())
            ' Response.End raises a ThreadAbortException. Its Catch below does not log it, and the
            ' abort is raised again when the Catch ends, so the log calls after it do not run.
            Response.End()
            globalObject.Log("exit Export_Button_Click()", "WGRWebApp", ModuleName)
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
            globalObject.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            globalObject.Log(ex.Message, "WGRWebApp", ModuleName)
        End Try
        ' Reached only after a non-abort exception has been caught and logged.
        globalObject.Log("Exit Export_Button_Click()", "WGRWebApp", ModuleName)

    End Sub
    ''' <summary>
    ''' Left empty so that the base check, which rejects controls rendered outside a server form,
    ''' does not block the export's RenderControl call.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As System.Web.UI.Control)

    End Sub
End Class

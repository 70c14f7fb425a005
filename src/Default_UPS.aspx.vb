Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports System.Diagnostics
Imports Microsoft.Win32

Partial Class Default_UPS
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds node descriptions; no code on this page reads or writes it.
    ''' </summary>
    Dim NodeDescList As New List(Of String)
    ''' <summary>
    ''' Shared helper used for node lookups, sample rates, description-to-ID conversion, file
    ''' logging and event-log writes throughout this page.
    ''' </summary>
    Dim globalObject As New CGlobal
    ''' <summary>
    ''' Scratch reference that RowCreated points at each row's reading label in turn before setting
    ''' its text.
    ''' </summary>
    Dim myLabel As New Label
    ''' <summary>
    ''' When True, RowCreated shows "Verify" for rows whose node IsDuplicate reports; it starts
    ''' False and this page never assigns it.
    ''' </summary>
    Dim EnableVerify As Boolean = False
    Dim ModuleName As String = "Default_UPS.aspx.vb"
    ''' <summary>
    ''' Maps NodeID to a count and is read only by IsDuplicate; while it is empty, IsDuplicate
    ''' always returns False.
    ''' </summary>
    Dim ServerNodeDetails As New SortedDictionary(Of Integer, Integer)
    ''' <summary>
    ''' Reloaded from the database on every request, postbacks included, and searched linearly by
    ''' IsVerifyEnabled.
    ''' </summary>
    Dim NodeList() As CGlobal.NodeInfo
    Dim CurrentNodeInfo As CGlobal.NodeInfo
    ''' <summary>
    ''' Read from configuration each time the page object is created, which happens once per
    ''' request.
    ''' </summary>
    Dim ConnectionString As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
    ''' <summary>
    ''' Seconds of silence after which a node counts as inactive; RowCreated recomputes it for every
    ''' data row.
    ''' </summary>
    Dim POT As Integer = 0
    ''' <summary>
    ''' Number of sample intervals a node may miss before it is shown as Inactive; the default of 4
    ''' can be replaced from the registry in Page_Load.
    ''' </summary>
    Dim NodeSampleIntervalCount As Integer = 4
    Public Structure NodeDetails
        Public NodeID As Integer
        Public DataCount As Integer
        Public Reading As Decimal
    End Structure

    '**************************** EVENT FUNCTIONS ******************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Opened read-only; the result is Nothing when the key is absent, and then the default
        ' interval count is kept.
        Dim key As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cypress", False)

        NodeList = globalObject.GetNodeInfoListFromDB
        If key IsNot Nothing Then
            ' A missing value comes back as Nothing, which Visual Basic compares equal to an empty
            ' string, so only a present, non-empty value is converted; CInt needs it to be
            ' numeric.
            If key.GetValue("NodeSampleIntervalCount") <> "" Then
                NodeSampleIntervalCount = CInt(key.GetValue("NodeSampleIntervalCount"))
            End If

            key.Close()
        End If
        ' The grid is bound only on the first request; on postbacks the filter, sort, paging and
        ' export handlers rebind it themselves.
        If IsPostBack = False Then
            Update("", "")
        End If
        ' Runs on every request so the alarm button reflects current excursion data even on
        ' postbacks.
        UpdateAlarmStatus()
    End Sub
    ''' <summary>
    ''' Colours Button1 red when any UPS node has an excursion row whose second column is "TRUE",
    ''' and lime otherwise.
    ''' </summary>
    Private Sub UpdateAlarmStatus()
        Dim sql As String = ""
        Try
            Dim UPSNodeList As String = GetUPSNodeList()
            ' With no UPS nodes the query is skipped and the button keeps the colour it already
            ' had.
            If UPSNodeList = "" Then
                Exit Sub
            End If
            ' The ID list is a comma-separated set of integers from GetUPSNodeList, for example
            ' "3,7,12".
            sql = "SELECT * FROM WTRUPSExcursionDetect where NodeID in (" + UPSNodeList + ")"
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Dim command As New SqlCommand(sql, Connection)
                Dim reader As SqlDataReader = command.ExecuteReader
                Dim nodeID As Integer = 0
                Dim AreAnyNodesInAlarm As Boolean ' flag to specify if any node is in Alarm
                Dim IsNodeInAlarm As Boolean ' flag to specify if the node is in Alarm
                Dim NodeDesc As String = ""
                While reader.Read

                    nodeID = reader(0)
                    ' The comparison is an exact string match, so "True" or "true" does not count
                    ' as an alarm.
                    If reader(1) = "TRUE" Then
                        IsNodeInAlarm = True
                    Else
                        IsNodeInAlarm = False
                    End If
                    If IsNodeInAlarm = True Then
                        AreAnyNodesInAlarm = True
                        ' One alarmed node is enough to turn the button red, so reading stops at
                        ' the first one.
                        Exit While
                    End If
                End While

                ' The flag starts False, so an empty result set gives the lime colour.
                If (AreAnyNodesInAlarm = True) Then
                    Button1.BackColor = Drawing.Color.Red
                    Button1.Text = "Alarm Status"
                Else
                    Button1.BackColor = Drawing.Color.Lime
                    Button1.Text = "Alarm Status"
                End If
                Connection.Close()
            End Using
        Catch ex As Exception
            ' On a failure the error is logged and the button's colour is left as it was.
            globalObject.Log("UpdateAlarmStatus() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the IDs of UPS nodes measured in mV as a comma-separated string, or an empty string
    ''' when there are none; rows 3 and 7 build "3,", then "3,7,", and the trailing comma is trimmed
    ''' to give "3,7".
    ''' </summary>
    Private Function GetUPSNodeList() As String
        Dim sql As String = ""
        Dim NodeList As String = ""

        Try
            sql = "select NodeID from nodesettings where (DeviceType='UPS' and Units='mV')"
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Dim command As New SqlCommand(sql, Connection)
                Dim reader As SqlDataReader = command.ExecuteReader
                Dim count As Integer = 0

                While reader.Read
                    If NodeList <> "" Then
                        NodeList = NodeList & reader(0) & ","
                    Else
                        NodeList = reader(0) & ","
                    End If
                End While
                Connection.Close()
            End Using
        Catch ex As Exception
            ' If reading fails part-way, the IDs gathered so far are still trimmed and returned.
            globalObject.Log("UpdateAlarmStatus() Error;" + ex.Message, "WGRWebApp", ModuleName)
        End Try
        'Remove the last character
        If NodeList <> "" Then
            ' Drops the trailing comma that every appended ID carries.
            NodeList = NodeList.Remove(NodeList.Length - 1)
        End If
        Return NodeList
    End Function
    ''' <summary>
    ''' Rebinds GridView1 with the last readings of the selected nodes, sorted by a checked column
    ''' and a direction that is kept in the label and the session.
    ''' </summary>
    Private Sub Update(ByVal Sortfield1 As String, ByVal Sorttype1 As String)
        Dim connectionstring1 As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim SqlStatement As String = ""
        Dim NodeList As String = ""
        Dim BankList As String = ""
        If Sortfield1 = "" Then
            Sortfield1 = "NodeID"
        End If
        ' The sort field is concatenated into the ORDER BY clause, so only these column names are
        ' accepted, matched case-insensitively; anything else falls back to NodeID.
        Dim AllowedSortFields() As String = {"NodeID", "TimeStamp", "Reading1", "Reading2", "Reading3", "Reading4", "Description", "Above_UCL1", "Below_LCL1", "Above_UCL2", "Below_LCL2", "Above_UCL3", "Below_LCL3", "Above_UCL4", "Below_LCL4"}
        If Not Array.Exists(AllowedSortFields, Function(field) String.Equals(field, Sortfield1, StringComparison.OrdinalIgnoreCase)) Then
            Sortfield1 = "NodeID"
        End If
        ' An explicit ASC or DESC is used unchanged; any other value toggles the previous
        ' direction, so a label holding ASC yields DESC.
        If Sorttype1 = "ASC" Or Sorttype1 = "DESC" Then
            ' Paging and the export pass the order kept in the session; it is not toggled.
        ElseIf SortDirection_Label.Text = "ASC" Then
            Sorttype1 = "DESC"
        ElseIf SortDirection_Label.Text = "DESC" Then
            Sorttype1 = "ASC"
        Else
            ' On the first sort, when the label is still empty, the order is ASC.
            Sorttype1 = "ASC"
        End If
        ' The direction is saved in the label for the next toggle and in the session so that
        ' paging and export can repeat the same order.
        SortDirection_Label.Text = Sorttype1
        Session("SortField") = Sortfield1
        Session("SortType") = Sorttype1
        Dim server As String = ""
        Try
            ' Produces the node ID list for the IN clause from the UPS, bank and battery
            ' selections.
            BankList = GetSelectedBatteryList()

            ' Only a whitelisted column name and ASC or DESC reach the ORDER BY clause.
            SqlStatement = "SELECT [NodeID], [TimeStamp], [Reading1], [Reading2], [Reading3], [Reading4], [Description], [Above_UCL1], [Below_LCL1], [Above_UCL2], [Below_LCL2], [Above_UCL3], [Below_LCL3], [Above_UCL4], [Below_LCL4] FROM [WTRUPSLastReadings] where NodeID in (" & BankList & ") order by " & Sortfield1 & " " & Sorttype1
            Using cnn As New SqlConnection(connectionstring1)
                cnn.Open()
                Dim cmd As New SqlCommand(SqlStatement, cnn)

                ' buffer reader
                Dim rdr As SqlDataReader = cmd.ExecuteReader()
                Dim dt As New DataTable()
                ' Loading into a DataTable buffers all rows, so the reader can be closed before
                ' binding and the grid pages over the table in memory.
                dt.Load(rdr)
                Dim log As String = dt.ToString
                rdr.Close()
                'end buffer reader
                GridView1.DataSource = dt
                GridView1.DataBind()
                cnn.Close()
            End Using
        Catch ex As Exception
            ' On any failure the grid keeps its previous data and the error goes to both the event
            ' log and the file log.
            globalObject.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            globalObject.Log(ex.Message, "WGRWebApp", ModuleName)
        End Try

    End Sub
    ''' <summary>
    ''' Builds quoted descriptions of the form UPS_Bank_Battery, for example 'U1_B2_5', and asks
    ''' globalObject to turn them into node IDs.
    ''' </summary>
    Private Function GetSelectedBatteryList() As String
        Dim i As Integer
        Dim j As Integer
        Dim sb As New StringBuilder()
        Dim bankDescString As String
        Dim SelectedNodeString = ""
        Dim AllNodesList As String = "test,test,"
        Dim modifiedString As String = AllNodesList.Remove(AllNodesList.Length - 1, 1)
        ' The outer loop runs once per bank item even when a single bank is chosen, so each
        ' description is appended once for every bank; repeated values do not change what an IN
        ' list matches.
        For i = 0 To Bank_DropDownList.Items.Count - 1
            For j = 0 To Battery_ListBox.Items.Count - 1

                If Bank_DropDownList.SelectedValue = "ALL" Then
                    sb.Append("'" + UPS_DropDownList.SelectedValue + "_" + Bank_DropDownList.Items(i).Text + "_" + Battery_ListBox.Items(j).Text + "'")
                    sb.Append(",")
                ElseIf Battery_ListBox.SelectedValue = "ALL" Then
                    sb.Append("'" + UPS_DropDownList.SelectedValue + "_" + Bank_DropDownList.SelectedValue + "_" + Battery_ListBox.Items(j).Text + "'")
                    sb.Append(",")
                Else
                    If Battery_ListBox.Items(j).Selected Then
                        sb.Append("'" + UPS_DropDownList.SelectedValue + "_" + Bank_DropDownList.SelectedValue + "_" + Battery_ListBox.Items(j).Text + "'")
                        sb.Append(",")
                    End If
                End If
            Next
        Next
        ' The trailing comma is removed; when nothing is selected the builder is empty, Remove
        ' throws, and Update's catch logs the error without rebinding.
        bankDescString = sb.ToString.Remove(sb.ToString.Length - 1, 1)
        ' Choosing ALL for the UPS ignores the built descriptions and requests every node.
        If UPS_DropDownList.SelectedValue = "ALL" Then
            ' The first character of the returned list is dropped before it is used in the IN
            ' clause.
            SelectedNodeString = globalObject.GetNodeIDListFromDescription("ALL").ToString.Remove(0, 1)
        Else
            SelectedNodeString = globalObject.GetNodeIDListFromDescription(bankDescString).ToString.Remove(0, 1)
        End If
        Return SelectedNodeString
    End Function
    ''' <summary>
    ''' Moves to the requested page and rebinds with the sort stored in the session, so the order is
    ''' not toggled.
    ''' </summary>
    Protected Sub GridView1_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles GridView1.PageIndexChanging
        GridView1.PageIndex = e.NewPageIndex
        Update(Session("SortField"), Session("SortType"))
    End Sub
    ''' <summary>
    ''' Sets each data row's background colour and the status text after each reading, based on
    ''' timestamp age and the limit flags.
    ''' </summary>
    Protected Sub GridView1_RowCreated(sender As Object, e As GridViewRowEventArgs) Handles GridView1.RowCreated
        Dim node As Integer
        Dim IsNodeInactive As Boolean = False
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Rows recreated from view state on a postback have no DataItem, so colouring happens
            ' only while the grid is being bound.
            If e.Row.DataItem Is Nothing Then
                Exit Sub
            End If
            node = DataBinder.Eval(e.Row.DataItem, "NodeID")
            If node = 0 Then
                Exit Sub
            End If

            'Check the node status
            Dim SampleInterval As Integer = 0
            ' SampleInterval stays 0 unless this call sets it, and then the inactivity check below
            ' is skipped.
            globalObject.GetNodeSampleRate(node, SampleInterval)
            ' For example, a 300-second interval times 4 gives 1200 seconds, so a timestamp older
            ' than 20 minutes marks the node inactive.
            POT = SampleInterval * NodeSampleIntervalCount
            If POT <> 0 Then
                Dim timeNow As DateTime = Now()
                Dim ExpectedTransmissionTime As Date = Now().AddSeconds(-POT)
                Dim LastTransmissionTime As Date
                ' An empty timestamp leaves LastTransmissionTime at its default minimum date; such
                ' rows are caught by the No Data branch first anyway.
                If DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString <> "" Then
                    LastTransmissionTime = DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString
                End If
                If LastTransmissionTime <= ExpectedTransmissionTime Then
                    IsNodeInactive = True
                End If
            End If

            Dim NodeStatus1 As String = "OK"
            Dim NodeStatus2 As String = "OK"
            Dim NodeStatus3 As String = "OK"
            ' Priority runs No Data, then Inactive, then Verify, then channel 1 limits; a non-OK
            ' status stops the limit checks below from overwriting it.
            If DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString = "" Then

                e.Row.BackColor = Drawing.Color.LightGray
                NodeStatus1 = "No Data"
                NodeStatus2 = "No Data"
                NodeStatus3 = "No Data"

            ElseIf IsNodeInactive = True Then
                e.Row.BackColor = Drawing.Color.LightBlue
                NodeStatus1 = "Inactive"
                NodeStatus2 = "Inactive"
                NodeStatus3 = "Inactive"

                'Rows with different nodes
            ElseIf (EnableVerify = True) And (IsDuplicate(DataBinder.Eval(e.Row.DataItem, "NodeID")) = True) Then
                e.Row.BackColor = Drawing.Color.LightYellow
                NodeStatus1 = "Verify"
            ElseIf DataBinder.Eval(e.Row.DataItem, "Below_LCL1").ToString = "TRUE" Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus1 = "Lower Ctl Limit"
            ElseIf DataBinder.Eval(e.Row.DataItem, "Above_UCL1").ToString = "TRUE" Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus1 = "Upper Ctl Limit"
            End If

            'flag the bank1 reading if above or below limits and the cell color has not already been set above.
            If (DataBinder.Eval(e.Row.DataItem, "Below_LCL1").ToString = "TRUE") And (NodeStatus1 = "OK") Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus1 = "Lower Ctl Limit"

            ElseIf (DataBinder.Eval(e.Row.DataItem, "Above_UCL1").ToString = "TRUE") And (NodeStatus1 = "OK") Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus1 = "Upper Ctl Limit"
            End If
            'flag the bank2 reading if above or below limits and the cell color has not already been set above.
            If (DataBinder.Eval(e.Row.DataItem, "Below_LCL2").ToString = "TRUE") And (NodeStatus2 = "OK") Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus2 = "Lower Ctl Limit"

            ElseIf (DataBinder.Eval(e.Row.DataItem, "Above_UCL2").ToString = "TRUE") And (NodeStatus2 = "OK") Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus2 = "Upper Ctl Limit"
            End If
            'flag the bank3 reading if above or below limits and the cell color has not already been set above.
            If (DataBinder.Eval(e.Row.DataItem, "Below_LCL3").ToString = "TRUE") And (NodeStatus3 = "OK") Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus3 = "Lower Ctl Limit"

            ElseIf (DataBinder.Eval(e.Row.DataItem, "Above_UCL3").ToString = "TRUE") And (NodeStatus3 = "OK") Then
                e.Row.BackColor = Drawing.Color.PeachPuff
                NodeStatus3 = "Upper Ctl Limit"
            End If
            'Flag if the channel reading is not taken
            If (DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString <> "") And (DataBinder.Eval(e.Row.DataItem, "Reading3") Is DBNull.Value) Then
                e.Row.BackColor = Drawing.Color.LightGreen
                NodeStatus3 = "NOT TAKEN"
            End If

            ' Decimal places passed to FormatNumber; with 0, 12.6 is shown as "13", and a value of
            ' -1 would skip that label.
            Dim digital1 As Integer = 0
            Dim digital2 As Integer = 0
            Dim digital3 As Integer = 0

            If Not (digital1 = -1) And Not (DataBinder.Eval(e.Row.DataItem, "Reading1") Is DBNull.Value) Then
                myLabel = CType(e.Row.FindControl("lblReading1"), Label)
                If Not myLabel Is Nothing Then
                    ' The label shows the rounded reading followed by its status, for example "13
                    ' -OK".
                    myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading1"), digital1) & "    -" & NodeStatus1
                End If
            End If

            If Not (digital2 = -1) And Not (DataBinder.Eval(e.Row.DataItem, "Reading2") Is DBNull.Value) Then
                myLabel = CType(e.Row.FindControl("lblReading2"), Label)
                If Not myLabel Is Nothing Then
                    myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading2"), digital2) & "    -" & NodeStatus2
                End If
            End If
            'For the Uniso Channel3 could be configured to take NO reading. In this case no data will be transmitted. 

            If Not (digital3 = -1) And Not (DataBinder.Eval(e.Row.DataItem, "Reading3") Is DBNull.Value) Then
                myLabel = CType(e.Row.FindControl("lblReading3"), Label)
                If Not myLabel Is Nothing Then
                    myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading3"), digital3) & "    -" & NodeStatus3
                End If
            ElseIf DataBinder.Eval(e.Row.DataItem, "Reading3") Is DBNull.Value Then
                myLabel = CType(e.Row.FindControl("lblReading3"), Label)
                If Not myLabel Is Nothing Then
                    myLabel.Text = NodeStatus3
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when a node with this ID has configuration text containing exactly
    ''' "EnableVerify=True"; the match is case-sensitive and any error yields False.
    ''' </summary>
    Private Function IsVerifyEnabled(ByVal NodeID As Integer) As Boolean
        Dim i As Integer
        Try
            For i = 0 To NodeList.Length - 1
                If (NodeID = NodeList(i).NodeID) Then
                    If NodeList(i).NodeConfigDetail <> "" And NodeList(i).NodeConfigDetail.Contains("EnableVerify=True") Then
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
    ''' Returns True only when the node is a key in ServerNodeDetails with a count below 2; the loop
    ''' returns on its first pass, so its length matters only when the dictionary is empty.
    ''' </summary>
    Private Function IsDuplicate(ByVal NodeID As Integer) As Boolean
        Dim i As Integer = 0
        For i = 0 To ServerNodeDetails.Count - 1
            If ServerNodeDetails.ContainsKey(NodeID) = False Then
                Return False
            Else
                If ServerNodeDetails(NodeID) < 2 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Passing empty values resets the sort to NodeID and toggles the direction held in the label.
    ''' </summary>
    Protected Sub Filter_Button_Click(sender As Object, e As EventArgs) Handles Filter_Button.Click
        Update("", "")
    End Sub
    Protected Sub GridView1_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView1.Sorting
        ' The direction argument reaches Update converted to a string, and anything other than ASC
        ' or DESC toggles the stored order.
        Update(e.SortExpression, e.SortDirection)
    End Sub
    ''' <summary>
    ''' Exports every row, not just the current page, as HTML with an Excel content type, using the
    ''' stored sort order.
    ''' </summary>
    Protected Sub Export_Button_Click(sender As Object, e As EventArgs) Handles Export_Button.Click
        globalObject.Log("Enter Export_Button_Click()", "WGRWebApp", ModuleName)
        Try
            ' With paging turned off the rebind and render include all rows.
            GridView1.AllowPaging = False
            Update(Session("SortField"), Session("SortType"))

            Response.Clear()
            Response.AddHeader("content-disposition", "attachment;filename=FileName.xls")
            Response.Charset = ""
            Response.ContentType = "application/vnd.xls"


            Dim stringWrite As New StringWriter()
            Dim htmlWrite As New HtmlTextWriter(stringWrite)

            ' Rendering outside the form relies on the empty VerifyRenderingInServerForm override
            ' below.
            GridView1.RenderControl(htmlWrite)
            Response.Write(stringWrite.ToString())
            ' Response.End stops the request by raising ThreadAbortException, which the first
            ' catch absorbs, so the lines after it are not reached on a successful export.
            Response.End()

            ' Restores paging only when the response was not ended above.
            GridView1.AllowPaging = True

            globalObject.Log("exit Export_Button_Click()", "WGRWebApp", ModuleName)

        Catch Ex As System.Threading.ThreadAbortException
        Catch Ex As Exception
            globalObject.WriteToEventLog(Ex.Message, EventLogEntryType.Error)
            globalObject.Log(Ex.Message, "WGRWebApp", ModuleName)
        End Try
        ' Runs after either catch, so it is logged even when the export ended early.
        globalObject.Log("Exit Export_Button_Click()", "WGRWebApp", ModuleName)
    End Sub

    '**************************** END EVENT FUNCTIONS **************************

    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
        ' Required to avoid the runtime error "  
        ' Control 'GridView1' of type 'Grid View' must be placed inside a form 
        ' tag with runat=server."  
    End Sub

End Class

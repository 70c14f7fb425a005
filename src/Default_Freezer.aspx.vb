' Renders a freezer-monitoring grid page and sets its alarm button. On each request Page_Load
' reads two tuning values from the local machine registry, loads node metadata through CGlobal,
' tallies recent distinct Reading5 values per node, and colours Button1 from the excursion and
' last-reading tables. As GridView1 creates each data row, GridView1_RowCreated uses that shared
' state (NodeList, NodeSampleIntervalCount, BatteryVoltageTripLimit and ServerNodeDetails) to
' colour the row, choose status text and format readings by precision. The channels of one node
' are looked up as consecutive IDs, NodeID through NodeID + 3. Export_Button_Click rebinds the
' grid without paging and streams its HTML as a spreadsheet download.
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports Syncfusion.Chart.Base
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Text
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Default_Freezer
    Inherits System.Web.UI.Page
#Region "globalObject Instantiation"
    ''' <summary>
    ''' Helper used for logging, node metadata lists and per-node sample rates; one instance per
    ''' page request.
    ''' </summary>
    Private globalObject As CGlobal = New CGlobal

#End Region

#Region "private Variables"
    Private myLabel As Label = New Label()
    ''' <summary>
    ''' Set for each row in GridView1_RowCreated from the row's NodeID + 2 entry, and read only
    ''' while that same row is processed.
    ''' </summary>
    Private EnableVerify As Boolean = False
    ''' <summary>
    ''' Maps a node ID to 1 (one distinct Reading5 value) or 2 (two or more). It is filled by
    ''' GetDuplicateData on every request, so that a grid rebound on a postback is coloured too.
    ''' </summary>
    Private ServerNodeDetails As New SortedDictionary(Of Integer, Integer)
    ''' <summary>
    ''' Node metadata from CGlobal, searched linearly by NodeID. If it is Nothing, the lookup
    ''' helpers catch the exception, log it and return their defaults.
    ''' </summary>
    Private NodeList() As CGlobal.NodeInfo
    Private CurrentNodeInfo As CGlobal.NodeInfo
    Private Const ModuleName As String = "Default_Freezer.aspx.vb"
    ''' <summary>
    ''' Inactivity window in seconds, recomputed for each row as sample rate times
    ''' NodeSampleIntervalCount. For example, a rate of 60 and a count of 4 give 240.
    ''' </summary>
    Private POT As Integer = 0
    ''' <summary>
    ''' Default used when the registry value is absent or empty.
    ''' </summary>
    Private NodeSampleIntervalCount As Integer = 4
    ''' <summary>
    ''' With the default 0, a row shows Low Battery only when its BatteryStatus is 0 or negative
    ''' (other than the -1 marker).
    ''' </summary>
    Private BatteryVoltageTripLimit As Integer = 0
#End Region

#Region "Page Load Event"
    ''' <summary>
    ''' Performs any action needed when the page first loads.
    ''' </summary>
    ''' <param name="sender"> Contains a reference to the control issuing the event.</param>
    ''' <param name="e"> Contains the event data.</param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strConnString As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim itemp As Integer
        Dim sAlarmType As String = ""


        itemp = 0

        globalObject.Log("Enter Page_Load()", "WGRWebApp", "Default.aspx.vb")
        Try

            Dim key As RegistryKey

            Dim path As String = "Software\Cypress"

            ' If this key is absent, key is Nothing and the defaults stay in place.
            key = Registry.LocalMachine.OpenSubKey(path, False)

            NodeList = globalObject.GetNodeInfoListFromDB()

            If key IsNot Nothing Then
                ' GetValue returns Object, so this is a late-bound comparison. A missing value
                ' comes back as Nothing, which compares equal to "", so the default is kept.
                If key.GetValue("NodeSampleIntervalCount") <> "" Then
                    ' The value is converted implicitly to Integer. A non-numeric entry throws,
                    ' and the Catch below then skips GetDuplicateData and UpdateAlarmStatus for
                    ' this request.
                    NodeSampleIntervalCount = key.GetValue("NodeSampleIntervalCount")
                End If


                'Read config values 
                If key.GetValue("Low_Batt_Voltage_Trip_Limit") <> "" Then
                    BatteryVoltageTripLimit = key.GetValue("Low_Batt_Voltage_Trip_Limit")
                End If

                key.Close()
            End If

            ' Duplicate data is gathered on every request, since a postback such as the export
            ' rebinds the grid.
            NodeList = globalObject.GetNodeInfoListFromDB()
            ' Must finish before GridView1 binds, because IsDuplicate reads ServerNodeDetails
            ' during RowCreated. A failure inside is logged there and leaves the dictionary empty
            ' or partly filled.
            GetDuplicateData()

            UpdateAlarmStatus()
        Catch ex As Exception
            ' Whatever step fails, the fields already set keep their values and the remaining
            ' steps are skipped.
            globalObject.Log("Page_Load() Error;" & ex.Message, "WGRWebApp", "Default.aspx.vb")
        End Try

    End Sub

    ''' <summary>
    ''' Turns Button1 red when any node whose DeviceDetail is 'WFM' has a TRUE excursion flag, or
    ''' failing that a TRUE Above_UCL4 or a binary-channel condition. Otherwise the button is lime.
    ''' Any exception leaves the button as it was.
    ''' </summary>
    Private Sub UpdateAlarmStatus()

        Dim strConnString As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        Dim strSQL As String = "SELECT TOP 1 Sitename from SiteSettings"
        Try

            Dim alarmDisplayStatus As Boolean = False

            NodeList = globalObject.GetNodeInfoListFromDB()

            'Check all freezer units alarm status

            strSQL = "SELECT * FROM WTRExcursionDetect where NodeID in (Select NodeID from Nodesettings where DeviceDetail='WFM') "

            ' Using disposes the connection even when a read throws; the exception then reaches
            ' the Catch.
            Dim objConn As New SqlConnection(strConnString)
            Dim fExcursion As Boolean = False
            Dim nodeDetail As String, nodeID As Integer

            'Identify Freezer alarm status
            Using (objConn)
                objConn.Open()

                Dim objCmd As New SqlCommand(strSQL, objConn)
                Dim objDr As SqlDataReader = objCmd.ExecuteReader()
                nodeID = 0
                fExcursion = False
                nodeDetail = ""

                ' Relies on the column order of SELECT *: column 0 is the node ID and column 1 is
                ' compared with the text "TRUE". The loop stops at the first TRUE; otherwise the
                ' flag reflects the last row read, which is False.
                While (objDr.Read())
                    nodeID = objDr(0)
                    If objDr(1) = "TRUE" Then
                        fExcursion = True
                        alarmDisplayStatus = True
                        Exit While
                    Else
                        fExcursion = False
                        alarmDisplayStatus = False
                    End If
                End While
                objDr.Close()

                ' The last-readings query runs only when no excursion row was flagged.
                If Not alarmDisplayStatus Then
                    strSQL = "select NodeID,[Above_UCL4] FROM  dbo.WTRLastReadings where NodeID in (Select NodeID from Nodesettings where DeviceDetail='WFM')"

                    Dim objCmdLastData As New SqlCommand(strSQL, objConn)
                    Dim objDrLastData As SqlDataReader = objCmdLastData.ExecuteReader()

                    While (objDrLastData.Read())

                        'Check all the freezer units alarm status
                        nodeID = objDrLastData(0)

                        ' A TRUE Above_UCL4 raises the alarm and leaves the loop before the
                        ' channel check below, so that check only runs with fExcursion False.
                        If objDrLastData(1) = "TRUE" Then
                            fExcursion = True
                            alarmDisplayStatus = True
                            Exit While
                        Else
                            fExcursion = False
                            alarmDisplayStatus = False
                        End If

                        ' The fourth channel of a node has ID NodeID + 3, and its detail string
                        ' decides how the binary input is read.
                        nodeDetail = GetNodeDetail(nodeID + 3)

                        If nodeDetail = "BINARY-O/C" Then
                            If fExcursion Then
                                alarmDisplayStatus = True
                                Exit While
                            End If
                        ElseIf nodeDetail = "BINARY-C/O" Then
                            ' Example: node 10 with Above_UCL4 'FALSE' and node 13 detailed
                            ' BINARY-C/O turns the button red.
                            If Not fExcursion Then
                                alarmDisplayStatus = True
                                Exit While
                            End If
                        End If
                    End While
                End If
                objConn.Close()
            End Using

            ' Both branches set the same text, so only the colour carries the status.
            If alarmDisplayStatus = True Then
                Button1.BackColor = System.Drawing.Color.Red
                Button1.Text = "Alarm Status"
            Else
                Button1.BackColor = System.Drawing.Color.Lime
                Button1.Text = "Alarm Status"
            End If

        Catch ex As Exception
            globalObject.Log("Page_Load() Error;" & ex.Message, "WGRWebApp", "Masterpage.master.vb")
        End Try

    End Sub


    ''' <summary>
    ''' Returns the NodeDetail of the first NodeList entry with this ID. With no match, or with
    ''' NodeList Nothing, it returns 0, which converts to the string "0" and matches none of the
    ''' BINARY labels the caller tests.
    ''' </summary>
    Private Function GetNodeDetail(ByVal NodeID As Integer) As String


        Try
            Dim i As Integer = 0
            Dim nodeDetail As String = ""

            For i = 0 To (NodeList.Length - 1)
                If NodeID = NodeList(i).NodeID Then
                    nodeDetail = NodeList(i).NodeDetail
                    Return nodeDetail
                End If
            Next
        Catch ex As Exception
            globalObject.Log("GetNodeIDDelta() Error;" & ex.Message, "WGRWebApp", "Default.aspx.vb")
        End Try
        Return 0
    End Function


#End Region

#Region "GridView1_RowCreated"
    ''' <summary>
    ''' Runs for every row GridView1 creates. When rows are rebuilt from view state on a postback,
    ''' DataItem is Nothing and the sub exits, so labels are only set while data is being bound.
    ''' </summary>
    Protected Sub GridView1_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowCreated
        Dim Reading1Precision As Integer
        Dim Reading2Precision As Integer
        Dim Reading3Precision As Integer
        Dim Reading4Precision As Integer
        Dim Reading1Label As String
        Dim Reading2Label As String
        Dim Reading3Label As String
        Dim Reading4Label As String
        Dim Reading1Detail As String
        Dim Reading2Detail As String
        Dim Reading3Detail As String
        Dim Reading4Detail As String

        If e.Row.RowType = DataControlRowType.DataRow Then
            If e.Row.DataItem Is Nothing Then
                Exit Sub
            End If
            Dim myLabel As Label
            Dim NodeID As Integer = CType(DataBinder.Eval(e.Row.DataItem, "NodeID"), Integer)

            Dim sleepingState As Boolean = False
            ' -1 marks an empty BatteryStatus so that the low-battery branch ignores the row.
            Dim batteryStatus As Integer = -1

            If (DataBinder.Eval(e.Row.DataItem, "BatteryStatus").ToString <> "") Then
                batteryStatus = CType(DataBinder.Eval(e.Row.DataItem, "BatteryStatus"), Integer)
            End If

            'Calculating the Sample Rate
            Dim nodesampleRate As Integer = 0
            ' POT is derived from nodesampleRate after this call. A rate of 0 leaves POT at 0, and
            ' the row is never marked inactive.
            globalObject.GetNodeSampleRate(NodeID, nodesampleRate)
            'Adding the sample interval count to node sample rate
            POT = nodesampleRate * NodeSampleIntervalCount

            If (POT <> 0) Then
                Dim myTime As DateTime = Now()
                ' Example: POT 240 at 10:00:00 gives a cutoff of 09:56:00, so a timestamp of
                ' 09:55:30 marks the node as sleeping.
                myTime = Now.AddSeconds(-POT)
                Dim gatewayDate As DateTime

                If (DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString() <> "") Then
                    ' With an empty TimeStamp, gatewayDate stays Date.MinValue, which is before
                    ' any cutoff. The row still shows No Data, because that branch is tested
                    ' first.
                    gatewayDate = CType(DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString(), Date)
                End If

                'Dates can be compared directly and should work
                If (gatewayDate <= myTime) Then
                    sleepingState = True
                End If
            End If

            ' The verify setting comes from the node's third channel (NodeID + 2), whose config
            ' detail must contain "EnableVerify=True".
            EnableVerify = IsVerifyEnabled(NodeID + 2)

            'Used for identifying nodes that has been disabled due to dual channel duplicate data issue.
            Dim Reading1Status As String = "OK"
            Dim Reading2Status As String = "OK"
            Dim Reading3Status As String = "OK"

            ' The order of branches sets the priority: no data, inactive, verify, lower limit,
            ' upper limit, low battery. Only the first match applies. The verify and control-limit
            ' branches change only Reading3Status, which goes with Reading5, the column those
            ' checks use.
            If (DataBinder.Eval(e.Row.DataItem, "TimeStamp").ToString() = "") Then
                e.Row.BackColor = Color.LightGray
                Reading1Status = "No Data"
                Reading2Status = "No Data"
                Reading3Status = "No Data"
            ElseIf (sleepingState = True) Then
                e.Row.BackColor = Color.LightBlue
                Reading1Status = "Inactive"
                Reading2Status = "Inactive"
                Reading3Status = "Inactive"
            ElseIf (EnableVerify = True And IsDuplicate(CType(DataBinder.Eval(e.Row.DataItem, "NodeID"), Integer))) Then
                'Yellow  Color.LightYellow 	#FFFFE0
                e.Row.BackColor = Color.LightYellow
                Reading3Status = "Verify"
            ElseIf (DataBinder.Eval(e.Row.DataItem, "Below_LCL5").ToString = "TRUE") Then
                'Lower Control Limit Color.PeachPuff 	#FFDAB9
                e.Row.BackColor = Color.PeachPuff
                Reading3Status = "Lower Ctl Limit"
            ElseIf (DataBinder.Eval(e.Row.DataItem, "Above_UCL5").ToString = "TRUE") Then
                'Upper Control Limit 	Color.PeachPuff 	#FFDAB9 
                e.Row.BackColor = Color.PeachPuff
                Reading3Status = "Upper Ctl Limit"
            ElseIf batteryStatus <> -1 And batteryStatus <= BatteryVoltageTripLimit Then
                Reading1Status = "Low Battery"
                Reading2Status = "Low Battery"
                Reading3Status = "Low Battery"
                e.Row.BackColor = Color.Yellow
            End If

            ' The label gets only the status text here. If Reading1 has a value, it is overwritten
            ' below with the number followed by the status.
            If Reading1Status = "Inactive" Then 'This value is got from the gateway using Currentstate attribute of the particular Node
                myLabel = DirectCast(e.Row.FindControl("lblReading1"), Label)
                If myLabel IsNot Nothing Then
                    myLabel.Text = Reading1Status
                End If
            End If

            If Reading2Status = "Inactive" Then  'This value is got from the gateway using Currentstate attribute of the particular Node
                myLabel = DirectCast(e.Row.FindControl("lblReading2"), Label)
                If myLabel IsNot Nothing Then
                    myLabel.Text = Reading2Status
                End If

            End If

            If Reading3Status = "Inactive" Then 'This value is got from the gateway using Currentstate attribute of the particular Node
                myLabel = DirectCast(e.Row.FindControl("lblReading3"), Label)
                If myLabel IsNot Nothing Then
                    myLabel.Text = Reading3Status
                End If

            End If


            ' With a DBNull Reading1 the sub ends, and labels keep whatever the inactive step
            ' above wrote.
            If DataBinder.Eval(e.Row.DataItem, "Reading1") Is System.DBNull.Value Then
                Exit Sub
            End If

            'Several of these check for particular sensors on particular nodes so they can
            '"default" to a different LastReadings field that's not currently used.  They're here
            'for future compatibility.
            '
            Reading1Precision = 0
            Reading2Precision = 0
            Reading3Precision = 0
            Reading4Precision = 0
            Reading1Label = ""
            Reading2Label = ""
            Reading3Label = ""
            Reading4Label = ""
            'look up and format each precision/units value
            Reading1Detail = GetNodeIDDelta(NodeID, Reading1Precision, Reading1Label)
            Reading2Detail = GetNodeIDDelta(NodeID + 1, Reading2Precision, Reading2Label)
            Reading3Detail = GetNodeIDDelta(NodeID + 2, Reading3Precision, Reading3Label)
            Reading4Detail = GetNodeIDDelta(NodeID + 3, Reading4Precision, Reading4Label)

            'Check whether status reading is on or off or active or inactive
            'passes sensor type from node detail to Respective code block
            If (Reading4Label = "BINARY-T/F") Then
                ' For every binary type, a Reading4 above 0 selects the first word. For BINARY-C/O
                ' the words are reversed, so 1 shows CLOSE and 0 shows OPEN.
                myLabel = DirectCast(e.Row.FindControl("lblDoorSwitch"), Label)
                If myLabel IsNot Nothing Then
                    If (DataBinder.Eval(e.Row.DataItem, "Reading4") > 0) Then
                        myLabel.Text = "TRUE"
                    Else
                        myLabel.Text = "FALSE"
                    End If
                End If
            ElseIf (Reading4Label = "BINARY-O/O") Then
                myLabel = DirectCast(e.Row.FindControl("lblDoorSwitch"), Label)
                If myLabel IsNot Nothing Then
                    If (DataBinder.Eval(e.Row.DataItem, "Reading4") > 0) Then
                        myLabel.Text = "ON"
                    Else
                        myLabel.Text = "OFF"
                    End If
                End If
            ElseIf (Reading4Label = "BINARY-A/I") Then
                myLabel = DirectCast(e.Row.FindControl("lblDoorSwitch"), Label)
                If myLabel IsNot Nothing Then
                    If (DataBinder.Eval(e.Row.DataItem, "Reading4") > 0) Then
                        myLabel.Text = "ACTIVE"
                    Else
                        myLabel.Text = "INACTIVE"
                    End If
                End If
            ElseIf (Reading4Label = "BINARY-O/C") Then
                myLabel = DirectCast(e.Row.FindControl("lblDoorSwitch"), Label)
                If myLabel IsNot Nothing Then
                    If (DataBinder.Eval(e.Row.DataItem, "Reading4") > 0) Then
                        myLabel.Text = "OPEN"
                    Else
                        myLabel.Text = "CLOSE"
                    End If
                End If
            ElseIf (Reading4Label = "BINARY-C/O") Then
                myLabel = DirectCast(e.Row.FindControl("lblDoorSwitch"), Label)
                If myLabel IsNot Nothing Then
                    If (DataBinder.Eval(e.Row.DataItem, "Reading4") > 0) Then
                        myLabel.Text = "CLOSE"
                    Else
                        myLabel.Text = "OPEN"
                    End If
                End If
            End If


            'convert readingx as to precision
            If Reading1Precision <> -1 Then
                ' A precision of -1 leaves the label as it was, with no number written.
                myLabel = DirectCast(e.Row.FindControl("lblReading1"), Label)
                If myLabel IsNot Nothing Then
                    ' Example: Reading1 23.456 with precision 1 and status OK shows "23.5    -OK",
                    ' because FormatNumber rounds to the given number of digits.
                    myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading1"), Reading1Precision) & "    -" & Reading1Status
                End If
            End If
            If Reading2Precision <> -1 Then
                myLabel = DirectCast(e.Row.FindControl("lblReading2"), Label)
                If myLabel IsNot Nothing Then
                    myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading2"), Reading2Precision) & "    -" & Reading2Status
                End If
            End If
            If Reading3Precision <> -1 Then
                myLabel = DirectCast(e.Row.FindControl("lblReading3"), Label)
                If myLabel IsNot Nothing Then
                    ' The third label shows the Reading5 column, the same column used by the
                    ' duplicate tally and the Below_LCL5/Above_UCL5 checks.
                    myLabel.Text = FormatNumber(DataBinder.Eval(e.Row.DataItem, "Reading5"), Reading3Precision) & "    -" & Reading3Status
                End If
            End If
        End If
    End Sub

#End Region

#Region "GetNodeIDDelta()"

    ''' <summary>
    ''' Uses the first NodeList entry with this ID. It writes Precision and NodeDetail through ByRef
    ''' and returns MaxValue minus MinValue. With no match, or with NodeList Nothing, the ByRef
    ''' arguments are left unchanged and the result is 0.
    ''' </summary>
    Private Function GetNodeIDDelta(ByVal NodeID As Integer, ByRef Precision As Integer, ByRef NodeDetail As String) As Integer
        Dim i As Integer

        Try
            i = 0
            For i = 0 To (NodeList.Length - 1)
                If NodeID = NodeList(i).NodeID Then
                    Precision = NodeList(i).Precision
                    NodeDetail = NodeList(i).NodeDetail
                    Return NodeList(i).MaxValue - NodeList(i).MinValue
                End If
            Next
        Catch ex As Exception
            globalObject.Log("GetNodeIDDelta() Error;" & ex.Message, "WGRWebApp", "Default.aspx.vb")
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Resets CurrentNodeInfo and then copies the fields of matching entries into it. The loop does
    ''' not stop at a match, so the last matching entry wins. The return value is always 0; the
    ''' result is in the field.
    ''' </summary>
    Private Function GetCurrentNodeInfo(ByVal NodeID As Integer) As Integer
        Dim i As Integer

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

            i = 0
            For i = 0 To (NodeList.Length - 1)
                If NodeID = NodeList(i).NodeID Then
                    CurrentNodeInfo.Precision = NodeList(i).Precision
                    CurrentNodeInfo.NodeDetail = NodeList(i).NodeDetail
                    CurrentNodeInfo.MaxValue = NodeList(i).MaxValue
                    CurrentNodeInfo.MinValue = NodeList(i).MinValue
                    CurrentNodeInfo.LCL = NodeList(i).LCL
                    CurrentNodeInfo.UCL = NodeList(i).UCL
                    CurrentNodeInfo.NodeDetail = NodeList(i).NodeDetail
                    CurrentNodeInfo.NodeConfigDetail = NodeList(i).NodeConfigDetail
                    CurrentNodeInfo.Units = NodeList(i).Units
                    CurrentNodeInfo.NodeID = NodeID
                End If
            Next
        Catch ex As Exception
            globalObject.Log("GetNodeIDDelta() Error;" & ex.Message, "WGRWebApp", "Default.aspx.vb")
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' True when any entry with this ID has config detail containing "EnableVerify=True". And does
    ''' not short-circuit, so a Nothing NodeConfigDetail makes Contains throw, which is caught and
    ''' gives False.
    ''' </summary>
    Private Function IsVerifyEnabled(ByVal NodeID As Integer) As Boolean
        Dim i As Integer

        Try

            i = 0
            For i = 0 To (NodeList.Length - 1)
                If NodeID = NodeList(i).NodeID Then
                    If NodeList(i).NodeConfigDetail <> "" And NodeList(i).NodeConfigDetail.Contains("EnableVerify=True") Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
            globalObject.Log("IsVerifyEnabled() Error;" & ex.Message, "WGRWebApp", "Default.aspx.vb")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when NodeID is in ServerNodeDetails with the value 1, meaning exactly one
    ''' distinct nonzero Reading5 in the last two days. An absent node, a value of 2, or an empty
    ''' dictionary gives False. The decision is made on the first pass; the loop count only limits
    ''' repetition.
    ''' </summary>
    Private Function IsDuplicate(ByVal NodeID As Integer) As Boolean

        Dim i As Integer
        i = 0
        For i = 0 To (ServerNodeDetails.Count - 1)
            If ServerNodeDetails.ContainsKey(NodeID) Then
                If ServerNodeDetails(NodeID) < 2 Then
                    Return True
                End If
            Else
                Return False
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds one UNION ALL query with a grouped subquery per node ID and tallies the rows per
    ''' node: the first row for a node stores 1 and any later row stores 2. Example: node IDs 10 and
    ''' 14, where node 10 has Reading5 values 4.2 and 4.5 and node 14 has only 4.2, yield 10→2 and
    ''' 14→1. A node with no rows stays absent. The function never assigns a result, so it returns
    ''' False.
    ''' </summary>
    Private Function GetDuplicateData() As Boolean
        ' Two-day window ending at the current time, bound through @FromDate and @ToDate.
        Dim FromDate As Date = Now.AddDays(-2)
        Dim ToDate As Date = Now
        Dim currentNode As CGlobal.NodeInfo
        Dim sqlCmd As SqlCommand
        Dim connection As SqlConnection
        Dim connStr As String
        Dim i As Integer
        Dim j As Integer
        Dim nodeIdDupData As System.Collections.Generic.List(Of Integer)
        Dim sqlBuilder As StringBuilder
        Dim sqlDataReader As SqlDataReader

        Try

            nodeIdDupData = globalObject.GetNodeIDListFromDB

            connStr = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString

            sqlBuilder = New StringBuilder


            i = 0



            connection = New SqlConnection(connStr)

            For i = 0 To nodeIdDupData.Count - 1
                ' TOP(2) is enough, because the tally only needs to tell one distinct value from
                ' more than one. Readings of '0.0' are excluded, so a node reporting only zeros is
                ' absent from the result.
                sqlBuilder.Append("select distinct TOP(2) count(*) datacount , nodeid, Reading5 " & _
                                                " from dbo.WTRReadings where  timestamp between @FromDate and @ToDate and nodeID=@NodeID" & i & " and Reading5<>'0.0' group by Nodeid,Reading5 ")

                ' UNION ALL goes between subqueries and not after the last one. Parameter names
                ' @NodeID0, @NodeID1 and so on follow the same index i used below.
                If i < nodeIdDupData.Count - 1 Then
                    sqlBuilder.Append(" union all ")
                End If
            Next

            connection.Open()

            sqlCmd = New SqlCommand(sqlBuilder.ToString(), connection)
            sqlCmd.Parameters.AddWithValue("@FromDate", FromDate)
            sqlCmd.Parameters.AddWithValue("@ToDate", ToDate)
            For i = 0 To nodeIdDupData.Count - 1
                sqlCmd.Parameters.AddWithValue("@NodeID" & i, nodeIdDupData(i))
            Next

            sqlDataReader = sqlCmd.ExecuteReader()

            j = 0


            While sqlDataReader.Read()
                ' Column 1 of each row is nodeid, used as the dictionary key.
                If ServerNodeDetails.ContainsKey(sqlDataReader(1)) Then
                    ServerNodeDetails(sqlDataReader(1)) = 2
                Else
                    ServerNodeDetails.Add(sqlDataReader(1), 1)
                End If
            End While
            connection.Close()

        Catch ex As Exception
            ' The connection is Nothing if the failure happened before it was created.
            If connection IsNot Nothing Then connection.Close()
            globalObject.Log("GetDuplicateData() Error;" & ex.Message, "WGRWebApp", "Default.aspx.vb")
        End Try
    End Function
#End Region

    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        globalObject.Log("Enter Page_LoadComplete()", "WGRWebApp", "Default.aspx.vb")

    End Sub


    ''' <summary>
    ''' Rebinding with paging off fires RowCreated for every row with its data item, so the export
    ''' carries the same status text as the page. Response.End ends the request by raising
    ''' ThreadAbortException, and the empty Catch keeps that from being logged as an error.
    ''' </summary>
    Protected Sub Export_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Export_Button.Click
        globalObject.Log("Enter Export_Button_Click()", "WGRWebApp", ModuleName)
        Try

            GridView1.AllowPaging = False
            GridView1.DataBind()
            Response.Clear()
            Response.AddHeader("content-disposition", "attachment;filename=FileName.xls")
            Response.Charset = ""
            Response.ContentType = "application/vnd.xls"
            Dim stringWrite As New System.IO.StringWriter()
            Dim htmlWrite As New HtmlTextWriter(stringWrite)
            GridView1.RenderControl(htmlWrite)
            Response.Write(stringWrite.ToString())
            Response.End()

            globalObject.Log("exit Export_Button_Click()", "WGRWebApp", ModuleName)
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
            globalObject.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            globalObject.Log(ex.Message, "WGRWebApp", ModuleName)
        End Try
        globalObject.Log("Exit Export_Button_Click()", "WGRWebApp", ModuleName)

    End Sub
#Region "Functions/Subs"

    ''' <summary>
    ''' The empty override stops ASP.NET from throwing when RenderControl renders GridView1 outside
    ''' the page's form during the export.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As System.Web.UI.Control)

    End Sub
#End Region

    Public Structure NodeDetails
        Public NodeID As Integer
        Public DataCount As Integer
        Public Reading As Decimal
    End Structure
End Class

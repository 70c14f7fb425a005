''' <summary>
''' Checks the freezer alarm reset page against three nodes whose three trip flags all start at 1:
''' nodes 100 and 110 with device detail WFM, and node 120 with WSTM. Flags joins a node's LCL, UCL
''' and BATT flags with SQLite's || operator into a string such as '001', so one assertion covers
''' all three flags. Reset All is expected to clear only the two limit flags of the WFM nodes. The
''' row button is expected to clear every flag of its own node and leave the other nodes untouched.
''' </summary>
<Collection("site")>
Public Class AlarmResetTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
        ' Each entry is NodeID and device detail. Node 120 is the one that is not WFM and must
        ' stay untouched.
        For Each node As Object() In {New Object() {100, "WFM"}, New Object() {110, "WFM"}, New Object() {120, "WSTM"}}
            Site.Insert("NodeSettings", "NodeID", node(0), "Description", "Node " & node(0), "DeviceDetail", node(1),
                        "LCL_Tripped", 1, "UCL_Tripped", 1, "BATT_Tripped", 1)
        Next
    End Sub

    Private Shared Function Flags(ByVal nodeID As Integer) As String
        Return CStr(Site.Sql("SELECT LCL_Tripped || UCL_Tripped || BATT_Tripped FROM NodeSettings WHERE NodeID=@p0", nodeID))
    End Function

    <Fact>
    Public Sub ResetAllClearsTheLimitAlarmsOfEveryFreezer()
        Page.Open("AlarmReset_Freezer.aspx")
        ' The WSTM node is not listed on the freezer page at all.
        Assert.Null(Page.Row(120))
        Page.Post("Button1", "Reset All Alarms")
        Assert.Equal("001", Flags(100))
        Assert.Equal("001", Flags(110))
        Assert.Equal("111", Flags(120))
        ' After Reset All the grid shows the limit flags as False and the battery flag still True.
        Assert.Contains("<td>100</td><td>Node 100</td><td>False</td><td>False</td><td>True</td>", Page.Row(100))
    End Sub

    <Fact>
    Public Sub RowButtonClearsEveryAlarmOfThatNodeOnly()
        Page.Open("AlarmReset_Freezer.aspx")
        ' Reset$1 is the grid's second row, node 110, because node 120 is not listed and the rows
        ' come in NodeID order.
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1", "__EVENTARGUMENT", "Reset$1")
        Assert.Equal("111", Flags(100))
        Assert.Equal("000", Flags(110))
        Assert.Contains("<td>110</td><td>Node 110</td><td>False</td><td>False</td><td>False</td>", Page.Row(110))
    End Sub
End Class

''' <summary>
''' Checks the three readings pages, Default_Freezer, Default_ST and Default_UPS, each in its own
''' class that clears the database and seeds rows before opening the page. Site.Unit gives a unit
''' four NodeSettings channels and one WTRLastReadings row, and the UPS class adds batteries through
''' its Battery helper. Assertions find a row by its NodeID cell and match cell text, which is the
''' formatted reading, four spaces and a status, along with the row's background colour and the
''' colour of the Alarm Status button. Export to Excel is expected to answer with an .xls attachment
''' that holds every row, not just the current page.
''' </summary>
<Collection("site")>
Public Class FreezerTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
    End Sub

    <Fact>
    Public Sub GridShowsEachUnitWithItsReadingsAndDoorSwitch()
        ' Channels 100 to 103 get precision 1 to 4, and one last-readings row stamped 10 seconds
        ' ago.
        Site.Unit("WFM", 100, Site.Now(10))
        Page.Open("Default_Freezer.aspx")
        Dim row As String = Page.Row(100)
        Assert.Contains("Unit 100", row)
        ' Reading1 12.345 at precision 1 shows 12.3, Reading2 at precision 2 shows 1.25, and
        ' Reading5 -20.5 shows -20.500. Reading4 of 1 on the BINARY-O/C channel shows OPEN.
        Assert.Contains(">12.3    -OK<", row)
        Assert.Contains(">1.25    -OK<", row)
        Assert.Contains(">-20.500    -OK<", row)
        Assert.Contains(">OPEN<", row)
        Assert.DoesNotContain("background-color", row)
        ' A healthy row has no colour of its own. Lime appears elsewhere on the page, and the
        ' alarm test below shows the Alarm Status button taking a background colour.
        Assert.Contains("background-color:Lime", Page.Html)
    End Sub

    <Fact>
    Public Sub RowStatusIsTheFirstRuleThatHolds()
        ' Each unit meets one more rule than the one before it. 100 has no timestamp. 110 was last
        ' seen 600 seconds ago against a 60-second sample rate. 120 has both limit flags, and
        ' Lower wins. 130 has the upper flag plus a flat battery, and the limit wins. 140 has only
        ' the flat battery.
        Site.Unit("WFM", 100, Nothing)
        Site.Unit("WFM", 110, Site.Now(600))
        Site.Unit("WFM", 120, Site.Now(10), "Below_LCL5", "TRUE", "Above_UCL5", "TRUE")
        Site.Unit("WFM", 130, Site.Now(10), "Above_UCL5", "TRUE", "BatteryStatus", 0)
        Site.Unit("WFM", 140, Site.Now(10), "BatteryStatus", 0)
        Page.Open("Default_Freezer.aspx")
        ' The pattern accepts both spellings of the grey colour name.
        Assert.Matches("(?s)background-color:LightGr[ae]y.*No Data", Page.Row(100))
        Assert.Matches("(?s)background-color:LightBlue.*12.3    -Inactive", Page.Row(110))
        Assert.Matches("(?s)background-color:PeachPuff.*-20.500    -Lower Ctl Limit", Page.Row(120))
        Assert.Matches("(?s)background-color:PeachPuff.*-20.500    -Upper Ctl Limit", Page.Row(130))
        Assert.Matches("(?s)background-color:Yellow.*12.3    -Low Battery", Page.Row(140))
    End Sub

    <Fact>
    Public Sub RepeatedTemperatureIsVerifiedWhereTheChannelAsksForIt()
        Site.Unit("WFM", 100, Site.Now(10))
        Site.Unit("WFM", 110, Site.Now(10))
        ' NodeIDs 102 and 112 are the Reading5 channels of units 100 and 110, as the -20.500 cell
        ' shows. Node 100 gets three equal readings within the hour and node 110 two different
        ' ones, and only node 100 is expected to show Verify.
        Site.Sql("UPDATE NodeSettings SET NodeConfigDetail='EnableVerify=True' WHERE NodeID IN (102, 112)")
        For Each reading As Double In {21.5, 21.5, 21.5}
            Site.Insert("WTRReadings", "NodeID", 100, "TimeStamp", Site.Now(3600), "Reading5", reading)
        Next
        For Each reading As Double In {21.5, 22.5}
            Site.Insert("WTRReadings", "NodeID", 110, "TimeStamp", Site.Now(3600), "Reading5", reading)
        Next
        Page.Open("Default_Freezer.aspx")
        Assert.Matches("(?s)background-color:LightYellow.*-20.500    -Verify", Page.Row(100))
        Assert.DoesNotContain("background-color", Page.Row(110))
        ' The export has to work out the same Verify status as the page.
        Page.Post("Export_Button", "Export to Excel")
        Assert.Matches("(?s)background-color:LightYellow.*-20.500    -Verify", Page.Row(100))
    End Sub

    <Fact>
    Public Sub AlarmStatusIsRedForAnExcursionOrAnOpenDoorAlarm()
        Site.Unit("WFM", 100, Site.Now(10))
        ' Three separate causes each turn the Alarm Status button red: an excursion row, a UCL
        ' flag on the fourth reading, and, going by the test name, the door switch of unit 90 once
        ' channel 93 is set to BINARY-C/O while its reading stays 1.
        Site.Insert("WTRExcursionDetect", "NodeID", 100, "Excursion", "TRUE")
        Page.Open("Default_Freezer.aspx")
        Assert.Contains("value=""Alarm Status"" id=""ctl00_ContentPlaceHolder1_Button1"" style=""background-color:Red;""", Page.Html)

        Site.Sql("UPDATE WTRExcursionDetect SET Excursion='FALSE'")
        Site.Sql("UPDATE WTRLastReadings SET Above_UCL4='TRUE'")
        Page.Open("Default_Freezer.aspx")
        Assert.Contains("style=""background-color:Red;""", Page.Html)

        Site.Sql("UPDATE WTRLastReadings SET Above_UCL4='FALSE'")
        Site.Unit("WFM", 90, Site.Now(10))
        Site.Sql("UPDATE NodeSettings SET NodeDetail='BINARY-C/O' WHERE NodeID=93")
        Page.Open("Default_Freezer.aspx")
        Assert.Contains("style=""background-color:Red;""", Page.Html)
    End Sub

    <Fact>
    Public Sub ExportSendsEveryRowAsAnExcelFile()
        ' Twelve units, 100 to 210. The page shows ten rows, so 200 is missing, while the export
        ' holds both 100 and 210.
        For nodeID As Integer = 100 To 210 Step 10
            Site.Unit("WFM", nodeID, Site.Now(10))
        Next
        Page.Open("Default_Freezer.aspx")
        Assert.Null(Page.Row(200))
        Page.Post("Export_Button", "Export to Excel")
        Assert.Equal("FileName.xls", Page.Response.Content.Headers.ContentDisposition.FileName)
        Assert.StartsWith("<div>", Page.Html)
        Assert.NotNull(Page.Row(100))
        Assert.NotNull(Page.Row(210))
    End Sub
End Class

<Collection("site")>
Public Class SteamTrapTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
    End Sub

    <Fact>
    Public Sub GridShowsChannelsThreeToFiveAndTheAlarmStatus()
        Site.Unit("WSTM", 100, Site.Now(10))
        ' A WFM unit is not listed on the steam trap page.
        Site.Unit("WFM", 110, Site.Now(10))
        Page.Open("Default_ST.aspx")
        Assert.Null(Page.Row(110))
        Dim row As String = Page.Row(100)
        Assert.Contains(">30.5    -OK<", row)
        Assert.Contains(">1.00    -OK<", row)
        Assert.Contains(">-20.500    -OK<", row)
        ' Here the cells are Reading3, Reading4 and Reading5 at precisions 1, 2 and 3: 30.5, 1.00
        ' and -20.500.
        Assert.Contains("background-color:Lime", Page.Html)

        ' The only TRUE row belongs to the WFM unit 110, which is not on this page, yet the test
        ' still expects red.
        Site.Insert("WTR2ExcursionDetect", "NodeID", 110, "Excursion", "TRUE")
        Site.Insert("WTR2ExcursionDetect", "NodeID", 100, "Excursion", "FALSE")
        Page.Open("Default_ST.aspx")
        Assert.Contains("background-color:Red", Page.Html)
    End Sub

    <Fact>
    Public Sub EachChannelShowsItsOwnLimitUnlessTheUnitIsDown()
        ' Unit 100 has one flag on each of its three channels, and each cell shows its own. 110
        ' has no timestamp, so every cell says No Data despite its flag. For 120, Low Battery
        ' beats its lower limit flag.
        Site.Unit("WSTM", 100, Site.Now(10), "Below_LCL3", "TRUE", "Above_UCL4", "TRUE", "Below_LCL5", "TRUE")
        Site.Unit("WSTM", 110, Nothing, "Above_UCL4", "TRUE")
        Site.Unit("WSTM", 120, Site.Now(10), "BatteryStatus", 0, "Below_LCL4", "TRUE")
        ' Precision -1 (Auto) on node 101 shows the reading 1 as 1.0 instead of 1.00.
        Site.Sql("UPDATE NodeSettings SET Precision=-1 WHERE NodeID=101")
        Page.Open("Default_ST.aspx")
        Assert.Matches("(?s)PeachPuff.*>30.5    -Lower Ctl Limit<.*>1.0    -Upper Ctl Limit<.*>-20.500    -Lower Ctl Limit<", Page.Row(100))
        Assert.Matches("(?s)LightGr[ae]y.*>30.5    -No Data<.*>1.00    -No Data<.*>-20.500    -No Data<", Page.Row(110))
        Assert.Matches("(?s)Yellow.*>30.5    -Low Battery<.*>1.00    -Low Battery<", Page.Row(120))
    End Sub

    <Fact>
    Public Sub ReadingsOutsideTheSensorRangeAreErrors()
        ' -250 is expected below the sensor range and 1400 above it, while 1371.444 still counts
        ' as inside it.
        Site.Unit("WSTM", 100, Site.Now(10), "Reading3", -250)
        Site.Unit("WSTM", 110, Site.Now(10), "Reading4", 1400)
        Site.Unit("WSTM", 120, Site.Now(10), "Reading3", 1371.444)
        Page.Open("Default_ST.aspx")
        Assert.Matches("(?s)>ERROR-Below Min<.*>1.00    -OK<.*>ERROR<", Page.Row(100))
        Assert.Matches("(?s)>30.5    -OK<.*>ERROR-Above Max<.*>ERROR<", Page.Row(110))
        Assert.DoesNotContain("ERROR", Page.Row(120))
    End Sub

    <Fact>
    Public Sub ExportSendsTheGridAsAnExcelFile()
        Site.Unit("WSTM", 100, Site.Now(10))
        Site.Unit("WSTM", 110, Site.Now(10))
        ' Only one reading is inserted for unit 110, yet the export is expected to mark it Verify.
        Site.Sql("UPDATE NodeSettings SET NodeConfigDetail='EnableVerify=True' WHERE NodeID=112")
        Site.Insert("WTRReadings", "NodeID", 110, "TimeStamp", Site.Now(3600), "Reading5", 21.5)
        Page.Open("Default_ST.aspx")
        Page.Post("Export_Button", "Export to Excel")
        Assert.Equal("FileName.xls", Page.Response.Content.Headers.ContentDisposition.FileName)
        Assert.Contains(">30.5    -OK<", Page.Row(100))
        Assert.Contains(">30.5    -Verify<", Page.Row(110))
    End Sub
End Class

<Collection("site")>
Public Class UpsTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
    End Sub

    ''' <summary>
    ''' Every battery shares one set of readings, and units defaults to mV. Reading1 of 2.2 shows as
    ''' 2.
    ''' </summary>
    Private Shared Sub Battery(ByVal nodeID As Integer, ByVal description As String, Optional ByVal units As String = "mV")
        Site.Insert("NodeSettings", "NodeID", nodeID, "Description", description, "DeviceType", "UPS", "Units", units)
        Site.Insert("WTRUPSLastReadings", "NodeID", nodeID, "Description", description, "TimeStamp", Site.Now(10),
                    "Reading1", 2.2, "Reading2", 25, "Reading3", 4, "Below_LCL1", "FALSE", "Above_UCL1", "FALSE")
    End Sub

    Private Function NodeIDs() As String
        ' Lists the first-cell NodeIDs of the grid rows in page order.
        Return String.Join(",", Text.RegularExpressions.Regex.Matches(Page.Html, "<tr[^>]*>\s*<td>(\d+)</td>").Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub FilterShowsTheChosenBatteries()
        Battery(301, "UPS1_Bank1_1")
        Battery(302, "UPS1_Bank1_2")
        Battery(303, "UPS1_Bank2_1")
        Battery(304, "UPS2_Bank1_1")
        Page.Open("Default_UPS.aspx")
        Assert.Equal("301,302,303,304", NodeIDs())
        Assert.Contains(">2    -OK<", Page.Row(301))

        ' The descriptions split into UPS, bank and battery number: UPS1, Bank1, 2 picks only
        ' UPS1_Bank1_2, which is node 302.
        Page.Post("UPS_DropDownList", "UPS1", "Bank_DropDownList", "Bank1", "Battery_ListBox", "2", "Filter_Button", "Filter")
        Assert.Equal("302", NodeIDs())
        ' Bank ALL with no battery posted keeps every UPS1 battery.
        Page.Post("UPS_DropDownList", "UPS1", "Bank_DropDownList", "ALL", "Filter_Button", "Filter")
        Assert.Equal("301,302,303", NodeIDs())
    End Sub

    <Fact>
    Public Sub SortingByAColumnTogglesTheDirectionAndPagingKeepsTheOrder()
        For nodeID As Integer = 301 To 311
            ' The two-digit suffix makes text order match number order. The first Sort click gives
            ' descending order, 311 down to 302 on page 1. The second gives ascending, 301 to 310,
            ' and page 2 then holds 311, so paging keeps the order.
            Battery(nodeID, "UPS1_Bank1_" & (nodeID - 300).ToString("00"))
        Next
        Page.Open("Default_UPS.aspx")
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1", "__EVENTARGUMENT", "Sort$Description")
        Assert.Equal(String.Join(",", Enumerable.Range(302, 10).Reverse()), NodeIDs())
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1", "__EVENTARGUMENT", "Sort$Description")
        Assert.Equal(String.Join(",", Enumerable.Range(301, 10)), NodeIDs())
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1", "__EVENTARGUMENT", "Page$2")
        Assert.Equal("311", NodeIDs())
    End Sub

    <Fact>
    Public Sub NextPageShowsTheRowsAfterTheFirstTen()
        For nodeID As Integer = 301 To 311
            Battery(nodeID, "UPS1_Bank1_" & (nodeID - 300))
        Next
        Page.Open("Default_UPS.aspx")
        Assert.Equal(10, NodeIDs().Split(","c).Length)
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1", "__EVENTARGUMENT", "Page$2")
        Assert.Single(NodeIDs().Split(","c))
    End Sub

    <Fact>
    Public Sub AlarmStatusIsRedOnlyForAnExcursionOfAVoltageNode()
        Battery(301, "UPS1_Bank1_1")
        ' Node 302 has units C, so its excursion alone leaves the button Lime. Only an excursion
        ' on the mV node 301 turns it red.
        Battery(302, "UPS1_Bank1_2", "C")
        Site.Insert("WTRUPSExcursionDetect", "NodeID", 302, "Excursion", "TRUE")
        Page.Open("Default_UPS.aspx")
        Assert.Contains("background-color:Lime", Page.Html)
        Site.Insert("WTRUPSExcursionDetect", "NodeID", 301, "Excursion", "TRUE")
        Page.Open("Default_UPS.aspx")
        Assert.Contains("background-color:Red", Page.Html)
    End Sub

    <Fact>
    Public Sub BatteryFilterWithNothingSelectedIsLogged()
        Battery(301, "UPS1_Bank1_1")
        Page.Open("Default_UPS.aspx")
        ' The log is measured before the post so that only text written by this post is checked.
        ' Filtering with no battery selected must log an entry naming the page's code file and
        ' still answer 200.
        Dim before As Integer = Site.ReadLog("WGRWebApp").Length
        Page.Post("UPS_DropDownList", "UPS1", "Bank_DropDownList", "Bank1", "Filter_Button", "Filter")
        Assert.Equal(Net.HttpStatusCode.OK, Page.Response.StatusCode)
        Assert.Contains("Default_UPS.aspx.vb", Site.ReadLog("WGRWebApp").Substring(before))
    End Sub

    <Fact>
    Public Sub ExportSendsEveryRow()
        For nodeID As Integer = 301 To 311
            Battery(nodeID, "UPS1_Bank1_" & (nodeID - 300))
        Next
        Page.Open("Default_UPS.aspx")
        Page.Post("Export_Button", "Export to Excel")
        Assert.Equal("FileName.xls", Page.Response.Content.Headers.ContentDisposition.FileName)
        ' The text is cut at the first table end so that only the grid's rows are counted. All 11
        ' are there.
        Page.Html = Page.Html.Substring(0, Page.Html.IndexOf("</table>"))
        Assert.Equal(11, NodeIDs().Split(","c).Length)
    End Sub
End Class

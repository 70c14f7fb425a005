<Collection("site")>
Public Class FreezerTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
    End Sub

    ''' <summary>
    ''' A freezer unit is four channels: NodeID to NodeID+3, the fourth the door switch.
    ''' </summary>
    Private Shared Sub Unit(ByVal nodeID As Integer, ByVal timeStamp As String, ByVal ParamArray columns As Object())
        For channel As Integer = 0 To 3
            Site.Insert("NodeSettings", "NodeID", nodeID + channel, "DeviceDetail", "WFM", "SampleRateSec", 60, "Precision", channel + 1,
                        "NodeDetail", If(channel = 3, "BINARY-O/C", ""))
        Next
        Dim row As New List(Of Object) From {"NodeID", nodeID, "Description", "Freezer " & nodeID, "TimeStamp", timeStamp,
            "Reading1", 12.345, "Reading2", 1.25, "Reading4", 1, "Reading5", -20.5, "BatteryStatus", 50}
        For Each flag As String In {"Above_UCL4", "Above_UCL5", "Below_LCL5"}
            If Not columns.Contains(flag) Then row.AddRange({flag, "FALSE"})
        Next
        row.AddRange(columns)
        Site.Insert("WTRLastReadings", row.ToArray())
    End Sub

    <Fact>
    Public Sub GridShowsEachUnitWithItsReadingsAndDoorSwitch()
        Unit(100, Site.Now(10))
        Page.Open("Default_Freezer.aspx")
        Dim row As String = Page.Row(100)
        Assert.Contains("Freezer 100", row)
        Assert.Contains(">12.3    -OK<", row)
        Assert.Contains(">1.25    -OK<", row)
        Assert.Contains(">-20.500    -OK<", row)
        Assert.Contains(">OPEN<", row)
        Assert.DoesNotContain("background-color", row)
        Assert.Contains("background-color:Lime", Page.Html)
    End Sub

    <Fact>
    Public Sub RowStatusIsTheFirstRuleThatHolds()
        Unit(100, Nothing)
        Unit(110, Site.Now(600))
        Unit(120, Site.Now(10), "Below_LCL5", "TRUE", "Above_UCL5", "TRUE")
        Unit(130, Site.Now(10), "Above_UCL5", "TRUE", "BatteryStatus", 0)
        Unit(140, Site.Now(10), "BatteryStatus", 0)
        Page.Open("Default_Freezer.aspx")
        Assert.Matches("(?s)background-color:LightGr[ae]y.*No Data", Page.Row(100))
        Assert.Matches("(?s)background-color:LightBlue.*12.3    -Inactive", Page.Row(110))
        Assert.Matches("(?s)background-color:PeachPuff.*-20.500    -Lower Ctl Limit", Page.Row(120))
        Assert.Matches("(?s)background-color:PeachPuff.*-20.500    -Upper Ctl Limit", Page.Row(130))
        Assert.Matches("(?s)background-color:Yellow.*12.3    -Low Battery", Page.Row(140))
    End Sub

    <Fact>
    Public Sub RepeatedTemperatureIsVerifiedWhereTheChannelAsksForIt()
        Unit(100, Site.Now(10))
        Unit(110, Site.Now(10))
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
    End Sub

    <Fact>
    Public Sub AlarmStatusIsRedForAnExcursionOrAnOpenDoorAlarm()
        Unit(100, Site.Now(10))
        Site.Insert("WTRExcursionDetect", "NodeID", 100, "Excursion", "TRUE")
        Page.Open("Default_Freezer.aspx")
        Assert.Contains("value=""Alarm Status"" id=""ctl00_ContentPlaceHolder1_Button1"" style=""background-color:Red;""", Page.Html)

        Site.Sql("UPDATE WTRExcursionDetect SET Excursion='FALSE'")
        Site.Sql("UPDATE WTRLastReadings SET Above_UCL4='TRUE'")
        Page.Open("Default_Freezer.aspx")
        Assert.Contains("style=""background-color:Red;""", Page.Html)
    End Sub

    <Fact>
    Public Sub ExportSendsEveryRowAsAnExcelFile()
        For nodeID As Integer = 100 To 210 Step 10
            Unit(nodeID, Site.Now(10))
        Next
        Page.Open("Default_Freezer.aspx")
        Assert.Null(Page.Row(200))
        Page.Post("Export_Button", "Export to Excel")
        Assert.Equal("FileName.xls", Page.Response.Content.Headers.ContentDisposition.FileName)
        Assert.NotNull(Page.Row(100))
        Assert.NotNull(Page.Row(210))
    End Sub
End Class

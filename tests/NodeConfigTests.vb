Imports System.IO

<Collection("site")>
Public Class NodeConfigTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
        ' Node 6 has Precision -1, which the grid shows as Auto.
        Site.Insert("NodeSettings", "NodeID", 5, "Description", "Five", "MinValue", -80, "MaxValue", 20, "Precision", 2)
        Site.Insert("NodeSettings", "NodeID", 6, "Description", "Six", "MinValue", 0, "MaxValue", 100, "Precision", -1)
    End Sub

    ''' <summary>
    ''' Admin is enough for this page, unlike Admin.aspx.
    ''' </summary>
    Private Sub SignIn()
        Page.SignIn("admin", "admin", "Nodeconfig.aspx")
    End Sub

    Private Shared Function Count(ByVal table As String) As Long
        Return CLng(Site.Sql("SELECT count(*) FROM " & table))
    End Function

    <Fact>
    Public Sub OnlyAdminAndMasterReachThePage()
        Page.Open("Nodeconfig.aspx")
        Assert.EndsWith("/login.aspx?ReturnUrl=%2fNodeconfig.aspx", Page.Response.RequestMessage.RequestUri.ToString())
        SignIn()
        Assert.EndsWith("/Nodeconfig.aspx", Page.Response.RequestMessage.RequestUri.ToString())
        Assert.Contains("NodeIDTextBox", Page.Html)
        ' A second Browser has its own cookie container, so master signs in separately from the
        ' admin session.
        Dim master As New Browser()
        master.SignIn("master", "master", "Nodeconfig.aspx")
        Assert.Contains("NodeIDTextBox", master.Html)
    End Sub

    <Fact>
    Public Sub GridShowsTheLimitsAndInlineEditIsSavedAndTraced()
        SignIn()
        Assert.Matches("(?s)>Five<.*>-80<.*>20<.*>2<", Page.Row(5))
        Assert.Contains(">Auto<", Page.Row(6))
        ' Edit$0 puts the first row, node 5, into edit mode. The next post comes from that row's
        ' first control with the edited description and MinValue, and the test expects it to save
        ' them.
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1", "__EVENTARGUMENT", "Edit$0")
        Page.Post("__EVENTTARGET", "ctl00$ContentPlaceHolder1$GridView1$ctl02$ctl00", "__EVENTARGUMENT", "",
                  "ctl00$ContentPlaceHolder1$GridView1$ctl02$ctl03", "Freezer five", "MinValue_TextBox", "-90")
        ' SQLite concatenates the REAL column as '-90.0', so this text does not match how the grid
        ' formats the value.
        Assert.Equal("Freezer five;-90.0", CStr(Site.Sql("SELECT Description || ';' || MinValue FROM NodeSettings WHERE NodeID=5")))
        Assert.Matches("(?s)>Freezer five<.*>-90<", Page.Row(5))
        Dim trace As String = Site.ReadLog("NodeConfig_Trace")
        ' The trace logs the row's fields joined by semicolons, once before the update and once
        ' after.
        Assert.Contains("NodeID value before update: Five;0;;-80;20;2", trace)
        Assert.Contains("NodeID value after update: Freezer five;0;;-90;20;2", trace)
    End Sub

    <Fact>
    Public Sub AddCreatesTheMissingNodesOnly()
        SignIn()
        ' Of "5,7,8", node 5 already exists and keeps its description. Nodes 7 and 8 are created
        ' with Precision -1, which shows as Auto.
        Page.Post("NodeIDTextBox", "5,7,8", "AddButton", "Add")
        Assert.Equal("Five", CStr(Site.Sql("SELECT Description FROM NodeSettings WHERE NodeID=5")))
        Assert.Equal(-1L, Site.Sql("SELECT Precision FROM NodeSettings WHERE NodeID=8"))
        Assert.Contains(">Auto<", Page.Row(7))
        Assert.Contains("New NodeID 8 added.", Site.ReadLog("NodeConfig_Trace"))
        ' An empty list adds nothing: the two seeded nodes plus 7 and 8 make 4.
        Page.Post("NodeIDTextBox", "", "AddButton", "Add")
        Assert.Equal(4L, Count("NodeSettings"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheNodesAndTheirReadings()
        ' Each table gets one row for node 5 and one for node 6.
        For Each table As String In {"Readings", "WTRReadings", "Nodestatus", "Diagnostic"}
            Site.Insert(table, "NodeID", 5)
            Site.Insert(table, "NodeID", 6)
        Next
        SignIn()
        ' "5,9" names node 9, which does not exist. The test expects this to be no error and only
        ' node 6's rows to remain.
        Page.Post("NodeIDTextBox", "5,9", "Delete_Button", "Delete")
        Assert.Equal(6L, Site.Sql("SELECT NodeID FROM NodeSettings"))
        For Each table As String In {"Readings", "WTRReadings", "Nodestatus", "Diagnostic"}
            Assert.Equal(6L, Site.Sql("SELECT group_concat(NodeID) FROM " & table))
        Next
        Assert.Null(Page.Row(5))
        Assert.Contains("NodeID 5 deleted.", Site.ReadLog("NodeConfig_Trace"))
    End Sub

    <Fact>
    Public Sub ExportSendsOneTabSeparatedLinePerNode()
        SignIn()
        Page.Post("FileExport_Button", "Export")
        Assert.Equal("Nodeconfiguration.xls", Page.Response.Content.Headers.ContentDisposition.FileName)
        Dim lines As String() = Page.Html.Split(vbCrLf, StringSplitOptions.RemoveEmptyEntries)
        ' One header line plus one line for each of the two nodes, with 20 tab-separated fields
        ' per node line.
        Assert.Equal(3, lines.Length)
        Assert.StartsWith("[NodeID]", lines(0))
        Assert.Equal(20, lines(1).Split(vbTab).Length)
        Assert.StartsWith("5" & vbTab & "Five" & vbTab & "0" & vbTab & vbTab & "-80" & vbTab & "20", lines(1))
    End Sub

    <Fact>
    Public Sub ImportUpdatesKnownNodesAndInsertsTheOthers()
        ' The data rows have 14, 17, 18 and 20 fields, so import has to accept short rows. Fields
        ' 9 to 11 are read as SMSAlarm, LCL_Tripped and UCL_Tripped, and an empty field 14, as in
        ' node 10's row, becomes Precision -1.
        Dim file As String = "header" & vbCrLf &
            String.Join(vbTab, "5", "Five new", "30", "C", "-70", "10", "-60", "0", "FALSE", "FALSE", "FALSE", "5", "D5", "1") & vbCrLf &
            String.Join(vbTab, "10", "Ten", "60", "C", "-80", "20", "-70", "0", "TRUE", "FALSE", "TRUE", "5", "D10", "", "T", "EnableVerify=True", "Freezer") & vbCrLf &
            String.Join(vbTab, "11", "Eleven", "60", "C", "-80", "20", "-70", "0", "FALSE", "FALSE", "FALSE", "5", "D11", "2", "T", "", "Freezer", "WFM") & vbCrLf &
            String.Join(vbTab, "12", "Twelve", "60", "mV", "0", "5", "1", "4", "FALSE", "FALSE", "FALSE", "5", "D12", "3", "V", "", "UPS", "WBM", "10.0.0.12", "0") & vbCrLf
        SignIn()
        Page.Upload("FileUpload1", file, "FileImport_Button", "Import")
        ' Node 5 exists, so its row is updated: field 3 becomes SampleRateSec 30, field 5 MinValue
        ' -70 and field 14 Precision 1.
        Assert.Equal("Five new;30;-70.0;1", CStr(Site.Sql("SELECT Description || ';' || SampleRateSec || ';' || MinValue || ';' || Precision FROM NodeSettings WHERE NodeID=5")))
        ' TRUE, FALSE, TRUE in node 10's row come back as 1, 0 and 1.
        Assert.Equal("Ten;-1;EnableVerify=True;Freezer;1;0;1", CStr(Site.Sql("SELECT Description || ';' || Precision || ';' || NodeConfigDetail || ';' || DeviceType || ';' || SMSAlarm || ';' || LCL_Tripped || ';' || UCL_Tripped FROM NodeSettings WHERE NodeID=10")))
        Assert.Equal("WFM", CStr(Site.Sql("SELECT DeviceDetail FROM NodeSettings WHERE NodeID=11")))
        Assert.Equal("WBM;10.0.0.12", CStr(Site.Sql("SELECT DeviceDetail || ';' || IPAddress FROM NodeSettings WHERE NodeID=12")))
        Assert.Contains(">Ten<", Page.Row(10))
        ' Import also writes a NodeIsDirty value into the registry file.
        Assert.Contains("name=""NodeIsDirty""", IO.File.ReadAllText(Path.Combine(Site.Root, "run", "registry", "LocalMachine", "software", "cypress", "values.xml")))
    End Sub

    <Fact>
    Public Sub ExportedFileImportsBackUnchanged()
        ' Every text column is filled so the round trip covers them all, including the last ones
        ' such as APMACAddress.
        Site.Sql("UPDATE NodeSettings SET NodeDetail='T', NodeConfigDetail='C', DeviceType='Freezer', DeviceDetail='WFM', IPAddress='10.0.0.5', APMACAddress='12345'")
        SignIn()
        Page.Post("FileExport_Button", "Export")
        Dim file As String = Page.Html
        ' With node 6 deleted, importing the same file has to update node 5 and insert node 6, so
        ' both paths get checked.
        Site.Sql("DELETE FROM NodeSettings WHERE NodeID=6")
        Page.Open("Nodeconfig.aspx")
        Page.Upload("FileUpload1", file, "FileImport_Button", "Import")
        For Each nodeID As Integer In {5, 6}
            ' Both the updated and the inserted node keep zero flags and APMACAddress.
            Assert.Equal("0;0;0;12345", CStr(Site.Sql("SELECT SMSAlarm || ';' || LCL_Tripped || ';' || UCL_Tripped || ';' || APMACAddress FROM NodeSettings WHERE NodeID=@p0", nodeID)))
        Next
    End Sub

    <Fact>
    Public Sub ImportWithoutAFileDoesNothing()
        SignIn()
        ' With no file posted, nothing changes and no error text is shown.
        Page.Post("FileImport_Button", "Import")
        Assert.Equal(2L, Count("NodeSettings"))
        Assert.Equal("", Page.TextOf("ErrorDisplay_Label"))
    End Sub
End Class

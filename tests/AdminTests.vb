Imports System.IO

''' <summary>
''' The "site" collection shares the one Site fixture, and with parallel runs turned off in Site.vb
''' these tests run one at a time against the same database and log folder.
''' </summary>
<Collection("site")>
Public Class AdminTests
    Private ReadOnly Page As New Browser()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the tables are emptied before every test, not
    ''' once for the class.
    ''' </summary>
    Public Sub New()
        Site.Clear()
    End Sub

    <Fact>
    Public Sub OnlyMasterReachesThePage()
        Page.Open("Admin.aspx")
        ' HttpClient follows the redirect, so the final request URI shows where an anonymous
        ' visitor ends up: the login page, with the page passed as ReturnUrl.
        Assert.EndsWith("/login.aspx?ReturnUrl=%2fAdmin.aspx", Page.Response.RequestMessage.RequestUri.ToString())
        Page.SignIn("admin", "wrong", "Admin.aspx")
        Assert.Equal("The user name or password is wrong.", Page.TextOf("Message_Label"))
        ' The admin account signs in but is sent straight back to login, so only master gets
        ' through, unlike Nodeconfig.aspx, which admin may open.
        Page.SignIn("admin", "admin", "Admin.aspx")
        Assert.EndsWith("/login.aspx?ReturnUrl=%2fAdmin.aspx", Page.Response.RequestMessage.RequestUri.ToString())
        Page.SignIn("master", "master", "Admin.aspx")
        Assert.EndsWith("/Admin.aspx", Page.Response.RequestMessage.RequestUri.ToString())
        Assert.Contains("DeviceType_CheckBoxList", Page.Html)
    End Sub

    <Fact>
    Public Sub LogViewerListsTheLogFilesAndShowsTheChosenOne()
        File.WriteAllText(Path.Combine(Site.LogFolder, "Viewer_Trace.txt"), "first line" & vbCrLf)
        Page.SignIn("master", "master", "Admin.aspx")
        ' The list shows the site's own path, C:\WGRLog, for the file the test wrote under
        ' Site.LogFolder, the run folder that serves as that path.
        Assert.Contains("<option value=""C:\WGRLog\Viewer_Trace.txt"">C:\WGRLog\Viewer_Trace.txt</option>", Page.Html)
        ' Show with no file chosen must still answer 200 and not fail.
        Page.Post("Button7", "Show")
        Assert.Equal(Net.HttpStatusCode.OK, Page.Response.StatusCode)
        Page.Post("ListBox1", "C:\WGRLog\Viewer_Trace.txt", "Button7", "Show")
        Assert.Equal("first line", Page.TextOf("TextBox1"))
    End Sub

    <Fact>
    Public Sub DeviceTypesAreShownAndSavedWithTheStartPage()
        ' Modem_PhoneNum holds the device types as a semicolon-joined list. ';WFM;WBM' is expected
        ' to tick boxes 1 and 3 and leave box 2 unticked.
        Site.Sql("UPDATE SiteSettings SET Modem_PhoneNum=';WFM;WBM'")
        Page.SignIn("master", "master", "Admin.aspx")
        Assert.Contains("id=""ctl00_ContentPlaceHolder1_DeviceType_CheckBoxList_1"" type=""checkbox"" name=""ctl00$ContentPlaceHolder1$DeviceType_CheckBoxList$1"" checked=""checked""", Page.Html)
        Assert.Contains("id=""ctl00_ContentPlaceHolder1_DeviceType_CheckBoxList_3"" type=""checkbox"" name=""ctl00$ContentPlaceHolder1$DeviceType_CheckBoxList$3"" checked=""checked""", Page.Html)
        Assert.DoesNotContain("DeviceType_CheckBoxList$2"" checked", Page.Html)

        ' Passing Nothing drops box 1's field, so it posts as unticked, and box 2 posts with the
        ' value WSTM. The saved list keeps its leading semicolon: ';WSTM;WBM'.
        Page.Post("DeviceType_CheckBoxList$1", Nothing, "DeviceType_CheckBoxList$2", "WSTM", "Update_Button", "Update")
        Assert.Equal(";WSTM;WBM", CStr(Site.Sql("SELECT Modem_PhoneNum FROM SiteSettings")))
        ' Saving also rewrites default.aspx in the log folder so that it redirects to the start
        ' page of the chosen types.
        Assert.Contains("Response.Redirect(""Default_ST.aspx"")", File.ReadAllText(Path.Combine(Site.LogFolder, "default.aspx")))
        Assert.Contains("DeviceType =;WSTM;WBM selected.", Site.ReadLog("SiteSettings_Trace"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheReadingsBetweenTheTwoDates()
        ' The four timestamps bracket the range, one just before the start day and one a second
        ' after midnight of the end day. Only the two in between are expected to go, from both
        ' tables. This shows the end date counts as that midnight, and that both date formats
        ' posted below are accepted.
        For Each time As String In {"2026-11-30 23:59:59.000", "2026-12-01 10:00:00.000", "2026-12-09 23:00:00.000", "2026-12-10 00:00:01.000"}
            Site.Insert("Readings", "NodeID", 7, "Timestamp", time)
            Site.Insert("Diagnostic", "NodeID", 7, "Timestamp", time)
        Next
        Page.SignIn("master", "master", "Admin.aspx")
        Page.Post("StartDT_TextBox", "12/1/2026", "EndDT_TextBox", "2026-12-10", "Delete_Button", "Delete")
        Assert.Equal(2L, Site.Sql("SELECT count(*) FROM Readings WHERE Timestamp IN ('2026-11-30 23:59:59.000', '2026-12-10 00:00:01.000')"))
        Assert.Equal(2L, Site.Sql("SELECT count(*) FROM Readings"))
        Assert.Equal(2L, Site.Sql("SELECT count(*) FROM Diagnostic"))
    End Sub

    <Fact>
    Public Sub ProxyServerIsShownFromAndSavedToTheRegistry()
        ' The tick count makes the value unique, so a proxy saved by an earlier run cannot satisfy
        ' the checks.
        Dim proxy As String = "proxy" & DateTime.Now.Ticks & ":3128"
        Page.SignIn("master", "master", "Admin.aspx")
        Page.Post("ProxyServer_TextBox", proxy, "ProxyServerUpdate_Button", "Update")
        Assert.Contains(proxy, File.ReadAllText(Path.Combine(Site.Root, "run", "registry", "LocalMachine", "software", "cypress", "values.xml")))
        ' A fresh GET has to show the saved value, which proves it is read back from the registry
        ' file and not just echoed from the post.
        Page.Open("Admin.aspx")
        Assert.Contains("value=""" & proxy & """", Page.Html)
    End Sub
End Class

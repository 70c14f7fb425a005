''' <summary>
''' Checks the master page's banner and menu, which are built from SiteSettings: Sitename fills the
''' banner, and the semicolon-joined device list in Modem_PhoneNum decides whether each top menu
''' item links straight to a page or opens a submenu of one entry per device type. The last test
''' changes the settings between the first GET and a postback, so the menu it checks can only have
''' come from view state.
''' </summary>
<Collection("site")>
Public Class MasterPageTests
    Private ReadOnly Page As New Browser()

    Public Sub New()
        Site.Clear()
    End Sub

    <Fact>
    Public Sub BannerShowsSiteName()
        Site.Sql("UPDATE SiteSettings SET Sitename='Plant A'")
        Page.Open("Default_Freezer.aspx")
        Assert.Equal("Plant A", Page.TextOf("Label1"))
    End Sub

    <Fact>
    Public Sub EmptySiteNameKeepsMarkupText()
        Page.Open("Default_Freezer.aspx")
        ' With Sitename empty, the banner keeps the text written in the markup.
        Assert.Equal("WGR Webapp", Page.TextOf("Label1"))
    End Sub

    <Fact>
    Public Sub OneDeviceTypeLinksTopItemsStraightToItsPages()
        Site.Sql("UPDATE SiteSettings SET Modem_PhoneNum='WFM;'")
        Page.Open("Default_Freezer.aspx")
        ' With a single device type, the top items have no submenu and link straight to that
        ' type's pages.
        Assert.Contains("<li><a href=""/Default_Freezer.aspx"">Readings</a></li>", Page.Html)
        Assert.Contains("<li><a href=""/Graph_Freezer.aspx"">Graph</a></li>", Page.Html)
    End Sub

    <Fact>
    Public Sub SeveralDeviceTypesGiveSubmenusOpenedByTheirFirstEntry()
        ' With several types, each top item gets a submenu of one entry per type and links to the
        ' page of its first entry. The Status item shows this with entries that do not follow the
        ' Readings names.
        Site.Sql("UPDATE SiteSettings SET Modem_PhoneNum=';WGR/WTR;WFM;WBM'")
        Page.Open("Default_Freezer.aspx")
        Assert.Contains("<li><a href=""/Default_WGR.aspx"">Readings</a><ul><li><a href=""/Default_WGR.aspx"">WGR/WTR</a></li>" &
                        "<li><a href=""/Default_Freezer.aspx"">WFM</a></li><li><a href=""/Default_UPS.aspx"">WBM</a></li></ul></li>", Page.Html)
        Assert.Contains("<li><a href=""/NodeStatus.aspx"">Status</a><ul><li><a href=""/NodeStatus.aspx"">Battery and Signal Strength</a></li>" &
                        "<li><a href=""/Graph_UPS_BatteryStatus.aspx"">WBM</a></li></ul></li>", Page.Html)
    End Sub

    <Fact>
    Public Sub MenuIsKeptOnPostback()
        Site.Sql("UPDATE SiteSettings SET Modem_PhoneNum=';WFM;WSTM'")
        Page.Open("Default_Freezer.aspx")
        ' The settings are emptied before the postback, so the WSTM entry can only come from the
        ' menu kept in view state.
        Site.Sql("UPDATE SiteSettings SET Modem_PhoneNum=''")
        Page.Post("Button1", "Alarm Status")
        Assert.Contains("<li><a href=""/Default_ST.aspx"">WSTM</a></li>", Page.Html)
    End Sub
End Class

''' <summary>
''' Opens the WSTM node detail page without signing in or clearing the database, and expects a 200
''' answer holding the page's form and its DropDownList8 control.
''' </summary>
<Collection("site")>
Public Class NodeDetailTests
    <Fact>
    Public Sub NodeDetailFormOpens()
        Dim page As New Browser()
        page.Open("NodeDetail_WSTM.aspx")
        Assert.Equal(Net.HttpStatusCode.OK, page.Response.StatusCode)
        Assert.Contains("<form method=""post"" action=""NodeDetail_WSTM.aspx"" id=""form1""", page.Html)
        Assert.Contains("id=""DropDownList8""", page.Html)
    End Sub
End Class

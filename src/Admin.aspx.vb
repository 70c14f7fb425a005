' Runs an administrator page that is open only to the signed-in user named "master". On first load
' it lists the text files in C:\WGRLog, ticks device types from the stored site setting and shows
' the proxy string from the registry. Button handlers then act on that state. They delete readings
' and diagnostics in a timestamp range, show a chosen log file, and save the ticked device types.
' Saving the types also rewrites a generated page that redirects to the matching start page, and
' another handler writes the proxy string back to the registry.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports Microsoft.Win32

Public Class admin
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents DeviceType_CheckBoxList As System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents Update_Button As System.Web.UI.WebControls.Button
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents ErrorDisplay_Label As System.Web.UI.WebControls.Label
    Protected WithEvents Button5 As System.Web.UI.WebControls.Button
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Button4 As System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents Button6 As System.Web.UI.WebControls.Button
    Protected WithEvents HyperLink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Button8 As System.Web.UI.WebControls.Button
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    Protected WithEvents EndDT_TextBox As System.Web.UI.WebControls.TextBox
    Protected WithEvents StartDT_TextBox As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Delete_Button As System.Web.UI.WebControls.Button
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents ProxyServer_TextBox As System.Web.UI.WebControls.TextBox
    Protected WithEvents ProxyServerUpdate_Button As System.Web.UI.WebControls.Button
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents ListBox1 As System.Web.UI.WebControls.ListBox
    Protected WithEvents Button7 As System.Web.UI.WebControls.Button
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents SqlDataSource1 As System.Web.UI.WebControls.SqlDataSource

    Private globalObject As New CGlobal
    Dim ModuleName As String = "Admin.aspx"
    ''' <summary>
    ''' Read once per page instance from the "WGRDataConnectionString" entry in the configuration
    ''' file; every database method here opens its own connection with it.
    ''' </summary>
    Dim ConnectionString As String = ConfigurationManager.ConnectionStrings.Item("WGRDataConnectionString").ConnectionString
    ''' <summary>
    ''' Target of the generated redirect page written by UpdateDefaultPage; the file is created anew
    ''' or overwritten on each save.
    ''' </summary>
    Private Const DEFAULT_PAGE_FILE As String = "c:\\wgrlog\\default.aspx"

    ''' <summary>
    ''' Typed view of the request's profile.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the running application object.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' The access check runs on every request, postbacks included, so each button handler is
    ''' reached only by the "master" user. Response.Redirect ends the response by default, so no
    ''' later step runs for anyone else.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Stops browsers and proxies from caching the page.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        If Not User.Identity.IsAuthenticated Then
            Response.Redirect("login.aspx?ReturnUrl=%2fAdmin.aspx")
        Else
            If User.Identity.Name = "master" Then
            Else
                Response.Redirect("login.aspx?ReturnUrl=%2fAdmin.aspx")
            End If
        End If
        ' Initial values are filled only on the first GET; on postback the controls keep their
        ' view-state values, so user edits are not overwritten before the click handlers read
        ' them.
        If Not Page.IsPostBack Then

            Dim files As System.IO.FileInfo()
            Dim dir As System.IO.DirectoryInfo
            Dim file As System.IO.FileInfo
            Dim liFile As System.Web.UI.WebControls.ListItem
            Dim MyWgrPath As String
            MyWgrPath = "C:\WGRLog"

            dir = New DirectoryInfo(MyWgrPath & "\")
            ' Only the top level of the folder is searched; an empty folder leaves the list empty.
            files = dir.GetFiles("*.txt")

            ListBox1.Items.Clear()

            For Each file In files
                liFile = New System.Web.UI.WebControls.ListItem(file.Name, MyWgrPath & "\" & file.Name)
                ' The string value is added, so each item's text and value are both the full path,
                ' for example "C:\WGRLog\trace.txt"; Button7_Click relies on this by opening
                ' SelectedItem.Text as a path.
                ListBox1.Items.Add(liFile.Value)
            Next

            GetSiteDetail()

            ' Read ProxyServer string
            Dim proxyRegKey As Microsoft.Win32.RegistryKey
            ' Opened read-only. If the key is absent the text box keeps its markup default.
            proxyRegKey = Registry.LocalMachine.OpenSubKey("Software\Cypress", False)
            Dim ProxyString As String = ""
            If proxyRegKey IsNot Nothing Then
                ' A missing or empty value leaves ProxyString as "", so the text box is cleared.
                If proxyRegKey.GetValue("ProxyString") <> "" Then
                    ProxyString = proxyRegKey.GetValue("ProxyString")
                End If
                ProxyServer_TextBox.Text = ProxyString
                proxyRegKey.Close()
            End If

        End If
    End Sub
    Public Enum serviceStatus As Integer
        Service_stop = 0
        service_start = 1
    End Enum

    Protected Sub Delete_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Delete_Button.Click
        DeleteNodes()
    End Sub
    ''' <summary>
    ''' Deletes rows from Readings and then Diagnostic whose Timestamp falls in the entered range,
    ''' with both ends inclusive because of BETWEEN. The text box strings go in as parameters and
    ''' SQL Server converts them. Text it cannot convert raises an error that is logged and shown as
    ''' the generic message. The two deletes run as separate statements with no shared transaction,
    ''' so a failure in the second leaves the first one's deletions in place.
    ''' </summary>
    Private Sub DeleteNodes()
        Dim sqlQuery As String = ""
        Dim db As SqlConnection = Nothing
        Try
            db = New SqlConnection(ConnectionString)
            db.Open()

            sqlQuery = "DELETE FROM [WGRData].[dbo].[Readings] where [Timestamp] between @StartDT and @EndDT"
            Dim cmd As New SqlCommand(sqlQuery, db)
            cmd.Parameters.AddWithValue("@StartDT", StartDT_TextBox.Text)
            cmd.Parameters.AddWithValue("@EndDT", EndDT_TextBox.Text)
            Dim objData As Object = cmd.ExecuteScalar
            cmd = Nothing

            sqlQuery = "DELETE FROM [WGRData].[dbo].[Diagnostic] where [Timestamp] between @StartDT and @EndDT"
            Dim cmd1 As New SqlCommand(sqlQuery, db)
            cmd1.Parameters.AddWithValue("@StartDT", StartDT_TextBox.Text)
            cmd1.Parameters.AddWithValue("@EndDT", EndDT_TextBox.Text)
            Dim objData1 As Object = cmd1.ExecuteScalar
            cmd1 = Nothing

            db.Close()
        Catch ex As Exception
            If Not db Is Nothing Then db.Close()
            globalObject.WriteToEventLog(ex.Message, EventLogEntryType.Error)
            ErrorDisplay_Label.Text = "Please Verify the input and try again."
        End Try
    End Sub

    ''' <summary>
    ''' Loads the whole chosen log file into TextBox1; with nothing selected it returns without
    ''' change.
    ''' </summary>
    Protected Sub Button7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button7.Click
        Dim MyLogFile As String
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        End If
        MyLogFile = ListBox1.SelectedItem.Text

        'define a new StreamReader object using the MyLogFile
        Dim MyStreamReader As StreamReader
        MyStreamReader = New StreamReader(MyLogFile)
        TextBox1.Text = MyStreamReader.ReadToEnd

        MyStreamReader.Close()
    End Sub
    ''' <summary>
    ''' Sets the device-type boxes from the stored Modem_Phonenum text. When several rows exist, the
    ''' loop keeps the last value read. Matching is by substring against the fixed item positions 0
    ''' to 4, so those items must stay in that order. For example, ";WFM;WBM" ticks items 1 and 3.
    ''' Ticks are only added, never cleared.
    ''' </summary>
    Private Sub GetSiteDetail()
        Dim SQLQuery As String = "SELECT Modem_Phonenum FROM [WGRData].[dbo].[SiteSettings]"
        Try
            Dim phoneNo As String = ""
            Using db As New SqlConnection(ConnectionString)
                db.Open()
                Dim cmd As New SqlCommand(SQLQuery, db)
                Dim bHasRows As Boolean
                Dim drReader As SqlDataReader = cmd.ExecuteReader
                bHasRows = False
                While drReader.Read
                    phoneNo = CStr(drReader(0))
                End While
                db.Close()
            End Using
            If (phoneNo <> "") Then
                If (phoneNo.Contains("WGR/WTR")) Then
                    DeviceType_CheckBoxList.Items(0).Selected = True
                End If
                If (phoneNo.Contains("WFM")) Then
                    DeviceType_CheckBoxList.Items(1).Selected = True
                End If
                If (phoneNo.Contains("WSTM")) Then
                    DeviceType_CheckBoxList.Items(2).Selected = True
                End If
                If (phoneNo.Contains("WBM")) Then
                    DeviceType_CheckBoxList.Items(3).Selected = True
                End If
                If (phoneNo.Contains("WBC")) Then
                    DeviceType_CheckBoxList.Items(4).Selected = True
                End If
            End If
        Catch ex As Exception
            Dim localGlobal As New CGlobal
            Call globalObject.Log(ex.Message, "WGRWebApp", ModuleName)
            ErrorDisplay_Label.Text = "Please Verify the input and try again."
        End Try
        ' Logged whether or not the query failed.
        Call globalObject.Log("Exit GetSiteDetail()", "WGRWebApp", ModuleName)
    End Sub

    ''' <summary>
    ''' Joins the texts of all ticked items, each preceded by ";"; ticking WGR/WTR and WBC gives
    ''' ";WGR/WTR;WBC", and ticking none stores "". That string replaces Modem_Phonenum in every
    ''' SiteSettings row, and GetSiteDetail later reads it back by substring.
    ''' </summary>
    Protected Sub Update_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Update_Button.Click
        Dim sqlQuery As String = ""
        Try
            Dim modem As String = ""
            Dim myindex As Integer = 0
            For myindex = 0 To DeviceType_CheckBoxList.Items.Count - 1
                If DeviceType_CheckBoxList.Items(myindex).Selected Then
                    modem += ";" + DeviceType_CheckBoxList.Items(myindex).Text
                End If
            Next

            Using db As New SqlConnection(ConnectionString)
                db.Open()
                sqlQuery = "Update [WGRData].[dbo].[SiteSettings]Set Modem_PhoneNum=@Modem"
                Dim cmd As New SqlCommand(sqlQuery, db)
                cmd.Parameters.AddWithValue("@Modem", modem)
                Dim objData As Object = cmd.ExecuteScalar
                db.Close()
            End Using
            ' Runs only after the database update succeeded; a failed update skips the page
            ' rewrite.
            UpdateDefaultPage()
            globalObject.Log("DeviceType =" + modem + " selected.", "SiteSettings_Trace", "")

        Catch ex As Exception
            globalObject.Log(ex.Message, "WGRWebApp", ModuleName)
            ErrorDisplay_Label.Text = "Please Verify the input and try again."

        End Try
        globalObject.Log("Exit Update_Button_Click()", "WGRWebApp", ModuleName)
    End Sub
    ''' <summary>
    ''' Picks the redirect target from the first ticked item in list order only. With WFM and WBM
    ''' ticked, WFM is reached first, giving Default_Freezer.aspx. WBC and any other text fall to
    ''' Default_WGR.aspx. With nothing ticked, content stays "" and an empty file is written.
    ''' </summary>
    Private Sub UpdateDefaultPage()
        Dim content As String = ""
        Dim objWriter As StreamWriter
        Try
            Dim myindex As Integer
            For myindex = 0 To DeviceType_CheckBoxList.Items.Count - 1
                If DeviceType_CheckBoxList.Items(myindex).Selected Then
                    Select Case DeviceType_CheckBoxList.Items(myindex).Text
                        Case "WGR/WTR"
                            content = "<html> <head> <title>WGR Webapp</title> <meta HTTP-EQUIV='Content-Type' Content='text-html; charset=Windows-1252'> <% Response.Redirect(""Default_WGR.aspx"") %> </head> </html>"
                            Exit For
                        Case "WFM"
                            content = "<html> <head> <title>WGR Webapp</title> <meta HTTP-EQUIV='Content-Type' Content='text-html; charset=Windows-1252'> <% Response.Redirect(""Default_Freezer.aspx"") %> </head> </html>"
                            Exit For
                        Case "WSTM"
                            content = "<html> <head> <title>WGR Webapp</title> <meta HTTP-EQUIV='Content-Type' Content='text-html; charset=Windows-1252'> <% Response.Redirect(""Default_ST.aspx"") %> </head> </html>"
                            Exit For
                        Case "WBM"
                            content = "<html> <head> <title>WGR Webapp</title> <meta HTTP-EQUIV='Content-Type' Content='text-html; charset=Windows-1252'> <% Response.Redirect(""Default_UPS.aspx"") %> </head> </html>"
                            Exit For
                        Case Else
                            content = "<html> <head> <title>WGR Webapp</title> <meta HTTP-EQUIV='Content-Type' Content='text-html; charset=Windows-1252'> <% Response.Redirect(""Default_WGR.aspx"") %> </head> </html>"
                            Exit For
                    End Select
                End If
            Next
            objWriter = Nothing
            ' CreateText overwrites any existing file, so the previous redirect is replaced rather
            ' than appended to.
            objWriter = System.IO.File.CreateText(DEFAULT_PAGE_FILE)
            objWriter.Write(content)
            objWriter.Close()
        Catch ex As Exception
            globalObject.Log(ex.Message, "WGRWebApp", ModuleName)
            ErrorDisplay_Label.Text = "Please Verify the input and try again."
        End Try
    End Sub
    ''' <summary>
    ''' Writes the text box contents as a string value named ProxyString, the same value Page_Load
    ''' reads on the next first load. Opening the key for writing needs registry write access for
    ''' the process account.
    ''' </summary>
    Protected Sub ProxyServerUpdate_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ProxyServerUpdate_Button.Click
        Dim proxyRegKey As RegistryKey
        Dim newProxy As String
        proxyRegKey = Registry.LocalMachine.OpenSubKey("Software\Cypress", True)
        newProxy = ProxyServer_TextBox.Text
        proxyRegKey.SetValue("ProxyString", newProxy, RegistryValueKind.String)
        proxyRegKey.Close()
    End Sub
End Class

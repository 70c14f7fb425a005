' Clears tripped alarm flags in the NodeSettings table from a web page. The button handler resets
' the lower and upper limit flags on every row whose devicedetail is 'WFM'. A grid row command
' resets those flags plus the battery flag for one node, picked through the grid's data keys. Both
' paths open a new connection from the WGRDataConnectionString setting, log any exception through
' globalObject instead of rethrowing, and then rebind GridView1 so it shows the stored flags.
Imports System.Data.SqlClient
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class AlarmReset_Freezer
    Inherits System.Web.UI.Page

    Dim globalObject As New CGlobal
    Dim ModuleName As String = "AlarmReset_Freezer.aspx"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        globalObject.Log("Enter Page_Load()", "WGRWebApp", ModuleName)

    End Sub

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim connetionString As String
        Dim cmd As SqlCommand
        Dim returnValue As Object
        Dim strCmd As String
        connetionString = System.Configuration.ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString

        ' BATT_Tripped is left unchanged here, unlike the per-node reset.
        strCmd = "UPDATE [WGRData].[dbo].[NodeSettings] SET [LCL_Tripped] = 0,[UCL_Tripped] = 0 where devicedetail='WFM'"
        Try
            Using sqlConnection = New SqlConnection(connetionString)
                sqlConnection.Open()
                cmd = New SqlCommand(strCmd, sqlConnection)
                ' An UPDATE returns no result set, so returnValue gets Nothing; the rows are still
                ' updated.
                returnValue = cmd.ExecuteScalar()
                cmd = Nothing
                sqlConnection.Close()
            End Using
        Catch ex As Exception
            globalObject.Log(ex.Message(), "WGRWebApp", ModuleName)
        End Try

        ' Runs even when the update failed, so the grid always re-reads the current stored values.
        GridView1.DataBind()

    End Sub

    Protected Sub GridView1_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridView1.RowCommand
        Dim commandName As String = e.CommandName
        ' CommandArgument is used as the row index into DataKeys; a non-numeric value makes
        ' Integer.Parse throw, and nothing here catches it.
        Dim index As Integer = Integer.Parse(e.CommandArgument)
        Dim nodeid As String = GridView1.DataKeys(index).Value
        ResetAlarmForNodeID(nodeid)
    End Sub

    Private Sub ResetAlarmForNodeID(NodeID As String)
        Dim connetionString As String
        Dim cmd As SqlCommand
        Dim returnValue As Object
        Dim strCmd As String
        connetionString = System.Configuration.ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString


        ' The node id goes in as the @NodeID parameter, not as text joined into the SQL.
        strCmd = "UPDATE [WGRData].[dbo].[NodeSettings] SET [LCL_Tripped] = 0,[UCL_Tripped] = 0, [BATT_Tripped]=0 where NodeID=@NodeID"
        Try
            Using sqlConnection = New SqlConnection(connetionString)
                sqlConnection.Open()
                cmd = New SqlCommand(strCmd, sqlConnection)
                cmd.Parameters.AddWithValue("@NodeID", NodeID)
                returnValue = cmd.ExecuteScalar()

                cmd = Nothing
                sqlConnection.Close()
            End Using
        Catch ex As Exception
            globalObject.Log(ex.Message(), "WGRWebApp", ModuleName)
        End Try

        GridView1.DataBind()

    End Sub


End Class

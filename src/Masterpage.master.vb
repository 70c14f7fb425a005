' Puts the site name from the SiteSettings table into the master page's header label, and builds
' the navigation menu's submenus to match the device types configured for the site. Page_Load runs
' on every request. It sets the thread culture from the browser's preferred language, reads the
' settings rows and stores the device-type list in a field. Only on a first, non-postback load
' does it hand control to UpdateMenu, which must run after that read because it works only from
' the DeviceType field. Any database or menu error is caught in Page_Load and written to the log
' through CGlobal, and the page still renders.
Imports Syncfusion.Web.UI.WebControls.Tools
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading

Partial Public Class MasterPage
    Inherits System.Web.UI.MasterPage
    ''' <summary>
    ''' Used in this class only to write the log entry when Page_Load fails.
    ''' </summary>
    Private globalObject As New CGlobal
    ''' <summary>
    ''' Holds the semicolon-separated device-type list between Page_Load, which fills it, and
    ''' UpdateMenu, which reads nothing else to decide the menu layout.
    ''' </summary>
    Dim DeviceType As String = ""


    ''' <summary>
    ''' A failure inside the Try skips every later step. For example, a failed connection leaves
    ''' Label1 with its markup text and the menu as declared, although the culture has already been
    ''' set by then.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' This is read before the Try, so an exception raised on this line does not reach the
        ' Catch below.
        Dim constr As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString
        ' Column order matters: the site name comes from the first column and the device-type list
        ' from the second, both read by index and not by name.
        Dim SearchStr As String = "SELECT Sitename,Modem_PhoneNum from SiteSettings"
        Try
            Dim strLanguage As String = ""
            ' UserLanguages can be Nothing or empty when the browser sends no language list; only
            ' the first, most preferred entry is used.
            If Request.UserLanguages IsNot Nothing AndAlso Request.UserLanguages.Length > 0 Then
                strLanguage = Request.UserLanguages(0) 'Returns the language of the client
            End If
            If strLanguage <> "" Then
                ' CreateSpecificCulture throws on a tag it cannot resolve; the culture is then
                ' left as it is, and the site name and the menu are still set.
                Try
                    ' Only CurrentCulture changes, so number and date formatting on this request
                    ' follows the browser, while CurrentUICulture is left alone.
                    Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture(strLanguage)
                Catch ex As ArgumentException
                End Try
            End If

            ' The Using block disposes the connection even when the query or the read throws, and
            ' the exception then goes on to the Catch below.
            Using Con As New SqlConnection(constr)
                Con.Open()
                Dim Sqlcmd As New SqlCommand(SearchStr, Con)
                Dim myReader As SqlDataReader = Sqlcmd.ExecuteReader()

                Dim Sitename As String = ""
                ' Every row is read, so the site name also comes from the last row; a NULL there
                ' blanks it even if an earlier row had a name.
                While (myReader.Read())
                    Sitename = IIf(myReader(0) Is DBNull.Value, "", myReader(0))
                    ' The second selected column holds the semicolon-separated device-type list.
                    ' With several rows the last row wins; with none, or a NULL, DeviceType stays
                    ' empty.
                    DeviceType = IIf(myReader(1) Is DBNull.Value, "", myReader(1))
                End While

                ' An empty site name keeps whatever text the label has in the markup instead of
                ' clearing it.
                If Sitename <> "" Then
                    Me.Label1.Text = Sitename
                End If
                Con.Close()
            End Using


            ' On postbacks the query still runs and DeviceType is refreshed, but the menu is not
            ' rebuilt from it.
            If Not IsPostBack Then
                Me.UpdateMenu()
            End If


        Catch ex As Exception
            ' Only the exception message is logged, not its type or stack trace.
            globalObject.Log("Page_Load() Error;" & ex.Message, "WGRWebApp", "Masterpage.master.vb")
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the submenus of the top-level items titled Readings, Status, Graph, Table and Alarm
    ''' History, and leaves every other item untouched. The number of list entries picks the layout.
    ''' Contains on the whole DeviceType string decides which types are present, so a type's
    ''' position in the list does not matter, and the match is on substrings.
    ''' </summary>
    Private Sub UpdateMenu()

        ' Worked entry counts: "WFM;" gives two elements (UBound 1), the single-type mode where
        ' top items link straight to a page. "WGR/WTR;WFM;" gives three (UBound 2), the submenu
        ' mode. "WFM" with no semicolon gives one (UBound 0): entries are added to submenus, but
        ' the blocks that copy the first child's link to the top item do not run.
        Dim s() As String = DeviceType.Split(";")
        If s.Length = 0 Then
            Exit Sub
        End If


        Dim i As Integer = 0
        Dim SubMenu As MenuControl.MenuNodeContainerBase


        ' Items are matched by their displayed text, so renaming a top-level item in the markup
        ' stops its submenu from being rebuilt.
        For i = 0 To Menu1.Items.Count - 1
            Select Case Menu1.Items(i).Text
                Case "Readings"

                    SubMenu = CType(Menu1.Items(i), MenuControl.MenuNode).SubMenu
                    ' Clearing first means a type absent from DeviceType leaves no leftover entry
                    ' from the markup or an earlier build.
                    SubMenu.Clear()

                    If DeviceType.Contains("WGR/WTR") Then
                        ' In single-type mode each matching check overwrites the top item's link.
                        ' With "WGR/WTR;WFM" (two entries, two types) the later WFM check decides
                        ' where Readings goes, and no submenu entries are added.
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Default_WGR.aspx")
                        Else
                            ' Reached for every entry count other than two, including a single
                            ' entry with no semicolon.
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WGR/WTR"
                            item.SetNavigateUrl("~/Default_WGR.aspx")
                            SubMenu.AddItem(item)
                        End If

                    End If

                    If DeviceType.Contains("WFM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Default_Freezer.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WFM"
                            item.SetNavigateUrl("~/Default_Freezer.aspx")
                            SubMenu.AddItem(item)
                        End If

                    End If

                    If DeviceType.Contains("WSTM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Default_ST.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WSTM"
                            item.SetNavigateUrl("~/Default_ST.aspx")
                            SubMenu.AddItem(item)
                        End If

                    End If

                    If DeviceType.Contains("WBM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Default_UPS.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBM"
                            item.SetNavigateUrl("~/Default_UPS.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    ' This matches any DeviceType containing the letters WBC, such as an entry
                    ' WBCM, which is also the label shown for the entry.
                    If DeviceType.Contains("WBC") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/UPS_Current_Reading.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBCM"
                            item.SetNavigateUrl("~/UPS_Current_Reading.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    ' In submenu mode the top item opens the same page as its first child. That is
                    ' the first type matched, in the order of the checks above. With no match the
                    ' top item keeps its link.
                    If UBound(s) > 1 And Menu1.Items(i).Items.Count > 0 Then

                        Menu1.Items(i).SetNavigateUrl(CType(Menu1.Items(i).Items(0), MenuControl.PanelItemBase).NavigateUrl)
                    End If

                ' Status shares one node-status page among WGR/WTR, WFM and WSTM, gives WBM its
                ' own battery page, and has no WBC entry.
                Case "Status"
                    SubMenu = CType(Menu1.Items(i), MenuControl.MenuNode).SubMenu
                    SubMenu.Clear()

                    ' A match on any one of the three types is enough, and two or three of them
                    ' together still add the "Battery and Signal Strength" entry only once.
                    If DeviceType.Contains("WGR/WTR") Or DeviceType.Contains("WFM") Or DeviceType.Contains("WSTM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/NodeStatus.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "Battery and Signal Strength"
                            item.SetNavigateUrl("~/NodeStatus.aspx")
                            SubMenu.AddItem(item)
                        End If

                    End If


                    ' In single-type mode with WBM and one of the types above, this link replaces
                    ' the node-status link because it is set later.
                    If DeviceType.Contains("WBM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Graph_UPS_BatteryStatus.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBM"
                            item.SetNavigateUrl("~/Graph_UPS_BatteryStatus.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If UBound(s) > 1 And Menu1.Items(i).Items.Count > 0 Then

                        Menu1.Items(i).SetNavigateUrl(CType(Menu1.Items(i).Items(0), MenuControl.PanelItemBase).NavigateUrl)
                    End If

                ' Graph entries carry tooltips, and their checks follow the same type order as
                ' Readings, which fixes the page the top item opens in submenu mode.
                Case "Graph"

                    SubMenu = CType(Menu1.Items(i), MenuControl.MenuNode).SubMenu
                    SubMenu.Clear()

                    If DeviceType.Contains("WGR/WTR") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Graph.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WGR/WTR"
                            item.ToolTip = "Display Node data on Chart graph"
                            item.SetNavigateUrl("~/Graph.aspx")
                            SubMenu.AddItem(item)
                        End If

                    End If

                    If DeviceType.Contains("WFM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Graph_Freezer.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WFM"
                            item.ToolTip = "Display Voltage, Temperature, Current,Door Switch on 4 chart graph"
                            item.SetNavigateUrl("~/Graph_Freezer.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WSTM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Graph_ST.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WSTM"
                            item.ToolTip = "Display Steam Trap Nodes on 2 graph, with axis aligned"
                            item.SetNavigateUrl("~/Graph_ST.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WBM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Graph_UPS.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBM"
                            item.ToolTip = "Display Voltage/Temperature/Resistance on Chart Graph"
                            item.SetNavigateUrl("~/Graph_UPS.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WBC") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Graph_UPSCurrent.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBCM"
                            item.ToolTip = "Display Battery Current on Chart Graph"
                            item.SetNavigateUrl("~/Graph_UPSCurrent.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    ' Example: "WFM;WBM;" splits into three elements (UBound 2), the submenu
                    ' receives WFM and then WBM, and the Graph item opens Graph_Freezer.aspx.
                    If UBound(s) > 1 And Menu1.Items(i).Items.Count > 0 Then

                        Menu1.Items(i).SetNavigateUrl(CType(Menu1.Items(i).Items(0), MenuControl.PanelItemBase).NavigateUrl)
                    End If

                ' Table mirrors Graph, with the same five checks in the same order, each pointing
                ' at a table page.
                Case "Table"

                    SubMenu = CType(Menu1.Items(i), MenuControl.MenuNode).SubMenu
                    SubMenu.Clear()

                    If DeviceType.Contains("WGR/WTR") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Table.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WGR/WTR"
                            item.ToolTip = "Display WGR/WTR Node data on Table"
                            item.SetNavigateUrl("~/Table.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WFM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Table_Freezer.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WFM"
                            item.ToolTip = "Display Freezer Voltage, Temperature, Current,Door Switch on Table"
                            item.SetNavigateUrl("~/Table_Freezer.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WSTM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Table_ST.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WSTM"
                            item.ToolTip = "Display Steam Trap Nodes on Table"
                            item.SetNavigateUrl("~/Table_ST.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WBM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Table_UPS.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBM"
                            item.ToolTip = "Display Battery Voltage/Temperature/Resistance on Table"
                            item.SetNavigateUrl("~/Table_UPS.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If DeviceType.Contains("WBC") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/Table_UPSCurrent.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBCM"
                            item.ToolTip = "Display Battery Bank current in Table"
                            item.SetNavigateUrl("~/Table_UPSCurrent.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    If UBound(s) > 1 And Menu1.Items(i).Items.Count > 0 Then
                        Menu1.Items(i).SetNavigateUrl(CType(Menu1.Items(i).Items(0), MenuControl.PanelItemBase).NavigateUrl)
                    End If

                ' Alarm History has no WBC check, so a list with only WBC types leaves this
                ' submenu empty and the top item keeps its markup link.
                Case "Alarm History"

                    SubMenu = CType(Menu1.Items(i), MenuControl.MenuNode).SubMenu
                    SubMenu.Clear()


                    If DeviceType.Contains("WGR/WTR") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/AlarmHistory.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WGR/WTR"
                            item.ToolTip = "Display WGR Node Alarm History on Table"
                            item.SetNavigateUrl("~/AlarmHistory.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If


                    If DeviceType.Contains("WFM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/AlarmHistory_Freezer.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WFM"
                            item.ToolTip = "Display Freezer nodes alarm history on Table"
                            item.SetNavigateUrl("~/AlarmHistory_Freezer.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If


                    If DeviceType.Contains("WSTM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/AlarmHistory_ST.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WSTM"
                            item.ToolTip = "Display Steam Trap Nodes Alarm history on Table"
                            item.SetNavigateUrl("~/AlarmHistory_ST.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If


                    If DeviceType.Contains("WBM") Then
                        If UBound(s) = 1 Then
                            Menu1.Items(i).SetNavigateUrl("~/AlarmHistory_UPS.aspx")
                        Else
                            Dim item As MenuItem = New MenuItem()
                            item.Text = "WBM"
                            item.ToolTip = "Display Battery Alarm history on Table"
                            item.SetNavigateUrl("~/AlarmHistory_UPS.aspx")
                            SubMenu.AddItem(item)
                        End If
                    End If

                    ' Example: with "WGR/WTR;WSTM;" the submenu holds WGR/WTR and then WSTM, so
                    ' Alarm History opens AlarmHistory.aspx.
                    If UBound(s) > 1 And Menu1.Items(i).Items.Count > 0 Then
                        Menu1.Items(i).SetNavigateUrl(CType(Menu1.Items(i).Items(0), MenuControl.PanelItemBase).NavigateUrl)

                    End If

            End Select

        Next

    End Sub

End Class

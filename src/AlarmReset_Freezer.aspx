<%@ Page Language="C#" MasterPageFile="~/Masterpage.master" Inherits="AlarmReset_Freezer" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Button ID="Button1" runat="server" Text="Reset All Alarms" />
    <asp:GridView ID="GridView1" runat="server" DataSourceID="SqlDataSource1" DataKeyNames="NodeID" AutoGenerateColumns="False">
        <Columns>
            <asp:BoundField DataField="NodeID" HeaderText="NodeID" />
            <asp:BoundField DataField="Description" HeaderText="Description" />
            <asp:BoundField DataField="LCL_Tripped" HeaderText="LCL_Tripped" />
            <asp:BoundField DataField="UCL_Tripped" HeaderText="UCL_Tripped" />
            <asp:BoundField DataField="BATT_Tripped" HeaderText="BATT_Tripped" />
            <asp:ButtonField CommandName="Reset" Text="Reset" ButtonType="Button" />
        </Columns>
    </asp:GridView>
    <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:WGRDataConnectionString %>"
        SelectCommand="SELECT NodeID, Description, LCL_Tripped, UCL_Tripped, BATT_Tripped FROM NodeSettings WHERE DeviceDetail='WFM' ORDER BY NodeID" />
</asp:Content>

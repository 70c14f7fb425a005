<%@ Page Language="C#" MasterPageFile="~/Masterpage.master" Inherits="Default_Freezer" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <syncfusion:WaitingPopup ID="WaitingPopup1" runat="server" />
    <asp:Button ID="Button1" runat="server" Text="Alarm Status" />
    <asp:Button ID="Export_Button" runat="server" Text="Export to Excel" />
    <asp:UpdatePanel ID="UpdatePanel3" runat="server">
        <ContentTemplate>
            <asp:GridView ID="GridView1" runat="server" DataSourceID="wgrdata" AutoGenerateColumns="False" AllowPaging="True">
                <Columns>
                    <asp:BoundField DataField="NodeID" HeaderText="NodeID" />
                    <asp:BoundField DataField="Description" HeaderText="Description" />
                    <asp:BoundField DataField="TimeStamp" HeaderText="TimeStamp" />
                    <asp:TemplateField HeaderText="Voltage"><ItemTemplate><asp:Label ID="lblReading1" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Current"><ItemTemplate><asp:Label ID="lblReading2" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Temperature"><ItemTemplate><asp:Label ID="lblReading3" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Door Switch"><ItemTemplate><asp:Label ID="lblDoorSwitch" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:BoundField DataField="BatteryStatus" HeaderText="BatteryStatus" />
                </Columns>
            </asp:GridView>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:SqlDataSource ID="wgrdata" runat="server" ConnectionString="<%$ ConnectionStrings:WGRDataConnectionString %>"
        SelectCommand="SELECT * FROM WTRLastReadings WHERE NodeID IN (SELECT NodeID FROM NodeSettings WHERE DeviceDetail='WFM') ORDER BY NodeID" />
</asp:Content>

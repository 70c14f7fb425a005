<%@ Page Language="C#" MasterPageFile="~/Masterpage.master" Inherits="Default_ST" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <syncfusion:WaitingPopup ID="WaitingPopup1" runat="server" />
    <asp:Button ID="Button1" runat="server" Text="Alarm Status" />
    <asp:Button ID="Export_Button" runat="server" Text="Export to Excel" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:GridView ID="GridView1" runat="server" DataSourceID="wgrdata" AutoGenerateColumns="False" AllowPaging="True">
                <Columns>
                    <asp:BoundField DataField="NodeID" HeaderText="NodeID" />
                    <asp:BoundField DataField="Description" HeaderText="Description" />
                    <asp:BoundField DataField="TimeStamp" HeaderText="TimeStamp" />
                    <asp:TemplateField HeaderText="Channel 3"><ItemTemplate><asp:Label ID="lblReading3" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Channel 4"><ItemTemplate><asp:Label ID="lblReading4" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Channel 5"><ItemTemplate><asp:Label ID="lblReading5" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:BoundField DataField="BatteryStatus" HeaderText="BatteryStatus" />
                </Columns>
            </asp:GridView>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:SqlDataSource ID="wgrdata" runat="server" ConnectionString="<%$ ConnectionStrings:WGRDataConnectionString %>"
        SelectCommand="SELECT * FROM WTRLastReadings WHERE NodeID IN (SELECT NodeID FROM NodeSettings WHERE DeviceDetail='WSTM') ORDER BY NodeID" />
</asp:Content>

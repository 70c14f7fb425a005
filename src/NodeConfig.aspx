<%@ Page Language="C#" MasterPageFile="~/Masterpage.master" Inherits="NodeConfig" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <syncfusion:WaitingPopup ID="WaitingPopup2" runat="server" />
    <asp:Label ID="Version_Label" runat="server" Text="Version" />
    <asp:Image ID="Image1" runat="server" AlternateText="Node configuration" />
    <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="Label1" runat="server" Text="NodeIDs" />
        <asp:TextBox ID="NodeIDTextBox" runat="server" />
        <asp:Button ID="AddButton" runat="server" Text="Add" />
        <asp:Button ID="Delete_Button" runat="server" Text="Delete" />
        <asp:Label ID="ErrorDisplay_Label" runat="server" />
    </asp:Panel>
    <asp:Label ID="Label2" runat="server" Text="Configuration file" />
    <asp:FileUpload ID="FileUpload1" runat="server" />
    <asp:Button ID="FileImport_Button" runat="server" Text="Import" />
    <asp:Button ID="FileExport_Button" runat="server" Text="Export" />
    <asp:UpdatePanel ID="UpdatePanel3" runat="server">
        <Triggers>
            <asp:PostBackTrigger ControlID="FileImport_Button" />
            <asp:PostBackTrigger ControlID="FileExport_Button" />
        </Triggers>
        <ContentTemplate>
            <asp:GridView ID="GridView1" runat="server" DataSourceID="SqlDataSource1" DataKeyNames="NodeID" AutoGenerateColumns="False">
                <Columns>
                    <asp:CommandField ShowEditButton="True" />
                    <asp:TemplateField HeaderText="NodeID"><ItemTemplate><%# Eval("NodeID") %></ItemTemplate></asp:TemplateField>
                    <asp:BoundField DataField="Description" HeaderText="Description" />
                    <asp:BoundField DataField="SampleRateSec" HeaderText="SampleRateSec" />
                    <asp:BoundField DataField="Units" HeaderText="Units" />
                    <asp:TemplateField HeaderText="Min">
                        <ItemTemplate><asp:Label ID="lblMin" runat="server" /></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="MinValue_TextBox" runat="server" Text='<%# Bind("MinValue") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Max">
                        <ItemTemplate><asp:Label ID="lblMax" runat="server" /></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="MaxValue_TextBox" runat="server" Text='<%# Bind("MaxValue") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Precision">
                        <ItemTemplate><asp:Label ID="lblPrecision" runat="server" /></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="Precision_TextBox" runat="server" Text='<%# Bind("Precision") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:BoundField DataField="DeviceType" HeaderText="DeviceType" />
                    <asp:BoundField DataField="DeviceDetail" HeaderText="DeviceDetail" />
                </Columns>
            </asp:GridView>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:WGRDataConnectionString %>"
        SelectCommand="SELECT * FROM NodeSettings ORDER BY NodeID"
        UpdateCommand="UPDATE NodeSettings SET Description=@Description, SampleRateSec=@SampleRateSec, Units=@Units, MinValue=@MinValue, MaxValue=@MaxValue, Precision=@Precision, DeviceType=@DeviceType, DeviceDetail=@DeviceDetail WHERE NodeID=@NodeID">
        <UpdateParameters>
            <asp:Parameter Name="Description" Type="String" />
            <asp:Parameter Name="SampleRateSec" Type="Int32" />
            <asp:Parameter Name="Units" Type="String" />
            <asp:Parameter Name="MinValue" Type="Decimal" />
            <asp:Parameter Name="MaxValue" Type="Decimal" />
            <asp:Parameter Name="Precision" Type="Int32" />
            <asp:Parameter Name="DeviceType" Type="String" />
            <asp:Parameter Name="DeviceDetail" Type="String" />
            <asp:Parameter Name="NodeID" Type="Int32" />
        </UpdateParameters>
    </asp:SqlDataSource>
</asp:Content>

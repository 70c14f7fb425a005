<%@ Page Language="C#" MasterPageFile="~/Masterpage.master" Inherits="Default_UPS" EnableEventValidation="false" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <syncfusion:WaitingPopup ID="WaitingPopup2" runat="server" />
    <asp:Label ID="SortDirection_Label" runat="server" Visible="False" />
    <asp:Button ID="Button1" runat="server" Text="Alarm Status" />
    <asp:Button ID="Export_Button" runat="server" Text="Export to Excel" />
    <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="Label1" runat="server" Text="UPS" />
        <asp:DropDownList ID="UPS_DropDownList" runat="server">
            <asp:ListItem>ALL</asp:ListItem>
            <asp:ListItem>UPS1</asp:ListItem>
            <asp:ListItem>UPS2</asp:ListItem>
        </asp:DropDownList>
        <asp:Label ID="Label2" runat="server" Text="Bank" />
        <asp:DropDownList ID="Bank_DropDownList" runat="server">
            <asp:ListItem>ALL</asp:ListItem>
            <asp:ListItem>Bank1</asp:ListItem>
            <asp:ListItem>Bank2</asp:ListItem>
        </asp:DropDownList>
        <asp:Label ID="Label3" runat="server" Text="Battery" />
        <asp:ListBox ID="Battery_ListBox" runat="server" SelectionMode="Multiple">
            <asp:ListItem>ALL</asp:ListItem>
            <asp:ListItem>1</asp:ListItem>
            <asp:ListItem>2</asp:ListItem>
            <asp:ListItem>3</asp:ListItem>
        </asp:ListBox>
        <asp:Button ID="Filter_Button" runat="server" Text="Filter" />
    </asp:Panel>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" EnableViewState="False">
                <Columns>
                    <asp:BoundField DataField="NodeID" HeaderText="NodeID" SortExpression="NodeID" />
                    <asp:BoundField DataField="Description" HeaderText="Description" SortExpression="Description" />
                    <asp:BoundField DataField="TimeStamp" HeaderText="TimeStamp" SortExpression="TimeStamp" />
                    <asp:TemplateField HeaderText="Voltage" SortExpression="Reading1"><ItemTemplate><asp:Label ID="lblReading1" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Temperature" SortExpression="Reading2"><ItemTemplate><asp:Label ID="lblReading2" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Resistance" SortExpression="Reading3"><ItemTemplate><asp:Label ID="lblReading3" runat="server" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

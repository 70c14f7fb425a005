<%@ Page Language="C#" MasterPageFile="~/Masterpage.master" Inherits="admin" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label13" runat="server" Text="Device types" />
    <asp:CheckBoxList ID="DeviceType_CheckBoxList" runat="server">
        <asp:ListItem>WGR/WTR</asp:ListItem>
        <asp:ListItem>WFM</asp:ListItem>
        <asp:ListItem>WSTM</asp:ListItem>
        <asp:ListItem>WBM</asp:ListItem>
        <asp:ListItem>WBC</asp:ListItem>
    </asp:CheckBoxList>
    <asp:Button ID="Update_Button" runat="server" Text="Update" />
    <asp:Label ID="ErrorDisplay_Label" runat="server" />
    <p>
        <asp:Label ID="Label15" runat="server" Text="Delete readings from" />
        <asp:TextBox ID="StartDT_TextBox" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="to" />
        <asp:TextBox ID="EndDT_TextBox" runat="server" />
        <asp:Button ID="Delete_Button" runat="server" Text="Delete" />
    </p>
    <p>
        <asp:Label ID="Label16" runat="server" Text="Proxy server" />
        <asp:TextBox ID="ProxyServer_TextBox" runat="server" />
        <asp:Button ID="ProxyServerUpdate_Button" runat="server" Text="Update" />
    </p>
    <p>
        <asp:Label ID="Label6" runat="server" Text="Log files" />
        <asp:ListBox ID="ListBox1" runat="server" />
        <asp:Button ID="Button7" runat="server" Text="Show" />
        <asp:TextBox ID="TextBox1" runat="server" TextMode="MultiLine" Rows="20" Columns="100" />
    </p>
</asp:Content>

<%@ Page Language="C#" Inherits="NodeDetail_WSTM" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Node Detail</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:TextBox ID="TextBox1" runat="server" />
        <asp:Button ID="Button3" runat="server" Text="Button3" />
        <asp:Button ID="Button4" runat="server" Text="Button4" />
        <asp:Label ID="Label23" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:DropDownList ID="DropDownList1" runat="server" />
        <asp:TextBox ID="TextBox15" runat="server" />
        <asp:Label ID="Label22" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="TextBox2" runat="server" />
        <asp:DropDownList ID="DropDownList8" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:DropDownList ID="DropDownList2" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:DropDownList ID="DropDownList7" runat="server" />
        <asp:DropDownList ID="DropDownList4" runat="server" />
        <asp:Label ID="Label6" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:Label ID="Label21" runat="server" />
        <asp:TextBox ID="TextBox13" runat="server" />
        <asp:DropDownList ID="DropDownList6" runat="server" />
        <asp:Panel ID="Panel2" runat="server" />
        <asp:Label ID="Label8" runat="server" />
        <asp:TextBox ID="TextBox6" runat="server" />
        <asp:Image ID="Image1" runat="server" />
        <asp:Label ID="Label14" runat="server" />
        <asp:Label ID="Label9" runat="server" />
        <asp:TextBox ID="TextBox7" runat="server" />
        <asp:Image ID="Image2" runat="server" />
        <asp:Label ID="Label15" runat="server" />
        <asp:Label ID="Label10" runat="server" />
        <asp:TextBox ID="TextBox12" runat="server" />
        <asp:Label ID="Label16" runat="server" />
        <asp:Image ID="Image3" runat="server" />
        <asp:Panel ID="Panel5" runat="server" />
        <asp:Label ID="Label11" runat="server" />
        <asp:TextBox ID="TextBox9" runat="server" />
        <asp:Label ID="Label17" runat="server" />
        <asp:Image ID="Image8" runat="server" />
        <asp:Label ID="Label12" runat="server" />
        <asp:TextBox ID="TextBox10" runat="server" />
        <asp:Label ID="Label13" runat="server" />
        <asp:TextBox ID="TextBox11" runat="server" />
        <asp:Image ID="Image5" runat="server" />
        <asp:Label ID="Label18" runat="server" />
        <asp:Image ID="Image6" runat="server" />
        <asp:Label ID="Label19" runat="server" />
        <asp:Label ID="Label20" runat="server" />
        <asp:Image ID="Image7" runat="server" />
        <asp:Panel ID="Panel6" runat="server" />
        <asp:TextBox ID="TextBox16" runat="server" />
        <asp:CheckBox ID="CheckBox1" runat="server" />
        <asp:Label ID="Label24" runat="server" />
        <asp:Panel ID="Panel4" runat="server" />
        <asp:Panel ID="Panel1" runat="server" />
    </form>
</body>
</html>

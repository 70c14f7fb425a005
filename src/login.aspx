<%@ Page Language="C#" Inherits="login" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Sign in</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="UserName_Label" runat="server" Text="User name" AssociatedControlID="UserName" />
        <asp:TextBox ID="UserName" runat="server" />
        <asp:Label ID="Password_Label" runat="server" Text="Password" AssociatedControlID="Password" />
        <asp:TextBox ID="Password" runat="server" TextMode="Password" />
        <asp:Button ID="Login_Button" runat="server" Text="Sign in" />
        <asp:Label ID="Message_Label" runat="server" />
    </form>
</body>
</html>

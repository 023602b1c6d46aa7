<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_builder_login" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        <table>
            <tr><td>User name</td><td><asp:TextBox ID="txt_Username" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="txt_Password" runat="server" TextMode="Password" /></td></tr>
            <tr><td></td><td><asp:Button ID="btn_Login" runat="server" Text="Sign in" /></td></tr>
        </table>
        <asp:Label ID="lbl_Message" runat="server" ForeColor="Red" />
    </form>
</body>
</html>

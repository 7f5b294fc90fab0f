<%@ Page Language="C#" AutoEventWireup="false" Inherits="Login" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Sign in</title></head>
<body>
<form id="LoginForm" runat="server">
<p>Staff code <asp:TextBox ID="txtStaffCode" runat="server" /></p>
<p>Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
<asp:Button ID="btLogin" runat="server" Text="Sign in" />
<span id="ErrMsg" runat="server"></span>
</form>
</body>
</html>

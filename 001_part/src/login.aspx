<%@ Page Language="C#" AutoEventWireup="false" Inherits="login" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Login</title></head>
<body>
<form id="form1" runat="server">
  <p>User ID <asp:TextBox ID="UserIDTxt" runat="server" /></p>
  <p>Password <asp:TextBox ID="PassTxt" runat="server" TextMode="Password" /></p>
  <p><asp:Button ID="Button1" runat="server" Text="Login" /></p>
  <p><asp:Label ID="errTxt" runat="server" ForeColor="Red" /></p>
</form>
</body>
</html>

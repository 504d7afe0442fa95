<%@ Page Language="C#" AutoEventWireup="false" Inherits="logout" %>
<!DOCTYPE html>
<html>
<head><title>Logout</title></head>
<body>
  <p>You are signed out.</p>
  <p><a href="login.aspx">Login</a></p>
</body>
</html>

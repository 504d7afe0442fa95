<%@ Page Language="C#" AutoEventWireup="false" Inherits="report" %>
<%@ Register Assembly="CrystalDecisions.Web" Namespace="CrystalDecisions.Web" TagPrefix="CR" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="reportmain.aspx">Reports</a> | <a href="customers.aspx">Customers</a> | <a href="logout.aspx">Logout</a></p>
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
</form>
</body>
</html>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="reportmain" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="customers.aspx">Customers</a> | <a href="logout.aspx">Logout</a></p>
  <h3><asp:Label ID="LblReport" runat="server" /></h3>
  <p>Report <asp:DropDownList ID="CRReport" runat="server" AutoPostBack="true">
      <asp:ListItem Value="Customer.rpt">Customers</asp:ListItem>
      <asp:ListItem Value="Loan.rpt">Loans</asp:ListItem>
      <asp:ListItem Value="Payment.rpt">Payments</asp:ListItem>
      <asp:ListItem Value="DueDate.rpt">Loans by Next Due Date</asp:ListItem>
    </asp:DropDownList></p>
  <p><asp:Label ID="lblFromDate" runat="server" Text="Date From" /> <asp:TextBox ID="DateFrom" runat="server" />
    <asp:Label ID="lblToDate" runat="server" Text="Date To" />
    <asp:Panel ID="Panel1" runat="server" style="display:inline"><asp:TextBox ID="DateTo" runat="server" /></asp:Panel></p>
  <p>ID From <asp:TextBox ID="IDFrom" runat="server" /> To <asp:TextBox ID="IDTo" runat="server" /></p>
  <p>Filter <asp:DropDownList ID="ListCombo" runat="server" AutoPostBack="true" /></p>
  <table>
    <tr><td>
    <asp:MultiView ID="MV1" runat="server" ActiveViewIndex="0">
      <asp:View ID="V1" runat="server">
        <asp:ListBox ID="List1" runat="server" Rows="8" />
        <asp:ListBox ID="getList1" runat="server" Rows="8" />
      </asp:View>
      <asp:View ID="V2" runat="server">
        <asp:ListBox ID="List2" runat="server" Rows="8" />
        <asp:ListBox ID="getList2" runat="server" Rows="8" />
      </asp:View>
      <asp:View ID="V3" runat="server">
        <asp:ListBox ID="List3" runat="server" Rows="8" />
        <asp:ListBox ID="getList3" runat="server" Rows="8" />
      </asp:View>
      <asp:View ID="V4" runat="server">
        <asp:ListBox ID="List4" runat="server" Rows="8" />
        <asp:ListBox ID="getList4" runat="server" Rows="8" />
      </asp:View>
      <asp:View ID="V5" runat="server">
        <asp:ListBox ID="List5" runat="server" Rows="8" />
        <asp:ListBox ID="getList5" runat="server" Rows="8" />
      </asp:View>
      <asp:View ID="V6" runat="server">
        <asp:ListBox ID="List6" runat="server" Rows="8" />
        <asp:ListBox ID="getList6" runat="server" Rows="8" />
      </asp:View>
      <asp:View ID="V7" runat="server">
        <asp:ListBox ID="List7" runat="server" Rows="8" />
        <asp:ListBox ID="getList7" runat="server" Rows="8" />
      </asp:View>
    </asp:MultiView>
    </td><td>
      <asp:Button ID="BtnIn" runat="server" Text="&gt;" /><br />
      <asp:Button ID="BtnInAll" runat="server" Text="&gt;&gt;" /><br />
      <asp:Button ID="BtnOut" runat="server" Text="&lt;" /><br />
      <asp:Button ID="BtnOutAll" runat="server" Text="&lt;&lt;" />
    </td></tr>
  </table>
  <p><asp:Button ID="BtnPrint" runat="server" Text="Print" />
    <asp:Label ID="lblErrmsg" runat="server" ForeColor="Red" /></p>
  <div style="display:none">
    <asp:TextBox ID="DataID" runat="server" />
    <asp:TextBox ID="DataDate" runat="server" />
  </div>
</form>
</body>
</html>

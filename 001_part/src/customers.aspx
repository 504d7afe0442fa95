<%@ Page Language="C#" AutoEventWireup="false" Inherits="customers" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Customer Enquiry</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="reportmain.aspx">Reports</a> | <a href="logout.aspx">Logout</a></p>
  <p>Customer ID / Old Loan Code / NIC <asp:TextBox ID="CustID" runat="server" AutoPostBack="true" />
    <asp:Button ID="BtnCustSearch" runat="server" Text="Search" />
    <asp:Button ID="Button4" runat="server" Text="Clear" />
    <asp:Label ID="errTxt" runat="server" ForeColor="Red" /></p>
  <asp:Panel ID="Panel1" runat="server" Visible="false">
    <p>Name, ID or NIC <asp:TextBox ID="txtSearch" runat="server" />
      <asp:Button ID="BtnSearch" runat="server" Text="Find" />
      Rows <asp:DropDownList ID="PageControl" runat="server" AutoPostBack="true">
        <asp:ListItem Selected="True">10</asp:ListItem>
        <asp:ListItem>20</asp:ListItem>
        <asp:ListItem>50</asp:ListItem>
      </asp:DropDownList>
      <asp:DropDownList ID="ddPage" runat="server" AutoPostBack="true" />
      <asp:Label ID="lblNoResult" runat="server" /></p>
    <asp:GridView ID="GV1" runat="server">
      <Columns><asp:ButtonField CommandName="Select" Text="Select" /></Columns>
    </asp:GridView>
    <div style="display:none">
      <asp:TextBox ID="txtMaxRecord" runat="server" />
      <asp:TextBox ID="txtPageControlFrom" runat="server" />
      <asp:TextBox ID="txtPageControlTo" runat="server" />
      <asp:TextBox ID="txtCurrPage" runat="server" />
    </div>
  </asp:Panel>
  <h3>Customer</h3>
  <table>
    <tr><td>Name</td><td><asp:TextBox ID="CustName" runat="server" /></td>
      <td>Nickname</td><td><asp:TextBox ID="CustNickName" runat="server" /></td>
      <td rowspan="4"><asp:Image ID="LoanImg" runat="server" Height="1" /><br />
        <asp:HyperLink ID="ViewImg" runat="server" Target="_blank" Visible="false">View photo</asp:HyperLink></td></tr>
    <tr><td>Address</td><td colspan="3"><asp:TextBox ID="CustAdd1" runat="server" TextMode="MultiLine" Rows="3" /></td></tr>
    <tr><td>Tel</td><td><asp:TextBox ID="CustTel1" runat="server" /> <asp:TextBox ID="CustTel2" runat="server" /></td>
      <td>HP</td><td><asp:TextBox ID="CustHP1" runat="server" /> <asp:TextBox ID="CustHP2" runat="server" /></td></tr>
  </table>
  <h3>Loan</h3>
  <p><asp:Button ID="Button2" runat="server" Text="&lt;" Enabled="false" />
    Record <asp:TextBox ID="ItmNo" runat="server" Columns="3" /> of <asp:TextBox ID="LoanRec" runat="server" Columns="3" />
    <asp:Button ID="Button3" runat="server" Text="&gt;" Enabled="false" /></p>
  <table>
    <tr><td>Company</td><td><asp:TextBox ID="CompCode" runat="server" /></td>
      <td>Date</td><td><asp:TextBox ID="TrxDate" runat="server" /></td>
      <td>Loan ID</td><td><asp:TextBox ID="LoanID" runat="server" /></td></tr>
    <tr><td>Loan Amount</td><td><asp:TextBox ID="LoanAmt" runat="server" /></td>
      <td>Pay Out</td><td><asp:TextBox ID="PayOutAmt" runat="server" /></td>
      <td>Balance</td><td><asp:TextBox ID="LoanBal" runat="server" /></td></tr>
    <tr><td>Term</td><td><asp:TextBox ID="LoanTerm" runat="server" /></td>
      <td>Type</td><td><asp:TextBox ID="LoanTypeID" runat="server" /></td>
      <td>Group</td><td><asp:TextBox ID="LoanGroupID" runat="server" /></td></tr>
    <tr><td>Old Loan Code</td><td><asp:TextBox ID="OldLoanCode" runat="server" /></td>
      <td>Remarks</td><td colspan="3"><asp:TextBox ID="Remarks" runat="server" TextMode="MultiLine" Rows="5" /></td></tr>
  </table>
  <table>
    <tr><td>Schedule<br /><asp:DataGrid ID="SchDG" runat="server" /></td>
      <td>Payments<br /><asp:DataGrid ID="PaymentRecordDG" runat="server" /></td></tr>
  </table>
  <h3>Referrer</h3>
  <p><asp:Button ID="RefBackBtn" runat="server" Text="&lt;" Enabled="false" />
    Record <asp:TextBox ID="RefItmNo" runat="server" Columns="3" /> of <asp:TextBox ID="RefRec" runat="server" Columns="3" />
    <asp:Button ID="RefForwBtn" runat="server" Text="&gt;" Enabled="false" /></p>
  <table>
    <tr><td>Name</td><td><asp:TextBox ID="RefererName" runat="server" /></td>
      <td>NIC</td><td><asp:TextBox ID="RefererNIC" runat="server" /></td>
      <td>Old IC</td><td><asp:TextBox ID="RefererOIC" runat="server" /></td></tr>
    <tr><td>Relationship</td><td><asp:TextBox ID="RefererRelationship" runat="server" /></td>
      <td>Company</td><td><asp:TextBox ID="RefererComp" runat="server" /></td>
      <td>Business</td><td><asp:TextBox ID="RefererCompBiz" runat="server" /></td></tr>
    <tr><td>Position</td><td><asp:TextBox ID="RefererCompPos" runat="server" /></td>
      <td>Income</td><td><asp:TextBox ID="RefererCompIncome" runat="server" /></td>
      <td>HP</td><td><asp:TextBox ID="RefererHP1" runat="server" /></td></tr>
    <tr><td>Company Address</td><td><asp:TextBox ID="RefererCompAdd1" runat="server" TextMode="MultiLine" Rows="3" /></td>
      <td>Tel</td><td><asp:TextBox ID="RefererCompTel1" runat="server" /></td>
      <td>Fax</td><td><asp:TextBox ID="RefererCompFax1" runat="server" /></td></tr>
  </table>
</form>
</body>
</html>

<%@ Page Inherits="impersonation.phonelist" %>
<html>
<head><title>Employee phone list</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p>ASP.NET user: <asp:Label id="lblASPLogin" runat="server" /></p>
<p>Windows account: <asp:Label id="lblWindowsLogin" runat="server" /> <asp:Label id="lblWindowsRole" runat="server" /></p>
<p>SQL login: <asp:Label id="lblSQLLogin" runat="server" /></p>
<asp:DataGrid id="grdPhoneList" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="ID" ReadOnly="True" />
<asp:BoundColumn DataField="FirstName" HeaderText="First name" />
<asp:BoundColumn DataField="LastName" HeaderText="Last name" />
<asp:BoundColumn DataField="Phone" HeaderText="Phone" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>

<%@ Page Inherits="formauth.phonelist" %>
<html>
<head><title>Employee phone list</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p>User: <asp:Label id="lblUserName" runat="server" /> Role: <asp:Label id="lblUserRole" runat="server" />
SQL login: <asp:Label id="lblSQLLogin" runat="server" /></p>
<asp:DataGrid id="grdPhoneList" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="ID" ReadOnly="True" />
<asp:BoundColumn DataField="FirstName" HeaderText="First name" />
<asp:BoundColumn DataField="LastName" HeaderText="Last name" />
<asp:BoundColumn DataField="Phone" HeaderText="Phone" />
</Columns>
</asp:DataGrid>
<p><asp:LinkButton id="hlSignout" runat="server">Sign out</asp:LinkButton></p>
</form>
</body>
</html>

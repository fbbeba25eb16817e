<%@ Page Inherits="formauth.Cdefault" %>
<html>
<head><title>Forms authentication</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="admin/phonelist.aspx">Employee phone list</asp:HyperLink>
</form>
</body>
</html>

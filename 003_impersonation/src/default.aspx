<%@ Page Inherits="impersonation.Cdefault" %>
<html>
<head><title>Impersonation</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="phonelist.aspx">Employee phone list</asp:HyperLink>
</form>
</body>
</html>

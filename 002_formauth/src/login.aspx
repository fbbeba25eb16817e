<%@ Page Inherits="formauth.login" %>
<html>
<head><title>Sign in</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p><asp:HyperLink id="hEmployees" runat="server" NavigateUrl="admin/phonelist.aspx">Employee phone list</asp:HyperLink></p>
<p>User name: <asp:TextBox id="txtUserName" runat="server" /></p>
<p>Password: <asp:TextBox id="txtPassword" runat="server" TextMode="Password" /></p>
<p><asp:CheckBox id="chkPersist" runat="server" Text="Remember me" /></p>
<p><asp:Button id="cmdSignIn" runat="server" Text="Sign in" /></p>
<p><asp:Label id="lblUser" runat="server" /> <asp:Label id="lblRole" runat="server" /> <asp:Label id="lblMessage" runat="server" /></p>
<p><asp:LinkButton id="hSignOut" runat="server">Sign out</asp:LinkButton></p>
</form>
</body>
</html>

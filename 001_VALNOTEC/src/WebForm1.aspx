<%@ Page Inherits="VALNOTEC.WebForm1" %>
<html>
<head><title>What this host allows</title></head>
<body>
<form id="Form1" method="post" runat="server">
<table>
<tr><td>Native call (PInvoke)</td><td><asp:Label id="lblPInvoke" runat="server" /></td></tr>
<tr><td>Root config file</td><td><asp:Label id="lblAccessRootConfig" runat="server" /></td></tr>
<tr><td>Local file</td><td><asp:Label id="lblAccessLocalFile" runat="server" /></td></tr>
<tr><td>SQL</td><td><asp:Label id="lblSQL" runat="server" /></td></tr>
<tr><td>Event log</td><td><asp:Label id="lblEventLog" runat="server" /></td></tr>
<tr><td>Isolated storage</td><td><asp:Label id="lblIsoStorage" runat="server" /></td></tr>
</table>
<asp:Button id="Button1" runat="server" Text="Check" />
</form>
</body>
</html>

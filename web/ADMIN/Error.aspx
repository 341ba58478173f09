<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="com.galrefen.WSBLog.ErrorPage" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title></head>
<body>
<h3><asp:Label id="LabelMessage" runat="server" /></h3>
<p><asp:Label id="LabelDescription" runat="server" /></p>
</body>
</html>

<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="com.galrefen.WSBLog.EditFile" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title></head>
<body>
<form id="edit" method="post" runat="server">
<input type="hidden" id="encoding" runat="server" />
<p><input type="text" id="path" size="60" runat="server" /></p>
<p><textarea id="txaContent" rows="25" cols="100" runat="server"></textarea></p>
<p><input type="submit" id="btnPost" runat="server" /></p>
</form>
</body>
</html>

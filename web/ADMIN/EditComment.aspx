<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="com.galrefen.WSBLog.EditComment" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title></head>
<body>
<form id="edit" method="post" runat="server">
<h3><asp:Label id="LabelTitle" runat="server" /></h3>
<input type="hidden" id="inpCommentID" runat="server" />
<input type="hidden" id="inpLogID" runat="server" />
<p><asp:Label id="LabelName" runat="server" />: <input type="text" id="inpName" runat="server" /></p>
<p><asp:Label id="LabelEmail" runat="server" />: <input type="text" id="inpEmail" runat="server" /></p>
<p><asp:Label id="LabelHomepage" runat="server" />: <input type="text" id="inpHomepage" runat="server" /></p>
<p><asp:Label id="LabelContent" runat="server" />:<br /><textarea id="inpArticle" rows="8" cols="60" runat="server"></textarea></p>
<p><input type="submit" id="btnPost" runat="server" /></p>
</form>
</body>
</html>

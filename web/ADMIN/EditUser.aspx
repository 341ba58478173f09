<%@ Page Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.EditUser" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title>
<script type="text/javascript" src="../SCRIPT/md5.js"></script>
<script type="text/javascript" src="../SCRIPT/common.js"></script>
</head>
<body>
<form id="edit" method="post" runat="server">
<input type="hidden" id="edtID" runat="server" />
<p><asp:Label id="LabelLevel" runat="server" />: <asp:DropDownList id="cmbUserLevel" runat="server" /></p>
<p><asp:Label id="LabelName" runat="server" />: <input type="text" id="edtName" runat="server" /></p>
<p><asp:Label id="LabelPassword" runat="server" />: <input type="password" id="edtPassword" runat="server" /></p>
<p><asp:Label id="LabelEmail" runat="server" />: <input type="text" id="edtEmail" runat="server" /></p>
<p><asp:Label id="LabelHomepage" runat="server" />: <input type="text" id="edtHomepage" runat="server" /></p>
<p><input type="submit" id="btnPost" runat="server" /></p>
</form>
</body>
</html>

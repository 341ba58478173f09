<%@ Page Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.EditCategory" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title></head>
<body>
<form id="edit" method="post" runat="server">
<input type="hidden" id="edtID" runat="server" />
<p><asp:Label id="LabelName" runat="server" />: <input type="text" id="edtName" runat="server" /></p>
<p><asp:Label id="LabelOrder" runat="server" />: <input type="text" id="edtOrder" runat="server" /></p>
<p><asp:Label id="LabelCode" runat="server" />: <input type="text" id="edtCode" runat="server" /></p>
<p><asp:Label id="LabelParentCategory" runat="server" />: <asp:DropDownList id="cmbParentCategory" runat="server" /></p>
<p><input type="submit" id="btnPost" runat="server" /></p>
</form>
</body>
</html>

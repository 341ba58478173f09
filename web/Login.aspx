<%@ Page Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.Login" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8"><title>Login</title>
<script src="SCRIPT/md5.js"></script><script src="SCRIPT/common.js"></script></head><body>
<form id="frmLogin" runat="server">
<h2><asp:Label id="LabelTitle" runat="server" /></h2>
<p><asp:Label id="LabelName" runat="server" /> <input type="text" id="edtUserName" runat="server" /></p>
<p><asp:Label id="LabelPassword" runat="server" /> <input type="password" id="edtPassword" runat="server" /></p>
<p><asp:Label id="LabelSave" runat="server" /> <asp:DropDownList id="cmbSave" runat="server" /></p>
<p><asp:Label id="LabelCheckCode" runat="server" /> <input type="text" id="edtCheckOut" runat="server" size="4" /> <% ExportValidcodeImage(); %></p>
<p><input type="submit" id="btnPost" runat="server" /></p>
</form>
</body></html>

<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="com.galrefen.WSBLog.EditArticle" %>
<%@ Register TagPrefix="x" Namespace="com.galrefen.WSBLog" Assembly="comgalrefenWSBLog" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title>
<script type="text/javascript" src="../SCRIPT/common.js"></script>
</head>
<body>
<form id="edit" method="post" runat="server">
<input type="hidden" id="edtID" runat="server" />
<input type="hidden" id="edtCateID" runat="server" />
<input type="hidden" id="edtAuthorID" runat="server" />
<input type="hidden" id="edtLevel" runat="server" />
<p><asp:Label id="LabelTitle" runat="server" />: <input type="text" id="edtTitle" size="60" runat="server" /></p>
<p><asp:Label id="LabelCategory" runat="server" />: <asp:DropDownList id="cmbCate" runat="server" />
<asp:Label id="LabelUser" runat="server" />: <asp:DropDownList id="cmbUser" runat="server" />
<asp:Label id="LabelArticleLevel" runat="server" />: <asp:DropDownList id="cmbArticleLevel" runat="server" /></p>
<p><asp:Label id="LabelPostTime" runat="server" />: <input type="text" id="edtYear" size="4" runat="server" />-<input type="text" id="edtMonth" size="2" runat="server" />-<input type="text" id="edtDay" size="2" runat="server" /> <input type="text" id="edtTime" size="8" runat="server" /></p>
<p><asp:Label id="LabelTags" runat="server" />: <input type="text" id="edtTag" size="40" runat="server" /> <x:TagsInputPannel id="TagsInputPannel1" runat="server" /></p>
<p><asp:Label id="LabelAlias" runat="server" />: <input type="text" id="edtAlias" runat="server" />.<asp:Label id="LabelFileType" runat="server" /></p>
<p><asp:PlaceHolder id="PlaceHolderToolbar" runat="server" /> <x:UploadFileDialog id="UploadFileDialog1" runat="server" /></p>
<p><asp:Label id="LabelContent" runat="server" />:<br /><textarea id="txaContent" rows="20" cols="80" runat="server"></textarea></p>
<asp:PlaceHolder id="PlaceHolderHtmlUbb" runat="server" />
<x:AutoSavePanel id="AutoSavePanel1" runat="server" />
<p><asp:Label id="LabelIntro" runat="server" />:<br /><textarea id="txaIntro" rows="5" cols="80" runat="server"></textarea></p>
<p><input type="submit" id="btnPost" runat="server" /> <asp:Label id="LabelMessage" runat="server" /></p>
<p><input type="text" id="edtTrackback" size="60" runat="server" /> <input type="submit" id="btnSend" runat="server" /></p>
</form>
</body>
</html>

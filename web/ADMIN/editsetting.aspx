<%@ Page Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.EditSetting" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title></head>
<body>
<form id="edit" method="post" runat="server">
<h3><%= TitleBasicSettings %></h3>
<table>
<tr><td><asp:Label id="Label2" runat="server" /></td><td><input type="text" id="edtZC_BLOG_HOST" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label3" runat="server" /></td><td><input type="text" id="edtZC_BLOG_NAME" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label4" runat="server" /></td><td><input type="text" id="edtZC_BLOG_SUB_NAME" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label5" runat="server" /></td><td><input type="text" id="edtZC_BLOG_TITLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label6" runat="server" /></td><td><input type="text" id="edtZC_BLOG_SUBTITLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label7" runat="server" /></td><td><input type="text" id="edtZC_BLOG_CSS" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label8" runat="server" /></td><td><input type="text" id="edtZC_BLOG_COPYRIGHT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label9" runat="server" /></td><td><input type="text" id="edtZC_BLOG_MASTER" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label11" runat="server" /></td><td><input type="text" id="edtZC_BLOG_CLSID" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label12" runat="server" /></td><td><input type="text" id="edtZC_TIME_ZONE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label13" runat="server" /></td><td><input type="text" id="edtZC_BLOG_LANGUAGE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label14" runat="server" /></td><td><input type="text" id="edtZC_STATIC_TYPE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="LabelBuildRealStaticFile" runat="server" /></td><td><input type="text" id="edtBuildRealStaticFile" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label15" runat="server" /></td><td><input type="text" id="edtZC_STATIC_DIRECTORY" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label16" runat="server" /></td><td><input type="text" id="edtZC_BLOG_VERSION" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label17" runat="server" /></td><td><input type="text" id="edtZC_BLOG_WEBEDIT" size="50" runat="server" /></td></tr>
</table>
<h3><%= TitleGlobalSettings %></h3>
<table>
<tr><td><asp:Label id="Label18" runat="server" /></td><td><input type="text" id="edtZC_REBUILD_FILE_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label19" runat="server" /></td><td><input type="text" id="edtZC_REBUILD_FILE_INTERVAL" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label20" runat="server" /></td><td><input type="text" id="edtZC_UPLOAD_FILETYPE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label21" runat="server" /></td><td><input type="text" id="edtZC_UPLOAD_FILESIZE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label22" runat="server" /></td><td><input type="text" id="edtZC_COMMENT_VERIFY_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label23" runat="server" /></td><td><input type="text" id="edtZC_IMAGE_WIDTH" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label24" runat="server" /></td><td><input type="text" id="edtZC_REGISTER_ENABLE" size="50" runat="server" /></td></tr>
</table>
<h3><%= TitlePageSettings %></h3>
<table>
<tr><td><asp:Label id="Label25" runat="server" /></td><td><input type="text" id="edtZC_HIDE_EMOTION" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label26" runat="server" /></td><td><input type="text" id="edtZC_COMMENT_MULTI_PAGE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label27" runat="server" /></td><td><input type="text" id="edtZC_COMMENT_MULTI_PAGESIZE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label28" runat="server" /></td><td><input type="text" id="edtZC_CONTENT_MIN" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label29" runat="server" /></td><td><input type="text" id="edtZC_COMMENT_STATIC_SHOW" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label30" runat="server" /></td><td><input type="text" id="edtZC_MSG_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label31" runat="server" /></td><td><input type="text" id="edtZC_ARCHIVE_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label32" runat="server" /></td><td><input type="text" id="edtZC_PREVIOUS_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label33" runat="server" /></td><td><input type="text" id="edtZC_DISPLAY_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label34" runat="server" /></td><td><input type="text" id="edtZC_DISPLAY_COUNT_LIST" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label35" runat="server" /></td><td><input type="text" id="edtZC_MANAGE_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label36" runat="server" /></td><td><input type="text" id="edtZC_RSS2_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label37" runat="server" /></td><td><input type="text" id="edtZC_SEARCH_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label38" runat="server" /></td><td><input type="text" id="edtZC_PAGEBAR_COUNT" size="50" runat="server" /></td></tr>
</table>
<h3><%= TitleUbbSettings %></h3>
<table>
<tr><td><asp:Label id="Label39" runat="server" /></td><td><input type="text" id="edtZC_UBB_LINK_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label40" runat="server" /></td><td><input type="text" id="edtZC_UBB_FONT_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label41" runat="server" /></td><td><input type="text" id="edtZC_UBB_CODE_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label42" runat="server" /></td><td><input type="text" id="edtZC_UBB_FACE_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label43" runat="server" /></td><td><input type="text" id="edtZC_UBB_IMAGE_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label44" runat="server" /></td><td><input type="text" id="edtZC_UBB_MEDIA_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label45" runat="server" /></td><td><input type="text" id="edtZC_UBB_FLASH_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label46" runat="server" /></td><td><input type="text" id="edtZC_UBB_TYPESET_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label47" runat="server" /></td><td><input type="text" id="edtZC_UBB_AUTOLINK_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label48" runat="server" /></td><td><input type="text" id="edtZC_UBB_AUTOKEY_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label49" runat="server" /></td><td><input type="text" id="edtZC_AUTO_NEWLINE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label50" runat="server" /></td><td><input type="text" id="edtZC_COMMENT_NOFOLLOW_ENABLE" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label51" runat="server" /></td><td><input type="text" id="edtZC_JAPAN_TO_HTML" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label52" runat="server" /></td><td><input type="text" id="edtZC_USE_NAVIGATE_ARTICLE" size="50" runat="server" /></td></tr>
</table>
<h3><%= TitleWapSettings %></h3>
<table>
<tr><td><asp:Label id="Label53" runat="server" Text="ZC_IE_DISPLAY_WAP" /></td><td><input type="text" id="edtZC_IE_DISPLAY_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label54" runat="server" Text="ZC_DISPLAY_COUNT_WAP" /></td><td><input type="text" id="edtZC_DISPLAY_COUNT_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label55" runat="server" Text="ZC_COMMENT_COUNT_WAP" /></td><td><input type="text" id="edtZC_COMMENT_COUNT_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label56" runat="server" Text="ZC_PAGEBAR_COUNT_WAP" /></td><td><input type="text" id="edtZC_PAGEBAR_COUNT_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label57" runat="server" Text="ZC_SINGLE_SIZE_WAP" /></td><td><input type="text" id="edtZC_SINGLE_SIZE_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label58" runat="server" Text="ZC_SINGLE_PAGEBAR_COUNT_WAP" /></td><td><input type="text" id="edtZC_SINGLE_PAGEBAR_COUNT_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label59" runat="server" Text="ZC_COMMENT_PAGEBAR_COUNT_WAP" /></td><td><input type="text" id="edtZC_COMMENT_PAGEBAR_COUNT_WAP" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label60" runat="server" Text="WapFileName" /></td><td><input type="text" id="edtWapFileName" size="50" runat="server" /></td></tr>
</table>
<h3><%= TitleStatisticsSettings %></h3>
<table>
<tr><td><asp:Label id="Label61" runat="server" /></td><td><input type="text" id="edtZC_FILE_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label62" runat="server" /></td><td><input type="text" id="edtZC_SHOW_LIST_FILE_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label63" runat="server" /></td><td><input type="text" id="edtZC_SHOW_SINGLE_FILE_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label64" runat="server" /></td><td><input type="text" id="edtZC_VIEW_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label65" runat="server" /></td><td><input type="text" id="edtZC_SHOW_LIST_VIEW_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label66" runat="server" /></td><td><input type="text" id="edtZC_SHOW_SINGLE_VIEW_COUNT" size="50" runat="server" /></td></tr>
<tr><td><asp:Label id="Label67" runat="server" /></td><td><input type="text" id="edtZC_WHOLE_COUNT" size="50" runat="server" /></td></tr>
</table>
<input type="text" id="edtZCBLOG_HOST" visible="false" runat="server" /><input type="text" id="Text1" visible="false" runat="server" />
<p><input type="submit" id="btnPost" runat="server" /> <asp:Label id="LabelMessage" runat="server" /></p>
</form>
</body>
</html>

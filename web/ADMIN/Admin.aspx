<%@ Page Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.Admin" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%= PageTitle %></title></head>
<body>
<p>
<a href="../Cmd.aspx?act=ArticleEdt"><%= Messages.MSG_NEW_ARTICLE %></a> |
<a href="../Cmd.aspx?act=ArticleMng"><%= Messages.MSG_MANAGE_ARTICLE %></a> |
<a href="../Cmd.aspx?act=CategoryMng"><%= Messages.MSG_MANAGE_CATEGORY %></a> |
<a href="../Cmd.aspx?act=CommentMng"><%= Messages.MSG_MANAGE_COMMENT %></a> |
<a href="../Cmd.aspx?act=TrackbackMng"><%= Messages.MSG_MANAGE_TRACKBACK %></a> |
<a href="../Cmd.aspx?act=UserMng"><%= Messages.MSG_MANAGE_USER %></a> |
<a href="../Cmd.aspx?act=TagMng"><%= Messages.MSG_MANAGE_TAGS %></a> |
<a href="../Cmd.aspx?act=FileMng"><%= Messages.MSG_MANAGE_ATTACHMENT %></a> |
<a href="../Cmd.aspx?act=SiteMng"><%= Messages.MSG_MANAGE_FILES %></a> |
<a href="../Cmd.aspx?act=SettingMng"><%= Messages.MSG_CONFIG_SETTINGS %></a> |
<a href="../Cmd.aspx?act=BlogReBuild"><%= Messages.MSG_REBUILD_INDEX %></a> |
<a href="../Cmd.aspx?act=vrs"><%= Messages.MSG_VIEW_PRIVILEGE %></a> |
<a href="../Cmd.aspx?act=logout"><%= Messages.MSG_LOGOUT %></a>
</p>
<% ExportManageContent(); %>
</body>
</html>

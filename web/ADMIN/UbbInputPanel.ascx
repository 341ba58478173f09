<%@ Control Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.UbbInputPanel" %>
<p>
<asp:Label id="LabelUbbCodes" runat="server" />:
<a href="#" onclick="InsertText('[b][/b]');return false;">[b]</a>
<a href="#" onclick="InsertText('[i][/i]');return false;">[i]</a>
<a href="#" onclick="InsertText('[u][/u]');return false;">[u]</a>
<a href="#" onclick="InsertText('[url][/url]');return false;">[url]</a>
<a href="#" onclick="InsertText('[img][/img]');return false;">[img]</a>
<a href="#" onclick="InsertText('[quote][/quote]');return false;">[quote]</a>
<a href="#" onclick="InsertText('[code][/code]');return false;">[code]</a>
<br />
<asp:Label id="LabelHtmlTags" runat="server" />:
<a href="#" onclick="InsertText('&lt;b&gt;&lt;/b&gt;');return false;">&lt;b&gt;</a>
<a href="#" onclick="InsertText('&lt;i&gt;&lt;/i&gt;');return false;">&lt;i&gt;</a>
<a href="#" onclick="InsertText('&lt;p&gt;&lt;/p&gt;');return false;">&lt;p&gt;</a>
<a href="#" onclick="InsertText('&lt;br /&gt;');return false;">&lt;br /&gt;</a>
</p>

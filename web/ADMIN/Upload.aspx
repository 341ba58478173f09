<%@ Page Language="C#" AutoEventWireup="false" Inherits="com.galrefen.WSBLog.Upload" %>

<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="com.galrefen.WSBLog.Cmd" %>

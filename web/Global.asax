<%@ Application Inherits="com.galrefen.WSBLog.Global" Language="C#" %>

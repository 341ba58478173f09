' Sends the browser to an error page by redirect, putting a numeric error id into the query
' string, plus the URL-encoded description when one is given. The shorter overload sends id 0.
Imports System.Web

Public Class ErrorHelper
    Public Shared Sub ShowError(ByVal id As Integer, ByVal description As String, ByVal errorPageUrl As String, ByVal context As HttpContext)
        Dim s As HttpServerUtility = context.Server
        Dim r As HttpResponse = context.Response
        ' Nothing omits the description parameter, while an empty string still adds it, empty.
        If description Is Nothing Then
            r.Redirect(errorPageUrl & "?errorid=" & id.ToString)
        Else
            r.Redirect(errorPageUrl & "?errorid=" & id.ToString & "&description=" & s.UrlEncode(description))
        End If
    End Sub

    Public Shared Sub ShowError(ByVal description As String, ByVal errorPageUrl As String, ByVal context As HttpContext)
        ShowError(0, description, errorPageUrl, context)
    End Sub


End Class

''' <summary>
''' Indexes into BlogMessages.ERROR_MESSAGES, for pages that name their errors.
''' </summary>
Public Enum ErrorType
    NoRights = 6
    SYSTEMERROR = 12
End Enum

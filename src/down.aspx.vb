' Counts a download of an uploaded file and redirects the browser to that file under the blog's
' upload folder, or writes ERROR! when no file matches the id.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class Down
    Inherits BlogPageBase

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此呼叫是 Web 窗體設計工具所需的。
        InitializeComponent()
    End Sub

    '注意: 以下預留位置宣告是 Web 窗體設計工具所必須的。
    '不要刪除或移動它。
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Buffer = True
        ' A query value that is not a number raises a conversion exception here, before any
        ' lookup.
        Dim fileId As Integer = CType(Request.QueryString("id"), Integer)
        Dim ub As TUploadFile = New TUploadFile
        Dim upMan As UploadFileManager = New UploadFileManager
        If (upMan.LoadInfoByID(fileId, ub) = True) Then
            ' Failures while counting are swallowed, so the redirect to the file still happens.
            Try
                upMan.IncreaseDownCount(fileId)
            Catch exp As Exception
            End Try
            Response.Redirect(Me.BlogRootUrl & "upload/" & ub.FileName)
            Response.End()
        Else
            Response.Write("ERROR!")
            Response.End()
        End If


    End Sub

End Class

''' <summary>
''' Gives a user with the EditFile right a text editor for files under the blog folder, and a way to
''' delete them. Every path from the request passes through resolveFilePath, which confines it to
''' BlogPath and returns an empty string when it escapes. Page_Load deletes the file when Del=true;
''' otherwise it loads the file into the textarea on the first request. btnPost_ServerClick writes
''' the textarea back. Both the delete and the save redirect to site management, showing the file's
''' folder.
''' </summary>
Public Class EditFile
    Inherits BlogPageBase

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '将用户代码放在此处以初始化页面
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckReference("")
        Dim strCommand As String = "EditFile"
        If CheckRights(strCommand) = False Then
            ShowError(ErrorType.NoRights)
        End If
        PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_ADMIN
        ' Deletion is handled before the postback test, so any request with Del=true acts on it; a
        ' delete that resolves a path redirects, and the rest of this method does not run.
        If Request.QueryString("Del") IsNot Nothing Then
            If Request.QueryString("Del").ToLower = "true" Then
                deleteFile()
            End If
        End If
        If Page.IsPostBack = False Then
            Dim path As String
            Dim content As String
            Dim filepath As String

            path = Request("path")
            content = ""
            filepath = resolveFilePath(path)
            ' The requested relative path is kept in a page field so the save handler resolves the
            ' same file again.
            Me.path.Value = path
            ' A missing file is not an error; the editor simply opens empty.
            If filepath.Length > 0 AndAlso IO.File.Exists(filepath) Then
                content = TextFileHelper.LoadFromFile(filepath)
            End If
            txaContent.Value = content
            btnPost.Value = Messages.MSG_POST
        End If
    End Sub

    Private Sub deleteFile()
        Dim filepath As String
        Dim path As String
        path = Request("path")
        filepath = resolveFilePath(path)
        If filepath.Length = 0 Then
            Exit Sub
        End If
        If IO.File.Exists(filepath) Then
            IO.File.Delete(filepath)
        End If
        Dim mgr As New PageFileManager(Me.BlogContext)
        ' The redirect returns to the folder that held the file, given as the relative form
        ' PageFileManager produces.
        filepath = IO.Path.GetDirectoryName(filepath)
        Dim strShowPath As String = mgr.GetRelativePath(filepath)
        Dim url As String = "Admin.aspx?act=SiteMng&showpath=yes&path=" & Server.UrlEncode(strShowPath)
        Response.Redirect(url)
    End Sub

    Private Sub btnPost_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim content As String
        Dim path As String
        Dim filepath As String

        path = Me.path.Value
        filepath = resolveFilePath(path)
        If filepath.Length = 0 Then
            Exit Sub
        End If

        content = txaContent.InnerText

        TextFileHelper.SaveToFile(filepath, content)

        Dim mgr As New PageFileManager(Me.BlogContext)
        filepath = IO.Path.GetDirectoryName(filepath)
        Dim strShowPath As String = mgr.GetRelativePath(filepath)
        Dim url As String = "Admin.aspx?act=SiteMng&showpath=yes&path=" & Server.UrlEncode(strShowPath)
        Response.Redirect(url)

    End Sub

    Private Function resolveFilePath(ByVal path As String) As String
        ' Combining with "." and calling GetFullPath gives BlogPath an absolute form. The trailing
        ' separator added below makes the prefix test match whole folder names: with a base of
        ' C:\blog\, a resolved C:\blog2\x fails the test instead of passing.
        Dim basePath As String = IO.Path.GetFullPath(IO.Path.Combine(BlogPath, "."))
        If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then
            basePath = basePath & IO.Path.DirectorySeparatorChar
        End If
        ' GetFullPath collapses .. segments before the check, so ..\web.config resolves above the
        ' base and is rejected; an absolute path replaces the base in Combine and is judged the
        ' same way.
        Dim filepath As String = IO.Path.GetFullPath(IO.Path.Combine(basePath, path))
        If Not filepath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            ShowError(ErrorType.NoRights)
            ' Callers treat the empty result as the signal to stop without touching any file.
            Return String.Empty
        End If
        Return filepath
    End Function

End Class

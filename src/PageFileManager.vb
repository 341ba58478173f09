Imports System
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Xml.Xsl

Public Class PageFileManager
    Inherits PageHandlerBase

    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub

    ''' <summary>
    ''' Lists one directory under BlogPath as an HTML table: a parent link, a link for each
    ''' subdirectory back to the same admin page, and for each file an edit link and a delete link.
    ''' The requested path is resolved relative to BlogPath and clamped inside it before any
    ''' directory is read.
    ''' </summary>
    Public Sub ExportSiteFileList(ByVal path As String)
        If path Is Nothing OrElse path.Trim() = "" Then
            path = "."
        End If
        ' A rooted path is replaced by "." rather than honored, so every request is interpreted
        ' beneath BlogPath.
        If System.IO.Path.IsPathRooted(path) Then
            path = "."
        End If
        Dim absolutepath As String
        If System.IO.Path.IsPathRooted(path) Then
            absolutepath = path
        Else
            absolutepath = System.IO.Path.Combine(BlogPath, path)
        End If
        Dim basePath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(BlogPath, "."))
        Dim basePrefix As String = basePath
        ' The trailing separator makes the prefix test match whole directory names: with base
        ' C:\blog, C:\blog\img passes but C:\blogs\x does not, since "C:\blog\" is not its prefix.
        If Not basePrefix.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            basePrefix = basePrefix & System.IO.Path.DirectorySeparatorChar
        End If
        Dim requestedPath As String = System.IO.Path.GetFullPath(absolutepath)
        ' GetFullPath has already collapsed any ".." segments, so a request like "img\..\.."
        ' resolves above the base, fails both case-insensitive tests, and the listing falls back
        ' to the base itself.
        If Not (String.Compare(requestedPath, basePath, True) = 0 OrElse _
                (requestedPath.Length >= basePrefix.Length AndAlso _
                 String.Compare(requestedPath, 0, basePrefix, 0, basePrefix.Length, True) = 0)) Then
            absolutepath = basePath
        End If

        Dim strCmd As String = "Admin.aspx?act=SiteMng&showpath=yes&"
        Dim strEditCmd As String = "EditFile.aspx?act=EditFile&"
        Dim strDelCmd As String = "EditFile.aspx?act=EditFile&Del=True&"
        Dim strEnterParent As String = Messages.MSG_GOTO_PARENT_DIRECTORY
        Dim strLastWriteTime As String = "Last Write Time"
        Dim strEdit As String = Messages.MSG_EDIT
        Dim strDel As String = Messages.MSG_DELETE
        Dim strFileSize As String = "File Size"

        Dim di As New DirectoryInfo(absolutepath)
        Dim dpar As DirectoryInfo = di.Parent

        Response.Write("<p>" & Messages.MSG_CURRENT_PATH & ":" & GetRelativePath(absolutepath) & "</p>")
        Response.Write("<table width=""90%"" border=""0"">")

        ' At the base directory the parent lies outside BlogPath, so GetRelativePath finds no
        ' match and yields ".", and the link leads back to the base.
        Response.Write("<tr height=18><td><font face='wingdings' color='#003366'>0</font>&nbsp;<a href='" & strCmd & "path=" & Server.UrlEncode(GetRelativePath(dpar.FullName)) & "'>" & strEnterParent & "</a>&nbsp;&nbsp;&nbsp;</td></tr>")

        Dim dsub As DirectoryInfo
        For Each dsub In di.GetDirectories()
            Response.Write("<tr height=18><td>")
            Response.Write("<font face='wingdings' color='#003366'>0</font>&nbsp;<a href='" & strCmd & "path=" & Server.UrlEncode(GetRelativePath(dsub.FullName)) & "'>" & dsub.Name & "</a>")
            Response.Write("</td></tr>")
        Next

        Dim fi As FileInfo
        For Each fi In di.GetFiles()
            ' The tooltip size is bytes divided by 1024, rounded with Math.Round's default
            ' round-to-even rule: 1536 bytes shows 2k, 2560 bytes also shows 2k, and anything
            ' under 512 bytes shows 0k.
            Response.Write("<tr height=18><td><font face='wingdings' color='#ff0000'>2</font>&nbsp;<a href=""javascript:;"" title='" & strLastWriteTime & ":" & fi.LastWriteTime.ToString() & " " & strFileSize & ":" & CType(Math.Round(fi.Length / 1024), Long) & "k'>" + fi.Name + "</a>&nbsp;&nbsp;")
            Response.Write("<a href=""" & strEditCmd & "path=" & Server.UrlEncode(GetRelativePath(fi.FullName)) & """  style='color:#666666'>" & strEdit & "</a>&nbsp;&nbsp;<a href=""" & strDelCmd & "path=" & Server.UrlEncode(fi.FullName) & """  style='color:#993333' onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);'>" & strDel & "</a>")
        Next

        Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Returns the text that follows BlogPath's full form inside the normalized path; when
    ''' BlogPath's full form does not occur in that path, the result stays ".".
    ''' </summary>
    Public Function GetRelativePath(ByVal fullpath As String) As String
        Dim relativePath As String = "."
        fullpath = System.IO.Path.GetFullPath(fullpath)
        Dim absolutepath As String
        absolutepath = System.IO.Path.GetFullPath(BlogPath)
        If fullpath.IndexOf(absolutepath) >= 0 Then
            ' Example: with BlogPath C:\blog\ and the path C:\blog\img\a.png, the result is
            ' "img\a.png".
            relativePath = fullpath.Substring(absolutepath.Length, fullpath.Length - absolutepath.Length)
        End If
        ' Only a leading forward slash is removed; any other leading character is kept as part of
        ' the result.
        If relativePath.Length >= 1 AndAlso relativePath.Substring(0, 1) = "/" Then
            relativePath = relativePath.Substring(1, relativePath.Length - 1)
        End If
        Return relativePath
    End Function
End Class

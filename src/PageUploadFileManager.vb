Imports System
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Xml.Xsl

''' <summary>
''' Admin handling of uploaded files: a paged listing with check, edit and delete links, and
''' deletion of both the record and the file in the upload folder under BlogPath.
''' </summary>
Friend Class PageUploadFileManager
    Inherits PageHandlerBase

#Region "Constructor"
    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub
#End Region

    ''' <summary>
    ''' Deletes the upload record first and the file on disk second. It returns True once the record
    ''' is gone, even if removing the file fails.
    ''' </summary>
    Public Function DelFile(ByVal intID As Integer, ByRef errMessage As String) As Boolean
        Dim ok As Boolean = False
        Dim oUploadFile As New TUploadFile
        Dim omng As New UploadFileManager

        Try
            ' A missing record, or a user who is neither the author nor Root, yields False with
            ' errMessage untouched.
            If omng.LoadInfoByID(intID, oUploadFile) Then
                If oUploadFile.AuthorID = CurrentUser.ID Or Me.Page.CheckRights("Root") Then
                    Dim deletedFile As TUploadFile
                    ' Del fills deletedFile through the ByRef argument, and its FileName is used
                    ' to find the file on disk.
                    If omng.Del(oUploadFile.ID, deletedFile) Then
                        ok = True
                        ' Errors while removing the disk file are swallowed, so the record
                        ' deletion still counts as success.
                        Try
                            If System.IO.File.Exists(System.IO.Path.Combine(BlogPath, "upload/" & deletedFile.FileName)) Then
                                System.IO.File.Delete(System.IO.Path.Combine(BlogPath, "upload/" & deletedFile.FileName))
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ' Only exceptions raised before the record is deleted reach this point, so ok is still
            ' False here.
            errMessage = ex.Message
        End Try
        Return ok
    End Function

    Public Function ExportFileList(ByVal intPage As Integer) As Boolean
        Dim strOptlink As String
        Response.Write("<table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"">")
        Response.Write("<tr>")
        Response.Write("<td>" & Messages.MSG_ID & "</td>")
        Response.Write("<td>" & Messages.MSG_USER & "</td>")
        Response.Write("<td>" & Messages.MSG_FILE_NAME & "</td>")
        Response.Write("<td>" & Messages.MSG_SIZE & "</td>")
        Response.Write("<td>" & Messages.MSG_UPLOAD_TIME & "</td>")
        Response.Write("<td>" & Messages.MSG_RELATED_LOG & "</td>")
        Response.Write("<td>" & Messages.MSG_DOWNLOAD_COUNT & "</td>")
        Response.Write("<td>" & Messages.MSG_CHECK & "</td>")
        Response.Write("<td>" & Messages.MSG_EDIT & "</td>")
        Response.Write("<td>" & Messages.MSG_DELETE & "</td>")
        Response.Write("</tr>")
        ' Pages below 1 become page 1. The Root check and the user's ID are passed to
        ' UploadFileManager, which chooses the rows.
        If intPage <= 0 Then intPage = 1
        Dim blnRoot As Boolean
        blnRoot = Page.CheckRights("Root")

        Dim intCount As Integer
        Dim intPageCount As Integer = Me.BlogConfig.MANAGE_COUNT
        Dim umng As New UploadFileManager
        ' intCount comes back through the ByRef argument and sets how many page links are written
        ' after the table.
        Dim fileList As TUploadFile() = umng.GetManagedUploadFiles(True, blnRoot, CurrentUser.ID, intPage, intPageCount, intCount)
        If Not (fileList Is Nothing) Then
            Dim fl As TUploadFile
            For Each fl In fileList
                Response.Write("<tr>")
                Response.Write("<td>" & fl.ID & "</td>")
                Response.Write("<td>" & Server.HtmlEncode(Users(fl.AuthorID).Name) & "</td>")
                Response.Write("<td><a href='" & Page.BlogRootUrl & "upload/" & Server.HtmlEncode(fl.FileName) & "' target='_blank'>" & Server.HtmlEncode(fl.FileName) & "</a></td>")
                Response.Write("<td>" & fl.FileSize & "KB</td>")
                Response.Write("<td>" & fl.PostTime.ToString("yyyy-MM-dd") & "</td>")
                Response.Write("<td>")

                If Not fl.Quote Is Nothing Then
                    If fl.Quote.Trim() <> "" Then
                        ' Quote holds article IDs in brackets separated by "||". For example,
                        ' "[12]||[34]" loses its brackets to become "12||34", which splits into
                        ' "12" and "34", and each is written as a link to that article.
                        Dim arlist As String() = Split(Replace(Replace(fl.Quote, "]", ""), "[", ""), "||")
                        Dim i As Integer
                        For i = 0 To arlist.Length() - 1
                            If Not (arlist(i) Is Nothing) Then
                                If arlist(i).Trim() <> "" Then
                                    ' Blank or non-numeric pieces are skipped, so a stray value
                                    ' produces no link rather than a conversion error from CInt.
                                    If IsNumeric(arlist(i)) Then
                                        Response.Write("<a href=""" & New PageUrlManager(BlogContext).GetArticleUrl(CInt(arlist(i))) & """ target=""_blank"">" & arlist(i) & "</a><br/>")
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                Response.Write("</td>")
                Response.Write("<td>" & fl.DownNum.ToString() & "</td>")
                ' The ID and the file name are URL-encoded because they travel as query values.
                Response.Write("<td><a href='" & Page.BlogRootUrl & "Cmd.aspx?act=FileFnd&amp;id=" & Server.UrlEncode(fl.ID.ToString()) & "&amp;file=" & Server.UrlEncode(fl.FileName) & "'>[" & Messages.MSG_CHECK & "]</a></td>")
                Response.Write("<td><a href='" & Page.BlogRootUrl & "Cmd.aspx?act=FileEdt&amp;id=" & Server.UrlEncode(fl.ID.ToString()) & "'>[" & Messages.MSG_EDIT & "]</a></td>")
                Response.Write("<td align=""center""><a href='" & Page.BlogRootUrl & "Cmd.aspx?act=FileDel&amp;id=" & Server.UrlEncode(fl.ID.ToString()) & "' onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);'>[" & Messages.MSG_DELETE & "]</a></td>")
                Response.Write("</tr>")
            Next
        End If
        Response.Write("</table>")
        Dim i2 As Integer
        ' One link is written for each value from 1 to intCount, so a count of zero leaves the
        ' page line empty.
        For i2 = 1 To intCount
            strOptlink = strOptlink & "<a href='../ADMIN/Admin.aspx?act=FileMng&amp;page=" & CType(i2, String) & "'>[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", i2.ToString()) & "]</a> "
        Next
        Response.Write("<hr/>" & Messages.MSG_PAGE & ": " & strOptlink)
        Return True
    End Function
End Class

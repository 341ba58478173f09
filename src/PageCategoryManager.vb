''' <summary>
''' Renders the admin category page and deletes categories. ExportCategoryList writes a form linking
''' to the new-category command. It then writes a table with one row per category from
''' CategoryManager.GetOrderedCategories, each row carrying a catalog link plus edit and delete
''' links into Cmd.aspx, and ends with a page bar. DelCategory asks CategoryManager.Del to remove
''' one category and reports a non-empty category through its ByRef message. Neither method keeps
''' state between calls.
''' </summary>
Friend Class PageCategoryManager

    Inherits PageHandlerBase

    Sub New(ByVal context As BlogPageContext)

        MyBase.New(context)

    End Sub

    Public Function ExportCategoryList(ByVal intPage As Integer) As Boolean

        Dim strHref As String
        Dim aryCategories As TCategory()
        Dim cm As CategoryManager
        Dim isSuccessed As Boolean
        Dim ic As Integer
        Dim intCp As Integer

        Response.Write("<form id=""edit"" method=""post"" action="""">")
        Response.Write("<p>" & Messages.MSG_ADD_NEW_CATEGORY & ": </p>")
        Response.Write("<p><a href=""" & Page.BlogRootUrl & "Cmd.aspx?act=CategoryEdt"">" & "[" & Messages.MSG_NEW_CATEGORY & "]</a></p>")
        Response.Write("</form>")

If intPage <= 0 Then
intPage = 1
End If

        Response.Write("<table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"">")
        Response.Write("<tr>" & "<td>" & Messages.MSG_ID & "</td>" & "<td>" & Messages.MSG_PARENT_CATEGORY & Messages.MSG_ID & "</td>" & "<td>" & Messages.MSG_NAME & "</td>" & "<td>" & Messages.MSG_ORDER & "</td>" & "<td>" & Messages.MSG_EXCERPT & "</td>" & "<td></td><td></td>" & "</tr>")

        cm = New CategoryManager()
        aryCategories = cm.GetOrderedCategories()

        ' When GetOrderedCategories returns Nothing, the table keeps only its header row.
        If Not IsNothing(aryCategories) Then
            For ic = 0 To aryCategories.Length - 1
                Response.Write("<tr>")
                Response.Write("<td>" & CStr(aryCategories(ic).ID) & "</td>")
                Response.Write("<td>" & CStr(aryCategories(ic).ParentID) & "</td>")
                Response.Write("<td><a href=""" & Page.BlogRootUrl & "Catalog.aspx?cate=" & CStr(aryCategories(ic).ID) & """  target=""_blank"">" & aryCategories(ic).Name & "</a></td>")
                Response.Write("<td>" & aryCategories(ic).Order & "</td>")
                Response.Write("<td>" & aryCategories(ic).Intro & "</td>")
                Response.Write("<td align=""center""><a href=""" & Page.BlogRootUrl & "Cmd.aspx?act=CategoryEdt&id=" & CStr(aryCategories(ic).ID) & """>" & "[" & Messages.MSG_EDIT & "]</a></td>")
                ' Cancelling the confirm dialog makes the handler return false, which stops the
                ' link from navigating to the delete command.
                Response.Write("<td align=""center""><a onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);' href=""" & Page.BlogRootUrl & "Cmd.aspx?act=CategoryDel&amp;id=" & CStr(aryCategories(ic).ID) & """>" & "[" & Messages.MSG_DELETE & "]</a></td>")
                Response.Write("</tr>")
            Next
        End If
        Response.Write("</table>")

        ' The range 1 To 1 gives exactly one link, to page 1. strHref starts as Nothing, which &=
        ' treats as an empty string.
        For intCp = 1 To 1
            strHref &= "<a href='../ADMIN/Admin.aspx?act=CategoryMng&amp;page=" & CStr(intCp) & "'>" & "[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", intCp.ToString) & "]</a> "
        Next

        Response.Write("<hr/>" & Messages.MSG_PAGE & ": " & strHref)

        isSuccessed = True

        Return isSuccessed
    End Function

    ''' <summary>
    ''' Returns True only when CategoryManager.Del returns True. A NotEmptyCategoryException yields
    ''' False and puts ERROR_MESSAGES(13) in errMessage. Any other exception propagates.
    ''' </summary>
    Public Function DelCategory(ByVal intID As Integer, ByRef errMessage As String) As Boolean
        Dim flag As Boolean
        Dim cm As New CategoryManager()

        Try
            If cm.Del(intID) Then
                flag = True
            End If

        Catch objError As NotEmptyCategoryException
            errMessage = Messages.ERROR_MESSAGES(13)
            flag = False
        End Try

        Return flag

    End Function


End Class

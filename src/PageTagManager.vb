Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Xsl

Public Class PageTagManager
    Inherits PageHandlerBase

    ' Constructor
    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub


    ' Export tag list
    Public Function ExportTagList(ByVal intPage As Integer) As Boolean
        Dim intIndex As Integer
        Dim strOptLinks As String = ""
        Response.Write("<form id=""edit"" method=""post"" action="""">")
        Response.Write("<p>" & Messages.MSG_ADD_NEW_TAG & ": </p>")
        Response.Write("<p><a href=""" + Page.BlogRootUrl + "Cmd.aspx?act=TagEdt"">[" & Messages.MSG_NEW_TAG & "]</a></p>")
        Response.Write("</form>")

        ' Page numbers below 1 are treated as the first page.
        If intPage <= 0 Then intPage = 1
        Dim tagList As TTag()
        Dim tagm As New TagManager
        Dim intPageCount As Integer = Me.BlogConfig.MANAGE_COUNT
        Dim totalCount As Integer '值将由调用返回
        ' totalCount is filled through the ByRef argument and sets how many page links the loop
        ' below writes.
        tagList = tagm.GetManagedTagList(intPage, intPageCount, totalCount)

        Response.Write("<table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"">")
        Response.Write("<tr><td width=""5%"">" + Messages.MSG_ID + "</td>" + _
                       "<td width=""25%"">" + Messages.MSG_NAME + "</td>" + _
                       "<td width=""40%"">" + Messages.MSG_EXCERPT + "</td>" + _
                       "<td width=""15%""></td>" + _
                       "<td width=""15%""></td></tr>")

        ' When the list is Nothing, the header row and the closing table tag are still written.
        If Not IsNothing(tagList) Then
            Dim index As Integer
            For index = 0 To tagList.Length - 1
                Response.Write("<tr>")
                Response.Write("<td>" & tagList(index).ID & "</td>")
                Response.Write("<td>" & tagList(index).Name & "</td>")
                Response.Write("<td>" & tagList(index).Intro & "</td>")
                Response.Write("<td align=""center""><a href=""" & Page.BlogRootUrl + "Cmd.aspx?act=TagEdt&id=" & tagList(index).ID & """>[" & Messages.MSG_EDIT & "]</a></td>")
                Response.Write("<td align=""center""><a onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);' href=""" & Page.BlogRootUrl + "Cmd.aspx?act=TagDel&amp;id=" & tagList(index).ID & """>[" & Messages.MSG_DELETE & "]</a></td>")
                Response.Write("</tr>")
            Next
        End If
        Response.Write("</table>")
        ' One link is written for each value from 1 to totalCount, so a count of zero leaves the
        ' page line empty. Each label is MSG_PAGE_NUMBER with "%s" replaced by the number.
        For intIndex = 1 To totalCount
            strOptLinks = strOptLinks & "<a href='../ADMIN/Admin.aspx?act=TagMng&amp;page=" & CType(intIndex, String) & "'>[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", intIndex.ToString()) & "]</a> "
        Next
        Response.Write("<hr/>" & Messages.MSG_PAGE & ": " & strOptLinks)
        ExportTagList = True
    End Function

    ' Del tag
    Public Function DelTag(ByVal intID As Integer) As Boolean
        Dim tgm As New TagManager
        If tgm.Del(intID) Then
            Return True
        End If
    End Function

End Class

Imports System
Imports System.Data
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Xml
Imports System.Xml.Xsl

Imports System.Net
Imports System.Text


''' <summary>
''' Handles trackbacks for the blog: the admin listing and deletion, receiving a trackback posted to
''' an article, and sending one to another site. Receiving and deleting both end by refreshing the
''' article's statistics and rebuilding the latest-trackbacks HTML through BlogBuilder.
''' </summary>
Friend Class PageTrackbackManager
    Inherits PageHandlerBase

#Region "Constructor"
    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub
#End Region

#Region " BuildHtml "
    ''' <summary>
    ''' for build html
    ''' </summary>
    Private Function BuildHtmlLatestTrackbacks() As Boolean
        Dim builder As New BlogBuilder(BlogContext)
        Return builder.BuildHtmlLatestTrackbacks()
    End Function
#End Region

    Public Function ExportTrackbackList(ByVal intPage As Integer) As Boolean
        If intPage <= 0 Then intPage = 1
        Dim strOptLinks As String

        Dim trackbacks As TTrackback()
        Dim rights As Boolean

        ' The Root check and the user's ID are both passed on, and TrackbackManager decides from
        ' them which trackbacks are listed.
        rights = Page.CheckRights("Root")

        Response.Write("<table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"">")
        Response.Write("<tr><td>" & Messages.MSG_ID & "</td><td>" & Messages.MSG_TRACKBACK & "</td><td>" & Messages.MSG_TITLE & "</td><td>" & Messages.MSG_CONTENT & "</td><td></td></tr>")

        Dim tbnm As New TrackbackManager
        Dim intCount As Integer
        ' intCount comes back through the ByRef argument and sets how many page links follow the
        ' table.
        trackbacks = tbnm.GetManagedTrackbacks(rights, CurrentUser.ID, intPage, BlogConfig.MANAGE_COUNT, intCount)
        Dim tb As TTrackback
        If Not (trackbacks Is Nothing) Then
            For Each tb In trackbacks
                Response.Write("<tr>")
                Response.Write("<td>" & tb.ID & "</td>")
                ' The texts were HTML-encoded when the trackback was posted.
                Response.Write("<td><a title=""" & tb.Title & """ target=""_blank"" href=""" & tb.Url & """>" & tb.Blog & "</a></td>")
                Response.Write("<td><a href=""" & Page.BlogRootUrl & "View.aspx?id=" & tb.LogID & "#tb" & tb.ID & """ target=""_blank"">" & tb.Title & "</a></td>")
                ' The stored excerpt is decoded before it is cut, so the 18-character limit counts
                ' visible characters and never splits an entity ("&lt;" counts as one character).
                ' The cut text is encoded again before output.
                Dim excerpt As String = Server.HtmlDecode(tb.Excerpt)
                If excerpt.Length > 18 Then
                    Response.Write("<td>" & Server.HtmlEncode(excerpt.Substring(0, 18) + "...") & "</td>")
                Else
                    Response.Write("<td>" & Server.HtmlEncode(excerpt) & "</td>")
                End If
                Response.Write("<td align=""center""><a href=""" & Page.BlogRootUrl & "Cmd.aspx?act=TrackbackDel&id=" & tb.ID & "&log_id=" & tb.LogID & """ onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);'>[" & Messages.MSG_DELETE & "]</a></td>")
                Response.Write("</tr>")
            Next
        End If
        Response.Write("</table>")

        strOptLinks = ""
        Dim i As Integer
        ' One link is written for each value from 1 to intCount, and each label is MSG_PAGE_NUMBER
        ' with "%s" replaced by the number.
        For i = 1 To intCount
            strOptLinks = strOptLinks & "<a href='../ADMIN/Admin.aspx?act=TrackbackMng&amp;page=" & CType(i, String) & "'>[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", i.ToString()) & "]</a> "
        Next

        Response.Write("<hr/>" & Messages.MSG_PAGE & ": " & strOptLinks)
        ExportTrackbackList = True
    End Function

    ''' <summary>
    ''' Builds a trackback for article intID from the form fields url, title, blog_name and excerpt,
    ''' and stamps it with the current time. The article's statistics and the latest-trackbacks page
    ''' are refreshed only when storing succeeds and the article loads.
    ''' </summary>
    Public Function PostTrackback(ByVal intID As Integer) As Boolean
        'Get Form Data
        Dim tb As New TTrackback
        tb.LogID = intID
        tb.Url = Request.Form("url")
        tb.Title = Request.Form("title")
        tb.Blog = Request.Form("blog_name")
        tb.Excerpt = Request.Form("excerpt")
        tb.PostTime = Now

        Dim pa As New PageArticle(BlogContext)

        ' AndAlso keeps the article lookup from running when storing fails; post has already
        ' written the XML answer in either case.
        If Me.post(tb) AndAlso pa.LoadInfoByID(tb.LogID) Then
            pa.Statistic()
            BuildHtmlLatestTrackbacks()
            Return True
        End If
        tb = Nothing
        Return False
    End Function

    ''' <summary>
    ''' HTML-encodes the four text fields, records the client address and user agent, and hands the
    ''' trackback to TrackbackManager with the configured length limits. The XML answer carries
    ''' "succeed" on success or the manager's message otherwise.
    ''' </summary>
    Private Function post(ByVal tb As TTrackback) As Boolean
        tb.Blog = Server.HtmlEncode(tb.Blog)
        tb.Title = Server.HtmlEncode(tb.Title)
        tb.Excerpt = Server.HtmlEncode(tb.Excerpt)
        tb.Url = Server.HtmlEncode(tb.Url)
        tb.IP = Request.ServerVariables("REMOTE_ADDR")
        tb.Agent = Request.ServerVariables("HTTP_USER_AGENT")

        Dim errMsg As String
        Dim tbm As New TrackbackManager
        If tbm.Post(tb, errMsg, Me.BlogConfig.HOMEPAGE_MAX, Me.BlogConfig.EMAIL_MAX, Me.BlogConfig.TB_EXCERPT_MAX) Then
            ReturnTbXML("succeed")
            Return True
        Else
            ' This branch has no explicit Return, so the result is VB's default False.
            ReturnTbXML(errMsg)
        End If
    End Function

    ''' <summary>
    ''' Deletion runs in order: the trackback must load, its article must load, and the current user
    ''' must be the article's author or hold Root; only then is the record removed. errMessage is
    ''' set for the first three failures, while a failed Del returns False and leaves errMessage
    ''' untouched.
    ''' </summary>
    Public Function DelTrackback(ByVal intId As Integer, ByVal intLogId As Integer, ByRef errMessage As String) As Boolean
        Dim otbmng As New TrackbackManager

        Dim otb As TTrackback
        If Not otbmng.LoadInfoByID(intId, otb) Then
            errMessage = Messages.ERROR_MESSAGES(19)
            Return False
        End If
        Dim owl As New PageArticle(BlogContext)
        If owl.LoadInfoByID(otb.LogID) Then
            If Not (owl.AuthorID = CurrentUser.ID Or Page.CheckRights("Root")) Then
                errMessage = Me.Messages.ERROR_MESSAGES(ErrorType.NoRights)
                Return False
            End If
        Else
            errMessage = Messages.ERROR_MESSAGES(9)
            Return False
        End If

        If Not otbmng.Del(intId) Then
            Return False
        End If

        ' The refresh runs after the delete so that the counts and the generated page reflect the
        ' removal.
        owl.Statistic()
        BuildHtmlLatestTrackbacks()
        Return True
    End Function

    ''' <summary>
    ''' Loads the article and sends its URL, its title, the blog name and the first 250 characters
    ''' of its HTML content to trackbackUrl. A missing article sets errMessage, while a failed send
    ''' returns False without setting it.
    ''' </summary>
    Public Function SendTrackback(ByVal articleId As Integer, ByVal trackbackUrl As String, ByRef errMessage As String) As Boolean

        Dim tb As New TTrackback
        Dim owl As New PageArticle(BlogContext)
        If owl.LoadInfoByID(articleId) Then
            tb.Url = owl.Url
            tb.Title = owl.Title
            tb.Blog = BlogConfig.BlogName
            tb.Excerpt = Left(owl.HtmlContent, 250)
        Else
            errMessage = Messages.ERROR_MESSAGES(9)
            Return False
        End If
        If Send(trackbackUrl, tb) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 返回XML数据
    ''' </summary>
    Private Sub ReturnTbXML(ByVal strMsg As String)
        Dim str As String = ""
        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & _
        "<response>" & _
        "<error>%e</error>" & _
        "<message>%m</message>" & _
        "</response>"
        ' The texts "undiscovered", "repetition", "invalid parameter" and "none data" give error
        ' 1. Any other text, "succeed" included, gives error 0, and the text itself always fills
        ' the message element.
        If strMsg = "undiscovered" Then
            str = Replace(str, "%e", "1")
            str = Replace(str, "%m", strMsg)
        ElseIf strMsg = "repetition" Then
            str = Replace(str, "%e", "1")
            str = Replace(str, "%m", strMsg)
        ElseIf strMsg = "invalid parameter" Then
            str = Replace(str, "%e", "1")
            str = Replace(str, "%m", strMsg)
        ElseIf strMsg = "none data" Then
            str = Replace(str, "%e", "1")
            str = Replace(str, "%m", strMsg)
        Else
            str = Replace(str, "%e", "0")
            str = Replace(str, "%m", strMsg)
        End If
        Response.ContentType = "text/xml"
        Response.Clear()
        Response.Write(str)
    End Sub

    ''' <summary>
    ''' Posts the trackback as URL-encoded form data and returns whether the far end accepted it.
    ''' </summary>
    Private Function Send(ByVal strAddress As String, ByVal tb As TTrackback) As Boolean
        Dim byData As Byte()
        Dim strData As String
        Dim strm As Stream
        Dim ecode As New ASCIIEncoding
        Dim hps As HttpWebRequest
        strData = "title=" + Server.UrlEncode(tb.Title) _
        + "&url=" + Server.UrlEncode(tb.Url) _
        + "&excerpt=" + Server.UrlEncode(tb.Excerpt) _
        + "&blog_name=" + Server.UrlEncode(tb.Blog)
        ' UrlEncode output is plain ASCII, so the byte count equals the string length and matches
        ' ContentLength.
        byData = ecode.GetBytes(strData)

        Dim wrq As WebRequest = WebRequest.Create(strAddress)
        ' An address whose scheme does not produce an HttpWebRequest is never sent and ends in
        ' False.
        If TypeOf wrq Is HttpWebRequest Then
            hps = CType(wrq, HttpWebRequest)
            hps.KeepAlive = False
            hps.Method = "POST"
            hps.ContentType = "application/x-www-form-urlencoded"
            hps.ContentLength = byData.Length
            ' The far end answers <error>0</error> when it took the trackback; a refusal, an
            ' error status or a lost connection is a failed send.
            Try
                strm = hps.GetRequestStream()
                Try
                    strm.Write(byData, 0, byData.Length)
                Finally
                    ' Closing the request stream in Finally completes the body before the response
                    ' is requested.
                    strm.Close()
                End Try
                Using answer As WebResponse = hps.GetResponse(), reader As New StreamReader(answer.GetResponseStream())
                    Return InStr(reader.ReadToEnd(), "<error>0</error>") > 0
                End Using
            Catch ex As WebException
                Return False
            End Try
        End If

        Return False
    End Function
End Class

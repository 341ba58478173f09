Imports System.IO

''' <summary>The visitor's pages, driven over HTTP as a browser asks for them.</summary>
<Collection("blog")>
Public Class PublicTests
    ''' <summary>
    ''' Every test in the "blog" collection uses this one running server and its database. Each test
    ''' therefore makes its own categories and articles and looks only for their IDs and titles.
    ''' </summary>
    Private ReadOnly blog As BlogServer

    Public Sub New(ByVal blog As BlogServer)
        Me.blog = blog
    End Sub

    <Fact>
    Public Sub HomePageListsTheNewestArticleInNormalAndListMode()
        ' The new ID goes into the expected links as /post/<id>.aspx.
        Dim id As Integer = blog.NewArticle("Front page news", "x")
        ' The pages cached under the current index were built before this article.
        For Each cached As String In Directory.GetFiles(Path.Combine(blog.Root, "CACHE"), "*_default_*")
            File.Delete(cached)
        Next
        Dim client = blog.Client()
        ' Normal mode shows each title as a linked h3 heading.
        Assert.Contains("<h3><a href=""/post/" & id & ".aspx"">Front page news</a></h3>", client.Text("Default.aspx"))
        ' act=p is list mode, where the same link sits in a paragraph.
        Assert.Contains("<p><a href=""/post/" & id & ".aspx"">Front page news</a>", client.Text("Default.aspx?act=p"))
    End Sub

    <Fact>
    Public Sub ArticlePageShowsContentCommentNeighboursAndTheCommentForm()
        Dim cate As Integer = blog.NewCategory("read")
        Dim before As Integer = blog.NewArticle("Before", "b", cate)
        ' The markup must come out as HTML. [b] becomes a b element, and each
        ' [IMG_RIGHT=...,text]file[/IMG_RIGHT] becomes an img with the file as src and the text
        ' after the comma as alt.
        Dim id As Integer = blog.NewArticle("Read me", "The [b]body[/b] [IMG_RIGHT=9,one]1.png[/IMG_RIGHT] and [IMG_RIGHT=9,two]2.png[/IMG_RIGHT]", cate)
        Dim after As Integer = blog.NewArticle("After", "a", cate)
        ' The comment is stored straight into the table, so the page is checked without going
        ' through the comment form.
        blog.Exec("INSERT INTO blog_Comment (log_ID, comm_AuthorID, comm_Author, comm_Content, comm_Email, comm_HomePage, comm_PostTime) VALUES (@p0, 0, 'reader', 'Well said', 'r@example.com', '', '2026-12-02 10:00:00')", id)
        Dim client = blog.Client()
        ' The query-string URL and the /post/ URL must both render the full article page.
        For Each page As String In {"View.aspx?id=" & id, "post/" & id & ".aspx"}
            Dim html As String = client.Text(page)
            Assert.Contains("The <b>body</b>", html)
            Assert.Matches("src=""1.png"" alt=""one"".* and <img .*src=""2.png"" alt=""two""", html)
            Assert.Contains("Well said", html)
            ' The article stored just before it in the same category gets the « link, and the one
            ' stored just after it gets the » link.
            Assert.Contains("<a href=""/post/" & before & ".aspx"">&laquo; Before</a>", html)
            Assert.Contains("<a href=""/post/" & after & ".aspx"">After &raquo;</a>", html)
            ' The form posts to Cmd.aspx?act=cmt and carries the article ID in its hidden inpID
            ' field.
            Assert.Contains("action=""/Cmd.aspx?act=cmt""", html)
            Assert.Contains("name=""inpID"" value=""" & id & """", html)
        Next
        ' Comments can also be fetched on their own with act=ViewComments.
        Assert.Contains("Well said", client.Text("View.aspx?act=ViewComments&logid=" & id))
    End Sub

    <Fact>
    Public Sub DraftsAndHiddenArticlesAreRefusedToGuests()
        Dim client = blog.Client()
        ' A guest asking for a level-1 article is redirected to error 9. The test reads the
        ' Location header because the client follows no redirect.
        Assert.EndsWith("ADMIN/Error.aspx?errorid=9", client.Location("View.aspx?id=" & blog.NewArticle("Draft", "d", level:=1)))
        Dim hidden As Integer = blog.NewArticle("Hidden", "h", level:=2)
        ' Level 2 sends a guest to error 6, while the administrator's client, with its login
        ' cookies, gets the article.
        Assert.EndsWith("ADMIN/Error.aspx?errorid=6", client.Location("post/" & hidden & ".aspx"))
        Assert.Contains("<h2>Hidden</h2>", blog.Admin().Text("post/" & hidden & ".aspx"))
    End Sub

    <Fact>
    Public Sub CatalogListsOnlyTheMatchingArticles()
        Dim cate As Integer = blog.NewCategory("shelf")
        blog.NewArticle("On the shelf", "s", cate, "2011-05-03 10:00:00")
        Dim other As Integer = blog.NewArticle("Elsewhere", "e", blog.NewCategory("other"), "2011-06-03 10:00:00")
        Dim tag As Integer = blog.Insert("INSERT INTO blog_Tag (tag_Name, tag_Intro, tag_Order, tag_Count) VALUES ('labelled', '', 0, 1)")
        blog.Exec("INSERT INTO blog_TagArticle (tag_ID, tag_Name, log_ID, log_Title) VALUES (@p0, 'labelled', @p1, 'Elsewhere')", tag, other)
        Dim client = blog.Client()
        ' Each row holds a URL, a title that must be listed and a title that must not be. The date
        ' filter takes the month without a leading zero, and both tag and tags select by tag name.
        For Each pair As String() In {({"Catalog.aspx?cate=" & cate, "On the shelf", "Elsewhere"}), ({"Catalog.aspx?date=2011-5", "On the shelf", "Elsewhere"}),
                                      ({"Catalog.aspx?tags=labelled", "Elsewhere", "On the shelf"}), ({"Catalog.aspx?tag=labelled", "Elsewhere", "On the shelf"})}
            Dim html As String = client.Text(pair(0))
            Assert.Contains(pair(1) & "</a></h3>", html)
            Assert.DoesNotContain(pair(2) & "</a></h3>", html)
        Next
        ' A category that is not a number is redirected to error 3.
        Assert.EndsWith("ADMIN/Error.aspx?errorid=3", client.Location("Catalog.aspx?cate=abc"))
    End Sub

    <Fact>
    Public Sub SearchMarksAWordOfTheContent()
        blog.NewArticle("Plain title", "a rare quokka appears")
        Dim html As String = blog.Client().Text("Search.aspx?q=quokka")
        Assert.Contains("Plain title</a></h3>", html)
        ' Where the search word appears in the content, it is wrapped in a bold, coloured element.
        Assert.Contains("<b style='color:#FF6347'>quokka</b>", html)
    End Sub

    <Fact>
    Public Sub CategoryFeedListsItsArticle()
        Dim cate As Integer = blog.NewCategory("fed")
        blog.NewArticle("Fed article", "f", cate)
        ' The article's title appears as a feed item title.
        Assert.Contains("<title>Fed article</title>", blog.Client().Text("Rss.aspx?cate=" & cate))
    End Sub

    <Fact>
    Public Sub ValidcodeAnswersAGif()
        Dim client = blog.Client()
        ' Viewing an article first gives this client's session a code under the name commentvalid,
        ' which Validcode.aspx then draws.
        client.Text("View.aspx?id=" & blog.NewArticle("Coded", "c"))
        Dim answer = client.GetAsync("Validcode.aspx?name=commentvalid").Result
        Assert.Equal("image/gif", answer.Content.Headers.ContentType.MediaType)
        ' The first four bytes are checked against the GIF signature.
        Assert.Equal("GIF8", System.Text.Encoding.ASCII.GetString(answer.Content.ReadAsByteArrayAsync().Result, 0, 4))
        ' a session that has expired has no code to draw
        Assert.Equal(Net.HttpStatusCode.OK, blog.Client().GetAsync("Validcode.aspx?name=commentvalid").Result.StatusCode)
    End Sub

    <Fact>
    Public Sub LoginPageLogsInWithTheCodeShownAndRefusesAnotherCode()
        Dim client = blog.Admin()
        Dim page As String = client.Text("Login.aspx")
        ' The code is read through the same client, so it is the one the login page stored in that
        ' client's session.
        Dim code As String = client.ShownCode("loginvalid")
        ' Builds the login post from the page's __VIEWSTATE and __EVENTVALIDATION values and
        ' returns the redirect target. The password box stays empty while the sending client
        ' carries the cookies set by Admin().
        Dim submit = Function(checkCode As String, sender As Net.Http.HttpClient) sender.Post("Login.aspx", "__VIEWSTATE", Hidden(page, "__VIEWSTATE"),
            "__EVENTVALIDATION", Hidden(page, "__EVENTVALIDATION"), "edtUserName", "admin", "edtPassword", "", "cmbSave", "",
            "edtCheckOut", checkCode, "btnPost", "login").Headers.Location.ToString()
        ' The right code leads to the admin command page.
        Assert.EndsWith("Cmd.aspx?act=admin", submit(code, client))
        ' Any other code gives error 8.
        Assert.Contains("ADMIN/Error.aspx?errorid=8", submit("x", client))
        ' a browser whose session has expired
        Assert.Contains("ADMIN/Error.aspx?errorid=8", submit(code, blog.Admin()))
        ' the database holds every password hash that the login cookie carries; neither it nor bin/ is served
        For Each hidden As String In {"App_Data/blog.db", "bin/comgalrefenWSBLog.dll"}
            ' Both paths must answer 404.
            Assert.Equal(Net.HttpStatusCode.NotFound, client.GetAsync(hidden).Result.StatusCode)
        Next
    End Sub

    Private Shared Function Hidden(ByVal page As String, ByVal name As String) As String
        ' Pulls the value attribute of the element with that id; when no such element matches, the
        ' result is an empty string.
        Return System.Text.RegularExpressions.Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub DownRedirectsToTheFileAndCountsOrAnswersError()
        ' The file is written into the server copy's upload folder before its row points to it.
        File.WriteAllText(Path.Combine(blog.Root, "upload/fetch-me.txt"), "data")
        Dim id As Integer = blog.Insert("INSERT INTO blog_Upload (ul_AuthorID, ul_FileSize, ul_FileName, ul_PostTime, ul_Quote, ul_DownNum) VALUES (1, 4, 'fetch-me.txt', '2026-12-01 10:00:00', '', 0)")
        Dim client = blog.Client()
        Assert.EndsWith("/upload/fetch-me.txt", client.Location("Down.aspx?id=" & id))
        ' One redirect raises the download count from 0 to 1, and SQLite hands the count back as a
        ' Long.
        Assert.Equal(1L, blog.Exec("SELECT ul_DownNum FROM blog_Upload WHERE ul_ID=@p0", id))
        ' An unknown ID answers a plain error text instead of a redirect.
        Assert.Equal("ERROR!", client.Text("Down.aspx?id=999999"))
    End Sub

    <Fact>
    Public Sub JSHelperWritesTheMonthCalendarWithItsArticle()
        Dim id As Integer = blog.NewArticle("Calendar day", "c", posted:="2012-02-10 10:00:00")
        ' Asks for the February calendar, with 1 as the day part of the date.
        Dim script As String = blog.Client().Text("JSHelper.aspx?date=2012-2-1")
        Assert.StartsWith("document.write(""", script)
        ' The output is JavaScript, so inside the string the slashes come escaped as \/ and the
        ' quote as \". Day 10 links to the article posted that day.
        Assert.Contains("\/post\/" & id & ".aspx\"">10<", script)
    End Sub
End Class

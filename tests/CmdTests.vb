Imports System.IO

''' <summary>The acts of Cmd.aspx, driven over HTTP as the blog's forms and links send them.</summary>
<Collection("blog")>
Public Class CmdTests
    ''' <summary>
    ''' This server is shared with the other "blog" collection classes, so files written here, such
    ''' as blogconfig.xml, are seen by them too.
    ''' </summary>
    Private ReadOnly blog As BlogServer

    Public Sub New(ByVal blog As BlogServer)
        Me.blog = blog
    End Sub

    ''' <summary>
    ''' Posts the public comment form and returns the body, a short code such as OK, same, inpVerify
    ''' or LoginFailed. A non-empty pass turns chkLogin on and is sent as the login password.
    ''' </summary>
    Private Function Comment(ByVal client As Net.Http.HttpClient, ByVal id As Integer, ByVal text As String, Optional ByVal verify As String = "", Optional ByVal pass As String = "") As String
        Return client.Post("Cmd.aspx?act=cmt", "ID", "0", "inpID", id.ToString(), "inpName", "visitor", "inpArticle", text,
                           "inpEmail", "v@example.com", "inpHomepage", "", "inpVerify", verify, "chkLogin", If(pass = "", "0", "1"), "chkReg", "0", "inpPass", pass).Content.ReadAsStringAsync().Result
    End Function

    Private Sub SetVerify(ByVal enabled As Boolean)
        ' Replaces the whole blogconfig.xml with only COMMENT_VERIFY_ENABLE, so any setting
        ' written earlier, such as a saved title, is gone afterwards.
        File.WriteAllText(Path.Combine(blog.Root, "blogconfig.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><BlogConfiguration><COMMENT_VERIFY_ENABLE>" & enabled.ToString().ToLower() & "</COMMENT_VERIFY_ENABLE></BlogConfiguration>")
        ' Returns only after more than a second has passed since the write.
        Threading.Thread.Sleep(1100)
    End Sub

    <Fact>
    Public Sub GuestCommentIsStoredShownAndRefusedTwiceOrWithAWrongCode()
        Dim id As Integer = blog.NewArticle("Commented")
        Dim client = blog.Client()
        SetVerify(False)
        ' The finally turns verification back on even when an assert fails, leaving the server in
        ' the state that the rest of this test needs.
        Try
            ' The article ID makes the text unique on the shared server. Sending the same text
            ' again answers "same" and does not store it twice, as the count of 1 below shows.
            Assert.Equal("OK", Comment(client, id, "A kind word " & id))
            Assert.Equal("same", Comment(client, id, "A kind word " & id))
            Assert.Contains("A kind word " & id, client.Text("View.aspx?id=" & id))
            ' A new comment is also written into the INCLUDE/comments.asp fragment.
            Assert.Contains("A kind word " & id, File.ReadAllText(Path.Combine(blog.Root, "INCLUDE/comments.asp")))
            Assert.Equal(1L, blog.Exec("SELECT log_CommNums FROM blog_Article WHERE log_ID=@p0", id))
        Finally
            SetVerify(True)
        End Try
        ' Viewing the article first shows this client a verification code, before the wrong-code
        ' attempt.
        client.Text("View.aspx?id=" & id)
        Assert.Equal("inpVerify", Comment(client, id, "Wrong code", "0000"))
        ' a failed login spends the code that was shown
        Dim code As String = client.ShownCode("commentvalid")
        Assert.Equal("LoginFailed", Comment(client, id, "Logged in", code, Md5Hex("not mine")))
        ' Reusing that same code after the failed login is now refused as a wrong code.
        Assert.Equal("inpVerify", Comment(client, id, "Logged in", code, Md5Hex("not mine")))
    End Sub

    <Fact>
    Public Sub TrackbackIsStoredOnceAndCommentsHaveAFeed()
        Dim id As Integer = blog.NewArticle("Tracked")
        Dim client = blog.Client()
        ' Trackback form fields as name/value pairs, posted twice unchanged.
        Dim ping As String() = {"url", "http://example.com/a", "title", "A", "blog_name", "Far", "excerpt", "about it"}
        Assert.Contains("<error>0</error>", client.Post("Cmd.aspx?act=tb&id=" & id, ping).Content.ReadAsStringAsync().Result)
        ' The second identical ping is refused as a repetition, and only one row remains.
        Assert.Contains("repetition", client.Post("Cmd.aspx?act=tb&id=" & id, ping).Content.ReadAsStringAsync().Result)
        Assert.Equal(1L, blog.Exec("SELECT COUNT(*) FROM blog_TrackBack WHERE log_ID=@p0", id))
        ' The comment is inserted directly, together with log_CommNums=1, as a posted comment
        ' would leave it.
        blog.Exec("INSERT INTO blog_Comment (log_ID, comm_AuthorID, comm_Author, comm_Content, comm_Email, comm_PostTime) VALUES (@p0, 0, 'reader', 'Feed me', 'r@example.com', '2026-12-02 10:00:00'); UPDATE blog_Article SET log_CommNums=1 WHERE log_ID=@p0", id)
        Assert.Contains("Feed me", client.Text("Cmd.aspx?act=rss&id=" & id))
    End Sub

    <Fact>
    Public Sub AdminActsNeedRights()
        Assert.EndsWith("ADMIN/Error.aspx?errorid=6", blog.Client().Location("Cmd.aspx?act=ArticleDel&id=1"))
    End Sub

    <Fact>
    Public Sub DeleteArticleTakesItsCommentsAndTagLinks()
        Dim id As Integer = blog.NewArticle("Doomed")
        blog.Exec("INSERT INTO blog_Comment (log_ID, comm_Author, comm_Content) VALUES (@p0, 'x', 'y'); INSERT INTO blog_TagArticle (tag_ID, log_ID) VALUES (1, @p0)", id)
        Assert.EndsWith("ADMIN/Admin.aspx?act=ArticleMng", blog.Admin().Location("Cmd.aspx?act=ArticleDel&id=" & id))
        ' The three counts are summed, so 0 means the article, its comment and its tag link are
        ' all gone.
        Assert.Equal(0L, blog.Exec("SELECT (SELECT COUNT(*) FROM blog_Article WHERE log_ID=@p0) + (SELECT COUNT(*) FROM blog_Comment WHERE log_ID=@p0) + (SELECT COUNT(*) FROM blog_TagArticle WHERE log_ID=@p0)", id))
    End Sub

    <Fact>
    Public Sub CategoryWithArticlesIsKeptAndAnEmptyOneGoes()
        Dim full As Integer = blog.NewCategory("full")
        blog.NewArticle("Keeps it", cate:=full)
        Dim admin = blog.Admin()
        Dim refused = admin.Location("Cmd.aspx?act=CategoryDel&id=" & full)
        ' The refusal redirect carries message 13 URL-escaped. Both sides are lowercased because
        ' percent escapes may be written in either hex case.
        Assert.Contains(Uri.EscapeDataString(New BlogMessages().ERROR_MESSAGES(13)).ToLower(), refused.ToLower())
        Dim empty As Integer = blog.NewCategory("empty")
        admin.GetAsync("Cmd.aspx?act=CategoryDel&id=" & empty).Wait()
        Assert.Equal(1L, blog.Exec("SELECT COUNT(*) FROM blog_Category WHERE cate_ID=@p0", full))
        Assert.Equal(0L, blog.Exec("SELECT COUNT(*) FROM blog_Category WHERE cate_ID=@p0", empty))
    End Sub

    <Fact>
    Public Sub SeveralCommentsAndArticlesAtOnce()
        Dim cate As Integer = blog.NewCategory("from")
        Dim target As Integer = blog.NewCategory("to")
        Dim a As Integer = blog.NewArticle("One", cate:=cate), b As Integer = blog.NewArticle("Two", cate:=cate)
        blog.Exec("INSERT INTO blog_Comment (log_ID, comm_Author, comm_Content) VALUES (@p0, 'x', 'first'), (@p0, 'x', 'second')", a)
        Dim ids As Long() = {CLng(blog.Exec("SELECT MIN(comm_ID) FROM blog_Comment WHERE log_ID=@p0", a)), CLng(blog.Exec("SELECT MAX(comm_ID) FROM blog_Comment WHERE log_ID=@p0", a))}
        Dim admin = blog.Admin()
        ' Each selected comment is sent as "commentID;articleID" under a repeated selAnnounce key,
        ' and edtdelete=1 deletes them.
        admin.Post("Cmd.aspx?act=MutiComment", "selAnnounce", ids(0) & ";" & a, "selAnnounce", ids(1) & ";" & a, "edtdelete", "1")
        Assert.Equal(0L, blog.Exec("SELECT COUNT(*) FROM blog_Comment WHERE log_ID=@p0", a))
        ' Deleting a comment that is already gone redirects to the error page.
        Assert.Contains("ADMIN/Error.aspx", admin.Location("Cmd.aspx?act=CommentDel&id=" & ids(0)))
        ' Both articles move to the target category; with edtlevel -1 sent, the assert below
        ' expects them at level 4.
        admin.Post("Cmd.aspx?act=MutiArticle", "selAnnounce", a.ToString(), "selAnnounce", b.ToString(), "edtcate", target.ToString(), "edtlevel", "-1", "edttop", "2")
        Assert.Equal(2L, blog.Exec("SELECT COUNT(*) FROM blog_Article WHERE log_CateID=@p0 AND log_Level=4", target))
    End Sub

    <Fact>
    Public Sub RebuildWritesFeedsAndFragments()
        blog.NewArticle("Rebuilt")
        Assert.Equal(New BlogMessages().MSG_REBUILD_SUCCESS, blog.Admin().Text("Cmd.aspx?act=BlogReBuild"))
        ' The rebuild must leave each of these feeds, fragments and the cache file under the blog
        ' root.
        For Each name As String In {"rss.xml", "atom.xml", "sitemap.xml", "INCLUDE/catalog.asp", "INCLUDE/previous.asp", "CACHE/blogindex.cache"}
            Assert.True(File.Exists(Path.Combine(blog.Root, name)), name)
        Next
        Assert.Contains("Rebuilt", File.ReadAllText(Path.Combine(blog.Root, "rss.xml")))
    End Sub

    <Fact>
    Public Sub TrackbackUserTagAndKeywordGoAndTheListComesBack()
        ' This level 4 member with an empty password is made the article's author, and the final
        ' count expects deleting the user to take the article too.
        Dim user As Integer = blog.Insert("INSERT INTO blog_Member (mem_Level, mem_Name, mem_Password) VALUES (4, 'leaving', '')")
        Dim article As Integer = blog.NewArticle("Linked")
        blog.Exec("UPDATE blog_Article SET log_AuthorID=@p0 WHERE log_ID=@p1", user, article)
        Dim tb As Integer = blog.Insert("INSERT INTO blog_TrackBack (log_ID, tb_URL) VALUES (@p0, 'http://example.com/t')", article)
        Dim tag As Integer = blog.Insert("INSERT INTO blog_Tag (tag_Name, tag_Order, tag_Count) VALUES ('passing', 0, 0)")
        blog.Exec("INSERT INTO blog_TagArticle (tag_ID, log_ID) VALUES (@p0, @p1)", tag, article)
        Dim keyword As Integer = blog.Insert("INSERT INTO blog_Keyword (key_Name, key_URL) VALUES ('k', 'http://example.com/k')")
        Dim admin = blog.Admin()
        ' Each delete redirects back to its own management list.
        Assert.EndsWith("act=TrackbackMng", admin.Location("Cmd.aspx?act=TrackbackDel&id=" & tb & "&log_id=" & article))
        Assert.EndsWith("act=TagMng", admin.Location("Cmd.aspx?act=TagDel&id=" & tag))
        Assert.EndsWith("act=KeywordMng", admin.Location("Cmd.aspx?act=KeywordDel&id=" & keyword))
        ' The deleted keyword can no longer be edited and answers error 33.
        Assert.EndsWith("errorid=33", admin.Location("ADMIN/EditKeyword.aspx?id=" & keyword))
        Assert.EndsWith("act=UserMng", admin.Location("Cmd.aspx?act=UserDel&id=" & user))
        ' The parameters are @p0 for the article, @p1 for the user and @p2 for the keyword. A sum
        ' of 0 means the trackback, tag link, keyword, article and member are all gone.
        Assert.Equal(0L, blog.Exec("SELECT (SELECT COUNT(*) FROM blog_TrackBack WHERE log_ID=@p0) + (SELECT COUNT(*) FROM blog_TagArticle WHERE log_ID=@p0) + (SELECT COUNT(*) FROM blog_Keyword WHERE key_ID=@p2) + (SELECT COUNT(*) FROM blog_Article WHERE log_ID=@p0) + (SELECT COUNT(*) FROM blog_Member WHERE mem_ID=@p1)", article, user, keyword))
    End Sub

    <Fact>
    Public Sub AutoSaveKeepsTheDraftAsTypedAndRefusesAVisitor()
        ' The text holds &, =, +, % and non-ASCII characters, all of which form encoding would
        ' change; it is posted raw and must come back unchanged.
        Dim typed As String = "Tom & Jerry: a=b+c, 100% 中文"
        ' Posts the body as given under a form content type, without URL-encoding it.
        Dim save = Function(client As Net.Http.HttpClient, body As String) client.PostAsync("Cmd.aspx?act=AutoSave",
            New Net.Http.StringContent(body, System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result.Content.ReadAsStringAsync().Result
        Dim admin = blog.Admin()
        ' The editor's script sends its drafts to this root-relative URL.
        Assert.Contains("url = ""/Cmd.aspx?act=AutoSave""", admin.Text("ADMIN/EditArticle.aspx"))
        Assert.Equal(New BlogMessages().MSG_AUTO_SAVE_SUCCESS, save(admin, typed))
        Assert.Equal(New BlogMessages().MSG_NOT_PRIVILEGE_AUTO_SAVE, save(blog.Client(), "not kept"))
        ' A GET with a random parameter reads the draft back exactly as typed.
        Assert.Equal(typed, admin.Text("Cmd.aspx?act=AutoSave&random=0.5"))
        ' Exactly one draft file is expected in App_Data, and none from the refused visitor.
        Assert.Single(Directory.GetFiles(Path.Combine(blog.Root, "App_Data"), "draft_*"))
    End Sub

    <Fact>
    Public Sub RightsAreListedAndLogoutClearsTheLogin()
        Dim rights = blog.Admin().GetAsync("Cmd.aspx?act=vrs").Result
        ' The rights list is served as UTF-8. The administrator has no right marked False, while a
        ' visitor has some.
        Assert.Equal("utf-8", rights.Content.Headers.ContentType.CharSet)
        Assert.DoesNotContain(":False", rights.Content.ReadAsStringAsync().Result)
        Assert.Contains(":False", blog.Client().Text("Cmd.aspx?act=vrs"))
        Dim answer = blog.Admin().GetAsync("Cmd.aspx?act=logout").Result
        ' Logout answers with a Set-Cookie that empties the password value.
        Assert.Contains("password=;", String.Join(" ", answer.Headers.GetValues("Set-Cookie")))
    End Sub
End Class

''' <summary>The rebuild on a blog of its own, where no article is published yet.</summary>
Public Class UnpublishedBlogTests
    Implements IClassFixture(Of BlogServer)
    ''' <summary>
    ''' This BlogServer belongs to this class alone, not to the "blog" collection, so no other
    ''' test's published article exists here.
    ''' </summary>
    Private ReadOnly blog As BlogServer

    Public Sub New(ByVal blog As BlogServer)
        Me.blog = blog
    End Sub

    <Fact>
    Public Sub RebuildWritesFragmentsAndFeedsWhileOnlyADraftExists()
        ' The only article is at level 1, so nothing is published when the rebuild runs.
        blog.NewArticle("Only a draft", level:=1)
        Assert.Equal(New BlogMessages().MSG_REBUILD_SUCCESS, blog.Admin().Text("Cmd.aspx?act=BlogReBuild"))
        For Each name As String In {"rss.xml", "atom.xml", "sitemap.xml", "INCLUDE/archives.asp", "INCLUDE/catalog.asp"}
            Assert.True(File.Exists(Path.Combine(blog.Root, name)), name)
        Next
        ' The RSS page must still answer 200 when no article is published.
        Assert.Equal(Net.HttpStatusCode.OK, blog.Client().GetAsync("Rss.aspx").Result.StatusCode)
    End Sub
End Class

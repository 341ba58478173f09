Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>The admin pages under ADMIN/, driven over HTTP as a logged-in administrator's browser does.</summary>
<Collection("blog")>
Public Class AdminTests
    ''' <summary>
    ''' xUnit passes this in from the "blog" collection fixture, so every class in that collection
    ''' uses the same server and database; tests find their rows by the names and IDs they created
    ''' rather than assuming an empty blog.
    ''' </summary>
    Private ReadOnly blog As BlogServer

    Public Sub New(ByVal blog As BlogServer)
        Me.blog = blog
    End Sub

    ''' <summary>
    ''' Posts a page's form as a browser does: GETs it, sends back its inputs (view state and event
    ''' validation among them), selected options and text areas with the given fields changed, and
    ''' clicks the button through __EVENTTARGET.
    ''' </summary>
    Private Function Submit(ByVal client As HttpClient, ByVal path As String, ByVal button As String, ByVal ParamArray fields As String()) As HttpResponseMessage
        ' The GET comes first because an ASP.NET postback is accepted only when it sends back the
        ' hidden __VIEWSTATE and __EVENTVALIDATION inputs from this same rendering.
        Dim page As String = client.Text(path)
        ' Reads one double-quoted attribute that follows a space and HTML-decodes it. A missing
        ' attribute gives "" because a failed match's group value is empty. For example, <input
        ' name="a" value="x&amp;y"> gives "a" and "x&y".
        Dim attr = Function(tag As String, name As String) Net.WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(page, "<input [^>]*>")
            ' Every named input except a submit button is sent with its value attribute, whatever
            ' its checked state; the button is chosen through __EVENTTARGET instead.
            If attr(m.Value, "name") <> "" AndAlso attr(m.Value, "type") <> "submit" Then form(attr(m.Value, "name")) = attr(m.Value, "value")
        Next
        ' Matches only selects whose name is the first attribute; the lazy (.*?) with Singleline
        ' stops each match at its own </select>, across line breaks.
        For Each m As Match In Regex.Matches(page, "<select name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' A browser sends the selected option, or else the first one. This pattern needs
            ' selected="selected" written just before value, and the fallback takes the first
            ' value= in the list.
            Dim chosen As Match = Regex.Match(m.Groups(2).Value, "selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success Then chosen = Regex.Match(m.Groups(2).Value, "value=""([^""]*)""")
            form(m.Groups(1).Value) = Net.WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        ' A text area sends its decoded inner text, so content the page shows encoded, like
        ' &lt;i&gt;, goes back as <i>.
        For Each m As Match In Regex.Matches(page, "<textarea name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            form(m.Groups(1).Value) = Net.WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' WebForms raises the named control's postback event from __EVENTTARGET, as the page's
        ' __doPostBack script would set it.
        form("__EVENTTARGET") = button
        ' fields is read as name/value pairs that overwrite the scraped values; for example,
        ' ("edtTitle","x","edtTag","y") sets two entries. An odd count fails on fields(i + 1).
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' Callers read Headers.Location from this response, so the redirect must come back
        ' unfollowed.
        Return client.PostAsync(path, New FormUrlEncodedContent(form)).Result
    End Function

    ''' <summary>Posts a file as the editor's upload dialog does, with automatic naming on.</summary>
    Private Function Upload(ByVal fileName As String, ByVal content As String) As HttpResponseMessage
        Dim form As New MultipartFormDataContent()
        ' A checked checkbox posts "on". With it, the stored name becomes 17 digits plus the
        ' extension, as UploadedFileIsRecordedAndDownloaded checks.
        form.Add(New StringContent("on"), "chkAutoName")
        ' The file name travels in the part's Content-Disposition, so the server sees the original
        ' extension; UploadOfARefusedTypeAnswersError26 relies on this.
        form.Add(New ByteArrayContent(System.Text.Encoding.UTF8.GetBytes(content)), "edtFileLoad", fileName)
        Return blog.Admin().PostAsync("ADMIN/Upload.aspx", form).Result
    End Function

    <Fact>
    Public Sub ConsoleListsForTheAdministratorAndRefusesAVisitor()
        ' The administrator's user list links to user 1's editor, while an anonymous client is
        ' redirected to error 6.
        Assert.Contains("EditUser.aspx?id=1", blog.Admin().Text("ADMIN/Admin.aspx?act=UserMng"))
        Assert.EndsWith("ADMIN/Error.aspx?errorid=6", blog.Client().Location("ADMIN/Admin.aspx?act=UserMng"))
    End Sub

    <Fact>
    Public Sub ErrorPageShowsTheMessageAndTheEncodedDescription()
        ' The description is URL-decoded to <b>why and must come back HTML-encoded, next to
        ' message 6 from BlogMessages.
        Dim page As String = blog.Client().Text("ADMIN/Error.aspx?errorid=6&description=%3Cb%3Ewhy")
        Assert.Contains(New BlogMessages().ERROR_MESSAGES(6), page)
        Assert.Contains("&lt;b&gt;why", page)
    End Sub

    <Fact>
    Public Sub ArticleIsWrittenWithTagsShownAndEdited()
        Dim admin = blog.Admin()
        ' A fresh category gives cmbCate an option that exists. txaIntro is left empty so that the
        ' server derives the intro from the content.
        Dim cate As Integer = blog.NewCategory("writing")
        Dim answer = Submit(admin, "ADMIN/EditArticle.aspx", "btnPost", "edtTitle", "Fresh words", "cmbCate", cate.ToString(),
                            "edtTag", "crimson, azure", "txaContent", "Body of <i>fresh</i> words", "txaIntro", "")
        Assert.EndsWith("ADMIN/Admin.aspx?act=ArticleMng", answer.Headers.Location.ToString())
        Dim id As Integer = CInt(blog.Exec("SELECT log_ID FROM blog_Article WHERE log_Title='Fresh words'"))
        ' The derived intro drops the markup and appends "...": "Body of <i>fresh</i> words"
        ' becomes "Body of fresh words...".
        Assert.Equal("Body of fresh words...", blog.Exec("SELECT log_Intro FROM blog_Article WHERE log_ID=@p0", id))
        ' The inner ORDER BY fixes group_concat's order. The expected "azure,crimson" shows the
        ' tag text split on commas, with the space trimmed.
        Assert.Equal("azure,crimson", blog.Exec("SELECT group_concat(tag_Name) FROM (SELECT tag_Name FROM blog_TagArticle WHERE log_ID=@p0 ORDER BY tag_Name)", id))
        Dim view As String = blog.Client().Text("View.aspx?id=" & id)
        ' The public view renders the stored HTML as it is, while the editor checked below shows
        ' it encoded inside its text area.
        Assert.Contains("Body of <i>fresh</i> words", view)
        Assert.Contains("crimson", view)

        Assert.Contains("&lt;i&gt;fresh&lt;/i&gt;", admin.Text("ADMIN/EditArticle.aspx?id=" & id))
        ' IsTop and ViewNums are set directly in the database to show that an edit keeps fields
        ' the form does not send.
        blog.Exec("UPDATE blog_Article SET log_IsTop=-1, log_ViewNums=7 WHERE log_ID=@p0", id)
        ' Submit rescrapes the edit page, so the category and content are posted back as shown and
        ' only the title and tags change. Leaving "crimson" out of the tag list removes its link.
        Submit(admin, "ADMIN/EditArticle.aspx?id=" & id, "btnPost", "edtTitle", "Fresh words, edited", "edtTag", "azure")
        Assert.Equal("Fresh words, edited|-1|7", blog.Exec("SELECT log_Title || '|' || log_IsTop || '|' || log_ViewNums FROM blog_Article WHERE log_ID=@p0", id))
        Assert.Equal("azure", blog.Exec("SELECT group_concat(tag_Name) FROM blog_TagArticle WHERE log_ID=@p0", id))
    End Sub

    <Fact>
    Public Sub SendButtonPostsATrackbackToTheGivenUrl()
        Dim id As Integer = blog.NewArticle("Pinging", "plain words")
        ' The ping goes to the blog's own trackback act, so the receiving side stores it under
        ' this article's title.
        Dim answer = Submit(blog.Admin(), "ADMIN/EditArticle.aspx?id=" & id, "btnSend", "edtTrackback", blog.Url & "Cmd.aspx?act=tb&id=" & id)
        Assert.Contains("Trackback OK!", answer.Content.ReadAsStringAsync().Result)
        Assert.Equal("Pinging", blog.Exec("SELECT tb_Title FROM blog_TrackBack WHERE log_ID=@p0", id))
        ' the far end has no such article and answers error 1
        answer = Submit(blog.Admin(), "ADMIN/EditArticle.aspx?id=" & id, "btnSend", "edtTrackback", blog.Url & "Cmd.aspx?act=tb&id=" & (id + 1000))
        ' The sending page reports the far end's error with message 20.
        Assert.Contains(New BlogMessages().ERROR_MESSAGES(20), answer.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub CategoryIsCreatedUnderAParentAndEdited()
        Dim admin = blog.Admin()
        Dim parent As Integer = blog.NewCategory("elder")
        Dim answer = Submit(admin, "ADMIN/EditCategory.aspx", "btnPost", "edtName", "younger", "edtOrder", "3", "cmbParentCategory", parent.ToString())
        ' Category saves redirect to Cmd.aspx's CategoryMng act, not to Admin.aspx.
        Assert.EndsWith("/Cmd.aspx?act=CategoryMng", answer.Headers.Location.ToString())
        Dim id As Integer = CInt(blog.Exec("SELECT cate_ID FROM blog_Category WHERE cate_Name='younger'"))
        ' Exec returns the integer column as a Long, so the expected ID is converted for
        ' Assert.Equal.
        Assert.Equal(CLng(parent), blog.Exec("SELECT cate_ParentID FROM blog_Category WHERE cate_ID=@p0", id))
        ' Only the name is overridden. Order 3 and the parent come back from the edit page's own
        ' fields, as the next assert expects.
        Submit(admin, "ADMIN/EditCategory.aspx?id=" & id, "btnPost", "edtName", "youngest")
        Assert.Equal("youngest|3|" & parent, blog.Exec("SELECT cate_Name || '|' || cate_Order || '|' || cate_ParentID FROM blog_Category WHERE cate_ID=@p0", id))
    End Sub

    <Fact>
    Public Sub CommentIsEdited()
        Dim article As Integer = blog.NewArticle("Talked about")
        ' Inserted straight into the table as a guest's comment, with author ID 0.
        Dim id As Integer = blog.Insert("INSERT INTO blog_Comment (log_ID, comm_AuthorID, comm_Author, comm_Content, comm_Email, comm_HomePage, comm_PostTime) VALUES (@p0, 0, 'reader', 'first thought', 'r@example.com', '', '2026-12-02 10:00:00')", article)
        ' On the comment editor, inpArticle carries the comment text.
        Dim answer = Submit(blog.Admin(), "ADMIN/EditComment.aspx?id=" & id, "btnPost", "inpArticle", "second thought")
        Assert.EndsWith("ADMIN/Admin.aspx?act=CommentMng", answer.Headers.Location.ToString())
        ' The author name and author ID must survive the edit unchanged.
        Assert.Equal("reader|second thought|0", blog.Exec("SELECT comm_Author || '|' || comm_Content || '|' || comm_AuthorID FROM blog_Comment WHERE comm_ID=@p0", id))
    End Sub

    <Fact>
    Public Sub TagAndKeywordAreCreated()
        Dim admin = blog.Admin()
        Submit(admin, "ADMIN/EditTag.aspx", "btnPost", "edtName", "fastened", "edtOrder", "2", "edtIntro", "about labels")
        Assert.Equal("about labels|2", blog.Exec("SELECT tag_Intro || '|' || tag_Order FROM blog_Tag WHERE tag_Name='fastened'"))
        ' An empty order is still accepted and the tag is created.
        Submit(admin, "ADMIN/EditTag.aspx", "btnPost", "edtName", "unordered", "edtOrder", "")
        Assert.Equal(1L, blog.Exec("SELECT COUNT(*) FROM blog_Tag WHERE tag_Name='unordered'"))
        Submit(admin, "ADMIN/EditKeyword.aspx", "btnPost", "edtName", "linked", "edtUrl", "http://example.com/linked", "edtIntro", "a link")
        Assert.Equal("http://example.com/linked", blog.Exec("SELECT key_URL FROM blog_Keyword WHERE key_Name='linked'"))
    End Sub

    <Fact>
    Public Sub UserIsCreatedBelowTheAdministratorButNotAtItsLevel()
        Dim admin = blog.Admin()
        ' the button's checkUserInfo hashes the password with MD5 of common.js, which needs md5 of md5.js
        Dim scripts As String = ""
        ' Fetches every script the editor page links, in page order, so the check below can see
        ' which function is defined first.
        For Each m As Match In Regex.Matches(admin.Text("ADMIN/EditUser.aspx"), "<script [^>]*src=""([^""]*)""")
            scripts &= admin.Text("ADMIN/" & m.Groups(1).Value)
        Next
        ' Passes only when "function md5(" is found and comes before "function MD5("; a missing
        ' md5 (index -1) or a reversed script order fails.
        Assert.InRange(scripts.IndexOf("function md5("), 0, scripts.IndexOf("function MD5("))
        ' The password is sent as the MD5 hex that the browser script would put in the field.
        ' Level 3 is below the administrator's level.
        Submit(admin, "ADMIN/EditUser.aspx", "btnPost", "edtName", "writer", "cmbUserLevel", "3", "edtPassword", Md5Hex("secret1"), "edtEmail", "w@example.com")
        Assert.Equal(3L, blog.Exec("SELECT mem_Level FROM blog_Member WHERE mem_Name='writer'"))
        ' Level 1 is the administrator's own level, so this user must not be created.
        Submit(admin, "ADMIN/EditUser.aspx", "btnPost", "edtName", "peer", "cmbUserLevel", "1", "edtPassword", Md5Hex("secret1"), "edtEmail", "p@example.com")
        Assert.Equal(0L, blog.Exec("SELECT COUNT(*) FROM blog_Member WHERE mem_Name='peer'"))
    End Sub

    <Fact>
    Public Sub SavedSettingIsWrittenAndUsed()
        Dim answer = Submit(blog.Admin(), "ADMIN/editsetting.aspx", "btnPost", "edtZC_BLOG_TITLE", "Retitled Blog")
        Assert.Contains(New BlogMessages().MSG_OPERATION_SUCCESS, answer.Content.ReadAsStringAsync().Result)
        ' The title is written to blogconfig.xml under BlogTitle, and a later page request, here
        ' the error page, uses it.
        Assert.Contains("<BlogTitle>Retitled Blog</BlogTitle>", File.ReadAllText(Path.Combine(blog.Root, "blogconfig.xml")))
        Assert.Contains("<title>Retitled Blog", blog.Client().Text("ADMIN/Error.aspx?errorid=1"))
    End Sub

    <Fact>
    Public Sub TemplateIsSavedAndDeletedAndAPathOutsideIsRefused()
        Dim admin = blog.Admin()
        Dim file As String = Path.Combine(blog.Root, "TEMPLATE/admin_made.html")
        ' The content is sent raw, and the file must hold exactly this text, entity included.
        Submit(admin, "ADMIN/EditFile.aspx?path=TEMPLATE/admin_made.html", "btnPost", "txaContent", "<p>made &amp; kept</p>")
        Assert.Equal("<p>made &amp; kept</p>", IO.File.ReadAllText(file))
        ' Shown in the text area, it is encoded once more, so &amp; appears as &amp;amp;.
        Assert.Contains("&lt;p&gt;made &amp;amp; kept&lt;/p&gt;", admin.Text("ADMIN/EditFile.aspx?path=TEMPLATE/admin_made.html"))
        admin.GetAsync("ADMIN/EditFile.aspx?act=EditFile&Del=True&path=TEMPLATE/admin_made.html").Wait()
        Assert.False(IO.File.Exists(file))
        ' A path that climbs out of the blog root is refused with error 6.
        Assert.EndsWith("errorid=6", admin.Location("ADMIN/EditFile.aspx?path=../../etc/passwd"))
    End Sub

    <Fact>
    Public Sub UploadedFileIsRecordedAndDownloaded()
        ' the callback writes the code into document.edit.txaContent, which needs the form's name
        Assert.Contains("<form name=""edit""", blog.Admin().Text("ADMIN/EditArticle.aspx"))
        Dim answer As String = Upload("note.txt", "hello file").Content.ReadAsStringAsync().Result
        ' The upload answer is a script calling parent.uploadCallback; the ID is taken from its
        ' [UPLOAD=n] code.
        Dim id As String = Regex.Match(answer, "parent\.uploadCallback\(\{ID:\d+,FileName:""[^""]*"",UBB:""\[UPLOAD=(\d+)\]""\}\)").Groups(1).Value
        ' Automatic naming gives 17 digits plus the original extension, and the row is recorded
        ' under author 1.
        Assert.Matches("^\d{17}\.txt$", CStr(blog.Exec("SELECT ul_FileName FROM blog_Upload WHERE ul_ID=@p0 AND ul_AuthorID=1", id)))
        ' Down.aspx answers with a redirect to the stored file, which is read here by following
        ' Location; the download count then rises to 1.
        Dim down = blog.Client().Location("Down.aspx?id=" & id)
        Assert.Equal("hello file", blog.Client().Text(down))
        Assert.Equal(1L, blog.Exec("SELECT ul_DownNum FROM blog_Upload WHERE ul_ID=@p0", id))
        ' A file name containing & is inserted directly to check that the file list HTML-encodes
        ' it.
        blog.Exec("INSERT INTO blog_Upload (ul_AuthorID, ul_FileSize, ul_FileName, ul_PostTime, ul_Quote, ul_DownNum) VALUES (1, 1, 'Tom_&_Jerry.txt', '2026-12-01 10:00:00', '', 0)")
        Assert.Contains(">Tom_&amp;_Jerry.txt</a>", blog.Admin().Text("ADMIN/Admin.aspx?act=FileMng"))
    End Sub

    <Fact>
    Public Sub UploadOfARefusedTypeAnswersError26()
        ' .exe is a refused type, so the upload redirects to error 26 instead of answering with
        ' the callback script.
        Assert.EndsWith("ADMIN/Error.aspx?errorid=26", Upload("tool.exe", "MZ").Headers.Location.ToString())
    End Sub
End Class

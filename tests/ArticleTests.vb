''' <summary>
''' Tests ArticleManager on a TestDatabase shared by this class's tests, so each test picks out only
''' the articles it posted. Post builds a category 1, author 1 article, asserts that am.Post
''' accepted it and returns it with its ID filled in. Archives and search are expected to skip
''' articles at level 2 or below, to file 23:59:59 and 29 February under their own day, and to
''' search title, intro and content. Del must also remove the article's comments, trackbacks and tag
''' links. Post must derive a missing intro and rename a repeated alias.
''' </summary>
Public Class ArticleTests
    Implements IClassFixture(Of TestDatabase)

    Private ReadOnly db As TestDatabase
    Private ReadOnly am As New ArticleManager

    Public Sub New(ByVal db As TestDatabase)
        Me.db = db
    End Sub

    ''' <summary>Posts an article of category 1 by user 1; the other tests' dates are in 2020.</summary>
    Private Function Post(ByVal title As String, ByVal time As Date, Optional ByVal level As Integer = 4, Optional ByVal content As String = "body", Optional ByVal intro As String = "") As TArticle
        Dim a As New TArticle With {.CateID = 1, .AuthorID = 1, .Level = level, .Title = title, .Content = content, .Intro = intro, .PostTime = time}
        Assert.True(am.Post(a, 5))
        Return a
    End Function

    <Fact>
    Public Sub MonthArchivesAndDayArticlesPutEachArticleInItsOwnMonthAndDay()
        Post("nov first", #2023-11-01 08:00:00#)
        Post("nov draft", #2023-11-30 09:00:00#, 2)
        Dim late As TArticle = Post("nov last", #2023-11-30 23:59:59#)
        Dim dec As TArticle = Post("dec", #2023-12-01 10:00:00#)
        Post("jan hidden", #2024-01-15 10:00:00#, 1)
        Dim leap As TArticle = Post("leap", #2024-02-29 12:00:00#)
        Dim months As String() = Array.FindAll(am.GetMonthArchivesStat(-1), Function(m) Not m.StartsWith("2020"))
        Assert.Equal({"2023-11" & vbTab & "3", "2023-12" & vbTab & "1", "2024-2" & vbTab & "1"}, months)
        Assert.Single(am.GetMonthArchivesStat(1))
        Dim ids = Function(arts As TArticle()) Array.ConvertAll(arts, Function(a) a.ID)
        Assert.Equal({late.ID}, ids(am.QueryDayArticles(2023, 11, 30, 10, True, True, True)))
        Assert.Equal({dec.ID}, ids(am.QueryDayArticles(2023, 12, 1, 10, True, True, True)))
        Assert.Equal({leap.ID}, ids(am.QueryDayArticles(2024, 2, 29, 10, True, True, True)))
    End Sub

    <Fact>
    Public Sub SearchFindsTheWordInTitleIntroOrContentAboveLevelTwo()
        Dim t As TArticle = Post("a needle title", #2020-01-01 10:00:00#, 3)
        Dim i As TArticle = Post("plain", #2020-01-01 10:00:00#, 4, "hay", "needle intro")
        Dim c As TArticle = Post("plain", #2020-01-01 10:00:00#, 5, "hay and needle")
        Post("needle draft", #2020-01-01 10:00:00#, 2)
        Post("plain", #2020-01-01 10:00:00#, 4, "hay")
        Assert.Equal({c.ID, i.ID, t.ID}, Array.ConvertAll(am.SearchArticles("needle", 10), Function(a) a.ID))
    End Sub

    <Fact>
    Public Sub DelTakesTheArticlesCommentsTrackbacksAndTagLinks()
        Dim gone As TArticle = Post("gone", #2020-01-01 10:00:00#)
        Dim kept As TArticle = Post("kept", #2020-01-01 10:00:00#)
        For Each id As Integer In {gone.ID, kept.ID}
            db.Exec("INSERT INTO blog_Comment (log_ID, comm_Content) VALUES (@p0, 'c'); INSERT INTO blog_TrackBack (log_ID, tb_URL) VALUES (@p0, 'u');" &
                    "INSERT INTO blog_TagArticle (tag_ID, log_ID) VALUES (1, @p0)", id)
        Next
        Assert.True(am.Del(gone.ID))
        Assert.False(am.LoadInfoByID(gone.ID, New TArticle))
        For Each table As String In {"blog_Comment", "blog_TrackBack", "blog_TagArticle"}
            Assert.Equal(0, CInt(db.Exec("SELECT COUNT(*) FROM " & table & " WHERE log_ID=@p0", gone.ID)))
            Assert.Equal(1, CInt(db.Exec("SELECT COUNT(*) FROM " & table & " WHERE log_ID=@p0", kept.ID)))
        Next
        Assert.False(am.Del(gone.ID))
    End Sub

    <Fact>
    Public Sub PostMakesTheIntroFromContentKeepsAGivenOneAndRenamesARepeatedAlias()
        Dim a As TArticle = Post("short", #2020-01-01 10:00:00#, 4, "0123456789")
        Dim stored As New TArticle
        Assert.True(am.LoadInfoByID(a.ID, stored))
        Assert.Equal("01234...", stored.Intro)
        Assert.Equal("own", Post("intro", #2020-01-01 10:00:00#, 4, "0123456789", "own").Intro)
        Assert.False(am.Post(New TArticle With {.CateID = 1, .AuthorID = 1, .Level = 4, .Content = "no title"}, 5))
        Dim first As New TArticle With {.CateID = 1, .AuthorID = 1, .Level = 4, .Title = "x", .Content = "x", .Alias = "same", .PostTime = #2020-01-01#}
        am.Post(first, 5)
        Dim second As New TArticle With {.CateID = 1, .AuthorID = 1, .Level = 4, .Title = "y", .Content = "y", .Alias = "same", .PostTime = #2020-01-01#}
        am.Post(second, 5)
        Assert.Matches("^same_[1-9]{4}$", second.Alias)
        am.Post(first, 5)
        Assert.Equal("same", first.Alias)
    End Sub
End Class

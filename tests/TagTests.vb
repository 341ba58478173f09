''' <summary>
''' Checks TagManager against a fresh schema database. Post reuses a tag whose name is already
''' stored, and the managed list puts a higher tag_Order first. The article-tag calls replace an
''' article's links with the list given and keep its order.
''' </summary>
Public Class TagTests
    Implements IClassFixture(Of TestDatabase)

    Private ReadOnly db As TestDatabase
    Private ReadOnly tm As New TagManager

    Public Sub New(ByVal db As TestDatabase)
        Me.db = db
    End Sub

    <Fact>
    Public Sub PostMakesEachNameOnceAndArticleTagsFollowTheGivenList()
        Dim a As New TTag With {.Name = "alpha"}, b As New TTag With {.Name = "beta"}, c As New TTag With {.Name = "gamma"}
        For Each t As TTag In {a, b, c}
            Assert.True(tm.Post(t, True))
        Next
        ' Giving gamma the highest order makes it the only entry on page 1 of size 1.
        db.Exec("UPDATE blog_Tag SET tag_Order=9 WHERE tag_ID=@p0", c.ID)
        Dim pages As Integer
        Assert.Equal(c.ID, tm.GetManagedTagList(1, 1, pages)(0).ID)
        Dim again As New TTag With {.Name = "alpha"}
        ' Posting an existing name succeeds and hands back the stored tag's ID instead of adding a
        ' row.
        Assert.True(tm.Post(again, True))
        Assert.Equal(a.ID, again.ID)
        Assert.Equal(1, CInt(db.Exec("SELECT COUNT(*) FROM blog_Tag WHERE tag_Name='alpha'")))
        tm.SaveArticleTags(50, "first", {a, b})
        Assert.Equal({a.ID, b.ID}, tm.GetArticleTagIds(50))
        ' The update swaps alpha for gamma and rewrites the article title on each link.
        Assert.True(tm.UpdateArticleTags(50, "renamed", {b, c}))
        Assert.Equal({b.ID, c.ID}, tm.GetArticleTagIds(50))
        Assert.Equal(2, CInt(db.Exec("SELECT COUNT(*) FROM blog_TagArticle WHERE log_ID=50 AND log_Title='renamed'")))
        Assert.True(tm.UpdateArticleCount(b.ID))
        Dim loaded As TTag = Nothing
        tm.LoadInfoByID(b.ID, loaded)
        ' Beta now has one article link, so its count is 1.
        Assert.Equal(1, loaded.Count)
        tm.UpdateArticleTags(50, "renamed", Nothing)
        ' Passing Nothing removes every link of the article.
        Assert.Empty(tm.GetArticleTagIds(50))
    End Sub

    <Fact>
    Public Sub DelTakesTheTagsArticleLinks()
        Dim t As New TTag With {.Name = "doomed"}, other As New TTag With {.Name = "other"}
        tm.Post(t, False)
        tm.Post(other, False)
        tm.SaveArticleTags(60, "a", {t, other})
        Assert.True(tm.Del(t.ID))
        Assert.False(tm.LoadInfoByID(t.ID, New TTag))
        ' Deleting a tag removes only that tag's links.
        Assert.Equal({other.ID}, tm.GetArticleTagIds(60))
    End Sub
End Class

''' <summary>
''' Checks TrackbackManager.Post on a fresh database through the Refusal helper. The cases show the
''' order of checks: missing article ID, missing URL, URL length and scheme, blog name and title
''' lengths, then an article that does not exist. An accepted trackback gets default values and a
''' cut excerpt, and a URL is refused a second time for the same article.
''' </summary>
Public Class TrackbackTests
    Implements IClassFixture(Of TestDatabase)

    Private ReadOnly db As TestDatabase
    Private ReadOnly tm As New TrackbackManager

    Public Sub New(ByVal db As TestDatabase)
        Me.db = db
    End Sub

    ''' <summary>Posts with limits url/title 20, blog name 10, excerpt 5; returns the refusal.</summary>
    Private Function Refusal(ByVal tb As TTrackback) As String
        Dim msg As String = Nothing
        Assert.False(tm.Post(tb, msg, 20, 10, 5))
        Return msg
    End Function

    <Fact>
    Public Sub PostRefusesBadFieldsUnknownArticlesAndRepeatedUrls()
        Dim a As Integer = db.Insert("INSERT INTO blog_Article (log_Level) VALUES (4)")
        Dim b As Integer = db.Insert("INSERT INTO blog_Article (log_Level) VALUES (4)")
        ' With no article ID the message is "invalid parameter", even though a URL is given.
        Assert.Equal("invalid parameter", Refusal(New TTrackback With {.Url = "http://x"}))
        ' With an article but no URL, the missing data is reported before any length check.
        Assert.Equal("none data", Refusal(New TTrackback With {.LogID = a}))
        Assert.Equal("url is long", Refusal(New TTrackback With {.LogID = a, .Url = New String("u"c, 21)}))
        Assert.Equal("invalid parameter", Refusal(New TTrackback With {.LogID = a, .Url = "ftp://x"}))
        Assert.Equal("name is long", Refusal(New TTrackback With {.LogID = a, .Url = "http://x", .Blog = New String("b"c, 11)}))
        Assert.Equal("title is long", Refusal(New TTrackback With {.LogID = a, .Url = "http://x", .Title = New String("t"c, 21)}))
        ' b+1 is one past the last article inserted, so no such article exists.
        Assert.Equal("undiscovered", Refusal(New TTrackback With {.LogID = b + 1, .Url = "http://x"}))
        Dim tb As New TTrackback With {.LogID = a, .Url = "http://x", .Excerpt = "0123456789"}
        Dim msg As String = Nothing
        Assert.True(tm.Post(tb, msg, 20, 10, 5))
        Dim stored As New TTrackback
        Assert.True(tm.LoadInfoByID(tb.ID, stored))
        ' The title falls back to the URL and the blog name to "Unknow", and the 10-character
        ' excerpt is cut to 5 characters plus "...".
        Assert.Equal({"http://x", "Unknow", "01234..."}, {stored.Title, stored.Blog, stored.Excerpt})
        Assert.Equal("repetition", Refusal(New TTrackback With {.LogID = a, .Url = "http://x"}))
        ' The same URL on a different article is accepted.
        Assert.True(tm.Post(New TTrackback With {.LogID = b, .Url = "http://x"}, msg, 20, 10, 5))
    End Sub
End Class

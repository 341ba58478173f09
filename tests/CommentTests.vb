''' <summary>
''' Checks CommentManager against a fresh database built from the blog's schema, which both tests
''' share through the class fixture. One test drives Post through its length limits and its check
''' for a repeated comment. The other stores three comments on two articles and reads them back
''' through GetManagedComments, checking its filters, its newest-first order and its paging.
''' </summary>
Public Class CommentTests
    Implements IClassFixture(Of TestDatabase)

    Private ReadOnly db As TestDatabase

    Public Sub New(ByVal db As TestDatabase)
        Me.db = db
    End Sub

    <Fact>
    Public Sub PostCutsLongContentRefusesOverLimitsAndTheSameCommentTwice()
        Dim cm As New CommentManager, same As Boolean
        Dim c As New TComment With {.LogID = 900, .Author = "ann", .Content = "0123456789AB", .IP = "1.1.1.1"}
        ' The limits here are 10, 5, 20 and 30. The 12-character content is not refused but cut to
        ' its first 10 characters plus "...", as the reload through LoadInfoByID shows.
        Assert.True(cm.Post(c, 10, 5, 20, 30, same))
        Dim stored As New TComment
        cm.LoadInfoByID(c.ID, stored)
        Assert.Equal("0123456789...", stored.Content)
        ' A 7-character author is over the limit of 5, so nothing is stored.
        Assert.False(cm.Post(New TComment With {.LogID = 900, .Author = "annabel", .Content = "a"}, 10, 5, 20, 30, same))
        Assert.False(cm.Post(New TComment With {.LogID = 900, .Author = "bob", .Content = "b", .Email = New String("e"c, 21)}, 10, 5, 20, 30, same))
        ' A 24-character homepage is refused under these same limits.
        Assert.False(cm.Post(New TComment With {.LogID = 900, .Author = "bob", .Content = "c", .Homepage = New String("h"c, 24)}, 10, 5, 20, 30, same))
        ' An article ID of 0 is refused even though every field is short.
        Assert.False(cm.Post(New TComment With {.LogID = 0, .Author = "bob", .Content = "d"}, 10, 5, 20, 30, same))
        ' None of the refusals above counts as a repeated comment, so the flag stays False.
        Assert.False(same)
        ' With the last three limits set to 0, an 11-character author still gets through.
        Assert.True(cm.Post(New TComment With {.LogID = 900, .Author = "a long name", .Content = "e", .IP = "2.2.2.2"}, 10, 0, 0, 0, same))
        Dim again As New TComment With {.LogID = 901, .Author = "ann", .Content = "e", .IP = "2.2.2.2"}
        ' The same content from the same IP is refused as a repeat, even on another article and
        ' under another author name, and the flag is set to True.
        Assert.False(cm.Post(again, 10, 5, 20, 30, same))
        Assert.True(same)
        ' Only the two accepted posts were stored, both on article 900; the repeat on 901 stored
        ' nothing.
        Assert.Equal(2, CInt(db.Exec("SELECT COUNT(*) FROM blog_Comment WHERE log_ID IN (900, 901)")))
        ' Changing only the IP makes the same content acceptable again.
        Assert.True(cm.Post(New TComment With {.LogID = 900, .Author = "ann", .Content = "e", .IP = "3.3.3.3"}, 10, 5, 20, 30, same))
    End Sub

    <Fact>
    Public Sub ManagedCommentsFilterByArticleEmailWordsAndOwnerAndCountPages()
        Dim cm As New CommentManager, same As Boolean, pages As Integer
        Dim a1 As Integer = db.Insert("INSERT INTO blog_Article (log_AuthorID, log_Level) VALUES (7, 4)")
        Dim a2 As Integer = db.Insert("INSERT INTO blog_Article (log_AuthorID, log_Level) VALUES (8, 4)")
        ' c1 is a guest's comment on user 7's article; c2 is written by user 7 on another article;
        ' c3 is on that other article, written by user 9.
        Dim c1 As New TComment With {.LogID = a1, .AuthorID = 0, .Author = "guest", .Email = "x@one.org", .Content = "red apple"}
        Dim c2 As New TComment With {.LogID = a2, .AuthorID = 7, .Author = "seven", .Email = "y@two.org", .Content = "green apple"}
        Dim c3 As New TComment With {.LogID = a2, .AuthorID = 9, .Author = "nine", .Email = "z@two.org", .Content = "red pear"}
        For Each c As TComment In {c1, c2, c3}
            Assert.True(cm.Post(c, 100, 0, 0, 0, same))
        Next
        Dim ids = Function(cs As TComment()) Array.ConvertAll(cs, Function(c) c.ID)
        ' Results come newest first, so c3 comes before c2.
        Assert.Equal({c3.ID, c2.ID}, ids(cm.GetManagedComments(True, 1, a2, "", "", "", 1, 10, pages)))
        Assert.Equal({c3.ID, c2.ID}, ids(cm.GetManagedComments(True, 1, 0, "two.org", "", "", 1, 10, pages)))
        ' Every word must occur, in any order, and the repeated space is ignored. c2 has "apple"
        ' but not "red", and c3 has "red" but not "apple".
        Assert.Equal({c1.ID}, ids(cm.GetManagedComments(True, 1, 0, "", "", "apple  red", 1, 10, pages)))
        ' With False and user 7, the list holds comments on user 7's articles and comments user 7
        ' wrote, and c3 is left out.
        Assert.Equal({c2.ID, c1.ID}, ids(cm.GetManagedComments(False, 7, 0, "", "", "", 1, 10, pages)))
        ' With page size 1 over the two matches, page 2 holds the older one and pages is set to 2.
        Assert.Equal({c2.ID}, ids(cm.GetManagedComments(True, 1, 0, "two.org", "", "", 2, 1, pages)))
        Assert.Equal(2, pages)
    End Sub
End Class

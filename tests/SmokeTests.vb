<Collection("blog")>
Public Class SmokeTests
    Private ReadOnly blog As BlogServer

    Public Sub New(ByVal blog As BlogServer)
        Me.blog = blog
    End Sub

    <Fact>
    Public Sub HomePageAnswers()
        Assert.NotNull(blog.Client().Text("Default.aspx"))
    End Sub
End Class

Imports System.Web
Imports System.Web.UI
Public Class PageUrlManager
    Inherits PageHandlerBase
    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub
''' <summary>
''' The shared overload takes the blog root as an argument, so it can build a category link without
''' a page context; the instance overloads read the root from the current page.
''' </summary>
Public Shared Function GetCategoryArticlesUrl(ByVal blogHost As String, ByVal cate As TCategory) As String
Return blogHost & "Catalog.aspx?cate=" & cate.ID
End Function
    
    Public Function GetCategoryArticlesUrl(ByVal cate As TCategory) As String
Return Me.Page.BlogRootUrl & "Catalog.aspx?cate=" & cate.ID
End Function

''' <summary>
''' The ampersand is written as &amp;amp; because these links are placed into HTML or XML output.
''' For category 5 and page 2, the query reads cate=5&amp;amp;page=2.
''' </summary>
Public Function GetCategoryArticlesUrl(ByVal intCateId As Integer, ByVal intCurrentPage As Integer) As String
Return Me.Page.BlogRootUrl & "Catalog.aspx?cate=" & intCateId.ToString & "&amp;page=" & intCurrentPage.ToString
End Function

''' <summary>
''' Year and month are joined without zero-padding, so a value in month 3 produces a date parameter
''' ending in -3.
''' </summary>
Public Function GetMonthArchiveUrl(ByVal dtmYearMonth As DateTime, ByVal intCurrentPage As Integer) As String
Return Me.Page.BlogRootUrl & "Catalog.aspx?date=" & Year(dtmYearMonth) & "-" & Month(dtmYearMonth) & "&amp;page=" & intCurrentPage.ToString
End Function

Public Function GetAuthorArticlesUrl(ByVal intAuthorId As Integer, ByVal intCurrentPage As Integer) As String
Return Me.Page.BlogRootUrl & "Catalog.aspx?auth=" & intAuthorId & "&amp;page=" & intCurrentPage.ToString
End Function
    
    Public Function GetAuthorArticlesUrl(ByVal user As TUser) As String
        Return Me.Page.BlogRootUrl & "Catalog.aspx?auth=" & user.ID
    End Function

''' <summary>
''' The tag text is URL-encoded so that spaces or ampersands in a tag cannot break the query string.
''' </summary>
Public Function GetTagArticlesUrl(ByVal strTag As String, ByVal intCurrentPage As Integer) As String
Return Me.Page.BlogRootUrl & "Catalog.aspx?tag=" & Server.UrlEncode(strTag) & "&amp;page=" & intCurrentPage.ToString
End Function
    
    Public Function GetTagArticlesUrl(ByVal tag As TTag) As String
        Return Me.Page.BlogRootUrl & "Catalog.aspx?tags=" & Me.BlogContext.HttpContext.Server.UrlEncode(tag.Name)
    End Function

Public Function GetDefaultPageUrl(ByVal intCurrentPage As Integer) As String
Return Me.Page.BlogRootUrl & "Default.aspx?page=" & intCurrentPage.ToString
End Function

''' <summary>
''' Articles resolve to static files. Article 42 becomes the root, the static directory, a slash,
''' 42, a dot and the configured static extension.
''' </summary>
Public Function GetArticleUrl(ByVal articleId As Integer) As String
        Return Me.Page.BlogRootUrl & BlogConfig.STATIC_DIRECTORY & "/" & articleId.ToString & "." & BlogConfig.STATIC_TYPE
    End Function
    
Public Function GetTrackbackUrl(ByVal articleId As Integer) As String
Return Me.Page.BlogRootUrl & "Cmd.aspx?act=tb&amp;id=" & articleId
End Function
    
    ''' <summary>
    ''' Reuses the article's static URL and appends the comment anchor fragment.
    ''' </summary>
    Public Function GetCommentUrl(ByVal articleId As Integer) As String
        Return Me.GetArticleUrl(articleId) & "#comment"
    End Function

End Class

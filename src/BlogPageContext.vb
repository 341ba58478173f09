''' <summary>
''' What the page handlers and caches read of the page they work for: each member is the page's own
''' member of the same name.
''' </summary>
Public Class BlogPageContext
    ''' <summary>
    ''' The page every delegating property reads from. Each getter reads the page's member at the
    ''' moment it is called, so this object copies nothing and keeps no value of its own.
    ''' </summary>
    Private ReadOnly _page As BlogPageBase
    ''' <summary>
    ''' Kept apart from the page: it is the context handed to the constructor and is not read from
    ''' the page.
    ''' </summary>
    Private ReadOnly _httpContext As HttpContext

    ''' <summary>
    ''' Neither argument is checked. A null page only fails later, when a delegating property is
    ''' first read and throws NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal page As BlogPageBase, ByVal context As HttpContext)
        _page = page
        _httpContext = context
    End Sub

    Public ReadOnly Property Page() As BlogPageBase
        Get
            Return _page
        End Get
    End Property

    Public ReadOnly Property HttpContext() As HttpContext
        Get
            Return _httpContext
        End Get
    End Property

    Public ReadOnly Property BlogConfig() As BlogConfiguration
        Get
            ' This getter and those below it cache nothing here: two reads may give different
            ' results if the page's member changes between them.
            Return _page.BlogConfig
        End Get
    End Property

    Public ReadOnly Property Messages() As BlogMessages
        Get
            Return _page.Messages
        End Get
    End Property

    Public ReadOnly Property BlogPath() As String
        Get
            Return _page.BlogPath
        End Get
    End Property

    Public ReadOnly Property CurrentUser() As PageUser
        Get
            Return _page.CurrentUser
        End Get
    End Property

    Public ReadOnly Property Categories() As PageCategoryCache
        Get
            Return _page.Categories
        End Get
    End Property

    Public ReadOnly Property Users() As PageUserCache
        Get
            Return _page.Users
        End Get
    End Property

    Public ReadOnly Property Tags() As PageTagCache
        Get
            Return _page.Tags
        End Get
    End Property

    Public ReadOnly Property UbbHtmlHandler() As IUbbHtmlHandler
        Get
            Return _page.UbbHtmlHandler
        End Get
    End Property

    Public ReadOnly Property GlobalCache() As GlobalCache
        Get
            Return _page.GlobalCache
        End Get
    End Property
End Class

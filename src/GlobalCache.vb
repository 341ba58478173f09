' Serves one blog's index, configuration, messages and template or include file text from the
' ASP.NET cache, loading from disk on a miss. Every key is prefixed with the blog's GUID, so
' several blogs in one application keep separate entries. Every insert carries a CacheDependency
' on its source file, so editing that file evicts the entry and the next read reloads it. Text
' files go through getFileCache, which resolves a key to a path using a list built once per
' instance by initFileCacheList.
Imports System.Web
Imports com.galrefen.WSORM

Public Class GlobalCache
    
    ''' <summary>
    ''' Supplies the HttpContext, the physical blog folder and the page values. Every member reads
    ''' through it, so it must not be Nothing.
    ''' </summary>
    Private _blogContext As BlogPageContext

    Public Sub New(ByVal blogContext As BlogPageContext)
        _blogContext = blogContext
    End Sub

    Private ReadOnly Property context() As Web.HttpContext
        Get
            Return _blogContext.HttpContext
        End Get
    End Property

    Private ReadOnly Property blogPath() As String
        Get
            Return _blogContext.BlogPath
        End Get
    End Property

    ''' <summary>
    ''' Prefix for every cache key created here. It must differ between blogs sharing one
    ''' application, or their entries overwrite each other.
    ''' </summary>
    Private ReadOnly Property blogGuid() As String
        Get
            Return _blogContext.Page.BlogGuid
        End Get
    End Property
    ''' <summary>
    ''' Read on each IncludeNavbar call and never cached.
    ''' </summary>
    Private ReadOnly Property blogRootUrl() As String
        Get
            Return _blogContext.Page.BlogRootUrl
        End Get
    End Property

    Protected ReadOnly Property Application() As Web.HttpApplicationState
        Get
            Return _blogContext.HttpContext.Application
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for a missing file instead of calling TextFileHelper, so in
    ''' getFileCache an absent include yields empty text rather than an exception.
    ''' </summary>
    Protected Function LoadFromFile(ByVal strFullName As String, ByVal strCharset As String) As String

        If IO.File.Exists(strFullName) = False Then
            Return ""
        End If
        Return TextFileHelper.LoadFromFile(strFullName, strCharset)
    End Function

    ''' <summary>
    ''' Writes through TextFileHelper without touching the cache. Any entry built from the same file
    ''' is dropped by its CacheDependency once the file changes.
    ''' </summary>
    Protected Sub SaveToFile(ByVal strFullName As String, ByVal strContent As String, ByVal strCharset As String)

        TextFileHelper.SaveToFile(strFullName, strContent, strCharset)

    End Sub
    Public ReadOnly Property BlogIndex() As BlogIndex
        Get
            Dim cacheKey As String = blogGuid & "BLOG_INDEX"

            ' A hit hands the same BlogIndex instance to every request, so a caller that modifies
            ' it changes what other requests see until the file changes.
            Dim cached As Object = context.Cache.Item(cacheKey)
            If cached IsNot Nothing Then
                Return CType(cached, BlogIndex)
            Else
                ' The index lives in the blog's CACHE folder. A BlogIndex.Save to this path evicts
                ' the entry through the dependency inserted below.
                Dim strPath As String = IO.Path.Combine(blogPath, "CACHE/blogindex.cache")

                Dim objBlogIndex As BlogIndex

                objBlogIndex = Global.com.galrefen.WSBLog.BlogIndex.LoadBlogIndex(strPath)

                ' A missing file returns Nothing without inserting anything, so every later call
                ' checks the disk again until the file appears.
                If objBlogIndex Is Nothing Then
                    Return Nothing
                End If

                ' The dependency is created only after a successful load, on the same path just
                ' read.
                context.Cache.Insert(cacheKey, objBlogIndex, New Caching.CacheDependency(strPath))

                Return objBlogIndex

            End If
        End Get
    End Property

    ''' <summary>
    ''' Same load-and-cache pattern as BlogIndex, for blogconfig.xml at the blog root. A Nothing
    ''' from BlogConfiguration.LoadFromFile is returned without being cached.
    ''' </summary>
    Public ReadOnly Property BlogConfig() As BlogConfiguration
        Get
            Dim cacheKey As String = blogGuid & "BLOG_CONFIG"

            Dim cached As Object = context.Cache.Item(cacheKey)
            If cached IsNot Nothing Then
                Return CType(cached, BlogConfiguration)
            Else
                Dim strPath As String = IO.Path.Combine(blogPath, "blogconfig.xml")

                Dim objBlogConfig As BlogConfiguration

                objBlogConfig = BlogConfiguration.LoadFromFile(strPath)

                If objBlogConfig Is Nothing Then
                    Return Nothing
                End If

                context.Cache.Insert(cacheKey, objBlogConfig, New Caching.CacheDependency(strPath))

                Return objBlogConfig


            End If

        End Get
    End Property

    ''' <summary>
    ''' Same pattern for blogmessages.xml. The key suffix differs from the other two, so all three
    ''' entries live side by side under one GUID prefix.
    ''' </summary>
    Public ReadOnly Property BlogMessages() As BlogMessages
        Get
            Dim key As String = blogGuid & "BLOG_MESSAGES"
            Dim cached As Object = context.Cache.Item(key)
            If cached IsNot Nothing Then
                Return CType(cached, BlogMessages)
            Else
                Dim strPath As String = IO.Path.Combine(blogPath, "blogmessages.xml")

                Dim objBlogMessages As BlogMessages

                objBlogMessages = Global.com.galrefen.WSBLog.BlogMessages.LoadFromFile(strPath)

                If objBlogMessages Is Nothing Then
                    Return Nothing
                End If

                context.Cache.Insert(key, objBlogMessages, New Caching.CacheDependency(strPath))

                Return objBlogMessages
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each Include property returns raw cached file text and is tagged with the template token it
    ''' stands for. The key passed to getFileCache must match a key in initFileCacheList exactly, or
    ''' the result is an empty string.
    ''' </summary>
    <HtmlExportTemplateItem("<#CACHE_INCLUDE_STATISTICS#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeStatistics() As String
        Get
            Return getFileCache("CACHE_INCLUDE_STATISTICS")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_FAVORITE#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property IncludeFavorite() As String
        Get
            Return getFileCache("CACHE_INCLUDE_FAVORITE")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_LINK#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property IncludeLink() As String
        Get
            Return getFileCache("CACHE_INCLUDE_LINK")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_MISC#>", CheckBeforeReplace:=True)> _
     Public ReadOnly Property IncludeMisc() As String
        Get
            Return getFileCache("CACHE_INCLUDE_MISC")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_CALENDAR#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeCalendar() As String
        Get
            Return getFileCache("CACHE_INCLUDE_CALENDAR")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_CALENDAR_NOW#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeCalendarNow() As String
        Get
            Return getFileCache("CACHE_INCLUDE_CALENDAR_NOW")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_COMMENTS#>", CheckBeforeReplace:=True)> _
     Public ReadOnly Property IncludeComments() As String
        Get
            Return getFileCache("CACHE_INCLUDE_COMMENTS")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_PREVIOUS#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property IncludePrevious() As String
        Get
            Return getFileCache("CACHE_INCLUDE_PREVIOUS")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_ARCHIVES#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property IncludeArchives() As String
        Get
            Return getFileCache("CACHE_INCLUDE_ARCHIVES")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_TAGS#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property IncludeTags() As String
        Get
            Return getFileCache("CACHE_INCLUDE_TAGS")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_CATALOG#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeCatalog() As String
        Get
            Return getFileCache("CACHE_INCLUDE_CATALOG")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_NAVBAR#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeNavbar() As String
        Get
            Dim strNavbar As String = getFileCache("CACHE_INCLUDE_NAVBAR")

            ' The navbar is the only include rewritten after loading: four spellings of the host
            ' token are replaced with blogRootUrl. The cache keeps the raw text, so the
            ' replacement runs on every call and always follows the current root URL.
            strNavbar = Replace(strNavbar, "<#ZC_BLOG_HOST#>", blogRootUrl)
            strNavbar = Replace(strNavbar, "<%=ZC_BLOG_HOST%>", blogRootUrl)
            strNavbar = Replace(strNavbar, "<#BlogRootUrl#>", blogRootUrl)
            strNavbar = Replace(strNavbar, "<%=BlogRootUrl%>", blogRootUrl)

            Return strNavbar


        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_AUTHORS#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeAuthors() As String
        Get
            Return getFileCache("CACHE_INCLUDE_AUTHORS")
        End Get
    End Property

    <HtmlExportTemplateItem("<#CACHE_INCLUDE_TRACKBACKS#>", CheckBeforeReplace:=True)> _
      Public ReadOnly Property IncludeTrackbacks() As String
        Get
            Return getFileCache("CACHE_INCLUDE_TRACKBACKS")
        End Get
    End Property

    ''' <summary>
    ''' The three INCLUDE_GOOGLE_ properties carry a token without CheckBeforeReplace:=True, but
    ''' read their files the same way.
    ''' </summary>
    <HtmlExportTemplateItem("<#INCLUDE_GOOGLE_SITESEARCH#>")> _
    Public ReadOnly Property IncludeGoogleSiteSearch() As String
        Get
            Return getFileCache("INCLUDE_GOOGLE_SITESEARCH")
        End Get
    End Property

    <HtmlExportTemplateItem("<#INCLUDE_GOOGLE_ADSENSE#>")> _
    Public ReadOnly Property IncludeGoogleAdSense() As String
        Get
            Return getFileCache("INCLUDE_GOOGLE_ADSENSE")
        End Get
    End Property

    <HtmlExportTemplateItem("<#INCLUDE_GOOGLE_ANALYTICS#>")> _
    Public ReadOnly Property IncludeGoogleAnalytics() As String
        Get
            Return getFileCache("INCLUDE_GOOGLE_ANALYTICS")
        End Get
    End Property

    ''' <summary>
    ''' Template properties carry no token attribute. They return whole template files by key, with
    ''' the key spellings matching initFileCacheList as they stand.
    ''' </summary>
    Public ReadOnly Property TemplateArticleCommentPostVerify() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_COMMENTPOST-VERIFY")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleTag() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_TAG")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleTrackback() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_TRACKBACK")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleMuti() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE-MULTI")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleSingle() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE-SINGLE")
        End Get
    End Property

    Public ReadOnly Property TemplatePagebar() As String
        Get
            Return getFileCache("TEMPLATE_PAGEBAR")
        End Get
    End Property

    Public ReadOnly Property TemplateCatalog() As String
        Get
            Return getFileCache("TEMPLATE_CATALOG")
        End Get
    End Property

    Public ReadOnly Property TemplateDefault() As String
        Get
            Return getFileCache("TEMPLATE_DEFAULT")
        End Get
    End Property

    Public ReadOnly Property TemplateSearch() As String
        Get
            Return getFileCache("TEMPLATE_SEARCH")
        End Get
    End Property

    Public ReadOnly Property TemplateSingle() As String
        Get
            Return getFileCache("TEMPLATE_SINGLE")
        End Get
    End Property

    Public ReadOnly Property TemplateArticle() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleNavbarL() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_NVABAR_L")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleNavbarR() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_NVABAR_R")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleCommnet() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_COMMENT")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleCommnetPost() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE_COMMENTPOST")
        End Get
    End Property

    Public ReadOnly Property TemplateArticleMutiList() As String
        Get
            Return getFileCache("TEMPLATE_ARTICLE-MULTI-LIST")
        End Get
    End Property

    ''' <summary>
    ''' On a hit, returns the text cached under blogGuid &amp; cacheKey. On a miss, finds the file
    ''' for cacheKey, reads it as UTF-8, caches it with a file dependency and returns it. An unknown
    ''' cacheKey returns "" and caches nothing. A known key whose file is missing caches and returns
    ''' "" like any other content.
    ''' </summary>
    Private Function getFileCache(ByVal cacheKey As String) As String
        Dim foundCache As FileCache
        Dim key As String = blogGuid & cacheKey
        ' Read once: the entry can be evicted between two reads.
        Dim cached As Object = context.Cache.Item(key)
        If cached IsNot Nothing Then
            ' Entries this method stores under these keys are strings, so the Object converts to
            ' String on return.
            Return cached
        Else
            initFileCacheList()
            ' Linear first-match search over 33 entries, run only on a cache miss.
            For Each item As FileCache In _fileCacheList
                If item.CacheKey = cacheKey Then
                    foundCache = item
                    Exit For
                End If
            Next
            If foundCache Is Nothing Then
                Return ""
            Else
                Dim fileContent As String = ""
                Dim fullName As String
                ' Path.Combine returns its second argument unchanged when that argument is rooted,
                ' and a leading "/" counts as rooted, so prefixing "." keeps the file under
                ' blogPath. Example: "/INCLUDE/link.asp" becomes "./INCLUDE/link.asp" combined
                ' after blogPath. An empty FileName would make Substring throw.
                If foundCache.FileName.Substring(0, 1) = "/" Then
                    fullName = IO.Path.Combine(blogPath, "." & foundCache.FileName)
                Else
                    fullName = IO.Path.Combine(blogPath, foundCache.FileName)
                End If

                fileContent = LoadFromFile(fullName, "utf-8")
                ' The dependency is on the resolved full path, so editing one template file evicts
                ' only the entries built from it.
                context.Cache.Insert(key, fileContent, New Caching.CacheDependency(fullName))
                Return fileContent
            End If
        End If
    End Function

    ''' <summary>
    ''' Per-instance list of FileCache entries, Nothing until the first cache miss builds it.
    ''' </summary>
    Private _fileCacheList As ArrayList
    ''' <summary>
    ''' Builds the key-to-file list once per GlobalCache instance, and later calls return at once. A
    ''' new instance rebuilds it on its first miss.
    ''' </summary>
    Private Sub initFileCacheList()
        If _fileCacheList IsNot Nothing Then
            Return
        Else

            Dim list As New ArrayList

            list.Add(New FileCache("/INCLUDE/archives.asp", "CACHE_INCLUDE_ARCHIVES"))
            list.Add(New FileCache("/INCLUDE/authors.asp", "CACHE_INCLUDE_AUTHORS"))
            list.Add(New FileCache("/INCLUDE/calendar.asp", "CACHE_INCLUDE_CALENDAR"))
            list.Add(New FileCache("/INCLUDE/catalog.asp", "CACHE_INCLUDE_CATALOG"))
            list.Add(New FileCache("/INCLUDE/comments.asp", "CACHE_INCLUDE_COMMENTS"))
            list.Add(New FileCache("/INCLUDE/favorite.asp", "CACHE_INCLUDE_FAVORITE"))
            list.Add(New FileCache("/INCLUDE/link.asp", "CACHE_INCLUDE_LINK"))
            list.Add(New FileCache("/INCLUDE/misc.asp", "CACHE_INCLUDE_MISC"))
            list.Add(New FileCache("/INCLUDE/navbar.asp", "CACHE_INCLUDE_NAVBAR"))
            list.Add(New FileCache("/INCLUDE/previous.asp", "CACHE_INCLUDE_PREVIOUS"))
            list.Add(New FileCache("/INCLUDE/statistics.asp", "CACHE_INCLUDE_STATISTICS"))
            list.Add(New FileCache("/INCLUDE/tags.asp", "CACHE_INCLUDE_TAGS"))
            ' CALENDAR and CALENDAR_NOW read the same calendar.asp but are cached under separate
            ' keys, each with its own dependency on that file.
            list.Add(New FileCache("/INCLUDE/calendar.asp", "CACHE_INCLUDE_CALENDAR_NOW"))
            list.Add(New FileCache("/INCLUDE/trackbacks.asp", "CACHE_INCLUDE_TRACKBACKS"))
            list.Add(New FileCache("/INCLUDE/google_sitesearch.html", "INCLUDE_GOOGLE_SITESEARCH"))
            list.Add(New FileCache("/INCLUDE/google_adsense.html", "INCLUDE_GOOGLE_ADSENSE"))
            list.Add(New FileCache("/INCLUDE/google_analytics.html", "INCLUDE_GOOGLE_ANALYTICS"))

            list.Add(New FileCache("/TEMPLATE/b_article_commentpost-verify.html", "TEMPLATE_ARTICLE_COMMENTPOST-VERIFY"))
            list.Add(New FileCache("/TEMPLATE/b_article_tag.html", "TEMPLATE_ARTICLE_TAG"))
            list.Add(New FileCache("/TEMPLATE/b_article_trackback.html", "TEMPLATE_ARTICLE_TRACKBACK"))
            list.Add(New FileCache("/TEMPLATE/b_article-multi.html", "TEMPLATE_ARTICLE-MULTI"))
            list.Add(New FileCache("/TEMPLATE/b_article-single.html", "TEMPLATE_ARTICLE-SINGLE"))
            list.Add(New FileCache("/TEMPLATE/b_pagebar.html", "TEMPLATE_PAGEBAR"))
            list.Add(New FileCache("/TEMPLATE/catalog.html", "TEMPLATE_CATALOG"))
            list.Add(New FileCache("/TEMPLATE/default.html", "TEMPLATE_DEFAULT"))
            list.Add(New FileCache("/TEMPLATE/search.html", "TEMPLATE_SEARCH"))
            list.Add(New FileCache("/TEMPLATE/single.html", "TEMPLATE_SINGLE"))
            list.Add(New FileCache("/TEMPLATE/article.html", "TEMPLATE_ARTICLE"))
            list.Add(New FileCache("/TEMPLATE/b_article_nvabar_l.html", "TEMPLATE_ARTICLE_NVABAR_L"))
            list.Add(New FileCache("/TEMPLATE/b_article_nvabar_r.html", "TEMPLATE_ARTICLE_NVABAR_R"))
            list.Add(New FileCache("/TEMPLATE/b_article_comment.html", "TEMPLATE_ARTICLE_COMMENT"))
            list.Add(New FileCache("/TEMPLATE/b_article_commentpost.html", "TEMPLATE_ARTICLE_COMMENTPOST"))
            list.Add(New FileCache("/TEMPLATE/b_article-multi-list.html", "TEMPLATE_ARTICLE-MULTI-LIST"))
            _fileCacheList = list
        End If

        
    End Sub

    ''' <summary>
    ''' Pairs a blog-relative file name, written with a leading "/", with the key it is cached
    ''' under.
    ''' </summary>
    Private Class FileCache
        Public FileName As String
        Public CacheKey As String
        Public Sub New(ByVal strFileName As String, ByVal strCacheKey As String)
            Me.FileName = strFileName
            Me.CacheKey = strCacheKey
        End Sub
    End Class
End Class

' Builds the HTML for one list page of blog articles: the home page, a category, an author, a tag,
' a month archive or a search result. Each public Build method sets the list type, the current
' page and the page count, fetches that page's articles through ArticleManager, then calls
' innerExport to fill the chosen template from this object's attribute-marked properties. All
' builders except search first look for a cached HTML file under CACHE and write one after a fresh
' build. On a cache hit only Html is set. Callers read the finished page from Html after a Build
' call.
Option Explicit On
Imports System.Text
Imports System.Web
Public Class PageArticleList
    Inherits PageHandlerBase
    ''' <summary>
    ''' Passed to every PageArticle in ArticleList; each builder overwrites it, and search forces
    ''' SearchArticle.
    ''' </summary>
    Private _articleExportType As PageArticleExportTypes = PageArticleExportTypes.MutiArticle
    ''' <summary>
    ''' Ceiling of the matching article count divided by DisplayCount, so 0 when nothing matches; it
    ''' stays 0 for search, which hides the page bar.
    ''' </summary>
    Private _pageCount As Integer
    ''' <summary>
    ''' One-based page number as given to the builder; PageBarPrevious treats 1 as the first page.
    ''' </summary>
    Private _currentPage As Integer
    Private _articles() As TArticle
    Private _listType As PageArticleListTypes

    ''' <summary>
    ''' Set either by innerExport or straight from a cache file, and returned unchanged by Html.
    ''' </summary>
    Private _html As String

    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub

    Public ReadOnly Property ListType() As PageArticleListTypes
        Get
            Return Me._listType
        End Get
    End Property

    Public ReadOnly Property Html() As String
        Get
            Return _html
        End Get
    End Property

    ''' <summary>
    ''' Only DefaultPage and SearchResult have their own templates; category, author, tag and month
    ''' lists all share the catalog template.
    ''' </summary>
    Public ReadOnly Property Template() As String
        Get
            If Me.ListType = PageArticleListTypes.DefaultPage Then
                Return BlogContext.GlobalCache.TemplateDefault
            ElseIf Me.ListType = PageArticleListTypes.SearchResult Then
                Return BlogContext.GlobalCache.TemplateSearch
            Else
                Return BlogContext.GlobalCache.TemplateCatalog
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each ID is followed by an underscore, so IDs 5 and 9 give "5_9_". The result is empty unless
    ''' both view-count settings are on and articles were loaded.
    ''' </summary>
    <HtmlExportTemplateItem("<#article/id#>")> _
    Public ReadOnly Property ArticleIds() As String
        Get
            Dim result As String = ""
            If BlogConfig.VIEW_COUNT And BlogConfig.SHOW_LIST_VIEW_COUNT Then
                If Me._articles Is Nothing Then
                    Return result
                End If
                For Each article As TArticle In Me._articles
                    result &= article.ID.ToString & "_"
                Next
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The site description is the fallback only while the field is Nothing; setting an empty
    ''' string keeps the empty value.
    ''' </summary>
    Private fPageDescription As String
    <HtmlExportTemplateItem("<#PageDescription#>")> _
    Public Property PageDescription() As String
        Get
            If fPageDescription Is Nothing Then Return Page.WebSiteDescription
            Return fPageDescription
        End Get
        Set(ByVal Value As String)
            fPageDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Category and tag builders write the field directly, putting the HTML-encoded name in front
    ''' of the site keywords.
    ''' </summary>
    Private fPageKeywords As String
    <HtmlExportTemplateItem("<#PageKeywords#>")> _
    Public Property PageKeywords() As String
        Get
            If fPageKeywords Is Nothing Then Return Page.WebSiteKeywords
            Return fPageKeywords
        End Get
        Set(ByVal Value As String)
            fPageKeywords = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as the blog subtitle; each builder except the default page replaces it.
    ''' </summary>
    Private _title As String = BlogConfig.BlogSubTitle
    <HtmlExportTemplateItem("<#BlogTitle#>")> _
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    ''' <summary>
    ''' Page size used both for the page-count division and for the article queries, so it must be
    ''' set before a Build call.
    ''' </summary>
    Private _displayCount As Integer = BlogConfig.DISPLAY_COUNT
    Public Property DisplayCount() As Integer
        Get
            Return _displayCount
        End Get
        Set(ByVal Value As Integer)
            _displayCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a month archive outside the current year and month gets a script that asks
    ''' JSHelper.aspx for that month's calendar. Every other case, the current month included, falls
    ''' back to the cached current calendar, because strCalendar starts as Nothing.
    ''' </summary>
    <HtmlExportTemplateItem("<#CACHE_INCLUDE_CALENDAR_NOW#>")> _
    Public ReadOnly Property CalendarExport() As String
        Get
            Dim strCalendar As String
            If Me.ListType = PageArticleListTypes.MonthArchive Then
                Dim dt1 As DateTime = Me._archiveDate
                If Not (dt1.Year = Now.Year And dt1.Month = Now.Month) Then
                    strCalendar = "<script language=""JavaScript"" src=""" & Page.BlogRootUrl & "JSHelper.aspx?date=" & Me._archiveDate.ToString("yyyy-MM-dd") & """ type=""text/javascript""></script>"
                End If
            End If
            If strCalendar Is Nothing OrElse strCalendar.Length = 0 Then
                strCalendar = BlogContext.GlobalCache.IncludeCalendarNow
            End If
            Return strCalendar
        End Get
    End Property

    ''' <summary>
    ''' Null entries are skipped, and an article whose Export returns False adds nothing. A null or
    ''' empty array gives an empty string.
    ''' </summary>
    <HtmlExportTemplateItem("<#template:article-multi#>")> _
    Public ReadOnly Property ArticleList() As String
        Get
            Dim sb As New StringBuilder
            If Not IsNothing(Me._articles) AndAlso Me._articles.Length > 0 Then
                For idx As Integer = 0 To Me._articles.Length - 1
                    If Not IsNothing(Me._articles(idx)) Then
                        Dim pa As New PageArticle(Me.BlogContext, Me._articles(idx))
                        If pa.Export(Me._articleExportType) Then
                            sb.Append(pa.Html)
                            sb.Append(ControlChars.CrLf)
                        End If
                    End If
                Next
            End If
            Return sb.ToString
        End Get
    End Property


    ''' <summary>
    ''' Uses the ID field stored by the matching builder. DefaultPage and SearchResult both fall
    ''' through to the default-page URL, so the "#" start value is always replaced.
    ''' </summary>
    Private Function getPageUrl(ByVal intPage As Integer) As String
        Dim result As String = "#"
        Dim pum As New PageUrlManager(Me.BlogContext)
        If Me.ListType = PageArticleListTypes.Category Then
            result = pum.GetCategoryArticlesUrl(Me._cateId, intPage)
        ElseIf Me.ListType = PageArticleListTypes.MonthArchive Then
            result = pum.GetMonthArchiveUrl(Me._archiveDate, intPage)
        ElseIf Me.ListType = PageArticleListTypes.Author Then
            result = pum.GetAuthorArticlesUrl(Me._authorId, intPage)
        ElseIf Me.ListType = PageArticleListTypes.Tag Then
            result = pum.GetTagArticlesUrl(Me._tagName, intPage)
        Else
            result = pum.GetDefaultPageUrl(intPage)
        End If
        Return result
    End Function

    ''' <summary>
    ''' No link on page 1; otherwise the link points one page back.
    ''' </summary>
    <HtmlExportTemplateItem("<#template:pagebar_previous#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property PageBarPrevious() As String
        Get
            If Me._currentPage = 1 Then
                Return ""
            End If
            Dim strPageUrl As String = Me.getPageUrl(Me._currentPage - 1)
            Return "<a href=""" & strPageUrl & """>" & Messages.MSG_PREVIOUS_ARTICLE & "</a>"
        End Get
    End Property

    ''' <summary>
    ''' No link on the last page or beyond, which includes a page count of 0.
    ''' </summary>
    <HtmlExportTemplateItem("<#template:pagebar_next#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property PageBarNext() As String
        Get
            If Me._currentPage >= Me._pageCount Then
                Return ""
            End If
            Dim strPageUrl As String = Me.getPageUrl(Me._currentPage + 1)
            Return "<a href=""" & strPageUrl & """>" & Messages.MSG_NEXT_ARTICLE & "</a>"
        End Get
    End Property

    ''' <summary>
    ''' Fills TemplatePagebar once per entry: a first-page entry labelled with two left angle marks,
    ''' a run of numbered pages, then a last-page entry labelled with two right angle marks.
    ''' </summary>
    <HtmlExportTemplateItem("<#template:pagebar#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property PageBarExport() As String
        Get
            ' With no pages there is no bar at all, not even the first and last entries.
            If Me._pageCount <= 0 Then
                Return ""
            End If
            Dim start As Integer
            Dim [end] As Integer
            Dim strTemplate As String = BlogContext.GlobalCache.TemplatePagebar
            Dim sb As New StringBuilder
            Dim strPageUrl As String = Me.getPageUrl(1)
            Dim output As String = strTemplate
            output = Replace(output, "<#pagebar/page/url#>", strPageUrl)
            output = Replace(output, "<#pagebar/page/number#>", "&lt;&lt;")
            sb.Append(output)
            ' The window starts at the current page and spans PAGEBAR_COUNT plus one numbers. It
            ' moves back one page once the current page passes PAGEBAR_COUNT and is clamped to end
            ' at the last page. With PAGEBAR_COUNT 5 and 20 pages, page 8 gives 7 to 12, and page
            ' 18 gives 17 to 22, clamped to 15 to 20.
            If Me._pageCount > BlogConfig.PAGEBAR_COUNT Then
                start = Me._currentPage
                [end] = Me._currentPage + BlogConfig.PAGEBAR_COUNT
                If start > BlogConfig.PAGEBAR_COUNT Then
                    start -= 1
                    [end] -= 1
                End If
                If [end] > Me._pageCount Then
                    [end] = Me._pageCount
                    start = Me._pageCount - BlogConfig.PAGEBAR_COUNT
                End If
            Else
                ' When the pages fit within PAGEBAR_COUNT, every page from 1 on is listed.
                start = 1
                [end] = Me._pageCount
            End If
            For page As Integer = start To [end]
                strPageUrl = Me.getPageUrl(page)
                output = strTemplate
                output = Replace(output, "<#pagebar/page/url#>", strPageUrl)
                output = Replace(output, "<#pagebar/page/number#>", page.ToString)
                sb.Append(output)
            Next
            strPageUrl = Me.getPageUrl(Me._pageCount)
            output = strTemplate
            output = Replace(output, "<#pagebar/page/url#>", strPageUrl)
            output = Replace(output, "<#pagebar/page/number#>", "&gt;&gt;")
            sb.Append(output)
            Return sb.ToString
        End Get
    End Property

    ''' <summary>
    ''' Three passes, each run on the previous pass's output: this object's tokens, then Messages
    ''' tokens, then config tokens. The return value is Nothing, read as False, and every caller
    ''' here ignores it.
    ''' </summary>
    Private Function innerExport() As Boolean
        Dim export As New HtmlExport(Me.Template)
        Me._html = export.Export(Me)
        export = New HtmlExport(Me.Html)
        Me._html = export.Export(Me.Messages)
        export = New HtmlExport(Me.Html)
        Me._html = export.Export(BlogContext.BlogConfig)
        Return Nothing
    End Function

#Region "查询结果"
    ''' <summary>
    ''' Search results are never cached and are capped at SEARCH_COUNT articles. The list type and
    ''' export type are set even for a blank query.
    ''' </summary>
    Public Function BuildSearchResult(ByVal strQuestion As String) As Boolean
        Dim result As Boolean
        Me._articleExportType = PageArticleExportTypes.SearchArticle
        Me._listType = PageArticleListTypes.SearchResult
        ' A null or blank query skips the search, but the page is still exported, with _articles
        ' left as it was.
        If Not strQuestion Is Nothing AndAlso strQuestion.Trim.Length > 0 Then
            strQuestion = strQuestion.Trim
            ' The title is HTML-encoded because it echoes the visitor's query into the page.
            Me.Title = Server.HtmlEncode(strQuestion)
            If Len(strQuestion) = 0 Then
                Return True
            End If
            ' When CheckRegExp matches this rule, the method returns False before export, so Html
            ' stays unset.
            If Me.CheckRegExp(strQuestion, "[nojapan]") Then
                Return result
            End If
            Dim am As New ArticleManager
            Me._articles = am.SearchArticles(strQuestion, BlogConfig.SEARCH_COUNT)
        End If
        ' Page count stays 0 for search, so both pager links and the page bar come out empty.
        Me.innerExport()
        Return True
    End Function
#End Region

#Region "分类缓存"
    ''' <summary>
    ''' Gives yyMMdd followed by a two-digit, 24-hour hour, minute and second, for example 7
    ''' becoming "07". Because the stamp is the index's creation time, a rebuilt index changes the
    ''' prefix, and older cache files simply stop matching.
    ''' </summary>
    Private Function getFileNameTime(ByVal dt1 As DateTime) As String
        Return dt1.ToString("yyMMdd") & _
                Right("0" & dt1.Hour.ToString, 2) & _
                Right("0" & dt1.Minute.ToString, 2) & _
                Right("0" & dt1.Second.ToString, 2)
    End Function

    Private _cateId As Integer
    ''' <summary>
    ''' A cache file is keyed by index stamp, category ID and page, for example
    ''' "_category_3_page_2.html". A hit returns at once, without setting the list type or page
    ''' fields.
    ''' </summary>
    Public Function BuildCategoryArticles(ByVal intCateId As Integer, ByVal intPage As Integer, ByVal articleExportType As PageArticleExportTypes) As Boolean
        Dim bi As BlogIndex = Me.BlogContext.GlobalCache.BlogIndex
        ' Without a cached index, a fresh BlogIndex supplies both the file-name stamp and the
        ' article counts.
        If bi Is Nothing Then
            bi = New BlogIndex
        End If
        Dim strFileName As String = IO.Path.Combine(BlogPath, "CACHE/" & getFileNameTime(bi.CreateTime) & "_category_" & intCateId.ToString & "_page_" & intPage.ToString & ".html")
        If IO.File.Exists(strFileName) Then
            Me._html = Me.LoadFromFile(strFileName, "utf-8")
            Return True
        End If
        Me._articleExportType = articleExportType
        Me._listType = PageArticleListTypes.Category
        Me._currentPage = intPage
        Me._cateId = intCateId
        ' Math.Ceiling works on the Double quotient: 23 articles with DisplayCount 10 gives 2.3,
        ' which rounds up to 3 pages.
        Dim pageCount As Integer = Math.Ceiling(bi.GetCategoryArticleCount(intCateId) / Me.DisplayCount)
        Me._pageCount = pageCount
        Me.Title = (Me.Categories.Item(intCateId)).Name
        Me.fPageKeywords = Server.HtmlEncode((Me.Categories.Item(intCateId)).Name) & " " & Page.WebSiteKeywords
        Dim am As New ArticleManager
        ' The category goes in the third QueryArticles argument and 0 in the author argument, the
        ' reverse of BuildAuthorArticles.
        Me._articles = am.QueryArticles(Me.DisplayCount, intPage, intCateId, 0, Nothing)
        Me.innerExport()
        ' Written after export, so the next request with the same index stamp and page loads this
        ' file.
        Me.SaveToFile(strFileName, _html, "utf-8")
        Return True
    End Function

    Private _authorId As Integer
    ''' <summary>
    ''' Follows the same cache-then-build order as BuildCategoryArticles, keyed on the author ID and
    ''' titled with the user's name.
    ''' </summary>
    Public Function BuildAuthorArticles(ByVal intAuthorId As Integer, ByVal intPage As Integer, ByVal articleExportType As PageArticleExportTypes) As Boolean
        Dim bi As BlogIndex = Me.BlogContext.GlobalCache.BlogIndex
        If bi Is Nothing Then
            bi = New BlogIndex
        End If
        Dim strFileName As String = IO.Path.Combine(BlogPath, "CACHE/" & getFileNameTime(bi.CreateTime) & "_author_" & intAuthorId.ToString & "_page_" & intPage.ToString & ".html")
        If IO.File.Exists(strFileName) Then
            Me._html = Me.LoadFromFile(strFileName, "utf-8")
            Return True
        End If
        Me._articleExportType = articleExportType
        Me._listType = PageArticleListTypes.Author
        Me._currentPage = intPage
        Me._authorId = intAuthorId
        Dim pageCount As Integer = Math.Ceiling(bi.GetAuthorArticleCount(intAuthorId) / Me.DisplayCount)
        Me._pageCount = pageCount
        Me.Title = (Me.Users.Item(intAuthorId)).Name
        Dim am As New ArticleManager
        Me._articles = am.QueryArticles(Me.DisplayCount, intPage, 0, intAuthorId, Nothing)
        Me.innerExport()
        Me.SaveToFile(strFileName, _html, "utf-8")
        Return True
    End Function
#End Region

#Region "标签缓存"
    Private _tagName As String
    ''' <summary>
    ''' Unlike the category and author builders, this one sets the list fields and title before the
    ''' cache check, because the cache key needs the tag ID looked up by name.
    ''' </summary>
    Public Function BuildTagArticles(ByVal strTagName As String, ByVal intPage As Integer, ByVal articleExportType As PageArticleExportTypes) As Boolean
        Me._articleExportType = articleExportType
        Me._listType = PageArticleListTypes.Tag
        Me._currentPage = intPage
        Dim intTagId As Integer
        If Not strTagName Is Nothing Then
            Dim tag As TTag = Me.Tags.GetTagInfoByName(strTagName)
            If Not tag Is Nothing Then
                intTagId = tag.ID
                Me.fPageKeywords = Server.HtmlEncode(tag.Name) & " " & Page.WebSiteKeywords
            End If
            ' The title uses the encoded name as requested, not the stored tag name.
            Me.Title = Server.HtmlEncode(strTagName)
        End If
        Me._tagName = strTagName
        Dim bi As BlogIndex = Me.BlogContext.GlobalCache.BlogIndex
        If bi Is Nothing Then
            bi = New BlogIndex
        End If
        ' The cache key uses the tag ID, not the name. An unknown or null name leaves the ID at 0,
        ' and its page, titled with that name, is built anew and never cached.
        Dim strFileName As String = IO.Path.Combine(BlogPath, "CACHE/" & getFileNameTime(bi.CreateTime) & "_tag_" & intTagId.ToString & "_page_" & intPage.ToString & ".html")
        If intTagId > 0 AndAlso IO.File.Exists(strFileName) Then
            Me._html = Me.LoadFromFile(strFileName, "utf-8")
            Return True
        End If
        ' An unknown tag queries counts and articles with ID 0.
        Dim pageCount As Integer = Math.Ceiling(bi.GetTagArticleCount(intTagId) / Me.DisplayCount)
        Me._pageCount = pageCount
        Dim am As New ArticleManager
        Me._articles = am.GetTagArticles(Me.DisplayCount, intPage, intTagId)
        Me.innerExport()
        If intTagId > 0 Then Me.SaveToFile(strFileName, _html, "utf-8")
        Return True
    End Function
#End Region

    Private _archiveDate As DateTime

    ''' <summary>
    ''' The cache key uses the month as yyyyMM, so any day within the same month maps to the same
    ''' file.
    ''' </summary>
    Public Function BuildMonthArchive(ByVal dtmYearMonth As DateTime, ByVal intPage As Integer, ByVal articleExportType As PageArticleExportTypes) As Boolean
        Dim bi As BlogIndex = Me.BlogContext.GlobalCache.BlogIndex
        If bi Is Nothing Then
            bi = New BlogIndex
        End If
        Dim strFileName As String = IO.Path.Combine(BlogPath, "CACHE/" & getFileNameTime(bi.CreateTime) & "_month_" & dtmYearMonth.ToString("yyyyMM") & "_page_" & intPage.ToString & ".html")
        If IO.File.Exists(strFileName) Then
            Me._html = Me.LoadFromFile(strFileName, "utf-8")
            Return True
        End If
        Me._articleExportType = articleExportType
        Me._listType = PageArticleListTypes.MonthArchive
        Me._currentPage = intPage
        Me._archiveDate = dtmYearMonth
        Dim pageCount As Integer = Math.Ceiling(bi.GetMonthArticleCount(dtmYearMonth) / Me.DisplayCount)
        Me._pageCount = pageCount
        ' MONTH_NAMES is indexed by the month number, 1 to 12, after the year.
        Me.Title = Year(dtmYearMonth) & " " & Messages.MONTH_NAMES(Month(dtmYearMonth))
        Dim am As New ArticleManager
        ' The month filter goes in the fifth argument, with 0 for both category and author.
        Me._articles = am.QueryArticles(Me.DisplayCount, intPage, 0, 0, dtmYearMonth)
        Me.innerExport()
        Me.SaveToFile(strFileName, _html, "utf-8")
        Return True
    End Function

    ''' <summary>
    ''' The export type is part of the cache name, so each type of home page gets its own file for
    ''' every page.
    ''' </summary>
    Public Function BuildDefaultPage(ByVal intPage As Integer, ByVal articleExportType As PageArticleExportTypes) As Boolean
        Dim bi As BlogIndex = Me.BlogContext.GlobalCache.BlogIndex
        If bi Is Nothing Then
            bi = New BlogIndex
        End If
        Dim strFileName As String = IO.Path.Combine(BlogPath, "CACHE/" & getFileNameTime(bi.CreateTime) & "_default_" & articleExportType.ToString & "_page_" & intPage.ToString & ".html")
        ' Like BuildTagArticles, this sets _currentPage before the cache check. On a hit in the
        ' other builders, the list fields keep their defaults and only Html is set.
        Me._currentPage = intPage
        If IO.File.Exists(strFileName) Then
            Me._html = Me.LoadFromFile(strFileName, "utf-8")
            Return True
        End If
        Me._articleExportType = articleExportType
        Me._listType = PageArticleListTypes.DefaultPage
        ' Pages come from the index's total article count, for example 41 articles with
        ' DisplayCount 10 giving 5 pages.
        Dim pageCount As Integer = Math.Ceiling(bi.TotalArticleCount / Me.DisplayCount)
        Me._pageCount = pageCount
        Dim am As New ArticleManager
        Me._articles = am.QueryArticles(Me.DisplayCount, intPage, 0, 0, Nothing)
        Me.innerExport()
        Me.SaveToFile(strFileName, _html, "utf-8")
        Return True
    End Function
End Class

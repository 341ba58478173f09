Imports System.Text
Imports System.Web
Imports System.Web.SessionState

Imports Galrefen.ASP.HtmlTemplate
Imports Galrefen.ASP.BlogServer
Imports Galrefen.ASP.BlogServer.Configuration
Imports com.galrefen.WSORM.Blog

Public Class PageArticle
    Inherits TArticle


#Region "ubbHtml"
    ''' <summary>
    ''' Filled only by Export and exposed through Html; it stays Nothing until Export has run at
    ''' least once, and each later Export call overwrites it.
    ''' </summary>
    Private _html As String

    Public ReadOnly Property Html() As String
        Get
            Return _html
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Sets up a brand-new, unsaved article with ID 0, no category and no author, and the current
    ''' time as its post time. _blogContext must be assigned first, because Title reads
    ''' BlogContext.Messages and IP reads Request, which goes through BlogContext.HttpContext.
    ''' </summary>
    Sub New(ByVal context As BlogPageContext)
        _blogContext = context
        PostTime = Now
        ID = 0
        CateID = 0
        AuthorID = 0
        ' A new article starts at level 4, which is also the lowest level at which
        ' CommentPostFormExport emits the comment form.
        Level = 4
        Title = BlogContext.Messages.MSG_UNTITLED_ARTICLE
        ' Records the client address from the server variables of the request that is creating the
        ' article.
        IP = Request.ServerVariables("REMOTE_ADDR")
    End Sub
    ''' <summary>
    ''' Wraps an already loaded TArticle for rendering; the context is set before CopyFrom so that
    ''' every context-backed property is usable right after construction.
    ''' </summary>
    Sub New(ByVal context As BlogPageContext, ByVal article As TArticle)
        _blogContext = context
        Me.CopyFrom(article)
    End Sub

#Region "Blog Instance"
    Private _blogContext As BlogPageContext
    Protected ReadOnly Property BlogContext() As BlogPageContext
        Get
            Return _blogContext
        End Get
    End Property
    Public ReadOnly Property BlogConfig() As BlogConfiguration
        Get
            Return BlogContext.BlogConfig
        End Get
    End Property

    Protected ReadOnly Property UbbHtmlHandler() As IUbbHtmlHandler
        Get
            Return BlogContext.UbbHtmlHandler
        End Get
    End Property

    ''' <summary>
    ''' URL-encodes through the current request's HttpServerUtility, so it needs BlogContext to
    ''' carry a live HttpContext.
    ''' </summary>
    Public Function EncodedUrl(ByVal source As String) As String
        Return Server.UrlEncode(source)
    End Function

    Public ReadOnly Property Url() As String
        Get
            ' A fresh PageUrlManager is built on each read, so the URL always reflects the current
            ' ID and context rather than a cached value.
            Dim urlManager As New PageUrlManager(BlogContext)
            Return urlManager.GetArticleUrl(Me.ID)
        End Get
    End Property


#End Region

#Region "Tags"
    ''' <summary>
    ''' Guards the lazy tag load shared by ArticleTagIds and ArticleTags, so tags are resolved at
    ''' most once per instance. The flag is raised only after loadTags returns, so a load that
    ''' throws is tried again on the next read.
    ''' </summary>
    Private haveTryLoadTags As Boolean = False
    Private _articleTagIds As Integer()
    Private _articleTags As TTag()

    ''' <summary>
    ''' Reads tag ids from the Tag text, which holds ids wrapped in braces. Example: "{3}{12}{x}"
    ''' has "}" removed to give "{3{12{x", then splits on "{" into "", "3", "12", "x". Blank and
    ''' non-numeric pieces are skipped, giving [3, 12]. A Nothing Tag yields Nothing, while a blank
    ''' Tag yields an empty array.
    ''' </summary>
    Private Function parseTagIdsFromFieldCache() As Integer()
        Dim idArray As New ArrayList
        If Tag Is Nothing Then Return Nothing

        If Tag.Trim() <> "" Then
            Dim source As String = Tag
            source = source.Replace("}", "")
            Dim ids() As String = source.Split("{")
            Dim i As Integer
            Dim strTmp As String
            Dim idTmp As Integer
            For i = 0 To ids.Length - 1
                If ids(i).Trim() <> "" Then
                    strTmp = ids(i).Trim
                    Try
                        ' IsNumeric also accepts values that CInt can't convert, such as numbers
                        ' too large for Integer; the empty Catch drops those pieces instead of
                        ' failing the whole parse.
                        If IsNumeric(strTmp) Then
                            idTmp = CInt(strTmp)
                            idArray.Add(idTmp)
                        End If
                    Catch
                    End Try
                End If
            Next
        End If
        ' ArrayList.ToArray with a type returns a general Array, which the function's Integer()
        ' return type narrows back.
        Return idArray.ToArray(GetType(Int32))
    End Function

    ''' <summary>
    ''' Maps ids to cached tag objects and keeps their order. Ids that TagsCache does not resolve
    ''' are dropped silently, so the result can be shorter than the input. A Nothing input is passed
    ''' through as Nothing rather than as an empty array.
    ''' </summary>
    Private Function tagIdsToTags(ByVal ids As Integer()) As TTag()
        If ids Is Nothing Then Return Nothing
        Dim tagsArray As New ArrayList
        Dim i As Integer
        For Each i In ids
            If Not TagsCache(i) Is Nothing Then
                tagsArray.Add(TagsCache(i))
            End If
        Next
        Return tagsArray.ToArray(GetType(TTag))
    End Function

    Private Sub loadTags()
        ' The configuration flag chooses the id source: either the denormalised Tag field parsed
        ' locally, or a TagManager lookup by article ID. Both paths then go through the same cache
        ' mapping.
        If BlogConfig.USE_ARTICLE_TAG_CACHE_FIELD Then
            _articleTagIds = parseTagIdsFromFieldCache()
        Else
            Dim mgr As New TagManager
            _articleTagIds = mgr.GetArticleTagIds(Me.ID)
        End If

        _articleTags = tagIdsToTags(_articleTagIds)
    End Sub

    Public ReadOnly Property ArticleTagIds() As Integer()
        Get
            ' Both tag properties trigger the same one-time load, so reading either one first
            ' fills both _articleTagIds and _articleTags.
            If Not haveTryLoadTags Then
                loadTags()
                haveTryLoadTags = True
            End If
            Return _articleTagIds
        End Get
    End Property

    Public ReadOnly Property ArticleTags() As TTag()
        Get
            If Not haveTryLoadTags Then
                loadTags()
                haveTryLoadTags = True
            End If
            Return _articleTags
        End Get
    End Property

    ''' <summary>
    ''' Nothing means "not set". Only Nothing falls back to the site-wide description, so an
    ''' explicit empty string is returned as it is.
    ''' </summary>
    Private fPageDescription As String
    <HtmlExportTemplateItem("<#PageDescription#>")> _
    Public Property PageDescription() As String
        Get
            If fPageDescription Is Nothing Then
                Return Page.WebSiteDescription
            Else
                Return fPageDescription
            End If
        End Get
        Set(ByVal value As String)
            fPageDescription = value
        End Set
    End Property

    Private fPageKeywords As String
    <HtmlExportTemplateItem("<#PageKeywords#>")> _
    Public Property PageKeywords() As String
        Get
            ' The keywords are rebuilt from scratch on every read, starting from an empty string.
            fPageKeywords = ""

            '2. Category name
            Dim strTmp As String = Server.HtmlEncode(Categories(CateID).Name)
            ' Each keyword is put in front of the text built so far. With category "News" and tags
            ' 3 = "a" and 12 = "b", the result grows from "News " to "a News " to "b a News ":
            ' tags come out in reverse id order ahead of the category, with a trailing space.
            If strTmp Is Nothing Then
            Else
                fPageKeywords = strTmp & " " & fPageKeywords
            End If

            '3. Tags
            Dim ids() As Integer = Me.ArticleTagIds
            If ids Is Nothing Then
            Else
                If ids.Length > 0 Then
                    Dim i, idTmp As Integer
                    For i = LBound(ids) To UBound(ids)
                        ' An id of 0 is skipped, and so is any id that TagsCache does not know.
                        ' Names are HTML-encoded before they are added.
                        If ids(i) <> 0 Then
                            idTmp = ids(i)
                            If TagsCache(idTmp) Is Nothing Then
                            Else
                                fPageKeywords = Server.HtmlEncode(TagsCache(idTmp).Name) & " " & fPageKeywords
                            End If
                        End If
                    Next
                End If
            End If

            '4. Blog
            If fPageKeywords = "" Then
                Return Page.WebSiteKeywords
            Else
                Return fPageKeywords
            End If
        End Get
        Set(ByVal value As String)
            fPageKeywords = value
        End Set
    End Property

    ''' <summary>
    ''' Every context-backed property below reads through BlogContext on each access, so they all
    ''' follow whatever the context holds at the time of the call.
    ''' </summary>
    Private ReadOnly Property Page() As BlogPageBase
        Get
            Return BlogContext.Page
        End Get
    End Property
    Protected ReadOnly Property BlogPath() As String
        Get
            Return BlogContext.BlogPath
        End Get
    End Property

    Protected ReadOnly Property Categories() As PageCategoryCache
        Get
            Return BlogContext.Categories
        End Get
    End Property
    Protected ReadOnly Property Users() As PageUserCache
        Get
            Return BlogContext.Users
        End Get
    End Property

    Protected ReadOnly Property TagsCache() As PageTagCache
        Get
            Return BlogContext.Tags
        End Get
    End Property

    Protected ReadOnly Property Request() As HttpRequest
        Get
            Return BlogContext.HttpContext.Request
        End Get
    End Property
    Protected ReadOnly Property Response() As HttpResponse
        Get
            Return BlogContext.HttpContext.Response
        End Get
    End Property
    Protected ReadOnly Property Session() As HttpSessionState
        Get
            Return BlogContext.HttpContext.Session
        End Get
    End Property
    Protected ReadOnly Property Server() As HttpServerUtility
        Get
            Return BlogContext.HttpContext.Server
        End Get
    End Property

#End Region

#Region "Pubic Properties"

    ''' <summary>
    ''' Set only by Export before the template is rendered. Template and the search-aware properties
    ''' read it while the export runs, so it takes its default value until Export is first called.
    ''' </summary>
    Private _exportType As PageArticleExportTypes
    Public ReadOnly Property ExportType() As PageArticleExportTypes
        Get
            Return _exportType
        End Get
    End Property
    Public ReadOnly Property Template() As String
        Get
            ' Search results and multi-article pages share the multi-article template, and the
            ' list mode has its own. Any value not matched here falls back to the single-article
            ' template.
            If ExportType = PageArticleExportTypes.SingleArticle Then
                Return BlogContext.GlobalCache.TemplateArticle
            ElseIf ExportType = PageArticleExportTypes.SearchArticle Then
                Return BlogContext.GlobalCache.TemplateArticleMuti
            ElseIf ExportType = PageArticleExportTypes.MutiArticle Then
                Return BlogContext.GlobalCache.TemplateArticleMuti
            ElseIf ExportType = PageArticleExportTypes.MutiArticleList Then
                Return BlogContext.GlobalCache.TemplateArticleMutiList
            Else
                Return BlogContext.GlobalCache.TemplateArticle
            End If
        End Get
    End Property
    Public ReadOnly Property Directory() As String
        Get
            Dim strTemp As String = BlogContext.BlogConfig.STATIC_DIRECTORY
            Return strTemp
        End Get
    End Property

    ''' <summary>
    ''' This and the other pass-through properties below only forward to the base class. They exist
    ''' so the placeholder attribute can be attached to the inherited value for HtmlExport.
    ''' </summary>
    <HtmlExportTemplateItem("<#BlogTitle#>")> _
    Public Shadows Property Title() As String
        Get
            Return MyBase.Title
        End Get
        Set(ByVal Value As String)
            MyBase.Title = Value
        End Set
    End Property
    <HtmlExportTemplateItem("<#article/trackback_url#>")> _
    Public ReadOnly Property TrackbackUrl() As String
        Get
            Dim urlManager As New PageUrlManager(BlogContext)
            Return urlManager.GetTrackbackUrl(ID)
        End Get
    End Property
    Public ReadOnly Property CommentUrl() As String
        Get
            Dim urlManager As New PageUrlManager(BlogContext)
            Return urlManager.GetCommentUrl(ID)
        End Get
    End Property
    Public ReadOnly Property WfwComment() As String
        Get
            Dim temp As String
            ' The ID is appended to the blog root URL without encoding, which is enough because it
            ' is a plain integer.
            temp = Page.BlogRootUrl & "xml-rpc/Comment.aspx?id=" & CStr(ID)
            Return temp
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/commentrss#>")> _
    Public ReadOnly Property WfwCommentRss() As String
        Get
            Dim temp As String
            temp = Page.BlogRootUrl & "Cmd.aspx?act=rss&id=" & CStr(ID)
            Return temp
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/commentposturl#>")> _
    Public ReadOnly Property CommentPostUrl() As String
        Get
            Dim temp As String
            temp = Page.BlogRootUrl & "Cmd.aspx?act=cmt"
            Return temp
        End Get
    End Property
    ''' <summary>
    ''' The stored Content goes through the blog's UBB-to-HTML handler on every read; nothing is
    ''' cached.
    ''' </summary>
    <HtmlExportTemplateItem("<#article/content#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property HtmlContent() As String
        Get
            Return UbbHtmlHandler.HandleArticle(Content)
        End Get
    End Property
    Public ReadOnly Property HtmlTitle() As String
        Get
            ' HTML-encodes the raw title so it can be placed in markup; HtmlTile builds on this
            ' for both search and normal output.
            Dim strTitle As String = Server.HtmlEncode(Title)
            Return strTitle
        End Get
    End Property
    Public ReadOnly Property HtmlIntro() As String
        Get
            Return UbbHtmlHandler.HandleArticle(Intro)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/intro#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property HtmlIntroExport() As String
        Get
            ' In search mode the excerpt is made from intro and content together. Both the text
            ' and the "q" query value are HTML-encoded before StringHelper.Search, so the two are
            ' compared in the same encoded form.
            If ExportType = PageArticleExportTypes.SearchArticle Then

                Return Search(Server.HtmlEncode(Intro & Content), Server.HtmlEncode(Request.QueryString("q")))
            Else
                ' Outside search mode, an article at level 2 shows the login-required message
                ' instead of its intro. Every other level gets the handled intro.
                If Level = 2 Then
                    Return BlogContext.Messages.MSG_LOGIN_TO_VIEW_HIDDEN_ARTICLE
                Else
                    Return HtmlIntro
                End If
            End If
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/url#>")> _
    Public ReadOnly Property HtmlUrl() As String
        Get
            ' Encodes the article URL for use inside HTML, for example in an href attribute.
            Dim strUrl As String = Server.HtmlEncode(Me.Url)
            Return strUrl
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/id#>")> _
  Public Overloads Property ID() As Integer
        Get
            Return MyBase.ID
        End Get
        Set(ByVal Value As Integer)
            MyBase.ID = Value
        End Set
    End Property

    <HtmlExportTemplateItem("<#article/level#>")> _
    Public Overloads Property Level() As Integer
        Get
            Return MyBase.Level
        End Get
        Set(ByVal Value As Integer)
            MyBase.Level = Value
        End Set
    End Property
    <HtmlExportTemplateItem("<#article/title#>")> _
    Public ReadOnly Property HtmlTile() As String
        Get
            ' Search mode passes the already encoded title and the encoded "q" query to
            ' StringHelper.Search. Every other mode returns the encoded title unchanged.
            If ExportType = PageArticleExportTypes.SearchArticle Then
                Return Search(HtmlTitle, Server.HtmlEncode(Request.QueryString("q")))
            Else
                Return HtmlTitle
            End If
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime#>")> _
  Public Overloads Property PostTime() As Date
        Get
            Return MyBase.PostTime
        End Get
        Set(ByVal Value As Date)
            MyBase.PostTime = Value
        End Set
    End Property

    <HtmlExportTemplateItem("<#article/commnums#>")> _
  Public Overloads Property CommNums() As Integer
        Get
            Return MyBase.CommNums
        End Get
        Set(ByVal Value As Integer)
            MyBase.CommNums = Value
        End Set
    End Property
    <HtmlExportTemplateItem("<#article/viewnums#>")> _
  Public Overloads Property ViewNums() As Integer
        Get
            Return MyBase.ViewNums
        End Get
        Set(ByVal Value As Integer)
            MyBase.ViewNums = Value
        End Set
    End Property
    <HtmlExportTemplateItem("<#article/trackbacknums#>")> _
  Public Overloads Property TrackbackNums() As Integer
        Get
            Return MyBase.TrackbackNums
        End Get
        Set(ByVal Value As Integer)
            MyBase.TrackbackNums = Value
        End Set
    End Property

    <HtmlExportTemplateItem("<#article/category/id#>")> _
    Public ReadOnly Property CategoryID() As Integer
        Get
            ' Every category property looks up CateID in the page category cache on each read, so
            ' they all reflect the cache entry for the current CateID.
            Return Categories(CateID).ID
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/category/name#>")> _
    Public ReadOnly Property CategoryName() As String
        Get
            Return Server.HtmlEncode(Categories(CateID).Name)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/category/order#>")> _
    Public ReadOnly Property CategoryOrder() As String
        Get
            Return Categories(CateID).Order.ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/category/count#>")> _
    Public ReadOnly Property CategoryCount() As Integer
        Get
            Return Categories(CateID).Count
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/category/url#>")> _
    Public ReadOnly Property CategoryUrl() As String
        Get
            ' The category URL is built from the cached category object and then HTML-encoded for
            ' placement in markup.
            Return Server.HtmlEncode( _
                New PageUrlManager(Me.BlogContext) _
                .GetCategoryArticlesUrl(Categories(CateID)) _
            )
        End Get
    End Property

    <HtmlExportTemplateItem("<#article/author/id#>")> _
    Public Overloads Property AuthorID() As Integer
        Get
            Return MyBase.AuthorID
        End Get
        Set(ByVal Value As Integer)
            MyBase.AuthorID = Value
        End Set
    End Property

    <HtmlExportTemplateItem("<#article/author/name#>")> _
    Public ReadOnly Property AuthorName() As String
        Get
            ' Like the category properties, each author property looks up AuthorID in the page
            ' user cache on every read.
            Return Users(AuthorID).Name
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/author/level#>")> _
    Public ReadOnly Property AuthorLevel() As String
        Get
            ' The user's numeric level is used directly as an index into the localized role-name
            ' array.
            Return BlogContext.Messages.USER_ROLE_NAMES(Users(AuthorID).Level)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/author/email#>")> _
    Public ReadOnly Property AuthorEmail() As String
        Get
            Return Users(AuthorID).Email
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/author/homepage#>")> _
    Public ReadOnly Property AuthorHomepage() As String
        Get
            Return Users(AuthorID).Homepage
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/author/count#>")> _
    Public ReadOnly Property AuthorCount() As Integer
        Get
            Return Users(AuthorID).Count
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/author/url#>")> _
    Public ReadOnly Property AuthorUrl() As String
        Get
            Dim strUrl As String
            strUrl = Server.HtmlEncode( _
                New PageUrlManager(Me.BlogContext) _
                .GetAuthorArticlesUrl(Users(AuthorID)) _
            )
            Return strUrl
        End Get
    End Property

    <HtmlExportTemplateItem("<#article/posttime/longdate#>")> _
    Public ReadOnly Property PosttimeLongdate() As String
        Get
            ' FormatDateTime with the named formats follows the current thread culture, so the
            ' same PostTime can render differently across cultures.
            Return FormatDateTime(PostTime, DateFormat.LongDate)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/shortdate#>")> _
    Public ReadOnly Property PosttimeShortdate() As String
        Get
            Return FormatDateTime(PostTime, DateFormat.ShortDate)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/longtime#>")> _
    Public ReadOnly Property PosttimeLongtime() As String
        Get
            Return FormatDateTime(PostTime, DateFormat.LongTime)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/shorttime#>")> _
    Public ReadOnly Property PosttimeShorttime() As String
        Get
            Return FormatDateTime(PostTime, DateFormat.ShortTime)
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/year#>")> _
    Public ReadOnly Property PosttimeYear() As String
        Get
            Return Year(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/month#>")> _
    Public ReadOnly Property PosttimeMonth() As String
        Get
            Return Month(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/monthname#>")> _
    Public ReadOnly Property PosttimeMonthName() As String
        Get
            ' Month returns 1 to 12 and is used directly as the index, so index 0 of the
            ' abbreviation array is never read here.
            Return BlogContext.Messages.MONTH_ABBREVIATIONS(Month(PostTime))
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/day#>")> _
    Public ReadOnly Property PosttimeDay() As String
        Get
            Return Microsoft.VisualBasic.DateAndTime.Day(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/weekday#>")> _
    Public ReadOnly Property PosttimeWeekday() As String
        Get
            ' Weekday with its default first day returns 1 for Sunday through 7 for Saturday; the
            ' number is output as it is.
            Return Microsoft.VisualBasic.DateAndTime.Weekday(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/weekdayname#>")> _
    Public ReadOnly Property PosttimeWeekdayName() As String
        Get
            ' Uses the same 1-based Weekday value as an index, so this code never reads index 0 of
            ' the array.
            Return BlogContext.Messages.WEEK_DAY_ABBREVIATIONS(Microsoft.VisualBasic.Weekday(PostTime))
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/hour#>")> _
    Public ReadOnly Property PosttimeHour() As String
        Get
            Return Microsoft.VisualBasic.Hour(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/minute#>")> _
    Public ReadOnly Property PosttimeMinute() As String
        Get
            Return Microsoft.VisualBasic.Minute(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/posttime/second#>")> _
    Public ReadOnly Property PosttimeSecond() As String
        Get
            Return Microsoft.VisualBasic.Second(PostTime).ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#file/id#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property QuotedFileIds() As String
        Get
            Dim temp As String = ""
            Dim aryTemp() As String
            Dim Counter As Integer
            ' Collects the ids of files quoted in content plus intro. Each non-blank id is
            ' followed by "_", so ["5", "", "9"] gives "5_9_", with a trailing separator and no
            ' leading one.
            aryTemp = ArticleManager.GetQuotedFileIds(Content & Intro)
            For Counter = 0 To UBound(aryTemp)
                If Not IsNothing(aryTemp(Counter)) And Trim(aryTemp(Counter)) <> "" Then
                    temp = temp & aryTemp(Counter) & "_"
                End If
            Next
            Return temp
        End Get
    End Property

    <HtmlExportTemplateItem("<#template:article_commentpost#>")> _
    Public ReadOnly Property CommentPostFormExport() As String
        Get
            ' Only articles at level 4 or higher get the comment form. For lower levels the getter
            ' ends without a Return, so it yields Nothing.
            If Level >= 4 Then

                Dim temp As String = BlogContext.GlobalCache.TemplateArticleCommnetPost
                Dim tempCheck As String = BlogContext.GlobalCache.TemplateArticleCommentPostVerify
                ' Puts the verification-code fragment into the comment-post template before the
                ' result goes back to the exporter.
                temp = Replace(temp, "<#template:article_commentpost-verify#>", tempCheck)

                Return temp
            End If
        End Get
    End Property

    ''' <summary>
    ''' Set by callers that write the article to a static file. It switches the comment and
    ''' verification output to the script-driven variants.
    ''' </summary>
    Private _isStaticPage As Boolean = False

    Public Property IsStaticPage() As Boolean
        Get
            Return _isStaticPage
        End Get
        Set(ByVal value As Boolean)
            _isStaticPage = value
        End Set
    End Property
    <HtmlExportTemplateItem("<#StaticPageCommentVerificationCodeSupport#>")> _
    Public ReadOnly Property StaticPageCommentVerificationCodeSupport() As String
        Get
            ' Pages written to static files can't run server code when viewed, so they load the
            ' verification helper script from the blog root instead.
            If IsStaticPage = True Then
                Return "<script language=javascript src=""" & Page.BlogRootUrl & "JSHelper.aspx?act=CommentVerify"" " & _
                        "type=""text/javascript""></script>"
            Else
                Return ""
            End If
        End Get
    End Property

    <HtmlExportTemplateItem("<#template:article_tag#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property TagsExport() As String
        Get
            ' Each tag is rendered on its own by filling the article-tag template through a
            ' PageTag wrapper. The results are concatenated, and Nothing entries are skipped.
            Dim tags() As TTag = Me.ArticleTags
            Dim sb As New StringBuilder
            If tags Is Nothing Then
            Else
                If tags.Length > 0 Then
                    Dim t As TTag
                    Dim pt As PageTag
                    Dim strTagTemplate As String = BlogContext.GlobalCache.TemplateArticleTag
                    Dim el As HtmlExport
                    For Each t In tags
                        If Not t Is Nothing Then
                            el = New HtmlExport(strTagTemplate)
                            pt = New PageTag(BlogContext, t)
                            sb.Append(el.Export(pt))
                        End If
                    Next
                End If
            End If
            Return sb.ToString
        End Get
    End Property

    <HtmlExportTemplateItem("<#comments_file_url#>")> _
    Public ReadOnly Property CommentsFileUrl() As String
        Get
            Return Page.BlogRootUrl & "View.aspx?act=ViewComments&logid=" & ID.ToString
        End Get
    End Property
    <HtmlExportTemplateItem("<#template:article_comment#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property CommentsExport() As String
        Get
            ' A static single-article page emits only a script hook that loads comments on the
            ' client. Every other case renders the comments on the server. Both forms use the same
            ' CommentStr span id so that page scripts can find it.
            If ExportType = PageArticleExportTypes.SingleArticle And IsStaticPage Then
                Return "<span name=""CommentStr"" id=""CommentStr""><script>Comment_Initialize();</script></span>"
            Else
                Return "<span name=""CommentStr"" id=""CommentStr"">" & New PageCommentManager(BlogContext).GetHtmlComments(ID) & "</span>"
            End If
        End Get
    End Property

    <HtmlExportTemplateItem("<#template:article_trackback#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property TrackbacksExport() As String
        Get
            Dim counter As Integer = 0
            ' A zero trackback count skips the TrackbackManager query entirely and yields an empty
            ' string.
            If TrackbackNums = 0 Then
                Return ""
            End If
            Dim result() As TTrackback
            Dim tcTrackbackItem As String = ""
            Dim sb As New Text.StringBuilder()
            Dim tTrackback As TTrackback

            Dim tracBack As New TrackbackManager
            result = tracBack.GetArticleTrackbacks(ID)

            If Not IsNothing(result) And result.Length > 0 Then
                Dim i As Integer
                Dim TrackbackExport As PageTrackback
                ' The counter numbers trackbacks from 1 in the order the manager returns them. It
                ' is set on each PageTrackback before that item's template is filled.
                For i = 0 To result.Length - 1
                    tTrackback = result(i)
                    TrackbackExport = New PageTrackback(BlogContext, tTrackback)
                    counter = counter + 1
                    TrackbackExport.Count = counter
                    tcTrackbackItem = BlogContext.GlobalCache.TemplateArticleTrackback
                    Dim el = New HtmlExport(tcTrackbackItem)
                    sb.Append(el.Export(TrackbackExport))
                Next
            End If
            Return sb.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The flag separates "not looked up yet" from "looked up and found nothing", so an article
    ''' with no previous article doesn't query ArticleManager again on each read.
    ''' </summary>
    Private haveTryGetPreviousArticle As Boolean = False
    Private _fPreviousArticle As TArticle = Nothing
    Private ReadOnly Property previousArticle() As TArticle
        Get
            If Not haveTryGetPreviousArticle Then
                Dim mgrArticle As New ArticleManager

                Dim previous As TArticle = mgrArticle.GetPreviousArticle(ID, True, True)
                _fPreviousArticle = previous
                haveTryGetPreviousArticle = True
            End If

            Return _fPreviousArticle
        End Get
    End Property

    <HtmlExportTemplateItem("<#article/nav_l/url#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property PreviousArticleUrl() As String
        Get
            ' Without a previous article the link target is "#" and the name (see
            ' PreviousArticleName) is empty, so the navbar template still gets well-formed values.
            If Not previousArticle Is Nothing Then
                Dim urlManager As New PageUrlManager(BlogContext)
                Return urlManager.GetArticleUrl(previousArticle.ID)
            End If

            Return "#"
        End Get
    End Property

    <HtmlExportTemplateItem("<#article/nav_l/name#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property PreviousArticleName() As String
        Get
            If Not previousArticle Is Nothing Then
                Return previousArticle.Title
            End If

            Return ""
        End Get
    End Property


    <HtmlExportTemplateItem("<#template:article_navbar_l#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property NavbarLeft() As String
        Get
            ' When navigation is turned off, the method returns before previousArticle is touched,
            ' so no database lookup happens.
            If Not BlogConfig.USE_NAVIGATE_ARTICLE Then
                Return ""
            End If

            Dim result As String = BlogContext.GlobalCache.TemplateArticleNavbarL
            ' The left navbar template's placeholders are filled right here, not left for the
            ' export passes, using the lazily loaded previous-article data.
            result = Replace(result, "<#article/nav_l/url#>", PreviousArticleUrl)
            result = Replace(result, "<#article/nav_l/name#>", PreviousArticleName)
            Return result
        End Get
    End Property


    ''' <summary>
    ''' Same lazy, query-once pattern as the previous-article cache, but for the next article.
    ''' </summary>
    Private haveTryGetNextArticle As Boolean = False
    Private _fNextArticle As TArticle = Nothing
    Private ReadOnly Property nextArticle() As TArticle
        Get
            If Not haveTryGetNextArticle Then
                '获取下一篇文章
                Dim mgrArticle As New ArticleManager
                Dim next_ As TArticle = mgrArticle.GetNextArticle(ID, True, True)

                _fNextArticle = next_
                haveTryGetNextArticle = True
            End If
            Return _fNextArticle
        End Get
    End Property

    <HtmlExportTemplateItem("<#article/nav_r/url#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property NextArticleUrl() As String
        Get
            ' Without a next article the link falls back to "#", matching PreviousArticleUrl.
            If Not nextArticle Is Nothing Then
                Dim urlManager As New PageUrlManager(BlogContext)
                Return urlManager.GetArticleUrl(nextArticle.ID)
            End If
            Return "#"
        End Get
    End Property
    <HtmlExportTemplateItem("<#article/nav_r/name#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property NextArticleName() As String
        Get
            If Not nextArticle Is Nothing Then
                Return nextArticle.Title
            End If
            Return ""
        End Get
    End Property


    <HtmlExportTemplateItem("<#template:article_navbar_r#>", CheckBeforeReplace:=True)> _
    Public ReadOnly Property NavbarRight() As String
        Get
            ' As on the left side, navigation being off skips the next-article lookup completely.
            If Not BlogConfig.USE_NAVIGATE_ARTICLE Then
                Return ""
            End If

            Dim result As String = BlogContext.GlobalCache.TemplateArticleNavbarR
            result = Replace(result, "<#article/nav_r/url#>", NextArticleUrl)
            result = Replace(result, "<#article/nav_r/name#>", NextArticleName)
            Return result
        End Get
    End Property
#End Region

#Region "export to html file"

    Public Function GetComments() As TComment()
        ' The False argument is passed through to CommentManager as it is; the comments come back
        ' as raw TComment objects, not rendered HTML.
        Return New CommentManager().GetArticleComments(ID, False)
    End Function

    ''' <summary>Load article information into current article object.</summary>
    ''' <param name="logID">Article ID</param>
    ''' <returns>Loading result.<br/>(True/False)</returns>
    ''' <remarks></remarks>
    Public Function LoadInfoByID(ByVal logID As Integer) As Boolean
        Dim mgrArticle As New ArticleManager
        ' ArticleManager fills this instance's fields in place, so the context-backed properties
        ' then work against the loaded data.
        Return mgrArticle.LoadInfoByID(logID, Me)
    End Function


    Public Function Del() As Boolean
        Dim mgrArticle As New ArticleManager
        Return mgrArticle.Del(ID)
    End Function
    Public Function Post() As Boolean
        Dim mgrArticle As New ArticleManager
        ' The whole object is handed to ArticleManager together with the configured trackback
        ' excerpt limit.
        Return mgrArticle.Post(Me, BlogContext.BlogConfig.TB_EXCERPT_MAX)
    End Function

#End Region

#Region "Html Export"

    Public Function Build() As Boolean
        ' A build is simply an export in single-article mode.
        Return Export(PageArticleExportTypes.SingleArticle)
    End Function

    ''' <summary>Export articles.</summary>
    Public Function Export(ByVal exportType As PageArticleExportTypes) As Boolean
        Dim h As HtmlExport
        ' The export type must be stored before Template is read, because Template and several
        ' placeholder properties decide their output from it.
        _exportType = exportType
        h = New HtmlExport(Template)
        ' The first pass fills the template from this object's attributed properties. The later
        ' passes fill what is left from messages, configuration and the global cache, in that
        ' order. Text inserted by an earlier pass is scanned again by the later ones.
        _html = h.Export(Me)

        h = New HtmlExport(_html)
        _html = h.Export(Page.Messages)

        h = New HtmlExport(_html)
        _html = h.Export(BlogContext.BlogConfig)

        h = New HtmlExport(_html)
        _html = h.Export(BlogContext.GlobalCache)

        ' Returns True whenever the passes complete; a failure would surface as an exception, not
        ' as False.
        Return True
    End Function


    Public Function Statistic() As Boolean
        Dim mgr As New ArticleManager
        ' Delegates per-article statistics to ArticleManager by ID, and the manager's result is
        ' returned as it is.
        Return mgr.Statistic(Me.ID)
    End Function

    ''' <summary>
    ''' A thin shared wrapper, so the title and intro properties call one private helper for their
    ''' search-mode output.
    ''' </summary>
    Private Shared Function Search(ByVal strText As String, ByVal strQuestion As String) As String
        Return StringHelper.Search(strText, strQuestion)
    End Function
#End Region

End Class

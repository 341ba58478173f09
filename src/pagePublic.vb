' Wraps the blog's user, upload, trackback, tag, comment and category types so page templates can
' read web-ready values from them. Most wrappers keep a BlogPageContext, hand it to PageUrlManager
' to build URLs, and use its HttpContext Server to HTML- or URL-encode fields. Members marked
' HtmlExportTemplateItem bind template tags such as <#article/tag/name#> to these values.
' Constructors that take a source object store the context first and then pass the source to the
' base CopyFrom. The context must be set before any Url or Html member is read, because those
' members dereference it.
Imports System
Imports System.Web
Imports System.Web.Mail
Imports WSBLog.Components

Public Class PageUser
    Inherits TUser

    ''' <summary>
    ''' The context used to build Url. Nothing here checks it, so Url and HtmlUrl need the
    ''' constructor to have been given a non-Nothing context.
    ''' </summary>
    Private _blogContext As BlogPageContext

    Public Sub New(ByVal context As BlogPageContext)
        _blogContext = context
    End Sub

    Protected ReadOnly Property BlogContext() As BlogPageContext
        Get
            Return _blogContext
        End Get
    End Property

    Public ReadOnly Property Url() As [String]
        Get
            ' A new PageUrlManager is made on every read, so the URL follows the current state of
            ' this user and context.
            Dim man As PageUrlManager = New PageUrlManager(_blogContext)
            Return man.GetAuthorArticlesUrl(Me)
        End Get
    End Property

    Public ReadOnly Property HtmlUrl() As [String]
        Get
            ' HtmlEncode turns & into &amp;, the form an HTML attribute needs. For example,
            ' "a.aspx?x=1&y=2" becomes "a.aspx?x=1&amp;y=2".
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Url)
        End Get
    End Property
    ''' <summary>
    ''' 这里只能是Form QueryString Self Cookies
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LoginType() As String
        Get
            ' Until a value is set, the login type reads as "Cookies".
            If IsNothing(fLoginType) Then
                Return "Cookies"
            Else
                Return fLoginType
            End If
        End Get
        Set(ByVal value As String)
            ' Only "Form", "QueryString" and "Self" are kept. Anything else, Nothing or "Post" for
            ' example, is stored as "Cookies", so the property can only ever return one of those
            ' four values.
            If value = "Form" Or value = "QueryString" Or value = "Self" Then
                fLoginType = value
            Else
                fLoginType = "Cookies"
            End If
        End Set
    End Property
    Private fLoginType As String
End Class

Public Class PageUploadFile
    Inherits TUploadFile
    ''' <summary>
    ''' 只可以是Form 和Stream
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UploadType() As String
        Get
            ' Reads as "Form" until a value is set.
            If IsNothing(fUploadType) Then
                Return "Form"
            Else
                Return fUploadType
            End If
        End Get
        Set(ByVal value As String)
            ' Only "Stream" is kept; every other value, Nothing included, is stored as "Form".
            If value = "Stream" Then
                fUploadType = value
            Else
                fUploadType = "Form"
            End If
        End Set
    End Property
    Private fUploadType As String
    ''' <summary>
    ''' Stream and PostedFile are plain public fields; nothing in this class fills them or relates
    ''' them to UploadType.
    ''' </summary>
    Public Stream() As Byte
    Public PostedFile As HttpPostedFile
End Class

Public Class PageTrackback
    Inherits TTrackback

    Private _blogContext As BlogPageContext
    ''' <summary>
    ''' _count is public and backs Count directly, separate from anything in the base type, so
    ''' callers may set either the field or the property.
    ''' </summary>
    Public _count As Int32
#Region "Constructors"
    ''' <summary>
    ''' Constructor 1
    ''' </summary>
    ''' <param name="context"></param>
    Public Sub New(ByVal context As BlogPageContext)
        _blogContext = context
    End Sub

    Public Sub New(ByVal context As BlogPageContext, ByVal source As TTrackback)
        _blogContext = context
        CopyFrom(source)
    End Sub

#End Region

#Region "Properties"


    Protected ReadOnly Property BlogContext() As BlogPageContext
        Get
            Return _blogContext
        End Get
    End Property

    ''' <summary>
    ''' Trackback ID
    ''' <!--template:<#article/trackback/id#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/trackback/id#>")> _
    Public Shadows Property ID() As Int32
        Get
            ' Shadows only hides the base member. Code typed as TTrackback calls the base property
            ' directly, while code typed as PageTrackback reaches this attributed wrapper, which
            ' just forwards to it.
            Return MyBase.ID
        End Get
        Set(ByVal value As Int32)
            MyBase.ID = value
        End Set
    End Property

    ''' <summary>
    ''' Blog
    ''' <!--template:<#article/trackback/name#>-->
    ''' </summary>
    Public Shadows Property Blog() As [String]
        Get
            Return MyBase.Blog
        End Get
        Set(ByVal value As [String])
            MyBase.Blog = value
        End Set
    End Property

    ''' <summary>
    ''' Url
    ''' <!--template:<#article/trackback/url#>-->
    ''' </summary>
    Public Shadows Property Url() As [String]
        Get
            Return MyBase.Url
        End Get
        Set(ByVal value As [String])
            MyBase.Url = value
        End Set
    End Property

    ''' <summary>
    ''' Trackback Title
    ''' <!--template:<#article/trackback/title#>-->
    ''' </summary>
    Public Shadows Property Title() As [String]
        Get
            Return MyBase.Title
        End Get
        Set(ByVal value As [String])
            MyBase.Title = value
        End Set
    End Property

    ''' <summary>
    ''' Trackback PostTime
    ''' <!--template:<#article/trackback/posttime#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/trackback/posttime#>")> _
    Public Shadows Property posttime() As DateTime
        Get
            Return MyBase.PostTime
        End Get
        Set(ByVal value As DateTime)
            MyBase.PostTime = value
        End Set
    End Property

    ''' <summary>
    ''' Count
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <HtmlExportTemplateItem("<#article/trackback/count#>")> _
    Public Shadows Property Count() As Int32
        Get
            ' Count reads this class's own _count and never the base, so it is zero until
            ' something sets it.
            Return _count
        End Get
        Set(ByVal value As Int32)
            _count = value
        End Set
    End Property

    ''' <summary>
    ''' Html Encoded Trackback Excerpt
    ''' </summary>
    <HtmlExportTemplateItem("<#article/trackback/content#>")> _
    Public Shadows ReadOnly Property HtmlExcerpt() As [String]
        Get
            ' The template tags for content, name, url and title sit on these encoded members, so
            ' templates receive those values only in HTML-encoded form, and once: posting has
            ' encoded them already.
            Return BlogContext.HttpContext.Server.HtmlEncode(BlogContext.HttpContext.Server.HtmlDecode(Me.Excerpt))
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Blog
    ''' </summary>
    <HtmlExportTemplateItem("<#article/trackback/name#>")> _
    Public Shadows ReadOnly Property HtmlBlog() As [String]
        Get
            ' Decoding first keeps stored text from being encoded twice. "Tom &amp; Jerry" decodes
            ' to "Tom & Jerry" and encodes back to "Tom &amp; Jerry", while raw "a<b" becomes
            ' "a&lt;b".
            Return BlogContext.HttpContext.Server.HtmlEncode(BlogContext.HttpContext.Server.HtmlDecode(Me.Blog))
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Url
    ''' </summary>
    <HtmlExportTemplateItem("<#article/trackback/url#>")> _
    Public Shadows ReadOnly Property HtmlUrl() As [String]
        Get
            ' The same decode-then-encode step applies to the URL, so an href built from it
            ' carries each & exactly once, as &amp;.
            Return BlogContext.HttpContext.Server.HtmlEncode(BlogContext.HttpContext.Server.HtmlDecode(Me.Url))
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Title
    ''' </summary>
    <HtmlExportTemplateItem("<#article/trackback/title#>")> _
    Public Shadows ReadOnly Property HtmlTitle() As [String]
        Get
            Return BlogContext.HttpContext.Server.HtmlEncode(BlogContext.HttpContext.Server.HtmlDecode(Me.Title))
        End Get
    End Property

#End Region


End Class
''' <summary>
''' Represents blog tag info
''' </summary>
Public Class PageTag
    Inherits TTag
    Private _blogContext As BlogPageContext

#Region "Constructors"

    ''' <summary>
    ''' Constructor 1
    ''' </summary>
    ''' <param name="context"></param>
    Public Sub New(ByVal context As BlogPageContext)
        _blogContext = context
    End Sub


    Public Sub New(ByVal context As BlogPageContext, ByVal source As TTag)
        _blogContext = context
        CopyFrom(source)
    End Sub

#End Region

#Region "Properties"

    Protected ReadOnly Property BlogContext() As BlogPageContext
        Get
            Return _blogContext
        End Get
    End Property

    ''' <summary>
    ''' Tag ID
    '''<!--template:<#article/tag/id#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/tag/id#>")> _
    Public Shadows Property ID() As Int32
        Get
            Return MyBase.ID
        End Get
        Set(ByVal value As Int32)
            MyBase.ID = value
        End Set
    End Property

    <HtmlExportTemplateItem("<#article/tag/count#>")> _
    Public Shadows Property Count() As Int32
        Get
            ' Unlike PageTrackback and PageComment, Count here forwards to the base count instead
            ' of a field of its own.
            Return MyBase.count
        End Get
        Set(ByVal value As Int32)
            MybaSe.Count = value
        End Set
    End Property

    ''' <summary>
    ''' Urlencoded Name
    ''' </summary>
    <HtmlExportTemplateItem("<#article/tag/encodename#>")> _
    Public ReadOnly Property UrlEncodedName() As [String]
        Get
            ' UrlEncode prepares the name for a query string: a space becomes +, so "a b" gives
            ' "a+b", and reserved or non-ASCII characters become percent escapes.
            Return BlogContext.HttpContext.Server.UrlEncode(Me.Name)
        End Get
    End Property

    ''' <summary>
    ''' Tag url
    ''' </summary>
    Public ReadOnly Property Url() As [String]
        Get
            Dim man As PageUrlManager = New PageUrlManager(_blogContext)
            ' Built from the context on each read; HtmlUrl encodes this result for use inside
            ' markup.
            Return man.GetTagArticlesUrl(Me)
        End Get
    End Property

    ''' <summary>
    ''' Html encoded url
    ''' </summary>
    <HtmlExportTemplateItem("<#article/tag/url#>")> _
    Public ReadOnly Property HtmlUrl() As [String]
        Get
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Url)
        End Get
    End Property

    ''' <summary>
    ''' Html encoded intro
    ''' </summary>
    <HtmlExportTemplateItem("<#article/tag/intro#>")> _
    Public ReadOnly Property HtmlIntro() As [String]
        Get
            ' Intro is encoded without decoding first, so already encoded text such as "&amp;"
            ' comes out as "&amp;amp;". PageTrackback's members behave differently.
            Dim result As [String] = BlogContext.HttpContext.Server.HtmlEncode(Me.Intro)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Html encoded name
    ''' </summary>
    <HtmlExportTemplateItem("<#article/tag/name#>")> _
    Public ReadOnly Property HtmlName() As [String]
        Get
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Name)
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Represents blog comment
''' </summary>
Public Class PageComment
    Inherits TComment

    Private _blogContext As BlogPageContext
    ''' <summary>
    ''' Private store for Count, separate from anything in TComment.
    ''' </summary>
    Private _count As Int32

#Region "Constructors"
    ''' <summary>
    ''' Constructor 1
    ''' </summary>
    ''' <param name="context"></param>
    Public Sub New(ByVal context As BlogPageContext)
        _blogContext = context
    End Sub

    ''' <summary>
    ''' Constructor 2
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="source"></param>
    Public Sub New(ByVal context As BlogPageContext, ByVal source As TComment)
        _blogContext = context
        CopyFrom(source)
    End Sub

#End Region

#Region "Properties"

    Protected ReadOnly Property BlogContext() As BlogPageContext
        Get
            Return _blogContext
        End Get
    End Property

    ''' <summary>
    ''' Comment ID
    ''' <!--template:<#article/comment/id#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/id#>")> _
    Public Shadows Property ID() As Int32
        Get
            Return MyBase.ID
        End Get
        Set(ByVal value As Int32)
            MyBase.ID = value
        End Set
    End Property

    ''' <summary>
    ''' Author
    ''' <!--template:<#article/comment/name#>-->
    ''' </summary>
    Public Shadows Property Author() As [String]
        Get
            Return MyBase.Author
        End Get
        Set(ByVal value As [String])
            MyBase.Author = value
        End Set
    End Property

    ''' <summary>
    ''' Homepage
    ''' <!--template:<#article/comment/url#>-->
    ''' </summary>
    Public Shadows Property Homepage() As [String]
        Get
            Return MyBase.Homepage
        End Get
        Set(ByVal value As [String])
            MyBase.Homepage = value
        End Set
    End Property

    ''' <summary>
    ''' Author Email
    ''' <!--template:<#article/comment/email#>-->
    ''' </summary>
    Public Shadows Property Email() As [String]
        Get
            Return MyBase.Email
        End Get
        Set(ByVal value As [String])
            MyBase.Email = value
        End Set
    End Property

    ''' <summary>
    ''' Comment PostTime
    ''' <!--template:<#article/comment/posttime#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/posttime#>")> _
    Public Shadows Property PostTime() As DateTime
        Get
            Return MyBase.PostTime
        End Get
        Set(ByVal value As DateTime)
            MyBase.PostTime = value
        End Set
    End Property

    ''' <summary>
    ''' Comment Count
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/count#>")> _
    Public Shadows Property Count() As Int32
        Get
            Return _count
        End Get
        Set(ByVal value As Int32)
            _count = value
        End Set
    End Property

    ''' <summary>
    ''' AuthorID
    ''' <!--template:<#article/comment/authorid#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/authorid#>")> _
    Public Shadows Property AuthorID() As Int32
        Get
            Return MyBase.AuthorID
        End Get
        Set(ByVal value As Int32)
            MyBase.AuthorID = value
        End Set
    End Property
    Public ReadOnly Property SafeEmail() As String
        Get
            Return Replace(Email, "@", "[AT]")
        End Get
    End Property

    Public ReadOnly Property FirstContact() As [String]
        Get
            ' Len treats Nothing as length 0, so a missing or empty homepage falls back to a
            ' mailto string built from SafeEmail, e.g. "mailto:x[AT]y.org".
            If Len(Homepage) > 0 Then
                Return Homepage
            Else
                Return "mailto:" & SafeEmail
            End If
        End Get
    End Property

    ''' <summary>
    ''' Comment Content
    ''' <!--template:<#article/comment/content#>-->
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/content#>")> _
    Public ReadOnly Property HtmlContent() As [String]
        Get
            ' Content goes through the context's UbbHtmlHandler rather than HtmlEncode, so the
            ' template receives whatever HandleComment produces.
            Return BlogContext.UbbHtmlHandler.HandleComment(Me.Content)
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Author
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/name#>")> _
    Public Shadows ReadOnly Property HtmlAuthor() As [String]
        Get
            ' Author, homepage and email are HTML-encoded directly, without the decode step
            ' PageTrackback applies.
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Author)
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Homepage
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/url#>")> _
    Public Shadows ReadOnly Property HtmlHomepage() As [String]
        Get
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Homepage)
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Email
    ''' </summary>
    <HtmlExportTemplateItem("<#article/comment/email#>")> _
    Public Shadows ReadOnly Property HtmlEmail() As [String]
        Get
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Email)
        End Get
    End Property


#End Region
End Class

''' <summary>
''' Represents blog category
''' </summary>
Public Class PageCategory
    Inherits TCategory

    Public Sub New(ByVal context As BlogPageContext)
        ' The only constructor: it stores the context and leaves the base fields for the caller to
        ' set.
        _blogContext = context
    End Sub

    Protected ReadOnly Property BlogContext() As BlogPageContext
        Get
            Return _blogContext
        End Get
    End Property

    ''' <summary>
    ''' Category Url
    ''' </summary>
    Public ReadOnly Property Url() As [String]
        Get
            Dim man As PageUrlManager = New PageUrlManager(_blogContext)
            ' Follows the same pattern as PageTag.Url, through GetCategoryArticlesUrl.
            Return man.GetCategoryArticlesUrl(Me)
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Name
    ''' </summary>
    Public ReadOnly Property HtmlName() As [String]
        Get
            ' None of this class's members carries an HtmlExportTemplateItem attribute, so these
            ' encoded values are reached through their property names.
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Name)
        End Get
    End Property

    ''' <summary>
    ''' Html Encoded Url
    ''' </summary>
    Public ReadOnly Property HtmlUrl() As [String]
        Get
            Return BlogContext.HttpContext.Server.HtmlEncode(Me.Url)
        End Get
    End Property

    ''' <summary>
    ''' Declared after the members that use it; in Visual Basic, where a field sits in the class
    ''' makes no difference.
    ''' </summary>
    Private _blogContext As BlogPageContext
End Class

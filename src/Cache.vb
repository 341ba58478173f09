' Gives ASP.NET pages a shared base that builds blog services on first use and keeps each one for
' the life of the page object: configuration, messages, a page context, the global cache, the
' current user, a UBB-to-HTML handler, and caches of users, categories and tags. Most of these are
' created through BlogContext, which wraps this page and its HttpContext. The three cache classes
' look up an id in the same order: the GlobalCache blog index, then a Hashtable kept for the page,
' then a load through a manager class, whose hit is stored in the table. Rights checks, error
' display, file I/O and escaping are passed on to helper classes.
Imports com.galrefen.WSBase
Imports com.galrefen.WSBOperation
Imports System.Web
Imports System.Collections
Public Class BlogPageBase
  Inherits System.Web.UI.Page

  ''' <summary>
  ''' The User Interface title: this page title
  ''' </summary>
  Private _pageTitle As String = Nothing
  Protected Property PageTitle() As String
    Get
      Return _pageTitle
    End Get
    Set(ByVal Value As String)
      _pageTitle = Value
    End Set
  End Property

  ''' <summary>
  ''' Holds the resolved root directory once BlogPath has probed the disk, so the probe runs at most
  ''' once per page object.
  ''' </summary>
  Private _blogPath As String = Nothing

  Public ReadOnly Property BlogRootUrl() As String
    Get
      Return System.Configuration.ConfigurationSettings.AppSettings.Get("blogRootUrl")
    End Get
  End Property

  Public ReadOnly Property BlogGuid() As String
    Get
      Return System.Configuration.ConfigurationSettings.AppSettings.Get("blogGuid")
    End Get
  End Property

  'Calculate the operation system of blog path
  Public ReadOnly Property BlogPath() As String
    Get

      If _blogPath Is Nothing Then
        _blogPath = getBlogRootDirectory()
      End If

      Return _blogPath
    End Get
  End Property

  ''' <summary>
  ''' Looks for a marker file in the directory from Server.MapPath, then its parent, then its
  ''' grandparent, and returns the first directory that holds it. If none does, the mapped directory
  ''' itself is returned. Pages can sit one or two folders below the blog root and still resolve the
  ''' same root.
  ''' </summary>
  Protected Function getBlogRootDirectory() As String
    Dim strPath As String = Server.MapPath(Nothing)
    Dim strGuidFileName As String = "E73FCAF8-44E9-41fc-B43B-1769206B1193.txt"
    If Not System.IO.File.Exists(System.IO.Path.Combine(strPath, strGuidFileName)) Then
      If System.IO.File.Exists(System.IO.Path.Combine(strPath, "../" & strGuidFileName)) Then
        strPath = System.IO.Path.Combine(strPath, "../")
      ElseIf System.IO.File.Exists(System.IO.Path.Combine(strPath, "../../" & strGuidFileName)) Then
        strPath = System.IO.Path.Combine(strPath, "../../")
      End If
    End If
    ' GetFullPath folds the "../" segments added above into a plain absolute path, so
    ' "C:\blog\admin\../" becomes "C:\blog\".
    Return System.IO.Path.GetFullPath(strPath)
  End Function

  Private _blogConfig As BlogConfiguration
  Public ReadOnly Property BlogConfig() As BlogConfiguration
    Get
      ' Exceptions from the global cache are swallowed, and a default BlogConfiguration is used
      ' instead, so this property never returns Nothing.
      If _blogConfig Is Nothing Then
        Try
          _blogConfig = GlobalCache.BlogConfig
        Catch ex As Exception

        End Try

        If _blogConfig Is Nothing Then
          _blogConfig = New BlogConfiguration
        End If
      End If
      ' Runs on every read, not just the first, so the config always carries the root URL from app
      ' settings.
      _blogConfig.BlogRootUrl = BlogRootUrl
      Return _blogConfig
    End Get
  End Property

  Private _messages As BlogMessages = Nothing
  Public ReadOnly Property Messages() As BlogMessages
    Get
      If _messages Is Nothing Then
        Try
          _messages = GlobalCache.BlogMessages
        Catch ex As Exception

        End Try

        ' If the global cache gives no messages, defaults are built and written to
        ' blogmessages.xml under BlogPath, but only when that file is missing. Me.Messages here
        ' returns the object just assigned to _messages, so the getter does not run again.
        If _messages Is Nothing Then
          _messages = New BlogMessages
          Dim strMessageFileName As String = System.IO.Path.Combine(BlogPath, "blogmessages.xml")
          If Not System.IO.File.Exists(strMessageFileName) Then
            Me.Messages.Save(strMessageFileName)
          End If
        End If
      End If
      Return _messages
    End Get
  End Property

  Private _blogContext As BlogPageContext = Nothing
  ''' <summary>
  ''' Built once and passed to the caches, the current user and the global cache, so they all see
  ''' the same page and HttpContext.
  ''' </summary>
  Protected ReadOnly Property BlogContext() As BlogPageContext
    Get
      If _blogContext Is Nothing Then
        _blogContext = New BlogPageContext(Me, Me.Context)
      End If
      Return _blogContext
    End Get
  End Property

  Private _categories As PageCategoryCache = Nothing
  Public ReadOnly Property Categories() As PageCategoryCache
    Get
      If IsNothing(_categories) Then
        _categories = New PageCategoryCache(BlogContext)
      End If
      Return _categories
    End Get
  End Property

  Private _users As PageUserCache = Nothing
  Public ReadOnly Property Users() As PageUserCache
    Get
      If IsNothing(_users) Then
        _users = New PageUserCache(BlogContext)
      End If
      Return _users
    End Get
  End Property

  Private _tags As PageTagCache = Nothing
  Public ReadOnly Property Tags() As PageTagCache
    Get
      If IsNothing(_tags) Then
        _tags = New PageTagCache(BlogContext)
      End If
      Return _tags
    End Get
  End Property


  ''' <summary>
  ''' Default user identify type : cookie
  ''' </summary>
  ''' <remarks></remarks>
  Protected LoginType As String = "Cookies"
  ''' <summary>
  ''' Holds the user after the first verification, so the cookie and database check runs at most
  ''' once per page.
  ''' </summary>
  Private fBlogUser As PageUser = Nothing
  ''' <summary>
  ''' Read login user from cookie and verify it with db
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property CurrentUser() As PageUser
    Get
      If fBlogUser Is Nothing Then
        fBlogUser = New PageUser(BlogContext)
        fBlogUser.LoginType = Me.LoginType

        Dim userManager As New PageUserManager(BlogContext)
        Try
          ' Exceptions from verification are swallowed. The caller still gets a PageUser, in
          ' whatever state Verify left it.
          userManager.Verify(fBlogUser)
        Catch ex As Exception

        End Try
      End If
      Return fBlogUser
    End Get
  End Property


  Private _globalCache As GlobalCache
  Public ReadOnly Property GlobalCache() As GlobalCache
    Get
      If _globalCache Is Nothing Then
        _globalCache = New GlobalCache(BlogContext)
      End If
      Return _globalCache
    End Get
  End Property


  ''' <summary>
  ''' For mearsure the performance
  ''' </summary>
  ''' <remarks></remarks>
  Private startTime As Double = Timer

  ''' <summary>
  ''' Returns the time since page construction as whole milliseconds. For example, 0.0125 s gives
  ''' 12.5, which FormatNumber turns into "12.500", and CLng rounds half to even to give "12ms".
  ''' </summary>
  Public Function RunTime() As String
    Dim dblCurrentTime As Double = Timer
    Dim strReturn As String = CLng(FormatNumber((dblCurrentTime - startTime) * 1000, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)) & "ms"
    Return strReturn
  End Function

  ''' <summary>
  ''' Check if the current login user could execute the action
  ''' </summary>
  ''' <param name="strAction">Action name</param>
  ''' <returns></returns>
  ''' <remarks>
  ''' If it doesn't have the action, raise error system
  ''' </remarks>
  Public Function CheckRights(ByVal strAction As String) As Boolean
    Dim intRequire As Integer = RightsHelper.GetRights(strAction)
    If intRequire < 0 Then '-1 is not implemented module
      ShowError(Messages.MSG_ERROR_CMD_OR_UNFINISHED_FUNC)
    End If

    If CurrentUser.Level > intRequire Then
      Return False
    Else
      Return True
    End If
  End Function

  Protected Function LoadFromFile(ByVal strFullName As String, ByVal strCharset As String) As String
    Return TextFileHelper.LoadFromFile(strFullName, strCharset)
  End Function

  Protected Sub SaveToFile(ByVal strFullName As String, ByVal strContent As String, ByVal strCharset As String)
    TextFileHelper.SaveToFile(strFullName, strContent, strCharset)
  End Sub

  Protected Sub ShowError(ByVal id As Integer)
    ShowError(id, Nothing)
  End Sub

  Protected Sub ShowError(ByVal description As String)
    ShowError(0, description)
  End Sub

  ''' <summary>
  ''' The error page is always ADMIN/Error.aspx under the configured root URL. The overloads that
  ''' take only an id or only a description pass Nothing or 0 for the other value.
  ''' </summary>
  Protected Sub ShowError(ByVal id As Integer, ByVal description As String)
    Dim strErrorPage As String = BlogRootUrl & "ADMIN/Error.aspx"
    ErrorHelper.ShowError(id, description, strErrorPage, Me.Context)
  End Sub

  Protected Sub CheckReference(ByVal strDestination As String)

  End Sub

  Public Function CheckRegExp(ByVal source As String, ByVal para As String) As Boolean
    Return StringHelper.CheckRegExp(source, para)
  End Function

  Protected Function Unescape(ByVal source As String) As String
    Return JSEscapeUnescape.Unescape(source)
  End Function

  Protected Function Escape(ByVal source As String) As String
    Return JSEscapeUnescape.Escape(source)
  End Function

  Private _ubbHtmlHandler As IUbbHtmlHandler

  ''' <summary>
  ''' Built once from the current messages and BlogConfig flags. Changes made to the config after
  ''' the first read do not reach the handler for this page.
  ''' </summary>
  Public ReadOnly Property UbbHtmlHandler() As IUbbHtmlHandler
    Get
      If _ubbHtmlHandler Is Nothing Then
        Dim handler As RegexUbbHtmlHandler
        handler = New RegexUbbHtmlHandler
        handler.HintMessagePlayPauseMedia = Messages.MSG_PLAY_PAUSE_MEDIA
        handler.HintMessageQuoteFrom = Messages.MSG_QUOTE_FROM
        handler.HintMessageClick2Download = Messages.MSG_CLICK_TO_DOWNLOAD
        handler.AbsoluteWebSiteUrl = BlogRootUrl

        handler.AutoNewLineEnable = BlogConfig.AUTO_NEWLINE
        handler.LinkNofollowEnable = BlogConfig.COMMENT_NOFOLLOW_ENABLE
        handler.Japanese2HtmlEntityEnable = BlogConfig.JAPANESE_TO_HTML_ENTITIES
        handler.UbbEmotionFaceSize = BlogConfig.EMOTICONS_FILESIZE
        handler.UbbLinkEnable = BlogConfig.UBB_LINK_ENABLE
        handler.UbbFontEnable = BlogConfig.UBB_FONT_ENABLE
        handler.UbbCodeEnable = BlogConfig.UBB_CODE_ENABLE
        handler.UbbEmotionFaceEnable = BlogConfig.UBB_FACE_ENABLE
        handler.UbbImageEnable = BlogConfig.UBB_IMAGE_ENABLE
        handler.UbbMediaEnable = BlogConfig.UBB_MEDIA_ENABLE
        handler.UbbFlashEnable = BlogConfig.UBB_FLASH_ENABLE
        handler.UbbTypesetEnable = BlogConfig.UBB_TYPESET_ENABLE
        handler.UbbAutoLinkEnable = BlogConfig.UBB_AUTOLINK_ENABLE
        handler.UbbAutoKeywordEnable = BlogConfig.UBB_AUTOKEY_ENABLE
        handler.UbbUploadEnable = BlogConfig.UBB_UPLOAD_ENABLE

        _ubbHtmlHandler = handler

      End If

      Return _ubbHtmlHandler
    End Get
  End Property

  ''' <summary>
  ''' These ReadOnly fields are filled in during construction through BlogConfig, so they hold the
  ''' values read at that moment.
  ''' </summary>
  Public ReadOnly BlogTitle As String = BlogConfig.BlogTitle
  Public ReadOnly BlogSubTitle As String = BlogConfig.BlogSubTitle
  Public ReadOnly BlogName As String = BlogConfig.BlogName
  Public ReadOnly BlogSubName As String = BlogConfig.BlogSubName
  Public ReadOnly BlogLanguage As String = BlogConfig.BlogLanguage
  Public ReadOnly WebSiteDescription As String = BlogConfig.WebSiteDescription
  Public ReadOnly WebSiteKeywords As String = BlogConfig.WebSiteKeywords
End Class

  ''' <summary>
  ''' Resolves user ids to TUser objects for one page, falling back to a placeholder user.
  ''' </summary>
  Public Class PageUserCache
  Private _context As BlogPageContext
  Public Sub New(ByVal context As BlogPageContext)
    _context = context
  End Sub
  ''' <summary>
  ''' Returns a new object on each call, with both name and intro set to the unknown-user message.
  ''' It is never stored in the table.
  ''' </summary>
  Public Function UnknownUser() As TUser
    Dim tmpUser As New TUser
    tmpUser.Name = _context.Messages.MSG_UNKNOWN_USER
    tmpUser.Intro = _context.Messages.MSG_UNKNOWN_USER
    Return tmpUser
  End Function

  Private _tableUsers As Hashtable
  ''' <summary>
  ''' Checks the global blog index first, then the local table, then the database through
  ''' UserManager, and caches a database hit under its id. If every step misses, the placeholder is
  ''' returned, so the same unknown id goes back to the database on each read.
  ''' </summary>
  Default Public Property Item(ByVal id As Integer) As TUser
    Get
      Dim result As TUser = Nothing

      If Not _context.GlobalCache.BlogIndex Is Nothing Then
        result = _context.GlobalCache.BlogIndex.GetUserInfoById(id)
      End If

      If Not result Is Nothing Then
        Return result
      End If

      If Not _tableUsers Is Nothing Then
        If _tableUsers.Contains(id) Then
          Return CType(_tableUsers.Item(id), TUser)
        End If
      End If

      result = Me.getUserInfo(id)

      If Not result Is Nothing Then
        If _tableUsers Is Nothing Then
          _tableUsers = New Hashtable
        End If

        _tableUsers.Item(id) = result

        Return result
      End If

      Return Me.UnknownUser
    End Get
    Set(ByVal Value As TUser)
      If _tableUsers Is Nothing Then
        _tableUsers = New Hashtable
      End If

      _tableUsers.Item(id) = Value
    End Set
  End Property

  Private Function getUserInfo(ByVal id As Integer) As TUser
    Dim userMgr As New UserManager
    Dim userInfo As New TUser
    ' LoadInfoByID fills the TUser passed to it and reports success. On failure the partly filled
    ' object is thrown away and Nothing is returned.
    If userMgr.LoadInfoByID(id, userInfo) Then
      Return userInfo
    Else
      Return Nothing
    End If

  End Function
End Class

''' <summary>
''' Works like PageUserCache but for categories, and misses give a placeholder category with the
''' unknown-category message.
''' </summary>
Public Class PageCategoryCache
  Private _context As BlogPageContext
  Public Sub New(ByVal context As BlogPageContext)
    _context = context
  End Sub
  Public Function UnknownCategory() As TCategory
    Dim tmpCategory As New TCategory
    tmpCategory.Intro = _context.Messages.MSG_UNKNOWN_CATEGORY
    tmpCategory.Name = _context.Messages.MSG_UNKNOWN_CATEGORY
    Return tmpCategory
  End Function

  Private _tableCategories As Hashtable
  ''' <summary>
  ''' Uses the same three-step lookup as the user cache: global index, local table, then
  ''' CategoryManager. Only successful loads are cached.
  ''' </summary>
  Default Public Property Item(ByVal id As Integer) As TCategory
    Get
      Dim result As TCategory = Nothing

      If Not _context.GlobalCache.BlogIndex Is Nothing Then
        result = _context.GlobalCache.BlogIndex.GetCategoryInfoById(id)
      End If

      If Not result Is Nothing Then
        Return result
      End If

      If Not _tableCategories Is Nothing Then
        If _tableCategories.Contains(id) Then
          Return CType(_tableCategories.Item(id), TCategory)
        End If
      End If

      result = Me.getCategoryInfo(id)

      If Not result Is Nothing Then
        If _tableCategories Is Nothing Then
          _tableCategories = New Hashtable
        End If

        _tableCategories.Item(id) = result

        Return result
      End If

      Return Me.UnknownCategory
    End Get
    Set(ByVal Value As TCategory)
      If _tableCategories Is Nothing Then
        _tableCategories = New Hashtable
      End If

      _tableCategories.Item(id) = Value
    End Set
  End Property

  Private Function getCategoryInfo(ByVal id As Integer) As TCategory
    Dim categoryMgr As New CategoryManager
    Dim categoryInfo As New TCategory
    If categoryMgr.LoadInfoByID(id, categoryInfo) Then
      Return categoryInfo
    Else
      Return Nothing
    End If
  End Function

End Class

''' <summary>
''' Works like the other caches, but a miss returns Nothing instead of a placeholder, so callers
''' must check for Nothing.
''' </summary>
Public Class PageTagCache
  Private _context As BlogPageContext
  Public Sub New(ByVal context As BlogPageContext)
    _context = context
  End Sub

  Private _tableTags As Hashtable

  Default Public Property Item(ByVal id As Integer) As TTag
    Get
      Dim result As TTag

      If Not _context.GlobalCache.BlogIndex Is Nothing Then
        result = _context.GlobalCache.BlogIndex.GetTagInfoById(id)
      End If

      If Not result Is Nothing Then
        Return result
      End If

      If Not _tableTags Is Nothing Then
        If _tableTags.Contains(id) Then
          Return CType(_tableTags.Item(id), TTag)
        End If
      End If

      result = Me.getTagInfo(id)

      If Not result Is Nothing Then
        If _tableTags Is Nothing Then
          _tableTags = New Hashtable
        End If

        _tableTags.Item(id) = result

        Return result
      End If

      Return Nothing
    End Get
    Set(ByVal Value As TTag)
      If _tableTags Is Nothing Then
        _tableTags = New Hashtable
      End If

      _tableTags.Item(id) = Value
    End Set
  End Property

  ''' <summary>
  ''' Searches by name in the same order as the id lookup. The local table is keyed by id, so this
  ''' step walks every entry and compares names with the = operator.
  ''' </summary>
  Public Function GetTagInfoByName(ByVal strTagName As String) As TTag
    Dim result As TTag

    If Not _context.GlobalCache.BlogIndex Is Nothing Then
      result = _context.GlobalCache.BlogIndex.GetTagInfoByName(strTagName)
    End If

    If Not result Is Nothing Then
      Return result
    End If

    If Not _tableTags Is Nothing Then '根据名称查找
      Dim enumTable As IDictionaryEnumerator = _tableTags.GetEnumerator
      Dim entry As DictionaryEntry
      While enumTable.MoveNext
        entry = enumTable.Current
        result = CType(entry.Value, TTag)
        If result.Name = strTagName Then
          Return result
        End If
      End While
    End If

    result = Me.getTagInfo(strTagName)

    If Not result Is Nothing Then
      If _tableTags Is Nothing Then
        _tableTags = New Hashtable
      End If

      ' The new entry is stored under the ID that came back from the name lookup, so later lookups
      ' by id find it in the table.
      _tableTags.Add(result.ID, result)

      Return result
    End If

    Return Nothing
  End Function

  Private Function getTagInfo(ByVal id As Integer) As TTag
    Dim tagMgr As New TagManager
    Dim tagInfo As New TTag
    If tagMgr.LoadInfoByID(id, tagInfo) Then
      Return tagInfo
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Overload by name, used by GetTagInfoByName. As with the id version, it returns Nothing when
  ''' TagManager reports failure.
  ''' </summary>
  Private Function getTagInfo(ByVal name As String) As TTag
    Dim tagMgr As New TagManager
    Dim tagInfo As New TTag
    If tagMgr.LoadInfoByName(name, tagInfo) Then
      Return tagInfo
    Else
      Return Nothing
    End If
  End Function

End Class

Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.IO
Imports System.Web.UI
Imports System.Xml.Xsl

Public MustInherit Class PageHandlerBase

    ' Field Accessors

    ' Property: BlogConfig
    ' The current blog configuration information
    Public ReadOnly Property BlogConfig() As BlogConfiguration
        Get
            Return BlogContext.BlogConfig
        End Get
    End Property

    ' Property: Messages
    Public ReadOnly Property Messages() As BlogMessages
        Get
            Return BlogContext.Messages
        End Get
    End Property

    ' Property: Page
    ' Gets the blog page base.
    Protected ReadOnly Property Page() As BlogPageBase
        Get
            Return BlogContext.Page
        End Get
    End Property

    ' Property: BlogPath
    ' Gets the blog path.
    Protected ReadOnly Property BlogPath() As String
        Get
            Return BlogContext.BlogPath
        End Get
    End Property

    ' Property: CurrentUser
    ' Gets the current user, (readonly)
    Protected ReadOnly Property CurrentUser() As PageUser
        Get
            Return BlogContext.CurrentUser
        End Get
    End Property

    ' Property: Categories
    Protected ReadOnly Property Categories() As PageCategoryCache
        Get
            Return BlogContext.Categories
        End Get
    End Property

    ' Property: Users
    Protected ReadOnly Property Users() As PageUserCache
        Get
            Return BlogContext.Users
        End Get
    End Property

    ' Property: Tags
    Protected ReadOnly Property Tags() As PageTagCache
        Get
            Return BlogContext.Tags
        End Get
    End Property

    ' Property: UbbHtmlHandler
    ' Gets the UBB to HTML handler.
    Protected ReadOnly Property UbbHtmlHandler() As IUbbHtmlHandler
        Get
            Return BlogContext.UbbHtmlHandler
        End Get
    End Property

    ' Property: Request
    ' Gets the HttpRequest.
    Protected ReadOnly Property Request() As HttpRequest
        Get
            Return BlogContext.HttpContext.Request
        End Get
    End Property

    ' Property: Response
    ' Gets the HttpResponse.
    Protected ReadOnly Property Response() As HttpResponse
        Get
            Return BlogContext.HttpContext.Response
        End Get
    End Property

    ' Property: Session
    ' Gets the HttpSessionState.
    Protected ReadOnly Property Session() As HttpSessionState
        Get
            Return BlogContext.HttpContext.Session
        End Get
    End Property

    ' Property: Server
    ' Gets the HttpServerUtility.
    Protected ReadOnly Property Server() As HttpServerUtility
        Get
            Return BlogContext.HttpContext.Server
        End Get
    End Property

    Protected BlogContext As BlogPageContext

#Region "Constructor"
    Public Sub New(ByVal context As BlogPageContext)
        Me.BlogContext = context
    End Sub
#End Region

#Region "FILE APIs"
    ''' <summary>
    ''' 从文件中获得数据
    ''' </summary>
    Protected Function LoadFromFile(ByVal strFullName As String, ByVal strCharset As String) As String
        Try
            Return TextFileHelper.LoadFromFile(strFullName, strCharset)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' 保存数据到文件
    ''' </summary>
    Protected Sub SaveToFile(ByVal strFullName As String, ByVal strContent As String, ByVal strCharset As String)
        TextFileHelper.SaveToFile(strFullName, strContent, strCharset)
    End Sub
#End Region

#Region "Helper APIs"
    ' 检查正则表达式是否匹配
    Public Function CheckRegExp(ByVal source As String, ByVal para As String) As Boolean
        Return StringHelper.CheckRegExp(source, para)
    End Function

    ' Unescapes the given string.
    Protected Function Unescape(ByVal source As String) As String
        Return JSEscapeUnescape.Unescape(source)
    End Function

    ' Escapes the given string.
    Protected Function Escape(ByVal source As String) As String
        Return JSEscapeUnescape.Escape(source)
    End Function
#End Region

End Class

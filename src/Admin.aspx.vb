' Gates and drives the admin page. On load it buffers the response, calls CheckReference, and
' checks the user's rights for the "act" query value. If that check fails it calls ShowError with
' NoRights, and it sets the page title. ExportManageContent reads "act" again and dispatches to
' one Export method per section. Each of those methods turns request strings into numbers and
' hands them to a manager object built from BlogContext.
Imports System.Web
Public Class Admin
    Inherits BlogPageBase

#Region "Web Form Designer Generated Code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Response.Buffer = True
        CheckReference("")

        Dim act As String = Request.QueryString("act")
        ' The rights check uses the same "act" value that ExportManageContent dispatches on. When
        ' the query has no "act", Nothing is passed.
        If CheckRights(act) = False Then ShowError(ErrorType.NoRights)

        ' For example, a blog title "MyBlog" gives "MyBlog", then the separator message, then the
        ' admin message.
        Me.PageTitle = Me.BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_ADMIN
    End Sub

    Protected Sub ExportManageContent()
        Dim act As String = Request.QueryString("act")

        ' When act is missing or matches no case, nothing is exported.
        Select Case act
            Case "ArticleMng"
                ' Request("...") looks in the query string, form, cookies and server variables,
                ' while Request.QueryString looks only in the query string. The article and
                ' comment filters can therefore arrive by POST, but paging for other sections
                ' cannot.
                ExportArticleList(Request("page"), Request("cate"), Request("level"), Escape(Request("title")), Request("time"), Request("count"))
            Case "CategoryMng"
                ExportCategoryList(Request.QueryString("page"))
            Case "CommentMng"
                ExportCommentList(Request("page"), Request("content"), Request("ID"), Request("Email"), Request("intURL"), Request("count"))
            Case "TrackbackMng"
                ExportTrackbackList(Request.QueryString("page"))
            Case "UserMng"
                ExportUserList(Request.QueryString("page"))
            Case "TagMng"
                ExportTagList(Request.QueryString("page"))
            Case "SiteMng"
                ExportSiteFileList(Request("path"))
            Case "FileMng"
                ExportUploadFileList(Request.QueryString("page"))
        End Select
    End Sub

    Protected Sub ExportArticleList(ByVal page As String, ByVal cate As String, ByVal level As String, ByVal title As String, ByVal time As String, ByVal count As String)
        Dim iCate As Integer
        Dim iLevel As Integer
        Dim iCount As Integer
        Dim iPage As Integer

        ' A missing or non-numeric value leaves the Integer at 0. "3" gives 3, and "2.5" passes
        ' IsNumeric and CInt rounds it to 2. A numeric string beyond the Integer range passes
        ' IsNumeric, but CInt then throws an OverflowException. The same parsing pattern recurs in
        ' each Export method below.
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If

        If IsNothing(cate) = False And IsNumeric(cate) = True Then
            iCate = CInt(cate)
        End If

        If IsNothing(level) = False And IsNumeric(level) = True Then
            iLevel = CInt(level)
        End If

        If IsNothing(count) = False And IsNumeric(count) = True Then
            iCount = CInt(count)
        End If

        Dim objArticleMng As PageArticleManager = New PageArticleManager(BlogContext)
        objArticleMng.ExportArticleManageTable(iPage, iCate, iLevel, title, iCount)
    End Sub

    Protected Sub ExportCategoryList(ByVal page As String)
        Dim iPage As Integer
        Dim objCateMng As PageCategoryManager = New PageCategoryManager(BlogContext)
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If
        objCateMng.ExportCategoryList(iPage)
    End Sub

    ''' <summary>
    ''' Only page, ID and count are parsed to Integer. The content, Email and intURL request values
    ''' reach the comment manager as raw strings, or as Nothing when absent.
    ''' </summary>
    Protected Sub ExportCommentList(ByVal page As String, ByVal strContent As String, ByVal ID As String, ByVal strEmail As String, ByVal strURL As String, ByVal count As String)
        Dim iPage As Integer
        Dim iID As Integer
        Dim iCount As Integer
        Dim objCommentMng As PageCommentManager = New PageCommentManager(BlogContext)
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If

        If IsNothing(ID) = False And IsNumeric(ID) = True Then
            iID = CInt(ID)
        End If

        If IsNothing(count) = False And IsNumeric(count) = True Then
            iCount = CInt(count)
        End If
        objCommentMng.ExportCommentList(iPage, strContent, iID, strEmail, strURL, iCount)
    End Sub

    Protected Sub ExportTrackbackList(ByVal page As String)
        Dim iPage As Integer
        Dim objTrackbackMng As PageTrackbackManager = New PageTrackbackManager(BlogContext)
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If
        objTrackbackMng.ExportTrackbackList(iPage)
    End Sub

    Protected Sub ExportUserList(ByVal page As String)
        Dim iPage As Integer
        Dim objUserMng As PageUserManager = New PageUserManager(BlogContext)
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If
        objUserMng.ExportUserList(iPage)
    End Sub

    Protected Sub ExportTagList(ByVal page As String)
        Dim iPage As Integer
        Dim objTagMng As PageTagManager = New PageTagManager(BlogContext)
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If
        objTagMng.ExportTagList(iPage)
    End Sub

    Protected Sub ExportUploadFileList(ByVal page As String)
        Dim objFileMng As PageUploadFileManager = New PageUploadFileManager(BlogContext)
        ' Unlike the other lists, which fall back to page 0, the upload file list defaults to page
        ' 1 when no valid page is given.
        Dim iPage As Integer = 1
        If IsNothing(page) = False And IsNumeric(page) = True Then
            iPage = CInt(page)
        End If
        objFileMng.ExportFileList(iPage)
    End Sub

    ''' <summary>
    ''' The path is passed through without parsing or checks, and is Nothing when the request has no
    ''' "path" value.
    ''' </summary>
    Private Sub ExportSiteFileList(ByVal path As String)
        Dim objFileMng As PageFileManager = New PageFileManager(BlogContext)
        objFileMng.ExportSiteFileList(path)
    End Sub

End Class

' Renders the blog's front page of articles for a page number. Page_Load picks full-article or
' list output, with the matching page size from config. It builds that page through
' PageArticleList, then passes the HTML through HtmlExport with the global cache before writing
' it.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class DefaultPage
    Inherits BlogPageBase

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此呼叫是 Web 窗體設計工具所需的。
        InitializeComponent()
    End Sub

    '注意: 以下預留位置宣告是 Web 窗體設計工具所必須的。
    '不要刪除或移動它。
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim article As PageArticleList
        article = New PageArticleList(Me.BlogContext)

        '格式化日志
        Dim exportType As PageArticleExportTypes
        exportType = PageArticleExportTypes.MutiArticle

        article.DisplayCount = Me.BlogConfig.DISPLAY_COUNT

        ' True only when act equals "p". In that case the page uses list output and
        ' DISPLAY_COUNT_LIST instead of DISPLAY_COUNT.
        If Not ((Request.QueryString("act") Is Nothing) OrElse (Request.QueryString("act") <> "p")) Then
            exportType = PageArticleExportTypes.MutiArticleList
            article.DisplayCount = Me.BlogConfig.DISPLAY_COUNT_LIST
        End If

        Dim pageIndex As Integer = 1

        Try
            '获取页次.
            If (Request.QueryString("page") Is Nothing = False) Then
                ' A non-numeric page value throws here and is caught, keeping page 1. Zero or
                ' negative numbers are passed through unchanged.
                pageIndex = CType(Request.QueryString("page"), Integer)
            End If
        Catch exp As Exception
        End Try

        article.BuildDefaultPage(pageIndex, exportType)
        Dim wHtml As HtmlExport
        wHtml = New HtmlExport(article.Html)
        Dim strHtml As String = wHtml.Export(Me.BlogContext.GlobalCache)
        Response.Write(strHtml)
        Response.End()

    End Sub

End Class

Imports System
Imports System.Web
Imports System.Web.UI

''' <summary>
''' Lists the articles of one category (cate), author (auth), tag (tags or tag) or month (date), paged.
''' </summary>
Public Class Catalog
    Inherits BlogPageBase

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim q As Specialized.NameValueCollection = Request.QueryString
        Dim pageIndex As Object = q("page")
        ' When both cate and auth are given, cate wins. The same id also feeds the author branch
        ' below when only auth is present.
        Dim id As Object = IIf(q("cate") Is Nothing, q("auth"), q("cate"))
        Dim yearMonth As Object = q("date")
        ' VB's And does not short-circuit, so all three parameters are checked even when an
        ' earlier check fails. The three defaults are 1 for the page, 0 for the id and Now for the
        ' month.
        If Not (StringHelper.CheckParameter(pageIndex, "int", 1) And StringHelper.CheckParameter(id, "int", 0) _
                And StringHelper.CheckParameter(yearMonth, "dtm", Now)) Then
            Me.ShowError(3)
        End If

        Dim list As New PageArticleList(Me.BlogContext)
        Dim exportType As PageArticleExportTypes = PageArticleExportTypes.MutiArticle
        ' The order decides between clashing parameters: cate, then auth, then date. Only a
        ' request with none of these reaches the tag branch.
        If q("cate") IsNot Nothing Then
            list.BuildCategoryArticles(id, pageIndex, exportType)
        ElseIf q("auth") IsNot Nothing Then
            list.BuildAuthorArticles(id, pageIndex, exportType)
        ElseIf q("date") IsNot Nothing Then
            list.BuildMonthArchive(yearMonth, pageIndex, exportType)
        Else
            ' When both are present, tags is preferred over tag. If neither is present, Nothing is
            ' passed on as the tag.
            list.BuildTagArticles(IIf(q("tags") Is Nothing, q("tag"), q("tags")), pageIndex, exportType)
        End If

        Response.Write(New HtmlExport(list.Html).Export(Me.BlogContext.GlobalCache))
        ' This stops the page, so none of the .aspx markup follows the exported list.
        Response.End()
    End Sub

End Class

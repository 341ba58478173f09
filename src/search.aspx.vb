' Shows search results for the q query value to users holding the Search right. It builds the
' result HTML with PageArticleList and passes it through HtmlExport with the global cache, as the
' front page does.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class Search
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
        Response.Buffer = True

        If (Me.CheckRights("Search") = False) Then
            Me.ShowError(ErrorType.NoRights)
        End If

        Dim q As String = Request.QueryString("q")


        Dim article As PageArticleList
        article = New PageArticleList(Me.BlogContext)

        ' q is passed as given, including Nothing when the parameter is absent.
        article.BuildSearchResult(q)

        Dim wHtml As HtmlExport
        wHtml = New HtmlExport(article.Html)

        Response.Write(wHtml.Export(Me.BlogContext.GlobalCache))
        Response.End()
    End Sub

End Class

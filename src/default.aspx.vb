' Serves a single blog article page, or, for act=ViewComments, only the comment HTML of one
' article. Page_Load picks the mode from the query string and prepares a comment verification
' session when the config enables it. It then loads the article by id and applies its level
' checks. Finally it writes the built HTML, followed by a run-time comment, and ends the response.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class View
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
        Dim article As PageArticle
        Dim logid As Integer
        ' Comment-only mode. A logid that isn't numeric leaves logid at 0, which is still passed
        ' to GetHtmlComments.
        If (Request.QueryString("act") Is Nothing = False And Request.QueryString("act") = "ViewComments" AndAlso Request.QueryString("logid") Is Nothing = False) Then
            If IsNumeric(Request.QueryString("logid")) Then logid = Request.QueryString("logid")
            Dim pcmTemp As PageCommentManager = New PageCommentManager(Me.BlogContext)
            Response.Write(pcmTemp.GetHtmlComments(logid))
            Response.End()
            Exit Sub
        End If

        article = New PageArticle(Me.BlogContext)

        '格式化日志
        logid = 1
        If IsNothing(Request.QueryString("id")) = False AndAlso IsNumeric(Request.QueryString("id")) = True Then
            logid = Request.QueryString("id")
        End If

        If (BlogConfig.COMMENT_VERIFY_ENABLE = True) Then
            Dim pageCodeTemp As PageVerificationCode = New PageVerificationCode(Me.BlogContext)
            pageCodeTemp.CreateVerificationSession("commentvalid")
        End If

        ' If no article loads, the response holds only the run-time comment written below.
        If (article.LoadInfoByID(logid) = True) Then

            If article.Level = 1 Then
                Me.ShowError(9)
            End If

            ' A level 2 article passes for users with the Root right or for the article's own
            ' author.
            If (article.Level = 2 AndAlso Me.CheckRights("Root") = False) Then
                If (article.AuthorID <> Me.CurrentUser.ID) Then
                    Me.ShowError(ErrorType.NoRights)
                End If
            End If
            article.Build()
            Response.Write(article.Html)

        End If

        Response.Write("<!-- " & Me.RunTime() & " -->")
        Response.End()


    End Sub

End Class

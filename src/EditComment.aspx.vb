''' <summary>
''' Lets a permitted user edit an existing blog comment. Page_Load checks the comment-edit right
''' and, on first load, hands the query-string id to InitForm. InitForm fills the form only for the
''' comment's author, the article's author or a holder of Root. btnPost_ServerClick reloads the
''' stored comment by the posted ID, repeats that check, overwrites the editable fields and saves
''' through PageCommentManager.
''' </summary>
Public Class EditComment
    Inherits com.galrefen.WSBLog.BlogPageBase

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '将用户代码放在此处以初始化页面
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        '检查用户是否有“编辑评论”的权利
        If CheckRights("CommentEdt") = False Then
            ShowError(ErrorType.NoRights)
        End If

        '显示控件
        PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_ADMIN
        ' Only the first request fills the form; on a postback the fields keep what the user
        ' typed, so btnPost_ServerClick can read them.
        If Page.IsPostBack = False Then
            Dim intID As Int32 = CInt(Request.QueryString("id"))

            InitForm(intID)
        End If


    End Sub

    Private Sub InitForm(ByVal intID As Integer)
        Dim objComment As New TComment
        Dim objCommentMng As New CommentManager
        Dim objLogMng As New ArticleManager

        ' When no comment has this ID, nothing below runs and the page shows empty fields.
        If objCommentMng.LoadInfoByID(intID, objComment) Then

            LabelName.Text = Messages.MSG_NAME
            LabelEmail.Text = Messages.MSG_EMAIL
            LabelHomepage.Text = Messages.MSG_WEBSITE_URL
            LabelContent.Text = Messages.MSG_CONTENT & "(*)(" & Messages.MSG_COMMENT_MAX_LENGTH & ":" & BlogConfig.CONTENT_MAX & ")"

            Dim objLog As New TArticle
            If objLogMng.LoadInfoByID(objComment.LogID, objLog) Then
                ' Allowed editors are the comment's author, the article's author and holders of
                ' Root; anyone else leaves before any field is filled and sees a blank form.
                If objComment.AuthorID = Me.CurrentUser.ID Or _
                objLog.AuthorID = Me.CurrentUser.ID Or _
                CheckRights("Root") Then
                    '可以修改此评论

                Else
                    Exit Sub
                End If

            Else
                ShowError(9)
            End If

            LabelTitle.Text = Messages.MSG_EDIT & Messages.MSG_COMMENT & "(" & objLog.Title & ")"
            ' The comment and article IDs are kept in hidden inputs; btnPost_ServerClick reads
            ' only the comment ID back and reloads the rest from storage.
            inpCommentID.Value = objComment.ID.ToString
            inpLogID.Value = objComment.LogID.ToString
            inpName.Value = objComment.Author
            inpEmail.Value = objComment.Email
            inpHomepage.Value = objComment.Homepage
            inpArticle.Value = objComment.Content

            btnPost.Value = Messages.MSG_POST
        End If
    End Sub

    Private Sub btnPost_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim c As New TComment
        Dim objLog As New TArticle
        Dim objCommentMng As New CommentManager
        Dim objLogMng As New ArticleManager

        ' The stored comment keeps its article and its author; only those whom InitForm lets
        ' edit it may save it.
        If Not objCommentMng.LoadInfoByID(CInt(inpCommentID.Value), c) Then
            ShowError(38)
        End If
        If Not objLogMng.LoadInfoByID(c.LogID, objLog) Then
            ShowError(9)
        End If
        If Not (c.AuthorID = Me.CurrentUser.ID Or objLog.AuthorID = Me.CurrentUser.ID Or CheckRights("Root")) Then
            ShowError(ErrorType.NoRights)
        End If
        c.Author = inpName.Value
        ' The content is taken from the raw form post under the field's client ID, not from the
        ' control's Value.
        c.Content = Request(inpArticle.ClientID)
        c.Email = inpEmail.Value
        c.Homepage = inpHomepage.Value
        ' Saving stamps the current time over the original posting time.
        c.PostTime = Now

        Dim IsRepeate As Boolean
        Dim commentMng As New PageCommentManager(Me.BlogContext)
        ' Post reports through IsRepeate whether it refused the comment as a duplicate, and that
        ' flag picks the more specific error below.
        If commentMng.Post(c, IsRepeate) Then
            Response.Redirect("Admin.aspx?act=CommentMng")
        Else
            If IsRepeate Then
                ShowError(38, Messages.MSG_REPEATE_POST_SAME_CONTENT)
            Else
                ShowError(38)
            End If
        End If
    End Sub
End Class

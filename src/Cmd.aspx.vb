''' <summary>
''' The command page that the blog's links and forms name: checks the rights of "act", then hands
''' it to its handler, or sends the visitor to the page that serves it.
''' </summary>
Public Class Cmd
    Inherits BlogPageBase

#Region "Web Form Designer Generated Code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Output is held in the buffer, so the Response.Redirect calls below can still send their
        ' headers after a handler has written.
        Response.Buffer = True
        Dim act As String = Request.QueryString("act")
        If CheckRights(act) = False Then ShowError(ErrorType.NoRights)

        ' One id serves many actions: depending on act it is an article, category, tag, comment,
        ' user, file or trackback. Missing or non-numeric values go through FilterInt.
        Dim id As Integer = StringHelper.FilterInt(Request.QueryString("id"))
        Dim logId As Integer = StringHelper.FilterInt(Request.QueryString("log_id"))
        ' The delete and Muti handlers fill errMessage ByRef when they fail. Only those actions
        ' read done and errMessage after the Select.
        Dim errMessage As String = Nothing
        Dim done As Boolean

        Select Case act
            Case "cmt"
                Call New PageCommentManager(BlogContext).AjaxPostComment()
            Case "tb"
                Call New PageTrackbackManager(BlogContext).PostTrackback(id)
            Case "rss"
                Response.ContentType = "text/xml"
                Response.Write(New XmlExporter(BlogContext).RssComment())
            Case "login"
                Response.Redirect(BlogRootUrl & "Login.aspx")
            Case "logout"
                Call New PageUserManager(BlogContext).Logout()
            Case "vrs"
                Call New PageUserManager(BlogContext).ListUser_Rights()
            Case "admin", "ArticleMng", "CategoryMng", "CommentMng", "TrackbackMng", "UserMng", "TagMng", "FileMng", "SiteMng", "KeywordMng"
                Response.Redirect(BlogRootUrl & "ADMIN/Admin.aspx?act=" & act)
            Case "ArticleEdt", "CategoryEdt", "TagEdt", "KeywordEdt", "CommentEdt", "UserEdt", "UserCrt"
                ' Left(act, Len(act) - 3) drops the three-letter Edt or Crt suffix. For example,
                ' "ArticleEdt" becomes ADMIN/EditArticle.aspx and "UserCrt" becomes
                ' ADMIN/EditUser.aspx. The whole query string, act and id included, is forwarded
                ' unchanged.
                Response.Redirect(BlogRootUrl & "ADMIN/Edit" & Left(act, Len(act) - 3) & ".aspx?" & Request.QueryString.ToString())
            Case "SettingMng"
                Response.Redirect(BlogRootUrl & "ADMIN/editsetting.aspx")
            Case "FileEdt"
                Dim file As New TUploadFile
                ' The upload record is found by id, and its FileName is placed under upload/ and
                ' URL-encoded. This path is what the file editor receives.
                Call New UploadFileManager().LoadInfoByID(id, file)
                Response.Redirect(BlogRootUrl & "ADMIN/EditFile.aspx?path=" & Server.UrlEncode("upload/" & file.FileName))
            Case "ArticleDel"
                done = New PageArticleManager(BlogContext).DelArticle(id, errMessage)
            Case "CategoryDel"
                done = New PageCategoryManager(BlogContext).DelCategory(id, errMessage)
            Case "TagDel"
                ' DelTag takes no message argument, so errMessage stays Nothing when the tag
                ' delete fails.
                done = New PageTagManager(BlogContext).DelTag(id)
            Case "KeywordDel"
                done = New PageKeywordManager(BlogContext).DelKeyword(id, errMessage)
            Case "CommentDel"
                done = New PageCommentManager(BlogContext).DelComment(id, logId, errMessage)
            Case "TrackbackDel"
                done = New PageTrackbackManager(BlogContext).DelTrackback(id, logId, errMessage)
            Case "UserDel"
                done = New PageUserManager(BlogContext).DelUser(id, errMessage)
            Case "FileDel"
                done = New PageUploadFileManager(BlogContext).DelFile(id, errMessage)
            Case "MutiComment"
                done = MutiComment(errMessage)
            Case "MutiArticle"
                done = MutiArticle(errMessage)
            Case "AutoSave"
                ' The text AutoSave returns is the whole response body: the draft itself, or a
                ' status message.
                Response.Write(AutoSave())
            Case "BlogReBuild"
                Call New BlogBuilder(BlogContext).MakeBlogReBuild()
                Response.Write(Messages.MSG_REBUILD_SUCCESS)
            Case Else
                ShowError(Messages.MSG_ERROR_CMD_OR_UNFINISHED_FUNC)
        End Select

        ' Deletes and changes go back to the list they came from.
        If act.EndsWith("Del") OrElse act.StartsWith("Muti") Then
            ' A failed delete or bulk change shows the handler's message instead of going back to
            ' the list.
            If Not done Then ShowError(errMessage)
            ' This builds the list to return to. "MutiComment" becomes Mid(act, 5) = "Comment",
            ' then "CommentMng". "TrackbackDel" becomes "TrackbackMng" through Replace.
            Dim list As String = IIf(act.StartsWith("Muti"), Mid(act, 5) & "Mng", Replace(act, "Del", "Mng"))
            Response.Redirect(BlogRootUrl & "ADMIN/Admin.aspx?act=" & list)
        End If
        ' Ends the request, so the page markup is never rendered after a handler's output.
        Response.End()
    End Sub

    ''' <summary>
    ''' The editor's autosave panel: a POST keeps its body, the editor's text, as the current user's
    ''' draft in App_Data/; a GET answers that draft, or 404 while there is none.
    ''' </summary>
    Private Function AutoSave() As String
        ' Rights are checked against ArticleEdt. A user without them gets a message in the body,
        ' and the status code is left unchanged.
        If Not CheckRights("ArticleEdt") Then Return Messages.MSG_NOT_PRIVILEGE_AUTO_SAVE
        ' The file name holds the user ID, so each user has exactly one draft, and every POST
        ' overwrites it.
        Dim draft As String = IO.Path.Combine(BlogPath, "App_Data/draft_" & CurrentUser.ID & ".txt")
        ' Any method other than POST, HEAD included, takes the read path.
        If Request.HttpMethod <> "POST" Then
            Response.ContentType = "text/plain"
            If IO.File.Exists(draft) Then Return LoadFromFile(draft, "utf-8")
            ' An empty body with status 404 tells the editor that this user has no saved draft.
            Response.StatusCode = 404
            Return ""
        End If
        Try
            ' Rewinds the body stream, so the whole text is read even if something earlier in the
            ' request has already read it.
            Request.InputStream.Position = 0
            SaveToFile(draft, New IO.StreamReader(Request.InputStream, Text.Encoding.UTF8).ReadToEnd(), "utf-8")
            Return Messages.MSG_AUTO_SAVE_SUCCESS
        Catch ex As Exception
            ' Any failure while reading or writing ends up here, and the exception details are
            ' dropped.
            Return Messages.MSG_AUTO_SAVE_FAILED
        End Try
    End Function

    ''' <summary>
    ''' Deletes each comment chosen in the comment list ("id;logid" values) when edtdelete is 1.
    ''' </summary>
    Private Function MutiComment(ByRef errMessage As String) As Boolean
        ' Nothing to delete counts as success, so the caller still returns to CommentMng.
        If Request.Form("edtdelete") <> "1" OrElse Request.Form("selAnnounce") Is Nothing Then Return True
        Dim pcm As New PageCommentManager(BlogContext)
        ' The browser joins the checked values with commas. For example, "12;5,14;5" calls
        ' DelComment(12, 5) and then DelComment(14, 5).
        For Each item As String In Split(Request.Form("selAnnounce"), ",")
            Dim ids() As String = Split(item, ";")
            ' The loop stops at the first failure. Comments deleted before it stay deleted.
            If Not pcm.DelComment(CInt(ids(0)), CInt(ids(1)), errMessage) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Deletes each article chosen in the article list, or gives it the category, level and sticky
    ''' flag of the form where these are not "not changed" (-1, and 2 for sticky).
    ''' </summary>
    Private Function MutiArticle(ByRef errMessage As String) As Boolean
        ' With no articles chosen, the call counts as success and the caller goes back to
        ' ArticleMng.
        If Request.Form("selAnnounce") Is Nothing Then Return True
        Dim pam As New PageArticleManager(BlogContext)
        ' These three form values are read once and applied to every selected article.
        Dim cate As Integer = StringHelper.FilterInt(Request.Form("edtcate"))
        Dim level As Integer = StringHelper.FilterInt(Request.Form("edtlevel"))
        Dim top As Integer = StringHelper.FilterInt(Request.Form("edttop"))
        For Each item As String In Split(Request.Form("selAnnounce"), ",")
            If Request.Form("edtdelete") = "1" Then
                If Not pam.DelArticle(CInt(item), errMessage) Then Return False
            Else
                Dim article As New PageArticle(BlogContext)
                ' An id with no stored article stops the loop with message 9.
                If Not article.LoadInfoByID(CInt(item)) Then
                    errMessage = Messages.ERROR_MESSAGES(9)
                    Return False
                End If
                ' Only the article's author, or a user with Root rights, may change it.
                If article.AuthorID <> CurrentUser.ID AndAlso Not CheckRights("Root") Then
                    errMessage = Messages.ERROR_MESSAGES(ErrorType.NoRights)
                    Return False
                End If
                ' The not-changed markers are -1 for category and level and 2 for sticky. For
                ' example, edtcate=-1, edtlevel=3 and edttop=1 set only Level and IsTop.
                If cate <> -1 Then article.CateID = cate
                If level <> -1 Then article.Level = level
                If top <> 2 Then article.IsTop = top
                ' A failed Post returns without setting errMessage. Articles already posted
                ' earlier in the loop keep their changes.
                If Not article.Post() Then Return False
            End If
        Next
        Return True
    End Function

End Class

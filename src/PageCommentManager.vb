Imports System.Web
Imports System.Text
Friend Class PageCommentManager

	Inherits PageHandlerBase

	Sub New(ByVal context As BlogPageContext)

		MyBase.New(context)

	End Sub

	''' <summary>
	''' Rebuilds the latest-comments HTML through a BlogBuilder on the current context. It is called
	''' after a post, or after a delete whose article loaded.
	''' </summary>
	Private Function BuildHtmlLatestComments() As Boolean
		Dim blogBuilder As New BlogBuilder(Me.BlogContext)
		Return blogBuilder.BuildHtmlLatestComments()
	End Function

	''' <summary>
	''' Wraps each fetched comment in a PageComment numbered from 1 in fetched order, then renders
	''' them in reverse through the article comment template. With three comments, they get Count 1,
	''' 2 and 3 and are emitted as 3, 2, 1. An article with no comments yields an empty string.
	''' </summary>
	Public Function GetHtmlComments(ByVal articleId As Integer) As String

		Dim strText As StringBuilder = New StringBuilder()

		Dim intCount As Integer = 0

		Dim cm As CommentManager = New CommentManager()
		Dim cos As TComment() = cm.GetArticleComments(articleId, False)

		Dim pcArray As ArrayList = New ArrayList()
		If Not IsNothing(cos) AndAlso cos.Length > 0 Then
			Dim co As TComment
			Dim pc As PageComment
			For index As Integer = 0 To cos.Length - 1
				co = cos(index)
				pc = New PageComment(BlogContext, co)

				intCount = intCount + 1
				pc.Count = intCount
				pcArray.Add(pc)

			Next
		End If
		Dim article As String = ""
		article = Me.BlogContext.GlobalCache.TemplateArticleCommnet
		Dim eh As HtmlExport = New HtmlExport("")
		For iArticle As Integer = pcArray.Count - 1 To 0 Step -1
			eh.Template = article
			strText.Append(eh.Export(pcArray(iArticle)))
		Next
		Return strText.ToString
	End Function

	''' <summary>
	''' Writes a filter form that posts back to CommentMng, then a table of matching comments inside
	''' a second form that posts to MutiComment, then a page bar. A page of zero or less becomes 1.
	''' A count of zero or less falls back to BlogConfig.MANAGE_COUNT.
	''' </summary>
	Public Function ExportCommentList(ByVal intPage As Integer, ByVal strContent As String, ByVal intID As Integer, ByVal strEmail As String, ByVal strURL As String, ByVal intCount As Integer) As Boolean

		Dim strHref As String
		Dim aryCommentTotal As TComment()
		Dim intCommentTotal As Integer
		Dim intCp As Integer

		If intPage <= 0 Then
			intPage = 1
		End If

		If intCount <= 0 Then
			intCount = BlogConfig.MANAGE_COUNT
		End If

		Response.Write("<form id=""edit"" method=""post"" enctype=""application/x-www-form-urlencoded"" action=""../ADMIN/Admin.aspx?act=CommentMng"">")

		Response.Write("<p>" & Messages.MSG_INCLUDE & " <input id=""content"" name=""content"" style=""width:50px;"" type=""text"" value="""" /> ")
		Response.Write(" ID <input id=""ID"" name=""ID"" style=""width:50px;"" type=""text"" value="""" /> ")
		Response.Write(" Email <input id=""Email"" name=""Email"" style=""width:50px;"" type=""text"" value="""" /> ")
		Response.Write(" URL <input id=""intURL"" name=""intURL"" style=""width:50px;"" type=""text"" value="""" /> ")
		Response.Write(Messages.MSG_SHOW & " <input id=""count"" name=""count"" style=""width:20px;"" type=""text"" value="""" />" & Messages.MSG_ITEM & " ")
		Response.Write("<INPUT TYPE=""submit"" value=""" & Messages.MSG_POST & """>")
		Response.Write("</p></form>")

		Response.Write("<form id=""edit2"" method=""post"" enctype=""application/x-www-form-urlencoded"" action=""" & Page.BlogRootUrl & "Cmd.aspx?act=MutiComment""><table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"">")
		Response.Write("<tr>" & "<td>" & Messages.MSG_ID & "</td>" & "<td>" & Messages.MSG_NAME & "</td>" & "<td>" & Messages.MSG_CONTENT & "</td>" & "<td>" & Messages.MSG_IP & "</td>" & "<td>" & Messages.MSG_TIME & "</td>" & "<td></td><td></td><td><INPUT TYPE=""checkbox"" name=""selAll"" id=""name=""selAll"""" onclick=" & """if(this.checked==true){for (var i=0;i<document.getElementsByName('selAnnounce').length;i++) document.getElementsByName('selAnnounce')[i].checked=true;}else{for (var i=0;i<document.getElementsByName('selAnnounce').length;i++) document.getElementsByName('selAnnounce')[i].checked=false;}""></td></tr>")

		Dim boolRights As Boolean = Page.CheckRights("Root")

		strContent = Unescape(strContent)

		Dim cm As CommentManager = New CommentManager()
		aryCommentTotal = cm.GetManagedComments( _
																  boolRights, _
																  CurrentUser.ID, _
																  intID, _
																  strEmail, _
																  strURL, _
																  strContent, _
																  intPage, intCount, intCommentTotal)

		If Not IsNothing(aryCommentTotal) AndAlso aryCommentTotal.Length > 0 Then

			For Each co As TComment In aryCommentTotal
				Response.Write("<tr>")
				Response.Write("<td>" & CStr(co.ID) & "</td>")
				' The email and author are HTML-encoded, while the content goes through
				' UbbHtmlHandler.HandleComment instead.
				Response.Write("<td><a href=""mailto:" & Server.HtmlEncode(co.Email) & """>" & Server.HtmlEncode(co.Author) & "</a></td>")
				Response.Write("<td><a href=""" & Page.BlogRootUrl & "View.aspx?id=" & CStr(co.LogID) & "#cmt" & CStr(co.ID) & """ target=""_blank"">" & UbbHtmlHandler.HandleComment(co.Content) & "</a></td>")
				Response.Write("<td>" & co.IP & "</td>")
				Response.Write("<td>" & co.PostTime.ToString() & "</td>")
				Response.Write("<td align=""center""><a href=""" & Page.BlogRootUrl & "Cmd.aspx?act=CommentEdt&id=" & CStr(co.ID) & "&log_id=" & CStr(co.LogID) & """ >[" & Messages.MSG_EDIT & "]</a></td>")
				Response.Write("<td align=""center""><a href=""" & Page.BlogRootUrl & "Cmd.aspx?act=CommentDel&id=" & CStr(co.ID) & "&log_id=" & CStr(co.LogID) & """ onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);'>[" & Messages.MSG_DELETE & "]</a></td>")
				' Each value packs the comment ID and its article ID as "ID;LogID", for example
				' "15;4". The select-all box toggles every element named selAnnounce.
				Response.Write("<td align=""center""><input type=""checkbox"" id=""selAnnounce"" name=""selAnnounce"" value=""" & CStr(co.ID) & ";" & CStr(co.LogID) & """ /></td>")
				Response.Write("</tr>")
			Next
		End If
		Response.Write("</table>")
		Response.Write("<hr/><input type=""checkbox"" id=""edtdelete"" name=""edtdelete"" value=""1""/><label for=""edtdelete"">" & Messages.MSG_DELETE & "</label>")
		Response.Write("<INPUT TYPE=""submit"" value=""" & Messages.MSG_POST & """></form>")

		If intCommentTotal > 0 Then

			' One link is written per value from 1 to intCommentTotal, so that value acts as the
			' page count: 3 gives links to pages 1, 2 and 3.
			For intCp = 1 To intCommentTotal
				strHref &= "<a href='../ADMIN/Admin.aspx?act=CommentMng&amp;page=" & intCp & "'>[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", intCp.ToString) & "]</a> "
			Next

			Response.Write("<hr/>" & Messages.MSG_PAGE & ": " & strHref)

		End If

		Return True

	End Function

	''' <summary>
	''' Answers an AJAX comment post with a plain-text token. Each early exit clears the response,
	''' writes its token and calls Response.End, which in ASP.NET aborts the request so no later
	''' code runs. Replies include inpVerify, LoginFailed, UserExist, RegisterFailed, Err6, Err31,
	''' same, Failed, OK and RegisterSuccessOK.
	''' </summary>
	Public Function AjaxPostComment() As Boolean

		' The check runs only when verification is enabled. It compares the unescaped posted code
		' with the session value stored under commentvalid.
		If BlogConfig.COMMENT_VERIFY_ENABLE AndAlso Unescape(Request("inpVerify")) <> Session("commentvalid").ToString Then
			Response.Clear()
			Response.Write("inpVerify")
			Response.End()
		End If

		Dim c As New TComment
		Dim strResponse As String = ""

		' CInt throws on text that is not numeric, so ID, inpID, chkLogin and chkReg must be
		' posted as numbers.
		c.ID = CInt(Unescape(Request("ID")))
		c.LogID = CInt(Unescape(Request("inpID")))
		c.AuthorID = CurrentUser.ID
		c.Author = Unescape(Request("inpName"))
		c.Content = Unescape(Request("inpArticle"))
		c.Email = Unescape(Request("inpEmail"))
		c.Homepage = Unescape(Request("inpHomepage"))
		c.PostTime = Now()

		Dim intLogin As Integer = CInt(Unescape(Request("chkLogin")))
		Dim intReg As Integer = CInt(Unescape(Request("chkReg")))

		Dim Pass As String = Unescape(Request("inpPass"))
		Dim pm As New PageUserManager(Me.BlogContext)

		Dim existingUser As TUser

		' chkLogin 1 with chkReg 0 logs in, and chkLogin 0 with chkReg 1 registers. Any other pair
		' posts under the current user's ID unchanged.
		If intLogin = 1 And intReg = 0 Then

			CurrentUser.LoginType = "Self"
			CurrentUser.Password = Pass
			CurrentUser.Name = c.Author
			If Not pm.Verify(CurrentUser) Then
				' As on the login page, a failed login spends the verification code.
				Dim pageCodeTemp As PageVerificationCode = New PageVerificationCode(Me.BlogContext)
				pageCodeTemp.CreateVerificationSession("commentvalid")
				Response.Clear()
				Response.Write("LoginFailed")
				Response.End()
			Else
				c.AuthorID = CurrentUser.ID
			End If

		ElseIf intLogin = 0 And intReg = 1 Then

			Dim tmpUser As New TUser
			tmpUser.ID = 0
			tmpUser.Level = 4
			tmpUser.Name = c.Author
			tmpUser.Password = Pass
			tmpUser.Email = c.Email
			tmpUser.Homepage = c.Homepage

			Dim blnMustChangePassword As Boolean
			Dim errMessage As String

			' On success, RegisterSuccess is kept to prefix the final OK, and the comment takes
			' the new user's ID.
			If pm.Register(tmpUser, CurrentUser, blnMustChangePassword, errMessage) Then
				Response.Clear()
				strResponse = "RegisterSuccess"
				c.AuthorID = tmpUser.ID
			ElseIf blnMustChangePassword Then
				Response.Clear()
				Response.Write("UserExist")
				Response.End()
			Else
				Response.Clear()
				Response.Write("RegisterFailed")
				Response.End()
			End If
			tmpUser = Nothing
		End If
		Dim um As New UserManager()
		Dim arrUsers As TUser() = um.GetUsers()

		' Compares every known user with the author, ignoring case. A matching name under a
		' different ID ends with Err6, and the author's ID under a different name ends with Err31.
		' A full match copies the stored casing: author "bob" with AuthorID 7, where user 7 is
		' "Bob", becomes "Bob".
		For Each existingUser In arrUsers

			If Not IsNothing(existingUser) Then
				If UCase(existingUser.Name) = UCase(c.Author) And Not (existingUser.ID = c.AuthorID) Then
					Response.Clear()
					Response.Write("Err6")
					Response.End()
				End If

				If existingUser.ID = c.AuthorID And Not (UCase(existingUser.Name) = UCase(c.Author)) Then
					Response.Clear()
					Response.Write("Err31")
					Response.End()
				End If
				If existingUser.ID = c.AuthorID And UCase(existingUser.Name) = UCase(c.Author) Then
					c.Author = existingUser.Name
				End If
			End If
		Next
		Dim isSame As Boolean
		' After a successful post, the article is reloaded so its statistics and the
		' latest-comments HTML are refreshed before OK is sent.
		If Post(c, isSame) Then
			Dim p As PageArticle = New PageArticle(Me.BlogContext)
			If p.LoadInfoByID(c.LogID) Then
				p.Statistic()
				BuildHtmlLatestComments()
			End If

			Response.Clear()
			Response.Write(strResponse & "OK")
			Response.End()

			Return True

		ElseIf isSame Then
			Response.Clear()
			Response.Write("same")
			Response.End()
			Return False
		Else
			Response.Clear()
			Response.Write("Failed")
			Response.End()
			Return False
		End If

	End Function

	''' <summary>
	''' Stamps the comment with the client address and user agent, then hands it to
	''' CommentManager.Post with the configured length limits. sameComment is passed through so
	''' AjaxPostComment can tell a duplicate, answered with "same", from other failures.
	''' </summary>
	Public Function Post(ByVal comment As TComment, ByRef sameComment As Boolean) As Boolean
		comment.IP = Request.ServerVariables("REMOTE_ADDR")
		comment.Agent = Request.ServerVariables("HTTP_USER_AGENT")

		Dim cm As CommentManager = New CommentManager()

		Return cm.Post(comment, _
																  Me.BlogContext.BlogConfig.CONTENT_MAX, _
																  BlogConfig.USERNAME_MAX, _
																  BlogConfig.EMAIL_MAX, _
																  BlogConfig.HOMEPAGE_MAX, _
																  sameComment)
	End Function

	''' <summary>
	''' The rights check admits the comment's author, the article's author or a Root user. It runs
	''' only when both the comment and its article load.
	''' </summary>
	Public Function DelComment(ByVal intID As Integer, ByVal logId As Integer, ByRef errMessage As String) As Boolean
		Dim co As New TComment
		Dim cm As CommentManager = New CommentManager()

		Dim ca As TArticle = Nothing
		If cm.LoadInfoByID(intID, co) Then
			ca = New TArticle
			Dim am As ArticleManager = New ArticleManager()
			If am.LoadInfoByID(co.LogID, ca) Then
				If Not (co.AuthorID = CurrentUser.ID Or ca.AuthorID = CurrentUser.ID Or Page.CheckRights("Root")) Then
					errMessage = Messages.ERROR_MESSAGES(ErrorType.NoRights)
					Return False
				End If
			Else
				ca = Nothing
			End If
		End If

		If cm.Del(co.ID) Then
			' A successful delete returns True either way. Statistics and the latest-comments HTML
			' are refreshed only when the article was loaded.
			If ca IsNot Nothing Then
				Dim pa As New PageArticle(Me.BlogContext, ca)
				pa.Statistic()
				BuildHtmlLatestComments()
				Return True
			End If
			Return True
		Else
			Return False
		End If

	End Function

End Class

Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail

Public Class PageUserManager
       Inherits PageHandlerBase
	
	Public Sub New(ByVal context As BlogPageContext)
           MyBase.New(context)
	End Sub

	''' <summary>
	''' The submitted edtCheckOut value must equal the code stored in session under loginvalid
	''' before any credentials are checked. A missing session entry also fails. Exceptions thrown by
	''' Verify, such as a malformed name or password, are turned into errMessage instead of
	''' propagating.
	''' </summary>
	Public Function Login(ByRef errMessage As String) As Boolean
		If Session("loginvalid") Is Nothing OrElse Request.Form("edtCheckOut") <> Session("loginvalid").ToString Then
               errMessage = "Verification Code Error!"
			Return False
		End If
		Try
			' A plain credential mismatch returns False without setting errMessage; only a thrown
			' exception fills it.
			If Not Me.Verify(Me.CurrentUser) Then
				Return False
			End If
		Catch ex As Exception
			errMessage = ex.Message
			Return False
		End Try
		Return True
	End Function
	
	''' <summary>
	''' The credential cookies are blanked twice: first in the response headers, then by client
	''' script calling SetCookie from the loaded common.js. After that the script sends the browser
	''' to the blog root.
	''' </summary>
	Public Sub Logout()
		Response.Cookies("username").Value = ""
		Response.Cookies("password").Value = ""
		
		Response.Write("<script language=""JavaScript"" src=""" & Me.Page.BlogRootUrl & "SCRIPT/common.js"" type=""text/javascript""></script>")
		Response.Write("<script language=""JavaScript"" type=""text/javascript"">")
		Response.Write("SetCookie(""username"","""","""");")
		Response.Write("SetCookie(""password"","""","""");")
		Response.Write("window.location=""" & Me.Page.BlogRootUrl & """;")
		Response.Write("</script>")
	End Sub
	
	''' <summary>
	''' Writes the user admin page as raw HTML. A page number below 1 is treated as page 1. The
	''' add-user link appears only with UserCrt rights, and the Root right is passed on to
	''' GetManagedUserList.
	''' </summary>
	Public Function ExportUserList(ByVal intPage As Integer) As Boolean
		If intPage <= 0 Then
			intPage = 1
		End If
		Dim i As Integer
		
		If Me.Page.CheckRights("UserCrt") Then
			Response.Write("<form id=""edit"" method=""post"" action="""">")
               Response.Write("<p>" & Messages.MSG_ADD_NEW_USER & ": </p>")
               Response.Write("<p><a href=""../ADMIN/EditUser.aspx"">[" & Messages.MSG_NEW_USER & "]</a></p>")
			Response.Write("</form>")
		End If
		
		Dim blnIsRoot As Boolean = Me.Page.CheckRights("Root")
		
		Dim intCounts As Integer
		Dim intCountPerPage As Integer = BlogConfig.MANAGE_COUNT
		Dim PageNumeric As String = ""
		
		Dim um As UserManager = New UserManager
		' intCounts is not set anywhere else in this method. Its value after this call is the
		' number of page links rendered below.
		Dim users() As TUser = um.GetManagedUserList(blnIsRoot, Me.CurrentUser.ID, intPage, intCountPerPage, intCounts)
		
		If Not IsNothing(users) Then
			
			Response.Write("<table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"">")
               Response.Write("<tr><td>" & Messages.MSG_ID & "</td><td>" & Messages.MSG_TYPE & "</td><td>" & Messages.MSG_NAME & "</td><td>" & Messages.MSG_ARTICLE_TOTAL_NUMBER & "</td><td>" & Messages.MSG_COMMENT_TOTAL_COUNT & "</td><td></td><td></td></tr>")
			For i = 0 To users.Length - 1
				Response.Write("<tr>")
				Response.Write("<td>" & users(i).ID & "</td>")
				' Level indexes USER_ROLE_NAMES directly, so every listed user's level must lie
				' within that array's bounds.
				Response.Write("<td>" & Messages.USER_ROLE_NAMES(users(i).Level) & "</td>")
				' The user name is HTML-encoded because it is free text; the numeric ID is written
				' as is.
				Response.Write("<td><a href=""" & Me.Page.BlogRootUrl & "Catalog.aspx?auth=" & users(i).ID & """  target=""_blank"">" & Me.Server.HtmlEncode(users(i).Name) & "</a></td>")
				Response.Write("<td>" & users(i).Count & "</td>")
				Response.Write("<td>" & users(i).CommentCount & "</td>")
                   Response.Write("<td align=""center""><a href=""../ADMIN/EditUser.aspx?id=" & users(i).ID & """>[" & Messages.MSG_EDIT & "]</a></td>")
                   Response.Write("<td align=""center""><a onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);' href=""" & Me.Page.BlogRootUrl & "Cmd.aspx?act=UserDel&amp;id=" & users(i).ID & """>[" & Messages.MSG_DELETE & "]</a></td>")
				Response.Write("</tr>")
			Next
			Response.Write("</table>")
		End If
		
		' With intCounts equal to 3, this emits links for page=1 through page=3. Each label is
		' MSG_PAGE_NUMBER with its %s replaced by the number.
		For i = 1 To intCounts
               PageNumeric = PageNumeric & "<a href='../ADMIN/Admin.aspx?act=UserMng&amp;page=" & i & "'>[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", i.ToString) & "]</a> "
		Next
           Response.Write("<hr/>" & Messages.MSG_PAGE & ": " & PageNumeric)
		Return True
	End Function
	
	''' <summary>
	''' Checks run in a fixed order and throw on the first failure, so the caller sees one error at
	''' a time. A level outside 1 to 5 is reported as NotEnoughPowerException rather than as bad
	''' input.
	''' </summary>
	Public Function Edit(ByVal editedUser As TUser, ByVal currentUser As TUser) As Boolean
		If Not Me.CheckRegExp(editedUser.Name, "[username]") Then
			Throw New IllegalInputException("INCORRECT User Name!")
		End If
		If Not Me.CheckRegExp(editedUser.Email, "[email]") Then
			Throw New IllegalInputException("INCORRECT Email!")
		End If
		If Len(editedUser.Homepage) > 0 Then
			If Not Me.CheckRegExp(editedUser.Homepage, "[homepage]") Then
				Throw New IllegalInputException("INCORRECT URL!")
			End If
		End If
           
           If editedUser.Level < 1 Or editedUser.Level > 5 Then
               Throw New NotEnoughPowerException("Not Enough Power to edit User info.")
           End If

		If editedUser.Name = "" Then
			Throw New IllegalInputException("Empty User Name!")
		End If
		If Len(editedUser.Name) > BlogConfig.USERNAME_MAX Then
			Throw New IllegalInputException("User Name exceed length!")
		End If
		If Len(editedUser.Email) = 0 Then
			Throw New IllegalInputException("INCORRECT Email!")
		End If
		If Len(editedUser.Email) > BlogConfig.EMAIL_MAX Then
			Throw New IllegalInputException("INCORRECT Email!")
		End If
		If Len(editedUser.Homepage) > BlogConfig.HOMEPAGE_MAX Then
			Throw New IllegalInputException("Homepage URL is TOO long!")
		End If
		' ID 0 marks a new user. Only then is a password checked: it must be exactly PASSWORD_MAX
		' characters long and match the password pattern. For existing users the password is not
		' validated here.
		If editedUser.ID = 0 Then
			If Len(editedUser.Password) <> BlogConfig.PASSWORD_MAX Then
				Throw New IllegalInputException("INCORRECT Password!")
			End If
			If Not Me.CheckRegExp(editedUser.Password, "[password]") Then
				Throw New IllegalInputException("INCORRECT Password!")
			End If
		End If
		Dim um As UserManager = New UserManager

		If um.Edit(editedUser, currentUser) Then
			Edit = True
			' Editing one's own record redirects to the login command. Response.Redirect with its
			' default arguments ends the response, so later code on this request does not run.
			If editedUser.ID = currentUser.ID Then
				Response.Redirect(Me.Page.BlogRootUrl & "Cmd.aspx?act=login")
			End If
		Else
			Edit = False
		End If
	End Function
	
	''' <summary>
	''' UserManager.Del fills files with the uploads tied to the user. Those files are removed from
	''' BlogPath/upload only after Del returns True, and only if they still exist on disk.
	''' </summary>
	Public Function DelUser(ByVal intID As Integer, ByRef errMessage As String) As Boolean
		Dim um As UserManager = New UserManager
           Dim files() As TUploadFile
		Dim itemDeleted As TUploadFile
		
		Try
			If um.Del(intID, Me.CurrentUser, files) Then
	           
				If Not files Is Nothing Then
                       For Each itemDeleted In files
						If File.Exists(Path.Combine(BlogPath, "upload/" & itemDeleted.FileName)) Then
							File.Delete(Path.Combine(BlogPath, "upload/" & itemDeleted.FileName))
						End If
					Next
				End If
				Return True
			Else
				Return False
			End If
		Catch e As NotEnoughPowerException
			errMessage = Messages.ERROR_MESSAGES(ErrorType.NoRights)
			Return False
		Catch err As DeleteUserException
			errMessage = Messages.ERROR_MESSAGES(17)
			Return False
		Catch ex As Exception
			errMessage = ex.Message
			Return False
		End Try
	End Function
	
	''' <summary>
	''' Walks the fixed rights list in order. Each step replaces only the first remaining %s in
	''' ZC_MSG019 with True or False, so the message's placeholders must follow the order of
	''' rightsStr. Extra placeholders stay unfilled, and surplus rights change nothing.
	''' </summary>
	Public Function ListUser_Rights() As Boolean
		Dim rightsStr As String = "login|verify|logout|admin|cmt|tb|vrs|ArticleMng|ArticleEdt|ArticlePst|ArticleDel|CategoryMng|CategoryPst|CategoryDel|CommentMng|CommentDel|TrackbackMng|TrackbackDel|TrackbackSnd|UserMng|UserEdt|UserCrt|UserDel|BlogReBuild|FileReBuild|FileMng|FileUpload|FileDel|Search|BlogMng|SettingMng|SettingSav|PlugInMng|rss|Root"
		Dim rights() As String = Split(rightsStr, "|")
		Dim i As Integer
		Dim msg As String = Messages.ZC_MSG019
		
           Response.Write(Messages.MSG_NAME & ":" & Me.Server.HtmlEncode(Me.CurrentUser.Name) & "<br/><br/>")
           Response.Write(Messages.MSG_TYPE & ":" & Messages.USER_ROLE_NAMES(Me.CurrentUser.Level) & "<br/><br/>")
		For i = LBound(rights) To UBound(rights)
			If Not Me.Page.CheckRights(rights(i)) Then
				msg = Replace(msg, "%s", ":False<br/><br/>", 1, 1)
			Else
				msg = Replace(msg, "%s", ":True<br/><br/>", 1, 1)
			End If
		Next
		Response.Write(msg)
		Return True
	End Function
	
	''' <summary>
	''' LoginType picks the credential source: cookies (with the username unescaped), the form, the
	''' query string, or the PageUser itself. Any other type fails. An empty name or password
	''' returns False quietly, while a value that fails its pattern throws IllegalInputException.
	''' </summary>
	Public Function Verify(ByVal user As PageUser) As Boolean
		Dim strPassword As String
		Dim strUsername As String
		
		If user.LoginType = "Cookies" Then
               If Me.Request.Cookies("password") Is Nothing Then strPassword = "" Else strPassword = Me.Request.Cookies("password").Value
               If Me.Request.Cookies("username") Is Nothing Then strUsername = "" Else strUsername = Me.Unescape(Me.Request.Cookies("username").Value)

		ElseIf user.LoginType = "Form" Then
               If Me.Request.Form("password") Is Nothing Then strPassword = "" Else strPassword = Me.Request.Form("password")
               If Me.Request.Form("username") Is Nothing Then strUsername = "" Else strUsername = Me.Request.Form("username")

		ElseIf user.LoginType = "QueryString" Then
               If Me.Request.QueryString("password") Is Nothing Then strPassword = "" Else strPassword = Me.Request.QueryString("password")
               If Me.Request.QueryString("username") Is Nothing Then strUsername = "" Else strUsername = Me.Request.QueryString("username")
		ElseIf user.LoginType = "Self" Then
			strPassword = user.Password
			strUsername = user.Name
		Else
			Return False
		End If
		
		If strPassword = "" Then
			Return False
		End If
		If strUsername = "" Then
			Return False
		End If
		
		If Not Me.CheckRegExp(strUsername, "[username]") Then
			Throw New IllegalInputException("Incorrect User Name!")
		End If
		If Not Me.CheckRegExp(strPassword, "[password]") Then
			Throw New IllegalInputException("Incorrect Password!")
		End If
		
		Dim um As UserManager = New UserManager
		' For cookie logins, a failed check blanks the password cookie. Later requests then carry
		' an empty password and stop at the empty check above.
		If um.Verify(user, strUsername, strPassword, BlogConfig.USERNAME_MAX, BlogConfig.PASSWORD_MAX) Then
			Return True
		Else
			If user.LoginType = "Cookies" Then
				Response.Cookies("password").Value = ""
			End If
			Return False
		End If
	End Function
	
	Public Function Register(ByVal newUser As TUser, ByVal currentUser As TUser, ByRef userNameExist As Boolean, ByRef message As String) As Boolean
		' The password must be exactly PASSWORD_MAX characters long and match the pattern. Email
		' and homepage are HTML-encoded before being passed to UserManager.Register.
		If Not (Len(newUser.Password) = BlogConfig.PASSWORD_MAX) Or Not Me.CheckRegExp(newUser.Password, "[password]") Then
               message = Messages.ERROR_MESSAGES(7)
			Return False
		End If
		newUser.Email = Me.Server.HtmlEncode(newUser.Email)
		newUser.Homepage = Server.HtmlEncode(newUser.Homepage)
		
		Dim um As UserManager = New UserManager
		Try
			' If Register returns False with userNameExist set, no branch returns a value. The
			' function then ends with its default of False and leaves message unchanged, so
			' callers must read userNameExist to tell that case apart.
			If um.Register(newUser, currentUser, userNameExist) Then
				Return True
			ElseIf userNameExist Then
			Else
				Return False
			End If
		Catch e As Exception
			message = e.Message
			Return False
		End Try
		
       End Function
   End Class

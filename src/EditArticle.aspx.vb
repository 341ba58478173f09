' Serves the blog's article editing page: it checks edit rights, loads the article named by the
' "id" query value or starts a blank one owned by the current user, and fills the title, post
' time, tags, alias, intro, content and the category, level and user dropdowns. On every request
' Page_Load also sets up the labels, the chosen editor, the template dropdown, the tag list, the
' auto-save and upload controls, and one client script block assembled from several
' JavaScript-building functions. The editor type must be settled before initEditor and
' javascriptBlock run, because both branch on it. Posting checks ownership again on the server and
' passes the form fields to PageArticleManager, while a second button sends trackbacks for the
' article id kept in edtID.
Option Explicit On 
Imports com.galrefen.WSORM
Imports System.Text
Imports System.Data.SqlClient
Imports System.Web.UI

Public Class EditArticle
    Inherits BlogPageBase


    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Hidden field holding the article id; 0 marks an article not yet saved, which the client
    ''' trackback check and btnPost_ServerClick both rely on.
    ''' </summary>
    Protected WithEvents edtID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents edtTitle As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtCateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents edtAuthorID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents edtLevel As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents edtYear As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtMonth As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtDay As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtTime As System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' Holds the article's tag names as one comma-separated string with a trailing comma, as built
    ''' by initTagsEdit.
    ''' </summary>
    Protected WithEvents edtTag As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtAlias As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbCate As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnSend As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents cmbUser As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbArticleLevel As System.Web.UI.WebControls.DropDownList
    Protected WithEvents edit As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnPost As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents edtTrackback As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents LabelUser As System.Web.UI.WebControls.Label
    Protected WithEvents LabelArticleLevel As System.Web.UI.WebControls.Label
    Protected WithEvents LabelPostTime As System.Web.UI.WebControls.Label
    Protected WithEvents LabelTags As System.Web.UI.WebControls.Label
    Protected WithEvents LabelAlias As System.Web.UI.WebControls.Label
    Protected WithEvents LabelTitle As System.Web.UI.WebControls.Label
    Protected WithEvents LabelCategory As System.Web.UI.WebControls.Label
    Protected WithEvents LabelFileType As System.Web.UI.WebControls.Label
    Protected WithEvents LabelIntro As System.Web.UI.WebControls.Label
    Protected WithEvents LabelContent As System.Web.UI.WebControls.Label
    Protected WithEvents AutoSavePanel1 As com.galrefen.WSBLog.AutoSavePanel
    Protected WithEvents TagsInputPannel1 As com.galrefen.WSBLog.TagsInputPannel
    Protected WithEvents UploadFileDialog1 As com.galrefen.WSBLog.UploadFileDialog
    Protected WithEvents txaContent As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txaIntro As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents LabelMessage As System.Web.UI.WebControls.Label
    Protected WithEvents PlaceHolderHtmlUbb As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents PlaceHolderToolbar As System.Web.UI.WebControls.PlaceHolder

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region
    ''' <summary>
    ''' Defaults to "normal"; initEditor resets any value other than "widgeditor" (in any letter
    ''' case) back to "normal".
    ''' </summary>
    Dim _editorType As String = "normal"

#Region "Page Event"

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Buffering holds output back until the page finishes, so a later Response.Redirect in
        ' btnPost_ServerClick can still replace the response.
        Response.Buffer = True
        If Not CheckRights("ArticleEdt") Then
            ShowError(ErrorType.NoRights)
        End If
        ' Request.Item searches the query string, form, cookies and server variables, so "type"
        ' can arrive by any of them; an empty or whitespace-only value keeps the default editor.
        If Not Request.Item("type") Is Nothing Then
            If Not Request.Item("type").Trim = "" Then
                Me.EditorType = Request.Item("type").Trim
            End If
        End If
        btnPost.Value = Messages.MSG_POST
        btnSend.Value = Messages.MSG_SEND_TRACKBACK
        Call initLabel()

        ' initEditor must run before the script block is built, because it normalizes EditorType.
        ' For example, type=Normal becomes "normal", but type=WidgEditor stays as typed, so
        ' javascriptArticleCheck's exact comparison with "normal" fails and drops the content
        ' check, while javascriptAutoSaveSupport lowercases and picks the iframe branch.
        Call initEditor()
        Call initToolbar()
        Call initTags()
        Call initAutoSavePanel()
        Call initUploadFileDialog()

        Dim sScriptKey As String = "ArticleEditScript"
        ' The key makes sure the script block is registered only once per page.
        If Not IsClientScriptBlockRegistered(sScriptKey) Then
            Me.RegisterClientScriptBlock(sScriptKey, Me.javascriptBlock)
        End If
        ' If checkArticleInfo returns false the click is cancelled and no postback happens; when
        ' the checks pass it returns nothing, which does not cancel the click.
        btnPost.Attributes.Add("onclick", "return checkArticleInfo();")
        ' Trackbacks need a saved article, so the click is stopped while edtID is still 0; str12
        ' is defined in the registered script block.
        btnSend.Attributes.Add("onclick", "if(document.getElementById('edtID').value==0){alert(str12);return false};")

        Me.PageTitle = Me.BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_EDIT_ARTICLE
        ' Fields are filled only on the first request; on postback the controls keep the values
        ' the browser sent.
        If Not IsPostBack Then
            Dim article As New PageArticle(Me.BlogContext)
            ' With no id in the query string the blank article keeps the current user as author;
            ' when an id loads, the ownership test below uses the AuthorID as it stands after
            ' loading.
            article.AuthorID = CurrentUser.ID
            If Not IsNothing(Request.QueryString("id")) Then
                ' The id comes from the query string, and a non-numeric value makes CInt throw.
                ' Someone who is not the author may open the article only if they also hold the
                ' "Root" right.
                If article.LoadInfoByID(CInt(Request.QueryString("id"))) Then
                    If article.AuthorID <> CurrentUser.ID Then
                        If Not CheckRights("Root") Then
                            ShowError(ErrorType.NoRights)
                        End If
                    End If
                Else
                    ShowError(9)
                End If
            End If

            edtTitle.Value = article.Title
            edtID.Value = article.ID.ToString
            edtAlias.Value = article.Alias
            Call initPostTimeEdit(article)
            Call initTagsEdit(article.ArticleTags)

            ' The textarea encodes its value when it renders, so markup in the article appears as
            ' text inside it instead of being parsed as page markup.
            txaContent.Value = article.Content
            txaIntro.Value = article.Intro

            ' The dropdowns are filled after the article is loaded so that their selected items
            ' can match its category, level and author.
            Call initCategories(article)
            Call initArticleLevels(article)
            Call initUsers(article)

        End If

    End Sub
#End Region

    Private Sub initToolbar()
        Call initTemplate()
    End Sub

    ''' <summary>
    ''' Fills the toolbar with a dropdown of the *.html files in PLUGIN\Editor\Template under
    ''' BlogPath, after an empty first item. Each option shows the file name without its extension
    ''' and carries the full file name as its value, so "news.html" appears as "news" and is fetched
    ''' from BlogRootUrl &amp; "PLUGIN/Editor/Template/news.html".
    ''' </summary>
    Private Sub initTemplate()
        Dim lb As New WebControls.Label()
        lb.Text = Messages.MSG_ARTICLE_TEMPLATE & ":"
        PlaceHolderToolbar.Controls.Add(lb)
        Dim cmb As New WebControls.DropDownList
        Dim fileName, fullFileName, path As String
        ' Index 0 is the empty item, so choosing it does nothing; any other choice loads that
        ' template through restoreFromUrl, which replaces the editor content.
        cmb.Attributes.Add("onchange", "if(this.selectedIndex!=0){restoreFromUrl('" & BlogRootUrl & "PLUGIN/Editor/Template/'+this.options[this.selectedIndex].value);}")
        Dim li As New WebControls.ListItem("", "")
        cmb.Items.Add(li)
        path = IO.Path.Combine(BlogPath, "PLUGIN\Editor\Template")
        Dim fs As String() = IO.Directory.GetFiles(path, "*.html")
        If Not fs Is Nothing Then
            For Each fullFileName In fs
                fileName = IO.Path.GetFileName(fullFileName)
                Dim s As String = IO.Path.GetFileNameWithoutExtension(fullFileName)
                li = New WebControls.ListItem(s, fileName)
                cmb.Items.Add(li)
            Next
        End If

        PlaceHolderToolbar.Controls.Add(cmb)

    End Sub

    ''' <summary>
    ''' Joins tag names with a comma after each one, so tags a and b give "a,b,"; Nothing gives an
    ''' empty string. Unlike initTags, entries are not checked for Nothing.
    ''' </summary>
    Private Sub initTagsEdit(ByVal tags() As TTag)
        Dim sTags As String = ""
        If Not tags Is Nothing Then
            Dim d As TTag
            For Each d In tags
                sTags = sTags & d.Name & ","
            Next
        End If
        Me.edtTag.Value = sTags
    End Sub

    Public Property EditorType() As String
        Set(ByVal Value As String)
            Me._editorType = Value
        End Set
        Get
            Return Me._editorType
        End Get
    End Property

    ''' <summary>
    ''' The "widgeditor" branch only tags the textarea with a class attribute. Any other value is
    ''' reset to "normal", a UbbInputPanel user control is loaded into PlaceHolderHtmlUbb, and the
    ''' textarea calls the client GetActiveText on change, click and focus.
    ''' </summary>
    Private Sub initEditor()
        If Me.EditorType.ToLower = "widgeditor" Then
            txaContent.Attributes.Add("class", "widgEditor nothing")
        Else
            Me.EditorType = "normal"
            Dim ubbInput As UbbInputPanel
            ubbInput = CType(Me.LoadControl("UbbInputPanel.ascx"), UbbInputPanel)
            ubbInput.LabelTextHtmlTags = Messages.MSG_HTML_TAGS
            ubbInput.LabelTextUbbCodes = Messages.MSG_UBB_CODES
            Me.PlaceHolderHtmlUbb.Controls.Add(ubbInput)

            txaContent.Attributes.Add("onchange", "GetActiveText(this.id);")
            txaContent.Attributes.Add("onclick", "GetActiveText(this.id);")
            txaContent.Attributes.Add("onfocus", "GetActiveText(this.id);")
        End If
    End Sub


#Region "AutoSavePanel"
    ''' <summary>
    ''' Passes localized hint texts to the auto-save panel; saving and fetching the saved draft both
    ''' point at the same Cmd.aspx AutoSave command.
    ''' </summary>
    Private Sub initAutoSavePanel()
        AutoSavePanel1.HintEmptyContent = Messages.MSG_EMPTY_CONTENT
        AutoSavePanel1.HintRestoreConfirm = Messages.MSG_AUTO_SAVE_RESTOR_CONFIRM
        AutoSavePanel1.HintDraftIsRestored = Messages.MSG_RESTORED
        AutoSavePanel1.HintRestore = Messages.MSG_RESTORE
        AutoSavePanel1.HintSecondToSave = Messages.MSG_AUTO_SAVE_AFTER_SECONDS
        AutoSavePanel1.HintSaving = Messages.MSG_SAVING
        AutoSavePanel1.HintSave = Messages.MSG_SAVE
        AutoSavePanel1.HintView = Messages.MSG_VIEW
        AutoSavePanel1.SaveServiceUrl = BlogRootUrl & "Cmd.aspx?act=AutoSave"
        AutoSavePanel1.SavedDraftFileUrl = BlogRootUrl & "Cmd.aspx?act=AutoSave"
    End Sub
#End Region

#Region "initLabel"
    Private Sub initLabel()
        LabelTitle.Text = Messages.MSG_TITLE
        LabelCategory.Text = Messages.MSG_CATEGORY
        LabelUser.Text = Messages.MSG_USER
        LabelArticleLevel.Text = Messages.MSG_TYPE
        LabelPostTime.Text = Messages.MSG_POSTTIME
        LabelTags.Text = Messages.MSG_TAGS
        LabelAlias.Text = Messages.MSG_ALIAS
        ' Unlike the other labels, this one shows a configuration value rather than a message
        ' text.
        LabelFileType.Text = BlogConfig.STATIC_TYPE
        LabelIntro.Text = Messages.MSG_EXCERPT
        LabelContent.Text = Messages.MSG_CONTENT
    End Sub
#End Region

#Region "initTags"
    ''' <summary>
    ''' Builds a comma-separated list of every tag name from TagManager, with a trailing comma, for
    ''' the tags panel; entries that are Nothing are skipped.
    ''' </summary>
    Private Sub initTags()
        Dim tm As New TagManager()
        Dim tags() As TTag
        tags = tm.GetTags()
        Dim sTags As New Text.StringBuilder()
        Dim d As TTag
        For Each d In tags
            If Not IsNothing(d) Then
                sTags.Append(d.Name)
                sTags.Append(",")
            End If
        Next
        TagsInputPannel1.Tags = sTags.ToString
        TagsInputPannel1.HintDisplayTags = Messages.MSG_SHOW_USED_TAGS
    End Sub
#End Region

#Region "initPostTimeEdit"
    ''' <summary>
    ''' Splits the post time into separate year, month, day and time fields. The time is written
    ''' without zero padding, so 9:05:03 becomes "9:5:3"; btnPost_ServerClick joins the fields back
    ''' into "year-month-day time".
    ''' </summary>
    Protected Function initPostTimeEdit(ByVal article As PageArticle) As String
        edtYear.Value = Year(article.PostTime).ToString
        edtMonth.Value = Month(article.PostTime).ToString
        edtDay.Value = Day(article.PostTime).ToString
        edtTime.Value = Hour(article.PostTime) & ":" & Minute(article.PostTime) & ":" & Second(article.PostTime)
    End Function
#End Region

#Region "initCategories"
    ''' <summary>
    ''' Rebuilds the category list with an empty first item whose value is "0", which
    ''' checkArticleInfo treats as no category chosen; the item whose ID equals the article's CateID
    ''' is marked selected.
    ''' </summary>
    Private Sub initCategories(ByVal article As PageArticle)
        Dim cm As New CategoryManager()

        Dim categories() As TCategory = cm.GetOrderedCategories
        Dim categ As TCategory

        cmbCate.Items.Clear()
        Dim li As New System.Web.UI.WebControls.ListItem("", "0")
        cmbCate.Items.Add(li)
        For Each categ In categories
            If Not IsNothing(categ) Then
                li = New System.Web.UI.WebControls.ListItem(categ.Name, categ.ID.ToString)
                If article.CateID = categ.ID Then
                    li.Selected = True
                End If
                cmbCate.Items.Add(li)
            End If
        Next
    End Sub
#End Region

#Region "initArticleLevels"
    ''' <summary>
    ''' Each level's value is its index in ARTICLE_TYPE_NAMES, so the article's Level picks the item
    ''' at that position; with three names the values are "0" to "2".
    ''' </summary>
    Private Sub initArticleLevels(ByVal article As PageArticle)
        Dim i As Integer
        cmbArticleLevel.Items.Clear()
        For i = 0 To Messages.ARTICLE_TYPE_NAMES.Length - 1
            Dim s As String = Messages.ARTICLE_TYPE_NAMES(i)
            Dim li As New System.Web.UI.WebControls.ListItem(s, i.ToString)
            If article.Level = i Then
                li.Selected = True
            End If
            cmbArticleLevel.Items.Add(li)
        Next
    End Sub
#End Region

#Region "initUsers"
    ''' <summary>
    ''' Only the user whose ID matches the article's AuthorID is added, so the list holds that
    ''' single user, or nothing if no user has that ID.
    ''' </summary>
    Private Sub initUsers(ByVal article As PageArticle)
        cmbUser.Items.Clear()

        Dim um As New UserManager()
        Dim users() As TUser = um.GetUsers()
        Dim user As TUser

        For Each user In users
            If Not IsNothing(user) Then
                If user.ID = article.AuthorID Then
                    Dim li As New System.Web.UI.WebControls.ListItem(user.Name, user.ID.ToString)
                    li.Selected = True
                    cmbUser.Items.Add(li)
                End If
            End If
        Next
    End Sub
#End Region

#Region "javascriptBlock"
    ''' <summary>
    ''' Joins the script pieces inside one script element with HTML comment markers.
    ''' javascriptCommon comes first because restoreFromUrl calls getHTTPObject.
    ''' </summary>
    Private Function javascriptBlock() As String
        Dim sb As New StringBuilder()
        sb.Append("	<script language=javascript>")
        sb.Append(ControlChars.NewLine)
        sb.Append("	<!--")
        sb.Append(ControlChars.NewLine)

        sb.Append(Me.javascriptCommon())
        sb.Append(Me.javascriptArticleCheck())
        sb.Append(Me.javascriptAutoSaveSupport())
        sb.Append(Me.javascriptUploadCallbackFunction())

        sb.Append("//-->")
        sb.Append(ControlChars.NewLine)
        sb.Append("</script>")
        sb.Append(ControlChars.NewLine)

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Emits getHTTPObject, which tries the standard XMLHttpRequest first, then two ActiveX ids,
    ''' and returns false if none can be created.
    ''' </summary>
    Private Function javascriptCommon() As String
        Dim sb As New StringBuilder()
        sb.Append("function getHTTPObject() {")
        sb.Append(ControlChars.NewLine)
        sb.Append("  var xmlhttprequest=false; ")
        sb.Append(ControlChars.NewLine)
        sb.Append("  try {")
        sb.Append(ControlChars.NewLine)
        sb.Append("  xmlhttprequest = new XMLHttpRequest();")
        sb.Append(ControlChars.NewLine)
        sb.Append("  } catch (trymicrosoft) {")
        sb.Append(ControlChars.NewLine)
        sb.Append("    try {")
        sb.Append(ControlChars.NewLine)
        sb.Append("    xmlhttprequest = new ActiveXObject(""Msxml2.XMLHTTP"");")
        sb.Append(ControlChars.NewLine)
        sb.Append("    } catch (othermicrosoft) {")
        sb.Append(ControlChars.NewLine)
        sb.Append("      try {")
        sb.Append(ControlChars.NewLine)
        sb.Append("      xmlhttprequest = new ActiveXObject(""Microsoft.XMLHTTP"");")
        sb.Append(ControlChars.NewLine)
        sb.Append("      } catch (failed) {")
        sb.Append(ControlChars.NewLine)
        sb.Append("        xmlhttprequest = false;")
        sb.Append(ControlChars.NewLine)
        sb.Append("      }")
        sb.Append(ControlChars.NewLine)
        sb.Append("    }")
        sb.Append(ControlChars.NewLine)
        sb.Append("  }")
        sb.Append(ControlChars.NewLine)
        sb.Append("  return xmlhttprequest;")
        sb.Append(ControlChars.NewLine)
        sb.Append("}")
        sb.Append(ControlChars.NewLine)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Emits the submit check used by btnPost and the message strings str10 to str12 that the
    ''' client handlers read. The empty-content check is emitted only when EditorType is exactly
    ''' "normal".
    ''' </summary>
    Private Function javascriptArticleCheck() As String
        Dim sb As New StringBuilder()
        sb.Append("")
        sb.Append(ControlChars.NewLine)
        sb.Append("	objActive=""txaContent"";")
        sb.Append(ControlChars.NewLine)
        sb.Append("")
        sb.Append(ControlChars.NewLine)
        sb.Append("	var str10=""" & Messages.MSG_NO_EMPTY_CATEGORY & """;")
        sb.Append(ControlChars.NewLine)
        sb.Append("	var str11=""" & Messages.MSG_NO_EMPTY_CONTENT & """;")
        sb.Append(ControlChars.NewLine)
        sb.Append("	var str12=""" & Messages.MSG_SEND_TRACKBACK_AFTER_POST & """;")
        sb.Append(ControlChars.NewLine)
        sb.Append("	function checkArticleInfo(){")
        sb.Append(ControlChars.NewLine)
        sb.Append("")
        sb.Append(ControlChars.NewLine)
        ' The empty category item has value "0", so this fires when no category is chosen.
        sb.Append("		if(document.getElementById(""cmbCate"").value==0){")
        sb.Append(ControlChars.NewLine)
        sb.Append("			alert(str10);")
        sb.Append(ControlChars.NewLine)
        sb.Append("			return false;")
        sb.Append(ControlChars.NewLine)
        sb.Append("		}")
        sb.Append(ControlChars.NewLine)
        sb.Append("")
        sb.Append(ControlChars.NewLine)
        If Me.EditorType = "normal" Then
            sb.Append("		if(!document.getElementById(""txaContent"").value){")
            sb.Append(ControlChars.NewLine)
            sb.Append("			alert(str11);")
            sb.Append(ControlChars.NewLine)
            sb.Append("			return false;")
            sb.Append(ControlChars.NewLine)
            sb.Append("		}")
            sb.Append(ControlChars.NewLine)
        End If
        sb.Append("	}")
        sb.Append(ControlChars.NewLine)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Emits getArticleContent and restore, which read and write the article body: in widgEditor
    ''' mode through the body of the 'txaContentWidgIframe' iframe document, otherwise through the
    ''' textarea found by its ClientID. restoreFromUrl, used by the template dropdown, fetches a URL
    ''' and passes the response text to restore.
    ''' </summary>
    Private Function javascriptAutoSaveSupport() As String
        Dim sb As New StringBuilder()
        If Me.EditorType.Trim.ToLower = "widgeditor" Then
            sb.Append("function getArticleContent(){")
            sb.Append(ControlChars.NewLine)
            sb.Append("  var postForm = null; ")
            sb.Append(ControlChars.NewLine)
            sb.Append("  postForm =document.getElementById('txaContentWidgIframe').contentWindow.document.getElementsByTagName('body')[0];")
            sb.Append(ControlChars.NewLine)
            sb.Append("  return postForm.innerHTML;")
            sb.Append(ControlChars.NewLine)
            sb.Append("}")
            sb.Append(ControlChars.NewLine)
            sb.Append("function restore(obj){")
            sb.Append(ControlChars.NewLine)
            sb.Append("  var postForm = null; ")
            sb.Append(ControlChars.NewLine)
            sb.Append("  postForm =document.getElementById('txaContentWidgIframe').contentWindow.document.getElementsByTagName('body')[0];")
            sb.Append(ControlChars.NewLine)
            sb.Append("  postForm.innerHTML=obj;")
            sb.Append(ControlChars.NewLine)
            sb.Append("}")
            sb.Append(ControlChars.NewLine)
        Else
            sb.Append("function getArticleContent(){")
            sb.Append(ControlChars.NewLine)
            sb.Append("  var postForm = null; ")
            sb.Append(ControlChars.NewLine)
            sb.Append("  postForm = document.getElementById(""" & txaContent.ClientID & """);")
            sb.Append(ControlChars.NewLine)
            sb.Append("  return postForm.value;")
            sb.Append(ControlChars.NewLine)
            sb.Append("}")
            sb.Append(ControlChars.NewLine)
            sb.Append("function restore(obj){")
            sb.Append(ControlChars.NewLine)
            sb.Append("  var postForm = null; ")
            sb.Append(ControlChars.NewLine)
            sb.Append("  postForm = document.getElementById(""" & txaContent.ClientID & """);")
            sb.Append(ControlChars.NewLine)
            sb.Append("  postForm.value=obj;")
            sb.Append(ControlChars.NewLine)
            sb.Append("}")
            sb.Append(ControlChars.NewLine)

        End If

        sb.Append("function restoreFromUrl(url)")
        sb.Append(ControlChars.NewLine)
        sb.Append("{")
        sb.Append(ControlChars.NewLine)
        sb.Append("		var ajax = getHTTPObject();")
        sb.Append(ControlChars.NewLine)
        ' A random query value keeps the browser from reusing a cached copy: "a.html" becomes
        ' "a.html?random=0.42", and a URL that already has "?" gets "&random=" added instead.
        sb.Append("     if (url.indexOf(""?"")>=0) {")
        sb.Append(ControlChars.NewLine)
        sb.Append("        url += '&random='+Math.random();")
        sb.Append(ControlChars.NewLine)
        sb.Append("     }else{")
        sb.Append(ControlChars.NewLine)
        sb.Append("        url += '?random='+Math.random();")
        sb.Append(ControlChars.NewLine)
        sb.Append("     }")
        sb.Append(ControlChars.NewLine)
        sb.Append("		ajax.open(""GET"", url, true); ")
        sb.Append(ControlChars.NewLine)
        sb.Append("		ajax.onreadystatechange = function() { ")
        sb.Append(ControlChars.NewLine)
        ' Content is replaced only when the request has finished with status 200; any other
        ' response leaves the editor unchanged.
        sb.Append("		if (ajax.readyState == 4 && ajax.status == 200) { ")
        sb.Append(ControlChars.NewLine)
        sb.Append("		restore(ajax.responseText);")
        sb.Append(ControlChars.NewLine)
        sb.Append("		} } ;")
        sb.Append(ControlChars.NewLine)
        sb.Append("		ajax.send(null); ")
        sb.Append(ControlChars.NewLine)
        sb.Append("}")
        sb.Append(ControlChars.NewLine)
        sb.Append(ControlChars.NewLine)

        Return sb.ToString
    End Function
#End Region


#Region "Javascript Upload Callback Function"
    ''' <summary>
    ''' Emits uploadCallback, which inserts the uploaded file's UBB text. It first tries the
    ''' textarea's stored currPos range, then falls back to appending to the textarea value, and
    ''' finally also tries appending to the widgEditor iframe body. Each step swallows its own
    ''' errors.
    ''' </summary>
    Private Function javascriptUploadCallbackFunction() As String
        Dim sb As New StringBuilder()

        sb.Append("function uploadCallback(fileInfo){")
        sb.Append(ControlChars.NewLine)
        sb.Append("    var ubb=fileInfo.UBB;")
        sb.Append(ControlChars.NewLine)
        sb.Append("    try{")
        sb.Append(ControlChars.NewLine)
        sb.Append("        document.edit.txaContent.currPos.text+=ubb;")
        sb.Append(ControlChars.NewLine)
        sb.Append("    }catch(e){")
        sb.Append(ControlChars.NewLine)
        sb.Append("        try{")
        sb.Append(ControlChars.NewLine)
        sb.Append("            document.edit.txaContent.value+=ubb;")
        sb.Append(ControlChars.NewLine)
        sb.Append("        }catch(e){}")
        sb.Append(ControlChars.NewLine)
        sb.Append("    }")
        sb.Append(ControlChars.NewLine)
        sb.Append("    try{document.getElementById('txaContentWidgIframe').contentWindow.document.getElementsByTagName('body')[0].innerHTML+=ubb}catch(e){};")
        sb.Append(ControlChars.NewLine)
        sb.Append("}")
        sb.Append(ControlChars.NewLine)

        Return sb.ToString
    End Function
#End Region


#Region "initUploadFileDialog"
    ''' <summary>
    ''' Passes localized titles, button texts and hints to the upload dialog; its submit button
    ''' reuses the post text.
    ''' </summary>
    Private Sub initUploadFileDialog()
        UploadFileDialog1.Title = Messages.MSG_UPLOAD_FILE
        UploadFileDialog1.ButtonTextUpload = Messages.MSG_UPLOAD_FILE
        UploadFileDialog1.HintAutoRename = Messages.MSG_AUTO_RENAME_UPLOADED_FILE
        UploadFileDialog1.ButtonTextSubmit = Messages.MSG_POST
        UploadFileDialog1.ButtonTextReset = Messages.MSG_RESET
        UploadFileDialog1.HintUploading = Messages.MSG_UPLOADING
    End Sub
#End Region

#Region "Button Click on Server Side"
    ''' <summary>
    ''' Ownership is checked again here because edtID comes back from the browser: a non-zero id
    ''' must load an article that the current user wrote, unless they hold "Root"; otherwise the
    ''' method stops after ShowError. An id of 0 goes straight to PostArticle as a new article.
    ''' </summary>
    Private Sub btnPost_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim articleID As Integer
        Dim strMessage As String
        Dim paManager As New PageArticleManager(Me.BlogContext)

        Dim postedID As Integer = CInt(edtID.Value)
        If postedID <> 0 Then
            Dim existing As New PageArticle(Me.BlogContext)
            If existing.LoadInfoByID(postedID) Then
                If existing.AuthorID <> CurrentUser.ID Then
                    If Not CheckRights("Root") Then
                        ShowError(ErrorType.NoRights)
                        Exit Sub
                    End If
                End If
            Else
                ShowError(9)
                Exit Sub
            End If
        End If

        Dim strPostTime As String = edtYear.Value & "-" & edtMonth.Value & "-" & edtDay.Value & " " & edtTime.Value
        strMessage = ""
        ' Intro and content are read straight from the posted form by the textareas' client ids.
        ' articleID and strMessage are read back after the call, and the returned flag decides the
        ' outcome.
        Dim bSucc As Boolean = paManager.PostArticle(edtID.Value, cmbCate.SelectedValue, cmbUser.SelectedValue, _
                                    cmbArticleLevel.SelectedValue, strPostTime, _
                                    edtTitle.Value, edtTag.Value, _
                                    edtAlias.Value, Request.Form(txaIntro.ClientID), Request.Form(txaContent.ClientID), _
                                    articleID, strMessage)
        If bSucc Then
            ' Response.Redirect ends the response, so the success text set just before it is not
            ' shown; the browser lands on the article management page instead.
            edtID.Value = articleID.ToString
            Me.LabelMessage.ForeColor = Drawing.Color.Blue
            Me.LabelMessage.Text = "Post Article OK!"
            Response.Redirect("Admin.aspx?act=ArticleMng")
        Else
            Me.LabelMessage.ForeColor = Drawing.Color.Red
            ' On failure the label and ShowError both carry the message text returned by
            ' PostArticle.
            Me.LabelMessage.Text = Messages.ERROR_MESSAGES(11) & ":" & strMessage
            ShowError(11, strMessage)
        End If
    End Sub

    ''' <summary>
    ''' Sends the trackback URLs typed into edtTrackback for the article id in edtID; the client
    ''' handler blocks this while the id is 0. The outcome is shown in LabelMessage, together with
    ''' the message text returned by the call when it fails.
    ''' </summary>
    Private Sub btnSend_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.ServerClick
        Dim articleID As Integer
        Dim strMessage As String
        Dim tbManager As New PageTrackbackManager(Me.BlogContext)
        articleID = CInt(edtID.Value)

        Dim trackbackUrls As String = edtTrackback.Value
        strMessage = ""
        If tbManager.SendTrackback(articleID, trackbackUrls, strMessage) Then
            Me.LabelMessage.ForeColor = Drawing.Color.Blue
            Me.LabelMessage.Text = "Trackback OK!"
        Else
            Me.LabelMessage.ForeColor = Drawing.Color.Red
            Me.LabelMessage.Text = Messages.ERROR_MESSAGES(20) & ":" & strMessage
        End If
    End Sub
#End Region
End Class

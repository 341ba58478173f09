Imports System.Web.UI.WebControls
Imports WSORM
''' <summary>
''' Serves a form for editing a user account, open to users holding the UserEdt right. On first load
''' it loads the user named by the query string id through UserManager, refuses anyone but that user
''' unless they hold Root, and fills the name, email, homepage and a role drop-down; without an id
''' it shows default values. A registered client script validates the fields and replaces a typed
''' password with the MD5 result before posting. On postback btnPost_ServerClick rebuilds a TUser,
''' repeats the own-account-or-Root check and saves through PageUserManager.Edit, redirecting to
''' user management or showing error 16.
''' </summary>
Public Class EditUser
    Inherits BlogPageBase

#Region " 設計工具產生的程式碼 "

    '  在設計工具中需要這項呼叫
    'ASP.NET Web Form 設計工具。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
    Protected WithEvents edit As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents edtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtEmail As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnPost As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents edtID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents cmbUserLevel As System.Web.UI.WebControls.DropDownList
    Protected WithEvents LabelLevel As System.Web.UI.WebControls.Label
    Protected WithEvents LabelName As System.Web.UI.WebControls.Label
    Protected WithEvents LabelPassword As System.Web.UI.WebControls.Label
    Protected WithEvents LabelEmail As System.Web.UI.WebControls.Label
    Protected WithEvents LabelHomepage As System.Web.UI.WebControls.Label
    Protected WithEvents edtPassword As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtHomepage As System.Web.UI.HtmlControls.HtmlInputText

    '註: 下列預留位置的宣告為 ASP.NET Web Form 設計工具所需要的。
    '請不要任意刪除或移動預留位置的宣告。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '設計工具所需的呼叫。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Rights, script and onclick are set on every request; the fields are filled only on the first
    ''' one, so a postback keeps the submitted values.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim key As String
        '還原頁面一定要有的
        CheckReference("")
        '完全訪問控制
        If Not CheckRights("UserEdt") Then
            ShowError(ErrorType.NoRights)
        End If
        key = "EditUserScriptSupport"
        If Not Page.IsClientScriptBlockRegistered(key) Then
            Page.RegisterClientScriptBlock(key, javascriptBlock)
        End If
        btnPost.Attributes.Add("onclick", "return checkUserInfo();")
        If Not IsPostBack Then
            initLabel()
            Dim userInfo As New TUser
            ' Defaults shown when no id is given: level 4 makes initUserLevel select the fifth
            ' role entry, with an empty name and a placeholder email.
            userInfo.Level = 4
            userInfo.Name = ""
            userInfo.Email = "a@b.com"
            If Not IsNothing(Request.QueryString("id")) And Request.QueryString("id") <> "" Then
                Dim um As New UserManager
                If Not um.LoadInfoByID(CInt(Request.QueryString("id")), userInfo) Then
                    ShowError(16)
                Else
                    ' A loaded user may be opened by that same user or by a Root holder; anyone
                    ' else gets the no-rights error.
                    If userInfo.ID <> CurrentUser.ID And Not CheckRights("Root") Then
                        ShowError(ErrorType.NoRights)
                    End If
                End If
            End If
            'New it
            edtID.Value = userInfo.ID.ToString
            edtName.Value = userInfo.Name
            edtEmail.Value = userInfo.Email
            edtHomepage.Value = userInfo.Homepage
            ' The password field is not filled here, so the form always opens with it empty.
            initUserLevel(userInfo)
        End If
        Me.PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_MANAGE_USER
    End Sub

    Private Sub initLabel()
        LabelLevel.Text = Messages.MSG_TYPE
        LabelName.Text = Messages.MSG_NAME
        LabelPassword.Text = Messages.MSG_PASSWORD
        LabelEmail.Text = Messages.MSG_EMAIL
        LabelHomepage.Text = Messages.MSG_WEBSITE_URL
        btnPost.Value = Messages.MSG_EDIT
    End Sub

    ''' <summary>
    ''' Adds one item per entry of Messages.USER_ROLE_NAMES, using the entry's position as the item
    ''' value, and selects the item whose position equals the user's Level; for Level 2 the third
    ''' entry is selected, and a Level outside the list selects none.
    ''' </summary>
    Private Sub initUserLevel(ByVal userInfo As TUser)
        Dim i As Integer
        Dim lt As ListItem
        i = 0
        ' Clearing first keeps repeated calls from stacking duplicate entries.
        cmbUserLevel.Items.Clear()
        For Each temp As String In Messages.USER_ROLE_NAMES
            lt = New ListItem(Messages.USER_ROLE_NAMES(i), i.ToString)
            cmbUserLevel.Items.Add(lt)
            If i = userInfo.Level Then
                lt.Selected = True
            End If
            i = i + 1
        Next
    End Sub

    ''' <summary>
    ''' checkUserInfo returns false when the name or email is empty or a typed password has five
    ''' characters or fewer, so "abcde" is rejected and "abcdef" passes; an empty password skips the
    ''' length check.
    ''' </summary>
    Private Function javascriptBlock() As String
        Dim ret As New System.Text.StringBuilder
        ret.Append("<script language=""javascript"">")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("<!--")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    var str13=""" & Messages.MSG_NO_EMPTY_NAME & """;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    var str14=""" & Messages.MSG_NO_EMPTY_PASSWORD & """;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    var str15=""" & Messages.MSG_NO_EMPTY_EMAIL & """;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    var str16=""" & Messages.MSG_PASSWORD_TOO_SHORT & """;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    function checkUserInfo(){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            if(document.getElementById(""edtName"").value==""""){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                alert(str13);")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                return false;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            if(document.getElementById(""edtEmail"").value==""""){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                alert(str15);")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                return false;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            if(document.getElementById(""edtPassword"").value){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                if(document.getElementById(""edtPassword"").value==""""){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                    alert(str14);")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                    return false;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                else if((document.getElementById(""edtPassword"").value).length<=5){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                    alert(str16);")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                    return false;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            }")
        ret.Append(Chr(13) & Chr(10))
        ' Only a non-empty password is replaced by the value MD5 returns, so a blank field reaches
        ' the server blank.
        ret.Append("            if(document.getElementById(""edtPassword"").value){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("                document.getElementById(""edtPassword"").value=MD5(document.getElementById(""edtPassword"").value);")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("            }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    ")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("//--></script>")
        ret.Append(Chr(13) & Chr(10))
        Return ret.ToString
    End Function

    Private Sub btnPost_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim um As PageUserManager
        Dim modifyUser As TUser

        modifyUser = New TUser
        modifyUser.ID = CInt(edtID.Value)
        ' The selected value is the role's position string set by initUserLevel, so CInt turns it
        ' back into the level number.
        modifyUser.Level = CInt(cmbUserLevel.SelectedValue)
        modifyUser.Name = edtName.Value
        modifyUser.Password = edtPassword.Value
        modifyUser.Email = edtEmail.Value
        modifyUser.Homepage = edtHomepage.Value
        ' The hidden ID is posted back by the browser, so the own-account-or-Root rule is checked
        ' again before saving; Exit Sub stops the save after the error.
        If Not (modifyUser.ID = CurrentUser.ID Or CheckRights("Root")) Then
            ShowError(ErrorType.NoRights)
            Exit Sub
        End If
        um = New PageUserManager(BlogContext)
        ' The current user is passed along with the changed record, and a False result shows error
        ' 16 instead of redirecting.
        If um.Edit(modifyUser, CurrentUser) Then
            'Ok it
            Response.Redirect("Admin.aspx?act=UserMng")
        Else
            ShowError(16)
        End If
    End Sub

End Class

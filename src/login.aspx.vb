' Shows the administrator login form and handles its submission. On first load it creates a
' "loginvalid" verification session and fills in the form labels and the cookie-lifetime choices.
' On every load it registers a client script that acts on the form before submit: it stores the
' user name in a cookie, replaces the password with its MD5 hash, and keeps both cookies for the
' chosen number of days. btnPost_ServerClick then asks PageUserManager.Login to check the login.
' On success it redirects to the admin command page; otherwise it shows an error.
Imports System
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls


Public Class Login
    Inherits BlogPageBase

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此呼叫是 Web 窗體設計工具所需的。
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.CheckReference("")

        Dim sBlockName As String = "LOGIN_CLIENT_CHECK"
        ' Registering under a fixed key keeps the script from being added to the page twice.
        If (Me.IsStartupScriptRegistered(sBlockName) = False) Then
            Me.RegisterStartupScript(sBlockName, Me.javascriptBlock())
        End If


        ' The verification session, labels and choices are set only on the first request. On
        ' postback, the dropdown keeps its items through view state.
        If (IsPostBack = False) Then
            '第一次进入界面。
            Dim pageCodeTemp As PageVerificationCode = New PageVerificationCode(Me.BlogContext)
            pageCodeTemp.CreateVerificationSession("loginvalid")

            LabelTitle.Text = Messages.MSG_ADMIN_LOGIN
            LabelName.Text = Messages.MSG_NAME
            LabelPassword.Text = Messages.MSG_PASSWORD
            LabelSave.Text = Messages.MSG_SAVE
            LabelCheckCode.Text = Messages.MSG_VERIFICATION_CODE
            btnPost.Value = Messages.MSG_ADMIN_LOGIN


            ' Each value is the cookie lifetime in days that the script passes to SetCookie: empty
            ' for not saved, then 1, 30 and 365. The empty choice is selected first.
            cmbSave.Items.Clear()
            Dim it As ListItem
            it = New ListItem(Messages.MSG_NOT_SAVE, "")
            cmbSave.Items.Add(it)
            it.Selected = True

            it = New ListItem(Messages.MSG_SAVE_ONE_DAY, "1")
            cmbSave.Items.Add(it)

            it = New ListItem(Messages.MSG_SAVE_ONE_MONTH, "30")
            cmbSave.Items.Add(it)

            it = New ListItem(Messages.MSG_SAVE_ONE_YEAR, "365")
            cmbSave.Items.Add(it)

        End If

        PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_ADMIN_LOGIN


    End Sub

    Protected Sub ExportValidcodeImage()

        ' Rnd() * 1000 truncated gives 0 to 999, so the image URL changes between renders and the
        ' browser is less likely to reuse a cached image.
        Response.Write("<img src=""Validcode.aspx?name=loginvalid&random=" & CInt(Int(Rnd() * 1000)).ToString & """ alt=""Verification_Code"" title="""">")
    End Sub

    Private Function javascriptBlock() As String
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("<script language=""javascript"">")
        sb.Append(vbCrLf)
        sb.Append("<!--")
        sb.Append(vbCrLf)
        ' Prefills the name box from the username cookie, undoing the escape applied when the name
        ' was saved.
        sb.Append("	if(GetCookie(""username"")){document.getElementById(""edtUserName"").value=unescape(GetCookie(""username""))};")
        sb.Append(vbCrLf)
        sb.Append("		document.getElementById(""btnPost"").onclick=function(){")
        sb.Append(vbCrLf)
        sb.Append("		var strUserName = document.getElementById(""edtUserName"").value;")
        sb.Append(vbCrLf)
        sb.Append("		var strPassword = document.getElementById(""edtPassword"").value;")
        sb.Append(vbCrLf)
        sb.Append("     var strSaveDate = document.getElementById(""cmbSave"").value;")
        sb.Append(vbCrLf)
        ' Returning false stops the click when either box is empty.
        sb.Append("		if((strUserName=="""")||(strPassword=="""")){")
        sb.Append(vbCrLf)
        sb.Append("			alert(""" & Messages.MSG_NO_EMPTY_USERNAME_OR_PASSWORD & """);")
        sb.Append(vbCrLf)
        sb.Append("			return false;")
        sb.Append(vbCrLf)
        sb.Append("		}")
        sb.Append(vbCrLf)
        sb.Append("		strUserName=escape(strUserName);")
        sb.Append(vbCrLf)
        ' Only the MD5 hash of the password, never the typed text, is written to the cookie below.
        sb.Append("		strPassword=MD5(strPassword);")
        sb.Append(vbCrLf)
        sb.Append("		SetCookie(""username"",strUserName,strSaveDate);")
        sb.Append(vbCrLf)
        sb.Append("		SetCookie(""password"",strPassword,strSaveDate);")
        sb.Append(vbCrLf)
        sb.Append("		//document.getElementById(""frmLogin"").action=""Cmd.aspx?act=verify"";")
        sb.Append(vbCrLf)
        sb.Append("	}")
        sb.Append(vbCrLf)
        sb.Append("//--></script>")
        sb.Append(vbCrLf)
        Return sb.ToString
    End Function


    Private Sub btnPost_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim ErrorMessage As String
        Dim puMan As PageUserManager = New PageUserManager(Me.BlogContext)

        If (puMan.Login(ErrorMessage) = True) Then
            Response.Redirect(Me.BlogRootUrl & "Cmd.aspx?act=admin")
        Else
            ' A failed attempt gets a new verification session before the error is shown.
            Dim pageCodeTemp As PageVerificationCode = New PageVerificationCode(Me.BlogContext)
            pageCodeTemp.CreateVerificationSession("loginvalid")

            Me.ShowError(8, ErrorMessage)
        End If
    End Sub

#Region " Web エフォーム Designer で生成されたコード "

    ''' <summary>
    ''' The client script finds btnPost, edtUserName, edtPassword and cmbSave by these ids, so
    ''' renaming a control here also requires changing the script.
    ''' </summary>
    Protected WithEvents btnPost As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents LabelName As System.Web.UI.WebControls.Label
    Protected WithEvents LabelPassword As System.Web.UI.WebControls.Label
    Protected WithEvents LabelSave As System.Web.UI.WebControls.Label
    Protected WithEvents LabelCheckCode As System.Web.UI.WebControls.Label
    Protected WithEvents LabelTitle As System.Web.UI.WebControls.Label
    Protected WithEvents cmbSave As System.Web.UI.WebControls.DropDownList
    Protected WithEvents edtUserName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtPassword As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtCheckOut As System.Web.UI.HtmlControls.HtmlInputText
    '注意: 以下預留位置宣告是 Web 窗體設計工具所必須的。
    '不要刪除或移動它。
    Private designerPlaceholderDeclaration As System.Object

    '''<summary>
    '''InitializeComponent 方法 - 此方法中的所有內容是由 Web 窗體設計工具自動產生的。
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()

    End Sub

#End Region

End Class

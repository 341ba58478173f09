Imports System.Text
''' <summary>
''' Edits a keyword entry made of a name, a URL and an introduction. Page_Load checks the KeywordEdt
''' right, registers the client-side check built by javascriptBlock and wires it to the post button.
''' On the first load it fills the fields from the keyword named by the id query value.
''' btnPost_ServerClick rebuilds a TKeyword from the posted fields, tests the URL and saves the
''' keyword through KeywordManager.
''' </summary>
Public Class EditKeyword
    Inherits BlogPageBase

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
        CheckReference("")
        If CheckRights("KeywordEdt") = False Then
            ShowError(ErrorType.NoRights)
        End If

        '注册创建帖子的客户端代码
        Dim strScriptKey As String = "EditKeywordScriptSupport"
        ' The key check keeps the script from being emitted twice when the block is already
        ' registered for this page.
        If Page.IsClientScriptBlockRegistered(strScriptKey) = False Then
            Page.RegisterClientScriptBlock(strScriptKey, javascriptBlock)
        End If
        ' The onclick returns the script's result, so a false answer cancels the click before any
        ' postback.
        btnPost.Attributes.Add("onclick", "return checkKeywordInfo();")
        If Page.IsPostBack = False Then
            initLabel()
            Dim objKeyword As New TKeyword
            ' And does not short-circuit, but VB compares a Nothing string as equal to "", so an
            ' absent id simply fails the second test. With no id, the fields below show the values
            ' of a fresh, unloaded TKeyword.
            If IsNothing(Request.QueryString("id")) = False And Request.QueryString("id") <> "" Then
                Dim objKeywordMng As New KeywordManager
                If objKeywordMng.LoadInfoByID(CInt(Request.QueryString("id")), objKeyword) = False Then
                    ShowError(33)
                End If
            End If
            ' The ID is kept in edtID and read back with CInt when the form is posted.
            edtID.Value = objKeyword.ID.ToString
            edtName.Value = objKeyword.Name
            edtUrl.Value = objKeyword.Url
            edtIntro.Value = objKeyword.Intro
        End If

        '显示控件
        PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_MANAGE_USER
    End Sub

    Private Sub initLabel()
        LabelName.Text = Messages.MSG_NAME
        LabelUrl.Text = Messages.MSG_WEBSITE_URL
        LabelIntro.Text = Messages.MSG_EXCERPT
        btnPost.Value = Messages.MSG_POST
    End Sub

    ''' <summary>
    ''' Builds the script block that defines checkKeywordInfo, with its alert texts taken from
    ''' Messages. The script looks up the name and URL fields by the element IDs edtName and edtUrl,
    ''' so those controls must render with exactly these IDs.
    ''' </summary>
    Private Function javascriptBlock() As String
        Dim str As New StringBuilder
        str.Append("<script language=""javascript""><!--")
        str.Append(vbCrLf)
        str.Append("    var str13=""" & Messages.MSG_NO_EMPTY_NAME & """;")
        str.Append(vbCrLf)
        str.Append("    var str14=""" & Messages.MSG_NO_EMPTY_PASSWORD & """;")
        str.Append(vbCrLf)
        str.Append("    var str15=""" & Messages.MSG_NO_EMPTY_EMAIL & """;")
        str.Append(vbCrLf)
        str.Append("    var str16=""" & Messages.MSG_PASSWORD_TOO_SHORT & """;")
        str.Append(vbCrLf)
        str.Append("    var str17=""" & Messages.MSG_NO_EMPTY_NAME & """;")
        str.Append(vbCrLf)
        str.Append("    var str18=""" & Messages.MSG_NO_EMPTY_URL & """;")
        str.Append(vbCrLf)
        str.Append("    function checkKeywordInfo(){")
        str.Append(vbCrLf)
        ' An empty name is caught by a falsy test and an empty URL by comparison with an empty
        ' string; either case alerts and returns false. Passing both checks returns nothing, which
        ' does not cancel the click.
        str.Append("        if(!document.getElementById(""edtName"").value){")
        str.Append(vbCrLf)
        str.Append("            alert(str17);")
        str.Append(vbCrLf)
        str.Append("            return false;")
        str.Append(vbCrLf)
        str.Append("        }")
        str.Append(vbCrLf)
        str.Append("        if(document.getElementById(""edtUrl"").value==""""){")
        str.Append(vbCrLf)
        str.Append("            alert(str18);")
        str.Append(vbCrLf)
        str.Append("            return false;")
        str.Append(vbCrLf)
        str.Append("        }")
        str.Append(vbCrLf)
        str.Append("    }")
        str.Append(vbCrLf)
        str.Append("//--></script>")
        str.Append(vbCrLf)
        Return str.ToString
    End Function

    Private Sub btnPost_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim objKeywordMng As New KeywordManager
        Dim objKeyword As New TKeyword
        ' Every field comes from the posted form; nothing is reloaded from storage before saving.
        objKeyword.ID = CInt(edtID.Value)
        objKeyword.Name = edtName.Value
        objKeyword.Url = edtUrl.Value
        objKeyword.Intro = edtIntro.Value
        ' The URL is tested with CheckRegExp against the "[homepage]" pattern name, and a failure
        ' reports error 30.
        If CheckRegExp(objKeyword.Url, "[homepage]") = False Then
            ShowError(30)
        End If
        ' After Post, the ID is copied back from the object before the page leaves for the keyword
        ' list under Cmd.aspx.
        If objKeywordMng.Post(objKeyword) Then
            edtID.Value = objKeyword.ID.ToString
            Response.Redirect("../Cmd.aspx?act=KeywordMng")
        Else
            ShowError(33)
        End If

    End Sub
End Class

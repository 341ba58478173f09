Imports WSORM
''' <summary>
''' Serves a form for creating or editing one tag, open to users holding the TagEdt right. On first
''' load it reads an optional id from the query string, loads that tag through TagManager into the
''' input fields, and keeps its ID in a hidden field; with no id the fields show a fresh TTag's
''' values. A registered client script blocks submission while the name is empty. On postback
''' btnPost_ServerClick rebuilds a TTag from the fields, saves it with TagManager.Post and redirects
''' to tag management, or shows error 35 when the save fails.
''' </summary>
Public Class EditTag
    Inherits BlogPageBase

#Region " 設計工具產生的程式碼 "

    '  在設計工具中需要這項呼叫
    'ASP.NET Web Form 設計工具。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
    Protected WithEvents edit As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents edtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtOrder As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtIntro As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnPost As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents edtID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LabelName As System.Web.UI.WebControls.Label
    Protected WithEvents LabelOrder As System.Web.UI.WebControls.Label
    Protected WithEvents LabelIntro As System.Web.UI.WebControls.Label

    '註: 下列預留位置的宣告為 ASP.NET Web Form 設計工具所需要的。
    '請不要任意刪除或移動預留位置的宣告。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '設計工具所需的呼叫。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The rights check, script registration and onclick wiring run on every request, postbacks
    ''' included, while the fields are filled only on the first request so submitted values are not
    ''' overwritten.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim key As String
        '還原頁面一定要有的
        CheckReference("")
        '完全訪問控制
        If Not CheckRights("TagEdt") Then
            ShowError(ErrorType.NoRights)
        End If
        key = "EditTagScriptSupport"
        ' The key keeps the same script block from being registered twice on the page.
        If Not Page.IsClientScriptBlockRegistered(key) Then
            Page.RegisterClientScriptBlock(key, javascriptBlock)
        End If
        ' Returning the script's result lets a false from checkTagInfo cancel the click, so an
        ' empty name is not posted.
        btnPost.Attributes.Add("onclick", "return checkTagInfo();")
        If Not IsPostBack Then
            initLabel()
            Dim tagInfo As New TTag()
            If Not IsNothing(Request.QueryString("id")) And Request.QueryString("id") <> "" Then
                Dim tm As New TagManager
                If Not tm.LoadInfoByID(CInt(Request.QueryString("id")), tagInfo) Then
                    ShowError(35)
                End If
            End If
            'New it
            edtID.Value = tagInfo.ID.ToString
            edtName.Value = tagInfo.Name
            edtOrder.Value = tagInfo.Order.ToString
            edtIntro.Value = tagInfo.Intro
        End If
        Me.PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_MANAGE_CATEGORY
    End Sub


    ''' <summary>
    ''' checkTagInfo returns false only for an empty name and otherwise returns nothing, which lets
    ''' the click go through.
    ''' </summary>
    Private Function javascriptBlock() As String
        Dim ret As New System.Text.StringBuilder
        ret.Append("<script language=javascript><!--")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    var str17=""" & Messages.MSG_NO_EMPTY_NAME & """;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    function checkTagInfo(){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("        if(!document.getElementById(""edtName"").value){")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("        alert(str17);")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("        return false;")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("        }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("    }")
        ret.Append(Chr(13) & Chr(10))
        ret.Append("//--></script>")
        ret.Append(Chr(13) & Chr(10))
        Return ret.ToString
    End Function

    Private Sub initLabel()
        LabelName.Text = Messages.MSG_NAME
        LabelOrder.Text = Messages.MSG_ORDER
        LabelIntro.Text = Messages.MSG_EXCERPT
        btnPost.Value = Messages.MSG_POST
    End Sub

    Private Sub btnPost_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim tm As New TagManager
        Dim tagInfo As TTag
        tagInfo = New TTag
        tagInfo.ID = CInt(edtID.Value)
        tagInfo.Name = edtName.Value
        ' A non-numeric order, such as an empty field or "abc", is skipped, and the tag keeps the
        ' Order a new TTag starts with.
        If IsNumeric(edtOrder.Value) Then tagInfo.Order = CInt(edtOrder.Value)
        tagInfo.Intro = edtIntro.Value
        If tm.Post(tagInfo, False) Then
            edtID.Value = tagInfo.ID.ToString
            'Ok it
            Response.Redirect("Admin.aspx?act=TagMng")
        Else
            ShowError(35)
        End If
    End Sub

End Class

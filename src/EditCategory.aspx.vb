' Page for adding or editing a blog category. On the first request it fills the form from the
' category named by the "id" query value, or from a newly constructed TCategory when there is
' none, and builds the parent list. The hidden edtID carries the category's ID across the
' postback. On submit, btnPost_ServerClick rebuilds a TCategory from the posted fields and hands
' it to CategoryManager.Post, then redirects to the category management command on success. A
' registered client script stops the submit when the name box is empty.
Imports System.Web.UI.WebControls

Public Class EditCategory
    Inherits com.galrefen.WSBLog.BlogPageBase


	#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

#Region " Webform Designer Generated Controls Declarations "

    Protected WithEvents edit As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents edtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtOrder As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtCode As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents edtID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPost As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents LabelName As System.Web.UI.WebControls.Label
    Protected WithEvents LabelOrder As System.Web.UI.WebControls.Label
    Protected WithEvents LabelCode As System.Web.UI.WebControls.Label
    Protected WithEvents LabelParentCategory As System.Web.UI.WebControls.Label
    Protected WithEvents cmbParentCategory As System.Web.UI.WebControls.DropDownList

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckReference("")
        If Not Me.CheckRights("CategoryEdt") Then
            ShowError(ErrorType.NoRights)
        End If

        '========================
        '注册脚本
        Dim key As String = "EditCategoryScriptSupport"
        ' The key keeps the script block from being registered twice on the same page.
        If Not Page.IsClientScriptBlockRegistered(key) Then
            Page.RegisterClientScriptBlock(key, javascriptBlock())
        End If
        ' A false return from checkCateInfo cancels the click. When the name is filled, the
        ' function returns nothing, so the post goes ahead.
        btnPost.Attributes.Add("onclick", "return checkCateInfo();")

        '========================
        '初始化Label
        initLabel()

        ' Fields are filled only on the first request, so on postback the controls keep what the
        ' user typed for the click handler to read.
        If Not IsPostBack Then
            Dim tCate As New TCategory
            ' A missing or empty id leaves tCate as newly constructed, so the form shows its
            ' defaults. A non-numeric id makes CInt throw.
            If Not IsNothing(Request.QueryString("id")) And Request.QueryString("id") <> "" Then
                Dim cateMng As New CategoryManager
                If Not cateMng.LoadInfoByID(CInt(Request.QueryString("id")), tCate) Then
                    ShowError(ErrorType.SYSTEMERROR)
                End If
            End If

            ' Storing the ID in the hidden field is what lets btnPost_ServerClick know which
            ' category the post refers to.
            edtID.Value = tCate.ID.ToString()
            edtName.Value = tCate.Name
            edtOrder.Value = tCate.Order
            edtCode.Value = tCate.Code

            initParentCategory(tCate)
        End If
        PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_MANAGE_CATEGORY
    End Sub

    ''' <summary>
    ''' Fills the parent drop-down with a blank "0" entry, meaning no parent, followed by every
    ''' category except the one being edited. For example, editing ID 5 with ParentID 3 lists the
    ''' blank entry and all categories but 5, with 3 selected.
    ''' </summary>
    Private Sub initParentCategory(ByVal currentCate As TCategory)
        ' Leaving the current category out of the list keeps it from being chosen as its own
        ' parent.
        Dim neglectID As Integer = currentCate.ID
        Dim ParentCategoryID As Integer
        ParentCategoryID = currentCate.ParentID

        With Me.cmbParentCategory
            .Items.Clear()
        End With
        Dim flagParentCategory As Boolean
        flagParentCategory = False
        Dim listItem As ListItem
        listItem = New ListItem("", "0")
        ' With ParentID 0 the blank entry is selected, and the flag stops any later item from also
        ' being marked selected.
        If ParentCategoryID = 0 Then
            listItem.Selected = True
            flagParentCategory = True
        End If
        Me.cmbParentCategory.Items.Add(listItem)

        Dim cateMng As New CategoryManager
        ' Items appear in the order GetOrderedCategories returns. A Nothing result leaves only the
        ' blank entry.
        Dim cates() As TCategory = cateMng.GetOrderedCategories()
        If Not cates Is Nothing Then
            Dim cate As TCategory
            For Each cate In cates
                If cate.ID <> neglectID Then
                    listItem = New ListItem(cate.Name, cate.ID.ToString())
                    If Not flagParentCategory AndAlso cate.ID = ParentCategoryID Then
                        listItem.Selected = True
                    End If
                    Me.cmbParentCategory.Items.Add(listItem)
                End If
            Next
        End If
    End Sub

    Private Sub initLabel()
        LabelName.Text = Messages.MSG_NAME
        LabelOrder.Text = Messages.MSG_ORDER
        LabelCode.Text = Messages.MSG_ALIAS
        LabelParentCategory.Text = Messages.MSG_PARENT_CATEGORY
        btnPost.Value = Messages.MSG_POST
    End Sub

    ''' <summary>
    ''' 客户端需要的javascript 
    ''' </summary>
    ''' <returns></returns>
    Private Function javascriptBlock() As String
        Dim JavascriptContent As New System.Text.StringBuilder
        ' The message is inserted between double quotes, and str17 is the variable the alert in
        ' checkCateInfo reads.
        JavascriptContent.Append("<script language=""javascript""><!--")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("    var str17=""" & Messages.MSG_NO_EMPTY_NAME & """;")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("    function checkCateInfo(){")
        JavascriptContent.Append(vbCrLf)
        ' The lookup relies on the name input rendering with the client id "edtName".
        JavascriptContent.Append("        if(!document.getElementById(""edtName"").value){")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("            alert(str17);")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("            return false;")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("        }")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("    }")
        JavascriptContent.Append(vbCrLf)
        JavascriptContent.Append("//--></script>")
        JavascriptContent.Append(vbCrLf)
        Return JavascriptContent.ToString()
    End Function

    Private Sub btnPost_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
        Dim CateInfo As New TCategory
        ' The ID comes from the hidden field set on the first load. The category itself is not
        ' reloaded here.
        CateInfo.ID = CInt(edtID.Value)
        CateInfo.Name = edtName.Value
        CateInfo.Order = edtOrder.Value
        CateInfo.Code = edtCode.Value
        ' Choosing the blank entry yields 0, the same value initParentCategory uses for no parent.
        CateInfo.ParentID = CInt(cmbParentCategory.SelectedValue)

        Dim cateMng As New CategoryManager
        If cateMng.Post(CateInfo) Then
            ' The redirect path is relative to this page's folder.
            Response.Redirect("../Cmd.aspx?act=CategoryMng")
        Else
            ShowError(ErrorType.SYSTEMERROR)
        End If

    End Sub
End Class

''' <summary>
''' The page every ShowError redirects to: the message of errorid and the description, HTML-encoded.
''' </summary>
Public Class ErrorPage
    Inherits BlogPageBase

    Protected WithEvents LabelMessage As System.Web.UI.WebControls.Label
    Protected WithEvents LabelDescription As System.Web.UI.WebControls.Label

#Region "Web Form Designer Generated Code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' A missing, non-numeric or unknown errorid shows message 0.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim id As Integer = StringHelper.FilterInt(Request.QueryString("errorid"))
        If id < 0 OrElse id >= Messages.ERROR_MESSAGES.Length Then id = 0
        LabelMessage.Text = Server.HtmlEncode(Messages.ERROR_MESSAGES(id))
        LabelDescription.Text = Server.HtmlEncode(Request.QueryString("description"))
        PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.ERROR_MESSAGES(id)
    End Sub

End Class

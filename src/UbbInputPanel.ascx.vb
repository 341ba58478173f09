''' <summary>
''' The panel under the plain editor: UBB codes and HTML tags that a click writes into the text
''' area last focused (GetActiveText and InsertText of SCRIPT/common.js).
''' </summary>
Public Class UbbInputPanel
    Inherits System.Web.UI.UserControl

    Protected WithEvents LabelHtmlTags As System.Web.UI.WebControls.Label
    Protected WithEvents LabelUbbCodes As System.Web.UI.WebControls.Label

    Public Property LabelTextHtmlTags() As String
        Get
            Return LabelHtmlTags.Text
        End Get
        Set(ByVal Value As String)
            LabelHtmlTags.Text = Value
        End Set
    End Property

    Public Property LabelTextUbbCodes() As String
        Get
            Return LabelUbbCodes.Text
        End Get
        Set(ByVal Value As String)
            LabelUbbCodes.Text = Value
        End Set
    End Property
End Class

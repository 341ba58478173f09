' Draws verification codes stored in session as GIF images. The name query value picks the session
' entry. With an id value, only the single character at that 1-based position is drawn; otherwise
' the whole code is drawn as one image. Both answers disable caching.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class Validcode
    Inherits BlogPageBase

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此呼叫是 Web 窗體設計工具所需的。
        InitializeComponent()
    End Sub

    '注意: 以下預留位置宣告是 Web 窗體設計工具所必須的。
    '不要刪除或移動它。
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sVerificationString As String
        ' Without a name, or once the session has no code under it, there is nothing to draw.
        If Request.QueryString("name") Is Nothing OrElse Session(Request.QueryString("name")) Is Nothing Then
            Exit Sub
        End If
        sVerificationString = Session(Request.QueryString("name")).ToString()

        If (Request.QueryString("name") Is Nothing = False) And (Request.QueryString("id") Is Nothing = False) Then
            Response.AddHeader("Cache-Control", "no-cache")
            Response.ContentType = "image/gif"
            Response.Clear()
            Dim i As Integer
            Dim charIndex As Integer = CInt(Request.QueryString("id"))
            ' Mid is 1-based: for code "4721" and id 3 it returns "2", so GifImage(2) is sent. An
            ' id past the end gives "", which CInt cannot convert.
            i = CInt(Mid(sVerificationString, charIndex, 1))
            Response.BinaryWrite(VerificationCodeImage.GifImage(i))
            Response.End()
            Exit Sub
        End If


        Dim myImage() As Byte


        ' Whole-code mode, reached when no id is given.
        myImage = VerificationCodeImage.CreateVerificationCodeImage(sVerificationString, "gif")
        Response.AddHeader("Cache-Control", "no-cache")
        Response.ContentType = "image/gif"
        Response.Clear()
        Response.BinaryWrite(myImage)

        Response.End()
    End Sub

End Class

' Serves XML feeds: a feed for one category or tag, a prebuilt sitemap, or the prebuilt main
' rss.xml. Page_Load checks cate, then tagsID, then map, so the first of these present decides the
' output. Category and tag feeds are built per request by a new XmlExporter. The fixed files are
' read from the blog folder as UTF-8.
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI

Public Class Rss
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

        Response.Buffer = True
        ' This is set before any branch writes, so every answer, including the fallback files, is
        ' sent as XML.
        Response.ContentType = "text/xml"

        Dim itemId As Integer
        If IsNothing(Request.QueryString("cate")) = False Then
            'RSS
            If IsNumeric(Request.QueryString("cate")) Then itemId = Request.QueryString("cate")
            ' Id 0, or one that is not a number, serves the prebuilt rss.xml instead of building a
            ' category feed.
            If (itemId = 0) Then
                Response.Write(Me.LoadFromFile(System.IO.Path.Combine(Me.BlogPath, "rss.xml"), "utf-8"))
            Else
                Response.Write(Me.ExportRSSbyCate(itemId))
            End If

        ElseIf IsNothing(Request.QueryString("tagsID")) = False Then
            'RSS

            If IsNumeric(Request.QueryString("tagsID")) Then itemId = Request.QueryString("tagsID")
            ' itemId is still 0 here when tagsID is not a number, so that case also falls back to
            ' rss.xml.
            If (itemId = 0) Then
                Response.Write(Me.LoadFromFile(System.IO.Path.Combine(Me.BlogPath, "rss.xml"), "utf-8"))
            Else
                Response.Write(Me.ExportRSSbyTags(itemId))
            End If

        ElseIf IsNothing(Request.QueryString("map")) = False Then
            'SITEMAP
            Response.Write(Me.LoadFromFile(System.IO.Path.Combine(Me.BlogPath, "sitemap.xml"), "utf-8"))
        Else
            'default
            Response.Write(Me.LoadFromFile(System.IO.Path.Combine(Me.BlogPath, "rss.xml"), "utf-8"))
        End If

        Response.End()


    End Sub

    ''' <summary>
    ''' Each call builds its own XmlExporter on the current blog context; the tag version below
    ''' works the same way.
    ''' </summary>
    Private Function ExportRSSbyCate(ByVal cateId As Integer) As String
        Dim xmlExp As XmlExporter
        xmlExp = New XmlExporter(Me.BlogContext)
        Return xmlExp.ExportRSSbyCate(cateId)

    End Function

    Private Function ExportRSSbyTags(ByVal tagsId As Integer) As String
        Dim xmlExp As XmlExporter
        xmlExp = New XmlExporter(Me.BlogContext)
        Return xmlExp.ExportRSSbyTags(tagsId)

    End Function

End Class

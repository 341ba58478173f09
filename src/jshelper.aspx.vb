' Answers script requests from blog pages: refreshing the comment verification session, writing a
' calendar, or writing a cached sidebar fragment. Page_Load checks act, then date, then include.
' Each branch ends the response, so only the first parameter present is handled. Calendar and
' fragment output is escaped by StringHelper.MakeJavascriptString and wrapped in a document.write
' call, so the response runs as JavaScript that inserts the HTML.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class JSHelper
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

        Dim sAction As String

        sAction = Request.QueryString("act")
        ' A missing act comes back as Nothing, which VB compares as equal to "", so a missing act
        ' skips this branch.
        If (sAction <> "") Then
            If (sAction = "CommentVerify") Then
                Dim pageCodeTemp As PageVerificationCode = New PageVerificationCode(Me.BlogContext)
                pageCodeTemp.CreateVerificationSession("commentvalid")
            End If


            ' Any act, known or not, gets an empty body.
            Response.Clear()
            Response.End()

        End If

        Dim sDate As String
        sDate = Request.QueryString("date")
        ' The same empty-string rule applies to a missing date.
        If (sDate <> "") Then
            Dim calTemp As Calendar = New Calendar(Me.BlogContext)
            ' sAction is reused to hold the generated calendar HTML.
            sAction = calTemp.MakeCalendar(sDate)

            Response.Clear()
            Response.Write("document.write(""" & StringHelper.MakeJavascriptString(sAction) & """)")
            Response.End()
        End If

        Dim sPlugInName As String
        sPlugInName = Request.QueryString("include")
        ' Each known include name maps to one prebuilt fragment from the global cache.
        If (sPlugInName <> "") Then

            If (sPlugInName = "calendar") Then
                sAction = Me.GlobalCache.IncludeCalendarNow
            ElseIf (sPlugInName = "comments") Then
                sAction = Me.GlobalCache.IncludeComments
            ElseIf (sPlugInName = "previous") Then
                sAction = Me.GlobalCache.IncludePrevious
            ElseIf (sPlugInName = "authors") Then
                sAction = Me.GlobalCache.IncludeAuthors
            ElseIf (sPlugInName = "archives") Then
                sAction = Me.GlobalCache.IncludeArchives
            ElseIf (sPlugInName = "catalog") Then
                sAction = Me.GlobalCache.IncludeCatalog
            ElseIf (sPlugInName = "tags") Then
                sAction = Me.GlobalCache.IncludeTags
            ElseIf (sPlugInName = "statistics") Then
                sAction = Me.GlobalCache.IncludeStatistics
            ElseIf (sPlugInName = "favorite") Then
                sAction = Me.GlobalCache.IncludeFavorite
            ElseIf (sPlugInName = "link") Then
                sAction = Me.GlobalCache.IncludeLink
            ElseIf (sPlugInName = "misc") Then
                sAction = Me.GlobalCache.IncludeMisc
            ElseIf (sPlugInName = "trackbacks") Then
                sAction = Me.GlobalCache.IncludeTrackbacks
            Else
                ' An unknown include name ends the request with nothing written.
                Response.End()
            End If

            Response.Clear()
            Response.Write("document.write(""" & StringHelper.MakeJavascriptString(sAction) & """)")
            Response.End()

        End If


    End Sub

End Class

Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Application class. Only Application_BeginRequest does anything: it joins article links to
''' View.aspx. No application or session state is prepared here.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Web フォーム デザイナ生成コード "

    ''' <summary>
    ''' InitializeComponent only creates the components container.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは Web フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    '注意: 以下のプロシージャは Web フォーム デザイナで必要です。
    'デザイナを使用して変更してください。コード エディタは使用しないでください。
    Private components As System.ComponentModel.IContainer

    '''<summary>
    ''' デザイナに必要なメソッド - コード エディタを使用してこのメソッドの内容を変更しないで
    '''ください。
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが始動したら開始します。
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが始動したら開始します。

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 要求が行われている各時点で実行されます。
        ' An article link <STATIC_DIRECTORY>/<id>.<STATIC_TYPE> (post/5.aspx) is served by View.aspx?id=<id>.
        ' The settings are read only for a path of that shape, not on every request.
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Request.AppRelativeCurrentExecutionFilePath, "^~/(.+)/(\d+)\.([^./]+)$")
        If Not m.Success Then Return
        Dim cfg As BlogConfiguration = BlogConfiguration.LoadFromFile(Server.MapPath("~/blogconfig.xml"))
        If cfg Is Nothing Then cfg = New BlogConfiguration
        If String.Equals(m.Groups(1).Value, cfg.STATIC_DIRECTORY, StringComparison.OrdinalIgnoreCase) _
            AndAlso String.Equals(m.Groups(3).Value, cfg.STATIC_TYPE, StringComparison.OrdinalIgnoreCase) Then
            Context.RewritePath("~/View.aspx", "", "id=" & m.Groups(2).Value)
        End If
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 安全なアプリケーションの場合、ユーザーが承認されるたびに実行されます。

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' エラーが発生すると実行されます。

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが終了するごとに実行されます。

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが終了するごとに実行されます。

    End Sub

End Class

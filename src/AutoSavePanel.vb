Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls


''' <summary>
''' Renders a countdown with view, restore and save links. Client script saves the article draft
''' in the background each time the countdown runs out.
''' </summary>
Public Class AutoSavePanel
    Inherits WebControl
    Implements INamingContainer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Writes fixed placeholders that the startup script overwrites. The ids timemsg,
    ''' savebuttons and responsemsg are fixed and are what the script looks up, so only one
    ''' panel per page works.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim str As String
        str = "<span id=""timemsg"">** second to auto save</span><span id=""savebuttons"">" + _
        "&nbsp;[View]&nbsp;[Restore]&nbsp;[Save]&nbsp;</span><span id=""responsemsg""><!--" + _
        "Response message here.--></span>"
        writer.Write(str)
    End Sub

    ''' <summary>
    ''' The fixed key registers the script once per page, however many panels there are. The
    ''' script is built here, so property values set after PreRender are not used.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        Dim myScript As String = "AutoSavePannelSupportScript"
        If Not Me.Page.IsStartupScriptRegistered(myScript) Then
            Dim scriptString As String = startupScriptBlock()
            ' Startup scripts are emitted at the end of the form, so the spans already exist
            ' when the script runs. This holds only if the panel is inside the server form.
            Me.Page.RegisterStartupScript(myScript, scriptString)
        End If
        MyBase.OnPreRender(e)
    End Sub

    Private Function startupScriptBlock() As String
        Dim scriptCode As New System.Text.StringBuilder
        scriptCode.Append("<script language=""javascript"">")
        scriptCode.Append(vbNewLine)
        scriptCode.Append("<!--")
        scriptCode.Append(vbNewLine)
        scriptCode.Append(javascriptAutoSave)
        scriptCode.Append(vbNewLine)
        scriptCode.Append("//-->")
        scriptCode.Append(vbNewLine)
        scriptCode.Append("</script>")
        scriptCode.Append(vbNewLine)

        Return scriptCode.ToString
    End Function

    ''' <summary>
    ''' Each Hint value is pasted unescaped into a double-quoted script string, so it must not
    ''' contain a double quote, backslash or line break.
    ''' </summary>
    <Bindable(True), Category("Appearance")> _
    Public Property HintEmptyContent() As String

        Get
            Return Me._hintEmptyContent
        End Get
        Set(ByVal Value As String)
            Me._hintEmptyContent = Value
        End Set
    End Property

    Dim _hintEmptyContent As String = "Empty content."

    ''' <summary>
    ''' This text goes into a single-quoted script string, so it must not contain an apostrophe.
    ''' </summary>
    <Bindable(True), Category("Appearance")> _
    Public Property HintRestoreConfirm() As String

        Get
            Return Me._hintRestoreConfirm
        End Get
        Set(ByVal Value As String)
            Me._hintRestoreConfirm = Value
        End Set
    End Property

    Dim _hintRestoreConfirm As String = "Are you sure to restore the draft?"

    <Bindable(True), Category("Appearance")> _
    Public Property HintDraftIsRestored() As String

        Get
            Return Me._hintDraftIsRestored
        End Get
        Set(ByVal Value As String)
            Me._hintDraftIsRestored = Value
        End Set
    End Property

    Dim _hintDraftIsRestored As String = "The draft is restored."

    <Bindable(True), Category("Appearance")> _
    Public Property HintRestore() As String

        Get
            Return Me._hintRestore
        End Get
        Set(ByVal Value As String)
            Me._hintRestore = Value
        End Set
    End Property

    Dim _hintRestore As String = "Restore"

    <Bindable(True), Category("Appearance")> _
    Public Property HintSecondToSave() As String

        Get
            Return Me._hintSecondToSave
        End Get
        Set(ByVal Value As String)
            Me._hintSecondToSave = Value
        End Set
    End Property
    Dim _hintSecondToSave As String = " second to auto save"

    <Bindable(True), Category("Appearance")> _
    Public Property HintSaving() As String

        Get
            Return Me._hintSaving
        End Get
        Set(ByVal Value As String)
            Me._hintSaving = Value
        End Set
    End Property

    Dim _hintSaving As String = "Saving"

    <Bindable(True), Category("Appearance")> _
    Public Property HintSave() As String

        Get
            Return Me._hintSave
        End Get
        Set(ByVal Value As String)
            Me._hintSave = Value
        End Set
    End Property

    Dim _hintSave As String = "Save"

    <Bindable(True), Category("Appearance")> _
    Public Property HintView() As String

        Get
            Return Me._hintView
        End Get
        Set(ByVal Value As String)
            Me._hintView = Value
        End Set
    End Property

    Dim _hintView As String = "View"

    ''' <summary>
    ''' Used both to open the draft in a new window and as the GET target for restoring it.
    ''' </summary>
    <Bindable(True), Category("Data"), DefaultValue("")> _
    Public Property SavedDraftFileUrl() As String
        Get
            Return Me._savedDraftFileUrl
        End Get
        Set(ByVal Value As String)
            Me._savedDraftFileUrl = Value
        End Set
    End Property

    Dim _savedDraftFileUrl As String = ""

    ''' <summary>
    ''' The target of the background POST that saves the draft.
    ''' </summary>
    <Bindable(True), Category("Data"), DefaultValue("")> _
    Public Property SaveServiceUrl() As String
        Get
            Return Me._saveServiceUrl
        End Get
        Set(ByVal Value As String)
            Me._saveServiceUrl = Value
        End Set
    End Property

    Dim _saveServiceUrl As String = ""

    ''' <summary>
    ''' Countdown length in seconds, which must be 1 or more. At 0 or below, timer() calls
    ''' savedraft and then itself again with no delay, over and over.
    ''' </summary>
    Public Property Interval() As Integer

        Get
            Return _interval
        End Get
        Set(ByVal Value As Integer)
            _interval = Value
        End Set
    End Property

    Dim _interval As Integer = 60

    ''' <summary>
    ''' Name of a page-defined script function that returns a request object. It is written into
    ''' the script as a call, so the page must define it.
    ''' </summary>
    Public Property MethodGetHttpObject() As String

        Get
            Return Me._methodGetHttpObject
        End Get
        Set(ByVal Value As String)
            Me._methodGetHttpObject = Value
        End Set
    End Property

    Dim _methodGetHttpObject As String = "getHTTPObject"

    ''' <summary>
    ''' The named function must return an already URL-encoded form body. A falsy result skips
    ''' the request and shows HintEmptyContent.
    ''' </summary>
    Public Property MethodGetArticleContent() As String
        Get
            Return Me._methodGetArticleContent
        End Get
        Set(ByVal Value As String)
            Me._methodGetArticleContent = Value
        End Set
    End Property

    Dim _methodGetArticleContent As String = "getArticleContent"

    ''' <summary>
    ''' The named function receives the raw response text of the saved draft.
    ''' </summary>
    Public Property MethodRestoreArticle() As String
        Get
            Return Me._methodRestoreArticle
        End Get
        Set(ByVal Value As String)
            Me._methodRestoreArticle = Value
        End Set
    End Property

    Dim _methodRestoreArticle As String = "restore"

    ''' <summary>
    ''' Builds the client script. ti counts the seconds left, and -1000 is a marker meaning "a
    ''' save or restore just happened, restart without saving".
    ''' </summary>
    Protected Overridable Function javascriptAutoSave() As String

        Dim sb As New System.Text.StringBuilder

        sb.Append("  var AutoSaveTime=" + Me.Interval.ToString + ";")
        sb.Append(vbNewLine)
        sb.Append("  var SavedFileName=""" + Me.SavedDraftFileUrl + """;")
        sb.Append(vbNewLine)
        sb.Append("  var ti=AutoSaveTime;")
        sb.Append(vbNewLine)
        sb.Append("  function savedraft(){")
        sb.Append(vbNewLine)
        sb.Append("		var url = """ + Me.SaveServiceUrl + """;")
        sb.Append(vbNewLine)
        sb.Append("		var postStr = " + Me.MethodGetArticleContent + "();")
        sb.Append(vbNewLine)
        sb.Append("		if (postStr){")
        sb.Append(vbNewLine)
        sb.Append("		var ajax = " + Me.MethodGetHttpObject + "();")
        sb.Append(vbNewLine)
        sb.Append("		ajax.open('POST', url, true); ")
        sb.Append(vbNewLine)
        sb.Append("		ajax.setRequestHeader(""Content-Type"",""application/x-www-form-urlencoded""); ")
        sb.Append(vbNewLine)
        ' The server reply is shown only when the status is 200. Other statuses leave the
        ' message unchanged.
        sb.Append("		ajax.onreadystatechange = function(){if (ajax.readyState == 4 && ajax.status == 200) responsemsg.innerHTML = ajax.responseText;};")
        sb.Append(vbNewLine)
        sb.Append("		ajax.send(postStr);")
        sb.Append(vbNewLine)
        ' Marks that a save happened, so the next tick restarts the countdown instead of
        ' saving again.
        sb.Append("		ti=-1000;")
        sb.Append(vbNewLine)
        sb.Append("		}else{")
        sb.Append(vbNewLine)
        sb.Append("		responsemsg.innerHTML = """ + Me.HintEmptyContent + """;")
        sb.Append(vbNewLine)
        sb.Append("		ti=-1000;}")
        sb.Append(vbNewLine)
        sb.Append("  }")
        sb.Append(vbNewLine)
        sb.Append(vbNewLine)
        sb.Append("function restoredraft()")
        sb.Append(vbNewLine)
        sb.Append("{")
        sb.Append(vbNewLine)
        sb.Append("if (window.confirm('" + Me.HintRestoreConfirm + "'))")
        sb.Append(vbNewLine)
        sb.Append("{")
        sb.Append("		var url = SavedFileName;")
        sb.Append(vbNewLine)
        sb.Append("		var ajax = " + Me.MethodGetHttpObject + "();")
        sb.Append(vbNewLine)
        ' A random query value makes the browser fetch the draft again instead of reusing a
        ' cached copy. It is appended with & or ? depending on whether the URL already has a
        ' query.
        sb.Append("     if (url.indexOf(""?"")>=0) {")
        sb.Append(vbNewLine)
        sb.Append("        url += '&random='+Math.random();")
        sb.Append(vbNewLine)
        sb.Append("     }else{")
        sb.Append(vbNewLine)
        sb.Append("        url += '?random='+Math.random();")
        sb.Append(vbNewLine)
        sb.Append("     }")
        sb.Append(vbNewLine)
        sb.Append("		ajax.open(""GET"", url, true); ")
        sb.Append(vbNewLine)
        sb.Append("		ajax.onreadystatechange = function() { ")
        sb.Append(vbNewLine)
        sb.Append("		if (ajax.readyState == 4 && ajax.status == 200) { ")
        sb.Append(vbNewLine)
        sb.Append("		" + Me.MethodRestoreArticle + "(ajax.responseText);")
        sb.Append(vbNewLine)
        sb.Append("		responsemsg.innerHTML =""" + Me.HintDraftIsRestored + """; } } ;")
        sb.Append(vbNewLine)
        sb.Append("		ajax.send(null); ")
        sb.Append(vbNewLine)
        sb.Append("		ti=-1000;")
        sb.Append(vbNewLine)
        sb.Append("")
        sb.Append(vbNewLine)
        sb.Append("}")
        sb.Append(vbNewLine)
        sb.Append("}")
        sb.Append(vbNewLine)
        sb.Append(vbNewLine)
        sb.Append("function viewdraft()")
        sb.Append("{ ")
        sb.Append("window.open(SavedFileName,'','');")
        sb.Append("}")
        sb.Append(vbNewLine)
        ' Replaces the plain-text placeholders with clickable links. The anchors use
        ' single-quoted attributes because they sit inside a double-quoted string.
        sb.Append("document.getElementById(""savebuttons"").innerHTML =""&nbsp;")
        sb.Append("<a href='javascript:viewdraft();' style='cursor:hand;background-color:#FFDD3E;'>[" + Me.HintView + "]</a>&nbsp;")
        sb.Append("<a href='javascript:restoredraft();' style='cursor:hand;background-color:#FFDD3E;'>[" + Me.HintRestore + "]</a>&nbsp;")
        sb.Append("<a href='javascript:savedraft();' style='cursor:hand;background-color:#FFDD3E;'>[" + Me.HintSave + "]</a>&nbsp;"";")
        sb.Append(vbNewLine)
        ' With Interval 60, the first tick shows 59. Ticks follow each second down to 0, and
        ' the tick after that (ti = -1) saves, so the first save comes after 60 seconds.
        sb.Append("function timer() { ")
        sb.Append("ti=ti-1;")
        sb.Append("var timemsg=document.getElementById(""timemsg"");timemsg.innerHTML = ti+""" + _
                Me.HintSecondToSave + """;")
        ' After a manual save or restore, the pending tick takes ti from -1000 to -1001, which
        ' lands here. It resets the countdown without a second save.
        sb.Append("if (ti>=0){window.setTimeout(""timer()"", 1000);}else{if (ti<=-1000)")
        sb.Append("{ti=AutoSaveTime;timer();}else{timemsg.innerHTML = """ + Me.HintSaving + _
                "..."";savedraft")
        ' savedraft sets ti to -1000, so ti is reset to AutoSaveTime afterwards, and timer()
        ' restarts a second later with Interval - 1, leaving the saving hint shown till then.
        sb.Append("();ti=AutoSaveTime;window.setTimeout(""timer()"", 1000);}} }")
        sb.Append(vbNewLine)
        ' A delay of 0 starts the countdown as soon as the script finishes loading.
        sb.Append("window.setTimeout(""timer()"", 0);")
        sb.Append(vbNewLine)

        Return sb.ToString
    End Function

End Class

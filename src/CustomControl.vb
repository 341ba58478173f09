' Two server controls write their own HTML and register client script so the browser handles the
' interaction. UploadFileDialog renders an Upload button and a status span, and at pre-render
' registers a script that defines a JavaScript dialog constructor and showUploadDialog. That
' function injects a floating box holding a multipart form, which posts to UploadServiceUrl
' through a hidden iframe. TagsInputPannel splits its Tags string into clickable entries, and a
' startup script appends the clicked tag to a text field named by TagsField. Both controls tie
' their markup and script together through fixed element ids, and their script is built from
' property values read during OnPreRender.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Text


''' <summary>
''' Links the markup from Render to the script from OnPreRender by literal ids: btnUpload calls
''' showUploadDialog, and beginUpload writes into uploadResponseMessage. Properties are backed by
''' plain fields rather than ViewState, so values set in code are not carried across postbacks by
''' the control itself.
''' </summary>
Public Class UploadFileDialog
    Inherits WebControl
    Implements INamingContainer

    ''' <summary>
    ''' The string settings below are pasted into generated HTML and JavaScript without escaping.
    ''' Title and the image paths end up inside single-quoted JavaScript literals, so they must not
    ''' contain a single quote or a line break, or the emitted script will not parse.
    ''' </summary>
    Private _title As String = "Upload File"
    ''' <summary>
    ''' Emitted as the width attribute of the dialogBox table with a "px" suffix, so the default 300
    ''' gives width="300px".
    ''' </summary>
    Private _diologWidth As Integer = 300
    ''' <summary>
    ''' Emitted without a unit into the style of the dialogHeight row. The default 150 produces
    ''' style="height:150".
    ''' </summary>
    Private _dialogHeight As Integer = 150
    ''' <summary>
    ''' Used twice: in the url() background of the rendered Upload button and, through the script
    ''' variable, in the background of the dialog's OK button.
    ''' </summary>
    Private _buttonBackgroudImage As String = ""
    Private _closeBoxImage As String = ""
    ''' <summary>
    ''' The close box swaps to this image on mouseover and back to CloseBoxImage on mouseout.
    ''' </summary>
    Private _closeBoxImageMouseOver As String = ""
    ''' <summary>
    ''' Becomes the src of the dialogBoxFace image, which sits to the left of the message cell in
    ''' the dialog body.
    ''' </summary>
    Private _icon As String = ""
    Private _buttonTextUpload As String = "Upload"
    ''' <summary>
    ''' Becomes the action of the injected upload form. The default is a relative page name, so it
    ''' resolves against the current page's folder in the browser.
    ''' </summary>
    Private _uploadServiceUrl As String = "Upload.aspx"
    ''' <summary>
    ''' Label text for the chkAutoName checkbox. The checkbox starts checked, so its value is posted
    ''' unless the user clears it.
    ''' </summary>
    Private _hintAutoRename As String = "Auto Rename"
    Private _buttonTextSubmit As String = "Submit"
    Private _buttonTextReset As String = "Reset"
    ''' <summary>
    ''' Shown in uploadResponseMessage with "..." appended once the upload is submitted.
    ''' </summary>
    Private _hintUploading As String = "Uploading"
    ''' <summary>
    ''' When true, the dialog's show() hides every select element on the page, and hide()/reset()
    ''' restore them by setting display to an empty string.
    ''' </summary>
    Private _hideSelectList As Boolean = False
    ''' <summary>
    ''' Chosen at script-generation time: true emits a centring call, false emits a setPosition call
    ''' with Left and Top.
    ''' </summary>
    Private _middle As Boolean = False
    ''' <summary>
    ''' Left and Top are page pixel coordinates for the dialog, used only when Middle is false; both
    ''' default to 0.
    ''' </summary>
    Private _left As Integer
    Private _top As Integer


    ''' <summary>
    ''' The Category and Bindable attributes only affect designers and data binding; the accessors
    ''' store and return the field unchanged.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property DialogWidth() As Integer
        Get
            Return _diologWidth
        End Get
        Set(ByVal Value As Integer)
            _diologWidth = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property DialogHeight() As Integer
        Get
            Return _dialogHeight
        End Get
        Set(ByVal Value As Integer)
            _dialogHeight = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonBackgroudImage() As String
        Get
            Return _buttonBackgroudImage
        End Get
        Set(ByVal Value As String)
            _buttonBackgroudImage = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property CloseBoxImage() As String
        Get
            Return _closeBoxImage
        End Get
        Set(ByVal Value As String)
            _closeBoxImage = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property CloseBoxImageMouseOver() As String
        Get
            Return _closeBoxImageMouseOver
        End Get
        Set(ByVal Value As String)
            _closeBoxImageMouseOver = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property Icon() As String
        Get
            Return _icon
        End Get
        Set(ByVal Value As String)
            _icon = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonTextUpload() As String
        Get
            Return _buttonTextUpload
        End Get
        Set(ByVal Value As String)
            _buttonTextUpload = Value
        End Set
    End Property

    Public Property UploadServiceUrl() As String
        Get
            Return _uploadServiceUrl
        End Get
        Set(ByVal Value As String)
            _uploadServiceUrl = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property HintAutoRename() As String
        Get
            Return _hintAutoRename
        End Get
        Set(ByVal Value As String)
            _hintAutoRename = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonTextSubmit() As String
        Get
            Return _buttonTextSubmit
        End Get
        Set(ByVal Value As String)
            _buttonTextSubmit = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonTextReset() As String
        Get
            Return _buttonTextReset
        End Get
        Set(ByVal Value As String)
            _buttonTextReset = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property HintUploading() As String
        Get
            Return _hintUploading
        End Get
        Set(ByVal Value As String)
            _hintUploading = Value
        End Set
    End Property

    Public Property HideSelectList() As Boolean
        Get
            Return _hideSelectList
        End Get
        Set(ByVal Value As Boolean)
            _hideSelectList = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property Middle() As Boolean
        Get
            Return _middle
        End Get
        Set(ByVal Value As Boolean)
            _middle = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property Left() As Integer
        Get
            Return _left
        End Get
        Set(ByVal Value As Integer)
            _left = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property Top() As Integer
        Get
            Return _top
        End Get
        Set(ByVal Value As Integer)
            _top = Value
        End Set
    End Property

    ''' <summary>
    ''' Overrides Render without calling the base, so WebControl's own outer tag and its style,
    ''' CssClass and ID attributes are not written; only this literal markup reaches the page.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        Dim s As StringBuilder = New StringBuilder

        ' The fixed id and the onclick call depend on showUploadDialog, which is defined in the
        ' script block registered by OnPreRender.
        s.Append("<input id=""btnUpload"" type=""button""")
        s.Append(ControlChars.CrLf)
        s.Append(" Style = ""width:62px;height:22px;border:0;")
        ' ButtonBackgroudImage and ButtonTextUpload are read here at render time, unlike the
        ' dialog settings, which were fixed into the script during pre-render.
        s.Append(" background:url('" + ButtonBackgroudImage + "');line-height:20px;"" value=""" + ButtonTextUpload + """")
        s.Append(" onclick=""showUploadDialog();"" />")
        s.Append(ControlChars.CrLf)
        s.Append("<input type=""hidden"" id=""uploadFileID""/>")
        s.Append("<input type=""hidden"" id=""uploadFileName""/>")
        ' beginUpload writes the uploading hint into this span, so the id must match the one in
        ' the script.
        s.Append("<span id=""uploadResponseMessage""></span>")
        s.Append(ControlChars.CrLf)
        s.Append("<span id=""spanUploadFileDialog"">")
        s.Append(ControlChars.CrLf)
        s.Append("</span>")
        s.Append(ControlChars.CrLf)

        writer.Write(s.ToString)
    End Sub

    ''' <summary>
    ''' Registers the dialog script once per page under a fixed key. Because the key does not vary,
    ''' when several instances share a page only the first to pre-render contributes its Title,
    ''' sizes, position and URL to the script. Property changes made after this point do not reach
    ''' the script.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        Dim key As String = "UploadFileDialogSupportScript"
        If Not Me.Page.IsClientScriptBlockRegistered(key) Then
            Dim script As String = getScriptBlock()
            Me.Page.RegisterClientScriptBlock(key, script)
        End If
        ' Calling the base keeps the control's normal PreRender event raised after registration.
        MyBase.OnPreRender(e)
    End Sub

    ''' <summary>
    ''' Returns the whole script element as text. A dialog object keeps no state of its own; every
    ''' method finds its elements by id. The instance created in showUploadDialog, the one behind
    ''' the OK and close buttons, and the one in beginUpload therefore all act on the same box.
    ''' Server-side If blocks below decide which JavaScript lines are emitted at all.
    ''' </summary>
    Private Function getScriptBlock() As String
        Dim s As StringBuilder = New StringBuilder

        s.Append("<script language=javascript>")
        s.Append(ControlChars.CrLf)
        s.Append("<!--")
        s.Append(ControlChars.CrLf)
        s.Append(" function dialog(){")
        s.Append(ControlChars.CrLf)
        ' Each setting becomes a local variable inside the dialog constructor, and the markup
        ' strings below concatenate them in.
        s.Append("    var title = '" + Title + "';")
        s.Append(ControlChars.CrLf)
        s.Append("    var width = " + DialogWidth.ToString + ";")
        s.Append(ControlChars.CrLf)
        s.Append("    var height = " + DialogHeight.ToString + ";")
        s.Append(ControlChars.CrLf)
        s.Append("    var buttonBackgroudImage = '" + ButtonBackgroudImage + "';")
        s.Append(ControlChars.CrLf)
        s.Append("    var closeBoxImage = '" + CloseBoxImage + "';")
        s.Append(ControlChars.CrLf)
        s.Append("    var closeBoxImageMouseOver = '" + CloseBoxImageMouseOver + "';")
        s.Append(ControlChars.CrLf)
        s.Append("    var dialogBoxIconImage = '" + Icon + "';")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        ' Inside the JavaScript single-quoted string, \' yields a literal quote so the url() value
        ' is quoted. Clicking OK builds a fresh dialog and calls reset().
        s.Append("    var sFunc = '<input id=""dialogOk"" type=""button"" style=""width:62px;height:22px;border:0;background:url(\'' + buttonBackgroudImage + '\');line-height:20px;"" value=""OK"" onclick=""new dialog().reset();"" />';")
        s.Append(ControlChars.CrLf)
        ' The close box also calls reset(), so closing discards the dialog body as well as hiding
        ' it.
        s.Append("    var sClose = '<input type=""image"" id=""dialogBoxClose"" onclick=""new dialog().reset();"" src=""' + closeBoxImage + '"" border=""0"" width=""17"" height=""17"" onmouseover=""this.src=\'' + closeBoxImageMouseOver + '\';"" onmouseout=""this.src=\'' + closeBoxImage + '\';"" align=""absmiddle"" />';")
        s.Append(ControlChars.CrLf)
        s.Append("     ")
        s.Append(ControlChars.CrLf)
        ' Each VB line ends the JavaScript literal with a backslash followed by CrLf, which
        ' continues the string onto the next line. Dropping either the backslash or the CrLf
        ' append breaks the literal.
        s.Append("    var sBody = '\")
        s.Append(ControlChars.CrLf)
        s.Append("        <table id=""dialogBodyBox"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr height=""10""><td colspan=""4""></td></tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("                <td width=""10""></td>\")
        s.Append(ControlChars.CrLf)
        ' dialogMsg is the cell that show() fills with its message; for uploads that message is
        ' the whole form.
        s.Append("                <td align=""center"" valign=""absmiddle""><img id=""dialogBoxFace"" src=""' + dialogBoxIconImage + '"" /></td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                <td id=""dialogMsg"" style=""font-size:12px;color:#000;""></td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                <td width=""10""></td>\")
        s.Append(ControlChars.CrLf)
        s.Append("            </tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr height=""10""><td colspan=""4"" align=""center""></td></tr>\")
        s.Append(ControlChars.CrLf)
        ' dialogFunc holds the OK button; show() rewrites it from sFunc each time.
        s.Append("            <tr><td id=""dialogFunc"" colspan=""4"" align=""center"">' + sFunc + '</td></tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr height=""10""><td colspan=""4"" align=""center""></td></tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("        </table>\")
        s.Append(ControlChars.CrLf)
        s.Append("    ';")
        s.Append(ControlChars.CrLf)
        s.Append("    ")
        s.Append(ControlChars.CrLf)
        s.Append("    var sBox = '\")
        s.Append(ControlChars.CrLf)
        ' The box starts hidden with z-index 10001, one above the shadow div, so the shadow stays
        ' beneath it.
        s.Append("        <table id=""dialogBox"" width=""' + width + 'px"" border=""0"" cellpadding=""0"" cellspacing=""0"" style=""border:1px solid #000;display:none;z-index:10001;"">\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr height=""1"" bgcolor=""#D6E3EB""><td></td></tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr height=""25"" bgcolor=""#6795B4"">\")
        s.Append(ControlChars.CrLf)
        s.Append("                <td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                    <table onselectstart=""return false;"" style=""-moz-user-select:none;"" width=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0"">\")
        s.Append(ControlChars.CrLf)
        s.Append("                        <tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("                            <td width=""6""></td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                            <td id=""dialogBoxTitle"" style=""color:#fff;cursor:move;font-size:12px;font-weight:bold;"">'+ title +'</td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                            <td id=""dialogClose"" width=""27"" align=""right"" valign=""middle"">\")
        s.Append(ControlChars.CrLf)
        s.Append("                                ' + sClose + '\")
        s.Append(ControlChars.CrLf)
        s.Append("                            </td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                            <td width=""6""></td>\")
        s.Append(ControlChars.CrLf)
        s.Append("                        </tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("                    </table>\")
        s.Append(ControlChars.CrLf)
        s.Append("                </td>\")
        s.Append(ControlChars.CrLf)
        s.Append("            </tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("            <tr height=""2"" bgcolor=""#EDEDED""><td></td></tr>\")
        s.Append(ControlChars.CrLf)
        ' dialogBody receives sBody here; show() refills it only if the dialogBodyBox table has
        ' gone missing.
        s.Append("            <tr id=""dialogHeight"" style=""height:' + height + '"">\")
        s.Append(ControlChars.CrLf)
        s.Append("                <td id=""dialogBody"" style=""background:#fff;color:#000;"">' + sBody + '</td>\")
        s.Append(ControlChars.CrLf)
        s.Append("            </tr>\")
        s.Append(ControlChars.CrLf)
        s.Append("        </table>\")
        s.Append(ControlChars.CrLf)
        s.Append("        <div id=""dialogBoxShadow"" style=""display:none;z-index:10000;""></div>\")
        s.Append(ControlChars.CrLf)
        s.Append("    ';")
        s.Append(ControlChars.CrLf)
        s.Append("    ")
        s.Append(ControlChars.CrLf)
        ' A local $ shorthand for getElementById, visible only inside the constructor.
        s.Append("    function $(_sId){return document.getElementById(_sId)}")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        ' Sets the display of every element with the given tag name. show() passes 'none' and
        ' hide()/reset() pass '' to undo it.
        s.Append("this.hideModule = function(_sType, _sDisplay){")
        s.Append(ControlChars.CrLf)
        s.Append("  var aType = document.getElementsByTagName(_sType);")
        s.Append(ControlChars.CrLf)
        s.Append("  for (var i = 0; i < aType.length; i++){")
        s.Append(ControlChars.CrLf)
        s.Append("    aType[i].style.display	= _sDisplay;")
        s.Append(ControlChars.CrLf)
        s.Append("  }")
        s.Append(ControlChars.CrLf)
        s.Append("}")
        s.Append(ControlChars.CrLf)
        ' Positions a black div at 20% opacity (opacity for standard browsers, filter for older
        ' IE) 6px right of and below the dialog, at the same size. It reads the dialog's offsets,
        ' so it must run after the box is visible and positioned. A box at 100,50 that is 300px
        ' wide gives a shadow at 106,56, also 300px wide.
        s.Append("    this.shadow = function(){")
        s.Append(ControlChars.CrLf)
        s.Append("        var oShadow = $('dialogBoxShadow');")
        s.Append(ControlChars.CrLf)
        s.Append("        var oDialog = $('dialogBox');")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['position'] = ""absolute"";")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['background']    = ""#000"";")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['display']    = """";")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['opacity']    = ""0.2"";")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['filter'] = ""alpha(opacity=20)"";")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['top'] = oDialog.offsetTop + 6+ 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['left'] = oDialog.offsetLeft + 6+ 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['width'] = oDialog.offsetWidth+ 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        oShadow['style']['height'] = oDialog.offsetHeight+ 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append(ControlChars.CrLf)
        ' Shows and absolutely positions _sId but writes left and top onto dialogBox whatever id
        ' is passed. show() passes 'dialogBox', so the two coincide.
        s.Append("    this.setPosition = function(_sId,left,top){")
        s.Append(ControlChars.CrLf)
        s.Append("        $(_sId)['style']['display'] = '';")
        s.Append(ControlChars.CrLf)
        s.Append("        $(_sId)['style']['position'] = ""absolute"";")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogBox')['style']['left'] = left + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogBox')['style']['top'] = top + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        ' Centres the element. The first branch runs only when the page is scrolled, since a
        ' scrollTop of 0 is falsy. With clientWidth 1000, clientHeight 600, scrollTop 200 and a
        ' 300×200 box, left = 500−150 = 350 and top = 300+200−100 = 400. Otherwise the body size
        ' is used, and top is set only when the body is taller than the box.
        s.Append("    this.middle = function(_sId){")
        s.Append(ControlChars.CrLf)
        s.Append("        $(_sId)['style']['display'] = '';")
        s.Append(ControlChars.CrLf)
        s.Append("        $(_sId)['style']['position'] = ""absolute"";")
        s.Append(ControlChars.CrLf)
        s.Append("        //if (self.pageYOffset) {")
        s.Append(ControlChars.CrLf)
        s.Append("        //    $(_sId)['style']['left'] = (self.innerWidth/2 - ($(_sId).offsetWidth / 2)) + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        //    $(_sId)['style']['top'] = (self.innerHeight/2 + self.pageYOffset - ($(_sId).offsetHeight / 2)) + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        //} else ")
        s.Append(ControlChars.CrLf)
        s.Append("        if (document.documentElement && document.documentElement.scrollTop){")
        s.Append(ControlChars.CrLf)
        s.Append("            $(_sId)['style']['left'] = (document.documentElement.clientWidth / 2) - ($(_sId).offsetWidth / 2)  + 'px' ;")
        s.Append(ControlChars.CrLf)
        s.Append("            $(_sId)['style']['top'] = (document.documentElement.clientHeight / 2 + document.documentElement.scrollTop) - ($(_sId).offsetHeight / 2) + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("        } else if (document.body) {")
        s.Append(ControlChars.CrLf)
        s.Append("            $(_sId)['style']['left'] = (document.body.offsetWidth/2 - ($(_sId).offsetWidth / 2)) + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("            if ( document.body.offsetHeight > $(_sId).offsetHeight )")
        s.Append(ControlChars.CrLf)
        s.Append("            {")
        s.Append(ControlChars.CrLf)
        s.Append("                $(_sId)['style']['top'] = (document.body.offsetHeight/2 - ($(_sId).offsetHeight / 2)) + 'px';")
        s.Append(ControlChars.CrLf)
        s.Append("            }")
        s.Append(ControlChars.CrLf)
        s.Append("        }")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        ' Removes any earlier dialogCase span before adding a new one, so repeated clicks do not
        ' stack boxes with duplicate ids. The span goes at the end of document.body, so the
        ' injected form is not nested inside the page's server form.
        s.Append("    this.init = function(){")
        s.Append(ControlChars.CrLf)
        ' The ternary is used as a statement; function(){} is a do-nothing expression for the
        ' false branch.
        s.Append("        $('dialogCase') ? $('dialogCase').parentNode.removeChild($('dialogCase')) : function(){};")
        s.Append(ControlChars.CrLf)
        s.Append("        var oDiv = document.createElement('span');")
        s.Append(ControlChars.CrLf)
        s.Append("        oDiv.id = ""dialogCase"";")
        s.Append(ControlChars.CrLf)
        s.Append("        oDiv.innerHTML = sBox;")
        s.Append(ControlChars.CrLf)
        s.Append("        document.body.appendChild(oDiv);")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("    ")
        s.Append(ControlChars.CrLf)
        ' Restores the OK and close markup, rebuilds the body if needed, puts _sMsg into
        ' dialogMsg, positions the box, then draws the shadow. That order matters because shadow()
        ' measures the positioned box.
        s.Append("    this.show = function(_sMsg, _sOk){")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogFunc').innerHTML = sFunc;")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogClose').innerHTML = sClose;")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogBodyBox') == null ? $('dialogBody').innerHTML = sBody : function(){};")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogMsg') ? $('dialogMsg').innerHTML = _sMsg  : function(){};")
        s.Append(ControlChars.CrLf)
        ' Decided on the server. With Middle false, Left 20 and Top 40, the emitted line is
        ' this.setPosition('dialogBox',20,40);
        If Middle Then
            s.Append("        this.middle('dialogBox');")
        Else
            s.Append("        this.setPosition('dialogBox'," + Left.ToString + "," + Top.ToString + ");")
        End If

        s.Append(ControlChars.CrLf)
        s.Append("        this.shadow();")
        s.Append(ControlChars.CrLf)
        ' A falsy _sOk hides the OK button; showUploadDialog passes false. A truthy _sOk binds it
        ' through button() and focuses it; the bitwise | makes both sides run.
        s.Append("        _sOk ? this.button('dialogOk', _sOk) | $('dialogOk').focus() : $('dialogOk').style.display = 'none';")
        s.Append(ControlChars.CrLf)

        ' Emitted only when HideSelectList was true at pre-render.
        If HideSelectList Then
            s.Append("        this.hideModule('select', 'none');")
            s.Append(ControlChars.CrLf)
        End If
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("    ")
        s.Append(ControlChars.CrLf)
        ' Hides the box and shadow but leaves the body markup in place. beginUpload uses this
        ' rather than reset(), so the form and its target iframe stay in the DOM while the post
        ' runs.
        s.Append("    this.hide = function(){")
        s.Append(ControlChars.CrLf)
        If HideSelectList Then
            s.Append("        this.hideModule('select', '');")
            s.Append(ControlChars.CrLf)
        End If
        s.Append("        $('dialogBox').style.display='none';")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogBoxShadow').style.display = ""none"";")
        s.Append(ControlChars.CrLf)
        s.Append("        //$('dialogBody').innerHTML = sBody;")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        s.Append("    this.reset = function(){")
        s.Append(ControlChars.CrLf)
        ' This line gets no CrLf, so the next statement follows on the same JavaScript line; its
        ' trailing semicolon keeps the two apart.
        If HideSelectList Then
            s.Append("        this.hideModule('select', '');")
        End If
        s.Append("        $('dialogBox').style.display='none';")
        s.Append(ControlChars.CrLf)
        s.Append("        $('dialogBoxShadow').style.display = ""none"";")
        s.Append(ControlChars.CrLf)
        ' Replaces the body with the original sBody, which removes the upload form and iframe.
        s.Append("        $('dialogBody').innerHTML = sBody;")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append(ControlChars.CrLf)
        ' Records the code string on the element as act and attaches a click handler that evals
        ' it. It uses addEventListener where available and attachEvent otherwise.
        s.Append("    this.button = function(_sId, _sFuc){")
        s.Append(ControlChars.CrLf)
        s.Append("        if($(_sId)){")
        s.Append(ControlChars.CrLf)
        s.Append("            $(_sId).style.display = '';")
        s.Append(ControlChars.CrLf)
        s.Append("            if($(_sId).addEventListener){")
        s.Append(ControlChars.CrLf)
        s.Append("                if($(_sId).act){$(_sId).removeEventListener('click', function(){eval($(_sId).act)}, false);}")
        s.Append(ControlChars.CrLf)
        s.Append("                $(_sId).act = _sFuc;")
        s.Append(ControlChars.CrLf)
        s.Append("                $(_sId).addEventListener('click', function(){eval(_sFuc)}, false);")
        s.Append(ControlChars.CrLf)
        s.Append("            }else{")
        s.Append(ControlChars.CrLf)
        s.Append("                if($(_sId).act){$(_sId).detachEvent('onclick', function(){eval($(_sId).act)});}")
        s.Append(ControlChars.CrLf)
        s.Append("                $(_sId).act = _sFuc;")
        s.Append(ControlChars.CrLf)
        s.Append("                $(_sId).attachEvent('onclick', function(){eval(_sFuc)});")
        s.Append(ControlChars.CrLf)
        s.Append("            }")
        s.Append(ControlChars.CrLf)
        s.Append("        }")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("    ")
        s.Append(ControlChars.CrLf)
        s.Append("}")
        s.Append(ControlChars.CrLf)
        ' The URL sits in a double-quoted literal, then goes unquoted into the form's action
        ' attribute. It must therefore contain no double quote or space.
        s.Append("  var sAction = """ + UploadServiceUrl + """;")
        s.Append(ControlChars.CrLf)
        s.Append("  var sUploadform = '\")
        s.Append(ControlChars.CrLf)
        ' Multipart encoding is needed for the file input. Targeting the hidden iframe loads the
        ' service's response there, so the page does not navigate away.
        s.Append("  <form id=""upfile"" method=""post"" enctype=""multipart/form-data"" target=""hiddenIframeUpload"" action='+ sAction +'>\")
        s.Append(ControlChars.CrLf)
        s.Append("      <iframe id=""hiddenIframeUpload"" name=""hiddenIframeUpload"" style=""display:none""></iframe>\")
        s.Append(ControlChars.CrLf)
        s.Append("      <p>\")
        s.Append(ControlChars.CrLf)
        ' chkAutoName, edtFileLoad and the button names B1 and B2 are the field names the upload
        ' service receives.
        s.Append("          <input type=""checkbox"" id=""chkAutoName"" name=""chkAutoName"" checked=""true""/><label for=""chkAutoName"">" + HintAutoRename + "</label><br />\")
        s.Append(ControlChars.CrLf)
        s.Append("        <input type=""file"" id=""edtFileLoad"" name=""edtFileLoad"" size=""20""><br />\")
        s.Append(ControlChars.CrLf)
        ' beginUpload returns true and does not block the click, so the submit goes ahead after
        ' the hint is shown.
        s.Append("          <input type=""submit"" class=""button"" value=""" + ButtonTextSubmit + """ name=""B1"" onclick=""beginUpload();"" style=""BORDER-RIGHT: 0px; BORDER-TOP: 0px; BACKGROUND: url(../IMAGE/COMMON/smb_btn_bg.gif); BORDER-LEFT: 0px; WIDTH: 62px; LINE-HEIGHT: 20px; BORDER-BOTTOM: 0px; HEIGHT: 22px"" />\")
        s.Append(ControlChars.CrLf)
        s.Append("          <input class=""button"" type=""reset"" value=""" + ButtonTextReset + """ name=""B2""  style=""BORDER-RIGHT: 0px; BORDER-TOP: 0px; BACKGROUND: url(../IMAGE/COMMON/smb_btn_bg.gif); BORDER-LEFT: 0px; WIDTH: 62px; LINE-HEIGHT: 20px; BORDER-BOTTOM: 0px; HEIGHT: 22px"" />\")
        s.Append(ControlChars.CrLf)
        s.Append("      </p>\")
        s.Append(ControlChars.CrLf)
        s.Append("  </form>\")
        s.Append(ControlChars.CrLf)
        s.Append("  ';")
        s.Append(ControlChars.CrLf)
        s.Append("  ")
        s.Append(ControlChars.CrLf)
        ' Rebuilds the box, then shows the upload form as the message with no OK action.
        s.Append("    function showUploadDialog()")
        s.Append(ControlChars.CrLf)
        s.Append("    {")
        s.Append(ControlChars.CrLf)
        s.Append("        var sDialog = new dialog();")
        s.Append(ControlChars.CrLf)
        s.Append("        sDialog.init();")
        s.Append(ControlChars.CrLf)
        s.Append("        sDialog.show(sUploadform,false);//sDialog.event(sUploadform,false);")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        ' Writes HintUploading into the span rendered by Render, then hides the dialog without
        ' discarding the form being submitted.
        s.Append("    function beginUpload()")
        s.Append(ControlChars.CrLf)
        s.Append("    {")
        s.Append(ControlChars.CrLf)
        ' The hint is placed inside a double-quoted JavaScript literal, so it must not contain a
        ' double quote.
        s.Append("        document.getElementById(""uploadResponseMessage"").innerHTML=""" + HintUploading + "..."";")
        s.Append(ControlChars.CrLf)
        s.Append("        new dialog().hide();")
        s.Append(ControlChars.CrLf)
        s.Append("        return true;")
        s.Append(ControlChars.CrLf)
        s.Append("    }")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        s.Append("//-->")
        s.Append("</script>")
        s.Append(ControlChars.CrLf)
        Return s.ToString

    End Function

End Class


''' <summary>
''' Renders a toggle link and a hidden list of clickable tags. Clicking a tag calls AddTag from the
''' registered startup script, which appends the tag and the separator to the input whose id is
''' TagsField.
''' </summary>
Public Class TagsInputPannel
    Inherits WebControl
    Implements INamingContainer

    ''' <summary>
    ''' The default is literal sample text; Render splits whatever is set here on Separator.
    ''' </summary>
    Private _tags As String = "Tag1,Tag2,Tag3,..."
    ''' <summary>
    ''' In Render each character of Separator splits separately, but AddTag appends the whole
    ''' string. With ";," the input "a;b,c" yields three tags, and clicking "a" appends "a;,".
    ''' </summary>
    Private _separator As String = ","
    ''' <summary>
    ''' The client id of an input that must exist on the page; AddTag reads and writes its value by
    ''' this exact id.
    ''' </summary>
    Private _tagsField As String = "edtTag"
    Private _hintDisplayTags As String = "Display Used Tags"

    Public Property Tags() As String
        Get
            Return _tags
        End Get
        Set(ByVal Value As String)
            _tags = Value
        End Set
    End Property

    Public Property Separator() As String
        Get
            Return _separator
        End Get
        Set(ByVal Value As String)
            _separator = Value
        End Set
    End Property

    Public Property TagsField() As String
        Get
            Return _tagsField
        End Get
        Set(ByVal Value As String)
            _tagsField = Value
        End Set
    End Property

    Public Property HintDisplayTags() As String
        Get
            Return _hintDisplayTags
        End Get
        Set(ByVal Value As String)
            _hintDisplayTags = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Consecutive separators produce empty entries, which the loop skips: "a,,b" splits into
        ' "a", "", "b", and only a and b are rendered.
        Dim tagList() As String = Tags.Split(Separator.ToCharArray)
        Dim s As New StringBuilder

        ' The span toggles ulTag between block and none; the list starts hidden.
        s.Append("<span style=""CURSOR:pointer"" onclick=""if(document.getElementById('ulTag').style.display=='none')")
        s.Append("{document.getElementById('ulTag').style.display='block';}else{document.getElementById('ulTag').style.display='none'};"">")
        s.Append(HintDisplayTags)
        s.Append("&gt;&gt;")
        s.Append("</span>")
        s.Append(ControlChars.CrLf)

        s.Append("<ul id=""ulTag"" style=""DISPLAY:none"">")
        s.Append(ControlChars.CrLf)
        For Each tag As String In tagList
            If Not IsNothing(tag) AndAlso tag <> "" Then
                ' The tag is used twice: escaped by EncodeJsString as the AddTag argument inside
                ' the single-quoted onclick, and HTML-encoded as the visible text.
                s.Append("<span style='cursor:pointer;' onclick='AddTag(""" + EncodeJsString(tag) + """)' />" + Page.Server.HtmlEncode(tag) + "&nbsp;&nbsp;</span>")
                s.Append(ControlChars.CrLf)
            End If
        Next
        s.Append("</ul>")
        s.Append(ControlChars.CrLf)

        writer.Write(s.ToString)
    End Sub

    Private Shared Function EncodeJsString(ByVal value As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In value
            If (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "0"c AndAlso c <= "9"c) Then
                sb.Append(c)
            Else
                sb.Append("\u")
                sb.Append(Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Registered as a startup script under a fixed key, so one copy serves the page, and the first
    ''' instance to pre-render sets TagsField and Separator. AddTag runs only on click, after the
    ''' page has loaded.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        Dim key As String = "TagsInputPannelSupportScript"
        If Not Me.Page.IsStartupScriptRegistered(key) Then
            Dim script As String = getScriptBlock()
            Me.Page.RegisterStartupScript(key, script)
        End If
        MyBase.OnPreRender(e)
    End Sub

    ''' <summary>
    ''' Builds AddTag. It reads the field, forms tag plus separator, and appends that only if
    ''' indexOf cannot find it. With the field at "red," and the tag "blue", the result is
    ''' "red,blue,". The test is a plain substring match against the whole field text.
    ''' </summary>
    Private Function getScriptBlock() As String
        Dim s As StringBuilder = New StringBuilder
        s.Append("	<script language=javascript>")
        s.Append(ControlChars.CrLf)
        s.Append("	<!--")
        s.Append(ControlChars.CrLf)
        s.Append("	function AddTag(i) {")
        s.Append(ControlChars.CrLf)
        ' TagsField and Separator go into double-quoted JavaScript literals without escaping, so
        ' neither may contain a double quote.
        s.Append("		var strKey=document.getElementById(""" + TagsField + """).value;")
        s.Append(ControlChars.CrLf)
        s.Append("		var strNow = i + """ + Separator + """; ")
        s.Append(ControlChars.CrLf)
        s.Append("")
        s.Append(ControlChars.CrLf)
        s.Append("		if(strKey.indexOf(strNow)==-1){")
        s.Append(ControlChars.CrLf)
        s.Append("			strKey=strKey+strNow;")
        s.Append(ControlChars.CrLf)
        s.Append("		}")
        s.Append(ControlChars.CrLf)
        s.Append("		document.getElementById(""" + TagsField + """).value=strKey;")
        s.Append(ControlChars.CrLf)
        s.Append("	}")
        s.Append(ControlChars.CrLf)
        s.Append("//-->")
        s.Append(ControlChars.CrLf)
        s.Append("</script>")
        s.Append(ControlChars.CrLf)
        Return s.ToString
    End Function

End Class

Imports System.Text.RegularExpressions

''' <summary>
''' Converts bracket markup into HTML with regular expressions and handles character-level escaping
''' and clean-up. It has two entry points: HandleComment for short user text and HandleArticle for
''' full posts. Each feature runs only when its enable flag is true and the bracket token for it
''' appears in the para string passed down.
''' </summary>
Public Class RegexUbbHtmlHandler
    Inherits UbbHtmlHandlerBase
    ''' <summary>
    ''' Default link or caption texts placed into generated HTML: the media toggle link, the quote
    ''' heading and the download link. The three-argument constructor replaces all three.
    ''' </summary>
    Private _hintMessagePlayPauseMedia As String = "Play/Pause Media"
    Private _hintMessageQuoteFrom As String = "Quote From"
    Private _hintMessageClick2Download As String = "Click To Download"

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets all three hint texts at once. The parameterless constructor keeps the defaults above.
    ''' </summary>
    Public Sub New(ByVal strHintMsgPlayPauseMedia As String, ByVal strHintMsgQuoteFrom As String, ByVal strHintMsgClick2Download As String)
        Me._hintMessagePlayPauseMedia = strHintMsgPlayPauseMedia
        Me._hintMessageQuoteFrom = strHintMsgQuoteFrom
        Me._hintMessageClick2Download = strHintMsgClick2Download
    End Sub

    Public Property HintMessagePlayPauseMedia() As String
        Get
            Return Me._hintMessagePlayPauseMedia
        End Get
        Set(ByVal value As String)
            Me._hintMessagePlayPauseMedia = value
        End Set
    End Property
    Public Property HintMessageQuoteFrom() As String
        Get
            Return Me._hintMessageQuoteFrom
        End Get
        Set(ByVal value As String)
            Me._hintMessageQuoteFrom = value
        End Set
    End Property
    Public Property HintMessageClick2Download() As String
        Get
            Return Me._hintMessageClick2Download
        End Get
        Set(ByVal value As String)
            Me._hintMessageClick2Download = value
        End Set
    End Property

    ''' <summary>
    ''' Comment pipeline. Raw &lt;, &gt; and " in the user's text are escaped before any markup is
    ''' expanded, so only tags built by UbbCode survive as HTML. For example, "&lt;b&gt;[B]x[/B]"
    ''' becomes "&amp;lt;b&amp;gt;&lt;b&gt;x&lt;/b&gt;". Line breaks are then turned into
    ''' &lt;br/&gt;, and "&lt;a " gets rel="nofollow" when that setting is on.
    ''' </summary>
    Public Overrides Function HandleComment(ByVal strContent As String) As String
        Return HandleHtml(UbbCode(HandleHtml(strContent, "[<][>][""]"), "[font][face]"), "[enter][nofollow]")
    End Function

    ''' <summary>
    ''' Article pipeline. Nothing is escaped first, so any HTML already in the article passes
    ''' through. After the markup is expanded, HandleHtml turns the numeric entities back into
    ''' katakana, turns line breaks into &lt;br/&gt; (except after block tags), and makes relative
    ''' "upload/" paths absolute.
    ''' </summary>
    Public Overrides Function HandleArticle(ByVal strContent As String) As String
        Return HandleHtml(UbbCode(strContent, "[face][link][autolink][font][code][image][typeset][media][flash][key][upload]"), "[html-japan][vbCrlf][upload]")
    End Function

    ''' <summary>
    ''' para is a list of bracket tokens found by substring search, so the order of tokens in it
    ''' does not matter. The sections always run in the fixed order of this method. The keyword pass
    ''' comes last so that it can see, and skip, every tag made before it. A Nothing input returns
    ''' "".
    ''' </summary>
    Protected Function UbbCode(ByVal strContent As String, ByVal para As String) As String
        UbbCode = ""
        If strContent Is Nothing Then
            UbbCode = ""
            Exit Function
        End If
        ' One wrapper is reused for every pattern. IgnoreCase is set before the first Pattern
        ' assignment, so each pattern compiles case-insensitively and [url] matches as well as
        ' [URL].
        Dim objRegExp As New RegExp
        objRegExp.IgnoreCase = True

        If UbbLinkEnable And InStr(para, "[link]") > 0 Then
            ' [URL] with an explicit http, https or ftp scheme runs first and turns into a link.
            ' \S+? keeps the address to a single token with no spaces.
            objRegExp.Pattern = "(\[URL\])((http:|https:|ftp:)\/\/\S+?)(\[\/URL\])"
            strContent = objRegExp.Replace(strContent, "<a href=""$2"" target=""_blank"">$2</a>")
            objRegExp.Pattern = "(\[URL\])(.+?)(\[\/URL\])"
            strContent = objRegExp.Replace(strContent, "<a href=""http://$2"" target=""_blank"">$2</a>")
            ' Named link with a scheme. The link text is .+?, so it may hold spaces but cannot
            ' cross a line break.
            objRegExp.Pattern = "(\[URL=)((http:|https:|ftp:)\/\/\S+?)(\])(.+?)(\[\/URL\])"
            strContent = objRegExp.Replace(strContent, "<a href=""$2"" target=""_blank"">$5</a>")
            objRegExp.Pattern = "(\[URL=)(\S+?)(\])(\S+?)(\[\/URL\])"
            strContent = objRegExp.Replace(strContent, "<a href=""http://$2"" target=""_blank"">$4</a>")

            ' An address only needs non-space text around an @. The named form below also opens in
            ' a new window.
            objRegExp.Pattern = "(\[EMAIL\])(\S+\@\S+?)(\[\/EMAIL\])"
            strContent = objRegExp.Replace(strContent, "<a href=""mailto:$2"" >$2</a>")
            objRegExp.Pattern = "(\[EMAIL=)(\S+\@\S+?)(\])(.+?)(\[\/EMAIL\])"
            strContent = objRegExp.Replace(strContent, "<a href=""mailto:$2"" target=""_blank"">$4</a>")
        End If

        If UbbFontEnable And InStr(para, "[font]") > 0 Then
            objRegExp.Pattern = "(\[I\])([\u0000-\uffff]+?)(\[\/I\])"
            strContent = objRegExp.Replace(strContent, "<i>$2</i>")
            objRegExp.Pattern = "(\[B\])([\u0000-\uffff]+?)(\[\/B\])"
            strContent = objRegExp.Replace(strContent, "<b>$2</b>")
            objRegExp.Pattern = "(\[U\])([\u0000-\uffff]+?)(\[\/U\])"
            strContent = objRegExp.Replace(strContent, "<u>$2</u>")
            objRegExp.Pattern = "(\[S\])([\u0000-\uffff]+?)(\[\/S\])"
            strContent = objRegExp.Replace(strContent, "<s>$2</s>")

            ' A CRLF is put before the closing div, so quoted text ends on its own line when the
            ' output is shown as source or passed on through line-break handling.
            objRegExp.Pattern = "(\[QUOTE\])([\u0000-\uffff]+?)(\[\/QUOTE\])"
            strContent = objRegExp.Replace(strContent, "<div class=""quote"">$2" & Chr(13) & Chr(10) & "</div>")
            ' The quoted name after "=" is .+? and must sit on the same line as the opening tag.
            ' The body may span lines and is put under the hint heading.
            objRegExp.Pattern = "(\[QUOTE=)(.+?)(\])([\u0000-\uffff]+?)(\[\/QUOTE\])"
            strContent = objRegExp.Replace(strContent, "<div class=""quote quote2""><div class=""quote-title"">" & HintMessageQuoteFrom & " $2</div>$4" & Chr(13) & Chr(10) & "</div>")

        End If
        If UbbCodeEnable And InStr(para, "[code]") > 0 Then
            strContent = Replace(strContent, Chr(10), "")
            objRegExp.Pattern = "(\[CODE_LITE\])(.+?)(\[\/CODE_LITE\])"
            ' MatchCollection keeps its own regex and the string as it was at this call. Changing
            ' the pattern or strContent inside the loop therefore does not affect which matches
            ' are visited.
            Dim objMatches As MatchCollection = objRegExp.Execute(strContent)
            For Each objMatch As Match In objMatches
                Dim strCode As String = objMatch.Value
                ' Whole match, tags included, is escaped and spaces and tabs are made
                ' non-breaking. The tags hold no characters that escaping changes, so the pattern
                ' below still finds them.
                strCode = HandleHtml(strCode, "[<][>][space][vbTab]")
                strCode = Replace(strCode, Chr(13), "<br/>")
                ' Optional <br/> drops a line break that directly follows the opening tag, so the
                ' paragraph does not start with a blank line.
                objRegExp.Pattern = "(\[CODE_LITE\](<br\/>)?)(.+?)(\[\/CODE_LITE\])"
                strCode = objRegExp.Replace(strCode, "<p class=""code"">$3</p>")
                ' Literal replace hits every identical copy of the block at once. Later identical
                ' matches then find nothing left to replace.
                strContent = Replace(strContent, objMatch.Value, strCode)
            Next
            objMatches = Nothing

            ' Same pass as above, but the block goes into a textarea, where line breaks must stay
            ' real characters rather than <br/>.
            objRegExp.Pattern = "(\[CODE\])(.+?)(\[\/CODE\])"
            objMatches = objRegExp.Execute(strContent)
            For Each objMatch As Match In objMatches
                Dim strCode As String = objMatch.Value
                strCode = HandleHtml(strCode, "[<][>][space][vbTab]")
                ' The four control characters stand in for each CR inside the code, so the next
                ' step, which doubles CR into CRLF, does not touch them.
                strCode = Replace(strCode, Chr(13), Chr(8) & Chr(11) & Chr(9) & Chr(12))  '(safari)替换为垂直字符,以避免Safari的bug
                objRegExp.Pattern = "(\[CODE\])(.+?)(\[\/CODE\])"
                strCode = objRegExp.Replace(strCode, "<textarea class=""code"" rows=""10"" cols=""50"">$2</textarea>")
                strContent = Replace(strContent, objMatch.Value, strCode)
            Next
            objMatches = Nothing

            strContent = Replace(strContent, Chr(13), Chr(13) & Chr(10))
            strContent = Replace(strContent, Chr(8) & Chr(11) & Chr(9) & Chr(12), Chr(13))  'safari
        End If
        If UbbEmotionFaceEnable And InStr(para, "[face]") > 0 Then
            ' Inner text is used as the file name under image/face/ and as the title and alt text.
            ' Width and height both come from the face size setting.
            objRegExp.Pattern = "(\[F\])(.+?)(\[\/F\])"
            strContent = objRegExp.Replace(strContent, "<img src=""" & AbsoluteWebSiteUrl & "image/face/$2.gif"" style=""padding:2px;border:0;"" height=""" & UbbEmotionFaceSize & """ width=""" & UbbEmotionFaceSize & """ title=""$2"" alt=""$2"" />")
        End If
        If UbbUploadEnable And InStr(para, "[upload]") > 0 Then
            ' Only a run of digits is accepted as the id. The tag has no closing form and becomes
            ' a download link whose text is the hint message.
            objRegExp.Pattern = "(?:\[UPLOAD=)([0-9]+)(?:\])"
            strContent = objRegExp.Replace(strContent, "<a href=""" & AbsoluteWebSiteUrl & "Down.aspx?id=$1"" target=""_blank"">" & HintMessageClick2Download & "</a>")
        End If
        If UbbImageEnable And InStr(para, "[image]") > 0 Then
            ' Forms run from most to least specific, and the order matters. For
            ' [IMG=400,300,Logo]a.png[/IMG] this pattern gives width 400, height 300 and alt
            ' "Logo". If the two-value pattern ran first, it would match with width 400 and alt
            ' "300,Logo".
            objRegExp.Pattern = "(\[IMG=)([0-9]*),([0-9]*),([^\n\[]*)(\])(.+?)(\[\/IMG\])"
            strContent = objRegExp.Replace(strContent, "<img src=""$6"" alt=""$4"" title=""$4"" width=""$2"" height=""$3"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG=)([0-9]*),([^\n\[]*)(\])(.+?)(\[\/IMG\])"
            strContent = objRegExp.Replace(strContent, "<img src=""$5"" alt=""$3"" title=""$3"" width=""$2"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG=)([0-9]*)(\])(.+?)(\[\/IMG\])"
            strContent = objRegExp.Replace(strContent, "<img src=""$4"" alt="""" title="""" width=""$2"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG\])(.+?)(\[\/IMG\])"
            strContent = objRegExp.Replace(strContent, "<img src=""$2"" alt="""" title="""" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")

            ' Same four-step fallback as [IMG], with left float class and style added.
            objRegExp.Pattern = "(\[IMG_LEFT=)([0-9]*),([0-9]*),([^\n\[]*)(\])(.+?)(\[\/IMG_LEFT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-left"" style=""float:left"" src=""$6"" alt=""$4"" title=""$4"" width=""$2"" height=""$3"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG_LEFT=)([0-9]*),([^\n\[]*)(\])(.+?)(\[\/IMG_LEFT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-left"" style=""float:left"" src=""$5"" alt=""$3"" title=""$3"" width=""$2"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG_LEFT=)([0-9]*)(\])(.+?)(\[\/IMG_LEFT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-left"" style=""float:left"" src=""$4"" alt="""" title="""" width=""$2"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG_LEFT\])(.+?)(\[\/IMG_LEFT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-left"" style=""float:left"" src=""$2"" alt="""" title="""" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            ' Same four-step fallback, floated right.
            objRegExp.Pattern = "(\[IMG_RIGHT=)([0-9]*),([0-9]*),([^\n\[]*)(\])(.+?)(\[\/IMG_RIGHT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-right"" style=""float:right"" src=""$6"" alt=""$4"" title=""$4"" width=""$2"" height=""$3"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG_RIGHT=)([0-9]*),([^\n\[]*)(\])(.+?)(\[\/IMG_RIGHT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-right"" style=""float:right"" src=""$5"" alt=""$3"" title=""$3"" width=""$2"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG_RIGHT=)([0-9]*)(\])(.+?)(\[\/IMG_RIGHT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-right"" style=""float:right"" src=""$4"" alt="""" title="""" width=""$2"" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
            objRegExp.Pattern = "(\[IMG_RIGHT\])(.+?)(\[\/IMG_RIGHT\])"
            strContent = objRegExp.Replace(strContent, "<img class=""float-right"" style=""float:right"" src=""$2"" alt="""" title="""" onload=""resizeimg(this);"" onmouseover=""overimg(this);"" onmouseout=""outimg(this);"" " & " onclick=""openimg(this);""" & "/>")
        End If
        If UbbFlashEnable And InStr(para, "[flash]") > 0 Then
            ' Width and height are digit runs, and the play value is letters only, copied into
            ' both the param and the embed attribute.
            objRegExp.Pattern = "(\[FLASH=)([0-9]*),([0-9]*),([a-zA-Z]*)(\])(.+?)(\[\/FLASH\])"
            strContent = objRegExp.Replace(strContent, "<object classid=""clsid:D27CDB6E-AE6D-11cf-96B8-444553540000"" codebase=""http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,29,0"" width=""$2"" height=""$3""><param name=""movie"" value=""$6""><param name=""quality"" value=""high""><param name=""play"" value=""$4""><embed src=""$6"" quality=""high"" pluginspage=""http://www.macromedia.com/go/getflashplayer"" type=""application/x-shockwave-flash"" width=""$2"" height=""$3"" play=""$4""></embed></object>")
        End If
        If UbbTypesetEnable And InStr(para, "[typeset]") > 0 Then
            ' Alignment tags may span lines. The left tag is matched under the spelling ALIGN-LELT
            ' exactly as written.
            objRegExp.Pattern = "(\[ALIGN-CENTER\])([\u0000-\uffff]+?)(\[\/ALIGN-CENTER\])"
            strContent = objRegExp.Replace(strContent, "<div style=""margin:10px 0 10px 0;text-align:center;"">$2</div>")
            objRegExp.Pattern = "(\[ALIGN-LELT\])([\u0000-\uffff]+?)(\[\/ALIGN-LELT\])"
            strContent = objRegExp.Replace(strContent, "<div style=""margin:10px 0 10px 0;text-align:left;"">$2</div>")
            objRegExp.Pattern = "(\[ALIGN-RIGHT\])([\u0000-\uffff]+?)(\[\/ALIGN-RIGHT\])"
            strContent = objRegExp.Replace(strContent, "<div style=""margin:10px 0 10px 0;text-align:right;"">$2</div>")
            ' ? allows at most one character between [HR] and [/HR]. That character is dropped and
            ' a longer body is not matched.
            objRegExp.Pattern = "(\[HR\])([\u0000-\uffff]?)(\[\/HR\])"
            strContent = objRegExp.Replace(strContent, "<hr/>")
            ' Face name may hold only letters and spaces, size only digits 1 to 7, and color only
            ' #, digits and letters, so each attribute value is limited to those characters.
            objRegExp.Pattern = "(\[FONT-FACE=)([a-zA-Z\x20]*)(\])([\u0000-\uffff]+?)(\[\/FONT-FACE\])"
            strContent = objRegExp.Replace(strContent, "<font face=""$2"">$4</font>")
            objRegExp.Pattern = "(\[FONT-SIZE=)([1-7]*)(\])([\u0000-\uffff]+?)(\[\/FONT-SIZE\])"
            strContent = objRegExp.Replace(strContent, "<font size=""$2"">$4</font>")
            objRegExp.Pattern = "(\[FONT-COLOR=)([#0-9a-zA-Z]*)(\])([\u0000-\uffff]+?)(\[\/FONT-COLOR\])"
            strContent = objRegExp.Replace(strContent, "<font color=""$2"">$4</font>")
        End If
        If UbbMediaEnable And InStr(para, "[media]") > 0 Then
            ' WMA and RA players have a fixed size, while the WMV, RM and QT forms take
            ' width,height,autostart from the tag.
            objRegExp.Pattern = "(\[WMA=)([a-zA-Z]*)(\])(.+?)(\[\/WMA\])"
            strContent = objRegExp.Replace(strContent, "<object classid=""clsid:22D6F312-B0F6-11D0-94AB-0080C74C7E95"" height=""45"" width=""350""><param name=""ShowStatusBar"" value=""-1""><param name=""AutoStart"" value=""$2""><param name=""Filename"" value=""$4""><embed type=""application/x-mplayer2"" pluginspage=""http://www.microsoft.com/Windows/MediaPlayer/"" src=""$4"" autostart=""true"" width=""350"" height=""45""></embed></object>")
            objRegExp.Pattern = "(\[WMV=)([0-9]*),([0-9]*),([a-zA-Z]*)(\])(.+?)(\[\/WMV\])"
            strContent = objRegExp.Replace(strContent, "<object classid=""clsid:22D6F312-B0F6-11D0-94AB-0080C74C7E95""  width=""$2"" height=""$3""><param name=""ShowStatusBar"" value=""-1""><param name=""AutoStart"" value=""$4""><param name=""Filename"" value=""$6""><embed type=""application/x-mplayer2"" pluginspage=""http://www.microsoft.com/Windows/MediaPlayer/"" src=""$6"" autostart=""$4""></embed></object>")
            objRegExp.Pattern = "(\[RM=)([0-9]*),([0-9]*),([a-zA-Z]*)(\])(.+?)(\[\/RM\])"
            strContent = objRegExp.Replace(strContent, "<object classid=""clsid:CFCDAA03-8BE4-11CF-B84B-0020AFBBCCFA"" width=""$2"" height=""$3""><param name=""src"" value=""$6""><param name=""controls"" value=""imagewindow""><param name=""console"" value=""one""><param name=""AutoStart"" value=""$4""><embed src=""$6"" type=""audio/x-pn-realaudio-plugin"" width=""$2"" height=""$3"" nojava=""true"" controls=""imagewindow,ControlPanel,StatusBar"" console=""one"" autostart=""$4""></object>")
            objRegExp.Pattern = "(\[RA=)([a-zA-Z]*)(\])(.+?)(\[\/RA\])"
            strContent = objRegExp.Replace(strContent, "<object classid=""clsid:CFCDAA03-8BE4-11CF-B84B-0020AFBBCCFA"" width=""350"" height=""36""><param name=""src"" value=""$4""><param name=""controls"" value=""ControlPanel""><param name=""console"" value=""one""><param name=""AutoStart"" value=""$2""><embed src=""$4"" type=""audio/x-pn-realaudio-plugin"" nojava=""true"" controls=""ControlPanel,StatusBar"" console=""one"" autostart=""$2"" width=""350"" height=""36""></object>")
            objRegExp.Pattern = "(\[QT=)([0-9]*),([0-9]*),([a-zA-Z]*)(\])(.+?)(\[\/QT\])"
            strContent = objRegExp.Replace(strContent, "<object classid=""clsid:02BF25D5-8C17-4B23-BC80-D3488ABDDC6B"" codebase=""http://www.apple.com/qtactivex/qtplugin.cab"" width=""$2"" height=""$3"" ><param name=""src"" value=""$6"" ><param name=""autoplay"" value=""$4"" ><embed  src=""qtmimetype.pntg"" type=""image/x-macpaint"" pluginspage=""http://www.apple.com/quicktime/download"" qtsrc=""$6"" width=""$2"" height=""$3"" autoplay=""$4"" ></embed></object>")
            ' Typed form with type,width,height. The click handler receives the link's next
            ' sibling, the empty media-object div, as the target.
            objRegExp.Pattern = "(\[MEDIA=)([a-zA-Z]*),([0-9]*),([0-9]*)(\])(.+?)(\[\/MEDIA\])"
            strContent = objRegExp.Replace(strContent, "<div class=""media""><a href="""" onclick=""javascript:ShowMedia(this.nextSibling,'$6','$2',$3,$4);return(false);"">" & HintMessagePlayPauseMedia & "</a><div class=""media-object""></div></div>")
            ' Untyped forms pass 'AUTO' as the type. The bare [MEDIA] form also falls back to 400
            ' by 300.
            objRegExp.Pattern = "(\[MEDIA=)([0-9]*),([0-9]*)(\])(.+?)(\[\/MEDIA\])"
            strContent = objRegExp.Replace(strContent, "<div class=""media""><a href="""" onclick=""javascript:ShowMedia(this.nextSibling,'$5','AUTO',$2,$3);return(false);"">" & HintMessagePlayPauseMedia & "</a><div class=""media-object""></div></div>")
            objRegExp.Pattern = "(\[MEDIA\])(.+?)(\[\/MEDIA\])"
            strContent = objRegExp.Replace(strContent, "<div class=""media""><a href="""" onclick=""javascript:ShowMedia(this.nextSibling,'$2','AUTO',400,300);return(false);"">" & HintMessagePlayPauseMedia & "</a><div class=""media-object""></div></div>")
        End If
        If UbbAutoLinkEnable And InStr(para, "[autolink]") > 0 Then
            ' Only a line that is wholly a URL is linked. Multiline is never set, so ^ and $
            ' anchor to the whole string and the pattern relies on the surrounding line breaks.
            ' [^<>...] stops existing tags from being re-linked.
            objRegExp.Pattern = "(^|\r\n|\n)((http|https|ftp|mailto|gopher|news|telnet|mms|rtsp|ed2k|tencent|nfcall|dic|pig2pig|callto|exeem|ymsgr|thunder|p4p|pplive|synacast|ppstream|feed|wangwang|qqtv|rssfeed|msnim|chrome|file|ppg):{1}\/{0,2}[^<>\f\n\r\t\v]+?)(\r\n|\n|$)"
            strContent = objRegExp.Replace(strContent, vbCrLf & "<a href=""$2""  target=""_blank"">$2</a>" & vbCrLf)
            ' Second identical pass. Each match in the first pass consumes its trailing line
            ' break, so a URL on the very next line has no leading break and is skipped. The CRLF
            ' written by the replacement now gives it one, so this pass catches it.
            objRegExp.Pattern = "(^|\r\n|\n)((http|https|ftp|mailto|gopher|news|telnet|mms|rtsp|ed2k|tencent|nfcall|dic|pig2pig|callto|exeem|ymsgr|thunder|p4p|pplive|synacast|ppstream|feed|wangwang|qqtv|rssfeed|msnim|chrome|file|ppg):{1}\/{0,2}[^<>\f\n\r\t\v]+?)(\r\n|\n|$)"
            strContent = objRegExp.Replace(strContent, vbCrLf & "<a href=""$2""  target=""_blank"">$2</a>" & vbCrLf)
        End If
        If UbbAutoKeywordEnable And (InStr(para, "[key]") > 0 Or InStr(para, "[keyword]") > 0) Then
            ' Each keyword is handled in list order. Links made for earlier keywords are tags, so
            ' later keywords inside them are protected by the pattern below.
            If Not UbbKeywords Is Nothing Then
                For Each objUbbKey As UbbKeyword In UbbKeywords
                    ' First branch covers text from a "<" through the keyword to a later ">" on
                    ' one line (greedy, so it can span several tags). Second branch covers the
                    ' keyword inside <a ...>...</a>. Regex.Escape makes the word match literally.
                    objRegExp.Pattern = "((<.*)(" & Regex.Escape(objUbbKey.Word) & ")(.*>))|((<a.*)(" & Regex.Escape(objUbbKey.Word) & ")(\/a>))"
                    Dim objMatches As MatchCollection = objRegExp.Execute(strContent)
                    For Each objMatch As Match In objMatches
                        ' Protected spans are swapped for a control-character placeholder so the
                        ' literal replace below cannot reach keywords inside tags.
                        strContent = Replace(strContent, objMatch.Value, Chr(11) & Chr(9) & Chr(11))
                    Next
                    ' This replace is literal and case-sensitive, unlike the case-insensitive
                    ' pattern above, so only exact spellings of the word become links.
                    strContent = Replace(strContent, objUbbKey.Word, "<a href=""" & objUbbKey.Url & """ target=""_blank"">" & objUbbKey.Word & "</a>")
                    For Each objMatch As Match In objMatches
                        ' Start 1 and count 1 restore only the first remaining placeholder each
                        ' time. Matches are in document order, so each span goes back to its
                        ' original place.
                        strContent = Replace(strContent, Chr(11) & Chr(9) & Chr(11), objMatch.Value, 1, 1)
                    Next
                    objMatches = Nothing
                Next
            End If
        End If

        objRegExp = Nothing
        UbbCode = strContent
    End Function
    Protected Function HandleHtml(ByVal source As String, ByVal para As String) As String
        ' Nothing and "" both return "" before any token is checked.
        If IsNothing(source) Or source = "" Then
            HandleHtml = ""
            Exit Function
        End If
        ' & is escaped before the other characters so that the &lt;, &gt; and &quot; made below
        ' are not escaped a second time.
        If InStr(para, "[&]") > 0 Then
            source = Replace(source, "&", "&amp;")
        End If
        If InStr(para, "[<]") > 0 Then
            source = Replace(source, "<", "&lt;")
        End If
        If InStr(para, "[>]") > 0 Then
            source = Replace(source, ">", "&gt;")
        End If
        If InStr(para, "[""]") > 0 Then
            source = Replace(source, """", "&quot;")
        End If
        If InStr(para, "[space]") > 0 Then
            source = Replace(source, " ", "&nbsp;")
        End If
        If InStr(para, "[enter]") > 0 Then
            ' CRLF is replaced before bare LF. Doing LF first would leave a stray CR before each
            ' <br/>.
            source = Replace(source, vbCrLf, "<br/>")
            source = Replace(source, Chr(10), "<br/>")
        End If
        ' Article line-break mode, used only when automatic new lines are enabled.
        If InStr(para, "[vbCrlf]") > 0 And AutoNewLineEnable Then
            Dim objRegExp As New RegExp

            objRegExp.IgnoreCase = True
            ' Matches a block-level opening or closing tag, written on one line, followed by
            ' optional spaces and a line break. Keeping only the tag drops that break, so
            ' "<div>\r\nA\r\nB" becomes "<div>A<br/>B" instead of gaining a <br/> after the div.
            objRegExp.Pattern = "((</?form[^\n<]*>)|(<select[^\n<]*>)|(<textarea[^\n<]*>)|(</?option[^\n<]*>)|(</?dl[^\n<]*>)|(</?dt[^\n<]*>)|(</?dd[^\n<]*>)|(</?th[^\n<]*>)|(</?tr[^\n<]*>)|(</?td[^\n<]*>)|(</?tbody[^\n<]*>)|(</?table[^\n<]*>)|(</?hr[^\n<]*>)|(</?div[^\n<]*>)|(</?ul[^\n<]*>)|(</?li[^\n<]*>)|(</?ol[^\n<]*>)|(</?h1[^\n<]*>)|(</?h2[^\n<]*>)|(</?h3[^\n<]*>)|(</?h4[^\n<]*>)|(</?h5[^\n<]*>)|(</?h6[^\n<]*>)|(</?p[^\n<]*>))(\x20*(\r\n|\n))"
            source = objRegExp.Replace(source, "$1")
            ' Every line break still left, CRLF or LF, becomes <br/>.
            objRegExp.Pattern = "(\r\n|\n)"
            source = objRegExp.Replace(source, "<br/>")

            ' Literal and case-sensitive, so only these exact lower-case forms are removed.
            source = Replace(source, "<html>", "")
            source = Replace(source, "</html>", "")
            source = Replace(source, "<body>", "")
            source = Replace(source, "</body>", "")
        End If

        ' Runs after [space], so each tab becomes two non-breaking spaces that this step writes
        ' directly.
        If InStr(para, "[vbTab]") > 0 Then
            source = Replace(source, Chr(9), "&nbsp;&nbsp;")
        End If
        If InStr(para, "[upload]") > 0 Then
            source = Replace(source, "src=""upload/", "src=""" & AbsoluteWebSiteUrl & "upload/")
            source = Replace(source, "href=""upload/", "href=""" & AbsoluteWebSiteUrl & "upload/")
            source = Replace(source, "value=""upload/", "value=""" & AbsoluteWebSiteUrl & "upload/")
            source = Replace(source, "href=""http://upload/", "href=""" & AbsoluteWebSiteUrl & "upload/")
        End If
        If InStr(para, "[no-asp]") > 0 Then
            ' Escapes ASP-style script delimiters, so these markers show as text.
            source = Replace(source, "<%", "&lt;%")
            source = Replace(source, "%>", "%&gt;")
        End If
        ' Every literal "<a " gets rel="nofollow", including anchors UbbCode made earlier.
        If LinkNofollowEnable And InStr(para, "[nofollow]") > 0 Then
            source = Replace(source, "<a ", "<a rel=""nofollow"" ")
        End If
        ' Strips anything from < up to the next >, leaving plain text.
        If InStr(para, "[nohtml]") > 0 Then
            Dim objRegExp As New RegExp
            objRegExp.IgnoreCase = True
            objRegExp.Pattern = "<[^>]*>"
            source = objRegExp.Replace(source, "")
        End If
        If InStr(para, "[wapnohtml]") > 0 Then
            ' Every br form is turned into CRLF before all tags are stripped, and then back into
            ' <br/>, so line breaks are the only markup left.
            source = Replace(source, "<br/>", vbCrLf)
            source = Replace(source, "<br>", vbCrLf)
            Dim objRegExp As New RegExp
            objRegExp.IgnoreCase = True
            ' Matches br tags with spaces or slashes in any position, such as "< br / >", in any
            ' letter case.
            objRegExp.Pattern = "<(\s)*(/)*(\s)*br(\s)*(/)*(\s)*>"
            source = objRegExp.Replace(source, vbCrLf)
            objRegExp.Pattern = "<[^>]*>"
            source = objRegExp.Replace(source, "")
            ' CRLF used as a pattern matches the literal two characters.
            objRegExp.Pattern = vbCrLf
            source = objRegExp.Replace(source, "<br/>")
        End If
        ' Removes characters that are not allowed in Windows file names, and spaces too.
        If InStr(para, "[filename]") > 0 Then
            source = Replace(source, "/", "")
            source = Replace(source, "\", "")
            source = Replace(source, ":", "")
            source = Replace(source, "?", "")
            source = Replace(source, "*", "")
            source = Replace(source, Chr(34), "")
            source = Replace(source, "<", "")
            source = Replace(source, ">", "")
            source = Replace(source, "|", "")
            source = Replace(source, " ", "")
        End If
        ' Removes regex metacharacters, colon and double quote, so the result can be matched
        ' literally and contains no path or quoting characters.
        If InStr(para, "[normalname]") > 0 Then
            source = Replace(source, "$", "")
            source = Replace(source, "(", "")
            source = Replace(source, ")", "")
            source = Replace(source, "*", "")
            source = Replace(source, "+", "")
            source = Replace(source, ".", "")
            source = Replace(source, "[", "")
            source = Replace(source, "]", "")
            source = Replace(source, "{", "")
            source = Replace(source, "}", "")
            source = Replace(source, "?", "")
            source = Replace(source, "\", "")
            source = Replace(source, "^", "")
            source = Replace(source, "|", "")
            source = Replace(source, ":", "")
            source = Replace(source, Chr(34), "")
        End If
        ' & is escaped first so the entities made for %, < and > stay intact inside a textarea.
        If InStr(para, "[textarea]") > 0 Then
            source = Replace(source, "&", "&amp;")
            source = Replace(source, "%", "&#037;")
            source = Replace(source, "<", "&lt;")
            source = Replace(source, ">", "&gt;")
        End If
        ' Turns the listed katakana into numeric character references. [html-japan] below reverses
        ' the same table. Both need the Japanese entity setting.
        If Japanese2HtmlEntityEnable And InStr(para, "[japan-html]") > 0 Then
            source = Replace(source, "ガ", "&#12460;")
            source = Replace(source, "ギ", "&#12462;")
            source = Replace(source, "ア", "&#12450;")
            source = Replace(source, "ゲ", "&#12466;")
            source = Replace(source, "ゴ", "&#12468;")
            source = Replace(source, "ザ", "&#12470;")
            source = Replace(source, "ジ", "&#12472;")
            source = Replace(source, "ズ", "&#12474;")
            source = Replace(source, "ゼ", "&#12476;")
            source = Replace(source, "ゾ", "&#12478;")
            source = Replace(source, "ダ", "&#12480;")
            source = Replace(source, "ヂ", "&#12482;")
            source = Replace(source, "ヅ", "&#12485;")
            source = Replace(source, "デ", "&#12487;")
            source = Replace(source, "ド", "&#12489;")
            source = Replace(source, "バ", "&#12496;")
            source = Replace(source, "パ", "&#12497;")
            source = Replace(source, "ビ", "&#12499;")
            source = Replace(source, "ピ", "&#12500;")
            source = Replace(source, "ブ", "&#12502;")
            source = Replace(source, "ブ", "&#12502;")
            source = Replace(source, "プ", "&#12503;")
            source = Replace(source, "ベ", "&#12505;")
            source = Replace(source, "ペ", "&#12506;")
            source = Replace(source, "ボ", "&#12508;")
            source = Replace(source, "ポ", "&#12509;")
            source = Replace(source, "ヴ", "&#12532;")
        End If
        ' HandleArticle requests this direction, so stored entities are turned back into the
        ' characters.
        If Japanese2HtmlEntityEnable And InStr(para, "[html-japan]") > 0 Then
            source = Replace(source, "&#12460;", "ガ")
            source = Replace(source, "&#12462;", "ギ")
            source = Replace(source, "&#12450;", "ア")
            source = Replace(source, "&#12466;", "ゲ")
            source = Replace(source, "&#12468;", "ゴ")
            source = Replace(source, "&#12470;", "ザ")
            source = Replace(source, "&#12472;", "ジ")
            source = Replace(source, "&#12474;", "ズ")
            source = Replace(source, "&#12476;", "ゼ")
            source = Replace(source, "&#12478;", "ゾ")
            source = Replace(source, "&#12480;", "ダ")
            source = Replace(source, "&#12482;", "ヂ")
            source = Replace(source, "&#12485;", "ヅ")
            source = Replace(source, "&#12487;", "デ")
            source = Replace(source, "&#12489;", "ド")
            source = Replace(source, "&#12496;", "バ")
            source = Replace(source, "&#12497;", "パ")
            source = Replace(source, "&#12499;", "ビ")
            source = Replace(source, "&#12500;", "ピ")
            source = Replace(source, "&#12502;", "ブ")
            source = Replace(source, "&#12502;", "ブ")
            source = Replace(source, "&#12503;", "プ")
            source = Replace(source, "&#12505;", "ベ")
            source = Replace(source, "&#12506;", "ペ")
            source = Replace(source, "&#12508;", "ボ")
            source = Replace(source, "&#12509;", "ポ")
            source = Replace(source, "&#12532;", "ヴ")
        End If
        ' Full escape with & first, for the same double-escaping reason as above.
        If InStr(para, "[html-format]") > 0 Then
            source = Replace(source, "&", "&amp;")
            source = Replace(source, "<", "&lt;")
            source = Replace(source, ">", "&gt;")
            source = Replace(source, """", "&quot;")
        End If
        HandleHtml = source
    End Function

    ''' <summary>
    ''' Thin wrapper over Regex with a set-flags-then-assign-Pattern style. Pattern must be assigned
    ''' before Execute, Replace or Test, because objRegex is built only then.
    ''' </summary>
    Private Class RegExp
        Private objRegex As Regex
        Private _ignoreCase As Boolean
        Private _multiLine As Boolean
        ''' <summary>
        ''' Options only ever gain flags. Once IgnoreCase or Multiline has been OR'ed in, later
        ''' patterns on the same instance keep it even if the property is set back to False.
        ''' </summary>
        Private options As RegexOptions = RegexOptions.Compiled

        Public Property IgnoreCase() As Boolean
            Get
                Return _ignoreCase
            End Get
            Set(ByVal Value As Boolean)
                _ignoreCase = Value
            End Set
        End Property

        Public Property Multiline() As Boolean
            Get
                Return _multiLine
            End Get
            Set(ByVal Value As Boolean)
                _multiLine = Value
            End Set
        End Property

        ''' <summary>
        ''' Flags are read only at assignment, so IgnoreCase and Multiline must be set before
        ''' Pattern to take effect.
        ''' </summary>
        Public WriteOnly Property Pattern() As String
            Set(ByVal Value As String)

                If IgnoreCase Then
                    options = options Or RegexOptions.IgnoreCase
                End If

                If Multiline Then
                    options = options Or RegexOptions.Multiline
                End If

                ' A new compiled Regex is built on each assignment, and it replaces the previous
                ' one.
                objRegex = New Regex(Value, options)
            End Set
        End Property

        ''' <summary>
        ''' A Nothing input is matched as "".
        ''' </summary>
        Public Function Execute(ByVal input As String) As MatchCollection
            If input Is Nothing Then
                input = ""
            End If

            Return objRegex.Matches(input)
        End Function

        ''' <summary>
        ''' A Nothing input gives Nothing back without running the regex.
        ''' </summary>
        Public Function Replace(ByVal input As String, ByVal replacement As String) As String
            If input Is Nothing Then
                Return Nothing
            End If

            Return objRegex.Replace(input, replacement)
        End Function

        ''' <summary>
        ''' Returns False for Nothing, and otherwise whether the pattern matches anywhere in the
        ''' input.
        ''' </summary>
        Public Function Test(ByVal input As String) As Boolean
            If input Is Nothing Then
                Return False
            End If

            Return objRegex.IsMatch(input)
        End Function
    End Class
End Class

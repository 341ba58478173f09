''' <summary>
''' Handles the admin side of a blog's articles. It saves a posted article with its tags and an
''' optional static HTML page, and deletes an article. It also writes the article management page
''' (filter form, paged result table and batch-edit form) straight into the response. Saving and
''' deleting both load the stored article first and refuse when the current user is neither its
''' author nor holds the "Root" right. Before a save, each tag name is looked up or created so its
''' ID can go into the article's tag string. The second class in the file builds a month calendar
''' table from HTML fragments filled in its constructor, linking each day on which an article is
''' found.
''' </summary>
Public Class PageArticleManager
    Inherits PageHandlerBase

    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub

    '//重新生成最新评论
    Private Function BuildHtmlLatestComments() As Boolean
        Dim bb As New BlogBuilder(BlogContext)
        bb.BuildHtmlLatestComments()

    End Function

    '//发布文章
    Public Function PostArticle(ByVal id As String, ByVal cateID As String, ByVal authorID As String, ByVal level As String, ByVal posttime As String, ByVal title As String, ByVal strTags As String, ByVal strAlias As String, ByVal intro As String, ByVal content As String, ByRef articleId As Integer, ByRef errMessage As String) As Boolean
        Dim flgNewCreate As Boolean
        ' An id other than "0" means an edit: the stored article must load, and the current user
        ' must be its author or hold "Root", else errMessage is set and False returned. An id of
        ' "0" skips the check and creates a new article.
        If id <> "0" Then
            Dim la As New PageArticle(Me.BlogContext)
            If la.LoadInfoByID(CInt(id)) Then
                If (la.AuthorID <> Me.CurrentUser.ID) AndAlso (Not Me.Page.CheckRights("Root")) Then
                    errMessage = Messages.ERROR_MESSAGES(ErrorType.NoRights)
                    Return False
                End If
            Else
                errMessage = Messages.ERROR_MESSAGES(9)
                Return False
            End If
        End If
        ' For an edit the article is loaded again, so stored fields not overwritten below keep
        ' their values. The CInt/CDate conversions throw on non-numeric ids or an unparsable
        ' posttime instead of setting errMessage.
        Dim p As New PageArticle(Me.BlogContext)
        If id <> "0" Then p.LoadInfoByID(CInt(id))
        p.ID = CInt(id)
        p.CateID = CInt(cateID)
        p.AuthorID = CInt(authorID)
        p.Level = CInt(level)
        p.PostTime = CDate(posttime)
        p.Title = title
        p.Alias = strAlias
        p.Intro = intro
        p.Content = content
        Dim strTagsValue As String
        strTagsValue = "" 'tag
        ' Tags are resolved, and new ones created, before the article is posted, so new tags exist
        ' even if posting fails. Each tag ID is wrapped in braces and concatenated: tags with IDs
        ' 3 and 12 give "{3}{12}", no tags give "".
        Dim thePageTags As TTag() = parseSaveTags(strTags, ",")
        If Not thePageTags Is Nothing Then
            Dim xTag As TTag
            For Each xTag In thePageTags
                strTagsValue = strTagsValue + "{" + xTag.ID.ToString + "}"
            Next
        End If
        p.Tag = strTagsValue

        ' With no intro given, one is made from the content: the regex strips every HTML tag, the
        ' text is cut to TB_EXCERPT_MAX characters and "..." is appended, so "<p>Hello world</p>"
        ' with a limit of 5 becomes "Hello...". The "..." is added even when the text is shorter
        ' than the limit.
        If p.Intro = "" Then
            Dim intro2 As String
            intro2 = p.Content
            Dim myRegex As New System.Text.RegularExpressions.Regex("<[^>]*>", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
            intro2 = myRegex.Replace(intro2, "")
            intro2 = Left(intro2, Me.BlogConfig.TB_EXCERPT_MAX) & "..."
            p.Intro = intro2
        End If
        p.Alias = StringHelper.FilterFileName(p.Alias)
        Dim tm As New TagManager
        ' The new-or-existing decision is taken from the ID before p.Post, because p.ID is read
        ' again afterwards for articleId and the tag calls.
        flgNewCreate = CType(IIf(p.ID = 0, True, False), Boolean)
        ' When p.Post returns False the function ends without a Return, so it yields False and
        ' leaves errMessage unchanged.
        If p.Post Then
            articleId = p.ID
            ' A new article gets its tag links saved; an edited one has its links updated to the
            ' current tag list.
            If flgNewCreate Then
                tm.SaveArticleTags(p.ID, p.Title, thePageTags)
            Else
                tm.UpdateArticleTags(p.ID, p.Title, thePageTags)
            End If
            If Me.BlogConfig.BuildRealStaicPage Then
                If p.Build() Then
                    Me.SaveToFile(IO.Path.Combine(Me.BlogPath, "post/" & p.ID.ToString & ".html"), p.Html, "utf-8")
                End If
            End If
            Return True
        End If
    End Function

    '//删除文章
    Public Function DelArticle(ByVal intID As Integer, ByRef errMessage As String) As Boolean
        Dim p As PageArticle
        ' Applies the same ownership rule as PostArticle; p is set only when the rule passes. For
        ' intID 0, p stays Nothing and False is returned with errMessage untouched.
        If intID <> 0 Then
            Dim la As New PageArticle(Me.BlogContext)
            If la.LoadInfoByID(intID) Then
                If (la.AuthorID <> Me.CurrentUser.ID) And (Not Me.Page.CheckRights("Root")) Then
                    errMessage = Messages.ERROR_MESSAGES(ErrorType.NoRights)
                    Return False
                Else
                    p = la
                End If
            Else
                errMessage = Messages.ERROR_MESSAGES(9)
                Return False
            End If
        End If
        If Not p Is Nothing Then
            ' The result of Del is not checked: the latest-comments rebuild runs and True is
            ' returned either way.
            If p.Del() Then
            End If
            Me.BuildHtmlLatestComments()
            Return True
        Else
            Return False
        End If
    End Function

    '// 文章管理函数
    Public Function ExportArticleManageTable(ByVal intPage As Integer, ByVal intCate As Integer, ByVal intLevel As Integer, ByVal strTitle As String, ByVal intCount As Integer) As Boolean
        ' A page below 1 becomes page 1, and a count of zero or less falls back to MANAGE_COUNT.
        If intPage <= 0 Then intPage = 1
        If intCount <= 0 Then intCount = Me.BlogConfig.MANAGE_COUNT

        '搜索条件表单
        Me.Response.Write("<form id=""edit"" method=""post"" enctype=""application/x-www-form-urlencoded"" action=""../ADMIN/Admin.aspx?act=ArticleMng"">")
        ' The filter form posts back to the same admin action. Its inputs are written empty, so
        ' the current filters are not shown in it.
        Me.Response.Write("<p>" & Messages.MSG_INCLUDE & " <input id=""title"" name=""title"" style=""width:50px;"" type=""text"" value="""" /> ")
        Me.Response.Write(Messages.MSG_CATEGORY & " <select class=""edit"" size=""1"" id=""cate"" name=""cate"" style=""width:100px;"" ><option value=""-1"">" & Messages.MSG_ANY & "</option> ")
        Dim catM As New CategoryManager()
        Dim cates As TCategory() = catM.GetOrderedCategories
        Dim i As Integer, flgCanRootAll As Boolean
        Dim aM As ArticleManager
        Dim aArticles As TArticle(), aArticle As TArticle
        Dim aCategory As TCategory

        ' Category options skip Nothing entries; the value -1 stands for any category.
        For Each aCategory In cates
            If Not IsNothing(aCategory) Then
                Me.Response.Write("<option value=""" & aCategory.ID & """ ")
                Me.Response.Write(">" & Server.HtmlEncode(aCategory.Name) & "</option>")
            End If
        Next
        Me.Response.Write("</select> ")
        Me.Response.Write(Messages.MSG_TYPE & " <select class=""edit"" size=""1"" id=""level"" name=""level"" style=""width:80px;"" ><option value=""-1"">" & Messages.MSG_ANY & "</option> ")
        ' Type options start one above LBound, so the first entry of ARTICLE_TYPE_NAMES is never
        ' offered: with indices 0..4, options 1..4 are written.
        For i = LBound(Messages.ARTICLE_TYPE_NAMES) + 1 To UBound(Messages.ARTICLE_TYPE_NAMES)
            Me.Response.Write("<option value=""" & i & """ ")
            Me.Response.Write(">" & Messages.ARTICLE_TYPE_NAMES(i) & "</option>")
        Next
        Me.Response.Write("</select> ")
        Me.Response.Write(Messages.MSG_SHOW & " <input id=""count"" name=""count"" style=""width:20px;"" type=""text"" value="""" />" & Messages.MSG_ITEM & " ")
        Me.Response.Write("<INPUT TYPE=""submit"" value=""" & Messages.MSG_POST & """>")
        Me.Response.Write("</p></form>")
        ' Holding "Root" is passed to GetManagedArticles together with the current user's ID when
        ' selecting the rows to list.
        flgCanRootAll = Me.Page.CheckRights("Root")


        '//搜索结果
        Dim intTotalPageCount As Integer
        ' The title filter arrives escaped and is unescaped before the query; the pager links
        ' below escape it again with Escape.
        If Not IsNothing(strTitle) Then strTitle = Unescape(strTitle)
        ' The second form sends the checked selAnnounce IDs, with the batch settings written after
        ' the table, to Cmd.aspx?act=MutiArticle.
        Me.Response.Write("<form id=""edit2"" method=""post"" enctype=""application/x-www-form-urlencoded"" action=""" & Me.Page.BlogRootUrl & "Cmd.aspx?act=MutiArticle"">")
        '//append table header
        Me.Response.Write("<table border=""1"" width=""100%"" cellspacing=""1"" cellpadding=""1"" style=""behavior:url(" & Me.Page.BlogRootUrl & "SCRIPT/sort.htc);"">")
        ' The header checkbox sets or clears every checkbox named selAnnounce in the page.
        Me.Response.Write("<THEAD><tr align=""center""><td>" & Messages.MSG_ID & "</td><td>" & Messages.MSG_CATEGORY & "</td><td>" & Messages.MSG_USER & "</td><td>" & Messages.MSG_TYPE & "</td><td>" & Messages.MSG_TIME & "</td><td>" & Messages.MSG_TITLE & "</td><td></td><td><INPUT TYPE=""checkbox"" name=""selAll"" id=""name=""selAll""""" & " onclick=""if(this.checked==true){for (var i=0;i<document.getElementsByName('selAnnounce').length;i++) document.getElementsByName('selAnnounce')[i].checked=true;}else{for (var i=0;i<document.getElementsByName('selAnnounce').length;i++) document.getElementsByName('selAnnounce')[i].checked=false;}"">" & "</td></tr></THEAD><TBODY>")
        aM = New ArticleManager()
        ' intTotalPageCount is set only through this call and bounds the pager loop; if it stays
        ' 0, no page links are written.
        aArticles = aM.GetManagedArticles(flgCanRootAll, Me.CurrentUser.ID.ToString, intCate, intLevel, strTitle, intPage, intCount, intTotalPageCount)
        If Not IsNothing(aArticles) AndAlso aArticles.Length > 0 Then
            For Each aArticle In aArticles
                Me.Response.Write("<tr>")
                ' A sticky article (IsTop not 0) gets a highlighted ID cell.
                If aArticle.IsTop <> 0 Then
                    Me.Response.Write("<td  style=""background-color: #FFD0D0"">" & aArticle.ID & "</td>")
                Else
                    Me.Response.Write("<td>" & aArticle.ID & "</td>")
                End If
                ' Category, author and type names are looked up directly by the article's CateID,
                ' AuthorID and Level.
                Me.Response.Write("<td>" & Me.Categories(aArticle.CateID).Name & "</td>")
                Me.Response.Write("<td>" & Me.Users(aArticle.AuthorID).Name & "</td>")
                Me.Response.Write("<td>" & Messages.ARTICLE_TYPE_NAMES(aArticle.Level) & "</td>")
                Me.Response.Write("<td>" & aArticle.PostTime.ToString("yyyy-MM-dd") & "</td>")
                Me.Response.Write("<td><a href=""" & Me.Page.BlogRootUrl & "View.aspx?id=" & aArticle.ID.ToString & """ target=""_blank"">" & Server.HtmlEncode(aArticle.Title) & "</a></td>")
                ' The delete link asks for confirmation in the browser before it opens
                ' Cmd.aspx?act=ArticleDel for that ID.
                Me.Response.Write("<td align=""center""><a href=""" & Me.Page.BlogRootUrl & "Cmd.aspx?act=ArticleEdt&type=WYSIWYG&id=" & CStr(aArticle.ID) & """>[" & Messages.MSG_EDIT_WYSIWYG & "]</a><a href=""" & Me.Page.BlogRootUrl & "Cmd.aspx?act=ArticleEdt&id=" & CStr(aArticle.ID) & """>[" & Messages.MSG_EDIT_NORMAL & "]</a> <a onclick='return window.confirm(""" & Messages.MSG_OK_TO_CONTINUE_OR_CANCEL & """);' href=""" & Me.Page.BlogRootUrl & "Cmd.aspx?act=ArticleDel&id=" & CStr(aArticle.ID) & """>[" & Messages.MSG_DELETE & "]</a></td>")
                Me.Response.Write("<td align=""center""><input type=""checkbox"" id=""selAnnounce"" name=""selAnnounce"" value=""" & aArticle.ID & """ /></td>")
                Me.Response.Write("</tr>")
            Next
        End If
        Me.Response.Write("</TBODY></table>")
        '//显示分页
        Dim pager As String = ""
        ' Writes one link per page from 1 to the total. Each link repeats the request's cate,
        ' level, title, time and count so the filters carry over, and the "%s" in MSG_PAGE_NUMBER
        ' is replaced by the page number.
        For i = 1 To intTotalPageCount
            pager += "<a href='../ADMIN/Admin.aspx?act=ArticleMng&amp;page=" & i & "&cate=" & Server.UrlEncode(Me.Request("cate")) & "&level=" & Server.UrlEncode(Me.Request("level")) & "&title=" & Escape(Me.Request("title")) & "&time=" & Server.UrlEncode(Me.Request("time")) & "&count=" & Server.UrlEncode(Me.Request("count")) & "'>[" & Replace(Messages.MSG_PAGE_NUMBER, "%s", i.ToString) & "]</a> "
        Next
        ' In the batch controls, -1 in the category and type selects means leave the value
        ' unchanged.
        Me.Response.Write("<br>" & Messages.MSG_SET_SELECTED_ITEMS_TO & " " & Messages.MSG_CATEGORY & " <select class=""edit"" size=""1"" id=""edtcate"" name=""edtcate"" style=""width:100px;"" ><option value=""-1"">" & Messages.MSG_NOT_CHANGED & "</option> ")
        For Each aCategory In cates
            If Not IsNothing(aCategory) Then
                Me.Response.Write("<option value=""" & aCategory.ID & """ ")
                Me.Response.Write(">" & Server.HtmlEncode(aCategory.Name) & "</option>")
            End If
        Next
        Me.Response.Write("</select> ")
        Me.Response.Write(Messages.MSG_TYPE & " <select class=""edit"" size=""1"" id=""edtlevel"" name=""edtlevel"" style=""width:80px;"" ><option value=""-1"">" & Messages.MSG_NOT_CHANGED & "</option> ")
        For i = LBound(Messages.ARTICLE_TYPE_NAMES) + 1 To UBound(Messages.ARTICLE_TYPE_NAMES)
            Me.Response.Write("<option value=""" & i & """ ")
            Me.Response.Write(">" & Messages.ARTICLE_TYPE_NAMES(i) & "</option>")
        Next
        Me.Response.Write("</select> ")
        ' The sticky select uses 2 for unchanged, -1 for sticky and 0 for not sticky.
        Me.Response.Write(Messages.MSG_STICKY & " <select class=""edit"" size=""1"" id=""edttop"" name=""edttop"" style=""width:80px;"" ><option value=""2"">" & Messages.MSG_NOT_CHANGED & "</option> ")
        Me.Response.Write("<option value=""-1"">" & Messages.MSG_STICKY & "</option>")
        Me.Response.Write("<option value=""0"">" & Messages.MSG_NOT_STICKY & "</option>")
        Me.Response.Write("</select> ")
        ' Ticking delete disables the three batch selects in the browser, and disabled controls
        ' are not submitted with the form.
        Me.Response.Write("<input type=""checkbox"" id=""edtdelete"" name=""edtdelete"" value=""1"" onclick=""if(this.checked==true){edtlevel.disabled=true;edtcate.disabled=true;edttop.disabled=true;}else{edtlevel.disabled=false;edtcate.disabled=false;edttop.disabled=false;}""/><label for=""edtdelete"">" & Messages.MSG_DELETE & "</label>")
        Me.Response.Write("<INPUT TYPE=""submit"" value=""" & Messages.MSG_POST & """></form>")
        Me.Response.Write("<hr/>")
        ' The pager built earlier is written after the batch form closes.
        Me.Response.Write(Messages.MSG_PAGE & ": " & pager)
        Return True

    End Function

    '分析posttags，返回数据库中已存在的标签以及新建的标签
    Private Function parseSaveTags(ByVal strTag As String, ByVal separator As String) As TTag()
        ' Existing tags are collected in input order; newly created ones are appended after them.
        Dim postTagsByStock As New ArrayList()
        Dim newTags As New ArrayList()

        Dim hasTagInTheStock As Boolean
        Dim aTagInfo As TTag

        Dim tagsPost As String()
        ' The string is trimmed, then split on each character of separator. Blank pieces are
        ' skipped and the others trimmed, so "a, b,,c " yields "a", "b", "c".
        strTag = Trim(strTag)

        '拆分后，遍历操作
        tagsPost = strTag.Split(separator.ToCharArray)
        Dim i As Integer
        For i = 0 To UBound(tagsPost)
            If (Not (tagsPost(i) Is Nothing)) AndAlso tagsPost(i).Trim <> "" Then
                tagsPost(i) = tagsPost(i).Trim
                hasTagInTheStock = False
                ' A name found in the tag store is reused. Otherwise a TTag is created through
                ' TagManager.Post, and it is kept only if the post succeeds.
                aTagInfo = Me.Tags.GetTagInfoByName(tagsPost(i))
                If Not aTagInfo Is Nothing Then
                    postTagsByStock.Add(aTagInfo)
                    hasTagInTheStock = True
                End If
                If Not hasTagInTheStock Then
                    Dim tm As New TagManager
                    Dim bnewTag As New TTag()
                    bnewTag.Name = tagsPost(i)
                    If tm.Post(bnewTag, True) Then
                        newTags.Add(bnewTag)
                    End If
                End If
            End If
        Next
        postTagsByStock.AddRange(newTags)
        ' An empty tag string leads to an empty array rather than Nothing, so PostArticle then
        ' stores "".
        Return CType(postTagsByStock.ToArray(GetType(TTag)), TTag())
    End Function


End Class


''' <summary>
''' Builds one month as an HTML table from fixed fragments. A day is linked when an article is found
''' for it, and the links go to the first article returned for that day.
''' </summary>
Public Class Calendar
    Inherits PageHandlerBase
    Public Function MakeCalendar(ByVal strYearMonth As String) As String
        ' The previous and next months roll the year over: month 12 gives next month 1 of y+1, and
        ' month 1 gives previous month 12 of y-1.
        Dim d As Date = DateTimeHelper.GetMyDateTime(strYearMonth)
        Dim y As Integer = Year(d), m As Integer = Month(d)
        Dim nY As Integer = y, nM As Integer = m + 1
        If m = 12 Then
            nY += 1
            nM = 1
        End If
        Dim pY As Integer = y, pM As Integer = m - 1
        If m = 1 Then
            pY -= 1
            pM = 12
        End If

        ' Weekday counts Sunday as 1 by default, so dayBegin-1 blank cells come before day 1,
        ' matching the Sunday-first header row.
        Dim dayBegin As Integer = Weekday(CDate(y & "-" & m & "-" & "1")) '1号星期几
        Dim dayEndMonth As Integer

        '这月最后一天
        Dim d27 As New Date(y, m, 27)
        Dim dC As Date = d27
        Dim i As Integer


        ' The last day is found by stepping forward from day 27 until the day number stops
        ' matching i. In a 28-day February, the step at i=29 lands on the 1st, giving 28; in a
        ' 31-day month the loop exits at i=32, giving 31.
        For i = 28 To 32
            dC = dC.AddDays(1)
            If dC.Day <> i Then Exit For
        Next
        dayEndMonth = i - 1


        '当是新的一行时，补前面的空白
        Dim indexEndRow As Integer = CInt(Math.Ceiling((dayEndMonth + dayBegin - 1) / 7) * 7)


        ' '// days
        Dim arrDay As Boolean(), arrArticleId As Integer()
        ' Indexed by day of month, 1 to dayEndMonth; index 0 is not used.
        ReDim arrDay(32)
        ReDim arrArticleId(32)
        Dim aM As New ArticleManager
        For i = 1 To dayEndMonth
            Dim articlesDay As TArticle()
            ' Runs one query per day; the ID of the first article returned is what that day links
            ' to.
            articlesDay = aM.QueryDayArticles(y, m, i, 1, True, True, False)
            If Not IsNothing(articlesDay) Then
                If (articlesDay.Length > 0) Then
                    arrDay(i) = True
                    arrArticleId(i) = articlesDay(0).ID
                End If
            End If
        Next


        Dim sb As New System.Text.StringBuilder()
        Dim linkThisMonth As String
        Dim linkLastMonth As String
        Dim linkNextMonth As String
        Dim thisLink As String

        ' The month links carry year-month without zero padding, e.g. "date=2024-3".
        linkLastMonth = Me.Page.BlogRootUrl & "Catalog.aspx?date=" & pY & "-" & pM
        linkNextMonth = Me.Page.BlogRootUrl & "Catalog.aspx?date=" & nY & "-" & nM
        linkThisMonth = Me.Page.BlogRootUrl & "Catalog.aspx?date=" & y & "-" & m

        sb.Append(templateCalendarPrefix.Replace("{{YEAR}}", y.ToString).Replace("{{MONTH}}", m.ToString))
        sb.Append(templatePreviousMonth.Replace("{{LINK}}", linkLastMonth))
        sb.Append(templateCurrentMonth.Replace("{{LINK}}", linkThisMonth).Replace("{{YEAR}}", y.ToString).Replace("{{MONTH}}", m.ToString))
        sb.Append(templateNextMonth.Replace("{{LINK}}", linkNextMonth))
        sb.Append(templateWeekDays)

        Dim dayCount As Integer = 0
        Dim dayCountThisMonth = 1
        ' The cell count is the leading blanks plus the days, rounded up to whole weeks. A 31-day
        ' month starting on Wednesday (dayBegin 4) gives ceil(34/7)*7 = 35 cells.
        For i = 1 To indexEndRow
            ' A row opens at cells 1, 8, 15 and so on, and closes at every multiple of 7.
            If i Mod 7 = 1 Then
                sb.Append(templateLinePrefix)
            End If
            ' A cell shows a day once the dayBegin-1 leading cells are passed and until the last
            ' day. Leading and trailing cells get the empty other-month fragment.
            If dayCount >= dayBegin - 1 And dayCountThisMonth <= dayEndMonth Then
                If arrDay(dayCountThisMonth) Then
                    ' A new PageUrlManager is made for each linked day to turn the article ID into
                    ' its URL.
                    Dim thePageUrlManager As New PageUrlManager(Me.BlogContext)
                    thisLink = thePageUrlManager.GetArticleUrl(arrArticleId(dayCountThisMonth))
                    sb.Append(templateDayLink.Replace("{{LINK}}", thisLink).Replace("{{DAY}}", dayCountThisMonth.ToString()))
                Else
                    sb.Append(templateDayBlank.Replace("{{DAY}}", dayCountThisMonth.ToString()))
                End If
                dayCountThisMonth += 1
            Else
                sb.Append(templateDayOtherMonth)
            End If
            dayCount += 1
            If i Mod 7 = 0 Then
                sb.Append(templateLineSuffix)
            End If
        Next
        sb.Append(templateCalendarSuffix)

        Return sb.ToString

    End Function

    ''' <summary>
    ''' The templates are filled here, so any instance can call MakeCalendar straight away.
    ''' </summary>
    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
        Me.initTemplate()
    End Sub

    Private templateCalendarPrefix, templatePreviousMonth, templateCurrentMonth, templateNextMonth As String
    Private templateWeekDays, templateLinePrefix, templateDayLink, templateDayBlank, templateDayOtherMonth As String
    Private templateLineSuffix, templateCalendarSuffix As String
    ''' <summary>
    ''' The fragments hold the placeholders {{YEAR}}, {{MONTH}}, {{LINK}} and {{DAY}}, which
    ''' MakeCalendar fills with String.Replace. The weekday header begins with Sunday to match the
    ''' Weekday numbering.
    ''' </summary>
    Private Sub initTemplate()
        Me.templateCalendarPrefix = "<div class=""year{{YEAR}} month{{MONTH}}""><table width=""100%"" class=""calendar"">" & vbCrLf
        Me.templatePreviousMonth = "<tr><td colspan=""7"" class=""ym""><a href=""{{LINK}}"">&lt;&lt;</a>  "
        Me.templateCurrentMonth = "<a href=""{{LINK}}"">{{YEAR}}·{{MONTH}}</a>"
        Me.templateNextMonth = "  <a href=""{{LINK}}"">&gt;&gt;</a></td></tr>" & vbCrLf
        Me.templateWeekDays = "<tr><td class=""w"">Sun</td><td class=""w"">Mon</td><td class=""w"">Tue</td><td class=""w"">Wen</td><td class=""w"">Thu</td><td class=""w"">Fri</td><td class=""w"">Sat</td></tr>" & vbCrLf
        Me.templateLinePrefix = "<tr>"
        Me.templateDayLink = "<td class=""daylink""><a class=""l"" href=""{{LINK}}"">{{DAY}}</a></td>"
        Me.templateDayBlank = "<td class=""dayblank"">{{DAY}}</td>"
        Me.templateDayOtherMonth = "<td class=""dayother""></td>"
        Me.templateLineSuffix = "</tr>" & vbCrLf
        Me.templateCalendarSuffix = "</table></div>" & vbCrLf
    End Sub

End Class

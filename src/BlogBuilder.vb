Imports System
Imports System.IO
Imports System.Text
Imports System.Web
imports com.conn.CommonOperations
imports com.galrefen.WSBLog.Message
imports com.galrefen.WSBLog.BlogConfig
imports com.galrefen.WSBLog.DATA
Imports System.Runtime.CompilerServices

Public Class BlogBuilder
	Inherits PageHandlerBase
	Public Sub New(ByVal context As BlogPageContext)
		MyBase.New(context)
	End Sub

	''' <summary>
	''' Created lazily and reused on later calls; stays Nothing until BuildBlogIndex has run.
	''' </summary>
	Private _blogIndex As BlogIndex

	''' <summary>
	''' Collects users, categories, tags, month archive stats and the article total, stamps the
	''' current time and saves the index to CACHE/blogindex.cache; always returns True, and errors
	''' from the managers or Save propagate.
	''' </summary>
	Public Function BuildBlogIndex() As Boolean
		If Me._blogIndex Is Nothing Then
			Me._blogIndex = New BlogIndex
		End If

		Dim _userManager As New UserManager
		Dim userArray As TUser() = _userManager.GetUsers()

		Dim _categoryManager As New CategoryManager
		Dim cateArray As TCategory() = _categoryManager.GetCategories()

		Dim _tagManager As New TagManager
		Dim tagArray As TTag() = _tagManager.GetTags()

		Dim _articleManager As New ArticleManager
		Dim monthStats As String() = _articleManager.GetMonthArchivesStat(-1)	    '按月档案统计
		Dim articleCount As Integer = _articleManager.GetTotalCount

		Me._blogIndex.Archives = monthStats
		Me._blogIndex.Categories = cateArray
		Me._blogIndex.Users = userArray
		Me._blogIndex.Tags = tagArray

		Me._blogIndex.CreateTime = Now()
		Me._blogIndex.TotalArticleCount = articleCount

		Me._blogIndex.Save(System.IO.Path.Combine(Me.BlogPath, "CACHE/blogindex.cache"))
		Return True
	End Function

	'创建最新的前n条评论呢
	Public Function BuildHtmlLatestComments() As Boolean
		' Writes INCLUDE/comments.asp even when no comments come back, so an empty result leaves
		' an empty list file.
		Dim _commentManager As New CommentManager
		Dim commentArray As TComment() = _commentManager.GetOrderedComments(BlogConfig.MSG_COUNT, True)
		Dim CommentContent As String

		Dim CommentHtml As String = ""
		If Not IsNothing(commentArray) Then
			For Each objComment As TComment In commentArray
				CommentContent = objComment.Content
				' Only CRLF pairs are removed, and before the length check, so those line breaks
				' do not count toward the limit.
				CommentContent = Replace(CommentContent, vbCrLf, "")
				' With a limit of 30, a 40-character comment keeps 26 characters plus "..." (29 in
				' all); text at or under the limit is unchanged. The cut is made on raw text,
				' before HTML encoding.
				If Len(CommentContent) > BlogConfig.RECENT_COMMENT_WORD_MAX Then
					CommentContent = Left(CommentContent, BlogConfig.RECENT_COMMENT_WORD_MAX - 4) + "..."
				End If

				' The "#cmt" plus comment ID anchor targets the comment on the article page; the
				' title attribute shows post time and the encoded author.
				CommentHtml += "<li><a href=""" & New PageUrlManager(Me.BlogContext).GetArticleUrl( _
					objComment.LogID) & "#cmt" & CStr(objComment.ID) & """ title=""" & CStr(objComment.PostTime) & _
					" post by " & HttpUtility.HtmlEncode(objComment.Author) & """>" & HttpUtility.HtmlEncode(CommentContent) & "</a></li>"
			Next
		End If
		'save file:INCLUDE/comments.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/comments.asp"), CommentHtml, "utf-8")

		Return True
	End Function

	'创建最新的前n条回应呢
	Public Function BuildHtmlLatestTrackbacks() As Boolean

		Dim _articleManager As New ArticleManager

		Dim objArticle As TArticle

		Dim _trackbackManager As New TrackbackManager
		Dim trackbackArray As TTrackback() = _trackbackManager.GetOrderedTrackbacks(BlogConfig.MSG_COUNT, True)
		Dim tbTitle As String
		Dim TrackbackHtml As String
		If Not IsNothing(trackbackArray) Then
			For Each objTrackback As TTrackback In trackbackArray
				tbTitle = objTrackback.Title
				tbTitle = Replace(tbTitle, vbCrLf, "")
				If Len(tbTitle) > BlogConfig.RECENT_COMMENT_WORD_MAX Then
					' Trims to the limit minus five, so a limit of 30 gives 25 characters plus
					' "..." (28 in all).
					tbTitle = Left(tbTitle, BlogConfig.RECENT_COMMENT_WORD_MAX - 5) + "..."
				End If

				objArticle = New TArticle
				' A fresh TArticle each round keeps fields from a previous trackback's article
				' out; trackbacks whose article does not load are left out of the list.
				If _articleManager.LoadInfoByID(objTrackback.LogID, objArticle) Then
					' Double quotes are stripped from the blog name before encoding because it
					' sits inside the title attribute.
					TrackbackHtml += "<li><a href=""" & New PageUrlManager(Me.BlogContext).GetArticleUrl(objArticle.ID) & "#tb" & CStr(objTrackback.ID) & """ title=""" & CStr(objTrackback.PostTime) & " post by " & _
					HttpUtility.HtmlEncode(Replace(objTrackback.Blog, """", "")) & """>" & HttpUtility.HtmlEncode(tbTitle) & "</a></li>"
				End If
				objArticle = Nothing
			Next

		End If
		'save file:INCLUDE/trackbacks.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/trackbacks.asp"), TrackbackHtml, "utf-8")

		Return True
	End Function

	''' <summary>
	''' Reads _blogIndex.Archives, so BuildBlogIndex must have run first.
	''' </summary>
	Private Function BuildHtmlMonthArchives() As Boolean
		Dim liHtml As New StringBuilder
		Dim sb As String = ""

		'按月创建档案
		'////////////////////////////////////////////////
		'创建文件:左侧的月度档案或 INCLUDE/archives.asp
		Dim counter As Integer = 1
		Dim strMonth, totalMonth As String
		Dim strYear As String
		Dim intCount As Integer
		' Walks Archives from its last entry backward, so the final entries are written first.
		For iterator As Integer = Me._blogIndex.Archives.Length - 1 To 0 Step -1
			Dim curMonth As String = Me._blogIndex.Archives(iterator)
			' Each entry splits on a tab into a year-month key and a count, and the key splits on
			' "-" into year and month.
			Dim ctmonth As String() = Split(curMonth, vbTab)
			totalMonth = ctmonth(0)
			strYear = totalMonth.Split("-"c)(0)
			strMonth = totalMonth.Split("-"c)(1)
			intCount = CInt(ctmonth(1))
			' CInt of the month text indexes MONTH_NAMES directly, so "03" becomes 3; the link
			' passes the whole key as Catalog.aspx?date=.
			sb = "<li><a href=""" & Page.BlogRootUrl & "Catalog.aspx?date=" & totalMonth & """>" & strYear & " " & _
			Messages.MONTH_NAMES(CInt(strMonth)) & " (" & intCount.ToString & ")</a></li>"

			liHtml.Append(sb)
			' counter is the number of items already written. With ARCHIVE_COUNT 12 and 30 entries
			' only 12 are written; a value below 1 never matches, so every entry is written.
			If counter = BlogConfig.ARCHIVE_COUNT Then
				Exit For
			End If
			counter += 1
		Next

		'save file:INCLUDE/archives.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/archives.asp"), liHtml.ToString(), "utf-8")

		Return True
	End Function

	''' <summary>
	''' Works from the root nodes with their Childs. When there are none, nothing is written and any
	''' existing catalog.asp is kept.
	''' </summary>
	Private Function BuildHtmlCategories() As Boolean
		Dim _categoryManager As New CategoryManager

		Dim rootCates As TCategory() = _categoryManager.GetTreeViewCategories()
		If (rootCates Is Nothing) Then
			Return True '根节点目录为空，无须创建
		End If

		' The Ajax layout splits the tree into one file per level; otherwise the whole nested tree
		' goes into catalog.asp.
		If BlogConfig.UseAjaxCategories Then
			'抽出根节点，每个根节点各对应一个asp文件，根节点的childs保存为 CATEGORIES/aspx文件
			Return Me.buildHtmlCategoriesAjaxFiles(rootCates, Nothing)
		End If


		'if not use ajax. we export the html tree to one file 
		Return buildHtmlCategoriesInOneFile(rootCates)
	End Function

	''' <summary>
	''' Each root is exported with its full subtree nested inside it.
	''' </summary>
	Private Function buildHtmlCategoriesInOneFile(ByVal cates As TCategory()) As Boolean
		Dim sbCate As New System.Text.StringBuilder
		For Each cate As TCategory In cates
			exportHtmlCategoryTree(cate, sbCate, False)
		Next

		Dim CategoryHtml As String = sbCate.ToString()

		'save file:INCLUDE/catalog.asp
		SaveToFile(System.IO.Path.Combine(Me.BlogPath, "INCLUDE/catalog.asp"), CategoryHtml, "utf-8")

		Return True
	End Function

	''' <summary>
	'''  创建目录页面
	''' </summary>
	''' <param name="cates">当前需要创建目录的分类数组</param>
	''' <param name="fileName">分类对应的要创建的文件名，如果为空，默认为目录索引文件</param>
	Private Function buildHtmlCategoriesAjaxFiles(ByVal cates As TCategory(), ByVal fileName As String) As Boolean
		' Stops the recursion. A category whose Childs is Nothing gets no file, while an empty
		' array still writes an empty file.
		If cates Is Nothing Then Return True
		' Nothing marks the top level, whose roots go into catalog.asp.
		If fileName Is Nothing Then
			fileName = System.IO.Path.Combine(BlogPath, "INCLUDE/catalog.asp")
		End If
		Dim sbCate As New System.Text.StringBuilder

		'export current directory to specified file
		For Each cate As TCategory In cates
			' With useAjax True, each item is written without its subtree; its children load on
			' click.
			exportHtmlCategoryTree(cate, sbCate, True)
		Next
		Dim CategoryHtml As String = sbCate.ToString()

		SaveToFile(fileName, CategoryHtml, "utf-8")

		'show childs 
		For Each cate As TCategory In cates
			' Matches the relative path the onclick in exportHtmlCategoryTree requests, so every
			' category with a Childs array gets its own children file at each level.
			fileName = System.IO.Path.Combine(BlogPath, "INCLUDE/CATEGORIES/cate_childs_" & cate.ID.ToString & ".html")
			buildHtmlCategoriesAjaxFiles(cate.Childs, fileName)
		Next

		Return True
	End Function

	''' <summary>
	''' 将结点数据保存aspx文件
	''' </summary>
	''' <param name="cate">需要生成的类别节点</param>
	''' <param name="sb">目录字符串，务须在此函数调用之前完成定义</param>
	''' <param name="useAjax">生成的目录是否采用ajax方式加载，如果是，那么这个节点是不能够展开自身的子目录的</param>
	Private Sub exportHtmlCategoryTree(ByVal cate As TCategory, ByRef sb As System.Text.StringBuilder, ByVal useAjax As Boolean)
		' Leaves always get "Child". Branches get "Opened" only outside Ajax mode with
		' CategoryExpandChilds set, and "Closed" otherwise.
		Dim liClass As String = "Closed" '默认为折叠的，因此只获取展开的
		If Not useAjax Then
			If BlogConfig.CategoryExpandChilds Then
				liClass = "Opened"
			End If
		End If

		' A Nothing array and an empty array both count as no children.
		Dim hasChilds As Boolean = True '是否包含子节点

		If cate.Childs Is Nothing Then
			hasChilds = False
		Else
			If cate.Childs.Length = 0 Then
				hasChilds = False
			End If
		End If

		If Not hasChilds Then liClass = "Child"
		Dim em As String = ""

		Dim imgFile As String = BlogConfig.BlogRootUrl & "IMAGE/COMMON/s.gif"
		' Relative path given to AjaxLoadHtml; buildHtmlCategoriesAjaxFiles writes the same name
		' under INCLUDE.
		Dim strChildFileName As String = "CATEGORIES/cate_childs_" & cate.ID.ToString & ".html"
		If Not hasChilds Then
			em = "<img src=""" & imgFile & """ class=""s"" />"
		Else
			' The Ajax toggle fetches the children file, while ExCls only toggles the nested <ul>
			' already on the page.
			If useAjax Then
				em = "<img src=""" & imgFile & """ class=""s"" onclick=""AjaxLoadHtml(this,'Opened','Closed',1,'li','ul','" & strChildFileName & "');"" alt=""Open/Close"" />"
			Else
				em = "<img src=""" & imgFile & """ class=""s"" onclick=""ExCls(this,'Opened','Closed',1);"" alt=""Open/Close"" />"
			End If
		End If

		sb.Append("<li id=""li_cate_" & cate.ID.ToString & """ class=""" & liClass & """>")
		sb.Append(em)
		' The link text is the name plus its article count, followed by a per-category RSS link.
		sb.Append("<a href=""" & PageUrlManager.GetCategoryArticlesUrl(Page.BlogRootUrl, cate) & """>" & cate.Name & " (" & CStr(cate.Count) & ")</a>")

		sb.Append("<a href=""" & Page.BlogRootUrl & "Rss.aspx?cate=" & cate.ID.ToString() & """ target=""_blank"">")
		sb.Append("<img src=""" & Page.BlogRootUrl & "IMAGE/LOGO/rss.png"" border=""0"" alt=""rss"">")
		sb.Append("</a>")
		' Only the non-Ajax layout recurses into children, nesting them inside this same <li>.
		If Not useAjax Then
			If hasChilds Then
				sb.Append(vbCrLf)
				sb.Append("<ul>")
				For Each child As TCategory In cate.Childs
					exportHtmlCategoryTree(child, sb, False)
				Next
				sb.Append(vbCrLf)
				sb.Append("</ul>")
			End If
		End If
		sb.Append("</li>")
		sb.Append(vbCrLf)
	End Sub

	''' <summary>
	''' Writes one item per non-null user with name and count to authors.asp; the file is empty when
	''' there are no users.
	''' </summary>
	Private Function BuildHtmlAuthors() As Boolean
		Dim liHtml As String = ""
		Dim _userManager As New UserManager

		Dim _user As TUser
		Dim userArray As TUser() = _userManager.GetUsers()
		If Not IsNothing(userArray) Then
			For Each _user In userArray
				If Not IsNothing(_user) Then
					liHtml += "<li><a href=""" & New PageUrlManager(Me.BlogContext).GetAuthorArticlesUrl(_user) & """>" & _user.Name & " (" & CStr(_user.Count) & ")</a></li>"
				End If
			Next
		End If

		'save file:INCLUDE/authors.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/authors.asp"), liHtml, "utf-8")

		Return True
	End Function

	Private Function BuildHtmlTags() As Boolean
		' When the setting is off, nothing is written and True is returned.
		If Not BlogConfig.BuildTagsHtmlFile Then Return True

		Dim liHtml As String = ""
		Dim _tagManager As New TagManager

		Dim _tag As TTag
		' Each tag links both to its articles and to Rss.aspx filtered by the tag ID.
		Dim tagArray As TTag() = _tagManager.GetOrderedTags()
		If Not IsNothing(tagArray) Then
			For Each _tag In tagArray
				liHtml += "<li><a href=""" & New PageUrlManager(Me.BlogContext).GetTagArticlesUrl(_tag) & """>" & _
					_tag.Name & " (" & CStr(_tag.Count) & ")</a> <a href=""" & Page.BlogRootUrl & "Rss.aspx?tagsID=" & _
					_tag.ID.ToString & """ target=""_blank"">" & _
					" <img src=""" & Page.BlogRootUrl & "IMAGE/LOGO/rss.png"" border=""0"" alt=""rss""></a></li>"
			Next
		End If
		'save file:INCLUDE/tags.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/tags.asp"), liHtml, "utf-8")

		Return True
	End Function

	''' <summary>
	''' Lists the articles GetPrevious returns for PREVIOUS_COUNT, linked by ID, into previous.asp.
	''' </summary>
	Private Function BuildHtmlLatestArticles() As Boolean
		Dim articleManager As New ArticleManager
		Dim articleArray As TArticle() = articleManager.GetPrevious(BlogConfig.PREVIOUS_COUNT)
		Dim latestHtml As String
		If Not IsNothing(articleArray) Then
			For Each ar As TArticle In articleArray
				latestHtml += "<li><a href=""" & New PageUrlManager(Me.BlogContext).GetArticleUrl(ar.ID) & """>" & ar.Title & "</a></li>"
			Next
		End If

		'save file:INCLUDE/previous.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/previous.asp"), latestHtml, "utf-8")

		Return True
	End Function

	''' <summary>
	''' 重新统计用户下的文章及评论数，以及分类下的文章数
	''' </summary>
	Private Function BlogReStatistics() As Boolean
		' Recomputes stored counts with one update call per non-null category, user (articles and
		' comments) and tag, so the index and lists built afterwards show fresh numbers.
		Dim _CateManager As New CategoryManager
		Dim CateArray As TCategory() = _CateManager.GetCategories()
		For Each c As TCategory In CateArray
			If Not IsNothing(c) Then
				_CateManager.UpdateArticleCount(c.ID)
			End If
		Next

		Dim _UserManager As New UserManager
		Dim UserArray As TUser() = _UserManager.GetUsers()
		For Each u As TUser In UserArray
			If Not IsNothing(u) Then
				_UserManager.UpdateArticleCount(u.ID)
				_UserManager.UpdateCommentCount(u.ID)
			End If
		Next

		Dim _tagManager As New TagManager
		Dim tagArray As TTag() = _tagManager.GetTags()
		If Not IsNothing(tagArray) Then
			For Each t As TTag In tagArray
				If Not IsNothing(t) Then
					_tagManager.UpdateArticleCount(t.ID)
				End If
			Next
		End If
	End Function

	''' <summary>
	''' Writes three totals plus the current style and language as five list items in
	''' statistics.asp.
	''' </summary>
	Private Function BuildHtmlStatistics() As Boolean
		Dim sb As String = ""
		Dim _articleManager As New ArticleManager
		Dim articleCount As Integer = _articleManager.GetTotalCount

		Dim _commentManager As New CommentManager
		Dim commentCount As Integer = _commentManager.GetTotalCount

		Dim _trackbackManager As New TrackbackManager
		Dim TrackbackCount As Integer = _trackbackManager.GetTotalCount


		sb += "<li>" & Messages.MSG_ARTICLE_TOTAL_NUMBER & ":" & articleCount.ToString & "</li>"
		sb += "<li>" & Messages.MSG_COMMENT_TOTAL_COUNT & ":" & commentCount.ToString & "</li>"
		sb += "<li>" & Messages.MSG_TRACKBACK_TOTAL_COUNT & ":" & TrackbackCount.ToString & "</li>"

		sb += "<li>" & Messages.MSG_CURRENT_STYLE & ":" & BlogConfig.BlogCss & "</li>"
		sb += "<li>" & Messages.MSG_CURRENT_LANGUAGE & ":" & BlogConfig.BlogLanguage & "</li>"

		'save file:INCLUDE/statistics.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/statistics.asp"), sb, "utf-8")

		Return True
	End Function

	'重建所有html文件
	'异常情况抛出错误
	Public Function MakeBlogReBuild() As Boolean

		' Counts are refreshed first, so the index built next caches them.
		BlogReStatistics() '重新统计文章数据

		BuildBlogIndex() '重新生成缓存文件

		' Must follow BuildBlogIndex, whose Archives it reads.
		BuildHtmlMonthArchives() '重新生成归档文件

		BuildHtmlStatistics() '重新生成网志统计信息
		BuildHtmlLatestArticles() '重新生成最近数据项的数据项列表文件

		BuildHtmlCurrentCalendar()  '重新生成日历控件
		BuildHtmlCategories() '重新生成分类的Html目录
		BuildHtmlAuthors() '重新生成作者的Html目录
		BuildHtmlTags() '重新生成Tags的Html目录
		BuildHtmlLatestComments() '重新生成最新的前几条留言
		BuildHtmlLatestTrackbacks() '重新生成最新的前几条回应

		' Each export creates its own XmlExporter. As with every step above, the return value is
		' ignored, so the method returns True unless a step throws.
		ExportStaticRSS()
		ExportStaticATOM()
		ExoportStaticSitemap()

		Return True
	End Function

	Private Function BuildHtmlCurrentCalendar() As Boolean
		Dim _calendar As New Calendar(Me.BlogContext)
		' Builds the calendar for today, passed in yyyy-MM-dd form.
		Dim calendarHtml As String = _calendar.MakeCalendar(Now.ToString("yyyy-MM-dd"))

		'save file:INCLUDE/calendar.asp
		SaveToFile(Path.Combine(Me.BlogPath, "INCLUDE/calendar.asp"), calendarHtml, "utf-8")

		Return True
	End Function

	Private Function ExoportStaticSitemap() As Boolean
		Dim _exporter As XmlExporter = New XmlExporter(Me.BlogContext)
		Return _exporter.ExportStaticSitemap()
	End Function

	Private Function ExportStaticRSS() As Boolean
		Dim _exporter As XmlExporter = New XmlExporter(Me.BlogContext)
		Return _exporter.ExportStaticRSS()
	End Function

	Private Function ExportStaticATOM() As Boolean
		Dim _exporter As XmlExporter = New XmlExporter(Me.BlogContext)
		Return _exporter.ExportStaticATOM()
	End Function
End Class

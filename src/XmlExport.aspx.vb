Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.io

Public Class XmlExporter
       Inherits PageHandlerBase
	Public Sub New(ByVal context As BlogPageContext)
           MyBase.New(context)
	End Sub
	
	''' <summary>
	''' Returns an RSS 2.0 string for one tag. Channel fields come from BlogConfig plus the tag
	''' name, then one item is added per article from GetTagArticles, capped at RSS2_COUNT. Each
	''' author field is the email followed by the name in parentheses.
	''' </summary>
	Public Function ExportRSSbyTags(ByVal TagsID As Integer) As String
		Dim rss2 As New TRss2Export
		rss2.TimeZone = BlogConfig.TimeZone
		
		Dim sTagsName As String
		' The tag name is looked up by ID in Tags and appended to both the title and the
		' description.
		sTagsName = Me.Tags.Item(TagsID).Name
		
		rss2.AddChannelAttribute("title", Me.Server.HtmlEncode(BlogConfig.BlogTitle) & " - " & sTagsName)
		rss2.AddChannelAttribute("link", Me.Server.HtmlEncode(Me.Page.BlogRootUrl))
		rss2.AddChannelAttribute("description", Me.Server.HtmlEncode(BlogConfig.BlogSubTitle) & " - " & sTagsName)
		rss2.AddChannelAttribute("generator", "Galrefen WSBLog " & BlogConfig.BlogVersion)
		rss2.AddChannelAttribute("language", BlogConfig.BlogLanguage)
		rss2.AddChannelAttribute("copyright", Me.Server.HtmlEncode(BlogConfig.BlogCopyright))
		rss2.AddChannelAttribute("pubDate", Now())
		
		Dim p As New ArticleManager
		Dim childs() As TArticle, child As TArticle
		Dim pageChild As PageArticle
		childs = p.GetTagArticles(TagsID, 3, True, False, BlogConfig.RSS2_COUNT)
		
		' When the query returns Nothing, the feed still carries its channel attributes but has no
		' items.
		If Not childs Is Nothing Then
			For Each child In childs
				pageChild = New PageArticle(Me.BlogContext, child)
				' HtmlUrl is passed twice, in the third and fifth arguments, so both of those item
				' fields hold the article's static URL.
				rss2.AddItem(pageChild.HtmlTitle, Me.Users.Item(pageChild.AuthorID).Email & " (" & Me.Users.Item(pageChild.AuthorID).Name & ")", pageChild.HtmlUrl, pageChild.PostTime, pageChild.HtmlUrl, pageChild.HtmlIntro, Me.Server.HtmlEncode(Me.Categories.Item(pageChild.CateID).Name), pageChild.CommentUrl, pageChild.WfwComment, pageChild.WfwCommentRss, pageChild.TrackbackUrl)
			Next
		End If
		Dim BackString As String
		BackString = rss2.Xml
		rss2 = Nothing
		
		Return BackString
			
	End Function
       
       ''' <summary>
       ''' Same shape as the tag feed but for one category. The channel description carries the
       ''' category intro rather than its name, and both name and intro are HTML-encoded once up
       ''' front.
       ''' </summary>
       Public Function ExportRSSbyCate(ByVal CateID As Integer) As String
           
           Dim rss2 As New TRss2Export
                       
           rss2.TimeZone = BlogConfig.TimeZone
           Dim sCateName As String
           Dim sCateIntro As String
           
           sCateName = Me.Server.HtmlEncode(Me.Categories.Item(CateID).Name)
           sCateIntro = Me.Server.HtmlEncode(Me.Categories.Item(CateID).Intro)

		rss2.AddChannelAttribute("title", Me.Server.HtmlEncode(BlogConfig.BlogTitle) & " - " & sCateName)
           rss2.AddChannelAttribute("link", Me.Server.HtmlEncode(Me.Page.BlogRootUrl))
           rss2.AddChannelAttribute("description", Me.Server.HtmlEncode(BlogConfig.BlogSubTitle) & " - " & sCateIntro)
           rss2.AddChannelAttribute("generator", "Galrefen WSBLog " & BlogConfig.BlogVersion)
           rss2.AddChannelAttribute("language", BlogConfig.BlogLanguage)
           rss2.AddChannelAttribute("copyright", Me.Server.HtmlEncode(BlogConfig.BlogCopyright))
           rss2.AddChannelAttribute("pubDate", Now())

           Dim p As New ArticleManager
           Dim childs() As TArticle, child As TArticle
           Dim pageChild As PageArticle
           childs = p.GetCategoryArticles(CateID, 3, True, BlogConfig.RSS2_COUNT)
           
           If Not childs Is Nothing Then
               For Each child In childs
                   pageChild = New PageArticle(Me.BlogContext, child)
                   rss2.AddItem(pageChild.HtmlTitle, Me.Users.Item(pageChild.AuthorID).Email & " (" & Me.Users.Item(pageChild.AuthorID).Name & ")", pageChild.HtmlUrl, pageChild.PostTime, pageChild.HtmlUrl, pageChild.HtmlIntro, Me.Server.HtmlEncode(Me.Categories.Item(child.CateID).Name), pageChild.CommentUrl, pageChild.WfwComment, pageChild.WfwCommentRss, pageChild.TrackbackUrl)
               Next
           End If
           Dim backstring As String
           backstring = rss2.Xml
           rss2 = Nothing
           
           Return backstring
	End Function
       
       ''' <summary>
       ''' Puts every article from GetAllArticles (count -1) into numbered files sitemap1.xml,
       ''' sitemap2.xml and so on under BlogPath, with at most 50,000 entries each. For example,
       ''' 120,000 articles give files of 50,000, 50,000 and 20,000. With no articles, no file is
       ''' written.
       ''' </summary>
       Public Function ExportMutiSitemapStaticFile() As Boolean
           Dim sitemap As New TSiteMap
           sitemap.TimeZone = BlogConfig.TimeZone
           Dim p As New ArticleManager
           Dim childs() As TArticle, child As TArticle
           childs = p.GetAllArticles(3, True, -1)

           Dim iCounter As Integer
           iCounter = 1
           Dim sitemapFile As String
           Dim nCount As Integer = 0
           If Not childs Is Nothing AndAlso childs.Length > 0 Then
               Dim i As Integer
               For i = 0 To childs.Length - 1
                   child = childs(i)
                   nCount += 1
                   sitemap.AddItem(New PageUrlManager(Me.BlogContext).GetArticleUrl(child.ID), child.PostTime, "weekly", "0.8")
                   ' A file is written when the counter reaches 50,000 or the last article is
                   ' reached. A fresh TSiteMap is started only if articles remain, so no empty
                   ' trailing file appears.
                   If nCount = 50000 Or i = childs.Length - 1 Then
                       sitemapFile = Path.Combine(BlogPath, "sitemap" + iCounter.ToString + ".xml")
                       ' Uses the page's SaveToFile helper with explicit utf-8 encoding rather
                       ' than the sitemap object's own save.
                       SaveToFile(sitemapFile, sitemap.Xml, "utf-8")
                       If i < childs.Length - 1 Then
                           nCount = 0
                           iCounter += 1
                           sitemap = Nothing
                           sitemap = New TSiteMap
                           sitemap.TimeZone = BlogConfig.TimeZone
                       End If
                   End If
               Next i
           End If

           sitemap = Nothing

           Return True
       End Function
	
       ''' <summary>
       ''' Single-file variant. At most 50,000 articles go into sitemap.xml, and the file is written
       ''' even when the article list is empty.
       ''' </summary>
       Public Function ExportStaticSitemap() As Boolean
           Dim sitemap As New TSiteMap
           sitemap.TimeZone = BlogConfig.TimeZone
           Dim p As New ArticleManager
           Dim childs() As TArticle, child As TArticle
           childs = p.GetAllArticles(3, True, 50000)

           If Not childs Is Nothing AndAlso childs.Length > 0 Then
               For Each child In childs
                   sitemap.AddItem(New PageUrlManager(Me.BlogContext).GetArticleUrl(child.ID), child.PostTime, "weekly", "0.8")
               Next
           End If

           sitemap.SaveToFile(Path.Combine(BlogPath, "sitemap.xml"))
           sitemap = Nothing

           Return True
       End Function

	''' <summary>
	''' Site-wide feed of up to RSS2_COUNT articles. Unlike the tag and category exports, it saves
	''' rss.xml under BlogPath instead of returning the XML string.
	''' </summary>
	Public Function ExportStaticRSS() As Boolean
		Dim rss2 As New TRss2Export
		rss2.TimeZone = BlogConfig.TimeZone
		
		rss2.AddChannelAttribute("title", Me.Server.HtmlEncode(BlogConfig.BlogTitle))
           rss2.AddChannelAttribute("link", Me.Server.HtmlEncode(Me.Page.BlogRootUrl))
           rss2.AddChannelAttribute("description", Me.Server.HtmlEncode(BlogConfig.BlogSubTitle))
           rss2.AddChannelAttribute("generator", "Galrefen WSBLog " & BlogConfig.BlogVersion)
           rss2.AddChannelAttribute("language", BlogConfig.BlogLanguage)
           rss2.AddChannelAttribute("copyright", Me.Server.HtmlEncode(BlogConfig.BlogCopyright))
		rss2.AddChannelAttribute("pubDate", Now())
		
		Dim p As New ArticleManager
		Dim childs() As TArticle, child As TArticle
		Dim pageChild As PageArticle
           childs = p.GetAllArticles(3, True, BlogConfig.RSS2_COUNT)

           If Not childs Is Nothing AndAlso childs.Length > 0 Then
               For Each child In childs
                   pageChild = New PageArticle(Me.BlogContext, child)
                   rss2.AddItem(pageChild.HtmlTitle, Me.Users.Item(pageChild.AuthorID).Email & " (" & Me.Users.Item(pageChild.AuthorID).Name & ")", pageChild.HtmlUrl, pageChild.PostTime, pageChild.HtmlUrl, pageChild.HtmlIntro, Me.Server.HtmlEncode(Me.Categories.Item(pageChild.CateID).Name), pageChild.CommentUrl, pageChild.WfwComment, pageChild.WfwCommentRss, pageChild.TrackbackUrl)
               Next
           End If
           rss2.SaveToFile(Path.Combine(BlogPath, "rss.xml"))
           rss2 = Nothing
           Return True
			
	End Function
	
	''' <summary>
	''' Builds atom.xml under BlogPath. The feed node and each entry node are constructed against
	''' atom.XmlDoc, then handed to GetFeed and GetEntry. Article selection matches ExportStaticRSS.
	''' </summary>
	Public Function ExportStaticATOM() As Boolean
		Dim atom As New TAtom10Export
		atom.TimeZone = BlogConfig.TimeZone
		
           Dim feed As New TAtomFeed(atom.XmlDoc)
           With feed
               .atomTitle = Server.HtmlEncode(BlogConfig.BlogTitle)
               .atomSubtitle = Server.HtmlEncode(BlogConfig.BlogSubTitle)
               ' The blog root URL serves as the feed id; each entry below uses its article URL as
               ' its id.
               .atomId = Me.Page.BlogRootUrl
               .atomLink("alternate", "text/html", Me.Page.BlogRootUrl)
               .atomLink("self", "application/atom+xml", Me.Page.BlogRootUrl & "atom.xml")
               .atomGenerator("Galrefen WSBLog", "http://www.galrefen.com/", BlogConfig.BlogVersion)
               ' DateTime.ToString follows the server's current culture, so the timestamp text
               ' changes with that culture setting.
               .atomUpdated = Now.ToString
           End With

           atom.GetFeed(feed.Node)
		
		Dim p As New ArticleManager
           Dim childs() As TArticle, child As TArticle
           Dim pageChild As PageArticle
           childs = p.GetAllArticles(3, True, BlogConfig.RSS2_COUNT)

           Dim entry As TAtomEntry
           If Not childs Is Nothing AndAlso childs.Length > 0 Then
               For Each child In childs
                   entry = New TAtomEntry(atom.XmlDoc)
                   pageChild = New PageArticle(Me.BlogContext, child)
                   With entry
                       .atomTitle = pageChild.HtmlTitle
                       .atomPerson("author", Me.Users.Item(pageChild.AuthorID).Name, Me.Users.Item(pageChild.AuthorID).Email, Me.Users.Item(pageChild.AuthorID).Homepage)
                       ' Passes an empty first argument, the category listing URL, and the
                       ' HTML-encoded category name.
                       .atomCategory("", New PageUrlManager(Me.BlogContext).GetCategoryArticlesUrl(Categories.Item(pageChild.CateID)), Server.HtmlEncode(Categories.Item(pageChild.CateID).Name))

                       .atomUpdated = pageChild.PostTime.ToString
                       ' Updated and published both hold the post time, so edits do not change
                       ' either value.
                       .atomPublished = pageChild.PostTime.ToString

                       .atomSummary = pageChild.HtmlIntro

                       .atomLink("alternate", "text/html", New PageUrlManager(Me.BlogContext).GetArticleUrl(child.ID))
                       .atomId = New PageUrlManager(Me.BlogContext).GetArticleUrl(child.ID)

                   End With
                   atom.GetEntry(entry.Node)
               Next
           End If
           atom.SaveToFile(Path.Combine(BlogPath, "atom.xml"))
             
           atom = Nothing
           Return True

	End Function
	''' <summary>
       ''' RSS for reader comments
	''' </summary>
	Public Function RssComment() As String
		' Builds the comment feed for the article named by the id query value. With no id, article
		' 1 is used; a non-numeric id leaves intID at 0. If the article fails to load, the XML of
		' an export with no channel attributes or items is returned.
		Dim rss2 As New TRss2Export
		Dim intID As Integer
		If Not IsNothing(Request.QueryString("id")) Then
			If IsNumeric(Request.QueryString("id")) Then
				intID = CInt(Request.QueryString("id"))
			End If
		Else
			intID = 1
		End If
		Dim article As PageArticle
		article = New PageArticle(Me.BlogContext)
		If article.LoadInfoByID(intID) Then
			rss2.TimeZone = BlogConfig.TimeZone
            
			rss2.AddChannelAttribute("title", Server.HtmlEncode(BlogConfig.BlogTitle) & "-" & article.HtmlTitle)

			rss2.AddChannelAttribute("link", article.HtmlUrl)
			rss2.AddChannelAttribute("generator", "Galrefen WSBLog " & BlogConfig.BlogVersion)
			rss2.AddChannelAttribute("language", BlogConfig.BlogLanguage)
			rss2.AddChannelAttribute("pubDate", article.PostTime)
            
			' Comments are fetched only when the article reports a positive comment count.
			If article.CommNums > 0 Then
				Dim comments() As TComment
				comments = article.GetComments
				If Not comments Is Nothing Then
					Dim comment As TComment
					For Each comment In comments
						' Each item is titled Re: plus the article title and links to the article
						' URL with an anchor; comment 7 gives #cmt7. Unused item fields are passed
						' as empty strings.
						rss2.AddItem("Re:" & article.HtmlTitle, comment.Email & " (" & comment.Author & ")", article.HtmlUrl & "#cmt" & comment.ID, comment.PostTime, article.HtmlUrl & "#cmt" & comment.ID, New PageComment(Me.BlogContext, comment).HtmlContent, "", "", "", "", "")
					Next
				End If
			End If
            
		End If
		Return rss2.Xml

	End Function
End Class

' Manages tags and the TTagArticle rows that link tags to articles, with each public method
' opening its own session from SessionFactory. Reads query TTag, often after switching its mapping
' to the view form. Writes call Save or Delete and then Execute on that same session. Each link
' row stores the tag ID and name with the article ID and title, and SaveArticleTags,
' UpdateArticleTags and RebuildTagArticleRecords all fill those four fields. UpdateArticleCount
' writes the number of link rows into the tag's Count.
Imports com.galrefen.WSORM

Friend Class TagManager
    Inherits BusinessRulesBase

    ''' <summary>
    ''' Returns False only when no tag has this ID. Otherwise Count becomes the number of link rows
    ''' with this TagID (a tag linked to 4 articles gets Count 4), and the tag is saved.
    ''' </summary>
    Public Function UpdateArticleCount(ByVal tagId As Integer) As Boolean
        Dim recordCount As Integer
        Dim strCondition As String

        Dim session As ISession = SessionFactory.CreateSession()
        strCondition = "[ID]=" & tagId.ToString
        ' The last argument 1 caps the result at one row, as in the other single-row lookups here.
        Dim tags() As TTag = session.Query(GetType(TTag), strCondition, 1)
        If tags Is Nothing OrElse tags.Length <= 0 Then Return False

        Dim tag As TTag = tags(0)
        strCondition = "[TagID]=" & tagId.ToString
        recordCount = session.QueryCount(GetType(TTagArticle), strCondition)
        tag.Count = recordCount

        session.Save(tag)
        session.Execute()

        Return True
    End Function

    Public Function GetOrderedTags() As TTag()
        Dim strCondition As String
        Dim session As ISession = SessionFactory.CreateSession()

        ' The always-true 1=1 lets an ORDER BY follow the condition. Tags with a higher Order come
        ' first, ties go to the higher Count, then the lower ID.
        strCondition = "1=1 ORDER BY [Order] DESC,[Count] DESC,[ID] ASC"

        '使用View形式加载文章
        session.ObjectMaps(GetType(TTag)).IsView = True

        Dim tags() As TTag = session.Query(GetType(TTag), strCondition)
        Return tags
    End Function

    ''' <summary>
    ''' Pages are 1-based, and pages of zero or below are treated as page 1. With page 3 and
    ''' pagesize 10, startIndex is 21; with 45 tags, pagecount is Ceiling(4.5) = 5.
    ''' </summary>
    Public Function GetManagedTagList(ByVal intPage As Integer, ByVal pagesize As Integer, ByRef pagecount As Integer) As TTag()
        If intPage <= 0 Then intPage = 1
        Dim tags() As TTag
        Dim recordCount As Integer
        Dim strCondition As String = ""
        Dim strSort As String = "1=1 ORDER BY [Order] DESC,[Count] DESC,[ID] ASC"
        Dim startIndex As Integer
        startIndex = (intPage - 1) * pagesize + 1

        Dim session As ISession = SessionFactory.CreateSession()

        tags = session.Query(GetType(TTag), strSort, startIndex, pagesize)
        ' The empty condition counts every tag, matching the unfiltered page query above.
        recordCount = session.QueryCount(GetType(TTag), strCondition)
        pagecount = CInt(Math.Ceiling(recordCount / pagesize))

        Return tags
    End Function

    Public Function GetTags() As TTag()
        Dim strCondition As String
        Dim session As ISession = SessionFactory.CreateSession()

        '使用View形式加载文章
        session.ObjectMaps(GetType(TTag)).IsView = True

        ' Sorts by ID only, unlike the Order/Count ranking of GetOrderedTags.
        strCondition = "1=1 ORDER BY [ID] ASC"

        Dim tags() As TTag = session.Query(GetType(TTag), strCondition)
        Return tags
    End Function

    '为tag赋值的时候不同时赋值其ID
    Public Function Post(ByVal tag As TTag, ByVal checkBeforeSave As Boolean) As Boolean
        Dim session As ISession = SessionFactory.CreateSession()

        ' With checkBeforeSave set, an existing tag of the same name is copied into the passed
        ' object and True is returned without saving, so a known name never adds a second tag.
        If checkBeforeSave Then
            If Me._loadInfoByName(session, tag.Name, tag) Then
                '已存在直接返回
                Return True
            End If
        End If

        Return Me._post(session, tag)
    End Function

    ''' <summary>
    ''' Shared save step; it always reports True.
    ''' </summary>
    Private Function _post(ByVal session As ISession, ByVal tag As TTag) As Boolean
        session.Save(tag)
        session.Execute()
        Return True
    End Function

    ''' <summary>
    ''' IDs of zero or below are rejected before any query. A caller passing Nothing gets the loaded
    ''' object itself; otherwise the stored values are copied into the caller's instance.
    ''' </summary>
    Public Function LoadInfoByID(ByVal tagId As Integer, ByRef tag As TTag) As Boolean
        If tagId <= 0 Then Return False

        Dim strCondition As String
        Dim session As ISession = SessionFactory.CreateSession()

        '使用View形式加载文章
        session.ObjectMaps(GetType(TTag)).IsView = True

        strCondition = "[ID]=" & tagId.ToString
        Dim tags() As TTag = session.Query(GetType(TTag), strCondition, 1)
        If tags Is Nothing OrElse tags.Length <= 0 Then Return False

        If tag Is Nothing Then
            tag = tags(0)
        Else
            tag.CopyFrom(tags(0))
        End If

        Return True
    End Function

    Public Function LoadInfoByName(ByVal tagName As String, ByRef tag As TTag) As Boolean
        If tagName Is Nothing Then Return False

        Dim session As ISession = SessionFactory.CreateSession()
        '使用View形式加载文章
        session.ObjectMaps(GetType(TTag)).IsView = True

        Return _loadInfoByName(session, tagName, tag)
    End Function

    ''' <summary>
    ''' Shared by Post and LoadInfoByName, and runs with whatever mapping the given session already
    ''' has. Post's session keeps the default mapping, while LoadInfoByName's uses the view. The
    ''' name goes through FilterSQL before it is placed inside the quotes.
    ''' </summary>
    Private Function _loadInfoByName(ByVal session As ISession, ByVal tagName As String, ByRef tag As TTag) As Boolean
        Dim strCondition As String = "[Name]='" & FilterSQL(tagName) & "'"
        Dim tags() As TTag = session.Query(GetType(TTag), strCondition, 1)
        If tags Is Nothing OrElse tags.Length <= 0 Then Return False

        If tag Is Nothing Then
            tag = tags(0)
        Else
            tag.CopyFrom(tags(0))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes the tag together with all of its link rows, and returns False for IDs of zero or
    ''' below or when no tag matches.
    ''' </summary>
    Public Function Del(ByVal tagId As Integer) As Boolean
        If tagId <= 0 Then Return False

        Dim strCondition As String
        Dim session As ISession = SessionFactory.CreateSession()
        ' Marks article Content and Intro as ignored in this session's mapping, as
        ' TrackbackManager.Post also does.
        session.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        session.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        strCondition = "[ID]=" & tagId.ToString
        Dim tags() As TTag = session.Query(GetType(TTag), strCondition)
        If tags Is Nothing OrElse tags.Length <= 0 Then Return False

        Dim tag As TTag = tags(0)

        ' Cascaded delete through ArticleInfo is turned off before the link rows are deleted, so
        ' those Delete calls do not cascade through that member.
        session.ObjectMaps(GetType(TTagArticle)).MemberMaps("ArticleInfo").CascadedDelete = False
        strCondition = "TagID=" & tagId.ToString
        Dim ta() As TTagArticle = session.Query(GetType(TTagArticle), strCondition)
        If Not ta Is Nothing Then
            For Each deleta As TTagArticle In ta
                session.Delete(deleta)
            Next
        End If

        ' The tag is deleted after its link rows, and one Execute runs all of these deletes.
        session.Delete(tag)
        session.Execute()
        Return True
    End Function

    '重建索引
    Public Function RebuildTagArticleRecords() As Boolean
        ' Rebuilds every link row from the articles' Tag column. All existing rows are deleted,
        ' and Execute runs before any tag is read. A fresh row is then saved for each tag/article
        ' match, and a second Execute writes them.
        Dim session As ISession = SessionFactory.CreateSession
        Dim _ta As TTagArticle
        Dim taa() As TTagArticle

        taa = session.Query(GetType(TTagArticle))
        If Not taa Is Nothing Then
            For Each deleta As TTagArticle In taa
                session.Delete(deleta)
            Next
        End If
        session.Execute()

        Dim allTags() As TTag
        Dim condition As String = "1=1"
        allTags = session.Query(GetType(TTag), condition)

        Dim series() As TArticle
        Dim serie As TArticle
        If Not allTags Is Nothing Then
            For Each tag As TTag In allTags
                ' Tag IDs sit in braces inside the article's Tag text. For a Tag value of
                ' "{3}{15}", tags 3 and 15 match, but tags 1 and 5 do not.
                condition = "[Tag] LIKE '%{" & tag.ID & "}%'"
                series = session.Query(GetType(TArticle), condition)
                If Not series Is Nothing Then
                    For Each serie In series
                        _ta = New TTagArticle()
                        _ta.ArticleID = serie.ID
                        _ta.ArticleTitle = serie.Title
                        _ta.TagID = tag.ID
                        _ta.TagName = tag.Name
                        session.Save(_ta)
                    Next
                End If
            Next
        End If
        session.Execute()
        Return True
    End Function

    ''' <summary>
    ''' Only adds rows, one per given tag, and leaves existing links alone. UpdateArticleTags
    ''' reconciles an article that already has links.
    ''' </summary>
    Public Function SaveArticleTags(ByVal articleId As Integer, ByVal articleTitle As String, ByVal tags() As TTag) As Boolean
        Dim session As ISession = SessionFactory.CreateSession()
        Dim _ta As TTagArticle
        For Each tag As TTag In tags
            _ta = New TTagArticle()
            _ta.ArticleID = articleId
            _ta.ArticleTitle = articleTitle
            _ta.TagID = tag.ID
            _ta.TagName = tag.Name
            session.Save(_ta)
        Next
        session.Execute()
        Return True
    End Function

    Public Function GetArticleTagIds(ByVal articleId As Integer) As Integer()
        Dim session As ISession = SessionFactory.CreateSession()
        ' Reads the link rows through their view mapping.
        session.ObjectMaps(GetType(TTagArticle)).IsView = True
        Dim list As New ArrayList
        Dim taa() As TTagArticle
        Dim strCondition As String = "ArticleID=" & articleId.ToString
        taa = session.Query(GetType(TTagArticle), strCondition)
        If Not taa Is Nothing Then
            For Each ta As TTagArticle In taa
                list.Add(ta.TagID)
            Next
        End If
        ' With no link rows, the result is an empty array, not Nothing.
        Return list.ToArray(GetType(System.Int32))
    End Function

    ''' <summary>
    ''' Reconciles the article's stored links with the given tags. With stored tags {1,2} and new
    ''' tags {2,3}, the row for 2 is updated with the current names, a row for 3 is inserted, and
    ''' the row for 1 is deleted. When tags is Nothing, every stored link is deleted.
    ''' </summary>
    Public Function UpdateArticleTags(ByVal articleId As Integer, ByVal articleTitle As String, ByVal tags() As TTag) As Boolean
        Dim session As ISession = SessionFactory.CreateSession()

        Dim strCondition As String = "ArticleID=" & articleId.ToString
        Dim preTagRecords() As TTagArticle = session.Query(GetType(TTagArticle), strCondition)
        Dim inserts As New ArrayList
        Dim updates As New ArrayList
        Dim deletes As New ArrayList

        Dim isFound As Boolean
        If Not tags Is Nothing Then
            For Each tag As TTag In tags
                isFound = False
                If Not preTagRecords Is Nothing Then
                    For Each record As TTagArticle In preTagRecords
                        If tag.ID = record.TagID Then
                            isFound = True
                            record.TagName = tag.Name
                            record.ArticleTitle = articleTitle
                            updates.Add(record)
                            Exit For
                        End If
                    Next
                End If
                If Not isFound Then inserts.Add(tag)
            Next
        End If

        ' Second pass: a stored row whose TagID matches none of the new tags is queued for
        ' deletion.
        If Not preTagRecords Is Nothing Then
            For Each record As TTagArticle In preTagRecords
                isFound = False
                If Not tags Is Nothing Then
                    For Each tag As TTag In tags
                        If tag.ID = record.TagID Then
                            isFound = True
                            Exit For
                        End If
                    Next
                End If
                If Not isFound Then deletes.Add(record)
            Next
        End If

        Dim _ta As TTagArticle
        ' Updates, inserts and deletes are all issued on one session, and a single Execute at the
        ' end writes them.
        For Each record As TTagArticle In updates
            session.Save(record)
        Next

        For Each tag As TTag In inserts
            _ta = New TTagArticle
            _ta.ArticleID = articleId
            _ta.ArticleTitle = articleTitle
            _ta.TagID = tag.ID
            _ta.TagName = tag.Name
            session.Save(_ta)
        Next

        For Each record As TTagArticle In deletes
            session.Delete(record)
        Next

        session.Execute()

        Return True
    End Function
End Class

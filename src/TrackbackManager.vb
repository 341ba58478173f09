' Lists, adds, loads and deletes trackback records tied to articles, with each public method
' opening its own session. Post checks the incoming TTrackback field by field and reports the
' first failure through errmsg. It then confirms that the target article exists and that this URL
' is not yet recorded for it before saving. The managed list limits non-root users to trackbacks
' on their own articles, building native SQL from the table and column names the mappings report.
Imports com.galrefen.WSORM

Friend Class TrackbackManager
    Inherits BusinessRulesBase

    ''' <summary>
    ''' Pages are 1-based, and pages of zero or below become page 1. With page 2 and pagesize 20,
    ''' rows start at 21; 41 matching trackbacks give pagecount Ceiling(2.05) = 3.
    ''' </summary>
    Public Function GetManagedTrackbacks(ByVal isRootUser As Boolean, ByVal userID As Integer, _
        ByVal intPage As Integer, ByVal pagesize As Integer, ByRef pagecount As Integer) As TTrackback()

        If intPage <= 0 Then intPage = 1
        Dim strCondition As String
        Dim condition1 As String = "1=1"
        Dim session As ISession = SessionFactory.CreateSession

        '条件 1 权限控制
        '使用View形式读取文章
        session.ObjectMaps(GetType(TTrackback)).IsView = True
        ' Names come from the mappings because the condition below is native SQL, not mapped
        ' member names.
        Dim tbTable As String = session.ObjectMaps(GetType(TTrackback)).TableName
        Dim tbPKField As String = session.ObjectMaps(GetType(TTrackback)).MemberMaps("ID").FieldName
        Dim tbLogIDField As String = session.ObjectMaps(GetType(TTrackback)).MemberMaps("LogID").FieldName

        Dim logTable As String = session.ObjectMaps(GetType(TArticle)).TableName
        Dim logPKFiled As String = session.ObjectMaps(GetType(TArticle)).MemberMaps("ID").FieldName
        Dim logAuthorIDField As String = session.ObjectMaps(GetType(TArticle)).MemberMaps("AuthorID").FieldName

        ' A non-root user sees only trackbacks whose LogID belongs to an article with their
        ' AuthorID.
        If Not isRootUser Then
            condition1 &= " AND [" & tbLogIDField & "] IN " & _
            "(SELECT [" & logPKFiled & "] FROM [" & logTable & "] WHERE [" & _
            logTable & "].[" & logAuthorIDField & "]=" & userID.ToString & ")"
        End If

        Dim tbs() As TTrackback
        Dim recordCount As Integer
        Dim startIndex As Integer = (intPage - 1) * pagesize + 1

        strCondition = condition1 & " ORDER BY [" & tbPKField & "] DESC"
        tbs = session.QueryByNativeSearchCondition(GetType(TTrackback), strCondition, startIndex, pagesize)

        ' The count reuses condition1, so pagecount reflects the same filtered rows as the page.
        strCondition = "SELECT COUNT(*) FROM [" & tbTable & "] WHERE " & condition1
        Dim value As Object = session.ExecuteScalarByNativeSql(strCondition)
        recordCount = CType(value, Integer)
        pagecount = CInt(Math.Ceiling(recordCount / pagesize))

        Return tbs
    End Function

    ''' <summary>
    ''' maxcount caps the rows returned, taken in ID order, ascending unless desc is set.
    ''' </summary>
    Public Function GetOrderedTrackbacks(ByVal maxcount As Integer, ByVal desc As Boolean) As TTrackback()
        Dim strCondition As String = "1=1 ORDER BY [ID]"
        If desc Then
            strCondition &= " DESC"
        End If

        Dim session As ISession = SessionFactory.CreateSession()
        Dim tbs() As TTrackback = session.Query(GetType(TTrackback), strCondition, maxcount)
        Return tbs
    End Function

    Public Function GetArticleTrackbacks(ByVal logID As Integer) As TTrackback()
        Dim strCondition As String = "LogID=" & logID & " ORDER BY ID"
        Dim session As ISession = SessionFactory.CreateSession()
        '使用View形式读取文章
        session.ObjectMaps(GetType(TTrackback)).IsView = True

        Dim tbs() As TTrackback = session.Query(GetType(TTrackback), strCondition)
        Return tbs
    End Function

    ''' <summary>
    ''' Returns False at the first failed check with a short code in errmsg. Empty optional fields
    ''' are filled in before saving.
    ''' </summary>
    Public Function Post(ByVal tb As TTrackback, ByRef errmsg As String, ByVal homepageMax As Integer, ByVal emailMax As Integer, ByVal excerptMax As Integer) As Boolean
        errmsg = ""
        If tb.LogID = 0 Then
            errmsg = "invalid parameter"
            Return False
        End If
        '必须参数
        If Len(tb.Url) = 0 Then
            errmsg = "none data"
            Return False
        End If
        ' Len of Nothing is 0, so an absent Url is already rejected above, and StartsWith never
        ' runs on Nothing.
        If Len(tb.Url) > homepageMax Then
            errmsg = "url is long"
            Return False
        End If
        ' The url becomes a link, so only a web address or a path of this site is taken.
        If Not (tb.Url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Or tb.Url.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Or tb.Url.StartsWith("/")) Then
            errmsg = "invalid parameter"
            Return False
        End If
        ' The Blog length is bounded by emailMax.
        If Len(tb.Blog) > emailMax Then
            errmsg = "name is long"
            Return False
        End If

        '可选参数
        If Len(tb.Blog) = 0 Then
            tb.Blog = "Unknow"
        End If
        ' Turns a Nothing excerpt into an empty string.
        If Len(tb.Excerpt) = 0 Then
            tb.Excerpt = ""
        End If
        ' With excerptMax 100, a 150-character excerpt is stored as its first 100 characters plus
        ' "...", 103 in all.
        If Len(tb.Excerpt) > excerptMax Then
            tb.Excerpt = Left(tb.Excerpt, excerptMax) & "..."
        End If
        If Len(tb.Title) > homepageMax Then
            errmsg = "title is long"
            Return False
        End If
        ' Falls back to the Url, which already passed the same homepageMax bound.
        If Len(tb.Title) = 0 Then
            tb.Title = tb.Url
        End If

        '检查目标文章是否存在
        Dim session As ISession = SessionFactory.CreateSession()
        ' Only the article's existence matters here, so its Content and Intro are left out of the
        ' lookup.
        session.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        session.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        Dim strCondition As String = "[ID]=" & tb.LogID.ToString
        Dim logs() As TArticle = session.Query(GetType(TArticle), strCondition)
        If logs Is Nothing OrElse logs.Length <= 0 Then
            errmsg = "undiscovered"
            Return False
        End If

        Dim tbs() As TTrackback
        ' Single quotes in the Url are doubled inside the literal, so a'b becomes a''b. The same
        ' Url on another article is not a duplicate.
        strCondition = "[LogID]=" & tb.LogID.ToString & " AND [Url]='" & Replace(tb.Url, "'", "''") & "'"
        tbs = session.Query(GetType(TTrackback), strCondition, 1)
        If Not tbs Is Nothing AndAlso tbs.Length >= 1 Then
            errmsg = "repetition"
            Return False
        End If

        session.Save(tb)
        session.Execute()

        Return True
    End Function

    ''' <summary>
    ''' Deletes the first trackback with this ID; returns False when none matches.
    ''' </summary>
    Public Function Del(ByVal tbId As Integer) As Boolean
        Dim session As ISession = SessionFactory.CreateSession()
        Dim strCondition As String = "[ID]=" & tbId.ToString
        Dim tbs() As TTrackback = session.Query(GetType(TTrackback), strCondition)

        If tbs Is Nothing OrElse tbs.Length <= 0 Then
            Return False
        End If
        session.Delete(tbs(0))
        session.Execute()
        Return True
    End Function

    '加载指定引用通告信息
    Public Function LoadInfoByID(ByVal tbId As Integer, ByRef tb As TTrackback) As Boolean
        ' tb is created before the query, so on a False result a caller that passed Nothing still
        ' gets an empty object. Unlike the tag lookup, no ID range is checked.
        If tb Is Nothing Then
            tb = New TTrackback()
        End If
        Dim strCondition As String = "[ID]=" & tbId.ToString
        Dim session As ISession = SessionFactory.CreateSession()
        '使用View形式读取文章
        session.ObjectMaps(GetType(TTrackback)).IsView = True
        Dim tbs() As TTrackback = session.Query(GetType(TTrackback), strCondition)
        If tbs Is Nothing OrElse tbs.Length <= 0 Then
            Return False
        End If
        tb.CopyFrom(tbs(0))
        Return True
    End Function

    Public Function GetTotalCount() As Integer
        Dim session As ISession = SessionFactory.CreateSession()
        ' Counts all trackbacks with no condition, using the default mapping.
        Return session.QueryCount(GetType(TTrackback), Nothing)
    End Function
End Class

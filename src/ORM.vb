' Configures one shared session factory from application settings and registers the table mappings
' for the blog's entity types. It also provides business classes that read and write keywords and
' comments through sessions opened from that factory. The shared constructor runs once, before ORM
' is first used: it picks the database kind and connection string, then adds one object map per
' entity type. Each map ties a type to a table, and each member name to a column, a field type and
' a mapping kind. Conditions given to Query are written with member names such as [ID], while
' native SQL uses column names read back from these maps.
Imports com.galrefen.WSORM
Imports System.Configuration
Public Class ORM
    ''' <summary>
    ''' VB runs shared field initializers before the shared constructor body, so the factory already
    ''' exists when ReadConfig and the map registration touch it.
    ''' </summary>
    Private Shared _sessionFactory As SessionFactory = New SessionFactory
    ''' <summary>
    ''' The constructor is private, so ORM cannot be instantiated; callers use only its shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared ReadOnly Property SessionFactory() As SessionFactory
        Get
            Return _sessionFactory
        End Get
    End Property

    ''' <summary>
    ''' Runs once per application domain, on first access to ORM. If it throws, for example on a
    ''' missing setting, the type stays unusable for the rest of the process.
    ''' </summary>
    Shared Sub New()
        ' The factory type and connection string are set before any object map is added.
        ReadConfig()
        _sessionFactory.ObjectMaps.Add(GetObjectMapUploadFile())
        _sessionFactory.ObjectMaps.Add(GetObjectMapCategory())
        _sessionFactory.ObjectMaps.Add(GetObjectMapTag())
        _sessionFactory.ObjectMaps.Add(GetObjectMapArticle())
        _sessionFactory.ObjectMaps.Add(GetObjectMapKeyword())
        _sessionFactory.ObjectMaps.Add(GetObjectMapUser())
        _sessionFactory.ObjectMaps.Add(GetObjectMapComment())
        _sessionFactory.ObjectMaps.Add(GetObjectMapTrackback())
        _sessionFactory.ObjectMaps.Add(GetObjectMapTagArticle())
    End Sub
    Private Shared Sub ReadConfig()
        ' Uppercasing makes the comparison case-insensitive, so "access" and "Access" both pick
        ' the OleDb factory. If the dbType key is absent, Get returns Nothing and ToUpper throws
        ' inside the type initializer.
        Dim dbType As String = ConfigurationSettings.AppSettings.Get("dbType").ToUpper
        ' Only the exact text ACCESS selects OleDb; every other value, including an empty one,
        ' falls through to the Oracle factory. Both branches read the same dataConn key.
        If dbType = "ACCESS" Then
            _sessionFactory.FactoryType = SessionFactoryTypes.AccessOleDb
            _sessionFactory.ConnectionString = ConfigurationSettings.AppSettings.Get("dataConn")

        Else
            _sessionFactory.FactoryType = SessionFactoryTypes.OracleODP
            _sessionFactory.ConnectionString = ConfigurationSettings.AppSettings.Get("dataConn")
        End If
    End Sub

    Shared Function GetObjectMapTrackback() As ObjectMap
        ' In every map below, the first argument of MemberMaps.Add is the member name used in
        ' query conditions and in MemberMaps lookups, and the second is the table column.
        Dim objmap As ObjectMap = New ObjectMap(GetType(TTrackback), "blog_TrackBack")
        objmap.MemberMaps.Add("ID", "tb_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("LogID", "log_ID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Url", "tb_URL", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Title", "tb_Title", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Blog", "tb_Blog", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Excerpt", "tb_Excerpt", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("PostTime", "tb_PostTime", DbFieldTypes.datetime, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("IP", "tb_IP", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Agent", "tb_Agent", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        Return objmap
    End Function
    Shared Function GetObjectMapComment() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TComment), "blog_Comment")
        ' Each entity's key member is the only one added with MemberMapTypes.Db; the other plain
        ' columns use Normal.
        objmap.MemberMaps.Add("ID", "comm_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("LogID", "log_ID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("AuthorID", "comm_AuthorID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Author", "comm_Author", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Content", "comm_Content", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Email", "comm_Email", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Homepage", "comm_HomePage", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("PostTime", "comm_PostTime", DbFieldTypes.datetime, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("IP", "comm_IP", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Agent", "comm_Agent", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        Return objmap
    End Function
    Shared Function GetObjectMapUser() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TUser), "blog_Member")
        objmap.MemberMaps.Add("ID", "mem_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("Level", "mem_Level", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Name", "mem_Name", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Password", "mem_Password", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Sex", "mem_Sex", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Email", "mem_Email", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("MSN", "mem_MSN", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("QQ", "mem_QQ", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Homepage", "mem_Homepage", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("LastVisitTime", "mem_LastVisit", DbFieldTypes.datetime, MemberMapTypes.Normal)
        ' Member names do not always echo their column, for example Count is stored in
        ' mem_PostLogs, so queries must use the member name on the left.
        objmap.MemberMaps.Add("Count", "mem_PostLogs", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("CommentCount", "mem_PostComms", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Intro", "mem_Intro", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("LastVisitIP", "mem_IP", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        Return objmap
    End Function

    Shared Function GetObjectMapKeyword() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TKeyword), "blog_Keyword")
        objmap.MemberMaps.Add("ID", "key_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("Name", "key_Name", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Intro", "key_Intro", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Url", "key_URL", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        Return objmap
    End Function
    Shared Function GetObjectMapArticle() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TArticle), "blog_Article")
        objmap.MemberMaps.Add("ID", "log_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("CateID", "log_CateID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("AuthorID", "log_AuthorID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Level", "log_Level", DbFieldTypes.Int, MemberMapTypes.Normal)
        ' Alias is stored in the log_Url column, so a condition on [Alias] targets that column.
        objmap.MemberMaps.Add("Alias", "log_Url", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Title", "log_Title", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Intro", "log_Intro", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Content", "log_Content", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("IP", "log_IP", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("PostTime", "log_PostTime", DbFieldTypes.datetime, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("CommNums", "log_CommNums", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("ViewNums", "log_ViewNums", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("TrackbackNums", "log_TrackbackNums", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Tag", "log_Tag", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("IsTop", "log_IsTop", DbFieldTypes.Bit, MemberMapTypes.Normal)
        Return objmap
    End Function
    Shared Function GetObjectMapTag() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TTag), "blog_Tag")
        objmap.MemberMaps.Add("ID", "tag_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("Name", "tag_Name", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Intro", "tag_Intro", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Order", "tag_Order", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Count", "tag_Count", DbFieldTypes.Int, MemberMapTypes.Normal)
        Return objmap
    End Function
    Shared Function GetObjectMapTagArticle() As ObjectMap
        ' RecordID is the key column of the link table; each row joins one tag to one article and
        ' also stores the tag name and article title.
        Dim objmap As ObjectMap = New ObjectMap(GetType(TTagArticle), "blog_TagArticle")
        objmap.MemberMaps.Add("RecordID", "tag_log_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("TagID", "tag_ID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("TagName", "tag_Name", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("ArticleID", "log_ID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("ArticleTitle", "log_Title", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        ' log_ID is mapped twice, once as the plain ArticleID integer and once as the ArticleInfo
        ' reference to TArticle through that article's log_ID column.
        objmap.MemberMaps.Add("ArticleInfo", "log_ID", DbFieldTypes.Int, GetType(TArticle), "log_ID", MemberMapTypes.ManyToOne)
        ' All three cascade flags are turned off, so querying, deleting or saving a link row
        ' leaves the related article untouched.
        objmap.MemberMaps("ArticleInfo").CascadedQuery = False
        objmap.MemberMaps("ArticleInfo").CascadedDelete = False
        objmap.MemberMaps("ArticleInfo").CascadedSave = False
        Return objmap
    End Function
    Shared Function GetObjectMapUploadFile() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TUploadFile), "blog_Upload")
        objmap.MemberMaps.Add("ID", "ul_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("AuthorID", "ul_AuthorID", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("FileSize", "ul_FileSize", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("FileName", "ul_FileName", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("PostTime", "ul_PostTime", DbFieldTypes.datetime, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Quote", "ul_Quote", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("DownNum", "ul_DownNum", DbFieldTypes.Int, MemberMapTypes.Normal)
        Return objmap
    End Function
    Shared Function GetObjectMapCategory() As ObjectMap
        Dim objmap As ObjectMap = New ObjectMap(GetType(TCategory), "blog_Category")
        objmap.MemberMaps.Add("ID", "cate_ID", DbFieldTypes.Int, MemberMapTypes.Db)
        objmap.MemberMaps.Add("Name", "cate_Name", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Count", "cate_Count", DbFieldTypes.Int, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Order", "cate_Order", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("Code", "cate_Code", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("ParentCode", "cate_ParentCode", DbFieldTypes.VarChar, MemberMapTypes.Normal)
        objmap.MemberMaps.Add("ParentID", "cate_ParentID", DbFieldTypes.Int, MemberMapTypes.Normal)
        ' A self-reference: Childs holds the TCategory rows whose cate_ParentID equals this
        ' category's cate_ID, so categories form a tree.
        objmap.MemberMaps.Add("Childs", "cate_ID", DbFieldTypes.Int, GetType(TCategory), "cate_ParentID", MemberMapTypes.OneToMany)
        ' With every cascade off, deleting or saving a parent does not carry over to its child
        ' categories.
        objmap.MemberMaps("Childs").CascadedDelete = False
        objmap.MemberMaps("Childs").CascadedQuery = False
        objmap.MemberMaps("Childs").CascadedSave = False
        Return objmap
    End Function
End Class
''' <summary>
''' Every method opens its own session from SessionFactory, so no state is shared between calls.
''' </summary>
Class KeywordManager
    Inherits BusinessRulesBase
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Returns False without touching the database when Name or Url is empty (Len of Nothing is 0).
    ''' Otherwise it saves and executes, then returns True.
    ''' </summary>
    Public Function Post(ByVal keyword As TKeyword) As Boolean
        If Len(keyword.Name) = 0 Then Return False
        If Len(keyword.Url) = 0 Then Return False
        Dim s As ISession = SessionFactory.CreateSession
        s.Save(keyword)
        s.Execute()
        Return True
    End Function
    ''' <summary>
    ''' Fills the caller's object in place; on a miss it returns False and leaves any object created
    ''' here with default values.
    ''' </summary>
    Public Function LoadInfoByID(ByVal keywordId As Integer, ByRef keyword As TKeyword) As Boolean
        ' Creating the object only when the caller passed Nothing keeps the caller's existing
        ' instance, which CopyFrom then overwrites.
        If IsNothing(keyword) Then keyword = New TKeyword
        Dim whereString As String = "[ID]=" + keywordId.ToString
        Dim s As ISession = SessionFactory.CreateSession
        s.ObjectMaps(GetType(TKeyword)).IsView = True
        Dim keywords() As TKeyword = s.Query(GetType(TKeyword), whereString, 1)
        If keywords Is Nothing OrElse keywords.Length <= 0 Then Return False
        keyword.CopyFrom(keywords(0))
        Return True
    End Function
    ''' <summary>
    ''' An id of 0 is rejected at once. Any other id must match a stored row, which is loaded and
    ''' passed to Delete.
    ''' </summary>
    Public Function Del(ByVal keywordId As Integer) As Boolean
        If keywordId = 0 Then Return False
        Dim whereString As String = "[ID]=" + keywordId.ToString
        Dim s As ISession = SessionFactory.CreateSession
        s.ObjectMaps(GetType(TKeyword)).IsView = True
        Dim keywords() As TKeyword = s.Query(GetType(TKeyword), whereString, 1)
        If keywords Is Nothing OrElse keywords.Length <= 0 Then Return False
        s.Delete(keywords(0))
        s.Execute()
        Return True
    End Function
End Class
''' <summary>
''' Builds comment queries and applies posting rules. Each method opens its own session.
''' </summary>
Class CommentManager
    Inherits BusinessRulesBase
    ''' <summary>
    ''' Returns one page of comments, newest first, filtered by owner, article, email, homepage and
    ''' content words. The total number of pages comes back through pageCount.
    ''' </summary>
    Public Function GetManagedComments(ByVal isRootUser As Boolean, ByVal userID As Integer, ByVal intLogID As Integer, ByVal strEmail As String, ByVal strURL As String, ByVal strContent As String, ByVal intPage As Integer, ByVal pageSize As Integer, ByRef pageCount As Integer) As TComment()
        ' Any page number of zero or less is treated as the first page.
        If intPage <= 0 Then
            intPage = 1
        End If
        ' Starting from 1=1 lets every optional filter below be appended with a leading AND.
        Dim whereString As String = "1=1"
        Dim s As ISession = SessionFactory.CreateSession
        ' These column and table names are read from the registered maps instead of being written
        ' literally, so the native SQL follows any change to the mappings.
        Dim commentTableName As String = s.ObjectMaps(GetType(TComment)).TableName
        Dim commentIDFieldName As String = s.ObjectMaps(GetType(TComment)).MemberMaps("ID").FieldName
        Dim commentAuthorIDFieldName As String = s.ObjectMaps(GetType(TComment)).MemberMaps("AuthorID").FieldName
        Dim commentLogIDFieldName As String = s.ObjectMaps(GetType(TComment)).MemberMaps("LogID").FieldName
        Dim commentEmailFieldName As String = s.ObjectMaps(GetType(TComment)).MemberMaps("Email").FieldName
        Dim commentUrlFieldName As String = s.ObjectMaps(GetType(TComment)).MemberMaps("Homepage").FieldName
        Dim commentContentFieldName As String = s.ObjectMaps(GetType(TComment)).MemberMaps("Content").FieldName
        Dim articleTableName As String = s.ObjectMaps(GetType(TArticle)).TableName
        Dim articleIDFieldName As String = s.ObjectMaps(GetType(TArticle)).MemberMaps("ID").FieldName
        Dim articleAuthorIDFieldName As String = s.ObjectMaps(GetType(TArticle)).MemberMaps("AuthorID").FieldName

        ' For a non-root user, keeps only comments the user wrote or comments on articles the user
        ' wrote. The article's author is found by a correlated subquery on the comment's log id.
        If isRootUser = False Then
            whereString = whereString & " AND ( ([" & commentAuthorIDFieldName & "]=" & userID & ") OR ((SELECT [" & articleAuthorIDFieldName & "] FROM [" & articleTableName & "] WHERE [" & articleTableName & "].[" & articleIDFieldName & "]=[" & commentTableName & "].[" & commentLogIDFieldName & "])=" & userID & " ) )"
        End If
        If intLogID > 0 Then
            whereString = whereString & " AND [" & commentLogIDFieldName & "] = " & intLogID
        End If
        ' Email and homepage filters are substring matches; single quotes are doubled so they stay
        ' inside the SQL literal.
        If IsNothing(strEmail) = False AndAlso strEmail.Trim <> "" Then
            whereString = whereString & " AND [" & commentEmailFieldName & "]  LIKE '%" & Replace(strEmail, "'", "''") & "%' "
        End If
        If IsNothing(strURL) = False AndAlso strURL.Trim <> "" Then
            whereString = whereString & " AND [" & commentUrlFieldName & "] LIKE '%" & Replace(strURL, "'", "''") & "%' "
        End If
        ' The content text is split on spaces and each non-empty word adds its own LIKE clause
        ' joined by AND. For example, "good post" keeps only comments containing both "good" and
        ' "post".
        If IsNothing(strContent) = False AndAlso strContent.Trim <> "" Then
            Dim items() As String = Split(strContent, " ")
            Dim i As Integer
            For i = LBound(items) To UBound(items)
                If Not (items(i) Is Nothing) And Trim(items(i)) <> "" Then
                    whereString = whereString & " AND ([" & commentContentFieldName & "] LIKE '%" & Replace(items(i), "'", "''") & "%') "
                End If
            Next
        End If
        ' ORDER BY is added only to this copy, because the count query below reuses whereString
        ' and needs it without an ORDER BY.
        Dim searchCondition As String = whereString + " ORDER BY [" + commentIDFieldName + "] DESC"
        ' Converts the page to a 1-based start row: with pageSize 10 and intPage 3, startIndex is
        ' 10*2+1 = 21, so rows 21 to 30 are returned.
        Dim startIndex As Integer = pageSize * (intPage - 1) + 1
        Dim pageItemCount As Integer = pageSize
        Dim messages() As TComment = s.QueryByNativeSearchCondition(GetType(TComment), searchCondition, startIndex, pageItemCount)
        ' Counts every row matching the same filters, ignoring paging.
        Dim countSql As String = "SELECT COUNT(*) FROM [" & commentTableName & "] WHERE " & whereString
        Dim count As Integer = CType(s.ExecuteScalarByNativeSql(countSql), Integer)
        ' Rounds up so a partial last page counts: 25 matches with pageSize 10 gives 2.5, and
        ' Ceiling makes that 3 pages.
        pageCount = CInt(Math.Ceiling(count / pageSize))
        Return messages
    End Function
    ''' <summary>
    ''' Returns at most maxcount comments ordered by id, newest first when desc is True and oldest
    ''' first otherwise.
    ''' </summary>
    Public Function GetOrderedComments(ByVal maxcount As Integer, ByVal desc As Boolean) As TComment()
        Dim s As ISession = SessionFactory.CreateSession
        s.ObjectMaps(GetType(TComment)).IsView = True
        Dim whereString As String = "1=1"
        If desc = True Then
            whereString = whereString & " ORDER BY [ID] DESC"
        Else
            whereString = whereString & " ORDER BY [ID] ASC"
        End If
        Dim cs() As TComment = s.Query(GetType(TComment), whereString, maxcount)
        Return cs
    End Function
    Public Function GetArticleComments(ByVal logID As Integer, ByVal desc As Boolean) As TComment()
        ' The ORDER BY is part of the condition string, and DESC is appended only when requested,
        ' so the default is ascending by id. No row limit is passed, so every comment of the
        ' article is returned.
        Dim whereString As String = "[LogID]=" & logID & " ORDER BY ID"
        If desc = True Then
            whereString = whereString & " DESC"
        End If
        Dim s As ISession = SessionFactory.CreateSession
        s.ObjectMaps(GetType(TComment)).IsView = True
        Dim cs() As TComment = s.Query(GetType(TComment), whereString)
        Return cs
    End Function
    ''' <summary>
    ''' Normalizes the comment, validates it, and saves it unless it repeats the latest stored
    ''' comment. The passed object is modified even when the method later returns False.
    ''' </summary>
    Public Function Post(ByVal comment As TComment, ByVal contentMax As Integer, ByVal usernameMax As Integer, ByVal emailMax As Integer, ByVal homepageMax As Integer, ByRef sameComment As Boolean) As Boolean
        Dim whereString As String
        If Len(comment.Homepage) > 0 AndAlso InStr(comment.Homepage, "http") = 0 Then
            comment.Homepage = "http://" & comment.Homepage
        End If
        'every comment's length can't above contentMax.
        If Len(comment.Content) > contentMax Then
            ' With contentMax 100 and 150 characters of content, the result is the first 100
            ' characters plus "...", 103 in all. Truncation runs before the length checks below.
            comment.Content = Left(comment.Content, contentMax) + "..."
        End If

        ' A comment must belong to an article and have an author and content; failing any of these
        ' returns False without setting sameComment.
        If comment.LogID = 0 Then Return False
        If Len(comment.Author) = 0 Then Return False
        If Len(comment.Content) = 0 Then Return False
        ' Each length limit applies only when it is greater than zero, so passing 0 disables that
        ' check.
        If usernameMax > 0 Then
            If Len(comment.Author) > usernameMax Then
                Return False
            End If
        End If
        If emailMax > 0 Then
            If Len(comment.Email) > emailMax Then
                Return False
            End If
        End If
        If homepageMax > 0 Then
            If Len(comment.Homepage) > homepageMax Then
                Return False
            End If
        End If
        Dim s As ISession = SessionFactory.CreateSession
        ' Only new comments, those with ID 0, get the repeat check; an existing comment is saved
        ' directly.
        If comment.ID = 0 Then
            whereString = "1=1 ORDER BY [ID] DESC"
            ' Fetches the single most recent comment by id to compare against.
            Dim cmms() As TComment = s.Query(GetType(TComment), whereString, 1)
            Dim oldContent, oldIp As String
            ' When no comment exists yet, oldIp and oldContent stay Nothing. Content was checked
            ' non-empty above, so the comparison below cannot match.
            If Not (cmms Is Nothing) AndAlso cmms.Length > 0 Then
                oldIp = cmms(0).IP
                oldContent = cmms(0).Content
            End If
            ' A repeat means both the IP and the final, possibly truncated, content equal the
            ' latest comment's. sameComment is only ever set to True here, so the caller should
            ' start it as False.
            If oldIp = comment.IP And oldContent = comment.Content Then
                sameComment = True
                Return False
            Else
                s.Save(comment)
                s.Execute()
            End If
        Else
            s.Save(comment)
            s.Execute()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Rejects an id of 0, otherwise loads the matching comment and deletes it; returns False when
    ''' no row matches.
    ''' </summary>
    Public Function Del(ByVal commentId As Integer) As Boolean
        If commentId = 0 Then Return False
        Dim whereString As String = "[ID] =" + commentId.ToString
        Dim s As ISession = SessionFactory.CreateSession
        Dim comments() As TComment = s.Query(GetType(TComment), whereString, 1)
        If comments Is Nothing OrElse comments.Length <= 0 Then Return False
        s.Delete(comments(0))
        s.Execute()
        Return True
    End Function
    ''' <summary>
    ''' Unlike the keyword version, ids of zero or less are rejected before any object is created or
    ''' any query runs.
    ''' </summary>
    Public Function LoadInfoByID(ByVal commentId As Integer, ByRef comment As TComment) As Boolean
        If commentId <= 0 Then Return False
        If IsNothing(comment) Then comment = New TComment
        Dim whereString As String = "[ID]=" + commentId.ToString
        Dim s As ISession = SessionFactory.CreateSession
        Dim comments() As TComment = s.Query(GetType(TComment), whereString, 1)
        If comments Is Nothing OrElse comments.Length <= 0 Then Return False
        comment.CopyFrom(comments(0))
        Return True
    End Function
    Public Function GetTotalCount() As Integer
        Dim s As ISession = SessionFactory.CreateSession
        ' Passing Nothing as the condition counts every comment in the table.
        Return s.QueryCount(GetType(TComment), Nothing)
    End Function
End Class

' Loads, pages, searches, counts, saves and deletes articles, and records which uploaded files
' each saved article quotes. Every method opens its own session from SessionFactory and sets that
' session's object maps before querying. Those settings mark TArticle or TTagArticle as a view,
' cascade a tag link to its article, or drop Content and Intro from the mapping. Filters are plain
' criteria strings built by concatenation, and paging passes a start index and a row count to
' Query. Writes queue Save or Delete on the session and commit with one Execute. Post chains into
' updateQuotedUploadFileInfo, which relies on the shared GetQuotedFileIds and GetQuotedFileNames
' parsers.
Imports System.Text.RegularExpressions
Imports com.galrefen.WSORM

Public Class ArticleManager
    Inherits BusinessRulesBase

    ''' <summary>
    ''' 分页方式获得标签对应的文章信息
    ''' </summary>
    ''' <param name="intTagId">标签编号</param>
    Public Function GetTagArticles(ByVal pagesize As Integer, ByVal intPage As Integer, ByVal intTagId As Integer) As TArticle()

        Dim strCriteria As String
        Dim intStartIndex As Integer
        Dim intMaxCount As Integer

        ' The tag id is an Integer, so the concatenated criteria can only carry digits; newest
        ' links come first by ArticleID.
        strCriteria = "(TagID=" + intTagId.ToString() + ") ORDER BY ArticleID DESC"

        ' Converts a 1-based page number to a 1-based start row; for example, page 3 with pagesize
        ' 10 gives start 21 and a count of 10.
        intStartIndex = (intPage - 1) * pagesize + 1
        intMaxCount = pagesize

        Dim s As ISession
        Dim rets As TTagArticle()
        s = SessionFactory.CreateSession()
        ' The settings apply only to this session: each link row loads its ArticleInfo through a
        ' cascaded query, and that article's Content member is dropped from the mapping.
        s.ObjectMaps(GetType(TTagArticle)).IsView = True
        s.ObjectMaps(GetType(TTagArticle)).MemberMaps("ArticleInfo").CascadedQuery = True

        s.ObjectMaps(GetType(TArticle)).IsView = True
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True

        rets = s.Query(GetType(TTagArticle), strCriteria, intStartIndex, intMaxCount)

        ' With no link rows the caller gets Nothing, not an empty array; links whose article did
        ' not load are skipped below, so the result can still be empty.
        If (rets Is Nothing OrElse rets.Length <= 0) Then
            Return Nothing
        End If

        Dim artis As New ArrayList
        Dim tagArti As TTagArticle
        For Each tagArti In rets
            If (tagArti.ArticleInfo IsNot Nothing) Then
                artis.Add(tagArti.ArticleInfo)
            End If
        Next

        Return CType(artis.ToArray(GetType(TArticle)), TArticle())

    End Function

    Public Function GetTagArticles(ByVal intTagID As Integer, ByVal minLevel As Integer, ByVal ignoreContent As Boolean, _
                                   ByVal ignoreIntro As Boolean, ByVal maxCount As Integer) As TArticle()

        Dim strCriteria As String
        strCriteria = "(TagID=" + intTagID.ToString() + ") ORDER BY ArticleID DESC"

        Dim s As ISession
        Dim rets As TTagArticle()
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TTagArticle)).IsView = True
        s.ObjectMaps(GetType(TTagArticle)).MemberMaps("ArticleInfo").CascadedQuery = True

        s.ObjectMaps(GetType(TArticle)).IsView = True
        If (ignoreContent) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        End If

        If (ignoreIntro) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        End If

        ' maxCount limits link rows before minLevel is checked in memory, so fewer than maxCount
        ' articles can come back even when more qualifying ones exist.
        rets = s.Query(GetType(TTagArticle), strCriteria, maxCount)

        If (rets Is Nothing OrElse rets.Length <= 0) Then
            Return Nothing
        End If

        Dim artis As New ArrayList
        Dim tagArti As TTagArticle
        For Each tagArti In rets
            ' Keeps only articles that loaded and whose Level is at least minLevel.
            If (tagArti.ArticleInfo IsNot Nothing AndAlso _
             tagArti.ArticleInfo.Level >= minLevel) Then
                artis.Add(tagArti.ArticleInfo)
            End If
        Next

        Return CType(artis.ToArray(GetType(TArticle)), TArticle())

    End Function

    ''' <summary>
    ''' 获取指定分类下最新的文章
    ''' </summary>
    Public Function GetCategoryArticles(ByVal intCateID As Integer, ByVal minLevel As Integer, ByVal ignoreContent As Boolean, _
                                            ByVal maxCount As Integer) As TArticle()

        Dim articles As TArticle()
        Dim strCriteria As String
        ' The ID>0 and Level bounds go to the database, so maxCount counts only matching rows,
        ' newest id first.
        strCriteria = "(ID>0) AND (Level>=" + minLevel.ToString() + ") AND (CateID=" + CStr(intCateID) + ") ORDER BY ID DESC"

        Dim s As ISession
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        If (ignoreContent) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        End If

        ' Unlike the tag queries, the Query result is returned as is, with no Nothing check or
        ' filtering.
        articles = s.Query(GetType(TArticle), strCriteria, maxCount)

        Return articles

    End Function


    Public Function GetAllArticles(ByVal minLevel As Integer, ByVal ignoreContent As Boolean, _
                                   ByVal maxCount As Integer) As TArticle()

        Dim articles As TArticle()
        Dim strCriteria As String
        ' The same query as GetCategoryArticles without the category filter.
        strCriteria = "(ID>0) AND (Level>=" + minLevel.ToString() + ") ORDER BY ID DESC"

        Dim s As ISession
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        If (ignoreContent) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        End If

        articles = s.Query(GetType(TArticle), strCriteria, maxCount)

        Return articles

    End Function

    Public Function GetArticlesByPage(ByVal pagesize As Integer, ByVal page As Integer, ByVal minLevel As Integer, _
                                      ByVal ignoreContent As Boolean, ByVal ignoreIntro As Boolean) As TArticle()

        Dim articles As TArticle()
        Dim intStartIndex As Integer
        Dim intMaxCount As Integer
        Dim strCriteria As String
        ' No ORDER BY is given, so row order on each page is whatever Query returns for this
        ' criteria.
        strCriteria = "Level>=" + minLevel.ToString()

        ' Page 1 starts at row 1; for example, pagesize 20 and page 4 give start 61.
        intStartIndex = pagesize * (page - 1) + 1
        intMaxCount = pagesize

        Dim s As ISession
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        ' Assigning the flags directly means False keeps Content or Intro mapped, rather than
        ' leaving an earlier setting in place.
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = ignoreContent
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = ignoreIntro

        articles = s.Query(GetType(TArticle), strCriteria, intStartIndex, intMaxCount)

        Return articles

    End Function

    Public Function GetTotalCount() As Integer

        Dim s As ISession
        s = SessionFactory.CreateSession()
        ' Passing Nothing as the criteria counts every article row, with no Level filter.
        Return s.QueryCount(GetType(TArticle), Nothing)

    End Function

    ''' <summary>
    ''' 获取指定月份存档的统计 
    ''' </summary>
    Public Function GetMonthArchivesStat(ByVal maxcount As Integer) As String()

        Dim ml As New ArrayList
        Dim strCriteria As String
        Dim s As ISession
        Dim articles As TArticle()
        Dim dtmFirstArticle As DateTime
        Dim dtmLatestArticle As DateTime
        Dim dtm As DateTime
        Dim lst As ArrayList
        Dim i, j, k As Integer
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True

        ' 找到发表的最后一篇文章
        strCriteria = "([Level]>1) ORDER BY [PostTime] DESC"
        ' Only Level above 1 counts, and a limit of 1 returns just the newest post; its month
        ' start becomes the upper end of the range.
        articles = s.Query(GetType(TArticle), strCriteria, 1)
        If (articles Is Nothing OrElse articles.Length <= 0) Then
            Return New String() {}
        End If
        dtmLatestArticle = articles(0).PostTime
        ' Truncating to the first of the month lets the month walk below compare whole months.
        dtmLatestArticle = New DateTime(dtmLatestArticle.Year, dtmLatestArticle.Month, 1)

        ' 找到发表的第一篇文章
        strCriteria = "([Level]>1) ORDER BY [PostTime] ASC"
        ' The oldest qualifying post gives the lower end; a second empty check is kept in case
        ' none is returned.
        articles = s.Query(GetType(TArticle), strCriteria, 1)
        If (articles Is Nothing OrElse articles.Length <= 0) Then
            Return New String() {}
        End If
        dtmFirstArticle = articles(0).PostTime
        dtmFirstArticle = New DateTime(dtmFirstArticle.Year, dtmFirstArticle.Month, 1)

        dtm = dtmFirstArticle
        ' Builds one "year-month" key per calendar month in the range, inclusive, without zero
        ' padding; for example, "Y-3".
        While (dtm <= dtmLatestArticle)
            ml.Add(dtm.Year.ToString() + "-" + dtm.Month.ToString())
            dtm = dtm.AddMonths(1)
        End While

        lst = New ArrayList

        Dim strMonth As String
        k = 1
        For Each strMonth In ml
            Dim intElements As Integer
            ' Splits the key back into year i and next month j; for month 12, j would be 13, so it
            ' rolls to month 1 of year i+1.
            i = CInt(Split(strMonth, "-")(0))
            j = CInt(Split(strMonth, "-")(1)) + 1
            If j > 12 Then
                i = i + 1
                j = 1
            End If
            ' Counts posts between the first of this month and the first of the next, using the
            ' unpadded key text as a date literal.
            strCriteria = "([Level]>1) AND [PostTime] BETWEEN '" + strMonth + "-1' AND '" + CStr(i) + "-" + CStr(j) + "-1'"
            intElements = s.QueryCount(GetType(TArticle), strCriteria)
            If (intElements > 0) Then
                ' A positive maxcount stops the loop once k passes it, so at most maxcount months
                ' come back; zero or less returns every month that has articles.
                If (maxcount > 0 AndAlso k > maxcount) Then
                    Exit For
                End If
                ' Each entry is the month key, a tab and the count, so callers split on vbTab.
                ' Months are counted oldest first, so a positive maxcount keeps the earliest
                ' months.
                lst.Add(strMonth + vbTab + intElements.ToString())
                k = k + 1
            End If
        Next
        Return CType(lst.ToArray(GetType(String)), String())

    End Function

    Public Function GetPrevious(ByVal maxcount As Integer) As TArticle()

        Dim articles As TArticle()
        Dim s As ISession
        Dim strCriteria As String

        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True

        ' The newest maxcount articles with Level above 1, loaded with all mapped members
        ' including Content.
        strCriteria = "(ID>0) AND (Level>1) ORDER BY ID DESC"

        articles = s.Query(GetType(TArticle), strCriteria, maxcount)

        Return articles

    End Function


    ''' <summary>
    ''' 搜索文章。
    ''' </summary>
    Public Function SearchArticles(ByVal strQuestion As String, ByVal searchCount As Integer) As TArticle()

        Dim articles As TArticle()
        Dim strWhere As String
        Dim strOrderBy As String
        Dim s As ISession
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        ' Doubling single quotes keeps the search text inside the quoted LIKE literals below.
        strQuestion = Replace(strQuestion, "'", "''")

        ' Unlike the other methods, this criteria starts with the WHERE keyword. A match in Title,
        ' Intro or Content counts, and only Level above 2 qualifies.
        strWhere = "WHERE (ID>0) AND (Level>2)AND (([Title] LIKE '%" + strQuestion + "%')" + _
                         " OR ([Intro] LIKE '%" + strQuestion + "%')" + _
                         " OR ([Content] LIKE '%" + strQuestion + "%'))"

        strOrderBy = " ORDER BY [ID] DESC"

        articles = s.Query(GetType(TArticle), strWhere + strOrderBy, searchCount)

        Return articles
    End Function

    ''' <summary>
    ''' 查询某天的文章
    ''' </summary>
    Public Function QueryDayArticles(ByVal y As Integer, ByVal m As Integer, ByVal d As Integer, _
                                     ByVal maxCount As Integer, _
                                     ByVal ignoreContent As Boolean, ByVal ignoreIntro As Boolean, ByVal desc As Boolean) As TArticle()

        Dim articles As TArticle()
        Dim strWhere As String
        Dim s As ISession
        Dim dt As DateTime

        ' Building the next day with AddDays handles month and year rollover; for example, day 31
        ' of month 12 gives day 1 of month 1 in year y+1.
        dt = New DateTime(y, m, d)
        dt = dt.AddDays(1)

        Dim y2 As Integer = dt.Year
        Dim m2 As Integer = dt.Month
        Dim d2 As Integer = dt.Day
        strWhere = "([Level]>2) And ([PostTime] BETWEEN '" + CStr(y) + "-" + _
            CStr(m) + "-" + CStr(d) + "' AND '" + _
            CStr(y2) + "-" + CStr(m2) + "-" + CStr(d2) + "')"

        ' With desc False no ORDER BY is added, so the order depends on Query.
        If (desc) Then
            strWhere = strWhere + " ORDER BY ID DESC"
        End If

        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        If (ignoreContent) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        End If

        If (ignoreIntro) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        End If

        articles = s.Query(GetType(TArticle), strWhere, maxCount)

        Return articles

    End Function


    Public Function GetManagedArticles(ByVal isRootUser As Boolean, ByVal userID As String, ByVal intCate As Integer, ByVal intLevel As Integer, ByVal strTitle As String, _
                                       ByVal intPage As Integer, ByVal pageSize As Integer, ByRef pageCount As Integer) As TArticle()

        If intPage <= 0 Then
            intPage = 1
        End If

        Dim intStartIndex As Integer
        Dim intMaxCount As Integer
        Dim s As ISession
        Dim articles As TArticle()
        ' "1=1" lets every later filter be appended with a leading AND, whatever combination
        ' applies.
        Dim strWhere As String = "1=1"
        Dim strCriterial As String
        Dim strOrderBy As String
        If isRootUser = False Then
            ' Val and Int turn the user id text into a whole number, so non-numeric input becomes
            ' 0 and no text reaches the SQL.
            strWhere = strWhere + " AND [AuthorID] = " + CStr(Int(Val(userID)))
        End If

        If intCate > 0 Then
            strWhere = strWhere + " AND [log_CateID] = " + CStr(intCate)
        End If

        If intLevel > 0 Then
            strWhere = strWhere + " AND [log_Level] = " + CStr(intLevel)
        End If

        ' Each space-separated word adds its own AND group, so every word must appear in at least
        ' one of Title, Intro, Content or Tag.
        If (IsNothing(strTitle) = False AndAlso strTitle.Trim() <> "") Then
            Dim str() As String = Split(strTitle, " ")
            Dim i As Integer
            For i = LBound(str) To UBound(str)
                Dim strWord As String = Replace(str(i), "'", "''")
                strWhere = strWhere + " AND ( ([Title] LIKE '%" + strWord + "%') OR ([Intro] LIKE '%" + strWord + "%') OR ([Content] LIKE '%" + strWord + "%') OR ([Tag] LIKE '%" + strWord + "%') ) "
            Next i
        End If
        ' The count uses the filter without ORDER BY, while the page query uses the ordered copy.
        strCriterial = strWhere
        strOrderBy = strWhere + " ORDER BY [ID] DESC"

        intStartIndex = (intPage - 1) * pageSize + 1
        intMaxCount = pageSize

        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True

        articles = s.Query(GetType(TArticle), strOrderBy, intStartIndex, intMaxCount)

        Dim the_count As Integer
        the_count = s.QueryCount(GetType(TArticle), strCriterial)
        ' Division with / is floating point, so 25 matches with pageSize 10 gives 2.5, and Ceiling
        ' gives 3 pages.
        pageCount = CInt(Math.Ceiling(the_count / pageSize))

        Return articles
    End Function


    ''' <summary>
    ''' 按月加载文章列表
    ''' </summary>
    Public Function QueryArticles(ByVal pagesize As Integer, ByVal intPage As Integer, ByVal intCateId As Integer, _
                                  ByVal intAuthorId As Integer, ByVal dtmYearMonth As Object) As TArticle()

        Dim strWhere As String
        Dim strOrderBy As String
        Dim intStartIndex As Integer
        Dim intMaxCount As Integer
        Dim s As ISession
        strWhere = " (ID>0) AND (Level>1) "

        If (intCateId > 0) Then
            strWhere = strWhere + "AND (CateID=" + CStr(intCateId) + ") "
        End If

        If (intAuthorId > 0) Then
            strWhere = strWhere + "AND (AuthorID=" + CStr(intAuthorId) + ") "
        End If

        ' IsDate accepts any value that converts to a date; only its year and month are used, and
        ' anything else skips the month filter.
        If (IsDate(dtmYearMonth)) Then
            Dim year1, month1, year2, month2 As Integer
            year1 = Year(CDate(dtmYearMonth))
            month1 = Month(CDate(dtmYearMonth))

            year2 = year1
            month2 = month1 + 1

            ' December rolls the upper bound to January of the next year.
            If (month1 = 12) Then
                year2 = year2 + 1
                month2 = 1
            End If
            strWhere = strWhere + "AND (PostTime BETWEEN '" + CStr(year1) + "-" + CStr(month1) + _
                           "-1' AND '" + CStr(year2) + "-" + CStr(month2) + "-1') "
        End If

        strOrderBy = "ORDER BY [ID] DESC"

        strWhere = strWhere + strOrderBy

        intStartIndex = (intPage - 1) * pagesize + 1
        intMaxCount = pagesize
        s = SessionFactory.CreateSession()

        Return s.Query(GetType(TArticle), strWhere, intStartIndex, intMaxCount)
    End Function

    Public Function LoadInfoByID(ByVal logId As Integer, ByVal arti As TArticle) As Boolean

        Dim articles As TArticle()
        Dim s As ISession
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True

        ' Matches by ID and takes the first row; on no match it returns False and leaves arti
        ' unchanged.
        articles = s.Query(GetType(TArticle), "ID=" + CStr(logId))
        If (articles Is Nothing OrElse articles.Length < 1) Then
            Return False
        End If

        ' Copies the loaded values into the caller's instance, which is how the result is
        ' returned.
        arti.CopyFrom(articles(0))

        Return True

    End Function

    Public Function GetPreviousArticle(ByVal id As Integer, ByVal ignoreContent As Boolean, ByVal ignoreExcerpt As Boolean) As TArticle
        Dim articles As TArticle()
        Dim s As ISession
        Dim strCriteria As String
        ' The nearest article with a lower ID and Level above 2, taken as the first row in
        ' descending ID order.
        strCriteria = "(Level>2) AND (ID<" + id.ToString() + ") ORDER BY ID DESC"

        ' 注意：没有按Priority的逆序排列
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        If (ignoreContent) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        End If
        If (ignoreExcerpt) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        End If
        articles = s.Query(GetType(TArticle), strCriteria, 1)
        If (articles Is Nothing OrElse articles.Length <= 0) Then
            Return Nothing
        Else
            Return articles(0)
        End If


    End Function

    Public Function GetNextArticle(ByVal id As Integer, ByVal ignoreContent As Boolean, ByVal ignoreExcerpt As Boolean) As TArticle
        Dim articles As TArticle()
        Dim s As ISession
        Dim strCriteria As String
        ' The mirror of GetPreviousArticle: the nearest higher ID, taken as the first row in
        ' ascending order.
        strCriteria = "(Level>2) AND (ID>" + id.ToString() + ") ORDER BY ID ASC"

        ' 注意：没有按Priority的逆序排列
        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).IsView = True
        If (ignoreContent) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        End If
        If (ignoreExcerpt) Then
            s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        End If
        articles = s.Query(GetType(TArticle), strCriteria, 1)
        If (articles Is Nothing OrElse articles.Length <= 0) Then
            Return Nothing
        Else
            Return articles(0)
        End If

    End Function

    ''' <summary>
    ''' 保存文章到数据库
    ''' </summary>
    ''' <param name="excerptMax">摘要最多包含的字符数</param>
    Public Function Post(ByVal arti As TArticle, ByVal excerptMax As Integer) As Boolean


        ' A zero CateID, AuthorID or Level, or an empty Title or Content, rejects the article
        ' before anything is written.
        If (arti.CateID = 0) Then
            Return False
        End If

        If (arti.AuthorID = 0) Then
            Return False
        End If

        If (arti.Level = 0) Then
            Return False
        End If

        If (Len(arti.Title) = 0) Then
            Return False
        End If

        If (Len(arti.Content) = 0) Then
            Return False
        End If

        If (Len(arti.Intro) = 0) Then
            ' A missing intro becomes the first excerptMax characters of Content plus "..."; for
            ' example, excerptMax 200 gives at most 203 characters.
            arti.Intro = Left(arti.Content, excerptMax) + "..."
        End If

        arti.Alias = FilterSQL(arti.Alias)

        Dim s As ISession
        s = SessionFactory.CreateSession()


        If (arti.Alias IsNot Nothing AndAlso arti.Alias <> "") Then
            ' Looks for another article with the same alias; when the match has this article's own
            ' ID, the alias stays as it is.
            Dim retVal As TArticle() = s.Query(GetType(TArticle), "Alias='" + Replace(arti.Alias, "'", "''") + "'", 1)
            If (retVal IsNot Nothing AndAlso retVal.Length > 0 AndAlso _
            arti.ID <> retVal(0).ID) Then
                ' 如果数据库已经有一条，并且不是该文章，而是另外一篇文章
                ' 则加上后缀
                Randomize()
                ' Each Int(9 * Rnd() + 1) is a digit from 1 to 9, so the alias gets "_" plus four
                ' such digits.
                arti.Alias = arti.Alias + "_" + CStr(Int((9 * Rnd()) + 1)) + CStr(Int((9 * Rnd()) + 1)) + _
                                CStr(Int((9 * Rnd()) + 1)) + CStr(Int((9 * Rnd()) + 1))
            End If
        End If

        ' Save is queued and Execute commits it before the upload quotes are updated, since those
        ' quotes store arti.ID.
        s.Save(arti)
        s.Execute()
        updateQuotedUploadFileInfo(arti)

        Return True

    End Function

    Private Function updateQuotedUploadFileInfo(ByVal arti As TArticle) As Boolean
        ' Content and Intro are scanned together, so a file referenced only in the intro is also
        ' recorded.
        Dim ids() As String = ArticleManager.GetQuotedFileIds(arti.Content + arti.Intro)
        Dim ids2() As String = ArticleManager.GetQuotedFileNames(arti.Content + arti.Intro)
        Dim ufl() As TUploadFile

        Dim s As ISession
        s = SessionFactory.CreateSession()
        Dim id As String
        For Each id In ids
            ' IsNumeric skips the trailing Nothing entry that GetQuotedFileIds leaves, and any
            ' other non-numeric value, before the id is put into the criteria.
            If (IsNumeric(id)) Then
                ufl = s.Query(GetType(TUploadFile), "ID=" + id)
                If ufl IsNot Nothing AndAlso ufl.Length > 0 Then
                    If ufl(0).Quote IsNot Nothing Then
                        ' Quote holds entries of the form "[id]||"; the InStr check keeps the same
                        ' article from being added twice to a file.
                        If InStr(ufl(0).Quote, "[" + CStr(arti.ID) + "]") <= 0 Then
                            ufl(0).Quote = ufl(0).Quote + "[" + CStr(arti.ID) + "]" + "||"
                            s.Save(ufl(0))
                        End If
                    Else
                        ufl(0).Quote = "[" + CStr(arti.ID) + "]" + "||"
                        s.Save(ufl(0))
                    End If
                End If

            End If

        Next

        Dim fn As String
        For Each fn In ids2
            If fn IsNot Nothing AndAlso fn <> "" Then
                ' Looks up the upload by its stored FileName, with single quotes doubled.
                ufl = s.Query(GetType(TUploadFile), "FileName='" + Replace(fn, "'", "''") + "'")
                If ufl IsNot Nothing AndAlso ufl.Length > 0 Then
                    If ufl(0).Quote IsNot Nothing Then
                        If InStr(ufl(0).Quote, "[" + CStr(arti.ID) + "]") <= 0 Then
                            ufl(0).Quote = ufl(0).Quote + "[" + CStr(arti.ID) + "]" + "||"
                            s.Save(ufl(0))
                        End If
                    Else
                        ufl(0).Quote = "[" + CStr(arti.ID) + "]" + "||"
                        s.Save(ufl(0))
                    End If
                End If
            End If
        Next
        ' All quote updates from both loops are committed together by this one Execute.
        s.Execute()

        Return True
    End Function


    ''' <summary>
    ''' 从数据库中删除掉文章
    ''' </summary>
    ''' <param name="articleId">文章编号</param>
    Public Function Del(ByVal articleId As Integer) As Boolean

        Dim arti() As TArticle
        Dim comms() As TComment
        Dim strCriteria As String
        Dim s As ISession

        s = SessionFactory.CreateSession()
        ' Only the ID is needed to delete, so Content and Intro are left out of the load.
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        strCriteria = "ID=" + articleId.ToString()
        arti = s.Query(GetType(TArticle), strCriteria, 1)
        If (arti Is Nothing OrElse arti.Length <= 0) Then
            Return False
        End If

        ' 首先删除所有对该文章的评论
        strCriteria = "[LogID] =" + CStr(articleId)
        ' Dependent comments, trackbacks and tag links are queued for deletion before the article,
        ' and all of them are committed by one Execute.
        comms = s.Query(GetType(TComment), strCriteria)
        If (comms IsNot Nothing) Then
            Dim comm As TComment
            For Each comm In comms
                s.Delete(comm)
            Next
        End If

        ' 其次删除所有该文章的引用通告
        strCriteria = "[LogID] =" + CStr(articleId)
        Dim tbacks() As TTrackback
        tbacks = s.Query(GetType(TTrackback), strCriteria)
        If (tbacks IsNot Nothing) Then
            Dim tback As TTrackback
            For Each tback In tbacks
                s.Delete(tback)
            Next
        End If

        '删除所有相关的标签
        strCriteria = "[ArticleID] =" + CStr(articleId)
        Dim tagArtis() As TTagArticle
        tagArtis = s.Query(GetType(TTagArticle), strCriteria)
        If (tagArtis IsNot Nothing) Then
            Dim tagArti As TTagArticle
            For Each tagArti In tagArtis
                s.Delete(tagArti)
            Next
        End If

        ' 最后删除文章
        s.Delete(arti(0))
        s.Execute()

        Return True

    End Function

    Public Function Statistic(ByVal articleId As Integer) As Boolean

        Dim arti As TArticle()
        Dim s As ISession
        Dim strCriteria As String
        strCriteria = "(ID=" + articleId.ToString() + ")"

        s = SessionFactory.CreateSession()
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Content").Ignored = True
        s.ObjectMaps(GetType(TArticle)).MemberMaps("Intro").Ignored = True
        arti = s.Query(GetType(TArticle), strCriteria, 1)
        If (arti Is Nothing OrElse arti.Length <= 0) Then
            Return False
        End If

        ' 统计评论数目
        strCriteria = "[log_ID] =" + CStr(articleId)
        ' Recounts comments and trackbacks and stores the counts on the article, so repeated calls
        ' give the same result.
        arti(0).CommNums = s.QueryCount(GetType(TComment), strCriteria)

        ' 统计引用通告数目
        strCriteria = "[log_ID] =" + CStr(articleId)
        arti(0).TrackbackNums = s.QueryCount(GetType(TTrackback), strCriteria)

        s.Save(arti(0))
        s.Execute()

        Return True

    End Function

    Public Shared Function GetQuotedFileIds(ByVal str As String) As String()
        Dim i As Integer = 0
        Dim hs As New Hashtable
        ' Matches tags of the form [UPLOAD=n] in any case and captures the digits.
        Dim strReg As String = "\[UPLOAD=(\d+)\]"
        Dim rg As New Regex(strReg, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Dim ms As MatchCollection = rg.Matches(str)
        Dim ret() As String
        Dim s As String
        For i = 0 To ms.Count - 1
            s = ms(i).Groups(1).Value
            ' The Hashtable removes duplicate ids; the order of the result follows the Hashtable,
            ' not the text.
            If hs.Contains(s) = False Then
                hs.Add(s, s)
            End If
        Next i

        ' ReDim takes an upper bound, so the array has hs.Count + 1 slots and its last element
        ' stays Nothing.
        ReDim ret(hs.Count)
        Dim entity As DictionaryEntry
        i = 0
        For Each entity In hs
            ret(i) = entity.Value.ToString()
            i = i + 1
        Next
        Return ret
    End Function

    Public Shared Function GetQuotedFileNames(ByVal str As String) As String()
        Dim i As Integer = 0
        Dim hs As New Hashtable
        ' One alternative captures a file name after "upload/" inside a [tag]...[/tag] pair, the
        ' other after "upload/" in an href or src attribute value.
        Dim strReg As String = "(?:\[[^\]]+\](?:[^\[])*upload\/([^\[|^\\|^\/]+)\[\/[^\]]+\])|(?:(?:href|src)=[""|\']{0,1}[^\s|^""|^>|^']*upload\/([^\s|^>]+)[""|>|\s\'])"

        Dim rg As New Regex(strReg, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Dim ms As MatchCollection = rg.Matches(str)
        Dim ret() As String
        Dim s As String
        For i = 0 To ms.Count - 1
            s = ms(i).Groups(1).Value
            If (s IsNot Nothing) Then
                If hs.Contains(s) = False Then
                    hs.Add(s, s)
                End If
            End If

            ' Only one alternative takes part in each match, and the other group's Value is an
            ' empty string; the caller skips empty names.
            s = ms(i).Groups(2).Value
            If (s IsNot Nothing) Then
                If hs.Contains(s) = False Then
                    hs.Add(s, s)
                End If
            End If

        Next i

        ' As in GetQuotedFileIds, the array ends with one Nothing slot beyond the collected names.
        ReDim ret(hs.Count)
        Dim entity As DictionaryEntry
        i = 0
        For Each entity In hs
            ret(i) = entity.Value.ToString()
            i = i + 1
        Next
        Return ret
    End Function


End Class

' Category business rules on top of an object-relational session layer. Each CategoryManager
' method creates its own session from the factory exposed by BusinessRulesBase, sets the TCategory
' mapping flags on that session, and then queries or writes. Every write follows Save or Delete
' with Execute. Deletion is guarded by child and article checks that raise
' NotEmptyCategoryException, one of several message-only exceptions under BusinessRulesException.
Imports com.galrefen.WSORM

Class CategoryManager
    Inherits BusinessRulesBase

    ''' <summary>
    ''' Recomputes the stored article total of one category and returns False when the category is
    ''' not found. For example, ID 7 with 12 articles whose CateID is 7 stores Count = 12 and
    ''' returns True.
    ''' </summary>
    Public Function UpdateArticleCount(ByVal categoryId As Integer) As Boolean
        Dim cate As TCategory()
        Dim count As Integer
        Dim strSearchSql As String

        Dim session As ISession = SessionFactory.CreateSession()
        strSearchSql = "[ID] =" & categoryId
        ' Only the first element of the result is used below.
        cate = CType(session.Query(GetType(TCategory), strSearchSql, 1), TCategory())

        If IsNothing(cate) OrElse cate.Length() = 0 Then
            Return False
        End If

        strSearchSql = "[CateID]=" & categoryId.ToString()
        count = session.QueryCount(GetType(TArticle), strSearchSql)

        cate(0).Count = count
        session.Save(cate(0))
        session.Execute()

        Return True
    End Function

    Public Function GetTreeViewCategories() As TCategory()
        Dim session As ISession = SessionFactory.CreateSession()
        ' The cascaded query on Childs is enabled before querying so that each root comes back
        ' with its children. Roots are rows whose ParentID is null or 0, sorted by Order.
        session.ObjectMaps(GetType(TCategory)).MemberMaps("Childs").CascadedQuery = True
        Dim infos As TCategory() = CType(session.Query(GetType(TCategory), "(ParentID IS NULL OR ParentID=0) ORDER BY [Order]"), TCategory())
        Return infos
    End Function

    Public Function GetOrderedCategories() As TCategory()
        Dim session As ISession = SessionFactory.CreateSession()
        session.ObjectMaps(GetType(TCategory)).IsView = True
        session.ObjectMaps(GetType(TCategory)).MemberMaps("Childs").CascadedQuery = False
        ' The result is a flat list because Childs is not cascaded, and ID breaks ties between
        ' equal Order values.
        Dim infos As TCategory() = CType(session.Query(GetType(TCategory), "1=1 ORDER BY [Order] ASC, ID ASC"), TCategory())

        Return infos
    End Function

    Public Function GetCategories() As TCategory()
        Dim session As ISession = SessionFactory.CreateSession()
        session.ObjectMaps(GetType(TCategory)).IsView = True
        session.ObjectMaps(GetType(TCategory)).MemberMaps("Childs").CascadedQuery = False
        Dim infos As TCategory() = CType(session.Query(GetType(TCategory)), TCategory())

        Return infos
    End Function

    ''' <summary>
    ''' A new category (ID 0 or less) skips the self-parent check, while ID 5 with ParentID 5
    ''' returns False. Len of Nothing is 0, so a missing name is rejected as well as an empty one.
    ''' </summary>
    Public Function Post(ByVal category As TCategory) As Boolean
        Dim session As ISession = SessionFactory.CreateSession()

        If category.ID > 0 AndAlso category.ID = category.ParentID Then
            Return False
        End If

        If Len(category.Name) = 0 Then
            Return False
        End If

        session.Save(category)
        session.Execute()
        Return True
    End Function

    ''' <summary>
    ''' The method fills the caller's object rather than replacing it, so other references to that
    ''' object see the loaded values. If cate was Nothing, it receives a new TCategory even when the
    ''' lookup returns False.
    ''' </summary>
    Public Function LoadInfoByID(ByVal cateId As Integer, ByRef cate As TCategory) As Boolean
        If IsNothing(cate) Then
            cate = New TCategory()
        End If

        Dim strSearchSql As String
        Dim infos() As TCategory

        strSearchSql = "[ID]=" & cateId
        Dim session As ISession = SessionFactory.CreateSession()
        session.ObjectMaps(GetType(TCategory)).IsView = True
        infos = CType(session.Query(GetType(TCategory), strSearchSql, 1), TCategory())
        If infos Is Nothing OrElse infos.Length = 0 Then
            Return False
        End If

        cate.CopyFrom(infos(0))

        Return True
    End Function

    Public Function Del(ByVal categoryId As Integer) As Boolean
        ' ID 0 is rejected without touching the database.
        If categoryId = 0 Then
            Return False
        End If

        Dim cate As TCategory()
        Dim strSearchSql As String
        Dim article() As TArticle

        strSearchSql = "[ID]=" & categoryId.ToString()
        Dim session As ISession = SessionFactory.CreateSession()

        'Get Cate
        session.ObjectMaps(GetType(TCategory)).MemberMaps("Childs").CascadedQuery = True
        ' With Childs cascaded on the query, the check below can see any children. Cascaded delete
        ' is off, so removing this row does not reach child records.
        session.ObjectMaps(GetType(TCategory)).MemberMaps("Childs").CascadedDelete = False
        cate = CType(session.Query(GetType(TCategory), strSearchSql, 1), TCategory())
        If cate Is Nothing OrElse cate.Length = 0 Then
            Return False
        End If

        If cate(0).Childs IsNot Nothing AndAlso cate(0).Childs.Length > 0 Then
            Throw New NotEmptyCategoryException("Category IS NOT empty!")
        End If

        'get article
        strSearchSql = "[CateID]=" & categoryId.ToString()
        ' Any article still pointing at this category blocks deletion, and a single match is
        ' enough.
        article = CType(session.Query(GetType(TArticle), strSearchSql, 1), TArticle())
        If article IsNot Nothing AndAlso article.Length > 0 Then
            Throw New NotEmptyCategoryException("Category IS NOT empty!")
        End If

        session.Delete(cate(0))
        session.Execute()

        Return True
    End Function
End Class

''' <summary>
''' Root of the business-rule exceptions, so callers can catch it to handle any subclass below. Each
''' subclass only passes its message on.
''' </summary>
Public Class BusinessRulesException
    Inherits System.ApplicationException
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class IncorrectUserNameOrPasswordException
    Inherits BusinessRulesException
    '
    ' 为简单起见，所有异常构造函数定义为采用错误信息的简单形式
    '
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class NotEmptyCategoryException
    Inherits BusinessRulesException
    '
    ' 为简单起见，所有异常构造函数定义为采用错误信息的简单形式
    '
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class IncorrectUrlException
    Inherits BusinessRulesException
    '
    ' 为简单起见，所有异常构造函数定义为采用错误信息的简单形式
    '
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class NotEnoughPowerException
    Inherits BusinessRulesException
    '
    ' 为简单起见，所有异常构造函数定义为采用错误信息的简单形式
    '
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class DeleteUserException
    Inherits BusinessRulesException
    '
    ' 为简单起见，所有异常构造函数定义为采用错误信息的简单形式
    '
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public MustInherit Class BusinessRulesBase

    ''' <summary>
    ''' Every access returns the factory held by com.galrefen.WSBLog.ORM, so all derived managers
    ''' draw their sessions from it.
    ''' </summary>
    Public ReadOnly Property SessionFactory() As com.galrefen.WSORM.SessionFactory
        Get
            Return com.galrefen.WSBLog.ORM.SessionFactory
        End Get
    End Property

    '''	<summary>
    '''	 把Sql语句中不能通过的字符转为可以通过的字符(将“'”转换成“''”*)
    '''	</summary>
    '''	<param name="strSQL"></param>
    '''	<returns></returns>
    '''	<remarks></remarks>
    Protected Function FilterSQL(ByVal strSQL As String) As String
        ' Nothing and empty input return an empty string. Otherwise each single quote is doubled,
        ' so it's becomes it''s and can sit inside a quoted SQL literal.
        If IsNothing(strSQL) Or StrComp(strSQL, "") = 0 Then
            Return ""
        End If
        Return Replace(strSQL, "'", "''")
    End Function
End Class

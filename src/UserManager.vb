' Manages TUser records through a session created fresh in each method. It recounts a user's
' articles and comments, lists users with paging, checks a name and password at login, and applies
' Level-based power rules when users are created, edited or deleted. Deleting a user also removes
' that user's comments, articles and upload records, and all of these deletions are committed
' together by one Execute call. Text values go into single-quoted filter literals with embedded
' quotes doubled.
Imports com.galrefen.WSORM

Public Class UserManager : Inherits BusinessRulesBase

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Counts the TArticle rows whose AuthorID is this user and stores that number in the user's
    ''' Count field. Returns False and writes nothing when no user has this ID.
    ''' </summary>
    Public Function UpdateArticleCount(ByVal userId As Integer) As Boolean
        Dim session As ISession = SessionFactory.CreateSession
        Dim clause As String = "[ID]=" & userId.ToString
        Dim users() As TUser = CType(session.Query(GetType(TUser), clause, 1), TUser())
        If users Is Nothing OrElse users.Length <= 0 Then
            Return False
        Else
            clause = "[AuthorID]=" & userId.ToString
            Dim count As Integer = session.QueryCount(GetType(TArticle), clause)
            users(0).Count = count
            session.Save(users(0))
            session.Execute()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same pattern as UpdateArticleCount, but counts TComment rows into CommentCount.
    ''' </summary>
    Public Function UpdateCommentCount(ByVal userId As Integer) As Boolean
        Dim session As ISession = SessionFactory.CreateSession
        Dim clause As String = "[ID]=" & userId.ToString
        Dim users() As TUser = CType(session.Query(GetType(TUser), clause, 1), TUser())
        If users Is Nothing OrElse users.Length <= 0 Then
            Return False
        Else
            clause = "[AuthorID]=" & userId.ToString
            Dim count As Integer = session.QueryCount(GetType(TComment), clause)
            users(0).CommentCount = count
            session.Save(users(0))
            session.Execute()
            Return True
        End If
    End Function


    ''' <summary>
    ''' Returns every user in ascending ID order. The Intro member is flagged Ignored on this
    ''' session's mapping before the query runs.
    ''' </summary>
    Public Function GetUsers() As TUser()
        Dim session As ISession = SessionFactory.CreateSession
        session.ObjectMaps(GetType(TUser)).IsView = True
        session.ObjectMaps(GetType(TUser)).MemberMaps("Intro").Ignored = True
        Dim clause As String = "1=1 ORDER BY [ID] ASC"
        Dim result As TUser() = CType(session.Query(GetType(TUser), clause), TUser())
        Return result
    End Function

    ''' <summary>
    ''' A non-root caller's filter matches only their own ID, so they get at most one row and one
    ''' page. The paging arithmetic and pagecount rounding work as in the upload listing, and
    ''' pagesize must be nonzero.
    ''' </summary>
    Public Function GetManagedUserList(ByVal isRootUser As Boolean, ByVal currentUserID As Integer, ByVal intPage As Integer, ByVal pagesize As Integer, ByRef pagecount As Integer) As TUser()
        ' Page numbers of zero or below are treated as page 1, so the starting row is never below
        ' 1.
        If intPage <= 0 Then intPage = 1
        Dim clause As String = "1=1"
        If Not isRootUser Then
            clause &= " AND [ID]=" & currentUserID.ToString
        End If
        Dim orderedClause As String = clause & " ORDER BY [ID] ASC"

        Dim fromNumber As Integer = (intPage - 1) * pagesize + 1
        Dim tNumber As Integer = pagesize
        Dim session As ISession = SessionFactory.CreateSession
        session.ObjectMaps(GetType(TUser)).IsView = True
        Dim result As TUser() = CType(session.Query(GetType(TUser), orderedClause, fromNumber, tNumber), TUser())
        Dim rc As Integer = session.QueryCount(GetType(TUser), clause)
        pagecount = CInt(Math.Ceiling(rc / pagesize))
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when the name exists and the password matches. On success the stored
    ''' record is copied into user with its Password cleared. The two length checks throw
    ''' IncorrectUserNameOrPasswordException before any query runs.
    ''' </summary>
    Public Function Verify(ByVal user As TUser, ByVal strUserName As String, ByVal strPassword As String, ByVal usernameMax As Integer, ByVal passwordMax As Integer) As Boolean
        If Len(strUserName) > usernameMax Then
            Throw New IncorrectUserNameOrPasswordException("User Name exceed length!")
        End If
        ' The password must be exactly passwordMax characters long. With passwordMax 32, a
        ' 31-character or a 33-character password both throw.
        If Len(strPassword) <> passwordMax Then
            Throw New IncorrectUserNameOrPasswordException("Password exceed length!")
        End If

        Dim session As ISession = SessionFactory.CreateSession
        Dim clause As String = "[Name]='" & Replace(strUserName, "'", "''") & "'"
        Dim counts() As TUser = CType(session.Query(GetType(TUser), clause, 1), TUser())
        If counts Is Nothing OrElse counts.Length <= 0 Then
            Return False
        End If
        ' CompareTo returns 0 only for equal strings. Only the first user returned for the name is
        ' checked.
        If strPassword.CompareTo(counts(0).Password) = 0 Then
            If user Is Nothing Then user = New TUser
            user.CopyFrom(counts(0))
            user.Password = ""
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A lower Level number means more power, and Level must be 1 to 5. A new user (ID 0) needs a
    ''' Level number above the current user's. Users may edit themselves only without changing their
    ''' Level, and may edit others only when the other Level number, stored and new, is higher.
    ''' </summary>
    Public Function Edit(ByVal editedUser As TUser, ByVal currentUser As TUser) As Boolean
        ' A Level outside 1 to 5 throws NotEnoughPowerException, the same exception used for a
        ' lack of power.
        If editedUser.Level < 1 Or editedUser.Level > 5 Then
            Throw New NotEnoughPowerException("Not Enough Power to edit User info.")
        End If
        Dim result As Boolean
        Dim session As ISession = SessionFactory.CreateSession
        ' A current user at Level 2 may create users at Level 3, 4 or 5 only.
        If editedUser.ID = 0 Then
            ' New User
            If editedUser.Level <= currentUser.Level Then
                Throw New NotEnoughPowerException("Not Enough Power to edit User info.")
            End If
        Else
            'edit user
            If editedUser.ID = currentUser.ID And editedUser.Level <> currentUser.Level Then
                Throw New NotEnoughPowerException("Not Enough Power to edit User info.")
            End If
            If editedUser.ID <> currentUser.ID And editedUser.Level <= currentUser.Level Then
                Throw New NotEnoughPowerException("Not Enough Power to edit User info.")
            End If
            Dim oldUser As New TUser
            ' A nonzero ID that no longer exists throws BusinessRulesException instead of being
            ' saved as new.
            If LoadInfoByID(editedUser.ID, oldUser) Then
                ' Others may be edited only while their stored Level number is higher, too.
                If editedUser.ID <> currentUser.ID And oldUser.Level <= currentUser.Level Then
                    Throw New NotEnoughPowerException("Not Enough Power to edit User info.")
                End If
                ' An empty or Nothing password keeps the stored one, so the edit form can leave
                ' the password blank.
                If (editedUser.Password Is Nothing) OrElse Len(editedUser.Password) = 0 Then
                    editedUser.Password = oldUser.Password
                End If
            Else
                Throw New BusinessRulesException("CAN NOT Find the user's info!")
            End If
        End If

        session.Save(editedUser)
        session.Execute()
        result = True

        Return result
    End Function

    ''' <summary>
    ''' Only new users (ID 0) are accepted. When the trimmed name is already taken, userNameExist
    ''' becomes True and the result is False. A nonzero ID returns False without any query.
    ''' </summary>
    Public Function Register(ByVal newUser As TUser, ByVal currentUser As TUser, ByRef userNameExist As Boolean) As Boolean
        userNameExist = False
        Dim username As String = Replace(newUser.Name.Trim, "'", "''")
        Dim clause As String = "[Name]='" & username & "'"
        Dim session As ISession = SessionFactory.CreateSession
        If newUser.ID = 0 Then 'NEW USER
            Dim users() As TUser = CType(session.Query(GetType(TUser), clause, 1), TUser())
            If Not (users Is Nothing) AndAlso users.Length > 0 Then
                userNameExist = True
                Register = False
            Else
                session.Save(newUser)
                session.Execute()
                Return True
            End If

        Else
            'EDIT USER
            Return False
        End If


    End Function

    ''' <summary>
    ''' Returns False when no row matches, since the function value is assigned only on success. A
    ''' Nothing user is replaced by the loaded object; otherwise the record is copied into the
    ''' caller's instance.
    ''' </summary>
    Public Function LoadInfoByID(ByVal userid As Integer, ByRef user As TUser) As Boolean
        Dim session As ISession = SessionFactory.CreateSession
        Dim counts() As TUser = CType(session.Query(GetType(TUser), "ID=" & userid.ToString), TUser())
        If Not counts Is Nothing AndAlso counts.Length > 0 Then
            If user Is Nothing Then
                user = counts(0)
            Else
                user.CopyFrom(counts(0))
            End If
            LoadInfoByID = True
        End If
    End Function

    Public Function Del(ByVal userId As Integer, ByVal currentUser As TUser, ByRef uploadFiles() As TUploadFile) As Boolean
        Dim user As New TUser
        If LoadInfoByID(userId, user) Then
            ' The Level test runs first. Deleting yourself at Level 2, with a stored Level of 2,
            ' meets 2 <= 2 and throws NotEnoughPowerException. The self check is reached only when
            ' the stored Level is higher than currentUser.Level.
            If user.Level <= currentUser.Level Then
                Throw New NotEnoughPowerException("Not Enough Power to Delete User!")
            ElseIf currentUser.ID = user.ID Then
                Throw New DeleteUserException("Error:Can NOT Delete Yourself!")
            End If
        Else
            Return False
        End If
        Dim session As ISession = SessionFactory.CreateSession
        Dim clause As String = "[ID]=" & userId.ToString
        ' The user is queried again on this method's own session, so the final Delete works on an
        ' object loaded there.
        Dim users() As TUser = CType(session.Query(GetType(TUser), clause), TUser())
        If users Is Nothing OrElse users.Length <= 0 Then
            Return False
        End If
        clause = "[AuthorID]=" & userId.ToString
        ' Dependent comments, then articles, then uploads are marked for deletion before the user
        ' record itself.
        Dim comments() As TComment = CType(session.Query(GetType(TComment), clause), TComment())
        If Not comments Is Nothing Then
            Dim c As TComment
            For Each c In comments
                session.Delete(c)
            Next
        End If

        clause = "[AuthorID]=" & userId.ToString
        Dim articles() As TArticle = CType(session.Query(GetType(TArticle), clause), TArticle())
        If Not articles Is Nothing Then
            Dim a As TArticle
            For Each a In articles
                session.Delete(a)
            Next
        End If

        clause = "[AuthorID]=" & userId.ToString
        ' uploadFiles is ByRef, so the caller receives the upload records being deleted.
        uploadFiles = CType(session.Query(GetType(TUploadFile), clause), TUploadFile())
        If Not uploadFiles Is Nothing Then
            Dim file As TUploadFile
            For Each file In uploadFiles
                session.Delete(file)
            Next
        End If

        session.Delete(users(0))
        ' One Execute commits every Delete queued above on this session.
        session.Execute()
        Return True
    End Function

End Class

''' <summary>
''' Checks UserManager on a fresh database whose schema holds user 1, named admin, at level 1; a
''' lower level number means more power. NewUser creates accounts through Edit, with root as the
''' acting user. The tests then check Verify's password and length rules, which levels an editor may
''' create or change, and what Del refuses and removes.
''' </summary>
Public Class UserTests
    Implements IClassFixture(Of TestDatabase)

    Private ReadOnly db As TestDatabase
    Private ReadOnly um As New UserManager
    ''' <summary>
    ''' Acting user for NewUser, given only ID 1 and level 1.
    ''' </summary>
    Private ReadOnly root As New TUser With {.ID = 1, .Level = 1}

    Public Sub New(ByVal db As TestDatabase)
        Me.db = db
    End Sub

    Private Function NewUser(ByVal name As String, ByVal level As Integer) As TUser
        ' The stored password is the MD5 hex of the name, so each test user's login is known.
        Dim u As New TUser With {.Name = name, .Level = level, .Password = Md5Hex(name)}
        Assert.True(um.Edit(u, root))
        Return u
    End Function

    <Fact>
    Public Sub VerifyAcceptsTheRightPasswordOnlyAndThrowsOnBadLengths()
        Dim user As New TUser
        ' The limits are 20 for the name and 32 for the password hash. On success, user gets its
        ' ID and level filled in and its Password emptied.
        Assert.True(um.Verify(user, "admin", Md5Hex("admin123"), 20, 32))
        Assert.Equal(1, user.ID)
        Assert.Equal(1, user.Level)
        Assert.Equal("", user.Password)
        Assert.False(um.Verify(New TUser, "admin", Md5Hex("wrong"), 20, 32))
        Assert.False(um.Verify(New TUser, "nobody", Md5Hex("admin123"), 20, 32))
        ' A plain 8-character password is not 32 characters long, so it throws instead of
        ' returning False; a 21-character name throws too.
        Assert.Throws(Of IncorrectUserNameOrPasswordException)(Function() um.Verify(New TUser, "admin", "admin123", 20, 32))
        Assert.Throws(Of IncorrectUserNameOrPasswordException)(Function() um.Verify(New TUser, New String("a"c, 21), Md5Hex("admin123"), 20, 32))
    End Sub

    <Fact>
    Public Sub EditCreatesOnlyBelowOwnLevelAndKeepsOwnLevelAndPassword()
        Dim editor As TUser = NewUser("editor", 2)
        ' A level-2 editor may not create a user at its own level 2, nor at level 6.
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Edit(New TUser With {.Name = "same", .Level = 2}, editor))
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Edit(New TUser With {.Name = "bad", .Level = 6}, editor))
        Dim writer As New TUser With {.Name = "writer", .Level = 3, .Password = "p"}
        Assert.True(um.Edit(writer, editor))
        Assert.True(writer.ID > 0)
        ' Nor may it raise a level-3 user to level 2, raise itself to level 1 or change user 1.
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Edit(New TUser With {.ID = writer.ID, .Name = "writer", .Level = 2}, editor))
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Edit(New TUser With {.ID = editor.ID, .Name = "editor", .Level = 1}, editor))
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Edit(New TUser With {.ID = 1, .Name = "admin", .Level = 3}, editor))
        ' Renaming itself at its own level is allowed, and an empty password keeps the stored
        ' hash.
        Assert.True(um.Edit(New TUser With {.ID = editor.ID, .Name = "editor2", .Level = 2, .Password = ""}, editor))
        Dim stored As New TUser
        um.LoadInfoByID(editor.ID, stored)
        Assert.Equal("editor2", stored.Name)
        Assert.Equal(Md5Hex("editor"), stored.Password)
    End Sub

    <Fact>
    Public Sub DelRefusesSelfAndHigherOrEqualLevelsAndTakesTheUsersArticlesCommentsAndUploads()
        Dim boss As TUser = NewUser("boss", 2)
        Dim peer As TUser = NewUser("peer2", 2)
        Dim gone As TUser = NewUser("gone", 3)
        Dim files As TUploadFile() = Nothing
        ' Deleting user 1 or a peer at the same level throws NotEnoughPowerException; deleting
        ' oneself throws some BusinessRulesException type.
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Del(1, boss, files))
        Assert.Throws(Of NotEnoughPowerException)(Function() um.Del(peer.ID, boss, files))
        Assert.ThrowsAny(Of BusinessRulesException)(Function() um.Del(boss.ID, boss, files))
        For Each id As Integer In {gone.ID, boss.ID}
            db.Exec("INSERT INTO blog_Article (log_AuthorID) VALUES (@p0); INSERT INTO blog_Comment (comm_AuthorID) VALUES (@p0);" &
                    "INSERT INTO blog_Upload (ul_AuthorID, ul_FileName) VALUES (@p0, 'f')", id)
        Next
        ' Removing gone takes its article, comment and upload rows, and files comes back holding
        ' its single upload.
        Assert.True(um.Del(gone.ID, boss, files))
        Assert.Single(files)
        Assert.False(um.LoadInfoByID(gone.ID, New TUser))
        For Each q As String In {"blog_Article WHERE log_AuthorID", "blog_Comment WHERE comm_AuthorID", "blog_Upload WHERE ul_AuthorID"}
            Assert.Equal(0, CInt(db.Exec("SELECT COUNT(*) FROM " & q & "=@p0", gone.ID)))
            ' The rows belonging to boss stay.
            Assert.Equal(1, CInt(db.Exec("SELECT COUNT(*) FROM " & q & "=@p0", boss.ID)))
        Next
        ' Deleting a user that no longer exists returns False.
        Assert.False(um.Del(gone.ID, boss, files))
    End Sub
End Class

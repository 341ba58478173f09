Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Mono.Data.Sqlite

''' <summary>Where the checkout, its web root and the schema are.</summary>
Public Module Paths
    Public ReadOnly Property RepoRoot() As String
        Get
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(dir, "blog"))
                dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
            End While
            Return dir
        End Get
    End Property

    Public Function Md5Hex(ByVal text As String) As String
        Dim hash As Byte() = System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))
        Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
    End Function

    ''' <summary>Runs SQL with @p0, @p1 ... against a database file; returns the first value.</summary>
    Public Function Sql(ByVal dbFile As String, ByVal query As String, ByVal ParamArray args As Object()) As Object
        Using cn As New SqliteConnection("Data Source=" & dbFile & ";Version=3")
            cn.Open()
            Using cmd As New SqliteCommand(query, cn)
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Runs one INSERT against a database file and returns the new row's key.</summary>
    Public Function Insert(ByVal dbFile As String, ByVal query As String, ByVal ParamArray args As Object()) As Integer
        Return CInt(Sql(dbFile, query & "; SELECT last_insert_rowid()", args))
    End Function
End Module

''' <summary>
''' The database the managers use in this process (test.db, named in App.config), made anew from the
''' blog's schema for each test class that asks for it.
''' </summary>
Public Class TestDatabase
    Public Shared ReadOnly File As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "test.db")

    Public Sub New()
        If IO.File.Exists(File) Then IO.File.Delete(File)
        Sql(File, IO.File.ReadAllText(Path.Combine(RepoRoot, "web/App_Data/schema.sql")))
    End Sub

    Public Function Exec(ByVal query As String, ByVal ParamArray args As Object()) As Object
        Return Sql(File, query, args)
    End Function

    ''' <summary>Runs one INSERT and returns the new row's key.</summary>
    Public Function Insert(ByVal query As String, ByVal ParamArray args As Object()) As Integer
        Return Paths.Insert(File, query, args)
    End Function
End Class

''' <summary>
''' The blog started the README's way (./blog start) on a free port, from a copy of web/ with a
''' fresh database; stopped and removed after the tests that share it.
''' </summary>
Public Class BlogServer
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "blog-test-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Public ReadOnly Property Url() As String
        Get
            Return "http://127.0.0.1:" & Port & "/"
        End Get
    End Property

    Public Sub New()
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        CopyTree(Path.Combine(RepoRoot, "web"), Root)
        Dim db As String = Path.Combine(Root, "App_Data/blog.db")
        If IO.File.Exists(db) Then IO.File.Delete(db)
        If Directory.Exists(Path.Combine(Root, "CACHE")) Then Directory.Delete(Path.Combine(Root, "CACHE"), True)
        Run("start")
    End Sub

    Private Shared Sub CopyTree(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            IO.File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyTree(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Private Sub Run(ByVal command As String)
        Dim info As New ProcessStartInfo(Path.Combine(RepoRoot, "blog"), command)
        info.UseShellExecute = False
        info.EnvironmentVariables("BLOG_PORT") = Port.ToString()
        info.EnvironmentVariables("BLOG_ROOT") = Root
        Using p As Process = Process.Start(info)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("./blog " & command & " failed")
        End Using
    End Sub

    Public Function Exec(ByVal query As String, ByVal ParamArray args As Object()) As Object
        Return Sql(Path.Combine(Root, "App_Data/blog.db"), query, args)
    End Function

    ''' <summary>Runs one INSERT against the server's database and returns the new row's key.</summary>
    Public Function Insert(ByVal query As String, ByVal ParamArray args As Object()) As Integer
        Return Paths.Insert(Path.Combine(Root, "App_Data/blog.db"), query, args)
    End Function

    ''' <summary>Stores a category; returns its id.</summary>
    Public Function NewCategory(ByVal name As String) As Integer
        Return Insert("INSERT INTO blog_Category (cate_Name, cate_Order, cate_Count, cate_ParentID) VALUES (@p0, '1', 0, 0)", name)
    End Function

    ''' <summary>Stores an article by the administrator (in a new category of its title unless one is given); returns its id.</summary>
    Public Function NewArticle(ByVal title As String, Optional ByVal content As String = "content", Optional ByVal cate As Integer = 0,
                               Optional ByVal posted As String = "2026-12-01 10:00:00", Optional ByVal level As Integer = 4) As Integer
        If cate = 0 Then cate = NewCategory(title)
        Return Insert("INSERT INTO blog_Article (log_CateID, log_AuthorID, log_Level, log_Title, log_Intro, log_Content, log_PostTime, log_CommNums, log_ViewNums, log_TrackbackNums, log_Tag, log_IsTop) VALUES (@p0, 1, @p1, @p2, 'intro', @p3, @p4, 0, 0, 0, '', 0)", cate, level, title, content, posted)
    End Function

    ''' <summary>A client with its own cookies; logged in as the given user when a name is given.</summary>
    Public Function Client(Optional ByVal user As String = Nothing, Optional ByVal password As String = Nothing) As HttpClient
        Dim handler As New HttpClientHandler()
        handler.CookieContainer = New CookieContainer()
        handler.AllowAutoRedirect = False
        If user IsNot Nothing Then
            handler.CookieContainer.Add(New Uri(Url), New Cookie("username", user))
            handler.CookieContainer.Add(New Uri(Url), New Cookie("password", Md5Hex(password)))
        End If
        Dim c As New HttpClient(handler)
        c.BaseAddress = New Uri(Url)
        Return c
    End Function

    Public Function Admin() As HttpClient
        Return Client("admin", "admin123")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("stop")
        Directory.Delete(Root, True)
    End Sub
End Class

<CollectionDefinition("blog")>
Public Class BlogCollection
    Implements ICollectionFixture(Of BlogServer)
End Class

''' <summary>Reads of a response as text, following no redirect.</summary>
Public Module HttpText
    <Runtime.CompilerServices.Extension()>
    Public Function Text(ByVal client As HttpClient, ByVal path As String) As String
        Return client.GetStringAsync(path).Result
    End Function

    ''' <summary>Reads the verification code stored under name, digit by digit, from the images Validcode.aspx draws.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ShownCode(ByVal client As HttpClient, ByVal name As String) As String
        Dim code As String = ""
        For i As Integer = 1 To 4
            Dim digit As String = Convert.ToBase64String(client.GetByteArrayAsync("Validcode.aspx?name=" & name & "&id=" & i).Result)
            For d As Integer = 0 To 9
                If Convert.ToBase64String(VerificationCodeImage.GifImage(d)) = digit Then code &= d
            Next
        Next
        Return code
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Location(ByVal client As HttpClient, ByVal path As String) As String
        Return client.GetAsync(path).Result.Headers.Location.ToString()
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Post(ByVal client As HttpClient, ByVal path As String, ByVal ParamArray fields As String()) As HttpResponseMessage
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To fields.Length - 1 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return client.PostAsync(path, New FormUrlEncodedContent(pairs)).Result
    End Function
End Module

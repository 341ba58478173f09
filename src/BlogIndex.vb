''' <summary>
''' Keeps a blog-wide snapshot of categories, users, tags, month archive lines, a creation time and
''' a total article count, along with the plain record classes used for blog data. Assigning
''' Categories, Users or Tags rebuilds private Hashtable indexes from the new array, and the lookup
''' and count functions read only those indexes. Save and LoadBlogIndex move the public properties
''' to and from a UTF-8 XML file through XmlSerializer. The private indexes are never written and
''' exist only through the setters. The record classes hold public fields, and their CopyFrom
''' methods overwrite an existing instance field by field.
''' </summary>
Public Class BlogIndex
    Private _categories As TCategory()
    ''' <summary>
    ''' Maps ID to TCategory. Only the Categories setter builds it, so it stays Nothing until then,
    ''' and in that state the lookups below return Nothing or 0.
    ''' </summary>
    Private _categoriesIndexById As Hashtable
    Private _users As TUser()
    Private _usersIndexById As Hashtable
    Private _tags As TTag()
    Private _tagsIndexById As Hashtable
    ''' <summary>
    ''' Maps Name to TTag. When names repeat, only the first tag in array order is reachable here,
    ''' while every tag stays reachable by ID.
    ''' </summary>
    Private _tagsIndexByName As Hashtable
    ''' <summary>
    ''' Each line holds a date part, a tab and an article count, as parsed by GetMonthArticleCount.
    ''' </summary>
    Private _archives As String()
    Private _createTime As DateTime
    Private _totalArticleCount As Integer

    Public Property Categories() As TCategory()
        Get
            Return _categories
        End Get
        Set(ByVal Value As TCategory())
            _categories = Value
            ' A new table replaces the old index instead of clearing it, and a Nothing array
            ' leaves it empty rather than Nothing. IDs must be unique, because Hashtable.Add
            ' throws ArgumentException on a repeated key.
            Dim _index As New Hashtable
            Dim i As Integer
            If Not Value Is Nothing Then
                For i = 0 To Value.Length - 1
                    _index.Add(Value(i).ID, Value(i))
                Next
            End If
            _categoriesIndexById = _index
        End Set
    End Property

    Public Property Users() As TUser()
        Get
            Return _users
        End Get
        Set(ByVal Value As TUser())
            _users = Value
            ' Built the same way as the category index, keyed by TUser.ID.
            Dim _index As New Hashtable
            Dim i As Integer
            If Not Value Is Nothing Then
                For i = 0 To Value.Length - 1
                    _index.Add(Value(i).ID, Value(i))
                Next
            End If
            _usersIndexById = _index
        End Set
    End Property

    Public Property Tags() As TTag()
        Get
            Return _tags
        End Get
        Set(ByVal Value As TTag())
            _tags = Value

            Dim index As New Hashtable
            Dim i As Integer
            If Not Value Is Nothing Then
                For i = 0 To Value.Length - 1
                    index.Add(Value(i).ID, Value(i))
                Next
            End If
            _tagsIndexById = index

            ' A second pass is needed because names may repeat. The Contains check keeps the first
            ' tag for each name, whereas the ID pass above throws on a repeat. Example: tags 3 and
            ' 8 both named "x" leave tag 3 under "x".
            index = New Hashtable
            If Not Value Is Nothing Then
                For i = 0 To Value.Length - 1
                    If Not index.Contains(Value(i).Name) Then
                        index.Add(Value(i).Name, Value(i))
                    End If

                Next
            End If
            _tagsIndexByName = index
        End Set
    End Property

    Public Property Archives() As String()
        Get
            Return _archives
        End Get
        Set(ByVal Value As String())
            _archives = Value
        End Set
    End Property

    Public Property CreateTime() As DateTime
        Get
            Return _createTime
        End Get
        Set(ByVal Value As DateTime)
            _createTime = Value
        End Set
    End Property

    Public Property TotalArticleCount() As Integer
        Get
            Return _totalArticleCount
        End Get
        Set(ByVal Value As Integer)
            _totalArticleCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing both before any index exists and for an absent ID, so callers can't tell the
    ''' two cases apart.
    ''' </summary>
    Public Function GetCategoryInfoById(ByVal id As Integer) As TCategory
        Dim tableIndex As Hashtable = _categoriesIndexById
        If tableIndex Is Nothing Then
            Return Nothing
        End If
        If tableIndex.Contains(id) Then
            Return tableIndex(id)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Nothing is tallied here. The result is the Count field stored on the TCategory, only as
    ''' current as the array last assigned. Unknown IDs and a missing index both give 0.
    ''' </summary>
    Public Function GetCategoryArticleCount(ByVal intCateId As Integer) As Integer
        Dim index As Hashtable
        index = _categoriesIndexById

        If index Is Nothing Then
            Return 0
        End If
        If index.Contains(intCateId) Then
            Return CType(index.Item(intCateId), TCategory).Count
        Else
            Return 0
        End If

    End Function

    Public Function GetUserInfoById(ByVal id As Integer) As TUser
        Dim tableIndex As Hashtable = _usersIndexById
        If tableIndex Is Nothing Then
            Return Nothing
        End If
        If tableIndex.Contains(id) Then
            Return tableIndex(id)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same pattern, reading TUser.Count.
    ''' </summary>
    Public Function GetAuthorArticleCount(ByVal intAuthorId As Integer) As Integer
        Dim index As Hashtable
        index = _usersIndexById

        If index Is Nothing Then Return 0
        If index.Contains(intAuthorId) Then
            Return CType(index.Item(intAuthorId), TUser).Count
        Else
            Return 0
        End If
    End Function

    Public Function GetTagInfoById(ByVal id As Integer) As TTag

        Dim index As Hashtable = _tagsIndexById
        If index Is Nothing Then Return Nothing
        If index.Contains(id) Then
            Return CType(index.Item(id), TTag)
        Else
            Return Nothing
        End If

    End Function

    Public Function GetTagInfoByName(ByVal name As String) As TTag
        Dim index As Hashtable = _tagsIndexByName

        If index Is Nothing Then Return Nothing
        If index.Contains(name) Then
            Return CType(index.Item(name), TTag)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reads TTag.Count by ID. With only a name, look the tag up through GetTagInfoByName and read
    ''' its Count.
    ''' </summary>
    Public Function GetTagArticleCount(ByVal intTagId As Integer) As Integer

        Dim index As Hashtable
        index = _tagsIndexById

        If index Is Nothing Then
            Return 0
        End If
        If index.Contains(intTagId) Then
            Return CType(index.Item(intTagId), TTag).Count
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Scans the lines in order and returns the count of the first one whose year and month equal
    ''' dtMonth's; days are ignored. If none match, or Archives is Nothing, the function returns 0,
    ''' the default Integer value.
    ''' </summary>
    Public Function GetMonthArticleCount(ByVal dtMonth As DateTime) As Integer
        If _archives Is Nothing Then Return 0
        Dim count As Integer
        Dim year As Integer
        Dim month As Integer
        For Each arc As String In Me.Archives
            'format :"1999-01-01"
            Dim arcItems As String() = arc.Split(vbTab)
            ' Field 0 is the date text and field 1 the count. A line without a tab makes
            ' arcItems(1) throw IndexOutOfRangeException, and non-numeric parts make CType throw
            ' InvalidCastException.
            Dim strDate As String = arcItems(0)
            count = CType(arcItems(1), Integer)
            ' Year and month are the first two dash-separated pieces. Example: for a line whose
            ' date text is year Y, month 03, followed by a tab and 12, any dtMonth falling in
            ' month 3 of year Y yields 12.
            year = CType(strDate.Split("-"c)(0), Integer)
            month = CType(strDate.Split("-"c)(1), Integer)
            If dtMonth.Year = year And dtMonth.Month = month Then

                Return count
            End If
        Next

    End Function

    ''' <summary>
    ''' Overwrites filePath (append is False) with this instance as UTF-8 XML. Finally closes the
    ''' writer even when Serialize throws, so the file handle is released.
    ''' </summary>
    Public Sub Save(ByVal filePath As String)
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(BlogIndex))

        Dim writer As IO.StreamWriter = New IO.StreamWriter(filePath, False, Text.Encoding.UTF8)

        Try
            serializer.Serialize(writer, Me)
        Finally
            writer.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing only for a missing file. An existing file that fails to parse still throws
    ''' from Deserialize, after Finally has closed the reader. UTF-8 matches what Save writes.
    ''' </summary>
    Public Shared Function LoadBlogIndex(ByVal filepath As String) As BlogIndex
        If System.IO.File.Exists(filepath) = False Then
            Return Nothing
        Else
            Dim serializer As Xml.Serialization.XmlSerializer
            Dim reader As System.IO.StreamReader
            serializer = New Xml.Serialization.XmlSerializer(GetType(BlogIndex))
            reader = New System.IO.StreamReader(filepath, System.Text.Encoding.UTF8)
            Dim ret As BlogIndex
            Try
                ret = serializer.Deserialize(reader)
            Finally
                reader.Close()
            End Try
            Return ret
        End If
    End Function
End Class

''' <summary>
''' Count is the article total read by GetAuthorArticleCount. The initializers give a new instance
''' the name "guest", Level 5, Sex 0 and empty contact strings.
''' </summary>
Public Class TUser
    Public ID As Integer
    Public Level As Integer = 5
    Public Name As String = "guest"
    Public Password As String
    Public Sex As Integer = 0
    Public Email As String = ""
    Public MSN As String = ""
    Public QQ As String = ""
    Public Homepage As String = ""
    Public Intro As String = ""
    Public Count As Integer
    Public CommentCount As Integer
    Public LastVisitTime As DateTime
    Public LastVisitIP As String

    ''' <summary>
    ''' Copies all fourteen fields, Password included. A Nothing source throws
    ''' NullReferenceException at the first line.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As TUser)
        Me.ID = source.ID
        Me.Level = source.Level
        Me.Name = source.Name
        Me.Password = source.Password
        Me.Sex = source.Sex
        Me.Email = source.Email
        Me.MSN = source.MSN
        Me.QQ = source.QQ
        Me.Homepage = source.Homepage
        Me.Intro = source.Intro
        Me.Count = source.Count
        Me.CommentCount = source.CommentCount
        Me.LastVisitTime = source.LastVisitTime
        Me.LastVisitIP = source.LastVisitIP
    End Sub
End Class

Public Class TUploadFile
    Public ID As Integer
    Public AuthorID As Integer
    Public FileSize As Integer
    Public FileName As String
    Public PostTime As DateTime
    Public DownNum As Integer
    Public Quote As String

    ''' <summary>
    ''' Copies all seven fields and always returns True.
    ''' </summary>
    Public Function CopyFrom(ByVal source As TUploadFile) As Boolean
        Me.ID = source.ID
        Me.AuthorID = source.AuthorID
        Me.FileSize = source.FileSize
        Me.FileName = source.FileName
        Me.PostTime = source.PostTime
        Me.DownNum = source.DownNum
        Me.Quote = source.Quote
        Return True
    End Function
End Class

Public Class TTrackback

    Public ID As Integer

    Public LogID As Integer

    Public Url As String

    Public Title As String

    Public Blog As String

    Public Excerpt As String

    Public PostTime As DateTime

    Public IP As String

    Public Agent As String


    Public Sub CopyFrom(ByVal source As TTrackback)

        Me.ID = source.ID
        Me.LogID = source.LogID
        Me.Url = source.Url
        Me.Title = source.Title
        Me.Blog = source.Blog
        Me.Excerpt = source.Excerpt
        Me.PostTime = source.PostTime
        Me.IP = source.IP
        Me.Agent = source.Agent

    End Sub

End Class

''' <summary>
''' Joins one tag to one article, keeping the tag name and article title next to the IDs, plus the
''' full TArticle in ArticleInfo.
''' </summary>
Public Class TTagArticle
    Public RecordID As Integer
    Public TagID As Integer
    Public TagName As String
    Public ArticleID As Integer
    Public ArticleTitle As String
    Public ArticleInfo As com.galrefen.WSBLog.TArticle
End Class

''' <summary>
''' Count is the article total read by GetTagArticleCount.
''' </summary>
Public Class TTag

    Public ID As Integer
    Public Name As String
    Public Intro As String
    Public [Order] As Integer
    Public Count As Integer

    Public Sub CopyFrom(ByVal source As TTag)
        Me.ID = source.ID
        Me.Name = source.Name
        Me.Intro = source.Intro
        Me.Order = source.Order
        Me.Count = source.Count
    End Sub

End Class

Public Class TKeyword

    Public ID As Integer

    Public Name As String

    Public Intro As String

    Public Url As String

    Public Function CopyFrom(ByVal source As TKeyword) As Boolean
        Me.ID = source.ID
        Me.Name = source.Name
        Me.Intro = source.Intro
        Me.Url = source.Url
        Return True
    End Function

End Class

Public Class TComment


    Public ID As Integer

    Public LogID As Integer

    Public AuthorID As Integer

    Public Author As String

    Public Content As String

    Public Email As String

    Public Homepage As String

    Public PostTime As DateTime

    Public IP As String

    Public Agent As String


    Public Sub CopyFrom(ByVal source As TComment)

        Me.ID = source.ID
        Me.LogID = source.LogID
        Me.AuthorID = source.AuthorID
        Me.Author = source.Author
        Me.Content = source.Content
        Me.Email = source.Email
        Me.Homepage = source.Homepage
        Me.PostTime = source.PostTime
        Me.IP = source.IP
        Me.Agent = source.Agent

    End Sub

End Class

''' <summary>
''' Tree node: ParentID and ParentCode refer upward, and Childs holds the children. Order is a
''' String here, unlike TTag.Order.
''' </summary>
Public Class TCategory
    Public ID As Integer
    Public Name As String
    Public Intro As String
    Public Count As Integer
    Public [Order] As String
    Public Code As String
    Public ParentID As Integer
    Public ParentCode As String
    Public Childs As TCategory()


    ''' <summary>
    ''' Childs is copied by reference, so both instances share one child array afterwards. Always
    ''' returns True.
    ''' </summary>
    Public Function CopyFrom(ByVal source As TCategory) As Boolean

        Me.ID = source.ID
        Me.Name = source.Name
        Me.Intro = source.Intro
        Me.Count = source.Count
        Me.Order = source.Order
        Me.Code = source.Code
        Me.ParentID = source.ParentID
        Me.ParentCode = source.ParentCode
        Me.Childs = source.Childs
        Return True

    End Function
End Class

Public Class TArticle


    Public ID As Integer

    Public CateID As Integer

    Public AuthorID As Integer

    Public Level As Integer

    Public Title As String

    Public Intro As String

    Public Content As String

    Public PostTime As DateTime

    Public Tag As String

    Public [Alias] As String

    Public CommNums As Integer

    Public ViewNums As Integer

    Public TrackbackNums As Integer

    Public IP As String

    Public IsTop As Integer

    ''' <summary>
    ''' Copies every field except IP, which keeps this instance's current value. Always returns
    ''' True.
    ''' </summary>
    Public Function CopyFrom(ByVal source As TArticle) As Boolean

        Me.ID = source.ID
        Me.Tag = source.Tag
        Me.CateID = source.CateID
        Me.Title = source.Title
        Me.Intro = source.Intro
        Me.Content = source.Content
        Me.Level = source.Level

        Me.AuthorID = source.AuthorID

        Me.PostTime = source.PostTime
        Me.CommNums = source.CommNums
        Me.ViewNums = source.ViewNums
        Me.TrackbackNums = source.TrackbackNums
        Me.Alias = source.Alias
        Me.IsTop = source.IsTop


        Return True

    End Function
End Class

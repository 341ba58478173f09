' Builds an RSS 2.0 feed as an in-memory XmlDocument and returns it as a string or writes it to a
' file. The constructor creates the declaration, a stylesheet instruction and an rss root holding
' one channel. AddChannelAttribute and AddItem append children to that channel in call order, so
' channel elements added after items appear after them. Dates go through
' DateTimeHelper.ParseDateForRFC822 with the public TimeZone field, which should hold the offset
' text before any date is added.
Imports System
Imports System.Xml

Friend Class TRss2Export
    ' As RSS 2.0 was authored by Dave Winer, the reference is :
    'http://backend.userland.com/rss092

    Public TimeZone As String

    Private objXMLdoc As XmlDocument
    Private objXMLrss As XmlElement
    Private objXMLchannel As XmlElement
    Private fStrWebLink As String
    Private fStrAuthor As String

    Public Sub New()
        Dim objXMLdeclaration As XmlProcessingInstruction
        'Create XMLdocument
        objXMLdoc = New XmlDocument
        If Err.Number <> 0 Then
        End If
        'Add xml-stylesheet
        objXMLdeclaration = objXMLdoc.CreateProcessingInstruction("xml-stylesheet", "type=""text/css"" href=""css/rss.css""")
        ' On the empty document ChildNodes(0) is Nothing, and InsertBefore with Nothing appends.
        ' The declaration inserted next at position 0 then lands ahead of this instruction.
        objXMLdoc.InsertBefore(objXMLdeclaration, objXMLdoc.ChildNodes(0))
        objXMLdeclaration = Nothing
        'Add xml declaration
        objXMLdeclaration = objXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"" standalone=""yes""")
        objXMLdoc.InsertBefore(objXMLdeclaration, objXMLdoc.ChildNodes(0))
        objXMLdeclaration = Nothing
        'Add rss root node
        objXMLrss = objXMLdoc.CreateElement("rss")
        objXMLchannel = objXMLdoc.CreateElement("channel")
        objXMLrss.AppendChild(objXMLchannel)
        objXMLdoc.AppendChild(objXMLrss)
        'Add rss attributes
        objXMLrss.SetAttribute("version", "2.0")
        ' These attributes declare the dc, trackback, wfw and slash prefixes on the root for
        ' elements added later.
        objXMLrss.SetAttribute("xmlns:dc", "http://purl.org/dc/elements/1.1/")
        objXMLrss.SetAttribute("xmlns:trackback", "http://madskills.com/public/xml/rss/module/trackback/")
        objXMLrss.SetAttribute("xmlns:wfw", "http://wellformedweb.org/CommentAPI/")
        objXMLrss.SetAttribute("xmlns:slash", "http://purl.org/rss/1.0/modules/slash/")
    End Sub

    Public ReadOnly Property Xml() As String
        Get
            Xml = objXMLdoc.InnerXml
        End Get
    End Property

    Public Property WebLink() As String
        Get
            WebLink = fStrWebLink
        End Get
        Set(ByVal Value As String)
            fStrWebLink = Value
        End Set
    End Property

    Public Property Author() As String
        Get
            Author = fStrAuthor
        End Get
        Set(ByVal Value As String)
            fStrAuthor = Value
        End Set
    End Property

    Public Function AddChannelAttribute(ByVal title As String, ByVal value As Object) As Boolean
        ' title becomes the element name, so it must be a valid XML name, and repeating a name
        ' adds another element. A pubDate value goes through CDate and is written in RFC 822 form.
        ' Any other value is written with ToString, so it must not be Nothing.
        Dim objTitle As XmlElement = objXMLdoc.CreateElement(title)

        If title = "pubDate" Then
            value = ParseDateForRFC822(CDate(value))
        End If

        objTitle.InnerText = value.ToString
        objXMLchannel.AppendChild(objTitle)

        Return True
    End Function

    Public Function AddItem(ByVal title As String, ByVal author As String, ByVal link As String, ByVal pubDate As Date, ByVal guid As String, _
    ByVal description As String, ByVal category As String, ByVal comments As String, ByVal wfw_comment As String, _
    ByVal wfw_commentRss As String, ByVal trackback_ping As String) As Boolean
        Dim objItem As XmlElement = objXMLdoc.CreateElement("item")
        ' Len of Nothing is 0, so a Nothing or empty string leaves the element out.
        ' SelectSingleNode finds the child just appended because each name is added at most once
        ' per item.
        If Len(title) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("title"))
            objItem.SelectSingleNode("title").InnerText = title
        End If
        If Len(author) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("author"))
            objItem.SelectSingleNode("author").InnerText = author
        End If
        If Len(link) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("link"))
            objItem.SelectSingleNode("link").InnerText = link
        End If
        ' Len of a Date is its storage size, never 0, so every item gets a pubDate.
        If Len(pubDate) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("pubDate"))
            objItem.SelectSingleNode("pubDate").InnerText = ParseDateForRFC822(pubDate)
        End If
        If Len(guid) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("guid"))
            objItem.SelectSingleNode("guid").InnerText = guid
        End If
        If Len(description) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("description"))
            ' A CDATA section keeps HTML in the description from being entity-escaped.
            Dim objCData As XmlCDataSection = objXMLdoc.CreateCDataSection(description)
            objItem.SelectSingleNode("description").AppendChild(objCData)
            objCData = Nothing
        End If
        If Len(category) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("category"))
            objItem.SelectSingleNode("category").InnerText = category
        End If
        If Len(comments) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("comments"))
            objItem.SelectSingleNode("comments").InnerText = comments
        End If
        If Len(wfw_comment) > 0 Then
            ' Here the element returned by AppendChild is filled directly instead of being found
            ' by name.
            objItem.AppendChild(objXMLdoc.CreateElement("wfw:comment")).InnerText = wfw_comment
        End If
        If Len(wfw_commentRss) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("wfw:commentRss")).InnerText = wfw_commentRss
        End If
        If Len(trackback_ping) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("trackback:ping")).InnerText = trackback_ping
        End If
        objXMLchannel.AppendChild(objItem)

        Return True
    End Function

    Public Function SaveToFile(ByVal strFileName As String) As Boolean
        ' Save writes to the given path, and any I/O error propagates as an exception.
        objXMLdoc.Save(strFileName)
        Return True
    End Function

    Private Function ParseDateForRFC822(ByVal dtmDate As Date) As String

        Return DateTimeHelper.ParseDateForRFC822(dtmDate, TimeZone)

    End Function

End Class

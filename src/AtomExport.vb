' Builds an Atom 1.0 feed as an XmlDocument and writes it out. TAtom10Export owns the document.
' TAtomFeed, TAtomEntry, TAtomComment and TAtomTrackback each create one detached element in that
' shared document and fill it through write-only properties and methods, mostly via
' CommomAppendNode in the base class. The caller attaches comment and trackback nodes to an entry
' through GetComment. It then passes the feed element to GetFeed, which makes it the document
' root, and each entry element to GetEntry, which appends it under the feed. Both calls rewrite
' date text into RFC 3339 form using TimeZone, after which Xml or SaveToFile give the result.
Imports System
Imports System.Text
Imports System.Xml

'Atom 1.0 XML文件导出机制
Class TAtomTrackback
    Inherits TAtomElementBase
    ''' <summary>
    ''' The trackback element this builder fills. It stays detached from the document until Node is
    ''' appended somewhere, such as through TAtomEntry.GetComment. Every setter and method appends a
    ''' new child, so children follow call order and setting a property twice gives two elements.
    ''' </summary>
    Dim objTrackbackNode As XmlElement

    Public Sub New(ByVal xmlDoc As XmlDocument)
        MyBase.New(xmlDoc)
        objTrackbackNode = objXMLdoc.CreateElement("trackback")
    End Sub
    Public WriteOnly Property atomTitle() As String
        Set(ByVal Value As String)
            ' Title takes the html path of CommomAppendNode, so the value is wrapped in CDATA
            ' under type="html" and any markup in it is kept as written.
            objTrackbackNode.AppendChild(Me.CommomAppendNode("title", Value, "html"))
        End Set
    End Property
    Public WriteOnly Property atomPublished() As String
        Set(ByVal Value As String)
            ' No type is given, so the value becomes plain text. Once this node sits inside an
            ' entry, GetEntry rewrites it with CDate, so it must be text CDate can parse.
            objTrackbackNode.AppendChild(Me.CommomAppendNode("published", Value, ""))
        End Set
    End Property

    Public ReadOnly Property Node() As XmlNode
        Get
            Return objTrackbackNode
        End Get
    End Property
    ''' <summary>
    ''' strType selects the encoding in CommomAppendNode; any value other than "", "text", "html" or
    ''' "xhtml" leaves the content element empty.
    ''' </summary>
    Public Sub atomContent(ByVal strContent As String, ByVal strType As String)
        objTrackbackNode.AppendChild(Me.CommomAppendNode("content", strContent, strType))
    End Sub
    ''' <summary>
    ''' All three attributes are always set, so an empty argument still yields an attribute with an
    ''' empty value, e.g. type="".
    ''' </summary>
    Public Sub atomLink(ByVal strRel As String, ByVal strType As String, ByVal strHref As String)
        Dim objLink As XmlElement

        objLink = objXMLdoc.CreateNode(XmlNodeType.Element, "link", "")
        objLink.setAttribute("rel", strRel)
        objLink.setAttribute("type", strType)
        objLink.setAttribute("href", strHref)
        objTrackbackNode.AppendChild(objLink)
        objLink = Nothing
    End Sub
End Class

''' <summary>
''' Builds the feed element that GetFeed later makes the document root. Its own children are
''' appended here in call order, and entries added later by TAtom10Export.GetEntry come after them.
''' </summary>
Class TAtomFeed
    Inherits TAtomElementBase
    Dim objFeedNode As XmlElement

    Public Sub New(ByVal xmlDoc As XmlDocument)
        MyBase.New(xmlDoc)
        objFeedNode = objXMLdoc.CreateElement("feed")
    End Sub
    Public ReadOnly Property Node() As XmlElement
        Get
            Return objFeedNode
        End Get
    End Property
    ''' <summary>
    ''' A feed-level category is a plain text element, unlike TAtomEntry.atomCategory, which writes
    ''' term, scheme and label attributes.
    ''' </summary>
    Public WriteOnly Property atomCategory() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("category", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomIcon() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("icon", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomId() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("id", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomLogo() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("logo", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomRights() As String
        Set(ByVal Value As String)
            ' Rights uses the text path: the element gets type="text" and the value is a text
            ' node, so a character such as < is escaped on output rather than kept as markup.
            objFeedNode.AppendChild(Me.CommomAppendNode("rights", Value, "text"))
        End Set
    End Property
    Public WriteOnly Property atomSubtitle() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("subtitle", Value, "html"))
        End Set
    End Property
    Public WriteOnly Property atomTitle() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("title", Value, "html"))
        End Set
    End Property
    ''' <summary>
    ''' The value must be text CDate can read, because GetFeed converts every updated element under
    ''' the feed to RFC 3339 and CDate throws on anything it cannot parse.
    ''' </summary>
    Public WriteOnly Property atomUpdated() As String
        Set(ByVal Value As String)
            objFeedNode.AppendChild(Me.CommomAppendNode("updated", Value, ""))
        End Set
    End Property

    ''' <summary>
    ''' Appends an element named by strPerson with optional name, uri and email children, always in
    ''' that order whatever the argument order. A child is written only when its string is
    ''' non-empty; in Visual Basic Nothing compares equal to "", so Nothing is skipped too. If all
    ''' three are empty, an empty element is still appended. For example, ("author", "A", "", "")
    ''' gives an author element holding a single name child.
    ''' </summary>
    Public Sub atomPerson(ByVal strPerson As String, ByVal strName As String, ByVal strEmail As String, ByVal strUrl As String)
        Dim objPerson As XmlElement
        Dim objName As XmlElement
        Dim objUri As XmlElement
        Dim objText As XmlText
        Dim objEmail As XmlElement

        objPerson = objXMLdoc.CreateNode("element", strPerson, "")
        If strName <> "" Then
            objName = objXMLdoc.CreateNode("element", "name", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strName
            objName.AppendChild(objText)
            objPerson.AppendChild(objName)
            objText = Nothing
        End If
        If strUrl <> "" Then
            objUri = objXMLdoc.CreateNode("element", "uri", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strUrl
            objUri.AppendChild(objText)
            objPerson.AppendChild(objUri)
            objText = Nothing
        End If
        If strEmail <> "" Then
            objEmail = objXMLdoc.CreateNode("element", "email", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strEmail
            objEmail.AppendChild(objText)
            objPerson.AppendChild(objEmail)
            objText = Nothing
        End If

        objFeedNode.AppendChild(objPerson)
        objPerson = Nothing
    End Sub

    Public Sub atomLink(ByVal strRel As String, ByVal strType As String, ByVal strHref As String)
        Dim objLink As XmlElement

        objLink = objXMLdoc.CreateNode("element", "link", "")
        objLink.setAttribute("rel", strRel)
        objLink.setAttribute("type", strType)
        objLink.setAttribute("href", strHref)
        objFeedNode.AppendChild(objLink)
        objLink = Nothing
    End Sub

    ''' <summary>
    ''' The generator string becomes the element's text, while uri and version become attributes
    ''' that are written even when empty.
    ''' </summary>
    Public Sub atomGenerator(ByVal strGenerator As String, ByVal strUri As String, ByVal strVersion As String)
        Dim objGenerator As XmlElement
        Dim objText As XmlText

        objGenerator = objXMLdoc.CreateNode("element", "generator", "")
        objText = objXMLdoc.CreateNode("text", "", "")
        objText.Value = strGenerator
        objGenerator.SetAttribute("uri", strUri)
        objGenerator.SetAttribute("version", strVersion)
        objGenerator.AppendChild(objText)
        objFeedNode.AppendChild(objGenerator)
        objGenerator = Nothing
        objText = Nothing
    End Sub
End Class

''' <summary>
''' Builds one entry element. TAtom10Export.GetEntry converts its dates and then appends it under
''' the feed, so every date-bearing child, including those inside comment or trackback nodes
''' attached through GetComment, must be added before that call.
''' </summary>
Public Class TAtomEntry
    Inherits TAtomElementBase
    Dim objEntryNode As XmlElement

    Public Sub New(ByVal xmlDoc As XmlDocument)
        MyBase.New(xmlDoc)
        objEntryNode = objXMLdoc.CreateElement("entry")
    End Sub

    Public ReadOnly Property Node() As XmlElement
        Get
            Return objEntryNode
        End Get
    End Property
    Public WriteOnly Property atomSummary() As String
        Set(ByVal Value As String)
            objEntryNode.AppendChild(Me.CommomAppendNode("summary", Value, "html"))
        End Set
    End Property
    Public WriteOnly Property atomRights() As String
        Set(ByVal Value As String)
            ' Unlike the feed's rights, entry rights carry no type attribute and are stored as
            ' plain text.
            objEntryNode.AppendChild(Me.CommomAppendNode("rights", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomId() As String
        Set(ByVal Value As String)
            objEntryNode.AppendChild(Me.CommomAppendNode("id", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomUpdated() As String
        Set(ByVal Value As String)
            objEntryNode.AppendChild(Me.CommomAppendNode("updated", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomPublished() As String
        Set(ByVal Value As String)
            objEntryNode.AppendChild(Me.CommomAppendNode("published", Value, ""))
        End Set
    End Property
    Public WriteOnly Property atomTitle() As String
        Set(ByVal Value As String)
            objEntryNode.AppendChild(Me.CommomAppendNode("title", Value, "html"))
        End Set
    End Property
    Public WriteOnly Property atomTag() As String
        Set(ByVal Value As String)
            objEntryNode.AppendChild(Me.CommomAppendNode("tag", Value, ""))
        End Set
    End Property
    Public Sub atomContent(ByVal strContent As String, ByVal strType As String)
        objEntryNode.AppendChild(Me.CommomAppendNode("content", strContent, strType))
    End Sub
    ''' <summary>
    ''' Category is written as an empty element whose term, scheme and label are attributes; all
    ''' three are set even when empty.
    ''' </summary>
    Public Sub atomCategory(ByVal strTerm As String, ByVal strScheme As String, ByVal strLabel As String)
        Dim objLink As XmlElement

        objLink = objXMLdoc.CreateNode("element", "category", "")
        objLink.SetAttribute("term", strTerm)
        objLink.SetAttribute("scheme", strScheme)
        objLink.SetAttribute("label", strLabel)
        objEntryNode.AppendChild(objLink)
        objLink = Nothing
    End Sub
    ''' <summary>
    ''' Builds the person element the same way as TAtomFeed.atomPerson, but appends it to this
    ''' entry.
    ''' </summary>
    Public Sub atomPerson(ByVal strPerson As String, ByVal strName As String, ByVal strEmail As String, ByVal strUrl As String)
        Dim objPerson As XmlElement
        Dim objName As XmlElement
        Dim objUri As XmlElement
        Dim objEmail As XmlElement
        Dim objText As XmlText

        objPerson = objXMLdoc.CreateNode(XmlNodeType.Element, strPerson, "")
        If strName <> "" Then
            objName = objXMLdoc.CreateNode("element", "name", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strName
            objName.AppendChild(objText)
            objPerson.AppendChild(objName)
            objText = Nothing
        End If
        If strUrl <> "" Then
            objUri = objXMLdoc.CreateNode("element", "uri", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strUrl
            objUri.AppendChild(objText)
            objPerson.AppendChild(objUri)
            objText = Nothing
        End If
        If strEmail <> "" Then
            objEmail = objXMLdoc.CreateNode("element", "email", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strEmail
            objEmail.AppendChild(objText)
            objPerson.AppendChild(objEmail)
            objText = Nothing
        End If

        objEntryNode.AppendChild(objPerson)
        objPerson = Nothing
    End Sub
    Public Sub atomLink(ByVal strRel As String, ByVal strType As String, ByVal strHref As String)
        Dim objLink As XmlElement

        objLink = objXMLdoc.CreateNode(XmlNodeType.Element, "link", "")
        objLink.setAttribute("rel", strRel)
        objLink.setAttribute("type", strType)
        objLink.setAttribute("href", strHref)
        objEntryNode.AppendChild(objLink)
        objLink = Nothing
    End Sub

    ''' <summary>
    ''' Appends an already built node, such as TAtomComment.Node or TAtomTrackback.Node, as a child
    ''' of this entry. The node must come from the same XmlDocument, or AppendChild throws. A node
    ''' that already has a parent is moved here.
    ''' </summary>
    Public Sub GetComment(ByVal objCommentFeed As XmlNode)
        objEntryNode.AppendChild(objCommentFeed)
    End Sub
End Class

''' <summary>
''' Builds a detached comment element with title, published, content and person children; it reaches
''' the document only when its Node is passed to TAtomEntry.GetComment.
''' </summary>
Class TAtomComment
    Inherits TAtomElementBase
    Private objCommentNode As XmlElement

    Public Sub New(ByVal xmlDoc As XmlDocument)
        MyBase.New(xmlDoc)
        objCommentNode = objXMLdoc.CreateElement("comment")
    End Sub
    Public ReadOnly Property Node() As XmlNode
        Get
            Return objCommentNode
        End Get
    End Property
    Public WriteOnly Property atomTitle() As String
        Set(ByVal Value As String)
            objCommentNode.AppendChild(Me.CommomAppendNode("title", Value, "html"))
        End Set
    End Property
    Public WriteOnly Property atomPublished() As String
        Set(ByVal Value As String)
            objCommentNode.AppendChild(Me.CommomAppendNode("published", Value, ""))
        End Set
    End Property
    Public Sub atomContent(ByVal strContent As String, ByVal strType As String)
        objCommentNode.AppendChild(Me.CommomAppendNode("content", strContent, strType))
    End Sub
    Public Sub atomPerson(ByVal strPerson As String, ByVal strName As String, ByVal strEmail As String, ByVal strUrl As String)
        Dim objPerson As XmlElement
        Dim objName As XmlElement
        Dim objUri As XmlElement
        Dim objEmail As XmlElement

        Dim objText As XmlText

        objPerson = objXMLdoc.CreateNode(XmlNodeType.Element, strPerson, "")
        If strName <> "" Then
            objName = objXMLdoc.CreateNode(XmlNodeType.Element, "name", "")
            objText = objXMLdoc.CreateNode("text", "", "")
            objText.Value = strName
            objName.AppendChild(objText)
            objPerson.AppendChild(objName)
            objText = Nothing
        End If
        If strUrl <> "" Then
            objUri = objXMLdoc.CreateNode(XmlNodeType.Element, "uri", "")
            objText = objXMLdoc.CreateNode(XmlNodeType.Text, "", "")
            objText.Value = strUrl
            objUri.AppendChild(objText)
            objPerson.AppendChild(objUri)
            objText = Nothing
        End If
        If strEmail <> "" Then
            objEmail = objXMLdoc.CreateNode(XmlNodeType.Element, "email", "")
            objText = objXMLdoc.CreateNode(XmlNodeType.Text, "", "")
            objText.Value = strEmail
            objEmail.AppendChild(objText)
            objPerson.AppendChild(objEmail)
            objText = Nothing
        End If

        objCommentNode.AppendChild(objPerson)
        objPerson = Nothing
    End Sub
End Class

''' <summary>
''' Owns the output document. The element builders must be constructed with XmlDoc so that their
''' nodes can be appended into it.
''' </summary>
Class TAtom10Export
    ''' <summary>
    ''' This offset is passed to DateTimeHelper for every date rewrite. Set it before calling
    ''' GetFeed and GetEntry, since conversion happens inside those calls and a later change does
    ''' not touch text already converted.
    ''' </summary>
    Public TimeZone As String
    Private objXMLdoc As XmlDocument
    ''' <summary>
    ''' Starts as a placeholder feed element that is not attached to the document. GetFeed replaces
    ''' it with the caller's feed, so GetEntry must follow GetFeed; otherwise entries go under the
    ''' placeholder and never reach the output.
    ''' </summary>
    Private objXMLfeed As XmlElement

    Public ReadOnly Property XmlDoc() As XmlDocument
        Get
            Return objXMLdoc
        End Get
    End Property
    Public Sub New()
        On Error Resume Next
        Dim objPI As XmlProcessingInstruction

        objXMLdoc = New XmlDocument
        If Err.Number <> 0 Then
        End If
        ' Each instruction is inserted before the current first child. On the empty document
        ' ChildNodes(0) is Nothing, so the stylesheet instruction is simply appended, and the xml
        ' declaration, inserted next in front of it, ends up first.
        objPI = objXMLdoc.CreateProcessingInstruction("xml-stylesheet", "type=""text/css"" href=""css/atom.css""")
        objXMLdoc.InsertBefore(objPI, objXMLdoc.ChildNodes(0))
        objPI = Nothing
        objPI = objXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"" standalone=""yes""")
        objXMLdoc.InsertBefore(objPI, objXMLdoc.ChildNodes(0))
        objPI = Nothing
        objXMLfeed = objXMLdoc.CreateElement("feed")
    End Sub

    Public ReadOnly Property Xml() As String
        Get
            ' InnerXml serializes the whole document, processing instructions included, as one
            ' string without writing a file.
            Return objXMLdoc.InnerXml
        End Get
    End Property
    ''' <summary>
    ''' Makes the caller's feed the document root. This can succeed only once, because an
    ''' XmlDocument accepts a single root element.
    ''' </summary>
    Public Sub GetFeed(ByVal objAtomFeed As XmlElement)
        Dim i As Integer
        Dim ndlList As XmlNodeList

        objXMLfeed = objAtomFeed
        objXMLdoc.AppendChild(objXMLfeed)
        objXMLfeed.SetAttribute("xmlns", "http://www.w3.org/2005/Atom")
        ' GetElementsByTagName searches all descendants, so updated elements inside entries
        ' already under the feed are converted here as well. Each text is parsed with CDate and
        ' reformatted; a text CDate cannot read throws and stops the loop part way through.
        ndlList = objXMLfeed.GetElementsByTagName("updated")
        For i = 0 To ndlList.Count - 1
            ndlList(i).InnerText = Me.ParseDateForRFC3339(CDate(ndlList(i).InnerText))
        Next
        ndlList = Nothing
    End Sub
    Public Sub GetEntry(ByVal objEntryFeed As XmlElement)
        Dim i As Integer
        Dim ndlList As XmlNodeList

        ' Converts updated and then published texts anywhere inside the entry, including nested
        ' comment and trackback nodes, before the entry is appended under the feed.
        ndlList = objEntryFeed.GetElementsByTagName("updated")
        For i = 0 To ndlList.Count - 1
            ndlList(i).InnerText = Me.ParseDateForRFC3339(CDate(ndlList(i).InnerText))
        Next
        ndlList = Nothing
        ndlList = objEntryFeed.GetElementsByTagName("published")
        For i = 0 To ndlList.Count - 1
            ndlList(i).InnerText = Me.ParseDateForRFC3339(CDate(ndlList(i).InnerText))
        Next
        ndlList = Nothing
        objXMLfeed.AppendChild(objEntryFeed)
    End Sub
    ''' <summary>
    ''' Returns True whenever Save completes; a failing Save throws instead of returning False.
    ''' </summary>
    Public Function SaveToFile(ByVal strFileName As String) As Boolean
        objXMLdoc.Save(strFileName)
        Return True
    End Function
    ''' <summary>
    ''' Formatting is delegated to DateTimeHelper together with the current TimeZone.
    ''' </summary>
    Private Function ParseDateForRFC3339(ByVal dtmDate As DateTime) As String
        Return DateTimeHelper.ParseDateForRFC3339(dtmDate, Me.TimeZone)
    End Function
End Class

''' <summary>
''' Holds the document shared by all builders. Every node they create comes from it, so the nodes
''' can later be appended into TAtom10Export's document.
''' </summary>
Public MustInherit Class TAtomElementBase
    Protected objXMLdoc As XmlDocument

    Protected Sub New(ByVal xmlDoc As XmlDocument)
        objXMLdoc = xmlDoc
    End Sub
    ''' <summary>
    ''' Creates, but does not attach, an element named strElement whose content depends on strType.
    ''' An empty strType gives bare text with no type attribute. "text" and "xhtml" give a type
    ''' attribute plus an escaped text node, and "html" gives a type attribute plus a CDATA section.
    ''' Any other strType yields an empty element with no attribute. For example, ("title",
    ''' "&lt;b&gt;Hi&lt;/b&gt;", "html") gives &lt;title
    ''' type="html"&gt;&lt;![CDATA[&lt;b&gt;Hi&lt;/b&gt;]]&gt;&lt;/title&gt;, while with "text" the
    ''' same value serializes as &amp;lt;b&amp;gt;Hi&amp;lt;/b&amp;gt;.
    ''' </summary>
    Protected Function CommomAppendNode(ByVal strElement As String, ByVal strText As String, ByVal strType As String) As XmlNode
        Dim objResult As XmlElement
        Dim objText As XmlText
        Dim ojbCDText As XmlCDataSection

        objResult = objXMLdoc.CreateNode(XmlNodeType.Element, strElement, "")
        If strType = "" Then
            objText = objXMLdoc.CreateNode(XmlNodeType.Text, "", "")
            objText.Value = strText
            objResult.AppendChild(objText)
        ElseIf strType = "text" Then
            objResult.SetAttribute("type", strType)
            objText = objXMLdoc.CreateNode(XmlNodeType.Text, "", "")
            objText.Value = strText
            objResult.AppendChild(objText)
        ElseIf strType = "html" Then
            objResult.SetAttribute("type", strType)
            ojbCDText = objXMLdoc.CreateNode(XmlNodeType.CDATA, "", "")
            ojbCDText.Value = strText
            objResult.AppendChild(ojbCDText)
        ElseIf strType = "xhtml" Then
            objResult.SetAttribute("type", strType)
            objText = objXMLdoc.CreateNode(XmlNodeType.Text, "", "")
            objText.Value = strText
            objResult.AppendChild(objText)
        End If
        CommomAppendNode = objResult
        objResult = Nothing
    End Function
End Class

' Builds a sitemap XML document with a urlset root and appends one url element per AddItem call,
' in call order. The result is exposed as a string or written to a file. lastmod dates are written
' in ISO 8601 form through DateTimeHelper using the public TimeZone field, which should hold
' [+-]hhmm text before items are added.
Imports System
Imports System.Xml

Public Class TSiteMap
    Public TimeZone As String
    Private objXMLdoc As XmlDocument
    Private objXMLurlset As XmlElement

    Public Sub New()
        'Create XMLdocument
        objXMLdoc = New XmlDocument
        ' Once On Error Resume Next is active, a failing statement later in this constructor is
        ' skipped and the next one runs.
        On Error Resume Next
        If Err.Number <> 0 Then
        End If
        'Add xml declaration
        Dim objXMLdeclaration As XmlProcessingInstruction = objXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"" standalone=""yes""")
        objXMLdoc.InsertBefore(objXMLdeclaration, objXMLdoc.ChildNodes(0))
        objXMLdeclaration = Nothing
        'Add xml:urlset to document
        objXMLurlset = objXMLdoc.CreateElement("urlset")
        objXMLdoc.AppendChild(objXMLurlset)
        objXMLurlset.SetAttribute("xmlns", "http://www.google.com/schemas/sitemap/0.84")
        objXMLurlset.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
        objXMLurlset.SetAttribute("xsi:schemaLocation", "http://www.google.com/schemas/sitemap/0.84 http://www.google.com/schemas/sitemap/0.84/sitemap.xsd")
    End Sub

    Public ReadOnly Property Xml() As String
        Get
            Xml = objXMLdoc.InnerXml
        End Get
    End Property

    Public Function AddItem(ByVal loc As String, ByVal lastmod As Date, ByVal changefreq As String, ByVal priority As String) As Boolean
        Dim objItem As XmlElement = objXMLdoc.CreateElement("url")
        If Len(loc) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("loc"))
            objItem.SelectSingleNode("loc").InnerText = loc
        End If
        ' Len of a Date is never 0, so lastmod is always written. With TimeZone "+0800" it reads
        ' like "2004-10-03T10:41:35+08:00".
        If Len(lastmod) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("lastmod"))
            objItem.SelectSingleNode("lastmod").InnerText = ParseDateForISO8601(lastmod)
        End If
        ' changefreq and priority are copied as given, and an empty or Nothing value drops the
        ' element.
        If Len(changefreq) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("changefreq"))
            objItem.SelectSingleNode("changefreq").InnerText = changefreq
        End If
        If Len(priority) > 0 Then
            objItem.AppendChild(objXMLdoc.CreateElement("priority"))
            objItem.SelectSingleNode("priority").InnerText = priority
        End If
        objXMLurlset.AppendChild(objItem)
        Return True
    End Function

    Public Function SaveToFile(ByVal strFileName As String) As Boolean
        objXMLdoc.Save(strFileName)
        Return True
    End Function

    Private Function ParseDateForISO8601(ByVal dtmDate As Date) As String

        Return DateTimeHelper.ParseDateForISO8601(dtmDate, TimeZone)

    End Function

End Class

''' <summary>
''' Declares a contract made of read-write settings and two functions that take comment or article
''' text and return a string. The settings are an absolute site URL, an emotion-face size, a keyword
''' collection, and Boolean switches for new lines, nofollow links, Japanese entity conversion and
''' each Ubb feature.
''' </summary>
Public Interface IUbbHtmlHandler
    Property AbsoluteWebSiteUrl() As String
    Property AutoNewLineEnable() As Boolean
    Property LinkNofollowEnable() As Boolean
    Property Japanese2HtmlEntityEnable() As Boolean
    Property UbbEmotionFaceSize() As Integer
    Property UbbLinkEnable() As Boolean
    Property UbbFontEnable() As Boolean
    Property UbbCodeEnable() As Boolean
    Property UbbEmotionFaceEnable() As Boolean
    Property UbbImageEnable() As Boolean
    Property UbbMediaEnable() As Boolean
    Property UbbFlashEnable() As Boolean
    Property UbbTypesetEnable() As Boolean
    Property UbbAutoLinkEnable() As Boolean
    Property UbbAutoKeywordEnable() As Boolean
    Property UbbUploadEnable() As Boolean
    Property UbbKeywords() As UbbKeywordCollecton

    Function HandleComment(ByVal strConent As String) As String
    Function HandleArticle(ByVal strContent As String) As String
End Interface

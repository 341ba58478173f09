''' <summary>
''' Holds settings for IUbbHtmlHandler implementations, whose HandleArticle and HandleComment each
''' take text and return text. UbbKeywordCollecton is a typed list of UbbKeyword pairs of word and
''' URL. UbbHtmlHandlerBase keeps each interface property in its own backing field and leaves both
''' Handle functions to subclasses. Values set here are only stored; nothing in these classes acts
''' on them.
''' </summary>
Public Class UbbKeywordCollecton
    Inherits CollectionBase
    ''' <summary>
    ''' CollectionBase validates each insert and by default rejects Nothing with
    ''' ArgumentNullException. The returned index equals the count before the call, because items
    ''' are appended. Duplicate keywords are allowed.
    ''' </summary>
    Public Function Add(ByVal key As UbbKeyword) As Integer
        Return List.Add(key)
    End Function
    Public Sub Remove(ByVal idx As Integer)
        ' An out-of-range index is ignored instead of throwing, so removing index 5 from a
        ' three-item list does nothing. A removal shifts later items down by one.
        If idx >= 0 AndAlso idx < List.Count Then List.RemoveAt(idx)
    End Sub
    Public ReadOnly Default Property Item(ByVal idx As Integer) As UbbKeyword
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the inner
            ' list.
            Return CType(List.Item(idx), UbbKeyword)
        End Get
    End Property
End Class

Public Class UbbKeyword
    Private _word As String
    Private _url As String
    ''' <summary>
    ''' Word and Url are stored as given, with no check for Nothing or empty text.
    ''' </summary>
    Public Sub New(ByVal word As String, ByVal url As String)
        _word = word
        _url = url
    End Sub

    Public Property Word() As String
        Get
            Return _word
        End Get
        Set(ByVal Value As String)
            _word = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            Return _url
        End Get
        Set(ByVal Value As String)
            _url = Value
        End Set
    End Property
End Class

''' <summary>
''' Each property only reads and writes its backing field. The Boolean flags start False,
''' UbbEmotionFaceSize starts at 0, and nothing here validates a value or reacts to a change.
''' </summary>
Public MustInherit Class UbbHtmlHandlerBase
    Implements IUbbHtmlHandler

    ''' <summary>
    ''' Subclasses must implement this; the base class supplies no default processing for either
    ''' kind of text.
    ''' </summary>
    Public MustOverride Function HandleComment(ByVal strConent As String) As String Implements IUbbHtmlHandler.HandleComment

    Public MustOverride Function HandleArticle(ByVal strContent As String) As String Implements IUbbHtmlHandler.HandleArticle

    ''' <summary>
    ''' Stored as given, with no check on the format of the text.
    ''' </summary>
    Private _absoluteWebSiteUrl As String
    Public Property AbsoluteWebSiteUrl() As String Implements IUbbHtmlHandler.AbsoluteWebSiteUrl
        Get
            Return _absoluteWebSiteUrl
        End Get
        Set(ByVal Value As String)
            _absoluteWebSiteUrl = Value
        End Set
    End Property

    Private _autoNewLine As Boolean
    Public Property AutoNewLineEnable() As Boolean Implements IUbbHtmlHandler.AutoNewLineEnable
        Get
            Return _autoNewLine
        End Get
        Set(ByVal Value As Boolean)
            _autoNewLine = Value
        End Set
    End Property

    Private _japanese2HtmlEntityEnable As Boolean
    Public Property Japanese2HtmlEntityEnable() As Boolean Implements IUbbHtmlHandler.Japanese2HtmlEntityEnable
        Get
            Return _japanese2HtmlEntityEnable
        End Get
        Set(ByVal Value As Boolean)
            _japanese2HtmlEntityEnable = Value
        End Set
    End Property

    Private _linkNofollowEnable As Boolean
    Public Property LinkNofollowEnable() As Boolean Implements IUbbHtmlHandler.LinkNofollowEnable
        Get
            Return _linkNofollowEnable
        End Get
        Set(ByVal Value As Boolean)
            _linkNofollowEnable = Value
        End Set
    End Property

    Private _ubbAutoKeywordEnable As Boolean
    Public Property UbbAutoKeywordEnable() As Boolean Implements IUbbHtmlHandler.UbbAutoKeywordEnable
        Get
            Return _ubbAutoKeywordEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbAutoKeywordEnable = Value
        End Set
    End Property

    Private _ubbAutoLinkEnable As Boolean
    Public Property UbbAutoLinkEnable() As Boolean Implements IUbbHtmlHandler.UbbAutoLinkEnable
        Get
            Return _ubbAutoLinkEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbAutoLinkEnable = Value
        End Set
    End Property

    Private _ubbCodeEnable As Boolean
    Public Property UbbCodeEnable() As Boolean Implements IUbbHtmlHandler.UbbCodeEnable
        Get
            Return _ubbCodeEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbCodeEnable = Value
        End Set
    End Property

    Private _ubbEmotionFaceEnable As Boolean
    Public Property UbbEmotionFaceEnable() As Boolean Implements IUbbHtmlHandler.UbbEmotionFaceEnable
        Get
            Return _ubbEmotionFaceEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbEmotionFaceEnable = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other settings this one is a number, and no range is enforced, so negative values
    ''' are stored too.
    ''' </summary>
    Private _ubbEmotionFaceSize As Int32
    Public Property UbbEmotionFaceSize() As Int32 Implements IUbbHtmlHandler.UbbEmotionFaceSize
        Get
            Return _ubbEmotionFaceSize
        End Get
        Set(ByVal Value As Int32)
            _ubbEmotionFaceSize = Value
        End Set
    End Property

    Private _ubbFlashEnable As Boolean
    Public Property UbbFlashEnable() As Boolean Implements IUbbHtmlHandler.UbbFlashEnable
        Get
            Return _ubbFlashEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbFlashEnable = Value
        End Set
    End Property

    Private _ubbFontEnable As Boolean
    Public Property UbbFontEnable() As Boolean Implements IUbbHtmlHandler.UbbFontEnable
        Get
            Return _ubbFontEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbFontEnable = Value
        End Set
    End Property

    Private _ubbImageEnable As Boolean
    Public Property UbbImageEnable() As Boolean Implements IUbbHtmlHandler.UbbImageEnable
        Get
            Return _ubbImageEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbImageEnable = Value
        End Set
    End Property

    Private _ubbLinkEnable As Boolean
    Public Property UbbLinkEnable() As Boolean Implements IUbbHtmlHandler.UbbLinkEnable
        Get
            Return _ubbLinkEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbLinkEnable = Value
        End Set
    End Property

    Private _ubbMediaEnable As Boolean
    Public Property UbbMediaEnable() As Boolean Implements IUbbHtmlHandler.UbbMediaEnable
        Get
            Return _ubbMediaEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbMediaEnable = Value
        End Set
    End Property

    Private _ubbTypesetEnable As Boolean
    Public Property UbbTypesetEnable() As Boolean Implements IUbbHtmlHandler.UbbTypesetEnable
        Get
            Return _ubbTypesetEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbTypesetEnable = Value
        End Set
    End Property

    Private _ubbUploadEnable As Boolean
    Public Property UbbUploadEnable() As Boolean Implements IUbbHtmlHandler.UbbUploadEnable
        Get
            Return _ubbUploadEnable
        End Get
        Set(ByVal Value As Boolean)
            _ubbUploadEnable = Value
        End Set
    End Property

    ''' <summary>
    ''' Each instance starts with its own empty collection. The setter replaces it by reference, so
    ''' handlers given the same collection share later additions. Setting Nothing makes UbbKeywords
    ''' return Nothing.
    ''' </summary>
    Private _ubbKeywords As New UbbKeywordCollecton
    Public Property UbbKeywords() As UbbKeywordCollecton Implements IUbbHtmlHandler.UbbKeywords
        Get
            Return _ubbKeywords
        End Get
        Set(ByVal Value As UbbKeywordCollecton)
            _ubbKeywords = Value
        End Set
    End Property
End Class

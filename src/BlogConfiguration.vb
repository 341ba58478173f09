' Holds the blog's settings as public fields and one property, each starting from the default in
' its initializer, and persists the whole object as UTF-8 XML through XmlSerializer. LoadFromFile
' rebuilds an instance from a file, or returns Nothing when the file does not exist, and Save
' writes the current values back over a file. Many members carry an HtmlExportTemplateItem
' attribute holding a placeholder token. Members without that attribute are still serialized but
' carry no token.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports com.galrefen.WSORM

Public Class BlogConfiguration

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to rebuild the object in
    ''' LoadFromFile. Because the field initializers run here, any setting missing from the XML file
    ''' keeps the default written below.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only the root URL can be given at construction; every other setting starts from its
    ''' initializer and is changed afterwards through the public members.
    ''' </summary>
    Public Sub New(ByVal blogRootUrl As String)
        _blogRootUrl = blogRootUrl
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Private, so XmlSerializer reaches it only through BlogRootUrl. It has no initializer and
    ''' stays Nothing until the constructor or the property sets it.
    ''' </summary>
    Private _blogRootUrl As String

    ''' <summary>
    ''' The attribute pairs the value with a placeholder token, as on the fields below; BlogRootUrl
    ''' is the only setting exposed as a property rather than a field.
    ''' </summary>
    <HtmlExportTemplateItem("<#ZC_BLOG_HOST#>")> Public Property BlogRootUrl() As String
        Get
            Return _blogRootUrl
        End Get
        Set(ByVal Value As String)
            _blogRootUrl = Value
        End Set
    End Property


    <HtmlExportTemplateItem("<#WebSiteDescription#>")> Public WebSiteDescription As String = "dallalio.com - QR Code,BLOG,ASP.Net,Java,PDA"
    <HtmlExportTemplateItem("<#WebSiteKeywords#>")> Public WebSiteKeywords As String = "条码 二维条码 QR Code RFID 数据采集 手持终端 PDA 自动识别 移动计算"

    <HtmlExportTemplateItem("<#ZC_BLOG_TITLE#>")> Public BlogTitle As String = "WSBLog"
    <HtmlExportTemplateItem("<#ZC_BLOG_SUBTITLE#>")> Public BlogSubTitle As String = "路边的小草的部落格"
    <HtmlExportTemplateItem("<#ZC_BLOG_NAME#>")> Public BlogName As String = "路边的小草"
    <HtmlExportTemplateItem("<#ZC_BLOG_SUB_NAME#>")> Public BlogSubName As String = "欢迎使用WSBLog，有什么问题或意见请给我反馈，谢谢。"
    <HtmlExportTemplateItem("<#ZC_BLOG_LANGUAGE#>")> Public BlogLanguage As String = "zh-CN"
    <HtmlExportTemplateItem("<#ZC_BLOG_CSS#>")> Public BlogCss As String = "newage3"
    <HtmlExportTemplateItem("<#ZC_BLOG_COPYRIGHT#>")> Public BlogCopyright As String = "Copyright 2004-2006 dallalio.com. Some Rights Reserved."
    <HtmlExportTemplateItem("<#ZC_BLOG_MASTER#>")> Public BlogMaster As String = "dallalio"
    <HtmlExportTemplateItem("<#ZC_BLOG_VERSION#>")> Public BlogVersion As String = "1.6 Beta2 Build 70325"
    <HtmlExportTemplateItem("<#ZC_BLOG_WEBEDIT#>")> Public BlogWebEditor As String = "widgeditor"

    '时区
    <HtmlExportTemplateItem("<#ZC_TIME_ZONE#>")> Public TimeZone As String = "+0800"

    '是否使用ZC_Ajax_Categorys
    Public UseAjaxCategories As Boolean = False
    '分类模板中是否直接展开全部子分类
    Public CategoryExpandChilds As Boolean = True

    Public BuildRealStaicPage As Boolean = False
    Public STATIC_TYPE As String = "aspx"

    Public USE_ARTICLE_TAG_CACHE_FIELD As Boolean = True


    '自动检查更新启用
    Public AutoUpdateEnable As Boolean = True

    '生成TAG.HTML
    Public BuildTagsHtmlFile As Boolean = True

    '生成真实页面路径
    Public STATIC_DIRECTORY As String = "post"


    Public MSG_COUNT As Integer = 10
    Public ARCHIVE_COUNT As Integer = 0
    Public PREVIOUS_COUNT As Integer = 15
    Public DISPLAY_COUNT As Integer = 10
    Public DISPLAY_COUNT_LIST As Integer = 15
    Public MANAGE_COUNT As Integer = 50
    Public RSS2_COUNT As Integer = 10
    Public SEARCH_COUNT As Integer = 25
    Public PAGEBAR_COUNT As Integer = 14
    <HtmlExportTemplateItem("<#ZC_IMAGE_WIDTH#>")> Public IMAGE_WIDTH As Integer = 480

    '计算单位数
    Public REBUILD_FILE_COUNT As Integer = 100
    '间隔，单位:秒
    Public REBUILD_FILE_INTERVAL As Integer = 1

    Public AUTO_NEWLINE As Boolean = True
    Public JAPANESE_TO_HTML_ENTITIES As Boolean = True


    Public USE_NAVIGATE_ARTICLE As Boolean = True

    <HtmlExportTemplateItem("<#ZC_REGISTER_ENABLE#>")> Public REGISTER_ENABLE As Boolean = False
    <HtmlExportTemplateItem("<#ZC_COMMENT_VERIFY_ENABLE#>")> Public COMMENT_VERIFY_ENABLE As Boolean = True
    Public COMMENT_NOFOLLOW_ENABLE As Boolean = True

    <HtmlExportTemplateItem("<#ZC_HIDE_EMOTION#>")> Public HIDE_EMOTION As Boolean = False
    <HtmlExportTemplateItem("<#ZC_COMMENT_STATIC_SHOW#>")> Public COMMENT_STATIC_SHOW As Boolean = False
    <HtmlExportTemplateItem("<#ZC_COMMENT_MULTI_PAGE#>")> Public COMMENT_MULTI_PAGE As Boolean = True
    <HtmlExportTemplateItem("<#ZC_COMMENT_MULTI_PAGESIZE#>")> Public COMMENT_MULTI_PAGESIZE As Integer = 5

    Public UBB_LINK_ENABLE As Boolean = True
    Public UBB_FONT_ENABLE As Boolean = True
    Public UBB_CODE_ENABLE As Boolean = True
    Public UBB_FACE_ENABLE As Boolean = True
    Public UBB_IMAGE_ENABLE As Boolean = True
    Public UBB_MEDIA_ENABLE As Boolean = True
    Public UBB_FLASH_ENABLE As Boolean = True
    Public UBB_TYPESET_ENABLE As Boolean = True
    Public UBB_AUTOLINK_ENABLE As Boolean = True
    Public UBB_AUTOKEY_ENABLE As Boolean = True
    Public UBB_UPLOAD_ENABLE As Boolean = True

    ''' <summary>
    ''' Names are separated by the pipe character, twenty of them by default; EMOTICONS_FILESIZE
    ''' below is a separate integer setting.
    ''' </summary>
    <HtmlExportTemplateItem("<#ZC_EMOTICONS_FILENAME#>")> Public EMOTICONS_FILENAME As String = "Haha|Hehe|Love|Misdoubt|Music|Nothing_to_say|Sad|Shame|Sleep|Smile|Stop|What|Adore|After_boom|Angry|Cool|Cry|Effort|Faint|Grimace"
    <HtmlExportTemplateItem("<#ZC_EMOTICONS_FILESIZE#>")> Public EMOTICONS_FILESIZE As Integer = 48
    ''' <summary>
    ''' Extensions are given in lower case without dots and separated by the pipe character.
    ''' </summary>
    Public UPLOAD_FILETYPE As String = "jpg|gif|png|jpeg|bmp|psd|wmf|ico|rpm|deb|tar|gz|sit|7z|bz2|zip|rar|xml|xsl|svg|svgz|doc|xls|wps|chm|txt|pdf|mp3|avi|mpg|rm|ra|rmvb|mov|wmv|wma|swf|fla|torrent"
    Public UPLOAD_FILESIZE As Integer = 10485760

    Public USERNAME_MAX As Integer = 20
    Public PASSWORD_MAX As Integer = 32
    Public EMAIL_MAX As Integer = 30
    Public HOMEPAGE_MAX As Integer = 100
    <HtmlExportTemplateItem("<#ZC_CONTENT_MAX#>")> Public CONTENT_MAX As Integer = 1000
    <HtmlExportTemplateItem("<#ZC_CONTENT_MIN#>")> Public CONTENT_MIN As Integer = 2
    Public TB_EXCERPT_MAX As Integer = 250
    Public RECENT_COMMENT_WORD_MAX As Integer = 16


    Public FILE_COUNT As Boolean = False
    Public SHOW_LIST_FILE_COUNT As Boolean = False
    Public SHOW_SINGLE_FILE_COUNT As Boolean = False


    Public VIEW_COUNT As Boolean = False
    Public SHOW_LIST_VIEW_COUNT As Boolean = False
    Public SHOW_SINGLE_VIEW_COUNT As Boolean = False

    Public WHOLE_COUNT As Boolean = False

    Public IE_DISPLAY_WAP As Boolean = False

    Public DISPLAY_COUNT_WAP As Integer = 2
    Public COMMENT_COUNT_WAP As Integer = 3
    Public PAGEBAR_COUNT_WAP As Integer = 5
    Public SINGLE_SIZE_WAP As Integer = 100
    Public SINGLE_PAGEBAR_COUNT_WAP As Integer = 5
    Public COMMENT_PAGEBAR_COUNT_WAP As Integer = 5


#End Region

#Region "Save & Load Configuration"

    ''' <summary>
    ''' A missing file gives Nothing instead of an exception, so callers must check the result
    ''' before use. A file that exists but does not hold a serialized BlogConfiguration still makes
    ''' Deserialize throw.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal filepath As String) As BlogConfiguration

        If Not System.IO.File.Exists(filepath) Then
            Return Nothing

        Else
            Dim cfg As BlogConfiguration
            Dim xmlDeserializer As XmlSerializer = New XmlSerializer(GetType(BlogConfiguration))
            ' Opened as UTF-8 to match the encoding Save writes with.
            Dim reader As StreamReader = New StreamReader(filepath, System.Text.Encoding.UTF8)
            Try
                cfg = CType(xmlDeserializer.Deserialize(reader), BlogConfiguration)
            Finally
                ' Runs in Finally so the file handle is released even when Deserialize throws; the
                ' exception then propagates and cfg is never returned.
                reader.Close()
            End Try
            Return cfg
        End If

    End Function

    ''' <summary>
    ''' Serializes every public field together with the BlogRootUrl property. Passing False for
    ''' append means an existing file is truncated and replaced rather than extended.
    ''' </summary>
    Public Sub Save(ByVal filePath As String)
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(BlogConfiguration))
        Dim writer As New StreamWriter(filePath, False, System.Text.Encoding.UTF8)
        Try
            xmlSerializer.Serialize(writer, Me)
        Finally
            ' Closing in Finally flushes the buffered XML to disk and frees the file even if
            ' Serialize throws.
            writer.Close()
        End Try

    End Sub

#End Region

End Class

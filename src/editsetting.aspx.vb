''' <summary>
''' Lets an administrator view and change the blog's settings on one form, loading them from the
''' shared BlogConfig object and writing them back to an XML file. On the first request Page_Load
''' calls showConfig, which copies each setting into a text input as a string. On every request
''' initLabel fills the captions from Messages. When the post button is clicked, ASP.NET raises
''' btnPost_ServerClick after Page_Load; it calls saveConfig to parse the inputs back into
''' BlogConfig and then saves BlogConfig to blogconfig.xml under BlogPath. Any parse or save
''' exception is caught and reported through ShowError instead of the success message.
''' </summary>
Public Class EditSetting : Inherits BlogPageBase

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	''' <summary>
	''' Runs at page Init, before Load, and only calls the designer's InitializeComponent, which is
	''' empty, so no control setup happens here.
	''' </summary>
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

#Region " local variables definition "

	' Global
	Protected WithEvents edit As System.Web.UI.HtmlControls.HtmlForm
	''' <summary>
	''' Each Label field is bound to the markup control whose ID matches the field name. If a field
	''' or an ID is renamed without the other, the field stays Nothing and initLabel throws a
	''' NullReferenceException when it sets that label's Text.
	''' </summary>
	Protected WithEvents Label2 As System.Web.UI.WebControls.Label
	Protected WithEvents Label3 As System.Web.UI.WebControls.Label
	Protected WithEvents Label4 As System.Web.UI.WebControls.Label
	Protected WithEvents Label5 As System.Web.UI.WebControls.Label
	Protected WithEvents Label6 As System.Web.UI.WebControls.Label
	Protected WithEvents Label7 As System.Web.UI.WebControls.Label
	Protected WithEvents Label8 As System.Web.UI.WebControls.Label
	Protected WithEvents Label9 As System.Web.UI.WebControls.Label
	Protected WithEvents Label11 As System.Web.UI.WebControls.Label
	Protected WithEvents Label12 As System.Web.UI.WebControls.Label
	Protected WithEvents Label13 As System.Web.UI.WebControls.Label
	Protected WithEvents Label14 As System.Web.UI.WebControls.Label
	Protected WithEvents Label15 As System.Web.UI.WebControls.Label
	Protected WithEvents Label16 As System.Web.UI.WebControls.Label
	Protected WithEvents Label17 As System.Web.UI.WebControls.Label
	Protected WithEvents Label18 As System.Web.UI.WebControls.Label
	Protected WithEvents Label19 As System.Web.UI.WebControls.Label
	Protected WithEvents Label20 As System.Web.UI.WebControls.Label
	Protected WithEvents Label21 As System.Web.UI.WebControls.Label
	Protected WithEvents Label22 As System.Web.UI.WebControls.Label
	Protected WithEvents Label23 As System.Web.UI.WebControls.Label
	Protected WithEvents Label24 As System.Web.UI.WebControls.Label
	Protected WithEvents Label25 As System.Web.UI.WebControls.Label
	Protected WithEvents Label26 As System.Web.UI.WebControls.Label
	Protected WithEvents Label27 As System.Web.UI.WebControls.Label
	Protected WithEvents Label28 As System.Web.UI.WebControls.Label
	Protected WithEvents Label29 As System.Web.UI.WebControls.Label
	Protected WithEvents Label30 As System.Web.UI.WebControls.Label
	Protected WithEvents Label31 As System.Web.UI.WebControls.Label
	Protected WithEvents Label32 As System.Web.UI.WebControls.Label
	Protected WithEvents Label33 As System.Web.UI.WebControls.Label
	Protected WithEvents Label34 As System.Web.UI.WebControls.Label
	Protected WithEvents Label35 As System.Web.UI.WebControls.Label
	Protected WithEvents Label36 As System.Web.UI.WebControls.Label
	Protected WithEvents Label37 As System.Web.UI.WebControls.Label
	Protected WithEvents Label38 As System.Web.UI.WebControls.Label
	Protected WithEvents Label39 As System.Web.UI.WebControls.Label
	Protected WithEvents Label40 As System.Web.UI.WebControls.Label
	Protected WithEvents Label41 As System.Web.UI.WebControls.Label
	Protected WithEvents Label42 As System.Web.UI.WebControls.Label
	Protected WithEvents Label43 As System.Web.UI.WebControls.Label
	Protected WithEvents Label44 As System.Web.UI.WebControls.Label
	Protected WithEvents Label45 As System.Web.UI.WebControls.Label
	Protected WithEvents Label46 As System.Web.UI.WebControls.Label
	Protected WithEvents Label47 As System.Web.UI.WebControls.Label
	Protected WithEvents Label48 As System.Web.UI.WebControls.Label
	Protected WithEvents Label49 As System.Web.UI.WebControls.Label
	Protected WithEvents Label50 As System.Web.UI.WebControls.Label
	Protected WithEvents Label51 As System.Web.UI.WebControls.Label
	Protected WithEvents Label52 As System.Web.UI.WebControls.Label
	Protected WithEvents Label53 As System.Web.UI.WebControls.Label
	Protected WithEvents Label54 As System.Web.UI.WebControls.Label
	Protected WithEvents Label55 As System.Web.UI.WebControls.Label
	Protected WithEvents Label56 As System.Web.UI.WebControls.Label
	Protected WithEvents Label57 As System.Web.UI.WebControls.Label
	Protected WithEvents Label58 As System.Web.UI.WebControls.Label
	Protected WithEvents Label59 As System.Web.UI.WebControls.Label
	Protected WithEvents Label60 As System.Web.UI.WebControls.Label
	Protected WithEvents Label61 As System.Web.UI.WebControls.Label
	Protected WithEvents Label62 As System.Web.UI.WebControls.Label
	Protected WithEvents Label63 As System.Web.UI.WebControls.Label
	Protected WithEvents Label64 As System.Web.UI.WebControls.Label
	Protected WithEvents Label65 As System.Web.UI.WebControls.Label
	Protected WithEvents Label66 As System.Web.UI.WebControls.Label
	Protected WithEvents Label67 As System.Web.UI.WebControls.Label
	''' <summary>
	''' Each edtZC_ input carries one BlogConfig setting as text. showConfig writes it with ToString
	''' and saveConfig reads it back, so a setting added here must be handled in both methods to
	''' round-trip.
	''' </summary>
	Protected WithEvents edtZC_BLOG_NAME As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_SUB_NAME As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_TITLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_SUBTITLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_CSS As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_COPYRIGHT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_MASTER As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' showConfig fills this box from BlogGuid, but saveConfig never reads it, so anything typed
	''' here is discarded on save.
	''' </summary>
	Protected WithEvents edtZC_BLOG_CLSID As System.Web.UI.HtmlControls.HtmlInputText

	Protected WithEvents edtZC_TIME_ZONE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_LANGUAGE As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Stored as raw text by saveConfig, with no parsing, so any string including an empty one is
	''' accepted.
	''' </summary>
	Protected WithEvents edtZC_STATIC_TYPE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_STATIC_DIRECTORY As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_VERSION As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_BLOG_WEBEDIT As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Both rebuild inputs go through Integer.Parse, so they must hold whole numbers such as "50";
	''' "50.5" or an empty box raises FormatException.
	''' </summary>
	Protected WithEvents edtZC_REBUILD_FILE_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_REBUILD_FILE_INTERVAL As System.Web.UI.HtmlControls.HtmlInputText

	' Global - Upload
	Protected WithEvents edtZC_UPLOAD_FILETYPE As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' The upload size goes through Integer.Parse, while the upload file type beside it is stored
	''' as raw text.
	''' </summary>
	Protected WithEvents edtZC_UPLOAD_FILESIZE As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Parsed with Boolean.Parse, so the box must contain True or False; letter case and
	''' surrounding spaces are ignored.
	''' </summary>
	Protected WithEvents edtZC_COMMENT_VERIFY_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_IMAGE_WIDTH As System.Web.UI.HtmlControls.HtmlInputText

	' Global - Register
	Protected WithEvents edtZC_REGISTER_ENABLE As System.Web.UI.HtmlControls.HtmlInputText

	' Global - Page
	Protected WithEvents edtZC_HIDE_EMOTION As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Comment paging pairs a Boolean switch with the Integer page size in
	''' edtZC_COMMENT_MULTI_PAGESIZE; saveConfig parses each one separately.
	''' </summary>
	Protected WithEvents edtZC_COMMENT_MULTI_PAGE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_COMMENT_MULTI_PAGESIZE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_CONTENT_MIN As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_COMMENT_STATIC_SHOW As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Every count input in this group is parsed as an Integer by saveConfig.
	''' </summary>
	Protected WithEvents edtZC_MSG_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_ARCHIVE_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_PREVIOUS_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_DISPLAY_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_DISPLAY_COUNT_LIST As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_MANAGE_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_RSS2_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_SEARCH_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_PAGEBAR_COUNT As System.Web.UI.HtmlControls.HtmlInputText

	' Global - UBB
	Protected WithEvents edtZC_UBB_LINK_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Every UBB input is parsed as a Boolean, so each must hold True or False.
	''' </summary>
	Protected WithEvents edtZC_UBB_FONT_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_CODE_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_FACE_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_IMAGE_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_MEDIA_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_FLASH_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_TYPESET_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_AUTOLINK_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_UBB_AUTOKEY_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_AUTO_NEWLINE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_COMMENT_NOFOLLOW_ENABLE As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_JAPAN_TO_HTML As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_USE_NAVIGATE_ARTICLE As System.Web.UI.HtmlControls.HtmlInputText

	' WAP
	Protected WithEvents edtZC_IE_DISPLAY_WAP As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Of the WAP inputs, only edtZC_IE_DISPLAY_WAP is a Boolean; the six count and size inputs are
	''' parsed as Integers.
	''' </summary>
	Protected WithEvents edtZC_DISPLAY_COUNT_WAP As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_COMMENT_COUNT_WAP As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_PAGEBAR_COUNT_WAP As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_SINGLE_SIZE_WAP As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_SINGLE_PAGEBAR_COUNT_WAP As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_COMMENT_PAGEBAR_COUNT_WAP As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtWapFileName As System.Web.UI.HtmlControls.HtmlInputText

	' Statistics
	Protected WithEvents edtZC_FILE_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Despite COUNT in their names, all seven statistics inputs are parsed with Boolean.Parse, so
	''' they act as on/off switches, and typing a number into one makes the save fail.
	''' </summary>
	Protected WithEvents edtZC_SHOW_LIST_FILE_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_SHOW_SINGLE_FILE_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_VIEW_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_SHOW_LIST_VIEW_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_SHOW_SINGLE_VIEW_COUNT As System.Web.UI.HtmlControls.HtmlInputText
	Protected WithEvents edtZC_WHOLE_COUNT As System.Web.UI.HtmlControls.HtmlInputText

	''' <summary>
	''' Filled from BlogRootUrl by showConfig but not read by saveConfig, so the root URL is shown
	''' here and cannot be changed from this form.
	''' </summary>
	Protected WithEvents edtZC_BLOG_HOST As System.Web.UI.HtmlControls.HtmlInputText

	''' <summary>
	''' Its ServerClick event is handled by btnPost_ServerClick. Its caption is assigned only on the
	''' first request in Page_Load.
	''' </summary>
	Protected WithEvents btnPost As System.Web.UI.HtmlControls.HtmlInputButton

	Protected WithEvents edtZCBLOG_HOST As System.Web.UI.HtmlControls.HtmlInputText

	''' <summary>
	''' Gets text only after a successful save; on failure ShowError reports the problem instead.
	''' </summary>
	Protected WithEvents LabelMessage As System.Web.UI.WebControls.Label
	Protected WithEvents LabelBuildRealStaticFile As System.Web.UI.WebControls.Label
	Protected WithEvents Text1 As System.Web.UI.HtmlControls.HtmlInputText
	''' <summary>
	''' Holds the real-static-page switch as "True" or "False" and is parsed with Boolean.Parse on
	''' save.
	''' </summary>
	Protected WithEvents edtBuildRealStaticFile As System.Web.UI.HtmlControls.HtmlInputText
#End Region

#Region " Public variable definition "

	''' <summary>
	''' These section titles are Protected so the page markup, which compiles into a class derived
	''' from this one, can render them. They are read from Messages when the page object is
	''' constructed, which happens once per request.
	''' </summary>
	Protected TitleBasicSettings As String = Messages.MSG_BASIC_SETTINGS
	Protected TitleGlobalSettings As String = Messages.MSG_GLOBAL_SETTINGS
	Protected TitlePageSettings As String = Messages.MSG_PAGE_SETTINGS
	Protected TitleUbbSettings As String = Messages.MSG_UBB_SETTINGS
	Protected TitleWapSettings As String = Messages.MSG_WAP_SETTINGS
	Protected TitleStatisticsSettings As String = Messages.MSG_STATISTICS_SETTINGS

#End Region

#Region " Form Events Definition "

	''' <summary>
	''' ASP.NET runs this before btnPost_ServerClick on a postback, so anything set here is already
	''' in place when the save handler runs.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		If Not IsPostBack Then
			' Runs only on the first request. On a postback the inputs already hold the posted
			' values, and reloading them from BlogConfig here would overwrite the user's edits
			' before saveConfig reads them.
			showConfig()
			btnPost.Value = Messages.MSG_POST
		End If

		' Called on every request, postbacks included, so the captions always come from Messages.
		initLabel()

		' This is computed before the click handler changes BlogConfig, so the title on a save
		' response uses whatever BlogTitle holds at load time.
		PageTitle = BlogTitle & Messages.MSG_TITLE_SEPARATOR & Messages.MSG_GLOBAL_MANAGEMENT

	End Sub

#End Region

#Region " Form Method Definition "

	''' <summary>
	''' Assigns each caption label its text from Messages in the same grouping order as the inputs.
	''' Only the labels listed here get text; any other label keeps whatever the markup gives it.
	''' </summary>
	Private Sub initLabel()

		Label2.Text = Messages.MSG_BLOG_ROOT_URL
		Label3.Text = Messages.MSG_BLOG_NAME
		Label4.Text = Messages.MSG_BLOG_DESCRIPION
		Label5.Text = Messages.MSG_BLOG_TITLE
		Label6.Text = Messages.MSG_BLOG_SUBTITLE
		Label7.Text = Messages.MSG_STYLE_NAME
		Label8.Text = Messages.MSG_BLOG_COPYRIGHT
		Label9.Text = Messages.MSG_BLOG_OWNER
		Label11.Text = Messages.MSG_BLOG_GUID
		Label12.Text = Messages.MSG_BLOG_TIMEZONE
		Label13.Text = Messages.MSG_BLOG_LANGUAGE
		Label14.Text = Messages.MSG_STATIC_FILE_EXTENSION
		LabelBuildRealStaticFile.Text = Messages.MSG_BUILD_REAL_STATIC_PAGE
		Label15.Text = Messages.MSG_STATIC_FILE_DIRECTORY
		Label16.Text = Messages.MSG_CURRENT_APP_VERSION
		Label17.Text = Messages.MSG_WYSISYG_EDITOR2
		Label18.Text = Messages.MSG_REBUILD_FILE_NUMBER_ONCE
		Label19.Text = Messages.MSG_REBUILD_FILE_INTERVAL

		Label20.Text = Messages.MSG_UPLOAD_FILE_TYPES2
		Label21.Text = Messages.MSG_UPLOAD_FILE_SIZE2
		Label22.Text = Messages.MSG_ENABLE_COMMENT_VERIFICATION_CODE
		Label23.Text = Messages.MSG_IMAGE_MAX_WIDTH2

		Label24.Text = Messages.MSG_ALLOW_GUEST_REGISTER

		Label25.Text = Messages.MSG_HIDE_EMOTION_FACES
		Label26.Text = Messages.MSG_USE_DYNAMIC_COMMENTS
		Label27.Text = Messages.MSG_PAGE_COMMENT_NUMBER
		Label28.Text = Messages.MSG_COMMENT_MIN_LENGTH
		Label29.Text = Messages.MSG_USE_STATIC_COMMENTS

		Label30.Text = Messages.MSG_PAGE_SHOW_LATEST_COMMENT_TRACKBACK_NUMBER
		Label31.Text = Messages.MSG_PAGE_SHOW_MONTH_ARCHIVES_NUMBER
		Label32.Text = Messages.MSG_PAGE_SHOW_LATEST_ARTICLES_NUMBER
		Label33.Text = Messages.MSG_PAGE_NORMAL_MODE_ARTICLE_NUMBER
		Label34.Text = Messages.MSG_PAGE_LIST_MODE_ARTICLE_NUMBER
		Label35.Text = Messages.MSG_ADMINPAGE_RECORD_NUMBER
		Label36.Text = Messages.MSG_RSS_OR_ATOM_ARTICLE_NUMBER
		Label37.Text = Messages.MSG_SEARCH_PAGE_ARTICLE_NUMBER
		Label38.Text = Messages.MSG_PAGEBAR_ITEM_NUMBER

		Label39.Text = Messages.MSG_UBB_ENABLE_URL
		Label40.Text = Messages.MSG_UBB_ENABLE_FONT
		Label41.Text = Messages.MSG_UBB_ENABLE_CODE
		Label42.Text = Messages.MSG_UBB_ENABLE_EMOTION_FACE
		Label43.Text = Messages.MSG_UBB_ENABLE_IMAGE
		Label44.Text = Messages.MSG_UBB_ENABLE_MEDIA
		Label45.Text = Messages.MSG_UBB_ENABLE_FLASH
		Label46.Text = Messages.MSG_UBB_ENABLE_TYPESET
		Label47.Text = Messages.MSG_UBB_ENABLE_AUTOLINK
		Label48.Text = Messages.MSG_UBB_ENABLE_AUTOKEYWORD
		Label49.Text = Messages.MSG_UBB_ENABLE_AUTONEWLINE
		Label50.Text = Messages.MSG_UBB_COMMENT_NOFOLLOW
		Label51.Text = Messages.MSG_UBB_JAPANESE_TO_HTML_ENTITY

		Label52.Text = Messages.MSG_ARTICLE_PAGE_ENABLE_PRE_NEXT_BAR

		Label61.Text = Messages.MSG_ENABLE_DOWNLOAD_STATISTICS
		Label62.Text = Messages.MSG_LIST_PAGE_SHOW_DOWNLOAD_COUNT
		Label63.Text = Messages.MSG_ARTICLE_PAGE_SHOW_DOWNLOAD_COUNT
		Label64.Text = Messages.MSG_SHOW_ARTICLE_VIEW_COUNT
		Label65.Text = Messages.MSG_LIST_PAGE_SHOW_VIEW_COUNT
		Label66.Text = Messages.MSG_ARTICLE_PAGE_SHOW_VIEW_COUNT
		Label67.Text = Messages.MSG_HOMEPAGE_SHOW_TOTAL_VIEW_COUNT

	End Sub

	''' <summary>
	''' Copies every editable setting from BlogConfig into its input by calling ToString. Calling
	''' ToString on a property that is Nothing throws a NullReferenceException, so each string
	''' setting must be non-null when the page first loads.
	''' </summary>
	Private Sub showConfig()
		' The GUID and root URL come from the page base rather than BlogConfig and are displayed
		' only; saveConfig has no matching assignment.
		edtZC_BLOG_CLSID.Value = BlogGuid.ToString()
		edtZC_BLOG_HOST.Value = BlogRootUrl.ToString

		edtZC_BLOG_TITLE.Value = BlogConfig.BlogTitle.ToString()
		edtZC_BLOG_SUBTITLE.Value = BlogConfig.BlogSubTitle.ToString()
		edtZC_BLOG_NAME.Value = BlogConfig.BlogName.ToString()
		edtZC_BLOG_SUB_NAME.Value = BlogConfig.BlogSubName.ToString()
		edtZC_BLOG_CSS.Value = BlogConfig.BlogCss.ToString()
		edtZC_BLOG_COPYRIGHT.Value = BlogConfig.BlogCopyright.ToString()
		edtZC_BLOG_MASTER.Value = BlogConfig.BlogMaster.ToString()
		edtZC_BLOG_VERSION.Value = BlogConfig.BlogVersion.ToString()
		edtZC_BLOG_LANGUAGE.Value = BlogConfig.BlogLanguage.ToString()
		edtZC_BLOG_WEBEDIT.Value = BlogConfig.BlogWebEditor.ToString()
		edtZC_TIME_ZONE.Value = BlogConfig.TimeZone.ToString()
		edtZC_STATIC_TYPE.Value = BlogConfig.STATIC_TYPE.ToString()

		' Boolean.ToString yields "True" or "False", which is exactly the form Boolean.Parse
		' accepts, so an untouched switch saves back unchanged.
		edtBuildRealStaticFile.Value = BlogConfig.BuildRealStaicPage.ToString()

		edtZC_STATIC_DIRECTORY.Value = BlogConfig.STATIC_DIRECTORY.ToString()

		' Integer.ToString with no format writes plain digits, for example 10 becomes "10", which
		' Integer.Parse turns back into 10 on save.
		edtZC_MSG_COUNT.Value = BlogConfig.MSG_COUNT.ToString()
		edtZC_ARCHIVE_COUNT.Value = BlogConfig.ARCHIVE_COUNT.ToString()
		edtZC_PREVIOUS_COUNT.Value = BlogConfig.PREVIOUS_COUNT.ToString()
		edtZC_DISPLAY_COUNT.Value = BlogConfig.DISPLAY_COUNT.ToString()
		edtZC_DISPLAY_COUNT_LIST.Value = BlogConfig.DISPLAY_COUNT_LIST.ToString()
		edtZC_MANAGE_COUNT.Value = BlogConfig.MANAGE_COUNT.ToString()
		edtZC_RSS2_COUNT.Value = BlogConfig.RSS2_COUNT.ToString()
		edtZC_SEARCH_COUNT.Value = BlogConfig.SEARCH_COUNT.ToString()
		edtZC_PAGEBAR_COUNT.Value = BlogConfig.PAGEBAR_COUNT.ToString()
		edtZC_IMAGE_WIDTH.Value = BlogConfig.IMAGE_WIDTH.ToString()
		edtZC_REBUILD_FILE_COUNT.Value = BlogConfig.REBUILD_FILE_COUNT.ToString()
		edtZC_REBUILD_FILE_INTERVAL.Value = BlogConfig.REBUILD_FILE_INTERVAL.ToString()

		' Boolean settings are written as text here and must come back as True or False, or the
		' whole save is rejected.
		edtZC_AUTO_NEWLINE.Value = BlogConfig.AUTO_NEWLINE.ToString()
		edtZC_JAPAN_TO_HTML.Value = BlogConfig.JAPANESE_TO_HTML_ENTITIES.ToString
		edtZC_USE_NAVIGATE_ARTICLE.Value = BlogConfig.USE_NAVIGATE_ARTICLE.ToString()

		edtZC_REGISTER_ENABLE.Value = BlogConfig.REGISTER_ENABLE.ToString()

		edtZC_COMMENT_VERIFY_ENABLE.Value = BlogConfig.COMMENT_VERIFY_ENABLE.ToString()
		edtZC_COMMENT_NOFOLLOW_ENABLE.Value = BlogConfig.COMMENT_NOFOLLOW_ENABLE.ToString()
		edtZC_HIDE_EMOTION.Value = BlogConfig.HIDE_EMOTION.ToString()
		edtZC_COMMENT_STATIC_SHOW.Value = BlogConfig.COMMENT_STATIC_SHOW.ToString()
		edtZC_COMMENT_MULTI_PAGE.Value = BlogConfig.COMMENT_MULTI_PAGE.ToString()
		edtZC_COMMENT_MULTI_PAGESIZE.Value = BlogConfig.COMMENT_MULTI_PAGESIZE.ToString()

		edtZC_UBB_LINK_ENABLE.Value = BlogConfig.UBB_LINK_ENABLE.ToString()
		edtZC_UBB_FONT_ENABLE.Value = BlogConfig.UBB_FONT_ENABLE.ToString()
		edtZC_UBB_CODE_ENABLE.Value = BlogConfig.UBB_CODE_ENABLE.ToString()
		edtZC_UBB_FACE_ENABLE.Value = BlogConfig.UBB_FACE_ENABLE.ToString()
		edtZC_UBB_IMAGE_ENABLE.Value = BlogConfig.UBB_IMAGE_ENABLE.ToString()
		edtZC_UBB_MEDIA_ENABLE.Value = BlogConfig.UBB_MEDIA_ENABLE.ToString()
		edtZC_UBB_FLASH_ENABLE.Value = BlogConfig.UBB_FLASH_ENABLE.ToString()
		edtZC_UBB_TYPESET_ENABLE.Value = BlogConfig.UBB_TYPESET_ENABLE.ToString()
		edtZC_UBB_AUTOLINK_ENABLE.Value = BlogConfig.UBB_AUTOLINK_ENABLE.ToString()
		edtZC_UBB_AUTOKEY_ENABLE.Value = BlogConfig.UBB_AUTOKEY_ENABLE.ToString()

		edtZC_UPLOAD_FILETYPE.Value = BlogConfig.UPLOAD_FILETYPE.ToString()
		edtZC_UPLOAD_FILESIZE.Value = BlogConfig.UPLOAD_FILESIZE.ToString()
		edtZC_CONTENT_MIN.Value = BlogConfig.CONTENT_MIN.ToString()

		' These statistics switches are Booleans shown as "True" or "False", matching the
		' Boolean.Parse calls in saveConfig.
		edtZC_FILE_COUNT.Value = BlogConfig.FILE_COUNT.ToString()
		edtZC_SHOW_LIST_FILE_COUNT.Value = BlogConfig.SHOW_LIST_FILE_COUNT.ToString()
		edtZC_SHOW_SINGLE_FILE_COUNT.Value = BlogConfig.SHOW_SINGLE_FILE_COUNT.ToString()
		edtZC_VIEW_COUNT.Value = BlogConfig.VIEW_COUNT.ToString()
		edtZC_SHOW_LIST_VIEW_COUNT.Value = BlogConfig.SHOW_LIST_VIEW_COUNT.ToString()
		edtZC_SHOW_SINGLE_VIEW_COUNT.Value = BlogConfig.SHOW_SINGLE_VIEW_COUNT.ToString()
		edtZC_WHOLE_COUNT.Value = BlogConfig.WHOLE_COUNT.ToString()

		' The WAP block mixes one Boolean switch with six Integer values.
		edtZC_IE_DISPLAY_WAP.Value = BlogConfig.IE_DISPLAY_WAP.ToString()
		edtZC_DISPLAY_COUNT_WAP.Value = BlogConfig.DISPLAY_COUNT_WAP.ToString()
		edtZC_COMMENT_COUNT_WAP.Value = BlogConfig.COMMENT_COUNT_WAP.ToString()
		edtZC_PAGEBAR_COUNT_WAP.Value = BlogConfig.PAGEBAR_COUNT_WAP.ToString()
		edtZC_SINGLE_SIZE_WAP.Value = BlogConfig.SINGLE_SIZE_WAP.ToString()
		edtZC_SINGLE_PAGEBAR_COUNT_WAP.Value = BlogConfig.SINGLE_PAGEBAR_COUNT_WAP.ToString()
		edtZC_COMMENT_PAGEBAR_COUNT_WAP.Value = BlogConfig.COMMENT_PAGEBAR_COUNT_WAP.ToString()

	End Sub

	''' <summary>
	''' Handles the post button: it applies the form to BlogConfig and then persists it. Because
	''' saveConfig runs first, Save is reached only when every field has parsed.
	''' </summary>
	Private Sub btnPost_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPost.ServerClick
		Try
			saveConfig()
			' Path.Combine inserts a separator when needed, so a BlogPath of C:\blog gives
			' C:\blog\blogconfig.xml.
			Dim configPath As String = System.IO.Path.Combine(BlogPath, "blogconfig.xml")
			' Writes the whole BlogConfig to disk; if this throws, the success message is not set
			' and the catch below reports the error.
			BlogConfig.Save(configPath)
			LabelMessage.Text = Messages.MSG_OPERATION_SUCCESS
		Catch ex As Exception
			' Passes code 25 and the exception text to the base page's error display for any
			' exception from parsing or saving.
			Me.ShowError(25, ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Applies each input to BlogConfig in order, parsing Booleans and Integers as it goes. If one
	''' parse throws, the assignments before it have already changed BlogConfig, the ones after it
	''' have not, and btnPost_ServerClick skips Save, so the file keeps its old contents.
	''' </summary>
	Private Sub saveConfig()

		' String settings are copied as posted with no trimming or checks, so an empty box stores
		' an empty string.
		BlogConfig.BlogTitle = edtZC_BLOG_TITLE.Value
		BlogConfig.BlogSubTitle = edtZC_BLOG_SUBTITLE.Value
		BlogConfig.BlogName = edtZC_BLOG_NAME.Value
		BlogConfig.BlogSubName = edtZC_BLOG_SUB_NAME.Value
		BlogConfig.BlogCss = edtZC_BLOG_CSS.Value
		BlogConfig.BlogCopyright = edtZC_BLOG_COPYRIGHT.Value
		BlogConfig.BlogMaster = edtZC_BLOG_MASTER.Value
		BlogConfig.BlogVersion = edtZC_BLOG_VERSION.Value
		BlogConfig.BlogLanguage = edtZC_BLOG_LANGUAGE.Value
		BlogConfig.BlogWebEditor = edtZC_BLOG_WEBEDIT.Value
		BlogConfig.TimeZone = edtZC_TIME_ZONE.Value
		BlogConfig.STATIC_TYPE = edtZC_STATIC_TYPE.Value

		' Boolean.Parse accepts only "True" or "False", ignoring case and surrounding white space.
		' An empty string or "1" raises FormatException, which stops the save.
		BlogConfig.BuildRealStaicPage = Boolean.Parse(edtBuildRealStaticFile.Value)

		BlogConfig.STATIC_DIRECTORY = edtZC_STATIC_DIRECTORY.Value
		' Integer.Parse allows leading and trailing spaces and a sign, so " 10 " gives 10.
		' "1,000", "" or "3.5" raise FormatException, and a value above 2147483647 raises
		' OverflowException; both stop the save.
		BlogConfig.MSG_COUNT = Integer.Parse(edtZC_MSG_COUNT.Value)
		BlogConfig.ARCHIVE_COUNT = Integer.Parse(edtZC_ARCHIVE_COUNT.Value)
		BlogConfig.PREVIOUS_COUNT = Integer.Parse(edtZC_PREVIOUS_COUNT.Value)
		BlogConfig.DISPLAY_COUNT = Integer.Parse(edtZC_DISPLAY_COUNT.Value)
		BlogConfig.DISPLAY_COUNT_LIST = Integer.Parse(edtZC_DISPLAY_COUNT_LIST.Value)
		BlogConfig.MANAGE_COUNT = Integer.Parse(edtZC_MANAGE_COUNT.Value)
		BlogConfig.RSS2_COUNT = Integer.Parse(edtZC_RSS2_COUNT.Value)
		BlogConfig.SEARCH_COUNT = Integer.Parse(edtZC_SEARCH_COUNT.Value)
		BlogConfig.PAGEBAR_COUNT = Integer.Parse(edtZC_PAGEBAR_COUNT.Value)
		BlogConfig.IMAGE_WIDTH = Integer.Parse(edtZC_IMAGE_WIDTH.Value)
		BlogConfig.REBUILD_FILE_COUNT = Integer.Parse(edtZC_REBUILD_FILE_COUNT.Value)
		BlogConfig.REBUILD_FILE_INTERVAL = Integer.Parse(edtZC_REBUILD_FILE_INTERVAL.Value)
		' These three article-display switches must each read True or False.
		BlogConfig.AUTO_NEWLINE = Boolean.Parse(edtZC_AUTO_NEWLINE.Value)
		BlogConfig.JAPANESE_TO_HTML_ENTITIES = Boolean.Parse(edtZC_JAPAN_TO_HTML.Value)
		BlogConfig.USE_NAVIGATE_ARTICLE = Boolean.Parse(edtZC_USE_NAVIGATE_ARTICLE.Value)

		' Guest registration is a Boolean switch.
		BlogConfig.REGISTER_ENABLE = Boolean.Parse(edtZC_REGISTER_ENABLE.Value)

		BlogConfig.COMMENT_VERIFY_ENABLE = Boolean.Parse(edtZC_COMMENT_VERIFY_ENABLE.Value)
		BlogConfig.COMMENT_NOFOLLOW_ENABLE = Boolean.Parse(edtZC_COMMENT_NOFOLLOW_ENABLE.Value)
		BlogConfig.HIDE_EMOTION = Boolean.Parse(edtZC_HIDE_EMOTION.Value)
		BlogConfig.COMMENT_STATIC_SHOW = Boolean.Parse(edtZC_COMMENT_STATIC_SHOW.Value)
		BlogConfig.COMMENT_MULTI_PAGE = Boolean.Parse(edtZC_COMMENT_MULTI_PAGE.Value)
		' The comment page size is the only Integer in this run of Boolean comment and UBB
		' settings.
		BlogConfig.COMMENT_MULTI_PAGESIZE = Integer.Parse(edtZC_COMMENT_MULTI_PAGESIZE.Value)
		BlogConfig.UBB_LINK_ENABLE = Boolean.Parse(edtZC_UBB_LINK_ENABLE.Value)
		BlogConfig.UBB_FONT_ENABLE = Boolean.Parse(edtZC_UBB_FONT_ENABLE.Value)
		BlogConfig.UBB_CODE_ENABLE = Boolean.Parse(edtZC_UBB_CODE_ENABLE.Value)
		BlogConfig.UBB_FACE_ENABLE = Boolean.Parse(edtZC_UBB_FACE_ENABLE.Value)
		BlogConfig.UBB_IMAGE_ENABLE = Boolean.Parse(edtZC_UBB_IMAGE_ENABLE.Value)
		BlogConfig.UBB_MEDIA_ENABLE = Boolean.Parse(edtZC_UBB_MEDIA_ENABLE.Value)
		BlogConfig.UBB_FLASH_ENABLE = Boolean.Parse(edtZC_UBB_FLASH_ENABLE.Value)
		BlogConfig.UBB_TYPESET_ENABLE = Boolean.Parse(edtZC_UBB_TYPESET_ENABLE.Value)
		BlogConfig.UBB_AUTOLINK_ENABLE = Boolean.Parse(edtZC_UBB_AUTOLINK_ENABLE.Value)
		BlogConfig.UBB_AUTOKEY_ENABLE = Boolean.Parse(edtZC_UBB_AUTOKEY_ENABLE.Value)
		' The upload file-type list is stored exactly as typed, with no parsing or validation.
		BlogConfig.UPLOAD_FILETYPE = edtZC_UPLOAD_FILETYPE.Value
		' The upload size and minimum content length must be whole numbers within Integer range.
		BlogConfig.UPLOAD_FILESIZE = Integer.Parse(edtZC_UPLOAD_FILESIZE.Value)
		BlogConfig.CONTENT_MIN = Integer.Parse(edtZC_CONTENT_MIN.Value)

		' All statistics settings are parsed as Booleans, matching the "True" or "False" text that
		' showConfig produced.
		BlogConfig.FILE_COUNT = Boolean.Parse(edtZC_FILE_COUNT.Value)
		BlogConfig.SHOW_LIST_FILE_COUNT = Boolean.Parse(edtZC_SHOW_LIST_FILE_COUNT.Value)
		BlogConfig.SHOW_SINGLE_FILE_COUNT = Boolean.Parse(edtZC_SHOW_SINGLE_FILE_COUNT.Value)
		BlogConfig.VIEW_COUNT = Boolean.Parse(edtZC_VIEW_COUNT.Value)
		BlogConfig.SHOW_LIST_VIEW_COUNT = Boolean.Parse(edtZC_SHOW_LIST_VIEW_COUNT.Value)
		BlogConfig.SHOW_SINGLE_VIEW_COUNT = Boolean.Parse(edtZC_SHOW_SINGLE_VIEW_COUNT.Value)
		BlogConfig.WHOLE_COUNT = Boolean.Parse(edtZC_WHOLE_COUNT.Value)

		' The WAP display switch is a Boolean, while the WAP counts and sizes that follow must
		' parse as Integers.
		BlogConfig.IE_DISPLAY_WAP = Boolean.Parse(edtZC_IE_DISPLAY_WAP.Value)
		BlogConfig.DISPLAY_COUNT_WAP = Integer.Parse(edtZC_DISPLAY_COUNT_WAP.Value)
		BlogConfig.COMMENT_COUNT_WAP = Integer.Parse(edtZC_COMMENT_COUNT_WAP.Value)
		BlogConfig.PAGEBAR_COUNT_WAP = Integer.Parse(edtZC_PAGEBAR_COUNT_WAP.Value)
		BlogConfig.SINGLE_SIZE_WAP = Integer.Parse(edtZC_SINGLE_SIZE_WAP.Value)
		BlogConfig.SINGLE_PAGEBAR_COUNT_WAP = Integer.Parse(edtZC_SINGLE_PAGEBAR_COUNT_WAP.Value)
		BlogConfig.COMMENT_PAGEBAR_COUNT_WAP = Integer.Parse(edtZC_COMMENT_PAGEBAR_COUNT_WAP.Value)

	End Sub

#End Region

End Class

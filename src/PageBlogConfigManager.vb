Imports System.Web

Public Class PageBlogConfigManager

	Inherits PageHandlerBase

	''' <summary>
	''' Passes the page context straight to the PageHandlerBase constructor; nothing else is set up
	''' here.
	''' </summary>
	Sub New(ByVal context As BlogPageContext)

		MyBase.New(context)

	End Sub

	''' <summary>
	''' SaveSetting calls this once per setting. It passes a type tag, which the shown calls limit
	''' to "String", "Numeric" or "Boolean", then the setting key, then the posted text exactly as
	''' received. That text is Nothing when the browser did not send the field.
	''' </summary>
	Private Function SaveValueForSetting(ByVal strType As String, ByVal strName As String, ByVal strValue As String) As Boolean

	End Function

	''' <summary>
	''' SaveSetting calls this exactly once, after every per-setting call has been made.
	''' </summary>
	Private Function SaveAll() As Boolean

	End Function

	''' <summary>
	''' Copies each configuration field of the posted admin form into SaveValueForSetting, one call
	''' per setting, then calls SaveAll. Each form field is named after its setting key with an
	''' "edt" prefix, so ZC_BLOG_TITLE is read from edtZC_BLOG_TITLE. The Boolean results of both
	''' helpers are discarded.
	''' </summary>
	Public Function SaveSetting() As Boolean

		' Request.Form yields Nothing for a field that was not posted. The value is passed on
		' unchanged, with no trimming or checks here.
		Dim strZC_BLOG_HOST As String = Request.Form("edtZC_BLOG_HOST")

		Dim strZC_BLOG_TITLE As String = Request.Form("edtZC_BLOG_TITLE")
		Dim strZC_BLOG_SUBTITLE As String = Request.Form("edtZC_BLOG_SUBTITLE")
		Dim strZC_BLOG_NAME As String = Request.Form("edtZC_BLOG_NAME")
		Dim strZC_BLOG_SUB_NAME As String = Request.Form("edtZC_BLOG_SUB_NAME")
		Dim strZC_BLOG_CSS As String = Request.Form("edtZC_BLOG_CSS")
		Dim strZC_BLOG_COPYRIGHT As String = Request.Form("edtZC_BLOG_COPYRIGHT")
		Dim strZC_BLOG_MASTER As String = Request.Form("edtZC_BLOG_MASTER")

		' The site identity strings are read first and then saved in one batch, all tagged
		' "String".
		Call SaveValueForSetting("String", "ZC_BLOG_HOST", strZC_BLOG_HOST)
		Call SaveValueForSetting("String", "ZC_BLOG_TITLE", strZC_BLOG_TITLE)
		Call SaveValueForSetting("String", "ZC_BLOG_SUBTITLE", strZC_BLOG_SUBTITLE)
		Call SaveValueForSetting("String", "ZC_BLOG_NAME", strZC_BLOG_NAME)
		Call SaveValueForSetting("String", "ZC_BLOG_SUB_NAME", strZC_BLOG_SUB_NAME)
		Call SaveValueForSetting("String", "ZC_BLOG_CSS", strZC_BLOG_CSS)
		Call SaveValueForSetting("String", "ZC_BLOG_COPYRIGHT", strZC_BLOG_COPYRIGHT)
		Call SaveValueForSetting("String", "ZC_BLOG_MASTER", strZC_BLOG_MASTER)


		' From here on, each setting is read and saved as an adjacent pair of lines. The order of
		' these calls is the order in which SaveValueForSetting receives them.
		Dim strZC_BLOG_CLSID As String = Request.Form("edtZC_BLOG_CLSID")
		Call SaveValueForSetting("String", "ZC_BLOG_CLSID", strZC_BLOG_CLSID)

		Dim strZC_TIME_ZONE As String = Request.Form("edtZC_TIME_ZONE")
		Call SaveValueForSetting("String", "ZC_TIME_ZONE", strZC_TIME_ZONE)

		Dim strZC_BLOG_LANGUAGE As String = Request.Form("edtZC_BLOG_LANGUAGE")
		Call SaveValueForSetting("String", "ZC_BLOG_LANGUAGE", strZC_BLOG_LANGUAGE)

		Dim strZC_STATIC_TYPE As String = Request.Form("edtZC_STATIC_TYPE")
		Call SaveValueForSetting("String", "ZC_STATIC_TYPE", strZC_STATIC_TYPE)

		Dim strZC_STATIC_DIRECTORY As String = Request.Form("edtZC_STATIC_DIRECTORY")
		Call SaveValueForSetting("String", "ZC_STATIC_DIRECTORY", strZC_STATIC_DIRECTORY)

		' The version is saved from whatever the form posts, like the other string settings.
		Dim strZC_BLOG_VERSION As String = Request.Form("edtZC_BLOG_VERSION")
		Call SaveValueForSetting("String", "ZC_BLOG_VERSION", strZC_BLOG_VERSION)

		Dim strZC_BLOG_WEBEDIT As String = Request.Form("edtZC_BLOG_WEBEDIT")
		Call SaveValueForSetting("String", "ZC_BLOG_WEBEDIT", strZC_BLOG_WEBEDIT)


		' Despite the int prefix, numeric values stay strings. The "Numeric" tag is the only thing
		' marking them, and any parsing is left to SaveValueForSetting.
		Dim intZC_REBUILD_FILE_COUNT As String = Request.Form("edtZC_REBUILD_FILE_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_REBUILD_FILE_COUNT", intZC_REBUILD_FILE_COUNT)

		Dim intZC_REBUILD_FILE_INTERVAL As String = Request.Form("edtZC_REBUILD_FILE_INTERVAL")
		Call SaveValueForSetting("Numeric", "ZC_REBUILD_FILE_INTERVAL", intZC_REBUILD_FILE_INTERVAL)

		Dim strZC_UPLOAD_FILETYPE As String = Request.Form("edtZC_UPLOAD_FILETYPE")
		Call SaveValueForSetting("String", "ZC_UPLOAD_FILETYPE", strZC_UPLOAD_FILETYPE)

		Dim intZC_UPLOAD_FILESIZE As String = Request.Form("edtZC_UPLOAD_FILESIZE")
		Call SaveValueForSetting("Numeric", "ZC_UPLOAD_FILESIZE", intZC_UPLOAD_FILESIZE)

		' Boolean settings also arrive as raw text. A browser does not post an unchecked checkbox,
		' so if this field is a checkbox, an unchecked box reaches SaveValueForSetting as Nothing.
		Dim bolZC_COMMENT_VERIFY_ENABLE As String = Request.Form("edtZC_COMMENT_VERIFY_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_COMMENT_VERIFY_ENABLE", bolZC_COMMENT_VERIFY_ENABLE)

		Dim intZC_MSG_COUNT As String = Request.Form("edtZC_MSG_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_MSG_COUNT", intZC_MSG_COUNT)

		Dim intZC_ARCHIVE_COUNT As String = Request.Form("edtZC_ARCHIVE_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_ARCHIVE_COUNT", intZC_ARCHIVE_COUNT)

		Dim intZC_PREVIOUS_COUNT As String = Request.Form("edtZC_PREVIOUS_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_PREVIOUS_COUNT", intZC_PREVIOUS_COUNT)

		Dim intZC_DISPLAY_COUNT As String = Request.Form("edtZC_DISPLAY_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_DISPLAY_COUNT", intZC_DISPLAY_COUNT)

		Dim intZC_DISPLAY_COUNT_LIST As String = Request.Form("edtZC_DISPLAY_COUNT_LIST")
		Call SaveValueForSetting("Numeric", "ZC_DISPLAY_COUNT_LIST", intZC_DISPLAY_COUNT_LIST)

		Dim intZC_MANAGE_COUNT As String = Request.Form("edtZC_MANAGE_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_MANAGE_COUNT", intZC_MANAGE_COUNT)

		Dim intZC_RSS2_COUNT As String = Request.Form("edtZC_RSS2_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_RSS2_COUNT", intZC_RSS2_COUNT)

		Dim intZC_SEARCH_COUNT As String = Request.Form("edtZC_SEARCH_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_SEARCH_COUNT", intZC_SEARCH_COUNT)

		Dim intZC_PAGEBAR_COUNT As String = Request.Form("edtZC_PAGEBAR_COUNT")
		Call SaveValueForSetting("Numeric", "ZC_PAGEBAR_COUNT", intZC_PAGEBAR_COUNT)

		' The UBB flags below are each tagged "Boolean" and sent one by one. Adding a flag needs
		' both a form field named "edt" plus the key and a matching call here.
		Dim strZC_UBB_LINK_ENABLE As String = Request.Form("edtZC_UBB_LINK_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_LINK_ENABLE", strZC_UBB_LINK_ENABLE)

		Dim strZC_UBB_FONT_ENABLE As String = Request.Form("edtZC_UBB_FONT_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_FONT_ENABLE", strZC_UBB_FONT_ENABLE)

		Dim strZC_UBB_CODE_ENABLE As String = Request.Form("edtZC_UBB_CODE_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_CODE_ENABLE", strZC_UBB_CODE_ENABLE)

		Dim strZC_UBB_FACE_ENABLE As String = Request.Form("edtZC_UBB_FACE_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_FACE_ENABLE", strZC_UBB_FACE_ENABLE)

		Dim strZC_UBB_IMAGE_ENABLE As String = Request.Form("edtZC_UBB_IMAGE_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_IMAGE_ENABLE", strZC_UBB_IMAGE_ENABLE)

		Dim strZC_UBB_MEDIA_ENABLE As String = Request.Form("edtZC_UBB_MEDIA_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_MEDIA_ENABLE", strZC_UBB_MEDIA_ENABLE)

		Dim strZC_UBB_FLASH_ENABLE As String = Request.Form("edtZC_UBB_FLASH_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_FLASH_ENABLE", strZC_UBB_FLASH_ENABLE)

		Dim strZC_UBB_TYPESET_ENABLE As String = Request.Form("edtZC_UBB_TYPESET_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_TYPESET_ENABLE", strZC_UBB_TYPESET_ENABLE)

		Dim strZC_UBB_AUTOLINK_ENABLE As String = Request.Form("edtZC_UBB_AUTOLINK_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_AUTOLINK_ENABLE", strZC_UBB_AUTOLINK_ENABLE)

		Dim strZC_UBB_AUTOKEY_ENABLE As String = Request.Form("edtZC_UBB_AUTOKEY_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_UBB_AUTOKEY_ENABLE", strZC_UBB_AUTOKEY_ENABLE)

		Dim strZC_AUTO_NEWLINE As String = Request.Form("edtZC_AUTO_NEWLINE")
		Call SaveValueForSetting("Boolean", "ZC_AUTO_NEWLINE", strZC_AUTO_NEWLINE)

		Dim strZC_COMMENT_NOFOLLOW_ENABLE As String = Request.Form("edtZC_COMMENT_NOFOLLOW_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_COMMENT_NOFOLLOW_ENABLE", strZC_COMMENT_NOFOLLOW_ENABLE)

		Dim strZC_JAPAN_TO_HTML As String = Request.Form("edtZC_JAPAN_TO_HTML")
		Call SaveValueForSetting("Boolean", "ZC_JAPAN_TO_HTML", strZC_JAPAN_TO_HTML)

		Dim strZC_USE_NAVIGATE_ARTICLE As String = Request.Form("edtZC_USE_NAVIGATE_ARTICLE")
		Call SaveValueForSetting("Boolean", "ZC_USE_NAVIGATE_ARTICLE", strZC_USE_NAVIGATE_ARTICLE)

		Dim strZC_IE_DISPLAY_WAP As String = Request.Form("edtZC_IE_DISPLAY_WAP")
		Call SaveValueForSetting("Boolean", "ZC_IE_DISPLAY_WAP", strZC_IE_DISPLAY_WAP)

		' The WAP paging settings are tagged "Numeric", including the ones whose variables carry a
		' str prefix.
		Dim intZC_DISPLAY_COUNT_WAP As String = Request.Form("edtZC_DISPLAY_COUNT_WAP")
		Call SaveValueForSetting("Numeric", "ZC_DISPLAY_COUNT_WAP", intZC_DISPLAY_COUNT_WAP)


		Dim intZC_COMMENT_COUNT_WAP As String = Request.Form("edtZC_COMMENT_COUNT_WAP")
		Call SaveValueForSetting("Numeric", "ZC_COMMENT_COUNT_WAP", intZC_COMMENT_COUNT_WAP)


		Dim intZC_PAGEBAR_COUNT_WAP As String = Request.Form("edtZC_PAGEBAR_COUNT_WAP")
		Call SaveValueForSetting("Numeric", "ZC_PAGEBAR_COUNT_WAP", intZC_PAGEBAR_COUNT_WAP)

		Dim strZC_SINGLE_SIZE_WAP As String = Request.Form("edtZC_SINGLE_SIZE_WAP")
		Call SaveValueForSetting("Numeric", "ZC_SINGLE_SIZE_WAP", strZC_SINGLE_SIZE_WAP)

		Dim strZC_SINGLE_PAGEBAR_COUNT_WAP As String = Request.Form("edtZC_SINGLE_PAGEBAR_COUNT_WAP")
		Call SaveValueForSetting("Numeric", "ZC_SINGLE_PAGEBAR_COUNT_WAP", strZC_SINGLE_PAGEBAR_COUNT_WAP)

		Dim strZC_COMMENT_PAGEBAR_COUNT_WAP As String = Request.Form("edtZC_COMMENT_PAGEBAR_COUNT_WAP")
		Call SaveValueForSetting("Numeric", "ZC_COMMENT_PAGEBAR_COUNT_WAP", strZC_COMMENT_PAGEBAR_COUNT_WAP)


		' WapFileName is the only key here without the ZC_ prefix, so its form field is
		' edtWapFileName.
		Dim strWapFileName As String = Request.Form("edtWapFileName")
		Call SaveValueForSetting("String", "WapFileName", strWapFileName)

		Dim strZC_IMAGE_WIDTH As String = Request.Form("edtZC_IMAGE_WIDTH")
		Call SaveValueForSetting("Numeric", "ZC_IMAGE_WIDTH", strZC_IMAGE_WIDTH)

		' ZC_FILE_COUNT, ZC_VIEW_COUNT and ZC_WHOLE_COUNT are tagged "Boolean", not "Numeric". The
		' tag, not the name, is what SaveValueForSetting is told about them.
		Dim strZC_FILE_COUNT As String = Request.Form("edtZC_FILE_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_FILE_COUNT", strZC_FILE_COUNT)

		Dim strZC_SHOW_LIST_FILE_COUNT As String = Request.Form("edtZC_SHOW_LIST_FILE_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_SHOW_LIST_FILE_COUNT", strZC_SHOW_LIST_FILE_COUNT)

		Dim strZC_SHOW_SINGLE_FILE_COUNT As String = Request.Form("edtZC_SHOW_SINGLE_FILE_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_SHOW_SINGLE_FILE_COUNT", strZC_SHOW_SINGLE_FILE_COUNT)

		Dim strZC_VIEW_COUNT As String = Request.Form("edtZC_VIEW_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_VIEW_COUNT", strZC_VIEW_COUNT)

		Dim strZC_SHOW_LIST_VIEW_COUNT As String = Request.Form("edtZC_SHOW_LIST_VIEW_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_SHOW_LIST_VIEW_COUNT", strZC_SHOW_LIST_VIEW_COUNT)

		Dim strZC_SHOW_SINGLE_VIEW_COUNT As String = Request.Form("edtZC_SHOW_SINGLE_VIEW_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_SHOW_SINGLE_VIEW_COUNT", strZC_SHOW_SINGLE_VIEW_COUNT)

		Dim strZC_WHOLE_COUNT As String = Request.Form("edtZC_WHOLE_COUNT")
		Call SaveValueForSetting("Boolean", "ZC_WHOLE_COUNT", strZC_WHOLE_COUNT)

		Dim strZC_HIDE_EMOTION As String = Request.Form("edtZC_HIDE_EMOTION")
		Call SaveValueForSetting("Boolean", "ZC_HIDE_EMOTION", strZC_HIDE_EMOTION)


		' The multi-page switch and its page size are separate keys: the switch is tagged
		' "Boolean" and the size "Numeric".
		Dim strZC_COMMENT_MULTI_PAGE As String = Request.Form("edtZC_COMMENT_MULTI_PAGE")
		Call SaveValueForSetting("Boolean", "ZC_COMMENT_MULTI_PAGE", strZC_COMMENT_MULTI_PAGE)

		Dim strZC_COMMENT_MULTI_PAGESIZE As String = Request.Form("edtZC_COMMENT_MULTI_PAGESIZE")
		Call SaveValueForSetting("Numeric", "ZC_COMMENT_MULTI_PAGESIZE", strZC_COMMENT_MULTI_PAGESIZE)

		Dim strZC_CONTENT_MIN As String = Request.Form("edtZC_CONTENT_MIN")
		Call SaveValueForSetting("Numeric", "ZC_CONTENT_MIN", strZC_CONTENT_MIN)

		Dim strZC_COMMENT_STATIC_SHOW As String = Request.Form("edtZC_COMMENT_STATIC_SHOW")
		Call SaveValueForSetting("Boolean", "ZC_COMMENT_STATIC_SHOW", strZC_COMMENT_STATIC_SHOW)

		Dim strZC_REGISTER_ENABLE As String = Request.Form("edtZC_REGISTER_ENABLE")
		Call SaveValueForSetting("Boolean", "ZC_REGISTER_ENABLE", strZC_REGISTER_ENABLE)

		' Reached only after every SaveValueForSetting call above has returned; its result is
		' ignored.
		Call SaveAll()

		' The function returns True whatever the helpers report. Only an exception would reach the
		' caller as a failure.
		SaveSetting = True
	End Function

End Class

Imports System
Imports System.Web
''' <summary>
''' Maps action names to the permission group numbers listed in GetRights.
''' </summary>
Public Class RightsHelper

	Public Sub New()

	End Sub


	''' <summary>
	''' Group numbers do not follow privilege order (2 is FileManager, between Admin and Writer), so
	''' check how callers compare the result before adding a value.
	''' </summary>
	Public Shared Function GetRights(ByVal strAction As String) As Integer
		'1- Admin 系统管理员[可管理分类目录、管理个性模板页面、不能写文章和发布文章]
		'2- FileManager 文件管理员
		'3- Wrtier 编辑[可写文章和发布文章]
		'4- Manager 管理员[可管理分类目录、管理个性模板页面、写文章和发布文章]
		'5- Vistor 访客[可发表评论]

		'过程名称 权限组 描述信息
		Select Case strAction
			' Matching is on the exact action string; a Nothing argument compares as an empty
			' string and falls to Case Else.
			Case "login"
				Return 5		'登陆验证(任何用户)
			Case "verify"
				Return 5		'登陆验证(任何用户)
			Case "logout"
				Return 5		'登陆验证(任何用户)
			Case "admin"
				' Entering the admin area needs group 4, although category and setting actions
				' need group 1.
				Return 4		'后台管理登陆(后台登陆页面需要比较密码)
			Case "cmt"
				Return 5		'发表评论(任何用户)
			Case "tb"
				Return 5		'发表回应(任何用户)
			Case "vrs"
				Return 5		'查看留言或回应(任何用户)

			Case "ArticleMng"
				Return 3		'数据项文章管理(编辑文章、发布文章、管理数据项)
			Case "ArticleEdt"
				Return 3		'数据项编辑
			Case "ArticlePst"
				Return 3		'数据项发表
			Case "ArticleDel"
				Return 3		'数据项删除
			Case "ArticleBud"
				Return 3
			Case "AutoSave"
				Return 5		' the editor's draft; the act itself answers MSG_NOT_PRIVILEGE_AUTO_SAVE without ArticleEdt

			Case "CategoryMng"
				Return 1		'分类目录管理
			Case "CategoryEdt"
				Return 1		'分类目录编辑
			Case "CategoryPst"
				Return 1		'分类目录发表
			Case "CategoryDel"
				Return 1		'分类目录删除

			Case "TagMng"
				Return 1		'Tag管理
			Case "TagEdt"
				Return 1		'Tag编辑
			Case "TagPst"
				Return 1		'Tag发表
			Case "TagDel"
				Return 1		'Tag删除

			Case "KeywordMng"
				Return 1		'Keyword管理
			Case "KeywordEdt"
				Return 1		'Keyword编辑
			Case "KeywordPst"
				Return 1		'Keyword发表
			Case "KeywordDel"
				Return 1		'Keyword删除

			Case "CommentMng"
				Return 4		'留言管理
			Case "CommentDel"
				Return 4		'留言删除
			Case "MutiComment"
				Return 4		'留言批处理
			Case "CommentEdt"
				Return 4		'留言修改
			Case "CommentPst"
				Return 4		'留言发表

			Case "TrackbackMng"
				Return 3		'回应管理
			Case "TrackbackDel"
				Return 3		'回应删除
			Case "TrackbackSnd"
				Return 3		'发送回应

			Case "UserMng"
				Return 4		'人员管理
			Case "UserEdt"
				Return 4		'人员编辑(不包括权限的修改)
			Case "UserDel"
				' Deleting and creating users need group 1, stricter than UserMng and UserEdt at
				' group 4.
				Return 1		'人员删除
			Case "UserCrt"
				Return 1		'人员创建

			Case "BlogReBuild"
				Return 3		'网志工具
			Case "FileReBuild"
				Return 1		'重建模板页面

			Case "FileMng"
				Return 2		'文件管理
			Case "FileUpload"
				Return 2		'文件上传首页
			Case "FileUpload2"
				Return 2		'文件上传Frameset的Frame1页面
			Case "FileDel"
				Return 2		'文件删除

			Case "FileDown"
				Return 5		'文件下载(任何用户)

			Case "Search"
				Return 5		'搜索

			Case "BlogMng"
				Return 4		'Blog管理
			Case "SettingMng"
				Return 1		'设置管理
			Case "SettingSav"
				Return 1		'设置保存

			Case "PlugInMng"
				Return 4		'扩展功能管理

			Case "rss"
				Return 5		'任何一个Vistor都可以使用 RSS

			Case "Root"
				Return 1		'分类目录管理页面(Category.asp)
			Case "FileEdt"
				Return 2		'文件编辑页面(EditFile.asp)
			Case "FileFnd"
				Return 2		'文件管理页面(FindFile.asp)
			Case "FilePst"
				Return 2		'文件发表页面(PostFile.asp)
			Case "UpFile"
				Return 2		'文件上传页面(UpFile.asp)

			Case "MutiArticle"
				Return 3		'批量转移文章页面(MutiArticle.asp)

			Case "SiteMng"
				Return 1		'网站参数管理页面(SiteMng.asp)
			Case "EditFile"
				Return 1		'模板文件修改页面(TempFileEdit.asp)
			Case "AutoUpdate"
				Return 1		'模板文件自动更新页面(Repair/Update.asp,Repair/Update1.asp)
			' Any action not listed, including an empty one, gets -1.
			Case Else
				Return -1
		End Select
	End Function
End Class

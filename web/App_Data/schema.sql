-- The blog's database: one table per object map of ORM.vb, columns as mapped.
CREATE TABLE blog_Upload (ul_ID INTEGER PRIMARY KEY AUTOINCREMENT, ul_AuthorID INTEGER, ul_FileSize INTEGER, ul_FileName TEXT, ul_PostTime DATETIME, ul_Quote TEXT, ul_DownNum INTEGER);
CREATE TABLE blog_Category (cate_ID INTEGER PRIMARY KEY AUTOINCREMENT, cate_Name TEXT, cate_Count INTEGER, cate_Order TEXT, cate_Code TEXT, cate_ParentCode TEXT, cate_ParentID INTEGER);
CREATE TABLE blog_Tag (tag_ID INTEGER PRIMARY KEY AUTOINCREMENT, tag_Name TEXT, tag_Intro TEXT, tag_Order INTEGER, tag_Count INTEGER);
CREATE TABLE blog_Article (log_ID INTEGER PRIMARY KEY AUTOINCREMENT, log_CateID INTEGER, log_AuthorID INTEGER, log_Level INTEGER, log_Url TEXT, log_Title TEXT, log_Intro TEXT, log_Content TEXT, log_IP TEXT, log_PostTime DATETIME, log_CommNums INTEGER, log_ViewNums INTEGER, log_TrackbackNums INTEGER, log_Tag TEXT, log_IsTop INTEGER);
CREATE TABLE blog_Keyword (key_ID INTEGER PRIMARY KEY AUTOINCREMENT, key_Name TEXT, key_Intro TEXT, key_URL TEXT);
CREATE TABLE blog_Member (mem_ID INTEGER PRIMARY KEY AUTOINCREMENT, mem_Level INTEGER, mem_Name TEXT, mem_Password TEXT, mem_Sex INTEGER, mem_Email TEXT, mem_MSN TEXT, mem_QQ TEXT, mem_Homepage TEXT, mem_LastVisit DATETIME, mem_PostLogs INTEGER, mem_PostComms INTEGER, mem_Intro TEXT, mem_IP TEXT);
CREATE TABLE blog_Comment (comm_ID INTEGER PRIMARY KEY AUTOINCREMENT, log_ID INTEGER, comm_AuthorID INTEGER, comm_Author TEXT, comm_Content TEXT, comm_Email TEXT, comm_HomePage TEXT, comm_PostTime DATETIME, comm_IP TEXT, comm_Agent TEXT);
CREATE TABLE blog_TrackBack (tb_ID INTEGER PRIMARY KEY AUTOINCREMENT, log_ID INTEGER, tb_URL TEXT, tb_Title TEXT, tb_Blog TEXT, tb_Excerpt TEXT, tb_PostTime DATETIME, tb_IP TEXT, tb_Agent TEXT);
CREATE TABLE blog_TagArticle (tag_log_ID INTEGER PRIMARY KEY AUTOINCREMENT, tag_ID INTEGER, tag_Name TEXT, log_ID INTEGER, log_Title TEXT);
-- The first administrator: name admin, password admin123 (stored as its MD5 hex).
INSERT INTO blog_Member (mem_Level, mem_Name, mem_Password, mem_Sex, mem_Email, mem_MSN, mem_QQ, mem_Homepage, mem_LastVisit, mem_PostLogs, mem_PostComms, mem_Intro, mem_IP)
VALUES (1, 'admin', '0192023a7bbd73250516f069df18b500', 0, 'admin@example.com', '', '', '', '2000-01-01 00:00:00', 0, 0, '', '');

''' <summary>
''' Takes the file that the editor's upload dialog posts (edtFileLoad, chkAutoName) into upload/,
''' records it, and answers the dialog's hidden iframe with a script that hands the parent page's
''' uploadCallback the file's [UPLOAD=id] code.
''' </summary>
Public Class Upload
    Inherits BlogPageBase

#Region "Web Form Designer Generated Code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' A type outside UPLOAD_FILETYPE gives error 26, a size over UPLOAD_FILESIZE (bytes) error 27.
    ''' FileSize is recorded in KB, as the upload list shows it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Buffer = True
        If Not CheckRights("FileUpload") Then ShowError(ErrorType.NoRights)

        Dim upfile As New PageUploadFile
        upfile.UploadType = "Form"
        upfile.PostedFile = Request.Files("edtFileLoad")
        If upfile.PostedFile Is Nothing OrElse upfile.PostedFile.ContentLength = 0 Then ShowError(21)

        Dim fileName As String = StringHelper.FilterFileName(IO.Path.GetFileName(upfile.PostedFile.FileName))
        Dim ext As String = IO.Path.GetExtension(fileName)
        If Array.IndexOf(BlogConfig.UPLOAD_FILETYPE.ToLower.Split("|"c), ext.TrimStart("."c).ToLower) < 0 Then ShowError(26)
        If upfile.PostedFile.ContentLength > BlogConfig.UPLOAD_FILESIZE Then ShowError(27)
        If Not IsNothing(Request.Form("chkAutoName")) Then fileName = Now.ToString("yyyyMMddHHmmssfff") & ext

        upfile.PostedFile.SaveAs(IO.Path.Combine(BlogPath, "upload/" & fileName))
        upfile.AuthorID = CurrentUser.ID
        upfile.FileSize = CInt(Math.Ceiling(upfile.PostedFile.ContentLength / 1024))
        upfile.FileName = fileName
        Call New UploadFileManager().Upload(upfile)

        Dim jsName As String = StringHelper.MakeJavascriptString(fileName)
        Response.Write("<script type=""text/javascript"">" & vbCrLf)
        Response.Write("parent.document.getElementById(""uploadFileID"").value=""" & upfile.ID & """;" & vbCrLf)
        Response.Write("parent.document.getElementById(""uploadFileName"").value=""" & jsName & """;" & vbCrLf)
        Response.Write("parent.document.getElementById(""uploadResponseMessage"").innerHTML=""" & jsName & """;" & vbCrLf)
        Response.Write("parent.uploadCallback({ID:" & upfile.ID & ",FileName:""" & jsName & """,UBB:""[UPLOAD=" & upfile.ID & "]""});" & vbCrLf)
        Response.Write("</script>")
        Response.End()
    End Sub

End Class

Imports System.IO
Imports System.Text

Public Class TextFileHelper

    ''' <summary>
    ''' 从fullName建立一个StreamReader，且charset指定编码，它不一定是系统的字符集（UTF-8/GB2312等等）
    ''' </summary>
    ''' <param name="strFullName"></param>
    ''' <param name="strCharset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoadFromFile(ByVal strFullName As String, ByVal strCharset As String) As String
        ' Encoding.GetEncoding throws for an unknown charset name, before the file is opened.
        ' Closing the reader also closes the stream. A byte order mark in the file still wins
        ' over strCharset.
        Dim enc As Encoding = Encoding.GetEncoding(strCharset)
        Dim st As Stream = File.OpenRead(strFullName)
        Dim sr As StreamReader = New StreamReader(st, enc)
        Try
            Return sr.ReadToEnd
        Finally
            sr.Close()
        End Try
    End Function

    ''' <summary>
    ''' To support the utf-8/gb2312 etc encodings mixed in a web site,but all files are UTF-8 savely!!!
    ''' </summary>
    ''' <param name="strFullName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoadFromFile(ByVal strFullName As String) As String
        'StreamReader will try to read the file's BOM,if not any ,will assume tht the file is encoded with system default system!!!!
        Dim sr As StreamReader = New StreamReader(strFullName, Encoding.Default, True)
        Try
            Return sr.ReadToEnd
        Finally
            sr.Close()
        End Try
    End Function

    ''' <summary>
    ''' 以指定的字符集写入一个文本文件。一般用于将其他编码转换成utf-8，都建议使用UTF-8
    ''' </summary>
    ''' <param name="strFullName"></param>
    ''' <param name="strContent"></param>
    ''' <param name="strCharset"></param>
    ''' <remarks></remarks>
    Public Shared Sub SaveToFile(ByVal strFullName As String, ByVal strContent As String, ByVal strCharset As String)
        ' The file is overwritten, not appended to.
        Dim w As New StreamWriter(strFullName, False, Encoding.GetEncoding(strCharset))
        w.Write(strContent)
        w.Close()
    End Sub

    Public Shared Sub SaveToFile(ByVal strFullName As String, ByVal strContent As String)
        ' Encoding.UTF8 writes a byte order mark. The one-argument LoadFromFile can then
        ' detect UTF-8 and does not fall back to the system code page.
        Dim w As New StreamWriter(strFullName, False, Encoding.UTF8)
        w.Write(strContent)
        w.Close()
    End Sub

End Class

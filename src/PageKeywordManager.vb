Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Xsl

Public Class PageKeywordManager
    Inherits PageHandlerBase

    ' Constructor
    Public Sub New(ByVal context As BlogPageContext)
        MyBase.New(context)
    End Sub

    ''' <summary>
    ''' Returns KeywordManager.Del's result. An exception from it is caught, its message is copied
    ''' into errMessage and False is returned, while a plain False from Del leaves errMessage
    ''' untouched.
    ''' </summary>
    Public Function DelKeyword(ByVal intId As Integer, ByRef errMessage As String) As Boolean
        Dim keywordMng As New KeywordManager()
        Try
            If keywordMng.Del(intId) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            errMessage = ex.Message
            Return False
        End Try

    End Function

End Class

''' <summary>
''' Defines two page-handling exception types, and because IllegalInputException derives from
''' PageHandleException, any handler that catches the base type also catches it.
''' </summary>
Public Class PageHandleException
    Inherits ApplicationException
    ' The constructor.
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class IllegalInputException
    Inherits PageHandleException
    ' The constructor.
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

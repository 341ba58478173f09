Imports System.Security.Cryptography

Public Class PageVerificationCode
Inherits PageHandlerBase
     Public Sub New(ByVal context As BlogPageContext)
         MyBase.New(context)
     End Sub
Public Sub CreateVerificationSession(ByVal strName As String)
Dim strVerification As String
Dim i As Integer
Dim l As Integer
Dim rng As RandomNumberGenerator = RandomNumberGenerator.Create()
Dim buffer(0) As Byte
	
' Builds four decimal digits. Bytes of 250 or more are redrawn, so each digit comes from 250
' equally likely values, 25 per digit, keeping the result of Mod 10 uniform.
For i = 0 To 3
	Do
		rng.GetBytes(buffer)
	Loop While buffer(0) >= 250
	l = buffer(0) Mod 10
	strVerification = strVerification & Mid("0123456789", l + 1, 1)
Next i
Session(strName) = strVerification
End Sub
End Class

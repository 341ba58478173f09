' Encodes strings in the %XX and %uXXXX style of JavaScript's escape and decodes both forms back.
' Escape keeps letters and digits and encodes every other character by its UTF-16 code unit.
' Unescape accepts hex digits in either case and copies anything that doesn't match literally, so
' plain text comes back unchanged.
Imports System.Text

''' <summary>
''' 相当于Javascript的Escape,Unescape函数
''' </summary>
Public Class JSEscapeUnescape

    Private Shared Function isHex(ByVal ch As Char) As Boolean
        If Asc(ch) >= Asc("0") And Asc(ch) <= Asc("9") Or _
        Asc(ch) >= Asc("a") And Asc(ch) <= Asc("f") Or _
        Asc(ch) >= Asc("A") And Asc(ch) <= Asc("F") Then Return True
        Return False
    End Function
    ''' <summary>
    ''' char to %uXXXX
    ''' </summary>
    ''' <param name="src"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Escape(ByVal src As String) As String
        If src Is Nothing Then Return Nothing
        Dim i As Integer
        Dim ch As Char
        Dim sb As New StringBuilder
        For i = 0 To src.Length - 1
            ch = CChar(src.Chars(i))
            ' Char.IsLower and IsUpper also accept non-ASCII letters such as "é", which stay
            ' unencoded, while punctuation such as "." is encoded as "%2E".
            If Char.IsDigit(ch) Or Char.IsLower(ch) Or Char.IsUpper(ch) Then
                sb.Append(ch)
            ElseIf AscW(ch) < 256 Then
                sb.Append("%")
                ' Hex gives uppercase digits without padding, so tab (9) becomes "%09" and U+0100
                ' becomes "%u0100".
                If AscW(ch) < &H10 Then sb.Append("0")
                sb.Append(Hex(AscW(ch)))
            Else
                sb.Append("%u")
                If AscW(ch) < &H1000 Then sb.Append("0")
                sb.Append(Hex(AscW(ch)))
            End If
        Next
        Return sb.ToString
    End Function
    ''' <summary>
    ''' %uXXXX,%XX to char
    ''' </summary>
    ''' <param name="src"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Unescape(ByVal src As String) As String
        If src Is Nothing Then Return Nothing
        Dim i As Integer
        Dim j As Integer
        Dim ch As Char
        Dim tmp As String
        Dim sb As New StringBuilder
        i = 0
        j = 0

        Do While i < src.Length
            j = src.IndexOf("%", i)
            If j = i Then
                ' The length test comes first so that AndAlso stops before reading past the end.
                ' "a%20b%u4E2D%" decodes to "a b", U+4E2D and then a literal "%".
                If (j + 6 <= src.Length AndAlso (src.Chars(j + 1) = "u" Or src.Chars(j + 1) = "U") _
                AndAlso isHex(src.Chars(j + 2)) AndAlso isHex(src.Chars(j + 3)) AndAlso isHex(src.Chars(j + 4)) AndAlso isHex(src.Chars(j + 5))) Then

                    tmp = src.Substring(j + 2, 4)
                    ch = ChrW(Int32.Parse(tmp, Globalization.NumberStyles.AllowHexSpecifier))
                    sb.Append(ch)

                    i = j + 6

                ElseIf (j + 3 <= src.Length) AndAlso isHex(src.Chars(j + 1)) AndAlso isHex(src.Chars(j + 2)) Then

                    tmp = src.Substring(j + 1, 2)
                    ch = ChrW(Int32.Parse(tmp, Globalization.NumberStyles.AllowHexSpecifier))
                    sb.Append(ch)

                    i = j + 3

                Else
                    sb.Append(src.Substring(j, 1))
                    i = j + 1
                End If
            ElseIf (j = -1) Then
                sb.Append(src.Substring(i))
                i = src.Length
            Else
                sb.Append(src.Substring(i, j - i))
                i = j
            End If
        Loop

        Return sb.ToString
    End Function
End Class

Imports System.Text
''' <summary>
''' Summary description for stringhelper.
''' only string... 
''' </summary>
Public Class StringHelper

    ''' <summary>
    ''' Swaps each path separator, drive colon, wildcard, double quote, angle bracket, pipe and
    ''' space for an underscore, one character for one, so the length never changes: "my file?.txt"
    ''' becomes "my_file_.txt".
    ''' </summary>
    Shared Function FilterFileName(ByVal filename As String) As String
        Dim tempFileName As String = filename
        tempFileName = Replace(tempFileName, "/", "_")
        tempFileName = Replace(tempFileName, "\", "_")
        tempFileName = Replace(tempFileName, ":", "_")
        tempFileName = Replace(tempFileName, "?", "_")
        tempFileName = Replace(tempFileName, "*", "_")
        tempFileName = Replace(tempFileName, """", "_")
        tempFileName = Replace(tempFileName, "<", "_")
        tempFileName = Replace(tempFileName, ">", "_")
        tempFileName = Replace(tempFileName, "|", "_")
        tempFileName = Replace(tempFileName, " ", "_")

        Return tempFileName

    End Function

    Shared Function MakeJavascriptString(ByVal source As String) As String
        Dim strResult As String = source
        ' Backslashes must be doubled first; otherwise the backslashes added by the later
        ' replacements would be doubled again.
        strResult = Replace(strResult, "\", "\\")
        strResult = Replace(strResult, "/", "\/")
        strResult = Replace(strResult, """", "\""")
        ' The CR LF pair is handled before lone CR and LF, so a Windows line break becomes the two
        ' escapes \r\n and stray single breaks still get their own escape.
        strResult = Replace(strResult, vbCrLf, "\r\n")
        strResult = Replace(strResult, vbCr, "\r")
        strResult = Replace(strResult, vbLf, "\n")
        Return strResult
    End Function

    Shared Function FilterInt(ByVal strInt As Object) As Integer

        ' OrElse stops at the first true test, so ToString is never called on Nothing; DBNull,
        ' Nothing, empty and non-numeric input all yield 0.
        If IsDBNull(strInt) OrElse IsNothing(strInt) OrElse strInt.ToString = "" OrElse IsNumeric(strInt) = False Then

            Return 0

        Else

            ' Relies on implicit Object-to-Integer conversion, which rounds halves to even ("2.5"
            ' gives 2, "3.5" gives 4) and throws on values beyond the Integer range instead of
            ' returning 0.
            Return strInt

        End If


    End Function

    Shared Function Search(ByVal strText As String, ByVal strQuestion As String) As String
        Dim mark As Integer
        Dim strReturn As String = strText
        mark = InStr(1, strReturn, strQuestion, CompareMethod.Text)                        '不区分大小写，找到第一个匹配字符串的位置
        If mark > 0 Then
            '找到后，把包含符合条件的第一个字符串的附近文字截下来一段
            strReturn = Left(strReturn, (mark + Len(strQuestion) + 100))
            strReturn = Right(strReturn, (Len(strQuestion) + 200))
        Else
            strReturn = ""
        End If
        Dim strShow As String
        If strReturn <> "" Then
            Dim start As Integer, p As Integer
            start = 1
            While InStr(start, strReturn, strQuestion, CompareMethod.Text) > 0
                p = InStr(start, strReturn, strQuestion, CompareMethod.Text)
                '把符合条件的文字加上一个锚记
                If Len(strReturn) - p - Len(strQuestion) < 0 Then '如果strReturn剩下的长度减去要放进strQuestion以及其他字符 <０则ｒｅｐｌａｃｅ
                    strReturn = Left(strReturn, p - 1) + "<b style='color:#FF6347'>" + strQuestion + "</b>"
                    Exit While
                Else
                    ' The matched text is replaced by strQuestion itself, so a case-insensitive
                    ' hit shows in the query's casing.
                    strReturn = Left(strReturn, p - 1) + "<b style='color:#FF6347'>" + strQuestion + "</b>" + Right(strReturn, Len(strReturn) - p - Len(strQuestion) + 1)
                    ' Moves the search start past the inserted tag so the same match is not
                    ' wrapped again.
                    start = p + Len("<b style='color:#FF6347'>" + strQuestion + "</b>") - 1 '指针包括</b>，而 p - 1 只到<b怕之后的str不能找到了
                    If start >= Len(strReturn) Then Exit While
                End If

            End While

        End If
        ' With no match the full original text comes back without any highlighting.
        If strReturn = "" Then
            strShow = strText
        Else
            strShow = strReturn
        End If
        Return strShow
    End Function

    ''' <summary>
    ''' A bracketed name selects a preset pattern; any other value is used as a raw regular
    ''' expression.
    ''' </summary>
    Shared Function CheckRegExp(ByVal source As String, ByVal para As String) As Boolean
        ' if para is username, email, homepage, etc. use custom reg.
        If para = "[username]" Then
            para = "^[.A-Za-z0-9\u4e00-\u9fa5]+$"
        End If
        If para = "[password]" Then
            para = "^[a-z0-9]+$"
        End If
        If para = "[email]" Then
            para = "^([0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*\.)+[a-zA-Z]*)$"
        End If
        If para = "[homepage]" Then
            para = "^[a-zA-Z]+://[a-zA-z0-9\-\./]+?/*$"
        End If
        If para = "[nojapan]" Then
            ' Unanchored, so the result is True when any kana character is present; callers must
            ' negate it to reject such text.
            para = "[\u3040-\u30ff]+"
        End If
        Dim r As System.Text.RegularExpressions.Regex
        ' IgnoreCase lets the lowercase-only password class accept capitals too, and under
        ' ECMAScript \w matches only ASCII letters, digits and underscore.
        r = New System.Text.RegularExpressions.Regex(para, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.ECMAScript)
        Return r.IsMatch(source)
    End Function

    ''' <summary>
    ''' Rewrites source in place through ByRef and returns False for an unknown type, an
    ''' unconvertible value or any exception, possibly leaving source unchanged.
    ''' </summary>
    Shared Function CheckParameter(ByRef source As Object, ByVal strType As String, ByVal [default] As Object) As Boolean
        Dim result As Boolean = True
        Try
            If strType = "int" Then ' filter the input sql
                If IsNothing(source) Then
                    source = Convert.ToInt32([default])
                ElseIf IsNumeric(source) Then
                    ' A decimal string such as "2.5" passes IsNumeric but makes Convert.ToInt32
                    ' throw, so it ends in the Catch and returns False.
                    source = Convert.ToInt32(source)
                ElseIf source.ToString = "" Then
                    source = Convert.ToInt32([default])
                Else
                    result = False
                End If
            ElseIf strType = "dtm" Then ' filter the input sql
                If IsNothing(source) Then
                    source = [default]
                ElseIf source.ToString = "" Then
                    source = [default]
                ElseIf DateTimeHelper.IsMyDateTimeString(source.ToString) Then
                    source = DateTimeHelper.GetMyDateTime(source.ToString)
                ElseIf IsDate(source.ToString) Then
                    source = Convert.ToDateTime(source)
                Else
                    result = False
                End If
            ElseIf strType = "sql" Then ' filter the input sql
                If IsNothing(source) OrElse Trim(source.ToString) = "" Then
                    source = [default]
                Else
                    ' Doubles single quotes, so "O'Neil" becomes "O''Neil"; blank input takes the
                    ' default instead.
                    source = Replace(source.ToString, "'", "''")
                End If
            ElseIf strType = "bool" Then
                If IsNothing(source) OrElse Trim(source.ToString) = "" Then
                    source = CBool([default])
                Else
                    ' CBool throws on text such as "yes", which the Catch turns into False.
                    source = CBool(source)
                End If

            Else
                result = False
            End If
            Return result
        Catch ex As Exception
            result = False
            Return result
        End Try

    End Function
End Class

''' <summary>
''' Converts between Date values and text. IsMyDateTimeString checks that every part of a string
''' split on hyphens, spaces and colons is numeric. GetMyDateTime reads those parts in order as
''' year, month, day, hour, minute and second. The three formatting functions build their output
''' from DatePart pieces plus the caller's time zone text, and use fixed English abbreviations for
''' weekday and month names.
''' </summary>
Public Class DateTimeHelper

    ''' <summary>
    ''' 是否是可识别的日期格式
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsMyDateTimeString(ByVal source As String) As Boolean
        Dim bResult As Boolean
        bResult = True
        If source Is Nothing Then Return False
        ' Splitting on all three separators turns "2004-10-03 10:41:35" into six parts. An empty
        ' string or a doubled separator produces an empty part, which IsNumeric rejects, so the
        ' result is False.
        Dim ar() As String = source.Split(New Char() {"-"c, " "c, ":"c})
        Dim i As Integer
        For i = 0 To ar.Length - 1
            ' Only the shape of each part is checked. "2004-13-01" passes here but makes
            ' GetMyDateTime throw, and IsNumeric accepts "1.5", which Int32.Parse rejects.
            If Not IsNumeric(ar(i)) Then
                bResult = False
            End If
        Next
        Return bResult
    End Function

    ''' <summary>
    ''' Missing trailing parts default to month 1, day 1 and zero time, so "2004-10" gives 1 October
    ''' 2004 at midnight. With more than six parts no branch returns, and the result is the default
    ''' Date.
    ''' </summary>
    Public Shared Function GetMyDateTime(ByVal source As String) As DateTime
        Dim ar() As String = source.Split(New Char() {"-"c, " "c, ":"c})
        If ar.Length = 1 Then
            Return New DateTime(Int32.Parse(ar(0)), 1, 1)
        ElseIf ar.Length = 2 Then
            Return New DateTime(Int32.Parse(ar(0)), Int32.Parse(ar(1)), 1)
        ElseIf ar.Length = 3 Then
            Return New DateTime(Int32.Parse(ar(0)), Int32.Parse(ar(1)), Int32.Parse(ar(2)))
        ElseIf ar.Length = 4 Then
            Return New DateTime(Int32.Parse(ar(0)), Int32.Parse(ar(1)), Int32.Parse(ar(2)), Int32.Parse(ar(3)), 0, 0)
        ElseIf ar.Length = 5 Then
            Return New DateTime(Int32.Parse(ar(0)), Int32.Parse(ar(1)), Int32.Parse(ar(2)), Int32.Parse(ar(3)), Int32.Parse(ar(4)), 0)
        ElseIf ar.Length = 6 Then
            Return New DateTime(Int32.Parse(ar(0)), Int32.Parse(ar(1)), Int32.Parse(ar(2)), Int32.Parse(ar(3)), Int32.Parse(ar(4)), Int32.Parse(ar(5)))
        End If

    End Function


    ''' <summary>
    ''' 根据时区信息解析成ISO8601日期格式
    ''' </summary>
    ''' <param name="dtmDate"></param>
    ''' <param name="timezone">[+-]dddd格式的时区</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseDateForISO8601(ByVal dtmDate As Date, ByVal timezone As String) As String

        Dim strYear As String
        Dim strMonth As String
        Dim strDay As String
        Dim strHour As String
        Dim strMinute As String
        Dim strSecond As String
        Dim strFullDate As String

        ' Each field is padded by prefixing "00" and keeping the last two characters, so 5 becomes
        ' "005" and then "05". The year is left unpadded, and the hour uses the 24-hour clock.
        strYear = CStr(DatePart("yyyy", dtmDate))
        strMonth = Right("00" & CStr(DatePart("m", dtmDate)), 2)
        strDay = Right("00" & CStr(DatePart("d", dtmDate)), 2)
        strHour = Right("00" & CStr(DatePart("h", dtmDate)), 2)
        strMinute = Right("00" & CStr(DatePart("n", dtmDate)), 2)
        strSecond = Right("00" & CStr(DatePart("s", dtmDate)), 2)

        'Build up the time zone indication
        timezone = Left(timezone, 3) & ":" & Right(timezone, 2)

        'Create the full date string
        strFullDate = strYear & "-" & strMonth & "-" & strDay & "T" & strHour & ":" & strMinute & ":" & strSecond & timezone
        ' timezone must be five characters such as "+0800", which becomes "+08:00". 3 October 2004
        ' 10:41:35 then gives "2004-10-03T10:41:35+08:00".
        Return strFullDate

    End Function


    ''' <summary>
    ''' 根据时区信息解析成ISO8601日期格式
    ''' </summary>
    ''' <param name="dtmDate"></param>
    ''' <param name="timezone">[+-]dddd格式的时区</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseDateForRFC3339(ByVal dtmDate As Date, ByVal timezone As String) As String

        Dim strYear As String
        Dim strMonth As String
        Dim strDay As String
        Dim strHour As String
        Dim strMinute As String
        Dim strSecond As String
        Dim strFullDate As String

        ' Uses the same steps as ParseDateForISO8601, so both return identical text for identical
        ' arguments.
        strYear = CStr(DatePart("yyyy", dtmDate))
        strMonth = Right("00" & CStr(DatePart("m", dtmDate)), 2)
        strDay = Right("00" & CStr(DatePart("d", dtmDate)), 2)
        strHour = Right("00" & CStr(DatePart("h", dtmDate)), 2)
        strMinute = Right("00" & CStr(DatePart("n", dtmDate)), 2)
        strSecond = Right("00" & CStr(DatePart("s", dtmDate)), 2)

        'Build up the time zone indication
        timezone = Left(timezone, 3) & ":" & Right(timezone, 2)

        'Create the full date string
        strFullDate = strYear & "-" & strMonth & "-" & strDay & "T" & strHour & ":" & strMinute & ":" & strSecond & timezone
        Return strFullDate

    End Function

    ''' <summary>
    '''  Get the date in RFC822 ("Sun, 03 Oct 2004 10:41:35 +0100") format
    ''' </summary>
    ''' <param name="dtmDate"></param>
    ''' <param name="timezone"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseDateForRFC822(ByVal dtmDate As Date, ByVal timezone As String) As String
        Dim strYear As String
        Dim strDay As String
        Dim strHour As String
        Dim strMinute As String
        Dim strSecond As String

        Dim strDayOfTheWeek As String
        Dim strMonthName As String
        Dim strFullDate As String

        'Extract day as number eg. Sunday = 1
        Dim iDayOfTheWeek As Integer = DatePart("w", dtmDate)

        'Use number of day to get day as three letter string eg. Sunday = Sun
        Select Case iDayOfTheWeek
            ' DatePart("w") counts from Sunday by default, so 1 is Sunday and 7 is Saturday. Every
            ' value has a case, as does every month below, so both names are always set.
            Case 1
                strDayOfTheWeek = "Sun"
            Case 2
                strDayOfTheWeek = "Mon"
            Case 3
                strDayOfTheWeek = "Tue"
            Case 4
                strDayOfTheWeek = "Wed"
            Case 5
                strDayOfTheWeek = "Thu"
            Case 6
                strDayOfTheWeek = "Fri"
            Case 7
                strDayOfTheWeek = "Sat"
        End Select

        'Extract month from passed dtmDate as a number, eg. January = 1
        Dim iMonthNumber As Integer = DatePart("m", dtmDate)

        'Use number of month to get month as three letter string eg. January = Jan
        Select Case iMonthNumber
            Case 1
                strMonthName = "Jan"
            Case 2
                strMonthName = "Feb"
            Case 3
                strMonthName = "Mar"
            Case 4
                strMonthName = "Apr"
            Case 5
                strMonthName = "May"
            Case 6
                strMonthName = "Jun"
            Case 7
                strMonthName = "Jul"
            Case 8
                strMonthName = "Aug"
            Case 9
                strMonthName = "Sep"
            Case 10
                strMonthName = "Oct"
            Case 11
                strMonthName = "Nov"
            Case 12
                strMonthName = "Dec"
        End Select


        'Extract rest of date and time info as strings
        strYear = CStr(DatePart("yyyy", dtmDate))
        ' Only the day is padded here, because the month appears as its name.
        strDay = Right("00" & CStr(DatePart("d", dtmDate)), 2)
        strHour = Right("00" & CStr(DatePart("h", dtmDate)), 2)
        strMinute = Right("00" & CStr(DatePart("n", dtmDate)), 2)
        strSecond = Right("00" & CStr(DatePart("s", dtmDate)), 2)

        'Create the full date string
        strFullDate = strDayOfTheWeek & ", " & strDay & " " & strMonthName & " " & strYear & " " & strHour & ":" & strMinute & ":" & strSecond & " " & timezone
        ' Unlike the ISO form, timezone is appended unchanged after a space, so "+0100" gives
        ' "Sun, 03 Oct 2004 10:41:35 +0100".
        Return strFullDate

    End Function


End Class

' Reads and writes upload file records of type TUploadFile through a session created fresh in each
' method, building the SQL filter text by hand. Methods look records up by ID, by file name or by
' the article IDs in their Quote column, page through them for management screens, bump a download
' counter, and save or delete single records. Changes are made with Save or Delete on the session
' followed by one Execute call. Text values are placed in single-quoted literals with embedded
' quotes doubled, while integer IDs are appended directly.
Imports System
Imports System.IO
Imports com.galrefen.WSORM

Friend Class UploadFileManager : Inherits BusinessRulesBase

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds one LIKE test per article ID joined by OR. For IDs {3, 7} the filter becomes "[Quote]
    ''' LIKE '%[3]%' OR [Quote] LIKE '%[7]%'", and the IDs of all matching records are returned.
    ''' </summary>
    Public Function GetQuotedFileIds(ByVal articleIds() As Integer) As Integer()
        Dim al As New ArrayList
        Dim files() As TUploadFile
        Dim session As ISession
        Dim clause As String = ""
        Dim i As Integer
        ' An empty array returns at once, before any session is opened, so an empty filter string
        ' is never sent to Query.
        If articleIds.Length = 0 Then Return New Integer() {}
        For Each i In articleIds
            If clause = "" Then clause = "[Quote] LIKE '%[" & i.ToString & "]%' " Else clause = clause & " OR [Quote] LIKE '%[" & i.ToString & "]%' "
        Next

        session = SessionFactory.CreateSession
        files = CType(session.Query(GetType(TUploadFile), clause), TUploadFile())
        ' A Nothing result from the query is handled like no match and yields an empty array.
        If Not files Is Nothing Then
            Dim f As TUploadFile
            For Each f In files
                al.Add(f.ID)
            Next
        End If

        ' ToArray with GetType(Integer) produces a typed Integer array, which CType can convert; a
        ' plain ToArray would give Object().
        Return CType(al.ToArray(GetType(Integer)), Integer())
    End Function

    ''' <summary>
    ''' Reads the single record with this ID, adds one to DownNum and saves it. Returns False
    ''' without writing when no record matches.
    ''' </summary>
    Public Function IncreaseDownCount(ByVal ulfileId As Integer) As Boolean
        Dim clause As String = "[ID]=" & ulfileId.ToString
        Dim ulfiles() As TUploadFile
        Dim session As ISession = SessionFactory.CreateSession
        ulfiles = CType(session.Query(GetType(TUploadFile), clause, 1), TUploadFile())
        If ulfiles Is Nothing OrElse ulfiles.Length <= 0 Then
            Return False
        Else
            ulfiles(0).DownNum = ulfiles(0).DownNum + 1
            session.Save(ulfiles(0))
            session.Execute()
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns 0 when no record has this exact file name, so callers must treat 0 as "not found". A
    ''' name such as O'Neil becomes 'O''Neil' in the filter.
    ''' </summary>
    Public Function GetIdByName(ByVal fileName As String) As Integer
        Dim clause As String = "[FileName]='" & Replace(fileName, "'", "''") & "'"
        Dim ulfiles() As TUploadFile
        Dim session As ISession = SessionFactory.CreateSession
        session.ObjectMaps(GetType(TUploadFile)).IsView = True
        ulfiles = CType(session.Query(GetType(TUploadFile), clause, 1), TUploadFile())
        If ulfiles Is Nothing OrElse ulfiles.Length <= 0 Then
            Return 0
        Else
            Return ulfiles(0).ID
        End If

    End Function

    Public Function LoadInfoByID(ByVal ulfileId As Integer, ByRef upfile As TUploadFile) As Boolean
        ' IDs of zero or below return False without opening a session.
        If ulfileId <= 0 Then Return False
        ' A Nothing argument is replaced before the query runs, so the caller gets back a fresh
        ' empty TUploadFile even when no record is found.
        If IsNothing(upfile) Then upfile = New TUploadFile
        Dim clause As String = "[ID]=" & ulfileId.ToString
        Dim ulfiles() As TUploadFile
        Dim session As ISession = SessionFactory.CreateSession
        session.ObjectMaps(GetType(TUploadFile)).IsView = True
        ulfiles = CType(session.Query(GetType(TUploadFile), clause), TUploadFile())
        If ulfiles Is Nothing OrElse ulfiles.Length < 1 Then
            Return False
        Else
            upfile.CopyFrom(ulfiles(0))
            Return True
        End If

    End Function

    ''' <summary>
    ''' A root caller sees every upload; any other caller sees only uploads whose AuthorID is
    ''' userId. The page of results is returned, and the total number of pages goes to pagecount.
    ''' </summary>
    Public Function GetManagedUploadFiles(ByVal desc As Boolean, ByVal isRoot As Boolean, ByVal userId As Integer, ByVal intpage As Integer, ByVal pagesize As Integer, ByRef pagecount As Integer) As TUploadFile()
        Dim clause As String = "1=1"
        If Not isRoot Then clause = clause & " AND [AuthorID] = " & CType(userId, String)
        ' The ordered text is kept separate because QueryCount below needs the bare filter without
        ' ORDER BY.
        Dim orderedClause As String = clause & " ORDER BY [ID]"
        If desc = True Then orderedClause = orderedClause & " DESC"

        Dim session As ISession
        Dim arts() As TUploadFile
        session = SessionFactory.CreateSession
        session.ObjectMaps(GetType(TUploadFile)).IsView = True
        ' Page numbers start at 1. Page 3 with a page size of 10 starts at row 21.
        Dim fromNumber As Integer = (intpage - 1) * pagesize + 1
        arts = CType(session.Query(GetType(TUploadFile), orderedClause, fromNumber, pagesize), TUploadFile())
        Dim rc As Integer = session.QueryCount(GetType(TUploadFile), clause)
        ' With 23 matching records and a page size of 10, 23 / 10 = 2.3 rounds up to 3 pages. The
        ' page size must not be zero, because CInt cannot convert the infinite quotient.
        pagecount = CInt(Math.Ceiling(rc / pagesize))

        Return arts
    End Function


    ''' <summary>
    ''' A missing ID throws instead of returning False. On success the deleted record is handed back
    ''' through deletedFile, either as the loaded object or copied into the caller's instance.
    ''' </summary>
    Public Function Del(ByVal fileId As Integer, ByRef deletedFile As TUploadFile) As Boolean
        Dim clause As String = "[ID]=" & CType(fileId, String)
        Dim files() As TUploadFile
        Dim session As ISession = SessionFactory.CreateSession
        files = CType(session.Query(GetType(TUploadFile), clause), TUploadFile())
        If files Is Nothing OrElse files.Length < 1 Then
            Throw New BusinessRulesException("CAN NOT find file!")
        Else
            If deletedFile Is Nothing Then
                deletedFile = files(0)
            Else
                deletedFile.CopyFrom(files(0))
            End If
            session.Delete(files(0))
            session.Execute()
            Return True
        End If

    End Function

    ''' <summary>
    ''' Stamps PostTime with the current local time, then saves. An existing record with the same
    ''' FileName lends its ID, so the save is tied to that record instead of getting a new ID.
    ''' </summary>
    Public Function Upload(ByVal upfile As TUploadFile) As Boolean
        upfile.PostTime = System.DateTime.Now
        Dim clause As String = "FileName='" & Replace(upfile.FileName, "'", "''") & "'"
        Dim session As ISession = SessionFactory.CreateSession
        Dim files() As TUploadFile = CType(session.Query(GetType(TUploadFile), clause), TUploadFile())
        If files.Length >= 1 Then upfile.ID = files(0).ID
        session.Save(upfile)
        session.Execute()
        Return True
    End Function

End Class

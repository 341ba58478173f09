' Stand-in for com.galrefen.WSORM, the maker's object-relational mapping library, which no
' registry serves. Only the members the blog calls are here. Whatever FactoryType says (Access or
' Oracle cannot be had on this host), the data is kept in the SQLite file that ConnectionString
' names (relative to the application's base directory), through Mono.Data.Sqlite.
' Cascaded save and delete are not carried out: every caller switches them off.
Imports System.Data
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace com.galrefen.WSORM

    Public Enum SessionFactoryTypes
        AccessOleDb
        OracleODP
    End Enum

    Public Enum DbFieldTypes
        Int
        VarChar
        datetime
        Bit
    End Enum

    Public Enum MemberMapTypes
        Db
        Normal
        ManyToOne
        OneToMany
    End Enum

    Public Class MemberMap
        Public MemberName As String
        Public FieldName As String
        Public FieldType As DbFieldTypes
        Public MapType As MemberMapTypes
        Public RelatedType As Type
        Public RelatedField As String
        Public Ignored As Boolean = False
        Public CascadedQuery As Boolean = True
        Public CascadedSave As Boolean = True
        Public CascadedDelete As Boolean = True

        Friend Function Copy() As MemberMap
            Return DirectCast(MemberwiseClone(), MemberMap)
        End Function

        ''' <summary>True for a member stored in a column of its own table.</summary>
        Public ReadOnly Property IsColumn() As Boolean
            Get
                Return MapType = MemberMapTypes.Db OrElse MapType = MemberMapTypes.Normal
            End Get
        End Property
    End Class

    Public Class MemberMaps
        Inherits List(Of MemberMap)

        Public Overloads Sub Add(ByVal member As String, ByVal field As String, ByVal fieldType As DbFieldTypes, ByVal mapType As MemberMapTypes)
            Add(member, field, fieldType, Nothing, Nothing, mapType)
        End Sub

        Public Overloads Sub Add(ByVal member As String, ByVal field As String, ByVal fieldType As DbFieldTypes, ByVal relatedType As Type, ByVal relatedField As String, ByVal mapType As MemberMapTypes)
            Dim m As New MemberMap
            m.MemberName = member : m.FieldName = field : m.FieldType = fieldType
            m.RelatedType = relatedType : m.RelatedField = relatedField : m.MapType = mapType
            MyBase.Add(m)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal member As String) As MemberMap
            Get
                Return Find(Function(m) String.Equals(m.MemberName, member, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class ObjectMap
        Public ReadOnly ObjectType As Type
        Public TableName As String
        Public IsView As Boolean
        Public ReadOnly MemberMaps As New MemberMaps

        Public Sub New(ByVal objectType As Type, ByVal tableName As String)
            Me.ObjectType = objectType
            Me.TableName = tableName
        End Sub

        Public ReadOnly Property KeyMap() As MemberMap
            Get
                Return MemberMaps.Find(Function(m) m.MapType = MemberMapTypes.Db)
            End Get
        End Property

        Public Function Copy() As ObjectMap
            Dim c As New ObjectMap(ObjectType, TableName)
            c.IsView = IsView
            For Each m As MemberMap In MemberMaps
                c.MemberMaps.Add(m.Copy())
            Next
            Return c
        End Function
    End Class

    Public Class ObjectMaps
        Inherits List(Of ObjectMap)

        ''' <summary>The map of the given type, or of its nearest mapped base type.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal objectType As Type) As ObjectMap
            Get
                Dim t As Type = objectType
                While t IsNot Nothing
                    Dim found As ObjectMap = Find(Function(m) m.ObjectType Is t)
                    If found IsNot Nothing Then Return found
                    t = t.BaseType
                End While
                Throw New ArgumentException("No object map for " & objectType.FullName)
            End Get
        End Property
    End Class

    Public Class SessionFactory
        Public FactoryType As SessionFactoryTypes
        Public ConnectionString As String
        Public ReadOnly ObjectMaps As New ObjectMaps

        ''' <summary>Each session works on its own copy of the registered maps.</summary>
        Public Function CreateSession() As ISession
            Dim maps As New ObjectMaps
            For Each m As ObjectMap In ObjectMaps
                maps.Add(m.Copy())
            Next
            Dim file As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConnectionString)
            Return New SqliteSession("Data Source=" & file & ";Version=3", maps)
        End Function
    End Class

    Public Interface ISession
        ReadOnly Property ObjectMaps() As ObjectMaps
        Function Query(ByVal objectType As Type) As Object
        Function Query(ByVal objectType As Type, ByVal condition As String) As Object
        Function Query(ByVal objectType As Type, ByVal condition As String, ByVal maxCount As Integer) As Object
        Function Query(ByVal objectType As Type, ByVal condition As String, ByVal startIndex As Integer, ByVal count As Integer) As Object
        Function QueryCount(ByVal objectType As Type, ByVal condition As String) As Integer
        Function QueryByNativeSearchCondition(ByVal objectType As Type, ByVal condition As String, ByVal startIndex As Integer, ByVal count As Integer) As Object
        Function ExecuteScalarByNativeSql(ByVal sql As String) As Object
        Sub Save(ByVal obj As Object)
        Sub Delete(ByVal obj As Object)
        Sub Execute()
    End Interface

    Friend Class SqliteSession
        Implements ISession

        Private ReadOnly _connectionString As String
        Private ReadOnly _maps As ObjectMaps
        Private ReadOnly _queue As New List(Of Action(Of SqliteConnection))
        Private Shared ReadOnly Keywords As String() = {"AND", "OR", "NOT", "LIKE", "BETWEEN", "IS", "NULL", "IN", "ORDER", "BY", "ASC", "DESC", "SELECT", "FROM", "WHERE"}

        Public Sub New(ByVal connectionString As String, ByVal maps As ObjectMaps)
            _connectionString = connectionString
            _maps = maps
        End Sub

        Public ReadOnly Property ObjectMaps() As ObjectMaps Implements ISession.ObjectMaps
            Get
                Return _maps
            End Get
        End Property

        Private Function Open() As SqliteConnection
            Dim cn As New SqliteConnection(_connectionString)
            cn.Open()
            Using cmd As New SqliteCommand("PRAGMA busy_timeout=10000", cn)
                cmd.ExecuteNonQuery()
            End Using
            Return cn
        End Function

#Region "Queries"
        Public Function Query(ByVal objectType As Type) As Object Implements ISession.Query
            Return Query(objectType, Nothing, 1, 0)
        End Function

        Public Function Query(ByVal objectType As Type, ByVal condition As String) As Object Implements ISession.Query
            Return Query(objectType, condition, 1, 0)
        End Function

        Public Function Query(ByVal objectType As Type, ByVal condition As String, ByVal maxCount As Integer) As Object Implements ISession.Query
            Return Query(objectType, condition, 1, maxCount)
        End Function

        Public Function Query(ByVal objectType As Type, ByVal condition As String, ByVal startIndex As Integer, ByVal count As Integer) As Object Implements ISession.Query
            Dim map As ObjectMap = _maps(objectType)
            Return Load(map, Translate(map, condition), Nothing, startIndex, count)
        End Function

        Public Function QueryCount(ByVal objectType As Type, ByVal condition As String) As Integer Implements ISession.QueryCount
            Dim map As ObjectMap = _maps(objectType)
            Return CInt(ExecuteScalarByNativeSql("SELECT COUNT(*) FROM [" & map.TableName & "]" & Where(Translate(map, condition))))
        End Function

        Public Function QueryByNativeSearchCondition(ByVal objectType As Type, ByVal condition As String, ByVal startIndex As Integer, ByVal count As Integer) As Object Implements ISession.QueryByNativeSearchCondition
            Return Load(_maps(objectType), StripWhere(condition), Nothing, startIndex, count)
        End Function

        Public Function ExecuteScalarByNativeSql(ByVal sql As String) As Object Implements ISession.ExecuteScalarByNativeSql
            Using cn As SqliteConnection = Open(), cmd As New SqliteCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Private Shared Function Where(ByVal condition As String) As String
            If String.IsNullOrEmpty(condition) Then Return ""
            If condition.StartsWith("ORDER BY", StringComparison.OrdinalIgnoreCase) Then Return " " & condition
            Return " WHERE " & condition
        End Function

        Private Shared Function StripWhere(ByVal condition As String) As String
            If condition Is Nothing Then Return Nothing
            condition = condition.Trim()
            If Regex.IsMatch(condition, "^WHERE\b", RegexOptions.IgnoreCase) Then condition = condition.Substring(5).Trim()
            Return condition
        End Function

        ''' <summary>
        ''' Turns member names, bracketed or bare, into their column names, and date literals such as
        ''' '2024-3-1' into the stored form, so that they compare in order with stored dates.
        ''' </summary>
        Private Function Translate(ByVal map As ObjectMap, ByVal condition As String) As String
            condition = StripWhere(condition)
            If String.IsNullOrEmpty(condition) Then Return condition
            Return Regex.Replace(condition, "'(?:[^']|'')*'|\[([^\]]*)\]|\b([A-Za-z_]\w*)\b",
                Function(m As Match) As String
                    If m.Value.StartsWith("'") Then
                        Dim d As Match = Regex.Match(m.Value, "^'(\d{4})-(\d{1,2})-(\d{1,2})'$")
                        If Not d.Success Then Return m.Value
                        Return "'" & New DateTime(CInt(d.Groups(1).Value), CInt(d.Groups(2).Value), CInt(d.Groups(3).Value)).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                    End If
                    Dim name As String = If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)
                    If m.Groups(2).Success AndAlso Array.IndexOf(Keywords, name.ToUpperInvariant()) >= 0 Then Return m.Value
                    Dim member As MemberMap = map.MemberMaps.Find(Function(x) x.IsColumn AndAlso String.Equals(x.MemberName, name, StringComparison.OrdinalIgnoreCase))
                    If member Is Nothing Then Return m.Value
                    Return "[" & member.FieldName & "]"
                End Function)
        End Function

        Private Function Load(ByVal map As ObjectMap, ByVal condition As String, ByVal parameter As Object, ByVal startIndex As Integer, ByVal count As Integer) As Object
            Dim sql As String = "SELECT * FROM [" & map.TableName & "]" & Where(condition)
            If count > 0 Then
                sql &= " LIMIT " & count & " OFFSET " & Math.Max(startIndex - 1, 0)
            ElseIf startIndex > 1 Then
                sql &= " LIMIT -1 OFFSET " & (startIndex - 1)
            End If
            Dim rows As New List(Of Object)
            Using cn As SqliteConnection = Open(), cmd As New SqliteCommand(sql, cn)
                If parameter IsNot Nothing Then cmd.Parameters.AddWithValue("@p", parameter)
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim obj As Object = Activator.CreateInstance(map.ObjectType)
                        For Each m As MemberMap In map.MemberMaps
                            If m.IsColumn Then
                                If Not m.Ignored Then SetMember(obj, m.MemberName, reader(m.FieldName))
                            ElseIf m.CascadedQuery Then
                                LoadRelated(obj, m, reader(m.FieldName))
                            End If
                        Next
                        rows.Add(obj)
                    End While
                End Using
            End Using
            Dim result As Array = Array.CreateInstance(map.ObjectType, rows.Count)
            rows.ToArray().CopyTo(result, 0)
            Return result
        End Function

        ''' <summary>Fills a cascaded member from the rows of its related type.</summary>
        Private Sub LoadRelated(ByVal obj As Object, ByVal m As MemberMap, ByVal key As Object)
            If key Is DBNull.Value Then Return
            Dim related As Array = DirectCast(Load(_maps(m.RelatedType), "[" & m.RelatedField & "]=@p", key, 1, 0), Array)
            If m.MapType = MemberMapTypes.ManyToOne Then
                If related.Length > 0 Then SetMember(obj, m.MemberName, related.GetValue(0))
            Else
                SetMember(obj, m.MemberName, related)
            End If
        End Sub
#End Region

#Region "Changes"
        ''' <summary>Queues an insert when the key member is 0, else an update.</summary>
        Public Sub Save(ByVal obj As Object) Implements ISession.Save
            Dim map As ObjectMap = _maps(obj.GetType())
            Dim key As MemberMap = map.KeyMap
            Dim columns As List(Of MemberMap) = map.MemberMaps.FindAll(Function(m) m.MapType = MemberMapTypes.Normal AndAlso Not m.Ignored)
            If CInt(GetMember(obj, key.MemberName)) = 0 Then
                _queue.Add(Sub(cn)
                               Dim names As New List(Of String), values As New List(Of String)
                               Using cmd As New SqliteCommand(cn)
                                   For i As Integer = 0 To columns.Count - 1
                                       names.Add("[" & columns(i).FieldName & "]")
                                       values.Add("@p" & i)
                                       cmd.Parameters.AddWithValue("@p" & i, ToDb(GetMember(obj, columns(i).MemberName)))
                                   Next
                                   cmd.CommandText = "INSERT INTO [" & map.TableName & "] (" & String.Join(",", names) & ") VALUES (" & String.Join(",", values) & ")"
                                   cmd.ExecuteNonQuery()
                                   cmd.CommandText = "SELECT last_insert_rowid()"
                                   SetMember(obj, key.MemberName, cmd.ExecuteScalar())
                               End Using
                           End Sub)
            Else
                _queue.Add(Sub(cn)
                               Dim sets As New List(Of String)
                               Using cmd As New SqliteCommand(cn)
                                   For i As Integer = 0 To columns.Count - 1
                                       sets.Add("[" & columns(i).FieldName & "]=@p" & i)
                                       cmd.Parameters.AddWithValue("@p" & i, ToDb(GetMember(obj, columns(i).MemberName)))
                                   Next
                                   cmd.Parameters.AddWithValue("@key", GetMember(obj, key.MemberName))
                                   cmd.CommandText = "UPDATE [" & map.TableName & "] SET " & String.Join(",", sets) & " WHERE [" & key.FieldName & "]=@key"
                                   cmd.ExecuteNonQuery()
                               End Using
                           End Sub)
            End If
        End Sub

        ''' <summary>Queues the removal of the object's row, found by its key.</summary>
        Public Sub Delete(ByVal obj As Object) Implements ISession.Delete
            Dim map As ObjectMap = _maps(obj.GetType())
            Dim key As MemberMap = map.KeyMap
            _queue.Add(Sub(cn)
                           Using cmd As New SqliteCommand("DELETE FROM [" & map.TableName & "] WHERE [" & key.FieldName & "]=@key", cn)
                               cmd.Parameters.AddWithValue("@key", GetMember(obj, key.MemberName))
                               cmd.ExecuteNonQuery()
                           End Using
                       End Sub)
        End Sub

        ''' <summary>Runs the queued changes in one transaction.</summary>
        Public Sub Execute() Implements ISession.Execute
            If _queue.Count = 0 Then Return
            Using cn As SqliteConnection = Open(), tx As SqliteTransaction = cn.BeginTransaction()
                For Each change As Action(Of SqliteConnection) In _queue
                    change(cn)
                Next
                tx.Commit()
            End Using
            _queue.Clear()
        End Sub
#End Region

#Region "Values"
        Private Shared Function ToDb(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss")
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), 1, 0)
            Return value
        End Function

        Private Shared Function GetMember(ByVal obj As Object, ByVal name As String) As Object
            Return FindField(obj.GetType(), name).GetValue(obj)
        End Function

        Private Shared Sub SetMember(ByVal obj As Object, ByVal name As String, ByVal value As Object)
            If value Is DBNull.Value Then Return
            Dim f As FieldInfo = FindField(obj.GetType(), name)
            Dim target As Type = f.FieldType
            If target Is GetType(DateTime) AndAlso TypeOf value Is String Then
                value = DateTime.Parse(CStr(value), Globalization.CultureInfo.InvariantCulture)
            ElseIf Not target.IsInstanceOfType(value) Then
                value = Convert.ChangeType(value, target, Globalization.CultureInfo.InvariantCulture)
            End If
            f.SetValue(obj, value)
        End Sub

        Private Shared Function FindField(ByVal t As Type, ByVal name As String) As FieldInfo
            While t IsNot Nothing
                Dim f As FieldInfo = t.GetField(name, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly Or BindingFlags.IgnoreCase)
                If f IsNot Nothing Then Return f
                t = t.BaseType
            End While
            Return Nothing
        End Function
#End Region
    End Class

End Namespace

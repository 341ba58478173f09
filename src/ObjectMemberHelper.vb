' Reads and writes an object's field or property by name through reflection, acting on the first
' public member its runtime type reports; the private constructor leaves only the shared methods
' usable.
Imports System.Reflection

Public Class ObjectMemberHelper
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing both when no member matches and when the match is a method or event, so a
    ''' Nothing result does not tell these apart from a member whose value is Nothing.
    ''' </summary>
    Public Shared Function GetMemberValue(ByVal strMemberName As String, ByVal obj As Object) As Object
        Dim t As Type = obj.GetType()
        Dim members() As MemberInfo = t.GetMember(strMemberName)
        If members Is Nothing Or members.Length = 0 Then
            Return Nothing
        End If

        Dim member As MemberInfo = members(0)

        If member.MemberType = MemberTypes.Field Then
            Return CType(member, FieldInfo).GetValue(obj)
        ElseIf member.MemberType = MemberTypes.Property Then
            Return CType(member, PropertyInfo).GetValue(obj, Nothing)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function SetMemberValue(ByVal strMemberName As String, ByVal memberValue As Object, ByVal obj As Object) As Boolean
        Dim t As Type = obj.GetType()
        Dim members() As MemberInfo = t.GetMember(strMemberName)
        If members Is Nothing Or members.Length = 0 Then
            Return False
        End If

        Dim member As MemberInfo = members(0)
        If member.MemberType = MemberTypes.Field Then
            Dim field As FieldInfo = CType(member, FieldInfo)
            Dim ft As Type = field.FieldType
            ' Convert.ChangeType coerces the value first, so the string "42" becomes Integer 42
            ' for an Integer field; an unconvertible value throws instead of returning False.
            field.SetValue(obj, Convert.ChangeType(memberValue, ft))
        ElseIf member.MemberType = MemberTypes.Property Then
            Dim prop As PropertyInfo = CType(member, PropertyInfo)
            Dim pt As Type = prop.PropertyType
            prop.SetValue(obj, Convert.ChangeType(memberValue, pt), Nothing)
        Else
            Return False
        End If
        Return True
    End Function

End Class

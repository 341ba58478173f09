' Fills an HTML template from an object. Each public field or property tagged with
' HtmlExportTemplateItemAttribute has its value turned into text, and that text replaces every
' occurrence of the attribute's Name. Template holds the source text, and Result keeps the filled
' copy from the last Export call. Export starts again from the template each time, so repeated
' calls do not build on each other.
Imports System.Reflection

Public Class HtmlExport

    Public Sub New(ByVal template As String)
        _template = template
    End Sub

    Private _template As String
    Public Property Template() As String
        Get
            Return _template
        End Get
        Set(ByVal Value As String)
            _template = Value
        End Set
    End Property

    Private _result As String
    Public ReadOnly Property Result() As String
        Get
            Return _result
        End Get
    End Property

    ''' <summary>
    ''' obj must not be Nothing. Fields are handled before properties, and each replacement works on
    ''' the result of the earlier ones, so text inserted for one member can itself be matched by a
    ''' later placeholder name.
    ''' </summary>
    Public Function Export(ByVal obj As Object) As String
        _result = _template
        Dim type As Type = obj.GetType
        Dim list As New ArrayList
        list.AddRange(type.GetFields)
        list.AddRange(type.GetProperties)
        Dim buffer As String
        Dim value As Object

        For Each mi As MemberInfo In list
            If mi.MemberType = MemberTypes.Field _
            Or mi.MemberType = MemberTypes.Property Then

                Dim attrList() As HtmlExportTemplateItemAttribute = _
                CType(Attribute.GetCustomAttributes(mi, GetType(HtmlExportTemplateItemAttribute)), HtmlExportTemplateItemAttribute())
                If Not attrList Is Nothing And attrList.Length > 0 Then '是用于输出html模板的成员

                    ' A member can carry several attributes, one for each placeholder it fills.
                    For Each attr As HtmlExportTemplateItemAttribute In attrList
                        Dim replace As Boolean = False

                        '当要求在模板中出现时才替换，需要避免会计算模板中不会出现的值，影响性能
                        If attr.CheckBeforeReplace Then
                            ' The search runs on the current result, so the getter is skipped when
                            ' the placeholder is absent or an earlier replacement already used up
                            ' that name.
                            If _result.IndexOf(attr.Name) >= 0 Then replace = True
                        Else
                            replace = True '不管模板中有没有，都要替换
                        End If

                        '计算值
                        If replace Then
                            If mi.MemberType = MemberTypes.Field Then
                                value = CType(mi, FieldInfo).GetValue(obj)
                            ElseIf mi.MemberType = MemberTypes.Property Then
                                value = CType(mi, PropertyInfo).GetValue(obj, Nothing)
                            End If

                            '转成字符串
                            If value Is Nothing Then
                                buffer = ""
                            Else
                                buffer = value.ToString
                                '当转的是布尔值时，根据C#编码标准的要求，进行（小写）转换
                                If value.GetType.Equals(GetType(Boolean)) AndAlso attr.CStyleBoolean Then
                                    ' With CStyleBoolean set, True is written as "true" instead of
                                    ' Boolean.ToString's "True".
                                    buffer = IIf(CType(value, Boolean), "true", "false")
                                End If
                            End If

                            '替换
                            _result = _result.Replace(attr.Name, buffer)
                        End If
                    Next

                End If
            End If
        Next

        Return _result
    End Function
End Class

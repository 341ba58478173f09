''' <summary>
''' Marks a field or property for HtmlExport, with Name as the exact placeholder text to replace. A
''' member may carry several of these, and derived classes do not inherit them. CheckBeforeReplace
''' starts False, so values are read even when the name is absent, and CStyleBoolean starts True.
''' </summary>
<AttributeUsage(AttributeTargets.Field _
Or AttributeTargets.Property, _
AllowMultiple:=True, Inherited:=False)> _
Public NotInheritable Class HtmlExportTemplateItemAttribute
    Inherits Attribute

    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    Private _name As String
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Private _checkBeforeReplace As Boolean
    Public Property CheckBeforeReplace() As Boolean
        Get
            Return _checkBeforeReplace
        End Get
        Set(ByVal Value As Boolean)
            _checkBeforeReplace = Value
        End Set
    End Property

    Private _cstypeBoolean As Boolean = True
    Public Property CStyleBoolean() As Boolean
        Get
            Return _cstypeBoolean
        End Get
        Set(ByVal Value As Boolean)
            _cstypeBoolean = Value
        End Set
    End Property

End Class

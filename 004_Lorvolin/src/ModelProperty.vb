''' <summary>
''' Describes one model property by name, value type, owning type and a read-only flag, all fixed at
''' construction. Register and RegisterReadOnly differ only in that flag and keep no registry: each
''' call returns a new instance. Code such as OnPropertyChanged therefore identifies a property by
''' reference to the shared field holding it.
''' </summary>
<Serializable>
Public Class ModelProperty
    Public Sub New(ByVal name As String, ByVal propertyType As Type, ByVal ownerType As Type, ByVal [readOnly] As Boolean)
        _name = name
        _propertyType = propertyType
        _ownerType = ownerType
        _readOnly = [readOnly]
    End Sub
    Public Shared Function Register(name As String, propertyType As Type, ownerType As Type) As ModelProperty
        Return New ModelProperty(name, propertyType, ownerType, False)
    End Function
    Public Shared Function RegisterReadOnly(name As String, propertyType As Type, ownerType As Type) As ModelProperty
        Return New ModelProperty(name, propertyType, ownerType, True)
    End Function

    Private ReadOnly _name As String = Nothing
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Private ReadOnly _propertyType As Type = Nothing
    Public ReadOnly Property PropertyType As Type
        Get
            Return _propertyType
        End Get
    End Property
    Private ReadOnly _ownerType As Type = Nothing
    Public ReadOnly Property OwnerType As Type
        Get
            Return _ownerType
        End Get
    End Property
    Private ReadOnly _readOnly As Boolean = False
    Public ReadOnly Property [ReadOnly] As Boolean
        Get
            Return _readOnly
        End Get
    End Property

End Class

''' <summary>
''' Serializable tag attached to a shape. It links the shape to a primary object and a list of
''' linked objects, and records whether the shape is a body or text. When no list is given, the
''' constructor builds a one-element list holding the primary link, so LinkObjects is set after
''' construction.
''' </summary>
<Serializable()>
Public Class ShapeTagData

    Public PrimaryLinkObject As ShapeLinkObject = Nothing
    Public LinkObjects() As ShapeLinkObject = Nothing
    Public ReadOnly UseType As UseTypes = UseTypes.Body

#Region "コンストラクタ"
    Public Sub New(ByVal primaryLink As ShapeLinkObject, ByVal links() As ShapeLinkObject, ByVal useTypeValue As UseTypes)
        PrimaryLinkObject = primaryLink
        If links Is Nothing Then
            LinkObjects = New ShapeLinkObject() {primaryLink}
        Else
            LinkObjects = links
        End If
        UseType = useTypeValue
    End Sub
#End Region

    ''' <summary>
    ''' The index counts only links of the requested type. For example, with types [A, B, A] and
    ''' type A, index 0 returns the first element and index 1 the third. When fewer matches exist,
    ''' the method returns Nothing.
    ''' </summary>
    Public Function GetLinkObjectForIndexObjectType(ByVal index As Integer, ByVal type As ShapeLinkObjectTypeKeys) As ShapeLinkObject
        Dim result As ShapeLinkObject = Nothing
        Dim count As Integer = 0

        For Each linkObject As ShapeLinkObject In LinkObjects
            If linkObject.ObjectTypeKey = type Then
                If index = count Then
                    result = linkObject
                    Exit For
                End If
                count += 1
            End If
        Next

        Return result
    End Function

    <Serializable()>
    Public Enum UseTypes As Integer
        Body = 0
        Text = 1
    End Enum

End Class

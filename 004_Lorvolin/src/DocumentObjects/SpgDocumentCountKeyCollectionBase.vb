' Shared base for the keyed collections of drawing objects that belong to a tubing system. It
' stores the tubing system and an object type tag that derived collections set in their
' constructors. It can also count the items placed on a given floor.
Option Explicit On
Option Strict On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()>
    Public MustInherit Class SpgDocumentCountKeyCollectionBase(Of TCollection As SpgDocumentCountKeyCollectionBase(Of TCollection, TItem),
                                                                     TItem As SpgDocumentCountKeyObjectItemBase(Of TCollection, TItem))
        Inherits DocumentCountKeyCollectionBase(Of TCollection, TItem)
        Protected _objectType As ObjectTypeKeys = ObjectTypeKeys.None
        ''' <summary>
        ''' Left out of binary serialization, so TubingSystem returns Nothing after deserialization.
        ''' </summary>
        <NonSerialized()>
        Protected _ts As TubingSystem = Nothing

        ''' <summary>
        ''' Passes 1 as the start key to the base collection.
        ''' </summary>
        Public Sub New(document As Document, system As TubingSystem)
            Me.New(document, 1, system)
        End Sub
        Public Sub New(document As Document, startKey As Integer, system As TubingSystem)
            MyBase.New(document, startKey)
            _ts = system
        End Sub

        Public ReadOnly Property TubingSystem() As TubingSystem
            Get
                Return _ts
            End Get
        End Property

        Public Overrides Sub Dispose()
            ' The references are cleared only while disposed is False, and only after the base
            ' Dispose has run.
            If disposed = False Then
                MyBase.Dispose()
                _ts = Nothing
                _document = Nothing
            End If

        End Sub

        Public ReadOnly Property ObjectType() As ObjectTypeKeys
            Get
                Return _objectType
            End Get
        End Property

        Public Function GetNumberOfObjectInTheFloor(ByVal targetFloor As Floor) As Integer

            Dim count As Integer = 0
            For Each obj As TItem In Me
                ' Floors are matched by reference, so with three items of which two are on floor
                ' A, the result is 2; passing Nothing counts the items that have no floor.
                If obj.Floor Is targetFloor Then
                    count += 1
                End If
            Next

            Return count
        End Function

    End Class
End Namespace

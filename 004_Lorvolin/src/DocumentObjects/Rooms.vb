' Holds a document's rooms under integer keys, with no tubing system, and the base class creates
' them through CreateItem.
Option Strict Off
Option Explicit On 

Namespace DocumentObjects
    <Serializable()>
    Public Class Rooms
        Inherits SpgDocumentCountKeyCollectionBase(Of Rooms, Room)

        Public Sub New(ByVal document As Document)
            MyBase.New(document, Nothing)
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New Room(Me, key)
        End Function
    End Class
End Namespace

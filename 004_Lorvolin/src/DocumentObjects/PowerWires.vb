' Keyed collection of PowerWire items for one tubing system; each item is created directly with
' its key, and the collection is tagged as ObjectTypeKeys.配管.
Option Explicit On
Option Strict On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()>
    Public Class PowerWires
        Inherits SpgDocumentCountKeyCollectionBase(Of PowerWires, PowerWire)

        Public Sub New(document As Document, ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.配管
        End Sub
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New PowerWire(Me, key)
        End Function

    End Class
End Namespace

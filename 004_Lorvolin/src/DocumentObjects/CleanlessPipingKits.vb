' Keyed collection of cleanless piping kits for one tubing system. The constructor tags it with
' the kit object type, and CreateItem builds a kit bound to this collection under the given key.
Namespace DocumentObjects
    <Serializable()>
    Public Class CleanlessPipingKits
        Inherits SpgDocumentCountKeyCollectionBase(Of CleanlessPipingKits, CleanlessPipingKit)

        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)

            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.内蔵式洗浄レス配管キット

        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object

            Return New CleanlessPipingKit(Me, key)

        End Function
    End Class
End Namespace

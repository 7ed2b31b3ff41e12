' Holds the safety shutoff valve kits of a document and tubing system, making each new item a
' SafetyShutoffValveKit owned by this collection.
Namespace DocumentObjects
    <Serializable()> _
    Public Class SafetyShutoffValveKits
        Inherits SpgDocumentCountKeyCollectionBase(Of SafetyShutoffValveKits, SafetyShutoffValveKit)

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New SafetyShutoffValveKit(Me, key)
        End Function

        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.安全しゃ断弁キット
        End Sub
    End Class
End Namespace

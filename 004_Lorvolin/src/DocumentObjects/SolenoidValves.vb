' Keyed collection of SolenoidValve items for one tubing system; each item is created directly
' with its key, and the collection is tagged as ObjectTypeKeys.電磁弁.
Option Explicit On
Option Strict On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()>
    Public Class SolenoidValves
        Inherits SpgDocumentCountKeyCollectionBase(Of SolenoidValves, SolenoidValve)

        Public Sub New(document As Document, ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.電磁弁
        End Sub
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New SolenoidValve(Me, key)
        End Function
    End Class
End Namespace

' Keyed collection of RAPValve items for one tubing system; each item is created directly with its
' key, and the collection is tagged as ObjectTypeKeys.ヘッダー.
Option Explicit On
Option Strict On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()>
    Public Class RAPValves
        Inherits SpgDocumentCountKeyCollectionBase(Of RAPValves, RAPValve)

        Public Sub New(document As Document, ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.ヘッダー
        End Sub
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New RAPValve(Me, key)
        End Function
    End Class
End Namespace

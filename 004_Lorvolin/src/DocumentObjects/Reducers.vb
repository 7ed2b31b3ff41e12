' Keyed collection of Reducer items for one tubing system; each item is created directly with its
' key, and the collection is tagged as ObjectTypeKeys.レデューサー.
Option Strict On
Option Explicit On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()>
    Public Class Reducers
        Inherits SpgDocumentCountKeyCollectionBase(Of Reducers, Reducer)

        Public Sub New(document As Document, ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.レデューサー
        End Sub
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New Reducer(Me, key)
        End Function

    End Class
End Namespace

' Keyed collection of ScheduleTimer items for a whole document; it is built without a tubing
' system, so each timer carries its own through its TubingSystem property.
Option Strict On
Option Explicit On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()>
    Public Class ScheduleTimers
        Inherits SpgDocumentCountKeyCollectionBase(Of ScheduleTimers, ScheduleTimer)

        Public Sub New(document As Document)
            MyBase.New(document, Nothing)
        End Sub

        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New ScheduleTimer(Me, key)
        End Function
    End Class
End Namespace

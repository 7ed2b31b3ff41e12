' Holds integer upper counts for units, controllers, meters, adaptors, links and lines, each
' starting at zero.
Namespace FixedDataObjects
    Public Class LimitValueSet
        Public OutdoorUnits As Integer = 0
        Public IndoorUnits As Integer = 0
        Public Controllers As Integer = 0
        Public Meters As Integer = 0
        Public CommunicationAdaptors As Integer = 0
        Public Links As Integer = 0
        Public Lines As Integer = 0
        Public Units As Integer = 0
        Public Sub New()
        End Sub
    End Class

End Namespace

' Plain record for one printed equipment row, holding controller type, key, name, model and three
' quantities, defaulting to -1, empty or zero.
Namespace PrintObjects
    Public Class PrintData
        Public Property CentralControllerType As FixedDataObjects.CentralControllerTypes = Nothing
        Public Property Key As Integer = -1
        Public Property Name As String = ""
        Public Property Model As String = ""
        Public Property Quantiy As Integer = 0
        Public Property Quantiy_ou As Integer = 0
        Public Property Quantiy_iu As Integer = 0
    End Class
End Namespace

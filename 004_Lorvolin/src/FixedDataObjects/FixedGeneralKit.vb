' Holds one general kit row from the master workbook as a keyed item of a FixedGeneralKits
' collection. The constructor stores the key, and ReadField then fills the other fields from one
' record.
Namespace FixedDataObjects
    ''' <summary>一般品キット</summary>
    <Serializable>
    Public Class FixedGeneralKit
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedGeneralKits, Integer, FixedGeneralKit)

        Public Key As Integer = 0
        Public Order As Integer = 0
        Public DivisionName As String = ""
        Public ModelName As String = ""

        Public Sub New(ByVal ownerCollection As FixedGeneralKits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            Me.Key = key
        End Sub

        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            ' The inherited _text comes from the same ModelName column as the ModelName field, so
            ' both always hold the same string after ReadField.
            _text = dr.Item("ModelName").ToString()
            Order = CInt(dr.Item("Order"))
            DivisionName = dr.Item("DivisionName").ToString()
            ModelName = dr.Item("ModelName").ToString()
        End Sub

    End Class
End Namespace

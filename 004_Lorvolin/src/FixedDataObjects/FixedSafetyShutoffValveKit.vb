' Turns the records of one master table into keyed, serializable kit items. The
' FixedSafetyShutoffValveKits constructor walks every record, adds an item under that record's Key
' field and then lets the item copy the remaining columns through ReadField. An item is therefore
' fully populated once the collection constructor returns. CreateItem supplies the concrete item
' type the base collection builds for a key.
Namespace FixedDataObjects
    <Serializable()> _
    Public Class FixedSafetyShutoffValveKit
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedSafetyShutoffValveKits, Integer, FixedSafetyShutoffValveKit)
        ''' <summary>
        ''' キットグループ
        ''' </summary>
        Public GroupID As Integer = 0
        ''' <summary>
        ''' 並び順
        ''' </summary>
        Public Order As Integer = 0
        ''' <summary>
        ''' 区分
        ''' </summary>
        Public DivisionName As String = ""
        ''' <summary>
        ''' 機種
        ''' </summary>
        Public ModelName As String = ""

        Public ReferKey1 As Integer = 0
        Public ReferKey2 As Integer = 0
        Public Capacity As Double = 0
        ''' <summary>
        ''' 個数
        ''' </summary>
        ''' <remarks>標準室内機により増減する部材には「１」をセットする</remarks>
        Public Count As Integer = 1

        ''' <summary>
        ''' 部材インチアップの有無
        ''' </summary>
        Public InTubeSizeup As Boolean = False

        Public Sub New(ByVal ownerCollection As FixedSafetyShutoffValveKits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' Excel化に伴ったDB代替情報読み込み用
        ''' </summary>
        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            ' _Text, inherited from the base item, receives the model name too, so after a read it
            ' holds the same string as ModelName.
            Me._Text = dr.Item("ModelName").ToString
            Me.Order = CInt(dr.Item("Order"))
            Me.GroupID = CInt(dr.Item("GroupKey"))
            Me.DivisionName = dr.Item("DivisionName").ToString
            Me.ModelName = dr.Item("ModelName").ToString
            Me.ReferKey1 = CInt(dr.Item("ReferKey1"))
            Me.ReferKey2 = CInt(dr.Item("ReferKey2"))
            Me.Capacity = CDbl(dr.Item("Capacity"))
            Me.Count = CInt(dr.Item("Count"))
            ' Only an exact zero is replaced: a Count cell of 0 reads as 1, while 3 stays 3.
            If Me.Count = 0 Then Me.Count = 1
        End Sub
    End Class
    Public Class FixedSafetyShutoffValveKits
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedSafetyShutoffValveKits, Integer, FixedSafetyShutoffValveKit)
        Public Sub New(ByVal table As ExcelMasterDatabase.Table)
            For Each dr In table.RecordSet
                ' Add and ReadField are chained, so each record's Key becomes the item key before
                ' its other columns are read.
                Me.Add(dr.Fields("Key")).ReadField(dr)
            Next
        End Sub
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedSafetyShutoffValveKit(Me, key)
        End Function
    End Class
End Namespace

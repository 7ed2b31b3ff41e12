' Loads solenoid-valve kit records into keyed, serializable items, the same way as the other
' fixed-data tables. Each collection constructor adds one item per record under that record's Key
' field and chains straight into the item's ReadField. FixedSolenoidValve carries the same columns
' as the safety shutoff kit plus GeneralKitKey, which is read as an integer. FixedGeneralKits is
' filled by the identical Add-then-ReadField loop.
Namespace FixedDataObjects
    <Serializable()> _
    Public Class FixedSolenoidValve
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedSolenoidValves, Integer, FixedSolenoidValve)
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
        ''' 標準キットKEY
        ''' </summary>
        Public GeneralKitKey As Integer = 0

        ''' <summary>
        ''' 部材インチアップの有無
        ''' </summary>
        Public InTubeSizeup As Boolean = False

        Public Sub New(ByVal ownerCollection As FixedSolenoidValves, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' Excel化に伴ったDB代替情報読み込み用
        ''' </summary>
        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            ' As with ModelName, the inherited _Text gets the model name, so both hold the same
            ' string after a read.
            Me._Text = dr.Item("ModelName").ToString
            Me.Order = CInt(dr.Item("Order"))
            Me.GroupID = CInt(dr.Item("GroupKey"))
            Me.DivisionName = dr.Item("DivisionName").ToString
            Me.ModelName = dr.Item("ModelName").ToString
            Me.ReferKey1 = CInt(dr.Item("ReferKey1"))
            Me.ReferKey2 = CInt(dr.Item("ReferKey2"))
            Me.Capacity = CDbl(dr.Item("Capacity"))
            Me.Count = CInt(dr.Item("Count"))
            ' A stored Count of 0 becomes 1. Any other value, negative included, is kept as read.
            If Me.Count = 0 Then Me.Count = 1
            ' GeneralKitKey is read after the Count adjustment and gets no default substitution,
            ' so a 0 in the record stays 0.
            Me.GeneralKitKey = CInt(dr.Item("GeneralKitKey"))
        End Sub
    End Class

    Public Class FixedGeneralKits
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedGeneralKits, Integer, FixedGeneralKit)
        Private Const _tableName As String = "General Kit"
        Public Sub New(ByVal table As ExcelMasterDatabase.Table)
            For Each dr In table.RecordSet
                ' Each record's Key column becomes the item key, and ReadField then fills that new
                ' item from the same record.
                Me.Add(dr.Fields("Key")).ReadField(dr)
            Next
        End Sub
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedGeneralKit(Me, key)
        End Function
    End Class
    Public Class FixedSolenoidValves
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedSolenoidValves, Integer, FixedSolenoidValve)
        Private Const _tableName As String = "SV Kit"
        Public Sub New(ByVal table As ExcelMasterDatabase.Table)
            For Each dr In table.RecordSet
                ' Same pattern as above: one item per record, keyed by its Key column and
                ' populated straight away.
                Me.Add(dr.Fields("Key")).ReadField(dr)
            Next
        End Sub
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' CreateItem gives the base collection the concrete FixedSolenoidValve to build for a
            ' key.
            Return New FixedSolenoidValve(Me, key)
        End Function
    End Class
End Namespace

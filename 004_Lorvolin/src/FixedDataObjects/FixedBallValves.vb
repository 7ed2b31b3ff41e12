' Loads ball valve master rows from a loaded CSV table into a keyed collection. The
' FixedBallValves constructor walks the table's records in order, adds an item for each record's
' Key value, and lets that item fill its fields from the same record by column name. The item at
' the last position is exposed as the field-supply valve.
Namespace FixedDataObjects
    <Serializable()> _
    Public Class FixedBallValve
        Inherits Lorvolin.BaseCollections.DataFixedKeyObjectItemBase(Of FixedBallValves, Integer, FixedBallValve)

        ''' <summary>
        ''' Ball valve groups (GroupKey here, BallValveGroupKey of the outdoor unit division): PAC3方VRV
        ''' picks by capacity, 冷蒸 by pipe sizes, and PAC3方 always takes the field-supply valve.
        ''' </summary>
        Public Enum GroupKeys
            PAC3方VRV = 1
            冷蒸 = 2
            PAC3方 = 3
        End Enum

        ''' <summary>
        ''' Holds one of the GroupKeys values as a plain integer, read from the GroupKey column.
        ''' </summary>
        Public GroupKey As Integer = 0
        Public [Order] As Integer = 0
        Public DivisionName As String = ""
        Public ModelName As String = ""

        Public EnergyTypeBitFlg As EnergyTypes = EnergyTypes.All
        Public TypeBitFlg As EnergyTypes = CType(0, EnergyTypes)
        Public TubeTypeBitFlg As TubeTypes = TubeTypes.All

        Public Capacity As Double = 0
        Public ForDischargePipe As Boolean = False
        Public GasPipeSize As Double = 0
        Public LiquidPipeSize As Double = 0

        Public Sub New(ownerCollection As FixedBallValves, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub
        ''' <summary>
        ''' Reads columns by name from the Record. A missing column yields Nothing, which CInt, CDbl
        ''' and CBool turn into 0 or False, while the ToString calls throw. EnergyTypeBitFlg is
        ''' taken from the TypeBitFlg column.
        ''' </summary>
        Public Sub ReadField(dr As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Record)

            _text = dr.Item("ModelName")
            [Order] = CInt(dr.Item("Order"))
            GroupKey = CInt(dr.Item("GroupKey"))
            DivisionName = dr.Item("DivisionName").ToString
            ModelName = dr.Item("ModelName").ToString
            EnergyTypeBitFlg = CType(dr.Item("TypeBitFlg"), EnergyTypes)
            TubeTypeBitFlg = CType(dr.Item("TubeTypeBitFlg"), TubeTypes)
            Capacity = CDbl(dr.Item("Capacity"))
            ForDischargePipe = CBool(dr.Item("ForDischargePipe"))
            GasPipeSize = CDbl(dr.Item("GasPipeSize"))
            LiquidPipeSize = CDbl(dr.Item("LiquidPipeSize"))

        End Sub
    End Class

End Namespace


Namespace FixedDataObjects
    Public Class FixedBallValves
        Inherits Lorvolin.BaseCollections.DataFixedKeyCollectionBase(Of FixedBallValves, Integer, FixedBallValve)
        Private Const _tableName As String = "Ball Valve"

        Public Sub New(table As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Table)
            For Each dr As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Record In table.RecordSet
                ' Every record needs a Key column, because Fields is indexed directly and throws
                ' KeyNotFoundException without one. An empty numeric Key cell gives key 0.
                Dim item As FixedBallValve = Me.Add(CInt(dr.Fields("Key")))
                item.ReadField(dr)
            Next
        End Sub
        ''' <summary>
        ''' Supplies the item created for a key added to this collection, with this collection as
        ''' its owner.
        ''' </summary>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedBallValve(Me, key)
        End Function
        ''' <summary>
        ''' Returns the item at the last position, chosen by index rather than by key.
        ''' </summary>
        Public ReadOnly Property FieldSupplyBallValve As FixedBallValve
            Get
                Return Me.ItemAt(Me.Count - 1)
            End Get
        End Property
    End Class

End Namespace

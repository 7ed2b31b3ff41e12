' Loads branch master rows into a keyed collection and links branches that are made up of other
' branches. The FixedBranches constructor first adds and fills an item for every record. It then
' makes a second pass in which each item resolves its two reference keys against the finished
' collection, so a reference may point to a row further down the table. Domestic application mode
' reads three extra columns per row, and the item at the last position is exposed as the
' field-supply branch.
Namespace FixedDataObjects
    <Serializable()> _
    Public Class FixedBranch
        Inherits Lorvolin.BaseCollections.DataFixedKeyObjectItemBase(Of FixedBranches, Integer, FixedBranch)

        Public GroupKey As Integer = 0
        Public DivisionName As String = ""
        Public EnergyTypeBitFlg As Integer = 0

        Public MaxCapacity As Double = 0
        Public Capacity As Double = 0
        Public Capacity2 As Double = 0
        Public InOutSwitch As Integer = 0
        Public MaxGasPipeSize As Double = 0
        Public MaxGasPipeSize2 As Double = 0

        ''' <summary>
        ''' Keys of the two branches that make up this one. When both are 0, the branch is not a
        ''' set.
        ''' </summary>
        Private _RefID1 As Integer = 0
        Private _RefID2 As Integer = 0
        Public SetBranches As ArrayList = Nothing

        Public For3Way As Boolean = False
        Public IsTriple As Boolean = False
        Public IsTees As Boolean = False

        Public Order As Integer

        '国内専用
        Public GenerationNumber As Integer = 0
        Public NewBranchFlg As Boolean = False
        Public WMultiFlg As Boolean = False

        Public Sub New(ownerCollection As FixedBranches, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub
        ''' <summary>
        ''' Returns the model name text that ReadField stores from the ModelName column.
        ''' </summary>
        Public ReadOnly Property ModelName As String
            Get
                Return _text
            End Get
        End Property
        ''' <summary>
        ''' A missing column yields Nothing: CInt, CDbl and CBool turn it into 0 or False, but the
        ''' ToString call for DivisionName throws. The mode is read through FixedDatas, because this
        ''' collection's own Root property is still Nothing while items are being read.
        ''' </summary>
        Public Sub ReadField(dr As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Record)

            _text = dr.Item("ModelName")
            GroupKey = CInt(dr.Item("GroupKey"))
            [Order] = CInt(dr.Item("Order"))
            DivisionName = dr.Item("DivisionName").ToString
            EnergyTypeBitFlg = CInt(dr.Item("EnergyTypeBitFlg"))

            For3Way = CBool(dr.Item("3WayFlg"))
            InOutSwitch = CInt(dr.Item("InOut"))
            IsTriple = CBool(dr.Item("TripleFlg"))
            IsTees = CBool(dr.Item("TeesFlg"))

            MaxCapacity = CDbl(dr.Item("MaxCapacity"))
            Capacity = CDbl(dr.Item("Capacity"))
            Capacity2 = CDbl(dr.Item("Capacity2"))

            MaxGasPipeSize = CDbl(dr.Item("MaxGasPipeSize"))
            MaxGasPipeSize2 = CDbl(dr.Item("MaxGasPipeSize2"))

            _RefID1 = CInt(dr.Item("RefID1"))
            _RefID2 = CInt(dr.Item("RefID2"))

            ' Only the domestic mode (国内) reads GenerationNumber, NewBranchFlg and WMultiFlg. In
            ' other modes they keep 0 and False, and those columns need not exist.
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    GenerationNumber = CInt(dr.Item("GenerationNumber"))
                    NewBranchFlg = CBool(dr.Item("NewBranchFlg"))
                    WMultiFlg = CBool(dr.Item("WMultiFlg"))
            End Select
        End Sub

        ''' <summary>
        ''' Must run after every item is in the collection. SetBranches is always replaced with a
        ''' new list: empty when both keys are 0, otherwise the items for _RefID1 then _RefID2. If
        ''' only one key is non-zero, key 0 is still looked up for the other.
        ''' </summary>
        Public Sub RelationSetModelName()
            SetBranches = New ArrayList
            If _RefID1 = 0 And _RefID2 = 0 Then
            Else
                Dim setBranche As FixedBranch = _ownerCollection.Item(_RefID1)
                SetBranches.Add(setBranche)
                setBranche = _ownerCollection.Item(_RefID2)
                SetBranches.Add(setBranche)
            End If
        End Sub

    End Class

    Public Class FixedBranches
        Inherits Lorvolin.BaseCollections.DataFixedKeyCollectionBase(Of FixedBranches, Integer, FixedBranch)
        Private Const _tableName As String = "Branch"
        Private _root As Root = Nothing
        Public ReadOnly Property Root As Root
            Get
                Return _root
            End Get
        End Property
        Public Sub New(table As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Table, root As Root)
            For Each dr In table.RecordSet
                Dim item As FixedBranch = Me.Add(CInt(dr.Fields("Key")))
                item.ReadField(dr)
            Next
            ' Second pass: references are resolved only once all rows have been added.
            For Each _item As FixedBranch In Me
                _item.RelationSetModelName()
            Next
            ' The root is stored last, so Root is Nothing during both passes above.
            _root = root
        End Sub
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedBranch(Me, key)
        End Function
        Public ReadOnly Property FieldSupplyBranch As FixedBranch
            Get
                ' Returns the last item by position, not by key.
                Return Me.ItemAt(Me.Count - 1)
            End Get
        End Property
    End Class


End Namespace

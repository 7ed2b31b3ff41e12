' Loads ice thermal storage unit master rows into a collection keyed by Integer, one item per
' record, keyed by its Key field and filled by ReadField. The model name has no field of its own:
' it is kept in the inherited _text and exposed read-only through ModelName. Pipe sizes and the
' high-pressure border are read as Decimal, while current and refrigerant are read as Double.
' Besides the constructor that reads a table, the collection has a parameterless constructor that
' leaves it empty.
Namespace FixedDataObjects
    <Serializable()>
    Public Class FixedIceThermalStorageUnit
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedIceThermalStorageUnits, Integer, FixedIceThermalStorageUnit)

        ''' <summary>並び順</summary>
        Public Order As Integer

        ''' <summary>タンク容量</summary>
        Public UnitSize As Integer
        ''' <summary>最大消費電流値</summary>
        Public MaxElectricCurrent As Double
        ''' <summary>初期冷媒量</summary>
        Public InitialRefrigerant As Double
        ''' <summary>高圧スプリングボーダー</summary>
        Public HPBorder As Decimal = 0
        ''' <summary>分岐可能数</summary>
        Public BranchKey1 As Integer = 0
        ''' <summary>分岐可能数</summary>
        Public BranchKey2 As Integer = 0

        ''' <summary> ガス接続管径</summary>
        Public GasPipeSizeMin As Decimal = 0
        ''' <summary>液接続管径</summary>
        Public LiquidPipeSizeMin As Decimal = 0

        ''' <summary> ガス接続管径(サーペント上部のパイプ）</summary>
        Public GasPipeSizeMax As Decimal = 0
        ''' <summary>液接続管径(サーペント上部のパイプ）</summary>
        Public LiquidPipeSizeMax As Decimal = 0

        ''' <summary>
        ''' Holds 単相 until ReadField casts the PowerSupplyKey cell. That cast keeps any integer,
        ''' even one that matches no named member.
        ''' </summary>
        Public PowerSupplyKey As PpgGlobalModule.PowerWireTypeKeys = PpgGlobalModule.PowerWireTypeKeys.単相
        Public ImageKey As String

        Public SetIceThermalStorageUnits As Hashtable = Nothing
        Private _setNumbers As String = ""

        Public Sub New(ownerCollection As FixedIceThermalStorageUnits, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' 機種名称
        ''' </summary>
        Public ReadOnly Property ModelName() As String
            Get
                ' Returns the ModelName cell stored by ReadField. Before ReadField runs, it
                ' returns whatever the base constructor left in _text.
                Return Me._text
            End Get
        End Property

        Public Sub ReadField(dr As ExcelMasterDatabase.Record)
            Me.Order = CInt(dr.Item("Order"))
            Me._text = CStr(dr.Item("ModelName"))
            ' The image name is lower-cased on read, so any lookup by ImageKey must also use
            ' lower-case names.
            Me.ImageKey = dr.Item("ImageName").ToString.ToLower
            Me.UnitSize = CInt(dr.Item("UnitSize"))
            Me.InitialRefrigerant = CDbl(dr.Item("InitialRefrigerant"))
            Me.MaxElectricCurrent = CDbl(dr.Item("MaxElectricCurrent"))
            ' HPBorder is Decimal and is read with CDec, so a fractional cell keeps its fraction.
            Me.HPBorder = CDec(dr.Item("HPBorder"))
            Me.BranchKey1 = CInt(dr.Item("BranchKey1"))
            Me.BranchKey2 = CInt(dr.Item("BranchKey2"))
            ' The Min and Max pipe sizes are read as independent Decimal columns and are not
            ' checked against each other.
            Me.GasPipeSizeMin = CDec(dr.Item("GasPipeSizeMin"))
            Me.LiquidPipeSizeMin = CDec(dr.Item("LiquidPipeSizeMin"))
            Me.GasPipeSizeMax = CDec(dr.Item("GasPipeSizeMax"))
            Me.LiquidPipeSizeMax = CDec(dr.Item("LiquidPipeSizeMax"))
            ' The integer is cast without validation, so a value outside PowerWireTypeKeys is
            ' stored as is.
            Me.PowerSupplyKey = CType(CInt(dr.Item("PowerSupplyKey")), PpgGlobalModule.PowerWireTypeKeys)

        End Sub

    End Class

    Public Class FixedIceThermalStorageUnits
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedIceThermalStorageUnits, Integer, FixedIceThermalStorageUnit)

        ''' <summary>テーブル名</summary>
        Private Const _tableName As String = "IceThermalStorageUnit"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="table">モデル一覧テーブル</param>
        Public Sub New(table As ExcelMasterDatabase.Table)

            ' レコードセットを１レコードずつ取得してリストに読み込み
            For Each dr As ExcelMasterDatabase.Record In table.RecordSet
                ' Each record is added under its Key field and filled at once by ReadField.
                Me.Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next
        End Sub

        ''' <summary>
        ''' Creates the collection without reading any table, so it starts empty.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedIceThermalStorageUnit(Me, key)
        End Function

    End Class
End Namespace

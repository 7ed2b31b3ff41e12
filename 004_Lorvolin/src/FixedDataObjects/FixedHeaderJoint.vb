' Loads header joint master rows into a collection keyed by Integer, one item per record, keyed by
' its Key field and filled by ReadField. Each item casts the energy type and tube type cells to
' their flag enums. It reads the gas and liquid size limits only when FixedDatas.Root reports the
' 国内 application mode. In any other mode those four limits keep their default of 0, so any code
' that compares pipe sizes against them must allow for zero.
Namespace FixedDataObjects

    ''' <summary>
    ''' Header Joint情報クラス
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class FixedHeaderJoint
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedHeaderJoints, Integer, FixedHeaderJoint)

        ''' <summary>グループ</summary>
        Public GroupID As Integer = 0
        ''' <summary>並び順</summary>
        Public Order As Integer = 0
        ''' <summary>区分</summary>
        Public DivisionName As String = ""
        ''' <summary>機種名</summary>
        Public ModelName As String = ""
        ''' <summary>設定可能なエネルギータイプ（ビットフラグ）</summary>
        Public ErergyTypeBitFlg As PpgGlobalModule.EnergyTypes = PpgGlobalModule.EnergyTypes.All
        ''' <summary>設定可能なチューブタイプ（ビットフラグ）</summary>
        Public TubeTypeBitFlg As PpgGlobalModule.TubeTypes = PpgGlobalModule.TubeTypes.All
        ''' <summary>容量</summary>
        Public Capacity As Double = 0
        ''' <summary>対応する室外機の容量</summary>
        Public OutdoorUnitCapacity As Double = 0
        ''' <summary>ガス側最大サイズ</summary>
        Public MaxGas As Double = 0
        ''' <summary>ガス側最小サイズ</summary>
        Public MinGas As Double = 0
        ''' <summary>液側最大サイズ</summary>
        Public MaxLiquid As Double = 0
        ''' <summary>液側最小サイズ</summary>
        Public MinLiquid As Double = 0

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">所属コレクション</param>
        ''' <param name="key">キー値</param>
        ''' <remarks></remarks>
        Public Sub New(ownerCollection As FixedHeaderJoints, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' レコード情報読込処理
        ''' </summary>
        ''' <param name="dr">モデルレコード</param>
        Public Sub ReadField(dr As ExcelMasterDatabase.Record)
            ' CStr and CInt throw on a cell that cannot be converted, which stops the whole table
            ' load from the collection constructor.
            _text = CStr(dr.Item("ModelName"))
            Order = CInt(dr.Item("Order"))
            GroupID = CInt(dr.Item("GroupKey"))
            DivisionName = dr.Item("DivisionName").ToString()
            ModelName = dr.Item("ModelName").ToString()
            ' The integer is cast straight into the flag enum, so combined bit values are kept and
            ' an unnamed value is stored as is. The field default All applies only until this line
            ' runs.
            Me.ErergyTypeBitFlg = CType(CInt(dr.Item("ErergyTypeBitFlg")), PpgGlobalModule.EnergyTypes)
            Me.TubeTypeBitFlg = CType(CInt(dr.Item("TubeTypeBitFlg")), PpgGlobalModule.TubeTypes)
            Capacity = CDbl(dr.Item("Capacity"))
            OutdoorUnitCapacity = CDbl(dr.Item("OutdoorUnitCapacity"))
            ' There is no Case Else. Any mode other than 国内 skips the four size columns entirely,
            ' so those cells need not hold convertible values in that case.
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' With gas limits of, for example, MinGas 9.52 and MaxGas 19.05, both values
                    ' are read as Double directly from the sheet. No check ensures that Min is not
                    ' above Max.
                    MaxGas = CDbl(dr.Item("MaxGas"))
                    MinGas = CDbl(dr.Item("MinGas"))
                    MaxLiquid = CDbl(dr.Item("MaxLiquid"))
                    MinLiquid = CDbl(dr.Item("MinLiquid"))
            End Select
        End Sub

    End Class

    ''' <summary>ヘッダジョイント情報リスト</summary>
    Public Class FixedHeaderJoints
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedHeaderJoints, Integer, FixedHeaderJoint)

        ''' <summary>テーブル名</summary>
        Private Const _tableName As String = "Header Joint"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="table">モデル一覧テーブル</param>
        Public Sub New(table As ExcelMasterDatabase.Table)

            ' レコードセットを１レコードずつ取得してリストに読み込み
            For Each dr As ExcelMasterDatabase.Record In table.RecordSet
                Me.Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next
        End Sub

        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedHeaderJoint(Me, key)
        End Function
    End Class

End Namespace

' Loads heat recovery box master rows into a collection keyed by Integer, one item per record,
' keyed by its Key field and filled by ReadField. For set products (SetFlag true), ReadField also
' reads three pipe sizes and looks up the matching tube with FixedDatas.Tubes.Find. The
' SetBetweenTube property repeats that lookup on access while the cached result is still Nothing.
' The tube table must therefore be reachable through FixedDatas whenever a set product is read or
' its tube is requested.
Namespace FixedDataObjects

    ''' <summary>
    ''' 熱回収BOX情報クラス
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class FixedHRBox
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedHRBoxs, Integer, FixedHRBox)

        ''' <summary>グループ</summary>
        Public GroupID As Integer = 0
        ''' <summary>並び順</summary>
        Public Order As Integer = 0
        ''' <summary>区分</summary>
        Public DivisionName As String = ""
        ''' <summary>機種名</summary>
        Public ModelName As String = ""
        ''' <summary>容量</summary>
        Public Capacity As Double = 0
        ''' <summary>CapacityBTU</summary>
        Public CapacityBTU As Double = 0
        ''' <summary>接続台数</summary>
        Public IndoorUnits As Integer = 0
        ''' <summary>セット品フラグ</summary>
        Public SetFlag As Boolean = False
        ''' <summary>ガスパイプサイズ</summary>
        Public GazPipeSize As Decimal = 0
        ''' <summary>吐出ガスパイプサイズ</summary>
        Public DischargePipeSize As Decimal = 0
        ''' <summary>液パイプサイズ</summary>
        Public LiquidPipeSize As Decimal = 0
        ''' <summary>セット品チューブ情報</summary>
        Private _setBeweenTube As FixedTube = Nothing
        ''' <summary>関連1</summary>
        Public ReferKey1 As Integer = 0
        ''' <summary>関連2</summary>
        Public ReferKey2 As Integer = 0
        ''' <summary>設定可能最大能力</summary>
        Public AllowableCapactiy As Double = 0

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">所属コレクション</param>
        ''' <param name="key">キー値</param>
        ''' <remarks></remarks>
        Public Sub New(ownerCollection As FixedHRBoxs, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' レコード情報読込処理
        ''' </summary>
        ''' <param name="dr">モデルレコード</param>
        Public Sub ReadField(dr As ExcelMasterDatabase.Record)
            ' _text uses ToString here, while the other item classes use CStr for the same cell.
            _text = dr.Item("ModelName").ToString()
            Me.Order = CInt(dr.Item("Order"))
            Me.GroupID = CInt(dr.Item("GroupKey"))
            Me.DivisionName = dr.Item("DivisionName").ToString()
            Me.ModelName = dr.Item("ModelName").ToString()
            Me.Capacity = CDbl(dr.Item("Capacity"))
            Me.CapacityBTU = CDbl(dr.Item("CapacityBTU"))
            Me.IndoorUnits = CInt(dr.Item("IndoorUnits"))
            Me.SetFlag = CBool(dr.Item("SetFlag"))
            ' The pipe columns are read only for set products. For other boxes the sizes stay 0,
            ' and blank cells in those columns cause no conversion error.
            If Me.SetFlag Then
                Me.GazPipeSize = CDec(dr.Item("GazPipe"))
                Me.DischargePipeSize = CDec(dr.Item("DischargePipe"))
                Me.LiquidPipeSize = CDec(dr.Item("LiquidPipe"))
                ' Find takes gas, liquid and discharge in that order, which differs from the order
                ' the sizes are read above. Keep this argument order when editing.
                _setBeweenTube = FixedDatas.Tubes.Find(Me.GazPipeSize, Me.LiquidPipeSize, Me.DischargePipeSize)
            End If
            Me.ReferKey1 = CInt(dr.Item("ReferKey1"))
            Me.ReferKey2 = CInt(dr.Item("ReferKey2"))
            ' The column name is spelled AllowableCapactiy, the same as the field. The lookup text
            ' must match the worksheet heading exactly.
            Me.AllowableCapactiy = CDbl(dr.Item("AllowableCapactiy"))
        End Sub

        ''' <summary>セット品チューブ情報</summary>
        Public ReadOnly Property SetBetweenTube() As FixedTube
            Get
                ' A box that is not a set product returns Nothing, whatever its pipe sizes are.
                If Me.SetFlag Then
                    ' While the lookup keeps returning Nothing, every access searches the tube
                    ' table again. Once a tube is found, it is cached for later calls.
                    If _setBeweenTube Is Nothing Then
                        _setBeweenTube = FixedDatas.Tubes.Find(Me.GazPipeSize, Me.LiquidPipeSize, Me.DischargePipeSize)
                    End If
                    Return _setBeweenTube
                End If
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>HRboxType情報リスト</summary>
    Public Class FixedHRBoxs
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedHRBoxs, Integer, FixedHRBox)

        ''' <summary>テーブル名</summary>
        Private Const _tableName As String = "HR Box"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="table">モデル一覧テーブル</param>
        Public Sub New(table As ExcelMasterDatabase.Table)

            ' レコードセットを１レコードずつ取得してリストに読み込み
            For Each dr As ExcelMasterDatabase.Record In table.RecordSet
                ' Each record is keyed by its Key field and read at once, as in the other fixed
                ' data collections.
                Me.Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next
        End Sub

        ''' <summary>
        ''' Each item is built with this collection as its owner and the requested key.
        ''' </summary>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedHRBox(Me, key)
        End Function
    End Class

End Namespace

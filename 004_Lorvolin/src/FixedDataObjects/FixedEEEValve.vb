' Loads the rows of a valve master table into a collection of valve items keyed by Integer. The
' collection constructor walks every record, adds an item under the record's Key field and fills
' it with ReadField straight away, so each item is read as soon as it is keyed. CreateItem builds
' each item with this collection as its owner.
Namespace FixedDataObjects

    ''' <summary>
    ''' E_E_E_Valve情報クラス
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class FixedEEEValve
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedEEEValves, Integer, FixedEEEValve)

        ''' <summary>グループ</summary>
        Public GroupKey As Integer = 0
        ''' <summary>並び順</summary>
        Public Order As Integer = 0
        ''' <summary>区分</summary>
        Public DivisionName As String = ""
        ''' <summary>機種名</summary>
        Public ModelName As String = ""
        ''' <summary>関連KEY1</summary>
        Public ReferKey1 As Integer = 0
        ''' <summary>関連KEY2</summary>
        Public ReferKey2 As Integer = 0
        ''' <summary>設定可能なチューブタイプ（ビットフラグ）</summary>
        Public SGTypeBitFlg As Integer = 0
        ''' <summary>分岐キー</summary>
        Public BranchKey As Integer = 0
        ''' <summary>容量</summary>
        Public Capacity As Double = 0

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">所属コレクション</param>
        ''' <param name="key">キー値</param>
        ''' <remarks></remarks>
        Public Sub New(ownerCollection As FixedEEEValves, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' レコード情報読込処理
        ''' </summary>
        ''' <param name="dr">モデルレコード</param>
        Public Sub ReadField(dr As ExcelMasterDatabase.Record)
            ' _text is inherited from the base item and takes the same ModelName cell as the
            ' ModelName field below.
            _text = CStr(dr.Item("ModelName"))
            ' CInt and CDbl throw when a cell cannot be converted. Because ReadField runs inside
            ' the collection constructor, one bad cell stops the whole table from loading.
            Me.Order = CInt(dr.Item("Order"))
            Me.GroupKey = CInt(dr.Item("GroupKey"))
            Me.DivisionName = dr.Item("DivisionName").ToString()
            Me.ModelName = dr.Item("ModelName").ToString()
            Me.ReferKey1 = CInt(dr.Item("ReferKey1"))
            Me.ReferKey2 = CInt(dr.Item("ReferKey2"))
            ' The tube type flags are kept as a raw Integer, not cast to an enum.
            Me.SGTypeBitFlg = CInt(dr.Item("SGTypeBitFlg"))
            Me.BranchKey = CInt(dr.Item("BranchKey"))
            Me.Capacity = CDbl(dr.Item("Capacity"))
        End Sub

    End Class

    ''' <summary>E_E_Eバルブ情報リスト</summary>
    Public Class FixedEEEValves
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedEEEValves, Integer, FixedEEEValve)

        ''' <summary>テーブル名</summary>
        Private Const _tableName As String = "E_E_E Valve"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="table">モデル一覧テーブル</param>
        Public Sub New(table As ExcelMasterDatabase.Table)

            ' レコードセットを１レコードずつ取得してリストに読み込み
            For Each dr As ExcelMasterDatabase.Record In table.RecordSet
                ' The key comes from Fields("Key") while the other values come from Item.
                ' ReadField runs on whatever Add returns.
                Me.Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next
        End Sub

        ''' <summary>
        ''' The declared return type is Object. The new item receives this collection as its owner,
        ''' together with the requested key.
        ''' </summary>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedEEEValve(Me, key)
        End Function
    End Class

End Namespace

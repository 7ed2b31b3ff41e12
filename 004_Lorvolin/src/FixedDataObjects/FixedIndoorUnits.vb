' Fills an integer-keyed collection of indoor unit items from a master table, adding records in
' sorted sequence; each added item then reads its own values from its record. CreateItem supplies
' the concrete item built from this collection and the key.
Namespace FixedDataObjects

    '******************************************************************************
    '* 室内機データコレクションクラス
    '******************************************************************************
    Public Class FixedIndoorUnits
        Inherits Lorvolin.BaseCollections.DataFixedKeyCollectionBase(Of FixedIndoorUnits, Integer, FixedIndoorUnit)

        Private Const _tableName As String = "IndoorUnit"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="table">テーブル</param>
        Public Sub New(table As ExcelMasterDatabase.Table)
            ' The second Order By re-sorts the whole sequence, so Order sets the final sequence
            ' and DivisionKey only breaks ties. For example, (Division 2, Order 1), (Division 1,
            ' Order 1) and (Division 1, Order 2) come out as Division 1/Order 1, then Division
            ' 2/Order 1, then Division 1/Order 2.
            For Each record In (From rec In table.RecordSet _
                             Order By rec.Item("DivisionKey") _
                             Order By rec.Item("Order") _
                             Select rec)
                Add(CInt(record.Fields("Key"))).ReadField(record)
            Next
        End Sub

        ''' <summary>
        ''' アイテム生成関数
        ''' </summary>
        ''' <param name="key">キー</param>
        ''' <returns>アイテム</returns>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedIndoorUnit(Me, key)
        End Function

    End Class

End Namespace

' Fills an integer-keyed collection of indoor unit division items from a master table. Records are
' taken in ascending Order column sequence, and each record's Key is added; the returned item then
' loads its other values from that same record. CreateItem builds the concrete item from this
' collection and the key.
Namespace FixedDataObjects

    ''' <summary>
    ''' 室内ユニット区分固定値格納コレクションクラス
    ''' </summary>
    Public Class FixedIndoorUnitDivisions
        Inherits Lorvolin.BaseCollections.DataFixedKeyCollectionBase(Of FixedIndoorUnitDivisions, Integer, FixedIndoorUnitDivision)

        Private Const _tableName As String = "IndoorUnitDivision"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="table">テーブル</param>
        Public Sub New(table As ExcelMasterDatabase.Table)
            For Each record In (From rec In table.RecordSet Order By rec.Item("Order") Select rec)
                ' CInt throws if a record's Key field cannot be converted to an integer.
                Add(CInt(record.Fields("Key"))).ReadField(record)
            Next
        End Sub

        ''' <summary>
        ''' アイテム生成メソッド
        ''' </summary>
        ''' <param name="key">キー</param>
        ''' <returns>アイテム</returns>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedIndoorUnitDivision(Me, key)
        End Function

    End Class

End Namespace

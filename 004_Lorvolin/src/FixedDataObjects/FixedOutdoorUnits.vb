' Builds keyed collections of outdoor units and PAiMS software from master-workbook tables. Each
' constructor sorts the table's records with LINQ and calls the base Add with the record's Key
' column. Add gets the new item from the CreateItem override, and ReadField then fills it from
' that record. Outdoor units get a second pass, RelationSetStockNumber, which runs only after
' every unit has been added and read. GetBasicModule searches the software collection in its
' stored order.
Namespace FixedDataObjects
    Public Class FixedOutdoorUnits
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedOutdoorUnits, Integer, FixedOutdoorUnit)

        Private Const _tableName As String = "OutdoorUnit"

        Public Sub New(ByVal table As ExcelMasterDatabase.Table)

            ' Chained Order By clauses re-sort, and LINQ ordering is stable, so Order is the
            ' primary key and DivisionKey only breaks ties. For example (Division 2, Order 1),
            ' (Division 1, Order 1), (Division 1, Order 2) come out as D1/O1, D2/O1, D1/O2.
            Dim list = From rec In table.RecordSet Order By rec.Item("DivisionKey") Order By rec.Item("Order") Select rec

            For Each dr In list
                Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next
            ' This is a separate loop so that no unit runs RelationSetStockNumber until the whole
            ' table has been loaded.
            For Each unit As FixedOutdoorUnit In Me
                unit.RelationSetStockNumber()
            Next
        End Sub

        ''' <summary>
        ''' Creates an empty collection with no items, for use without a source table.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Factory the base collection calls from Add, so each new item is tied to this collection
        ''' as its owner.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedOutdoorUnit(Me, key)
        End Function
    End Class

    'PAiMS用ソフトウェア情報
    Public Class FixedPAIMSSoftwares
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedPAIMSSoftwares, Integer, FixedPAIMSSoftware)

        Private Const _tableName As String = "PAIMSSoftwares"

        Public Sub New(ByVal table As ExcelMasterDatabase.Table)

            ' As with outdoor units, the second Order By is the primary sort, so Order decides and
            ' Category only breaks ties.
            Dim list = From rec In table.RecordSet Order By rec.Item("Category") Order By rec.Item("Order") Select rec

            ' Items are added in the sorted query's order, so enumeration and GetBasicModule follow
            ' that order.
            For Each dr As ExcelMasterDatabase.Record In list
                Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next

        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedPAIMSSoftware(Me, key)
        End Function

        ''' <summary>
        ''' パラメータで指定されたカテゴリに対応するベースモジュールを返す
        ''' </summary>
        ''' <param name="category">カテゴリタイプ</param>
        ''' <returns>FixedPAIMSSoftware</returns>
        Public Function GetBasicModule(ByVal category As PAIMSCategoryTypes) As FixedPAIMSSoftware

            ' Returns the first item, in enumeration order, that both matches the category and is
            ' flagged as basic, so if several match, the earliest one sorted wins.
            For Each item As FixedPAIMSSoftware In Me
                If item.Category = category AndAlso item.IsBasicSoftware = True Then
                    Return item
                End If
            Next

            ' Callers get Nothing when no basic software exists for the category, and they must
            ' check for it.
            Return Nothing
        End Function

    End Class

End Namespace

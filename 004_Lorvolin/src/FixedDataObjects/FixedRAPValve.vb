' Loads the RAP valve kit table into keyed FixedRAPValve items. The records are taken in the
' table's own order, with no sorting. Each record goes through Add, which calls CreateItem, and
' then ReadField.
Namespace FixedDataObjects

    <Serializable>
    Public Class FixedRAPValve
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedRAPValves, Integer, FixedRAPValve)


        Public GroupKey As Integer = 0
        Public Order As Integer = 0

        Public DivisionName As String = ""
        Public ModelName As String = ""
        Public ReferKey1 As Integer = 0
        Public ReferKey2 As Integer = 0
        ''' <summary>
        ''' ReadField does not set this field, so it keeps 0 unless something assigns it after
        ''' loading.
        ''' </summary>
        Public SGTypeBitFlg As Integer = 0
        Public BranchKey As Integer = 0               '分岐パイプキット型名

        Public Capacity As Double = 0
        ''' <summary>
        ''' This defaults to 1, and ReadField keeps it from ending up as 0.
        ''' </summary>
        Public Count As Integer = 1                    '台数

        Public Sub New(ByVal ownerCollection As FixedRAPValves, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            _text = CStr(dr.Item("ModelName"))
            Order = CInt(dr.Item("Order"))
            GroupKey = CInt(dr.Item("GroupKey"))
            DivisionName = dr.Item("DivisionName").ToString
            ModelName = dr.Item("ModelName").ToString
            ' The capacity may be fractional, so it is read with CDbl rather than CInt.
            Capacity = CDbl(dr.Item("Capacity"))
            ReferKey1 = CInt(dr.Item("ReferKey1"))
            ReferKey2 = CInt(dr.Item("ReferKey2"))
            BranchKey = CInt(dr.Item("BranchKey"))
            Count = CInt(dr.Item("Count"))
            ' A Count cell of 0 is stored as 1. Other values, including negative ones, are kept as
            ' read.
            If Count = 0 Then
                Count = 1
            End If
        End Sub

    End Class

    Public Class FixedRAPValves
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedRAPValves, Integer, FixedRAPValve)


        Private Const _tableName As String = "RAP Valve Kit"

        Public Sub New(ByVal table As ExcelMasterDatabase.Table)

            ' Items keep the worksheet's record order, unlike the other master collections, which
            ' sort before adding.
            For Each dr As ExcelMasterDatabase.Record In table.RecordSet
                Add(CInt(dr.Fields("Key"))).ReadField(dr)
            Next

        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedRAPValve(Me, key)
        End Function

    End Class
End Namespace

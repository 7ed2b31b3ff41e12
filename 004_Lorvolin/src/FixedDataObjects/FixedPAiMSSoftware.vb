' Holds one PAiMS software row as a keyed item of FixedPAIMSSoftwares. ReadField converts each
' column to its typed field. It also turns a comma-separated cell into the list of central
' controller keys that this software combines with.
Namespace FixedDataObjects
    ''' <summary>
    ''' PAiMS用ソフトウェア情報
    ''' </summary>
    Public Class FixedPAIMSSoftware
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedPAIMSSoftwares, Integer, FixedPAIMSSoftware)


        Public Category As PAIMSCategoryTypes = PAIMSCategoryTypes.None
        Public Name As String = ""
        Public ModelNumber As String = ""
        Public IsBasicSoftware As Boolean = False
        Public IsBACnet As Boolean = False
        Public CanUsedWithBACnet As Boolean = False
        ''' <summary>
        ''' This stays Nothing until ReadField runs. After that it is always a list, which may be
        ''' empty.
        ''' </summary>
        Public CombinedCentralControllerKeys As List(Of Integer) = Nothing


        Public Sub New(ByVal ownerCollection As FixedPAIMSSoftwares, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            ' CType to the enum does no range check, so a number with no named member is still
            ' stored as is.
            Category = CType(dr.Item("Category"), PAIMSCategoryTypes)
            Name = dr.Item("Name").ToString()
            ModelNumber = dr.Item("ModelNumber").ToString()
            IsBasicSoftware = CType(dr.Item("IsBasicSoftware"), Boolean)
            IsBACnet = CType(dr.Item("IsBACnet"), Boolean)
            CanUsedWithBACnet = CType(dr.Item("CanUsedWithBACnet"), Boolean)
            ' For example, a cell "3,,7" splits into "3", "" and "7" and yields [3, 7]. An empty
            ' cell splits into a single empty string and yields an empty list.
            Dim array() As String = dr.Item("CombinedCentralControllerKeys").ToString().Split(","c)
            CombinedCentralControllerKeys = New List(Of Integer)
            For Each strKey As String In array
                If strKey.Length > 0 AndAlso IsNumeric(strKey) Then
                    CombinedCentralControllerKeys.Add(CInt(strKey))
                End If
            Next
        End Sub

    End Class
End Namespace

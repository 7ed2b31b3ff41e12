' Defines four row types, each built straight from one master-workbook record rather than through
' a keyed collection. Two hold leakage breaker and switch capacities in fixed-width groups of
' numbered columns. One pairs a capacity with its rated leak current. The last holds the wire,
' earth and switch size texts for one indoor type, stock number and unit count, under a key made
' by MakePowerSupplyTableKey.
Imports Microsoft.VisualBasic

Namespace FixedDataObjects
    Public Class FixedPowerSupplyBreakerCapacity
        '-- 漏電ブレーカー・スイッチ容量
        Public ReadOnly MaxBreakerCapacityColumnCount As Integer = 12

        Public Key As Integer = 0
        Public MaxElectricCurrent As Integer = 0
        ''' <summary>
        ''' The array is sized from the count declared above. Instance initializers run in
        ''' declaration order, so it holds 12 entries, indices 0 to 11.
        ''' </summary>
        Public ELBCapa(MaxBreakerCapacityColumnCount - 1) As Integer
        Public SwitchCapa(MaxBreakerCapacityColumnCount - 1) As Integer

        Public Sub New(ByVal dr As ExcelMasterDatabase.Record)
            Key = CInt(dr.Item("Key"))
            MaxElectricCurrent = CInt(dr.Item("MaxElectricCurrent"))
            ' Columns ELBCapa1 to ELBCapa12 and SwitchCapa1 to SwitchCapa12 go to indices 0 to 11.
            ' Every one of them must exist and hold a number, because CInt on an empty cell or
            ' DBNull throws.
            For k As Integer = 1 To MaxBreakerCapacityColumnCount
                ELBCapa(k - 1) = CInt(dr.Item("ELBCapa" & k.ToString))
                SwitchCapa(k - 1) = CInt(dr.Item("SwitchCapa" & k.ToString))
            Next
        End Sub

    End Class

    ''' <summary>漏電遮断器容量</summary>
    Public Class FixedPowerSupplyELBCapacity
        Public ReadOnly MaxPowerSupplyELBCapacityColumnCount As Integer = 14
        Public Key As Integer = 0
        ''' <summary>
        ''' This array holds 14 entries, indices 0 to 13, because it is sized from the count on the
        ''' line above, which must stay declared first.
        ''' </summary>
        Public ELBCapa(MaxPowerSupplyELBCapacityColumnCount - 1) As Integer

        Public Sub New(ByVal dr As ExcelMasterDatabase.Record)
            Key = CInt(dr.Item("Key"))
            ' Reads columns ELBCapa1 to ELBCapa14 into indices 0 to 13. Each must convert to
            ' Integer, or construction fails.
            For k As Integer = 1 To MaxPowerSupplyELBCapacityColumnCount
                ELBCapa(k - 1) = CInt(dr.Item("ELBCapa" & k.ToString))
            Next
        End Sub
    End Class

    ''' <summary>漏電遮断器の定格感度電流</summary>
    Public Class FixedPowerSupplyELBLeakCurrent
        Public Key As Integer = 0
        Public Capacity As Integer = 0
        Public LeakElectricCurrent As Integer = 0
        Public Sub New(ByVal dr As ExcelMasterDatabase.Record)
            ' All three columns must hold integers, because CInt throws on DBNull or on text that
            ' is not a number.
            Key = CInt(dr.Item("Key"))
            Capacity = CInt(dr.Item("Capacity"))
            LeakElectricCurrent = CInt(dr.Item("LeakElectricCurrent"))
        End Sub
    End Class

    ''' <summary>
    ''' 電源結線表（配管サイズ・アース線サイズ）項目
    ''' </summary>
    Public Class FixedPowerSupplyTableItem
        Public Key As String = ""
        Public IndoorUnitTypeID As Integer = 0
        Public IndoorUnitCount As Integer = 0
        Public ModelName As String = ""
        'ブレーカー容量、ヒューズサイズ "A"
        Public PowerSwitchSizeText As String = ""
        Public ELBSizeText As String = ""
        'アース線（アウトドア）の表示項目
        Public OutMinWidth As String = ""
        ''' <summary>
        ''' VB array bounds are inclusive, so (5) gives six slots, 0 to 5, matching columns 1 to 6
        ''' in the constructor. Unlike the text fields, which default to "", a slot stays Nothing
        ''' when its column is DBNull.
        ''' </summary>
        Public OutLength(5) As String '1.6mm、2.0mm 2.6mm 3.2 4.0 5.0
        'アース線（インドア）、配管の表示項目
        Public InMinWidth As String = ""
        Public InLength(5) As String '1.6mm、2.0mm 2.6mm 3.2 4.0 5.0
        'アース銅線（アウトドア）の表示項目
        Public OutMinWidth_mm2 As String = ""
        Public OutWidth(5) As String '5.5,8.0,14,22,38,60 mm2
        'アース銅線（インドア）の表示項目
        Public InMinWidth_mm2 As String = ""
        Public InWidth(5) As String '5.5,8.0,14,22,38,60 mm2

        Public Sub New(ByVal dr As ExcelMasterDatabase.Record)
            IndoorUnitTypeID = CInt(dr.Item("IndoorUnitTypeKey"))
            IndoorUnitCount = CInt(dr.Item("IndoorUnitCount"))
            ModelName = dr.Item("StockNumber").ToString()
            Key = MakePowerSupplyTableKey(IndoorUnitTypeID, ModelName, IndoorUnitCount)
            ' Each DBNull check leaves the field's default in place. That default is "" for the
            ' text fields and Nothing for the array slots below.
            If Not TypeOf dr.Item("PowerSwitchSizeText") Is DBNull Then
                PowerSwitchSizeText = dr.Item("PowerSwitchSizeText").ToString()
            End If
            If Not TypeOf dr.Item("ELBSizeText") Is DBNull Then
                ELBSizeText = dr.Item("ELBSizeText").ToString()
            End If

            If Not TypeOf dr.Item("OutMinWidth") Is DBNull Then
                OutMinWidth = dr.Item("OutMinWidth").ToString()
            End If
            ' For k from 1 to 6, column OutLength{k} fills OutLength(k - 1). The same index
            ' mapping is used by the InLength, OutWidth and InWidth loops that follow.
            For k As Integer = 1 To 6
                If Not TypeOf dr.Item("OutLength" & k.ToString) Is DBNull Then
                    OutLength(k - 1) = dr.Item("OutLength" & k.ToString).ToString()
                End If
            Next
            If Not TypeOf dr.Item("InMinWidth") Is DBNull Then
                InMinWidth = dr.Item("InMinWidth").ToString()
            End If
            For k As Integer = 1 To 6
                If Not TypeOf dr.Item("InLength" & k.ToString) Is DBNull Then
                    InLength(k - 1) = dr.Item("InLength" & k.ToString).ToString()
                End If
            Next

            If Not TypeOf dr.Item("OutMinWidth_mm2") Is DBNull Then
                OutMinWidth_mm2 = dr.Item("OutMinWidth_mm2").ToString()
            End If
            For k As Integer = 1 To 6
                If Not TypeOf dr.Item("OutWidth" & k.ToString) Is DBNull Then
                    OutWidth(k - 1) = dr.Item("OutWidth" & k.ToString).ToString()
                End If
            Next
            If Not TypeOf dr.Item("InMinWidth_mm2") Is DBNull Then
                InMinWidth_mm2 = dr.Item("InMinWidth_mm2").ToString()
            End If
            For k As Integer = 1 To 6
                If Not TypeOf dr.Item("InWidth" & k.ToString) Is DBNull Then
                    InWidth(k - 1) = dr.Item("InWidth" & k.ToString).ToString()
                End If
            Next
        End Sub

    End Class

End Namespace

' Loads correction tables from the master data for a tubing system and looks up power
' coefficients, which the actual-capacity calculation reads. The constructor keeps the tubing
' system and, only when it has an outdoor unit division, calls ReadMaster. ReadMaster works out a
' category key and a type key from that division and the typical outdoor unit, then fills the
' defrost revision list. For single-unit PAC or AKR systems it also fills cooling and heating
' capacity lists. GetHorsePowerCoefficient reads the power revision chart on demand.
Imports System.Data.OleDb
Imports Lorvolin.OutdoorUnitDatabase
Imports Lorvolin.FixedDataObjects.ExcelMasterDatabase
Imports Lorvolin.FixedDataObjects.MasterDatabase


Namespace DocumentObjects
Partial Public Class CalculationActualCapacity
    Protected _cn As System.Data.OleDb.OleDbConnection = Nothing
    ''' <summary>
    ''' Defrost heat Revision結果を受け取るためのクラス
    ''' </summary>
    Protected _frostHeaterRevisions As SortedList(Of Integer, FrostHeaterRevision)

    ''' <summary>
    ''' PAC & SPAC時の換算冷暖房能力
    ''' </summary>
    Private _singlePacActualCapacitys(1) As Generic.SortedList(Of Integer, Single_pac_Actual_Capacity)

    ''' <summary>
    ''' Every master-data lookup here goes through this system's Document.Root.
    ''' </summary>
    Protected _ts As TubingSystem = Nothing
    ''' <summary>
    ''' システム集計結果
    ''' </summary>
    Protected _systemResult As TubingSystemCalcResult = Nothing
    Protected _outdoorResultTotal As OutdoorUnitCalcResult = Nothing
    Protected _outdoorResults As Dictionary(Of Integer, OutdoorUnitCalcResult) = Nothing
    Protected _indoorResults As Dictionary(Of Integer, IndoorUnitCalcResult) = Nothing

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ts">配管系統</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ts As TubingSystem)
        Me._ts = ts
        ' With no outdoor unit division, no master data is read and the revision and capacity
        ' lists stay Nothing.
        If Not _ts.OutdoorUnitDivision Is Nothing Then
            Me.ReadMaster()
        End If
    End Sub


    ''' <summary>
    ''' マスタデータの読込
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadMaster()
        '____________________________________________________________________________________
        'Actual Capacity Chart
        Dim typeKey As Integer = 1
        ' The type key defaults to 1 and is refined below. Category 0 falls through every case, so
        ' it keeps type 1.
        Dim categoryKey As Integer = _ts.OutdoorUnitDivision.FrostHeatRevisionCategoryKey
        Select Case categoryKey
            Case 2 'Big Gas 80型以上
                Select Case _ts.OutdoorUnitDivision.CalcPatternKey
                    ' These two patterns always use type 2, whatever the unit size.
                    Case CalcPatternKeys.Eエスパシオ, CalcPatternKeys.Eスーパーエスパシオ
                        typeKey = 2
                    Case CalcPatternKeys.B1スーパーエスパシオ
                        ' Size 80 or more gives type 2, so size 56 gives type 1 and size 80 gives
                        ' type 2.
                        If _ts.OutdoorUnits.Typical.Master.UnitSize >= 80 Then
                            typeKey = 2
                        Else
                            typeKey = 1
                        End If
                    Case CalcPatternKeys.PAC_P1
                        ' Outside domestic mode a PAC_P1 unit keeps type 1.
                        If _ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            typeKey = _ts.OutdoorUnits.Typical.Master.PAC_FHR_TypeKey
                        End If
                    Case Else
                        If _ts.OutdoorUnits.Typical.Master.UnitSize >= 80 Then
                            typeKey = 2
                        Else
                            typeKey = 1
                        End If
                End Select
            Case 3
                Select Case _ts.OutdoorUnitDivision.CalcPatternKey
                    ' In category 3, only PAC_P1 takes the unit's own type key; other patterns
                    ' keep 1.
                    Case CalcPatternKeys.PAC_P1
                        typeKey = _ts.OutdoorUnits.Typical.Master.PAC_FHR_TypeKey
                End Select
            Case 4
                typeKey = _ts.OutdoorUnits.Typical.Master.PAC_FHR_TypeKey
        End Select

        ' The type key has already been chosen, so category 0 only changes the filter below and is
        ' treated as category 1.
        If categoryKey = 0 Then
            categoryKey = 1
        End If

        '換算冷暖房能力データ
        Me._frostHeaterRevisions = New SortedList(Of Integer, FrostHeaterRevision)

        Me._frostHeaterRevisions.Clear()
        Dim index As Integer = 0

        Dim table As Table = Me._ts.Document.Root.MasterData.Tables("Frost Heater Rivision")
        Dim records As IEnumerable(Of Record) = Nothing
        ' Overseas mode sorts by Temperature, except in category 3, which uses the table's order
        ' column as domestic mode does.
        Select Case Me._ts.Document.Root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                records = From rec In table.RecordSet Order By rec.Item("order") Select rec
            Case Root.ApplicationModeKeys.海外版
                If (categoryKey = 3) Then
                    records = From rec In table.RecordSet Order By rec.Item("order") Select rec
                Else
                    records = From rec In table.RecordSet Order By rec.Item("Temperature") Select rec
                End If
        End Select

        For Each rec In records
            ' Only rows that match both the category and the type are kept. The sort above sets
            ' the order in which they are numbered.
            If CInt(rec.Item("CategoryKey")) = categoryKey AndAlso CInt(rec.Item("TypeKey")) = typeKey Then
                Dim ar As FrostHeaterRevision
                'データセット
                ar.Temp = 0
                ar.TempDB = 0
                ' Null temperatures are stored as 0.
                If Not TypeOf rec.Item("Temperature") Is DBNull Then ar.Temp = rec.Item("Temperature")
                If Not TypeOf rec.Item("TemperatureDB") Is DBNull Then ar.TempDB = rec.Item("TemperatureDB")
                ar.Coefficient = CDec(rec.Item("Coefficient"))
                ar.Order = rec.Item("Order")

                Me._frostHeaterRevisions.Add(index, ar)
                index += 1
            End If
        Next '_________________________________________________
        'Single_pac_Actual_Capacity

        If (Me._ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.国内 OrElse categoryKey = 3 OrElse categoryKey = 4) Then
            ' Single-unit capacity tables apply only to PAC_P1 or AKR patterns with at most one
            ' outdoor unit.
            If _ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.PAC_P1 OrElse _ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.AKR Then
                If _ts.OutdoorUnits.Count <= 1 Then
                    Dim typeKey2 As Integer = 0

                    typeKey2 = _ts.OutdoorUnits.Typical.Master.PAC_SPAC_TableKey

                    '換算冷暖房能力データ
                    Me._singlePacActualCapacitys(0) = New Generic.SortedList(Of Integer, Single_pac_Actual_Capacity)
                    Me._singlePacActualCapacitys(0).Clear()

                    Me._singlePacActualCapacitys(1) = New Generic.SortedList(Of Integer, Single_pac_Actual_Capacity)
                    Me._singlePacActualCapacitys(1).Clear()

                    index = 0
                    table = Me._ts.Document.Root.MasterData.Tables("Single_pac_Actual_Capacity")

                    ' The second Order By re-sorts the whole sequence, so rows end up ordered by
                    ' Order. Because LINQ sorting is stable, rows with equal Order stay in
                    ' CoolHotType order.
                    records = From rec In table.RecordSet Order By rec.Item("CoolHotType") Order By rec.Item("Order") Select rec
                    ' One index numbers both lists. If the rows by Order are cool, heat, cool,
                    ' they get keys 0 and 2 in slot 0 and key 1 in slot 1. Keys rise within each
                    ' list, so read order is kept, but they are not contiguous.
                    For Each rec In records
                        If CInt(rec.Item("TableKey")) = typeKey2 Then

                            Dim ar As Single_pac_Actual_Capacity
                            'データセット
                            '冷 = 1,暖 = 2
                            ar.CoolHotType = rec.Item("CoolHotType")
                            ar.MinOutdoorTemp = rec.Item("MinOutdoorTemp")
                            ar.MinOutdoorTempCondition = rec.Item("MinOutdoorTempCondition")
                            ar.MaxOutdoorTemp = rec.Item("MaxOutdoorTemp")
                            ar.MaxOutdoorTempCondition = rec.Item("MaxOutdoorTempCondition")
                            ar.Value1 = 0
                            ar.Value2 = 0
                            ar.Value3 = 0
                            ar.Value4 = 0
                            ar.Value5 = 0
                            ar.Value6 = 0
                            ' Missing values count as 0 rather than raising a conversion error.
                            If Not TypeOf rec.Item("Value1") Is DBNull Then ar.Value1 = CDec(rec.Item("Value1"))
                            If Not TypeOf rec.Item("Value2") Is DBNull Then ar.Value2 = CDec(rec.Item("Value2"))
                            If Not TypeOf rec.Item("Value3") Is DBNull Then ar.Value3 = CDec(rec.Item("Value3"))
                            If Not TypeOf rec.Item("Value4") Is DBNull Then ar.Value4 = CDec(rec.Item("Value4"))
                            If Not TypeOf rec.Item("Value5") Is DBNull Then ar.Value5 = CDec(rec.Item("Value5"))
                            If Not TypeOf rec.Item("Value6") Is DBNull Then ar.Value6 = CDec(rec.Item("Value6"))

                            If ar.CoolHotType = 1 Then
                                Me._singlePacActualCapacitys(0).Add(index, ar)
                            Else
                                Me._singlePacActualCapacitys(1).Add(index, ar)
                            End If
                            index += 1
                        End If
                    Next
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the first chart row whose pattern key matches and whose horse power equals the
    ''' argument exactly. For example, 10.0 matches a row of 10 but not one of 10.05. The result is
    ''' 0 when nothing matches.
    ''' </summary>
    Private Function GetHorsePowerCoefficient(ByVal patternID As Integer, ByVal horsePower As Double) As Double
        Dim result As Double = 0

        Dim table As Table = _ts.Document.Root.MasterData.Tables("Power Rivision Chart")
        For Each rec In table.RecordSet
            If CInt(rec.Item("PatternKey")) = patternID AndAlso CDbl(rec.Item("HorsePower")) = horsePower Then
                ' A 50 Hz document reads Value1, and any other cycle reads Value2.
                result = If(Me._ts.Document.Properties.Cycle = CycleKeys.Hz50, CDbl(rec.Item("Value1")), CDbl(rec.Item("Value2")))
                Exit For
            End If
        Next

        Return result
    End Function

End Class
End Namespace

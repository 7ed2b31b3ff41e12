' Fills the two data rows of the system information grid on the actual capacity dialog for one
' tubing system, with cooling values in row 3 and heating values in row 4 under three fixed header
' rows. SetAtypeTubingSystem picks one of three layouts: blank cells when no system is given, and
' labels and unit texts without numbers when the outdoor unit division cancels the actual capacity
' calculation for a system that is not an AHU kit. Otherwise it shows values read from the tubing
' system and from the CalculationActualCapacity results. For each column the shared fields _item
' and _item2 hold the row 3 and row 4 ranges, which are styled, filled and then added to
' MergedRanges, with borderColor called right after _item is set. A water heat source system in
' domestic mode also gets three extra columns for water temperature, flow and antifreeze.
Imports Lorvolin.DocumentObjects
Imports C1.Win.C1FlexGrid
Imports Lorvolin.DialogObjects
Imports Lorvolin.ExportObjects
Imports Lorvolin.Store
Imports Lorvolin.ReportObjects
Imports System.Drawing.Printing
Imports System.Math
Imports Lorvolin.PublicSelectDimensionObjects
Imports Lorvolin.AHUSeriesObjects

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ts may be Nothing, which only blanks the grid; calc is read only in the full layout, where
    ''' it must hold a result for the key of every indoor unit in ts.
    ''' </summary>
    Private Sub SetAtypeTubingSystem(ByVal ts As TubingSystem, ByVal calc As CalculationActualCapacity)

        ' Worked out up front with null checks on ts and its OutdoorUnitDivision; it decides at
        ' the end whether the water columns are written.
        Dim iswaterHeatSource As Boolean = False
        If ts IsNot Nothing AndAlso ts.OutdoorUnitDivision IsNot Nothing Then
            If ts.OutdoorUnitDivision.WaterHeatSource = True Then
                iswaterHeatSource = True
            End If
        End If
        With systemInformationC1FlexGrid
            ' Five rows with three fixed leaves rows 3 and 4 as the only data rows; every layout
            ' below writes cooling to row 3 and heating to row 4.
            .Rows.Count = 5
            .Rows.Fixed = 3
            ' With custom merging, only ranges added to MergedRanges merge, which is how the
            ' single cells of the 室内外能力比 and 相当長 columns span both data rows.
            .AllowMerging = AllowMergingEnum.Custom
            .Styles.Fixed.TextAlign = TextAlignEnum.CenterCenter

            ' The combo box index is stored each time the grid is filled; SelectedIndex is -1 when
            ' nothing is selected.
            Me._systemCount = Me.systemComboBox.SelectedIndex

            ' With no system, every data cell is blanked and recolored, but no ranges are added to
            ' MergedRanges in this branch.
            If ts Is Nothing Then
                ' Each enum value is cast straight to a grid column index, so
                ' ASystemInformationHeaderColumns must follow the grid's column order from 冷暖房
                ' through max, both ends included.
                For j As ASystemInformationHeaderColumns = ASystemInformationHeaderColumns.冷暖房 To ASystemInformationHeaderColumns.max

                    ' These two columns use one range spanning rows 3 and 4; every other column
                    ' gets a separate cooling cell and heating cell.
                    If j = ASystemInformationHeaderColumns.室内外能力比 OrElse j = ASystemInformationHeaderColumns.相当長 Then
                        Me._item = .GetCellRange(3, CInt(j), 4, CInt(j))
                        Me._item.Data = ""
                        Me._item.StyleNew.BackColor = Color.White
                        Me.borderColor()
                    Else
                        Me._item = .GetCellRange(3, CInt(j))
                        Me._item.StyleNew.BackColor = Color.LightCyan
                        Me.borderColor()
                        Me._item.Data = ""

                        ' In this empty layout the heating cell is painted Yellow, while the other
                        ' layouts use LightYellow; it gets a light gray border with direction 0.
                        Me._item2 = .GetCellRange(4, CInt(j))
                        Me._item2.StyleNew.BackColor = Color.Yellow
                        Me._item2.StyleNew.Border.Color = Color.LightGray
                        Me._item2.StyleNew.Border.Direction = 0
                        Me._item2.Data = ""
                    End If

                Next

            Else
                ' Cancelled calculation: only the row labels and the unit texts are written, and
                ' the other columns receive no values.
                If ts.OutdoorUnitDivision.ActualCapacityCancel AndAlso ts.IsActualAHUKitCapacity = False Then
                    For j As ASystemInformationHeaderColumns = ASystemInformationHeaderColumns.冷暖房 To ASystemInformationHeaderColumns.max

                        If j = ASystemInformationHeaderColumns.室内外能力比 OrElse j = ASystemInformationHeaderColumns.相当長 Then
                            ' _item2 is not reassigned for these two columns and still holds the
                            ' previous column's row 4 cell; only _item is merged for them further
                            ' down.
                            Me._item = .GetCellRange(3, CInt(j), 4, CInt(j))
                            Me._item.StyleNew.BackColor = Color.White

                        Else
                            ' The column is set to String so that label text can be stored in its
                            ' cells.
                            .Cols(CInt(j)).DataType = GetType(String)
                            .Cols(CInt(j)).TextAlign = TextAlignEnum.CenterCenter

                            Me._item = .GetCellRange(3, CInt(j))
                            Me._item.StyleNew.BackColor = Color.LightCyan
                            Me.borderColor()
                            Me._item2 = .GetCellRange(4, CInt(j))
                            Me._item2.StyleNew.BackColor = Color.LightYellow
                            Me._item2.StyleNew.Border.Color = Color.LightGray
                            Me._item2.StyleNew.Border.Direction = 0
                        End If


                        ' Only the cooling/heating label column and the outdoor condition column
                        ' get text in this layout.
                        Select Case CInt(j)
                            Case ASystemInformationHeaderColumns.冷暖房
                                ' Offsets 11 and 12 of the Spread text resource give the labels
                                ' for row 3 and row 4.
                                Me._item.Data = Me._root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                                Me._item2.Data = Me._root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)

                            Case ASystemInformationHeaderColumns.室外温湿度条件
                                For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                                    ' The degree and percent unit texts, padded with spaces and
                                    ' with no numbers, go into both rows in place of the missing
                                    ' temperature and humidity.
                                    Dim value As String = "         " + Me._root.TextManager.GetText(TextResourceKeys.度) + _
                                                            "         " + Me._root.TextManager.GetText(TextResourceKeys.Percent)

                                    If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                        Me._item.Data = value
                                    Else
                                        Me._item2.Data = value
                                    End If

                                Next

                        End Select

                        ' The two-row range is what joins rows 3 and 4; the split columns add
                        ' their two single-cell ranges.
                        If j = ASystemInformationHeaderColumns.室内外能力比 OrElse j = ASystemInformationHeaderColumns.相当長 Then
                            .MergedRanges.Add(Me._item)
                        Else
                            .MergedRanges.Add(Me._item)
                            .MergedRanges.Add(Me._item2)
                        End If
                    Next
                Else
                    ' Full layout: values come from ts and calc.
                    For j As ASystemInformationHeaderColumns = ASystemInformationHeaderColumns.冷暖房 To ASystemInformationHeaderColumns.max
                        Select Case j
                            Case ASystemInformationHeaderColumns.冷暖房, ASystemInformationHeaderColumns.室外温湿度条件, _
                                ASystemInformationHeaderColumns.室内機補正能力合計, ASystemInformationHeaderColumns.室外機補正能力合計, ASystemInformationHeaderColumns.室内外機補正能力比

                                .Cols(CInt(j)).DataType = GetType(String)

                                ' The label and condition columns are centered; the capacity
                                ' totals and their ratio are right-aligned like numbers.
                                If j = ASystemInformationHeaderColumns.室外温湿度条件 Or j = ASystemInformationHeaderColumns.冷暖房 Then
                                    .Cols(CInt(j)).TextAlign = TextAlignEnum.CenterCenter
                                Else
                                    .Cols(CInt(j)).TextAlign = TextAlignEnum.RightTop
                                End If

                                Me._item = .GetCellRange(3, CInt(j))
                                Me._item.StyleNew.BackColor = Color.LightCyan
                                Me.borderColor()
                                Me._item2 = .GetCellRange(4, CInt(j))
                                Me._item2.StyleNew.BackColor = Color.LightYellow
                                Me._item2.StyleNew.Border.Color = Color.LightGray
                                Me._item2.StyleNew.Border.Direction = 0

                            Case Else
                                ' The remaining columns, including 室内外能力比 and 相当長, get one white
                                ' cell across rows 3 and 4; 相当長 keeps its data type and is
                                ' top-centered.
                                Me._item = .GetCellRange(3, CInt(j), 4, CInt(j))
                                Me._item.StyleNew.BackColor = Color.White
                                Me.borderColor()
                                If j = ASystemInformationHeaderColumns.相当長 Then
                                    .Cols(CInt(j)).TextAlign = TextAlignEnum.CenterTop
                                Else
                                    .Cols(CInt(j)).DataType = GetType(String)
                                    .Cols(CInt(j)).TextAlign = TextAlignEnum.RightTop

                                End If

                        End Select

                        ' The totals are recomputed on each pass of the column loop from the same
                        ' inputs, so every column sees the same figures.
                        Dim totalCoolingCapacity As Double = 0.0#
                        Dim totalHeatingCapacity As Double = 0.0#

                        For Each indoorUnit As IndoorUnit In ts.IndoorUnits

                            totalCoolingCapacity += Convert.ToDouble(calc.IndoorUnitCalcResult(indoorUnit.Key).EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.冷房))
                            totalHeatingCapacity += Convert.ToDouble(calc.IndoorUnitCalcResult(indoorUnit.Key).EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.暖房))
                        Next

                        Dim cTotalCoolingCapacity As Double = 0.0#
                        Dim cTotalHeatingCapacity As Double = 0.0#

                        ' The outdoor totals come from the combined outdoor result, not from
                        ' adding up the outdoor units.
                        cTotalCoolingCapacity += Convert.ToDouble(calc.TotalOutdoorUnitResult.EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.冷房))
                        cTotalHeatingCapacity += Convert.ToDouble(calc.TotalOutdoorUnitResult.EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.暖房))

                        Dim cInSystemCoolingRate As Double = 0.0#
                        Dim cInSystemHeatingRate As Double = 0.0#

                        ' The ratio is indoor over outdoor as a percentage, and it stays 0 when
                        ' the outdoor capacity is not positive, which avoids dividing by zero; for
                        ' example, 22.4 kW indoor over 28.0 kW outdoor gives 80.00.
                        If cTotalCoolingCapacity > 0.0# Then
                            cInSystemCoolingRate = totalCoolingCapacity / cTotalCoolingCapacity * 100.0#
                        End If
                        If cTotalHeatingCapacity > 0.0# Then
                            cInSystemHeatingRate = totalHeatingCapacity / cTotalHeatingCapacity * 100.0#
                        End If

                        Select Case j
                            Case ASystemInformationHeaderColumns.冷暖房
                                Me._item.Data = Me._root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                                Me._item2.Data = Me._root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)

                            Case ASystemInformationHeaderColumns.室内外能力比
                                ' Only the cooling value from the tubing system's indexer is
                                ' shown, with two decimals, once in the merged two-row cell.
                                Me._item.Data = ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.00"))

                            Case ASystemInformationHeaderColumns.室外温湿度条件
                                For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                                    ' Cooling uses the Summer values of Temperature.DB and
                                    ' Temperature.RH and heating uses the Winter ones; for
                                    ' example, 35 and 40 give "35.0", the degree text, a space,
                                    ' "40" and the percent text, since humidity is not formatted.
                                    Dim value As String = If(k = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                    value += Me._root.TextManager.GetText(TextResourceKeys.度) + " "
                                    value += If(k = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString()
                                    value += Me._root.TextManager.GetText(TextResourceKeys.Percent)

                                    If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                        Me._item.Data = value
                                    Else
                                        Me._item2.Data = value
                                    End If

                                Next

                            Case ASystemInformationHeaderColumns.相当長
                                ' Const0314_ is a formatted text resource that takes the measure
                                ' coefficient with one decimal.
                                Me._item.Data = Me._root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0")))

                            Case ASystemInformationHeaderColumns.室内機補正能力合計
                                ' For an AHU kit system, this column and the next two are styled
                                ' but get no values.
                                If ts.IsActualAHUKitCapacity = False Then
                                    Me._item.Data = totalCoolingCapacity.ToString(PpgGlobalModule.ConvertFormat("#,##0.00"))
                                    Me._item2.Data = totalHeatingCapacity.ToString(PpgGlobalModule.ConvertFormat("#,##0.00"))
                                End If

                            Case ASystemInformationHeaderColumns.室外機補正能力合計
                                If ts.IsActualAHUKitCapacity = False Then
                                    Me._item.Data = cTotalCoolingCapacity.ToString(PpgGlobalModule.ConvertFormat("#,##0.00"))
                                    Me._item2.Data = cTotalHeatingCapacity.ToString(PpgGlobalModule.ConvertFormat("#,##0.00"))
                                End If

                            Case ASystemInformationHeaderColumns.室内外機補正能力比
                                If ts.IsActualAHUKitCapacity = False Then
                                    Me._item.Data = cInSystemCoolingRate.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                    Me._item2.Data = cInSystemHeatingRate.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                End If

                        End Select

                        If j = ASystemInformationHeaderColumns.室内外能力比 OrElse j = ASystemInformationHeaderColumns.相当長 Then
                            .MergedRanges.Add(Me._item)
                        Else
                            .MergedRanges.Add(Me._item)
                            .MergedRanges.Add(Me._item2)
                        End If
                    Next

                    '地域申請
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' Columns 7 to 9 (6 + j) are written only in domestic application mode for
                        ' a water heat source system, outside the enum column loop.
                        If iswaterHeatSource Then
                            For j As Integer = 1 To 3

                                Dim item As Integer = 6 + (j)
                                If j = 1 Then

                                    .Cols(item).DataType = GetType(String)

                                    If j = 2 Or j = 0 Then
                                        .Cols(item).TextAlign = TextAlignEnum.CenterCenter
                                    Else
                                        .Cols(item).TextAlign = TextAlignEnum.RightTop
                                    End If

                                    ' Column 7 is split like the capacity columns: row 3 holds the
                                    ' summer water temperature and row 4 the winter one, both
                                    ' unformatted.
                                    Me._item = .GetCellRange(3, item)
                                    Me._item.StyleNew.BackColor = Color.LightCyan
                                    Me.borderColor()
                                    Me._item2 = .GetCellRange(4, item)
                                    Me._item2.StyleNew.BackColor = Color.LightYellow
                                    Me._item2.StyleNew.Border.Color = Color.LightGray
                                    Me._item2.StyleNew.Border.Direction = 0
                                    Me._item.Data = ts.WaterTemp.Summer.ToString
                                    Me._item2.Data = ts.WaterTemp.Winter.ToString

                                Else
                                    ' Columns 8 and 9 are single white cells spanning both rows;
                                    ' column 8 is top-centered and column 9 is right-aligned text.
                                    Me._item = .GetCellRange(3, item, 4, item)
                                    Me._item.StyleNew.BackColor = Color.White
                                    Me.borderColor()
                                    If item = 8 Then
                                        .Cols(item).TextAlign = TextAlignEnum.CenterTop
                                    Else
                                        .Cols(item).DataType = GetType(String)
                                        .Cols(item).TextAlign = TextAlignEnum.RightTop
                                    End If

                                    Select Case j
                                        Case 2
                                            Dim flowvalue As String = ""
                                            ' The water flow of every outdoor unit is joined with
                                            ' "/", so units with 5 and 4.5 give "5/4.5"; with no
                                            ' outdoor units the cell is an empty string.
                                            For Each ou As OutdoorUnit In ts.OutdoorUnits
                                                If flowvalue.Length > 0 Then
                                                    flowvalue += "/"
                                                End If
                                                flowvalue += ou.WaterFlow.ToString
                                            Next

                                            Me._item.Data = flowvalue

                                        Case 3
                                            ' The antifreeze setting is shown through its ToString
                                            ' text.
                                            Me._item.Data = ts.AntiFreezeSolution.ToString
                                    End Select

                                    ' Only columns 8 and 9 are added to MergedRanges here; the
                                    ' column 7 cells are never added.
                                    .MergedRanges.Add(Me._item)

                                End If

                            Next

                        End If
                    End If


                End If


            End If


        End With

    End Sub

End Class
End Namespace

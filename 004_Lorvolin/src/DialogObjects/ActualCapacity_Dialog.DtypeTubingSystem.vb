' Fills the system-information grid of the actual-capacity dialog for one tubing system. Row 3
' takes cooling values, row 4 heating values, across the column range of the
' DSystemInformationHeaderColumns enum. The method picks one of three layouts: all blank when
' there is no system, label-only when the actual-capacity calculation is cancelled without an AHU
' kit, or the full set of figures. The full set is built from the TubingSystem's own units and the
' results held in CalculationActualCapacity. Cell ranges are passed through the form-level fields
' _item and _item2, so each loop step reassigns them before styling, filling and merging.
#Region "imports"

Imports System.Windows.Forms
Imports System.Drawing
Imports Lorvolin.DocumentObjects
Imports Belnedex.BaseCollections
Imports Lorvolin.Table3dData
Imports C1.Win.C1FlexGrid

#End Region

Namespace DialogObjects
Partial Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

#Region "メンバー定義"

#End Region


#Region "親子系統描画"
    ''' <summary>
    ''' ts may be Nothing, which gives the blank layout; calc is read only in the full layout, and
    ''' only for the outdoor and indoor corrected-capacity columns.
    ''' </summary>
    Private Sub SetDtypeTubingSystem(ByVal ts As TubingSystem, ByVal calc As CalculationActualCapacity)
        With systemInformationC1FlexGrid
            .Cols.Count = 6
            .Rows.Count = 5
            ' Rows 0 to 2 are fixed header rows, so rows 3 and 4 are the only data rows. Every
            ' GetCellRange below addresses them directly.
            .Rows.Fixed = 3
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .Styles.Fixed.TextAlign = TextAlignEnum.CenterCenter
            ' The combo box index is stored as the current system count even when the grid ends up
            ' blank.
            _systemCount = systemComboBox.SelectedIndex

            ' With no system, cells are cleared and coloured but never added to MergedRanges. A
            ' column spanning rows 3 to 4 therefore shows as one colour without a custom merge.
            If ts Is Nothing Then

                For i = DSystemInformationHeaderColumns.冷暖房 To DSystemInformationHeaderColumns.室外機補正能力合計
                    If i = DSystemInformationHeaderColumns.相当長 Then
                        ' This column is handled as one range covering both data rows, so _item2
                        ' is not touched for it.
                        _item = .GetCellRange(3, i, 4, i)
                        _item.Data = ""
                        _item.StyleNew.BackColor = Color.White
                        borderColor()
                    Else
                        _item = .GetCellRange(3, i)
                        _item.StyleNew.BackColor = Color.LightCyan
                        borderColor()
                        _item.Data = ""
                        _item2 = .GetCellRange(4, i)
                        _item2.StyleNew.BackColor = Color.Yellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Both
                        _item2.Data = ""
                    End If
                Next
                ' Leaves early so the blank layout is never overwritten by the later branches.
                Exit Sub
            ElseIf ts.IsCancelActualCapacity AndAlso ts.IsActualAHUKitCapacity = False Then
                ' Reached only when the calculation is cancelled and the AHU-kit flag is False.
                ' Cells are cleared, and only the first column gets its cooling and heating
                ' labels.
                For i = DSystemInformationHeaderColumns.冷暖房 To DSystemInformationHeaderColumns.室外機補正能力合計
                    If i = DSystemInformationHeaderColumns.相当長 Then
                        _item = .GetCellRange(3, i, 4, i)
                        _item.StyleNew.BackColor = Color.White
                        _item.Data = ""
                    Else
                        ' String data type lets the grid hold formatted text and empty strings
                        ' unchanged.
                        CType(.Cols(i), C1.Win.C1FlexGrid.Column).DataType = GetType(System.String)
                        CType(.Cols(i), C1.Win.C1FlexGrid.Column).TextAlign = TextAlignEnum.CenterCenter
                        _item = .GetCellRange(3, i)
                        _item.StyleNew.BackColor = Color.LightCyan
                        borderColor()
                        _item.Data = ""
                        _item2 = .GetCellRange(4, i)
                        _item2.StyleNew.BackColor = Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Both
                        _item2.Data = ""
                    End If
                    ' The labels are written after clearing, reusing the _item and _item2 just set
                    ' in this iteration, so the blank reset cannot erase them.
                    If CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.冷暖房 Then
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                        _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)
                    End If
                    ' AllowMerging is Custom, so only ranges added here are merged. The spanning
                    ' column contributes one range and each other column two.
                    If i = DSystemInformationHeaderColumns.相当長 Then
                        .MergedRanges.Add(_item)
                    Else
                        .MergedRanges.Add(_item)
                        .MergedRanges.Add(_item2)
                    End If
                Next
                Exit Sub

            Else

                For i = DSystemInformationHeaderColumns.冷暖房 To DSystemInformationHeaderColumns.室外機補正能力合計
                    ' These five columns keep separate cooling and heating cells. Any other column
                    ' in the range falls to the Else branch and is drawn as a single white cell
                    ' spanning both rows.
                    If CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.冷暖房 OrElse CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.室内外能力比 OrElse CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.室内機定格能力合計 OrElse CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.室外機補正能力合計 OrElse CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.室内機補正能力合計 Then
                        CType(.Cols(i), C1.Win.C1FlexGrid.Column).DataType = GetType(System.String)
                        If CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.冷暖房 Then
                            CType(.Cols(i), C1.Win.C1FlexGrid.Column).TextAlign = TextAlignEnum.CenterCenter
                        Else
                            CType(.Cols(i), C1.Win.C1FlexGrid.Column).TextAlign = TextAlignEnum.RightTop
                        End If
                        _item = .GetCellRange(3, i)
                        _item.StyleNew.BackColor = Color.LightCyan
                        borderColor()
                        _item2 = .GetCellRange(4, i)
                        _item2.StyleNew.BackColor = Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Both
                    Else
                        ' For spanning columns _item2 keeps whatever range an earlier iteration
                        ' left in it. The spanning column therefore adds only _item to
                        ' MergedRanges further down.
                        _item = .GetCellRange(3, i, 4, i)
                        _item.StyleNew.BackColor = Color.White
                        borderColor()
                        If CType(i, DSystemInformationHeaderColumns) = DSystemInformationHeaderColumns.相当長 Then
                            CType(.Cols(i), C1.Win.C1FlexGrid.Column).TextAlign = TextAlignEnum.CenterTop
                        Else
                            CType(.Cols(i), C1.Win.C1FlexGrid.Column).DataType = GetType(System.String)
                            CType(.Cols(i), C1.Win.C1FlexGrid.Column).TextAlign = TextAlignEnum.RightTop
                        End If
                    End If

                    ' Each column gets its value here. Overseas cool-only systems skip every
                    ' heating cell, so row 4 keeps any data it had before.
                    Select Case CType(i, DSystemInformationHeaderColumns)
                        Case Is = DSystemInformationHeaderColumns.冷暖房
                            _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                            _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)

                        Case Is = DSystemInformationHeaderColumns.室内外能力比
                            ' The system's own indexer is read per cooling/heating key and shown
                            ' with two decimals, e.g. 1.05.
                            _item.Data = ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00"))
                            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                                '海外の冷房専用の場合は何もしない
                            Else
                                _item2.Data = ts(CoolHeatKeys.暖房).ToString(ConvertFormat("0.00"))
                            End If

                        Case Is = DSystemInformationHeaderColumns.相当長
                            ' One combined text: MeasureCoefficient at one decimal is inserted
                            ' into a localized format string.
                            _item.Data = _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.実能力計算結果確認_計算DLL, TestResourceOffsetKeys.Spread, 2), ts.MeasureCoefficient.ToString(ConvertFormat("0.0")))

                        Case Is = DSystemInformationHeaderColumns.室内機定格能力合計
                            Dim tmpCoolCapacity As Double = 0
                            Dim tmpHeatCapacity As Double = 0
                            ' Rated totals are plain sums of each indoor unit's GetCapacity. Two
                            ' units rated 2.8 and 3.6 for cooling give "6.40".
                            For Each idu As IndoorUnit In ts.IndoorUnits
                                tmpCoolCapacity += idu.GetCapacity(CoolHeatKeys.冷房)
                                tmpHeatCapacity += idu.GetCapacity(CoolHeatKeys.暖房)
                            Next

                            _item.Data = tmpCoolCapacity.ToString(ConvertFormat("#,##0.00"))
                            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                                '海外の冷房専用の場合は何もしない
                            Else
                                _item2.Data = tmpHeatCapacity.ToString(ConvertFormat("#,##0.00"))
                            End If

                        Case Is = DSystemInformationHeaderColumns.室外機補正能力合計
                            'AHU取付の場合は描画しない
                            If ts.IsActualAHUKitCapacity = False Then
                                ' Both totals start at zero, so a system with no outdoor units and
                                ' no positive system result shows "0.00".
                                Dim cOC As Double = 0
                                Dim hOC As Double = 0
                                ' Both system results must be positive to use the percentage
                                ' formula. Since And does not short-circuit, both are read in
                                ' every case. If either one is zero or less, the per-unit sum
                                ' below is used for both rows.
                                If calc.SystemCalcResult(CoolHeatKeys.冷房) > 0 And calc.SystemCalcResult(CoolHeatKeys.暖房) > 0 Then
                                    ' Each factor is a percentage divided by 100. With system
                                    ' result 20, temperature factor 95, length factor 90 and total
                                    ' outdoor factor 100: 20 × 0.95 × 0.90 × 1.00 = 17.1, shown as
                                    ' "17.10".
                                    cOC = (calc.SystemCalcResult(CoolHeatKeys.冷房) * calc.TotalOutdoorUnitResult.CapaEstimationByTemp(CoolHeatKeys.冷房) / 100 _
                                          * calc.TotalOutdoorUnitResult.CapaEstimationByLength(CoolHeatKeys.冷房) / 100 _
                                            * calc.TotalOutdoorUnitResult(CoolHeatKeys.冷房)) / 100
                                    ' Heating also multiplies by the frost/defrost percentage.
                                    ' With 22, 80, 90, 100 and 95: 22 × 0.80 × 0.90 × 1.00 × 0.95
                                    ' = 15.048, shown as "15.05".
                                    hOC = (calc.SystemCalcResult(CoolHeatKeys.暖房) * calc.TotalOutdoorUnitResult.CapaEstimationByTemp(CoolHeatKeys.暖房) / 100 _
                                       * calc.TotalOutdoorUnitResult.CapaEstimationByLength(CoolHeatKeys.暖房) / 100 _
                                            * calc.TotalOutdoorUnitResult(CoolHeatKeys.暖房) / 100 * calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(CoolHeatKeys.暖房)) / 100
                                Else
                                    ' This fallback sums each outdoor unit's own actual capacity,
                                    ' looked up in calc by the unit's key.
                                    For Each od As OutdoorUnit In ts.OutdoorUnits
                                        cOC += calc.OutdoorUnitCalcResult(od.Key).ActualCapacity_kw(CoolHeatKeys.冷房)
                                        hOC += calc.OutdoorUnitCalcResult(od.Key).ActualCapacity_kw(CoolHeatKeys.暖房)
                                    Next
                                End If

                                ' When the AHU-kit flag is True this whole block is skipped. The
                                ' styled, merged cells then receive no new data.
                                _item.Data = cOC.ToString(ConvertFormat("#,##0.00"))
                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                                    '海外の冷房専用の場合は何もしない
                                Else
                                    _item2.Data = hOC.ToString(ConvertFormat("#,##0.00"))
                                End If
                            End If

                        Case Is = DSystemInformationHeaderColumns.室内機補正能力合計
                            'AHU取付の場合は描画しない
                            If ts.IsActualAHUKitCapacity = False Then
                                Dim cIC As Double = 0
                                Dim hIC As Double = 0

                                ' Indoor corrected totals are always per-unit sums keyed by each
                                ' indoor unit's Key, with no system-level formula.
                                For Each idu As IndoorUnit In ts.IndoorUnits
                                    cIC += calc.IndoorUnitCalcResult(idu.Key).ActualCapacity_kw(CoolHeatKeys.冷房)
                                    hIC += calc.IndoorUnitCalcResult(idu.Key).ActualCapacity_kw(CoolHeatKeys.暖房)
                                Next

                                _item.Data = cIC.ToString(ConvertFormat("#,##0.00"))
                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                                    '海外の冷房専用の場合は何もしない
                                Else
                                    _item2.Data = hIC.ToString(ConvertFormat("#,##0.00"))
                                End If
                            End If
                    End Select

                    ' These are the same merge rules as the cancelled layout, applied once per
                    ' column after its data is set.
                    If i = DSystemInformationHeaderColumns.相当長 Then
                        .MergedRanges.Add(_item)
                    Else
                        .MergedRanges.Add(_item)
                        .MergedRanges.Add(_item2)
                    End If

                Next
            End If

        End With
    End Sub
#End Region

End Class
End Namespace

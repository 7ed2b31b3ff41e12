Imports Lorvolin.DocumentObjects
Imports C1.Win.C1FlexGrid
Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the per-indoor-unit grid. It has four fixed header rows, then a cooling row and a
    ''' heating row for each unit in ts.IndoorUnits, in collection order. Values come from one call
    ''' to ts.Calculation and are looked up per unit through IndoorUnitCalcResult(iu.Key). The
    ''' shared fields _item and _item2 are reassigned for each cell, and borderColor is called right
    ''' after each _item assignment. The method ends by setting Redraw to True and never turns it
    ''' off itself.
    ''' </summary>
    Private Sub SetBtypeActualCapacity(ByVal ts As TubingSystem)
        ' This is only a local alias. Every grid call below goes through the With block on this
        ' reference.
        Dim sp As C1FlexGrid = actualCapacityOfIndoorUnitC1FlexGrid
        With sp
            ' Columns 0 to 18; every header loop below runs up to 18 inclusive, so change both
            ' together.
            .Cols.Count = 19
            ' Four fixed header rows, then two rows per indoor unit (cooling, then heating). For
            ' example, 3 units give 4 + 3 * 2 = 10 rows, and the second unit uses rows 6 and 7.
            .Rows.Count = 4 + (If(ts Is Nothing, 1, ts.IndoorUnits.Count) * 2)
            ' Data rows start at index 4, so this must match the starting value of rowCount in
            ' both branches below.
            .Rows.Fixed = 4
            ' Custom merging only joins the ranges added to MergedRanges, so the two-row cells
            ' stay merged only if each is added there.
            .AllowMerging = AllowMergingEnum.Custom
            ' Calculated once for the whole system, before the cancel check, with
            ' CalculatingExceptionMode.None and EnergyTypes.All. Only the non-cancel branch reads
            ' it. There it is indexed by each indoor unit's key, so the result must hold an entry
            ' for every unit in the system.
            Dim calc As CalculationActualCapacity = If(ts Is Nothing, Nothing, ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, Nothing))
            ' Holds the top row of the current unit's pair. Each data branch sets it to 4 and
            ' raises it by 2 after each unit. The no-system branch never reads it.
            Dim rowCount As Integer
            ' With no system the grid has 4 + 1 * 2 = 6 rows, so the single blank pair is drawn at
            ' fixed rows 4 and 5.
            If ts Is Nothing Then
                ' The loop counter is an Integer compared directly with enum members. The enum
                ' values therefore serve as column indexes, and the loop stops at 18, the last of
                ' the 19 columns.
                For i As Integer = BActualCapacityHeaderColumns.番号_図番 To 18
                    ' Only four columns get two-row cells here. The 電気ヒータ column, which is merged
                    ' in both data branches, gets split cyan and yellow cells in this branch. No
                    ' range in this branch is added to MergedRanges.
                    If i = BActualCapacityHeaderColumns.番号_図番 OrElse i = BActualCapacityHeaderColumns.室名_品番 OrElse i = BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差 OrElse i = BActualCapacityHeaderColumns.配管相当長による能力補正係数_相当長 Then
                        ' The number, room name, height difference and equivalent length columns
                        ' span both rows 4 and 5 and stay white. All other columns get a cyan
                        ' cooling cell and a yellow heating cell.
                        _item = .GetCellRange(4, i, 5, i)
                        _item.Data = ""
                        _item.StyleNew.BackColor = Color.White
                        ' Called after every _item assignment in this method, including the white
                        ' two-row ranges, but never after the _item2 heating cells.
                        Call borderColor()
                    Else
                        _item = .GetCellRange(4, i)
                        _item.StyleNew.BackColor = Color.LightCyan
                        Call borderColor()
                        _item.Data = ""
                        _item2 = .GetCellRange(5, i)
                        _item2.StyleNew.BackColor = Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        ' The heating cell's border is set directly on its own style rather than
                        ' through borderColor.
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Both
                        _item2.Data = ""
                    End If
                Next
            Else
                ' Declared once and reused as the counter of both column loops below, since those
                ' loops use For header = ... without As. After a loop finishes, it holds 19, one
                ' past the last column.
                Dim header As Integer = actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番
                ' With ActualCapacityCancel set, only the layout, the unit number and the room and
                ' model name are filled. Every calculated column is left blank.
                If ts.OutdoorUnitDivision.ActualCapacityCancel = True Then
                    ' Must equal Rows.Fixed, the first data row.
                    rowCount = 4
                    ' Column types and alignment are set inside the unit loop. With no indoor
                    ' units they are never applied, and only the header rows remain.
                    For Each iu As IndoorUnit In ts.IndoorUnits
                        ' Column DataType and TextAlign are set again on each unit's pass, always
                        ' to the same values. Only the cell ranges differ between units.
                        For header = actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番 To 18
                            Select Case header
                                Case actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番, actualCapacity_Dialog.BActualCapacityHeaderColumns.冷暖房
                                    .Cols(header).DataType = GetType(String)
                                    .Cols(header).TextAlign = TextAlignEnum.CenterCenter
                                Case actualCapacity_Dialog.BActualCapacityHeaderColumns.室名_品番
                                    .Cols(header).DataType = GetType(String)
                                    .Cols(header).TextAlign = TextAlignEnum.LeftTop
                                ' Columns in Case Else get an alignment only. Their DataType is
                                ' left as it was.
                                Case Else
                                    .Cols(header).TextAlign = TextAlignEnum.RightCenter
                            End Select

                            'マージ
                            If header = actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.室名_品番 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_相当長 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.電気ヒータ Then

                                ' This range covers both rows of the unit's pair, for example rows
                                ' 6 to 7 for the second unit, so one cell spans cooling and
                                ' heating.
                                _item = .GetCellRange(rowCount, header, rowCount + 1, header)
                                _item.StyleNew.BackColor = Color.White
                                Call borderColor()
                                Select Case header
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番
                                        ' IndexOf is zero-based, so the first unit shows "(1)",
                                        ' with the drawing number on the next line of the same
                                        ' cell.
                                        _item.Data = "(" & (iu.IndexOf + 1).ToString & ")" & vbCrLf & iu.DrawingNumber
                                    ' Reads iu.Master.ModelName, so each indoor unit needs a
                                    ' Master even in cancel mode.
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.室名_品番
                                        _item.Data = iu.RoomName & vbCrLf & iu.Master.ModelName
                                    ' In cancel mode the height-difference, equivalent-length and
                                    ' 電気ヒータ cells stay empty, but they are still white and merged.
                                    Case Else
                                        _item.Data = ""
                                End Select

                                ' Five ranges are added per unit (number, room name, height
                                ' difference, equivalent length and 電気ヒータ), so three units add 15
                                ' ranges to MergedRanges.
                                .MergedRanges.Add(_item)

                            Else

                                ' The key value is added to rowCount as the row offset. The two
                                ' keys must give offsets 0 and 1, or writes spill into the next
                                ' unit's rows.
                                For row As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                    ' row is the CoolHeatKeys value. It serves as the row offset
                                    ' here and, in the data branch, also as the index into the
                                    ' per-mode result values.
                                    _item = .GetCellRange(rowCount + row, header)
                                    ' The cooling row is cyan and the heating row is light yellow,
                                    ' the same colours as the no-system layout.
                                    If row = CoolHeatKeys.冷房 Then
                                        _item.StyleNew.BackColor = Color.LightCyan
                                    Else
                                        _item.StyleNew.BackColor = Color.LightYellow
                                    End If

                                    Call borderColor()
                                    If header = actualCapacity_Dialog.BActualCapacityHeaderColumns.冷暖房 Then
                                        ' The cooling or heating label is text resource 11 plus
                                        ' the row offset, so the cooling row reads entry 11 and
                                        ' the heating row reads entry 12.
                                        .Item(rowCount + row, header) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + row)
                                        ' Points _item at the same single cell again after the
                                        ' write. The write itself goes through .Item, not through
                                        ' _item.
                                        _item = .GetCellRange(rowCount + row, header)
                                    Else
                                        ' Every other split column is blanked in both rows, so no
                                        ' calculated value appears in cancel mode.
                                        .Item(rowCount + row, header) = ""
                                    End If
                                Next
                            End If
                        Next
                        ' Moves to the next unit's pair of rows. Dropping this overwrites the same
                        ' two rows for every unit.
                        rowCount += 2
                    Next

                Else
                    ' Starts at the first data row, matching Rows.Fixed, exactly as in the cancel
                    ' branch.
                    rowCount = 4
                    ' The displayed unit number comes from iu.IndexOf, not from the loop position,
                    ' while the unit's rows follow the loop order.
                    For Each iu As IndoorUnit In ts.IndoorUnits
                        For header = actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番 To 18
                            Select Case header
                                Case actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番, actualCapacity_Dialog.BActualCapacityHeaderColumns.冷暖房, actualCapacity_Dialog.BActualCapacityHeaderColumns.室内温湿度条件
                                    .Cols(header).DataType = GetType(String)
                                    .Cols(header).TextAlign = TextAlignEnum.CenterCenter
                                ' These two correction-factor columns get the same right-centre
                                ' alignment as Case Else. Only the two merged piping columns below
                                ' differ.
                                Case actualCapacity_Dialog.BActualCapacityHeaderColumns.温度条件による能力補正係数, actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_補正係数
                                    .Cols(header).TextAlign = TextAlignEnum.RightCenter
                                Case actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差, actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_相当長
                                    ' The merged height-difference and equivalent-length cells are
                                    ' aligned right-top, unlike the other numeric columns, which
                                    ' are right-centre.
                                    .Cols(header).TextAlign = TextAlignEnum.RightTop
                                Case actualCapacity_Dialog.BActualCapacityHeaderColumns.室名_品番
                                    .Cols(header).DataType = GetType(String)
                                    .Cols(header).TextAlign = TextAlignEnum.LeftTop
                                Case Else
                                    .Cols(header).TextAlign = TextAlignEnum.RightCenter
                            End Select

                            'マージ
                            If header = actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.室名_品番 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_相当長 OrElse header = actualCapacity_Dialog.BActualCapacityHeaderColumns.電気ヒータ Then

                                ' This is the unit's two-row range. The value written to it shows
                                ' once for both cooling and heating.
                                _item = .GetCellRange(rowCount, header, rowCount + 1, header)
                                _item.StyleNew.BackColor = Color.White
                                Call borderColor()
                                Select Case header
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.番号_図番
                                        _item.Data = "(" & (iu.IndexOf + 1).ToString & ")" & vbCrLf & iu.DrawingNumber
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.室名_品番
                                        _item.Data = iu.RoomName & vbCrLf & iu.Master.ModelName
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差
                                        ' For units with AHUkitFlg set, every corrected-capacity
                                        ' column shows a centred "-" in place of a number.
                                        If iu.MasterDivision.AHUkitFlg = False Then

                                            ' Elevation is one value per unit, not split into
                                            ' cooling and heating, so it goes in the merged cell.
                                            ' This needs a result entry for iu.Key.
                                            _item.Data = calc.IndoorUnitCalcResult(iu.Key).Elevation.ToString(ConvertFormat("0.0"))

                                        Else
                                            ' Setting alignment on this range's own style
                                            ' overrides the column alignment set above, but only
                                            ' for this cell.
                                            _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                            _item.Data = "-"
                                        End If
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_相当長
                                        If iu.MasterDivision.AHUkitFlg = False Then

                                            ' The merged equivalent-length cell shows only the
                                            ' cooling value of the result, for both rows.
                                            _item.Data = calc.IndoorUnitCalcResult(iu.Key)(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))

                                        Else
                                            _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                            _item.Data = "-"
                                        End If

                                    ' The 電気ヒータ value is read from the unit's Master data, not
                                    ' from calc. It is still shown as "-" for units with AHUkitFlg
                                    ' set.
                                    Case actualCapacity_Dialog.BActualCapacityHeaderColumns.電気ヒータ
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            ' A heater capacity of zero or less leaves the cell
                                            ' empty rather than showing 0.00. The value goes
                                            ' through Decimal before formatting.
                                            If iu.Master.HeaterCapacity > 0 Then _item.Data = CType(iu.Master.HeaterCapacity, Decimal).ToString(ConvertFormat("0.00"))
                                        Else
                                            _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                            _item.Data = "-"
                                        End If
                                End Select

                                ' Added for every merged column, including a 電気ヒータ cell left empty
                                ' when HeaterCapacity is zero or less.
                                .MergedRanges.Add(_item)

                            Else

                                ' Same row-offset rule as in the other branch. The cooling row is
                                ' filled first, then the heating row.
                                For row As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房

                                    ' One cell per row. For the third unit rowCount is 8, so
                                    ' cooling goes to row 8 and heating to row 9.
                                    _item = .GetCellRange(rowCount + row, header)
                                    If row = CoolHeatKeys.冷房 Then
                                        _item.StyleNew.BackColor = Color.LightCyan
                                    Else
                                        _item.StyleNew.BackColor = Color.LightYellow
                                    End If

                                    Call borderColor()
                                    ' Every case below writes through .Item at (rowCount + row,
                                    ' header) or through a new single-cell range. The background
                                    ' set on _item above stays in place.
                                    Select Case header

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.冷暖房
                                            ' Same label rule as above: resource 11 plus the row
                                            ' offset.
                                            .Item(rowCount + row, header) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + row)
                                            ' _item is pointed at the label cell again after the
                                            ' write, as in the cancel branch.
                                            _item = .GetCellRange(rowCount + row, header)

                                        ' RatedCapacity is indexed by the row key, so the cooling
                                        ' row shows the cooling rating and the heating row shows
                                        ' the heating rating. The pattern adds a thousands
                                        ' separator and one decimal.
                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.定格能力
                                            .Item(rowCount + row, header) = _
                                            calc.IndoorUnitCalcResult(iu.Key).RatedCapacity(row).ToString(ConvertFormat("#,##0.0"))

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                                            ' The latent column shows the same rated capacity
                                            ' value as the rated capacity column.
                                            .Item(rowCount + row, header) = _
                                            calc.IndoorUnitCalcResult(iu.Key).RatedCapacity(row).ToString(ConvertFormat("#,##0.0"))

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                                            'v765 冷房のみ、顕熱表示用顕熱は定格能力とは異なる
                                            If row = CoolHeatKeys.冷房 Then
                                                ' This is the only place RatedCapacity_SH is read,
                                                ' and only with the cooling key.
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).RatedCapacity_SH(row).ToString(ConvertFormat("#,##0.0"))
                                            Else
                                                ' A single-cell range, so the centred "-" style
                                                ' applies to this heating cell only, not to the
                                                ' whole column.
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.室内ユニットの補正能力
                                            ' Rated capacities are shown for every unit; the
                                            ' corrected values from here on are replaced by "-"
                                            ' for units with AHUkitFlg set.
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' These per-unit values are what
                                                ' SetAtypeTubingSystem sums into the system's indoor
                                                ' corrected-capacity total. For example, units at
                                                ' 2.80 and 3.60 give 6.40 there.
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).EstimationCapa_kw(row).ToString(ConvertFormat("0.00"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.室内温湿度条件
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' The string is dry bulb, then the degree text and a
                                                ' space, then relative humidity and the percent
                                                ' text. Summer values go to the cooling row and
                                                ' winter values to the heating row. Humidity uses
                                                ' the "0" pattern here, while the system grid prints
                                                ' outdoor humidity with a plain ToString.
                                                Dim tempStr As String

                                                '温度
                                                tempStr = (If(row = CoolHeatKeys.冷房, iu.Temperature.DB.Summer, iu.Temperature.DB.Winter)).ToString(ConvertFormat("0.0"))
                                                tempStr &= _root.TextManager.GetText(TextResourceKeys.度) & " "

                                                '湿度
                                                tempStr &= (If(row = CoolHeatKeys.冷房, iu.Temperature.RH.Summer, iu.Temperature.RH.Winter)).ToString(ConvertFormat("0"))
                                                tempStr &= _root.TextManager.GetText(TextResourceKeys.Percent)

                                                .Item(rowCount + row, header) = tempStr
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        ' The correction factor for the temperature condition,
                                        ' read per row key and shown with one decimal.
                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.温度条件による能力補正係数
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByTemp(row).ToString(ConvertFormat("0.0"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        ' The correction factor for piping length, read per row
                                        ' key. The merged equivalent-length cell beside it shows
                                        ' only the cooling value, but this column has a value in
                                        ' each row.
                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.配管相当長による能力補正係数_補正係数
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                .Item(rowCount + row, header) = calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByLength(row).ToString(ConvertFormat("0.0"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        ' Actual capacity in kW with two decimals. The kcal/h
                                        ' column reads its own ActualCapacity_kcal value rather
                                        ' than converting this one.
                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.実能力_kW
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(row).ToString(ConvertFormat("0.00"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        ' Uses a thousands separator and one decimal, unlike the
                                        ' two-decimal kW column beside it.
                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.実能力_kcal_h
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(row).ToString(ConvertFormat("#,##0.0"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' The latent actual-capacity columns show the same
                                                ' kW and kcal/h values as the total actual-capacity
                                                ' columns.
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(row).ToString(ConvertFormat("0.00"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        ' Reads the same ActualCapacity_kcal value as the total
                                        ' kcal/h column.
                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                .Item(rowCount + row, header) = _
                                                calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(row).ToString(ConvertFormat("#,##0.0"))
                                            Else
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' The sensible actual capacity exists only for
                                                ' cooling. The heating row always shows "-",
                                                ' whatever AHUkitFlg is.
                                                If row = CoolHeatKeys.冷房 Then
                                                    ' ActualCapacity_kw_SH is read only with the cooling
                                                    ' key.
                                                    .Item(rowCount + row, header) = _
                                                    calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw_SH(row).ToString(ConvertFormat("0.00"))
                                                Else
                                                    Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                    bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    bc.Data = "-"
                                                End If
                                            Else
                                                ' For units with AHUkitFlg set, both rows show "-".
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                        Case actualCapacity_Dialog.BActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' Same rule as the kW sensible column: a value only
                                                ' in the cooling row of units without AHUkitFlg.
                                                If row = CoolHeatKeys.冷房 Then
                                                    ' ActualCapacity_kcal_SH is read only with the
                                                    ' cooling key, with a thousands separator and one
                                                    ' decimal.
                                                    .Item(rowCount + row, header) = _
                                                    calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal_SH(row).ToString(ConvertFormat("#,##0.0"))
                                                Else
                                                    Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                    bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    bc.Data = "-"
                                                End If
                                            Else
                                                ' For units with AHUkitFlg set, both rows show "-",
                                                ' as in the kW sensible column.
                                                Dim bc As CellRange = .GetCellRange(rowCount + row, header, rowCount + row, header)
                                                bc.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                bc.Data = "-"
                                            End If

                                    End Select
                                Next
                            End If
                        Next
                        ' Advances to the next unit's two rows, as in the other branch.
                        rowCount += 2
                    Next
                End If
            End If
        End With

        ' This clears only the local reference; the grid itself stays on the form.
        sp = Nothing
        ' Turning Redraw on makes the grid repaint with everything written above.
        actualCapacityOfIndoorUnitC1FlexGrid.Redraw = True

    End Sub
End Class
End Namespace

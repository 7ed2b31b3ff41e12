Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports Belnedex.BaseCollections
Imports C1.Win.C1FlexGrid

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits Form

#Region " Setタイプ ユニット実能力のフレックスグリッド設定メソッド "
    ''' <summary>
    ''' Setタイプ ユニット実能力結果 フレックスグリッドの設定
    ''' </summary>
    ''' <param name="ts">チェックする配管系統オブジェクト</param>
    ''' <param name="calc">実能力計算オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub SetAtypeActualCapacity(ByVal ts As TubingSystem, ByVal calc As CalculationActualCapacity)

        ' Grid layout: four fixed header rows, then two rows per unit, cooling first and heating
        ' second. Outdoor units come before indoor units, each in collection order. Per-unit cells
        ' are addressed as actualCapaRow + k, so the CoolHeatKeys values must keep k inside the
        ' unit's two-row pair.
        With Me.actualCapacityOfIndoorUnitC1FlexGrid
            ' Twenty-three columns give indices 0 to 22. This is why every column loop below runs
            ' its AActualCapacityHeaderColumns counter up to the literal 22, so adding or removing
            ' a column means changing this count and every loop bound together.
            .Cols.Count = 23
            ' Each unit takes two rows. For example, 2 outdoor and 5 indoor units give 4 + (2 + 5)
            ' * 2 = 18 rows.
            .Rows.Count = 4 + If(ts Is Nothing, 2, (ts.OutdoorUnits.Count + ts.IndoorUnits.Count) * 2)
            ' AndAlso stops at the Nothing test, so SetOutdoorUnit is never read when there is no
            ' tubing system. That case keeps only the single placeholder pair counted above.
            If ts IsNot Nothing AndAlso ts.SetOutdoorUnit IsNot Nothing Then
                ' The set outdoor unit is drawn as one more pair ahead of the real outdoor units,
                ' so it needs its own two rows.
                .Rows.Count += 2
            End If
            ' The four top rows are fixed header rows that stay in view while the grid scrolls.
            ' This method writes nothing into them, and all unit data starts at row index 4.
            .Rows.Fixed = 4
            ' With Custom merging, only ranges added to MergedRanges are merged. The two-row cells
            ' below rely on this.
            .AllowMerging = AllowMergingEnum.Custom

            ' The two branches differ in what they fill. This one only shapes an empty grid and
            ' never touches calc, while the Else branch walks the outdoor and indoor units of ts.
            If ts Is Nothing Then
                ' With no tubing system, one blank placeholder pair (rows 4 and 5) is styled so
                ' the grid keeps its cooling and heating look. The loop runs to index 22, the last
                ' of the 23 columns.
                For lc As AActualCapacityHeaderColumns = AActualCapacityHeaderColumns.番号_図番 To 22
                    ' These four columns hold one value per unit, so they span both rows. All
                    ' other columns have separate cooling and heating cells.
                    If lc = AActualCapacityHeaderColumns.番号_図番 OrElse lc = AActualCapacityHeaderColumns.室名_品番 OrElse
                            lc = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse lc = AActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                        ' Rows 4 and 5 are the placeholder pair counted by the If(ts Is Nothing,
                        ' 2, ...) term above. This range covers both rows of column lc and gives
                        ' them the same new white style.
                        _item = .GetCellRange(4, lc, 5, lc)
                        ' Every placeholder cell is set to an empty string, so the pair shows only
                        ' its colour and borders.
                        _item.Data = ""
                        _item.StyleNew.BackColor = Color.White
                        ' borderColor takes no argument. Throughout this method each call comes
                        ' right after _item has been given a new range, and that order is kept
                        ' everywhere below.
                        Call borderColor()
                    Else
                        ' Single-row cells carry the cooling and heating colours: light cyan for
                        ' the cooling row 4 and light yellow for the heating row 5. The unit rows
                        ' below use the same scheme.
                        _item = .GetCellRange(4, lc)
                        _item.Data = ""
                        _item.StyleNew.BackColor = Color.LightCyan
                        Call borderColor()

                        ' The heating cell is held in _item2 and gets its light gray border set
                        ' inline in both directions. borderColor is not called after _item2
                        ' anywhere in this method.
                        _item2 = .GetCellRange(5, lc)
                        _item2.Data = ""
                        _item2.StyleNew.BackColor = Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Both
                    End If
                Next
            Else

                ' In this branch only labels, numbers, names and colours are drawn. No calculated
                ' value is read from calc.
                If ts.OutdoorUnitDivision.ActualCapacityCancel Then
                    'アウトドアユニット

                    Dim actualCapaRow As Integer = 4

                    ' Outdoor units are walked in collection order. actualCapaRow starts at 4 and
                    ' moves on by two after each unit, so the first unit fills rows 4 and 5 and
                    ' the second fills rows 6 and 7.
                    For Each ou As OutdoorUnit In ts.OutdoorUnits
                        ' For each unit the whole column range is visited, so every column gets
                        ' either one merged pair or two single cells for that unit.
                        For lc As AActualCapacityHeaderColumns = AActualCapacityHeaderColumns.番号_図番 To 22
                            ' Column alignment and data type are set again for every outdoor unit,
                            ' always to the same values. The indoor loop in this branch does not
                            ' set them, so with an empty OutdoorUnits collection they are left as
                            ' they were.
                            If lc = AActualCapacityHeaderColumns.番号_図番 Then
                                ' Column-level settings apply to every row of the column, so they
                                ' also cover the indoor rows written below.
                                .Cols(lc).TextAlign = TextAlignEnum.CenterTop
                            ElseIf lc = AActualCapacityHeaderColumns.室名_品番 Then
                                ' Typing the column as String makes the grid hold the model and
                                ' room text written to it as text.
                                .Cols(lc).DataType = GetType(String)
                                .Cols(lc).TextAlign = TextAlignEnum.LeftTop
                            ElseIf lc = AActualCapacityHeaderColumns.冷暖房 OrElse
                                    lc = AActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
                                ' The cooling/heating label column and the air-condition column
                                ' hold label text, so they are typed String and centred both ways.
                                .Cols(lc).DataType = GetType(String)
                                .Cols(lc).TextAlign = TextAlignEnum.CenterCenter
                            End If

                            ' These four columns are joined vertically across the unit's two rows.
                            ' Every other column gets one cell per row, indexed by k below.
                            If lc = AActualCapacityHeaderColumns.番号_図番 OrElse lc = AActualCapacityHeaderColumns.室名_品番 OrElse
                                    lc = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse lc = AActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                                ' actualCapaRow to actualCapaRow + 1 is this unit's pair. For
                                ' example, the second outdoor unit gets rows 6 to 7.
                                _item = .GetCellRange(actualCapaRow, lc, actualCapaRow + 1, lc)
                                _item.StyleNew.BackColor = Color.White
                                Call borderColor()
                                ' For outdoor units only the number and model columns get data.
                                ' The two piping-correction columns stay blank but are still
                                ' styled and merged.
                                If lc = AActualCapacityHeaderColumns.番号_図番 Then
                                    ' Outdoor rows show the drawing number alone, without the
                                    ' bracketed index that indoor rows put above it.
                                    _item.Data = ou.DrawingNumber
                                ElseIf lc = AActualCapacityHeaderColumns.室名_品番 Then
                                    _item.Data = ou.Master.ModelName
                                End If
                                ' Under Custom merging, this MergedRanges entry is what joins the
                                ' two cells. The style and data were set first on the same range
                                ' object.
                                .MergedRanges.Add(_item)
                            Else
                                'SHとLH
                                For k As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                    ' k picks the row within the unit's pair: cooling at
                                    ' actualCapaRow, heating at the row after it.
                                    _item = .GetCellRange(actualCapaRow + k, lc)
                                    ' Cooling rows are light cyan and heating rows light yellow,
                                    ' matching the placeholder colours used when there is no
                                    ' tubing system.
                                    If k = CoolHeatKeys.冷房 Then
                                        _item.StyleNew.BackColor = Color.LightCyan
                                    Else
                                        _item.StyleNew.BackColor = Color.LightYellow
                                    End If
                                    Call borderColor()

                                    ' For outdoor units only the label column and the
                                    ' air-condition column get text. The other per-row cells are
                                    ' coloured and left empty.
                                    If lc = AActualCapacityHeaderColumns.冷暖房 Then
                                        ' The caption offset is 11 + k. The cooling and heating
                                        ' captions must therefore sit at consecutive offsets, in
                                        ' the same order as CoolHeatKeys.
                                        .Item(actualCapaRow + k, lc) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + k)
                                    ElseIf lc = AActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
                                        ' With no air conditions to show, only the degree and
                                        ' percent texts appear, padded with spaces.
                                        Dim ktext As String = "    " & _root.TextManager.GetText(TextResourceKeys.度) & "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                                        ' The same padded text is written on both rows, because it
                                        ' does not depend on k.
                                        .Item(actualCapaRow + k, lc) = ktext
                                    End If
                                Next
                            End If
                        Next
                        ' Every unit uses exactly two rows, which the row count at the top
                        ' assumes.
                        actualCapaRow += 2
                    Next

                    'インドア

                    For Each iu As IndoorUnit In ts.IndoorUnits
                        ' Indoor rows continue from where the outdoor loop left actualCapaRow.
                        ' With two outdoor units, the first indoor unit starts at row 8.
                        For lc As AActualCapacityHeaderColumns = AActualCapacityHeaderColumns.番号_図番 To 22

                            If lc = AActualCapacityHeaderColumns.番号_図番 OrElse lc = AActualCapacityHeaderColumns.室名_品番 OrElse
                                    lc = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse lc = AActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                                ' Each indoor pair is styled white and merged in the same way as
                                ' the outdoor pairs above.
                                _item = .GetCellRange(actualCapaRow, lc, actualCapaRow + 1, lc)
                                _item.StyleNew.BackColor = Color.White
                                Call borderColor()

                                If lc = AActualCapacityHeaderColumns.番号_図番 Then
                                    ' & binds looser than +, so IndexOf is incremented before
                                    ' concatenation. An IndexOf of 0 shows "(1)" above the drawing
                                    ' number.
                                    _item.Data = "(" & iu.IndexOf + 1 & ")" & vbCrLf & iu.DrawingNumber
                                ElseIf lc = AActualCapacityHeaderColumns.室名_品番 Then
                                    ' Room name and model name share the merged cell on two lines.
                                    _item.Data = iu.RoomName & vbCrLf & iu.Master.ModelName
                                End If
                                ' As with outdoor units, the pair is joined only by this
                                ' MergedRanges entry.
                                .MergedRanges.Add(_item)
                            Else
                                'SHとLH
                                For k As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                    ' Per-row indoor cells in this branch follow the outdoor
                                    ' colour scheme and label text, and no calculated value is
                                    ' written to them.
                                    _item = .GetCellRange(actualCapaRow + k, lc)
                                    If k = CoolHeatKeys.冷房 Then
                                        _item.StyleNew.BackColor = Color.LightCyan
                                    Else
                                        _item.StyleNew.BackColor = Color.LightYellow
                                    End If

                                    Call borderColor()

                                    If lc = AActualCapacityHeaderColumns.冷暖房 Then
                                        .Item(actualCapaRow + k, lc) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + k)
                                    ElseIf lc = AActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
                                        Dim ktext As String = "    " & _root.TextManager.GetText(TextResourceKeys.度) & "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                                        .Item(actualCapaRow + k, lc) = ktext
                                    End If
                                Next
                            End If
                        Next
                        ' Without a set outdoor unit, actualCapaRow ends equal to Rows.Count. For
                        ' example, one outdoor and three indoor units end at 4 + (1 + 3) * 2 = 12.
                        actualCapaRow += 2
                    Next
                Else
                    ' Rows start right after the four fixed header rows.
                    Dim actualCapaRow As Integer = 4
                    ' These two flags are the last two arguments of every SetAtype_OutdoorUnit
                    ' call below. They start as True and False and are switched only once, when a
                    ' set unit is drawn.
                    Dim OutdoorUnitDivisionIsNormal As Boolean = True
                    Dim setOuflg As Boolean = False

                    ' This is the case that uses the two extra rows added after Rows.Count was
                    ' first computed.
                    If ts.SetOutdoorUnit IsNot Nothing Then
                        ' A new OutdoorUnit is made here only to carry the SetOutdoorUnit master
                        ' for display. This code does not add it to ts.OutdoorUnits.
                        Dim ou As OutdoorUnit = Me._document.Root.ObjectCreator.CreateOutdoorUnit
                        ' Only Master is assigned here. The created unit keeps whatever the object
                        ' creator gives its other properties.
                        ou.Master = ts.SetOutdoorUnit
                        ' The set unit gets flags True and False, the same values the real outdoor
                        ' units get when there is no set unit. Its pair is rows 4 and 5.
                        Call SetAtype_OutdoorUnit(calc, ts, ou, actualCapaRow, True, False)
                        ' Once the set unit is shown, every real outdoor unit is drawn with
                        ' OutdoorUnitDivisionIsNormal False and setOuflg True. Without a set unit,
                        ' the two flags stay True and False.
                        OutdoorUnitDivisionIsNormal = False
                        ' Advancing here pushes the first real outdoor unit down to rows 6 and 7.
                        actualCapaRow += 2
                        setOuflg = True
                    End If

                    ' SetAtype_OutdoorUnit receives only the start row and fills the pair itself.
                    ' This loop only moves the row on, so the layout expects that method to stay
                    ' within actualCapaRow and actualCapaRow + 1.
                    For Each ou As OutdoorUnit In ts.OutdoorUnits
                        ' Each real outdoor unit's pair follows the set unit's pair when there is
                        ' one.
                        Call SetAtype_OutdoorUnit(calc, ts, ou, actualCapaRow, OutdoorUnitDivisionIsNormal, setOuflg)
                        ' The step of two must match what SetAtype_OutdoorUnit writes, or the next
                        ' outdoor or indoor pair would overwrite its rows.
                        actualCapaRow += 2
                    Next

                    'インドア
                    For Each iu As IndoorUnit In ts.IndoorUnits
                        ' Each column is decided on its own: first whether it is blanked for a
                        ' cancelled system, then which content it gets.
                        For lc As AActualCapacityHeaderColumns = AActualCapacityHeaderColumns.番号_図番 To 22

                            ' The flag is reset to False at the start of every column, so a
                            ' blanked column does not carry over to the next one.
                            Dim isUnitSystemNA As Boolean = False

                            ' When the system cancels actual capacity, the listed columns are
                            ' styled but get no data. Case Else sets the flag back to False, so
                            ' the remaining columns still get their normal content.
                            If ts.IsCancelActualCapacity Then
                                ' Both cases of the Select below overwrite this True, so after the
                                ' Select the flag depends only on lc.
                                isUnitSystemNA = True
                                Select Case lc
                                    ' Unlisted columns, such as the number, room/model and
                                    ' cooling/heating label columns, fall to Case Else and are
                                    ' still filled even when the system cancels actual capacity.
                                    Case AActualCapacityHeaderColumns.定格能力,
                                            AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱,
                                            AActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱,
                                            AActualCapacityHeaderColumns.機種による能力補正係数,
                                            AActualCapacityHeaderColumns.空気条件による能力補正_空気条件,
                                            AActualCapacityHeaderColumns.空気条件による能力補正_補正係数,
                                            AActualCapacityHeaderColumns.配管相当長による能力補正_高低差,
                                            AActualCapacityHeaderColumns.配管相当長による能力補正_相当長,
                                            AActualCapacityHeaderColumns.配管相当長による能力補正_補正係数,
                                            AActualCapacityHeaderColumns.着霜_除霜による補正係数,
                                            AActualCapacityHeaderColumns.補正能力_kW,
                                            AActualCapacityHeaderColumns.補正能力_kcal_h,
                                            AActualCapacityHeaderColumns.室内外補正能力比による補正係数,
                                            AActualCapacityHeaderColumns.実能力_kW,
                                            AActualCapacityHeaderColumns.実能力_kcal_h,
                                            AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱,
                                            AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱,
                                            AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱,
                                            AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱,
                                            AActualCapacityHeaderColumns.電気ヒータ
                                        isUnitSystemNA = True

                                    Case Else
                                        isUnitSystemNA = False
                                End Select
                            End If

                            ' Only colour and merging are applied here, and the cells stay empty.
                            If isUnitSystemNA Then
                                ' Even with no data, the four merged columns still have their pair
                                ' joined, so the row layout matches that of filled units.
                                If lc = AActualCapacityHeaderColumns.番号_図番 OrElse lc = AActualCapacityHeaderColumns.室名_品番 OrElse
                                        lc = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse lc = AActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                                    _item = .GetCellRange(actualCapaRow, lc, actualCapaRow + 1, lc)
                                    _item.StyleNew.BackColor = Color.White
                                    Call borderColor()
                                    .MergedRanges.Add(_item)
                                Else
                                    ' The two single cells are styled one after the other through
                                    ' _item, each followed by its own borderColor call.
                                    _item = .GetCellRange(actualCapaRow, lc)
                                    _item.StyleNew.BackColor = Color.LightCyan
                                    Call borderColor()

                                    ' The heating cell reuses _item, so the cooling range is no
                                    ' longer held once this line runs.
                                    _item = .GetCellRange(actualCapaRow + 1, lc)
                                    _item.StyleNew.BackColor = Color.LightYellow
                                    Call borderColor()
                                End If
                            Else
                                'インドア情報
                                If lc = AActualCapacityHeaderColumns.番号_図番 OrElse lc = AActualCapacityHeaderColumns.室名_品番 OrElse
                                        lc = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse lc = AActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                                    ' The merged pair gets its white style before the Select
                                    ' writes its content.
                                    _item = .GetCellRange(actualCapaRow, lc, actualCapaRow + 1, lc)
                                    _item.StyleNew.BackColor = Color.White
                                    Call borderColor()
                                    Select Case lc
                                        Case AActualCapacityHeaderColumns.番号_図番
                                            ' This uses the same bracketed index and
                                            ' drawing-number text as the cancelled-outdoor branch,
                                            ' so indoor numbering looks the same in both.
                                            _item.Data = "(" & iu.IndexOf + 1 & ")" & vbCrLf & iu.DrawingNumber
                                        Case AActualCapacityHeaderColumns.室名_品番
                                            _item.Data = iu.RoomName & vbCrLf & iu.Master.ModelName
                                        Case AActualCapacityHeaderColumns.配管相当長による能力補正_高低差
                                            ' AHU kit units get a centred dash instead of piping
                                            ' values. The same rule repeats in every correction
                                            ' and capacity column below.
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' Elevation is a single value per indoor unit,
                                                ' written once into the merged pair.
                                                _item.Data = calc.IndoorUnitCalcResult(iu.Key).Elevation.ToString(ConvertFormat("0.0"))
                                            Else
                                                ' TextAlign is set on the range's own new style, so
                                                ' only this merged pair is centred, not the whole
                                                ' column.
                                                _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                _item.Data = "-"
                                            End If
                                        Case AActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                                            If iu.MasterDivision.AHUkitFlg = False Then
                                                ' The equivalent length is one value per indoor
                                                ' unit, written into the merged pair. The cooling
                                                ' length is shown and covers the heating row as
                                                ' well.
                                                _item.Data = calc.IndoorUnitCalcResult(iu.Key).Length(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                                            Else
                                                _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                _item.Data = "-"
                                            End If
                                    End Select
                                    ' The pair is merged whether it holds a value or a dash.
                                    .MergedRanges.Add(_item)
                                Else
                                    'SHとLH
                                    For k As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                        ' k is 冷房 or 暖房 and picks the row, actualCapaRow + k,
                                        ' inside the unit's pair.
                                        _item = .GetCellRange(actualCapaRow + k, lc)
                                        If k = CoolHeatKeys.冷房 Then
                                            _item.StyleNew.BackColor = Color.LightCyan
                                        Else
                                            _item.StyleNew.BackColor = Color.LightYellow
                                        End If
                                        Call borderColor()

                                        Select Case lc
                                            Case AActualCapacityHeaderColumns.冷暖房
                                                .Item(actualCapaRow + k, lc) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + k)
                                            ' This column has no AHU kit check, so calc must hold
                                            ' an IndoorUnitCalcResult for every indoor unit's Key
                                            ' here. RatedCapacity is indexed by k, so each row
                                            ' shows its own cooling or heating rating.
                                            Case AActualCapacityHeaderColumns.定格能力
                                                .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).RatedCapacity(k).ToString(ConvertFormat("#,##0.0"))
                                            Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                                                ' The same rated capacity is shown both here and in
                                                ' the 定格能力 column.
                                                .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).RatedCapacity(k).ToString(ConvertFormat("#,##0.0"))
                                            Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                                                ' Sensible heat is given for cooling only. The
                                                ' heating cell gets a centred dash instead.
                                                If k = CoolHeatKeys.冷房 Then
                                                    ' RatedCapacity_SH is read only with k = 冷房, so its
                                                    ' heating entry is never shown here.
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).RatedCapacity_SH(k).ToString(ConvertFormat("#,##0.0"))
                                                Else
                                                    ' Start and end are the same cell, so the centred
                                                    ' style and the dash touch only this cell.
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' Air-condition text is built from the indoor unit's
                                            ' own temperature settings, not from calc.
                                            Case AActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' DB and RH use the summer values on the cooling row
                                                    ' and the winter values on the heating row. For
                                                    ' example, DB 27 and RH 47 give "27.0", the degree
                                                    ' text, a space, "47", then the percent text.
                                                    Dim txt As String = (If(k = CoolHeatKeys.冷房, iu.Temperature.DB.Summer, iu.Temperature.DB.Winter)).ToString(ConvertFormat("0.0"))
                                                    ' The degree text follows the DB number directly
                                                    ' with no space. The single space comes after it,
                                                    ' before the RH number.
                                                    txt &= _root.TextManager.GetText(TextResourceKeys.度)
                                                    txt &= " "
                                                    txt &= (If(k = CoolHeatKeys.冷房, iu.Temperature.RH.Summer, iu.Temperature.RH.Winter)).ToString(ConvertFormat("0"))
                                                    txt &= _root.TextManager.GetText(TextResourceKeys.Percent)
                                                    ' The built string is written whole into this row's
                                                    ' cell.
                                                    .Item(actualCapaRow + k, lc) = txt
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            Case AActualCapacityHeaderColumns.空気条件による能力補正_補正係数
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' Coefficients use a fixed "0.00" format rather than
                                                    ' ConvertFormat, so 0.956 shows as "0.96".
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByTemp(k).ToString("0.00")
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' This coefficient is given per row, while the
                                            ' elevation and equivalent length beside it are each
                                            ' one merged value for the unit.
                                            Case AActualCapacityHeaderColumns.配管相当長による能力補正_補正係数
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' Like the other coefficients, the fixed "0.00"
                                                    ' pattern gives two decimals, so 0.9 shows as
                                                    ' "0.90".
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByLength(k).ToString("0.00")
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' Corrected capacity in kW goes through ConvertFormat
                                            ' with "#,##0.00", while the kcal/h column below uses
                                            ' a fixed pattern.
                                            Case AActualCapacityHeaderColumns.補正能力_kW
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).EstimationCapa_kw(k).ToString(ConvertFormat("#,##0.00"))
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            Case AActualCapacityHeaderColumns.補正能力_kcal_h
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' kcal/h is shown as a whole number with the current
                                                    ' culture's group separator. For example, 4300.4
                                                    ' shows as "4,300".
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).EstimationCapa_kcal(k).ToString("#,##0")
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' The indoor/outdoor capacity ratio coefficient is
                                            ' read for this unit's key and row and formatted like
                                            ' the other coefficients.
                                            Case AActualCapacityHeaderColumns.室内外補正能力比による補正係数
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByInOut(k).ToString("0.00")
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' Actual capacity is written on both rows, cooling and
                                            ' heating, for units that are not AHU kits.
                                            Case AActualCapacityHeaderColumns.実能力_kW
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(k).ToString(ConvertFormat("#,##0.00"))
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            Case AActualCapacityHeaderColumns.実能力_kcal_h
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(k).ToString("#,##0")
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' The latent-heat actual capacity columns repeat
                                            ' ActualCapacity_kw and ActualCapacity_kcal, the same
                                            ' values as the plain actual capacity columns.
                                            Case AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(k).ToString(ConvertFormat("#,##0.00"))
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            Case AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(k).ToString("#,##0")
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            Case AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                                                ' The AHU kit check comes before the cooling check,
                                                ' so AHU kit units get a dash on both rows.
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' Sensible-heat capacity is likewise shown only on
                                                    ' the cooling row.
                                                    If k = CoolHeatKeys.冷房 Then
                                                        ' ActualCapacity_kw_SH is read only for the cooling
                                                        ' row.
                                                        .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw_SH(k).ToString(ConvertFormat("#,##0.00"))
                                                    Else
                                                        Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                        nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                        nullCellRange.Data = "-"
                                                    End If
                                                Else
                                                    ' Here both rows get a dash, while units that are
                                                    ' not AHU kits get one only on the heating row.
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            ' The kcal/h sensible column mirrors the kW one: a
                                            ' value on the cooling row, a dash on the heating row,
                                            ' and dashes on both rows for AHU kit units.
                                            Case AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    If k = CoolHeatKeys.冷房 Then
                                                        .Item(actualCapaRow + k, lc) = calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal_SH(k).ToString("#,##0")
                                                    Else
                                                        Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                        nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                        nullCellRange.Data = "-"
                                                    End If
                                                Else
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If
                                            Case AActualCapacityHeaderColumns.電気ヒータ
                                                ' The test below uses And, which evaluates both
                                                ' sides, so HeaterCapacity is read on the cooling
                                                ' row too, even though only the heating row can
                                                ' pass.
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' The heater value appears only on the heating row,
                                                    ' and only when the capacity is above zero.
                                                    ' Otherwise the cell stays empty with no dash,
                                                    ' unlike the AHU kit case.
                                                    If k = CoolHeatKeys.暖房 And iu.Master.HeaterCapacity > 0 Then
                                                        ' The heater capacity comes from the unit master,
                                                        ' not from calc, and is formatted with ConvertFormat
                                                        ' and "0.00".
                                                        .Item(actualCapaRow + k, lc) = iu.Master.HeaterCapacity.ToString(ConvertFormat("0.00"))
                                                    End If
                                                Else
                                                    ' AHU kit units get a dash on both rows of the
                                                    ' heater column, while units that are not AHU kits
                                                    ' leave the cooling cell empty.
                                                    Dim nullCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(actualCapaRow + k, lc, actualCapaRow + k, lc)
                                                    nullCellRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    nullCellRange.Data = "-"
                                                End If

                                        End Select

                                    Next
                                End If
                            End If
                        Next
                        ' Each indoor unit moves on two rows, matching the row count set at the
                        ' top.
                        actualCapaRow += 2
                    Next

                End If
            End If
        End With
        ' Drawing is turned on only after every cell has been filled.
        Me.actualCapacityOfIndoorUnitC1FlexGrid.Redraw = True
    End Sub
#End Region

End Class
End Namespace

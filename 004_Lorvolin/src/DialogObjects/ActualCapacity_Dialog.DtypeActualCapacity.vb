' Fills the dialog's indoor-unit actual capacity grid from a tubing system and its capacity
' calculation. Four fixed header rows sit on top, and each unit below them gets one cooling row
' and one heating row. One of three layouts is chosen. With no tubing system, blank placeholder
' rows are drawn. When the actual capacity calculation was cancelled, labels and unit names are
' shown without figures. Otherwise full results are shown. In the full layout, outdoor-unit rows
' are passed to SetDtype_OutdoorUnit, starting with a unit built for the set outdoor master when
' there is one. Indoor-unit rows are filled here from calc, using each unit's key. Cells are
' styled through the shared _item field followed by borderColor(), and Redraw is switched back on
' at the end.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1List

Imports Lorvolin.DocumentObjects
Imports Lorvolin.SelectObjects
Imports Lorvolin.PpgGlobalModule

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only ts is checked for Nothing. In the full layout calc is read with no null check and must
    ''' hold an IndoorUnitCalcResult entry for each indoor unit key.
    ''' </summary>
    Private Sub SetDtypeActualCapacity(ByVal ts As TubingSystem, ByVal calc As CalculationActualCapacity)
        With Me.actualCapacityOfIndoorUnitC1FlexGrid

            ' The column loops below use the DActualCapacityHeaderColumns values from 番号_図番
            ' through 実能力_kcal_h_顕熱表示用_顕熱 directly as column indices, so those values have to stay
            ' below this count of twenty.
            .Cols.Count = 20    'ヘッダ分追加
            ' Four fixed header rows, plus a cooling and a heating row for each outdoor and indoor
            ' unit. For example, 1 outdoor and 3 indoor units give 4 + (1 + 3) * 2 = 12 rows.
            ' With no tubing system, only the header rows and the blank first pair are made.
            Dim rowCnt As Integer = 4 + 2
            If Not ts Is Nothing Then
                rowCnt = 4 + (ts.OutdoorUnits.Count + ts.IndoorUnits.Count) * 2
                ' A set outdoor unit adds one more pair, which the full layout draws first. For
                ' example, 1 outdoor unit, 3 indoor units and a set unit give 12 + 2 = 14 rows.
                If Not ts.SetOutdoorUnit Is Nothing Then rowCnt += 2
            End If
            .Rows.Count = rowCnt
            ' Rows 0 to 3 are fixed headers, so data starts at row 4, which is why every row
            ' counter below begins at 4.
            .Rows.Fixed = 4     'ヘッダの行数

            ' With Custom merging, only ranges added to MergedRanges are shown joined. A range
            ' taken with GetCellRange alone can span two rows for styling and data, but stays as
            ' separate cells.
            .AllowMerging = AllowMergingEnum.Custom

            ' With no tubing system, rows 4 and 5 get empty placeholders. Single-value columns are
            ' white over both rows; the other columns are cyan in row 4 and yellow in row 5.
            If ts Is Nothing Then   'ヘッダーだけ作る
                Dim columnsIndex As DActualCapacityHeaderColumns
                For columnsIndex = DActualCapacityHeaderColumns.番号_図番 To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                    If columnsIndex = DActualCapacityHeaderColumns.番号_図番 OrElse columnsIndex = DActualCapacityHeaderColumns.室名_品番 OrElse
                        columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                        '縦長にマージした
                        _item = .GetCellRange(4, columnsIndex, 5, columnsIndex)
                        _item.Data = ""
                        _item.StyleNew.BackColor = System.Drawing.Color.White
                        ' _item is a shared field reassigned for every cell, and borderColor() is
                        ' called right after each assignment while _item still holds the range
                        ' just styled, so keep that order when adding cells.
                        borderColor()
                    Else
                        'セルマージなし
                        _item = .GetCellRange(4, columnsIndex)
                        _item.Data = ""
                        _item.StyleNew.BackColor = System.Drawing.Color.LightCyan
                        borderColor()
                        ' The yellow placeholder row uses the separate _item2 field and sets its
                        ' light gray border on both directions here rather than through
                        ' borderColor().
                        _item2 = .GetCellRange(5, columnsIndex)
                        _item2.Data = ""
                        _item2.StyleNew.BackColor = System.Drawing.Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Both
                    End If
                Next

            ElseIf ts.IsCancelActualCapacity = True Then
                '実能力をキャンセルした場合

                Dim rowIndex As Integer = 4
                ' Cancelled layout: each unit still gets its pair of rows with labels, numbers and
                ' names, but no calculated figures are written.
                For Each ou As OutdoorUnit In ts.OutdoorUnits
                    '室外ユニットの数だけまわる（シングルの場合は１回）
                    Dim columnsIndex As DActualCapacityHeaderColumns
                    For columnsIndex = DActualCapacityHeaderColumns.番号_図番 To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        ' These settings apply to whole columns, so repeating them for each
                        ' outdoor unit just reapplies the same type and alignment.
                        Select Case columnsIndex
                            Case DActualCapacityHeaderColumns.冷暖房, DActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                                .Cols(columnsIndex).DataType = GetType(String)
                                .Cols(columnsIndex).TextAlign = TextAlignEnum.CenterCenter
                            Case DActualCapacityHeaderColumns.番号_図番
                                'フォントは固定、行も統一して必要ない。
                                .Cols(columnsIndex).TextAlign = TextAlignEnum.CenterTop
                            Case DActualCapacityHeaderColumns.室名_品番
                                .Cols(columnsIndex).DataType = GetType(String)
                                .Cols(columnsIndex).TextAlign = TextAlignEnum.LeftTop
                        End Select

                        ' The number, name, height difference and equivalent length columns carry
                        ' one value per unit. Their range spans both rows of the pair and is
                        ' registered in MergedRanges; every other column gets separate cooling and
                        ' heating cells.
                        If columnsIndex = DActualCapacityHeaderColumns.番号_図番 OrElse columnsIndex = DActualCapacityHeaderColumns.室名_品番 OrElse
                            columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                            '縦長にマージした
                            _item = .GetCellRange(rowIndex, columnsIndex, rowIndex + 1, columnsIndex)
                            _item.StyleNew.BackColor = System.Drawing.Color.White
                            borderColor()
                            If columnsIndex = DActualCapacityHeaderColumns.番号_図番 Then
                                _item.Data = ou.DrawingNumber
                            ElseIf columnsIndex = DActualCapacityHeaderColumns.室名_品番 Then
                                _item.Data = ou.Master.ModelName
                            End If
                            .MergedRanges.Add(_item)

                        Else
                            ' The cooling/heating key is added to rowIndex as the offset inside
                            ' the pair. Cooling lands on the first row (cyan) and heating on the
                            ' second (yellow), matching the explicit rowIndexAC and rowIndexAC + 1
                            ' used in the full layout.
                            For index As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                'セルマージなし
                                _item = .GetCellRange(rowIndex + index, columnsIndex)
                                If index = CoolHeatKeys.冷房 Then
                                    _item.StyleNew.BackColor = System.Drawing.Color.LightCyan
                                Else
                                    _item.StyleNew.BackColor = System.Drawing.Color.LightYellow
                                End If
                                borderColor()

                                If columnsIndex = DActualCapacityHeaderColumns.冷暖房 Then
                                    ' 11 + index reads consecutive entries of the result-check
                                    ' text resource: one label for the cooling row and the next
                                    ' for the heating row.
                                    .SetData(rowIndex + index, columnsIndex, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + index))

                                ElseIf columnsIndex = DActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
                                    '機種によって11～38.7℃（気温）とか、25～50％（RH）など記載されているが、当ソフトは「度」と「％」の単位をつけるのみ。
                                    Dim cellText As String = "    " & _root.TextManager.GetText(TextResourceKeys.度) & "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                                    .SetData(rowIndex + index, columnsIndex, cellText)
                                End If
                            Next
                        End If
                    Next

                    ' Each unit consumes exactly two rows, which is what the row count at the top
                    ' reserves for it.
                    rowIndex += 2
                Next

                ' Indoor units continue from the same rowIndex, directly below the last outdoor
                ' pair.
                For Each iu As IndoorUnit In ts.IndoorUnits
                    '室内ユニットの数だけまわる
                    'ふろく：室外ユニットとの違いは、改行くらい。
                    Dim columnsIndex As DActualCapacityHeaderColumns
                    For columnsIndex = DActualCapacityHeaderColumns.番号_図番 To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱

                        If columnsIndex = DActualCapacityHeaderColumns.番号_図番 OrElse columnsIndex = DActualCapacityHeaderColumns.室名_品番 OrElse
                            columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                            '縦長にマージした
                            _item = .GetCellRange(rowIndex, columnsIndex, rowIndex + 1, columnsIndex)
                            _item.StyleNew.BackColor = System.Drawing.Color.White
                            borderColor()
                            If columnsIndex = DActualCapacityHeaderColumns.番号_図番 Then
                                ' The number cell shows the one-based position above the drawing
                                ' number. An indoor unit whose IndexOf is 0 shows "(1)" on the
                                ' first line.
                                _item.Data = "(" & (iu.IndexOf + 1).ToString & ")" & vbNewLine &
                                             iu.DrawingNumber
                            ElseIf columnsIndex = DActualCapacityHeaderColumns.室名_品番 Then
                                _item.Data = iu.RoomName & vbNewLine &
                                             iu.Master.ModelName
                            End If
                            .MergedRanges.Add(_item)

                        Else
                            For index As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                'セルマージなし
                                _item = .GetCellRange(rowIndex + index, columnsIndex)
                                If index = CoolHeatKeys.冷房 Then
                                    _item.StyleNew.BackColor = System.Drawing.Color.LightCyan
                                Else
                                    _item.StyleNew.BackColor = System.Drawing.Color.LightYellow
                                End If
                                borderColor()

                                If columnsIndex = DActualCapacityHeaderColumns.冷暖房 Then
                                    .SetData(rowIndex + index, columnsIndex, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + index))

                                ElseIf columnsIndex = DActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
                                    '機種によって11～38.7℃（気温）とか、25～50％（RH）など記載されているが、当ソフトは「度」と「％」の単位をつけるのみ。
                                    Dim cellText As String = "    " & _root.TextManager.GetText(TextResourceKeys.度) & "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                                    .SetData(rowIndex + index, columnsIndex, cellText)
                                End If
                            Next
                        End If
                    Next

                    rowIndex += 2
                Next

            Else
                '----------------
                'ここからふつーん

                Dim rowIndexAC As Integer = 4
                ' Despite its name, indoorUnitIndex counts outdoor-unit rows and is bumped before
                ' every SetDtype_OutdoorUnit call. With a set outdoor unit, that unit gets 1 and
                ' the real outdoor units get 2, 3 and so on. Without one, the real units start at
                ' 1.
                Dim indoorUnitIndex As Integer = 0
                ' isNextIndex stays True and isSetOU stays False unless a set outdoor unit is
                ' drawn. In that case the real outdoor units are passed False and True instead.
                Dim isNextIndex As Boolean = True
                Dim isSetOU As Boolean = False

                If Not ts.SetOutdoorUnit Is Nothing Then
                    indoorUnitIndex += 1
                    ' The set outdoor unit is known only as a master, so a fresh OutdoorUnit is
                    ' made through the document's object creator and given that master just to
                    ' draw its row. Nothing here adds it to ts.OutdoorUnits.
                    Dim _newSetOU As OutdoorUnit = _document.Root.ObjectCreator.CreateOutdoorUnit()
                    _newSetOU.Master = ts.SetOutdoorUnit
                    ' It takes the first data pair, rows 4 and 5. True is passed as its own
                    ' next-index flag and False as the set-unit flag.
                    SetDtype_OutdoorUnit(calc, ts, _newSetOU, rowIndexAC, True, indoorUnitIndex, False)
                    isNextIndex = False
                    rowIndexAC += 2
                    isSetOU = True
                End If

                ' Real outdoor units follow the set unit, if any, each taking the next pair of
                ' rows.
                For Each ou As OutdoorUnit In ts.OutdoorUnits
                    '室外ユニットの数だけまわる（シングルの場合は１回）
                    indoorUnitIndex += 1
                    SetDtype_OutdoorUnit(calc, ts, ou, rowIndexAC, isNextIndex, indoorUnitIndex, isSetOU)
                    rowIndexAC += 2
                Next

                ' Indoor rows start after every outdoor pair. For example, a set unit plus one
                ' outdoor unit occupy rows 4 to 7, so the first indoor unit starts at row 8.
                For Each iu As IndoorUnit In ts.IndoorUnits
                    '室内ユニットの数だけまわる
                    Dim columnsIndex As DActualCapacityHeaderColumns
                    For columnsIndex = DActualCapacityHeaderColumns.番号_図番 To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        'マージする？
                        Dim isMerge As Boolean = False

                        '中間キャンセル時はマージする
                        If ts.IsCancelActualCapacity Then
                            isMerge = True
                            Select Case columnsIndex
                                Case DActualCapacityHeaderColumns.定格能力,
                                     DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱,
                                     DActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱,
                                     DActualCapacityHeaderColumns.空気条件による能力補正_空気条件,
                                     DActualCapacityHeaderColumns.空気条件による能力補正_補正係数,
                                     DActualCapacityHeaderColumns.空気条件による能力補正_補正能力,
                                     DActualCapacityHeaderColumns.配管相当長による能力補正_高低差,
                                     DActualCapacityHeaderColumns.配管相当長による能力補正_相当長,
                                     DActualCapacityHeaderColumns.配管相当長による能力補正_補正係数,
                                     DActualCapacityHeaderColumns.着霜_除霜による補正係数,
                                     DActualCapacityHeaderColumns.電気ヒータ,
                                     DActualCapacityHeaderColumns.実能力_kW,
                                     DActualCapacityHeaderColumns.実能力_kcal_h,
                                     DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱,
                                     DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱,
                                     DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱,
                                     DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                                    ' --> ここで処理しているもの
                                Case Else
                                    isMerge = False
                            End Select
                        End If

                        If isMerge Then
                            If columnsIndex = DActualCapacityHeaderColumns.番号_図番 OrElse columnsIndex = DActualCapacityHeaderColumns.室名_品番 OrElse
                                columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                                '縦長にマージした
                                _item = .GetCellRange(rowIndexAC, columnsIndex, rowIndexAC + 1, columnsIndex)
                                _item.StyleNew.BackColor = System.Drawing.Color.White
                                borderColor()
                                .MergedRanges.Add(_item)

                            Else
                                'セルマージなし
                                _item = .GetCellRange(rowIndexAC, columnsIndex)
                                _item.StyleNew.BackColor = System.Drawing.Color.LightCyan
                                borderColor()
                                _item = .GetCellRange(rowIndexAC + 1, columnsIndex)
                                _item.StyleNew.BackColor = System.Drawing.Color.LightYellow
                                borderColor()

                            End If
                        Else
                            If columnsIndex = DActualCapacityHeaderColumns.番号_図番 OrElse columnsIndex = DActualCapacityHeaderColumns.室名_品番 OrElse
                                columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                                '縦長にマージした
                                _item = .GetCellRange(rowIndexAC, columnsIndex, rowIndexAC + 1, columnsIndex)
                                _item.StyleNew.BackColor = System.Drawing.Color.White
                                borderColor()
                                Select Case columnsIndex
                                    Case DActualCapacityHeaderColumns.番号_図番
                                        _item.Data = "(" & (iu.IndexOf + 1).ToString & ")" & vbNewLine &
                                                     iu.DrawingNumber
                                    Case DActualCapacityHeaderColumns.室名_品番
                                        _item.Data = iu.RoomName & vbNewLine &
                                                        iu.Master.ModelName
                                    Case DActualCapacityHeaderColumns.配管相当長による能力補正_高低差
                                        ' For AHUkitFlg units the merged cell shows a centred "-"
                                        ' and the calculation result is not read.
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            ' Elevation is one value per unit, shown once across
                                            ' the merged pair with the "0.0" pattern passed
                                            ' through ConvertFormat.
                                            _item.Data = calc.IndoorUnitCalcResult(iu.Key).Elevation.ToString(ConvertFormat("0.0"))
                                        Else
                                            _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                            _item.Data = "-"
                                        End If
                                    Case DActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            ' The equivalent length is read through the result's
                                            ' indexer with the cooling key only, so the merged
                                            ' cell shows a single value for both rows.
                                            _item.Data = (calc.IndoorUnitCalcResult(iu.Key)(CoolHeatKeys.冷房)).ToString(ConvertFormat("0.0"))
                                        Else
                                            _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                            _item.Data = "-"
                                        End If
                                End Select
                                .MergedRanges.Add(_item)

                            Else
                                For index As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                    'セルマージなし
                                    _item = .GetCellRange(rowIndexAC + index, columnsIndex)
                                    If index = CoolHeatKeys.冷房 Then
                                        _item.StyleNew.BackColor = System.Drawing.Color.LightCyan
                                    Else
                                        _item.StyleNew.BackColor = System.Drawing.Color.LightYellow
                                    End If
                                    borderColor()

                                    ' 計算結果と異なるもの（海外の冷房専用時の暖房）を処理
                                    If (_root.ApplicationMode = Root.ApplicationModeKeys.海外版) AndAlso
                                        (ts.OutdoorUnitDivision.CoolOnly) AndAlso
                                            (index = CoolHeatKeys.暖房) AndAlso
                                            (columnsIndex <> DActualCapacityHeaderColumns.冷暖房) Then
                                        Continue For
                                    End If

                                    ' The Select Case has only a Case Else, so the column is
                                    ' chosen by the ElseIf chain inside it.
                                    Select Case columnsIndex

                                        Case Else
                                            If columnsIndex = DActualCapacityHeaderColumns.冷暖房 Then
                                                .SetData(rowIndexAC + index, columnsIndex, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + index))

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.定格能力 Then
                                                ' Both rows read RatedCapacity with the
                                                ' cooling/heating key as index and format it with
                                                ' the grouped one-decimal pattern through
                                                ' ConvertFormat.
                                                .SetData(rowIndexAC + index, columnsIndex, (calc.IndoorUnitCalcResult(iu.Key).RatedCapacity(index)).ToString(ConvertFormat("#,##0.0")))
                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
                                                .SetData(rowIndexAC + index, columnsIndex, (calc.IndoorUnitCalcResult(iu.Key) _
                                                            .RatedCapacity(index)).ToString(ConvertFormat("#,##0.0")))
                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 Then
                                                ' Sensible heat figures are written only on the
                                                ' cooling row; the heating cell of this column gets
                                                ' a centred "-".
                                                If index = CoolHeatKeys.冷房 Then
                                                    .SetData(rowIndexAC + index, columnsIndex, (calc.IndoorUnitCalcResult(iu.Key).RatedCapacity_SH(index)).ToString(ConvertFormat("#,##0.0")))
                                                Else
                                                    ' A one-cell range is taken so that its own style
                                                    ' can centre the "-" without changing the alignment
                                                    ' of the whole column.
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If
                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then

                                                ' Summer values fill the cooling row and winter
                                                ' values the heating row. With DB 27 and RH 47 the
                                                ' cell reads "27.0", then the degree text, a space,
                                                ' "47" and the percent text.
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    Dim cellText As String
                                                    '機種によって27℃(DB)とか15%(RH)とか繰り返し記載されているが、当ソフトは未入力
                                                    If index = CoolHeatKeys.冷房 Then
                                                        cellText = iu.Temperature.DB.Summer.ToString(ConvertFormat("0.0"))
                                                        cellText += _root.TextManager.GetText(TextResourceKeys.度) & " "
                                                        cellText += iu.Temperature.RH.Summer.ToString(ConvertFormat("0"))
                                                        cellText += _root.TextManager.GetText(TextResourceKeys.Percent)

                                                    Else
                                                        cellText = iu.Temperature.DB.Winter.ToString(ConvertFormat("0.0"))
                                                        cellText += _root.TextManager.GetText(TextResourceKeys.度) & " "
                                                        cellText += iu.Temperature.RH.Winter.ToString(ConvertFormat("0"))
                                                        cellText += _root.TextManager.GetText(TextResourceKeys.Percent)
                                                    End If
                                                    .SetData(rowIndexAC + index, columnsIndex, cellText)
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If
                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.空気条件による能力補正_補正係数 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' Correction factors use the fixed "0.00" pattern
                                                    ' directly, without ConvertFormat, unlike the
                                                    ' capacity and temperature columns. A factor of 0.9
                                                    ' shows as "0.90".
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByTemp(index).ToString("0.00"))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If
                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.空気条件による能力補正_補正能力 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' The corrected capacity uses the same plain "0.00"
                                                    ' pattern, read per cooling/heating key from
                                                    ' RevisionCapacity.
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).RevisionCapacity(index).ToString("0.00"))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If
                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.配管相当長による能力補正_補正係数 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' The pipe-length factor is read per cooling/heating
                                                    ' key, unlike the merged equivalent length cell,
                                                    ' which shows only the cooling value.
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).CapaEstimationByLength(index).ToString("0.00"))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.電気ヒータ Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' Heater capacity appears only on the heating row
                                                    ' and only when it is above zero. Cooling rows and
                                                    ' zero-capacity heating rows stay empty rather than
                                                    ' showing "-".
                                                    If index = CoolHeatKeys.暖房 And iu.Master.HeaterCapacity > 0 Then
                                                        .SetData(rowIndexAC + index, columnsIndex, iu.Master.HeaterCapacity.ToString(ConvertFormat("0.00")))
                                                    End If
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.実能力_kW Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' kW figures use a grouped two-decimal pattern
                                                    ' passed through ConvertFormat, while the kcal/h
                                                    ' columns below use a fixed pattern.
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(index).ToString(ConvertFormat("#,##0.00")))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.実能力_kcal_h Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' kcal/h values are shown as grouped whole numbers
                                                    ' without ConvertFormat. For example, 12345.6 shows
                                                    ' as "12,346".
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(index).ToString("#,##0"))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(index).ToString(ConvertFormat("#,##0.00")))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(index).ToString("#,##0"))
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' As with rated capacity, the sensible kW value is
                                                    ' written only on the cooling row, and the heating
                                                    ' row gets a centred "-".
                                                    If index = CoolHeatKeys.冷房 Then
                                                        .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw_SH(index).ToString(ConvertFormat("#,##0.00")))
                                                    Else
                                                        Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                        cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                        cr.Data = "-"
                                                    End If
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If

                                            ElseIf columnsIndex = DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱 Then
                                                If iu.MasterDivision.AHUkitFlg = False Then
                                                    ' The sensible kcal/h column follows the same rule:
                                                    ' a cooling value in whole grouped numbers, and a
                                                    ' centred "-" on the heating row.
                                                    If index = CoolHeatKeys.冷房 Then
                                                        .SetData(rowIndexAC + index, columnsIndex, calc.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal_SH(index).ToString("#,##0"))
                                                    Else
                                                        Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                        cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                        cr.Data = "-"
                                                    End If
                                                Else
                                                    Dim cr As CellRange = .GetCellRange(rowIndexAC + index, columnsIndex, rowIndexAC + index, columnsIndex)
                                                    cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                                    cr.Data = "-"
                                                End If
                                            End If
                                    End Select
                                Next
                            End If
                        End If
                    Next

                    ' Moves to the next indoor unit's pair, keeping the two-rows-per-unit layout
                    ' that the row count assumed.
                    rowIndexAC += 2
                Next
            End If
        End With
        ' Redraw is turned on once, after every cell is set, so the grid repaints with the
        ' finished layout.
        Me.actualCapacityOfIndoorUnitC1FlexGrid.Redraw = True
    End Sub

End Class
End Namespace

' Fills the indoor-unit actual capacity grid for one tubing system. It sizes the grid first. With
' no system it paints one blank placeholder row pair. Otherwise it runs two calculations on the
' system and writes a two-row block for the set outdoor unit when one exists, then for each
' outdoor unit, then for each indoor unit, and last a totals block. Within each block the rows are
' keyed by CoolHeatKeys. The local row cursor ri moves down two rows per block. The class fields
' _item, _item2 and _count are reused as scratch across all blocks, and _root and _document supply
' text resources and object creation.
Imports C1.Win.C1FlexGrid
Imports Lorvolin.DocumentObjects
Imports PpgGlobalModule
Imports Talvato.CalculationObjects.Const

Namespace DialogObjects

Partial Friend Class actualCapacity_Dialog
  Inherits Form

#Region "設定値　室内機"
  ''' <summary>
  ''' Builds the whole grid layout and content from ts in one pass. Passing Nothing is allowed and
  ''' yields only the header area plus an empty two-row placeholder. The method ends by turning
  ''' Redraw on, so painting resumes only after every cell has been written.
  ''' </summary>
  Private Sub SetEtypeActualCapacity(ByVal ts As TubingSystem)
    ' The unit counts stay zero when ts is Nothing, so the row arithmetic below still gives a
    ' valid grid size.
    Dim OutdoorCount As Integer = 0
    Dim indoorCount As Integer = 0
    If ts IsNot Nothing Then
      OutdoorCount = ts.OutdoorUnits.Count
      indoorCount = ts.IndoorUnits.Count
    End If
    ' All sizing and styling in this block targets the one grid, so the C1FlexGrid merge, style
    ' and indexer calls below act on that control.
    With Me.actualCapacityOfIndoorUnitC1FlexGrid
      .Cols.Count = 19
      ' Reserves 4 header rows, two rows per outdoor and indoor unit, and two for the totals. For
      ' example, 1 outdoor and 3 indoor units give 4 + 8 + 2 = 14 rows: rows 4–5 outdoor, 6–11
      ' indoor and 12–13 totals. The set outdoor unit's pair is not counted here and is added
      ' later.
      .Rows.Count = 4 + (OutdoorCount + indoorCount) * 2 + 2  '室内機の台数分
      ' Three fixed columns and four fixed rows keep the header and the identity columns in place
      ' while scrolling, and data always starts at row 4.
      .Cols.Fixed = 3
      .Rows.Fixed = 4
      ' Custom merging means only the ranges explicitly added to MergedRanges are shown merged, so
      ' each block must register its own ranges.
      .AllowMerging = AllowMergingEnum.Custom

      If ts Is Nothing Then
        ' The loop steps one by one through every column enum value from 番号_図番 to 実能力_顕熱表示用_顕熱, so
        ' it depends on that enum being contiguous in column order.
        For index As EActualCapacityHeaderColumns = EActualCapacityHeaderColumns.番号_図番 To EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
          Select Case index
            ' These columns get a single white cell spanning both placeholder rows, 4 and 5. All
            ' other columns get two separate cells, LightCyan on top and LightYellow below,
            ' matching the two-row pattern used for real data.
            Case EActualCapacityHeaderColumns.番号_図番, EActualCapacityHeaderColumns.室名_品番, EActualCapacityHeaderColumns.室内外接続容量比, EActualCapacityHeaderColumns.着霜_除霜による補正係数,
                 EActualCapacityHeaderColumns.配管相当長による補正_高低差, EActualCapacityHeaderColumns.配管相当長による補正_相当長, EActualCapacityHeaderColumns.配管相当長による補正_補正係数,
                 EActualCapacityHeaderColumns.室内機配分比率, EActualCapacityHeaderColumns.室内機補正能力
              _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(4, index, 5, index)
              _item.Data = ""
              _item.StyleNew.BackColor = Color.White
              Call borderColor()
            ' In the Nothing case the lower cell is kept in _item2 and gets its border set
            ' directly here instead of through borderColor.
            Case Else
              _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(4, index)
              _item.Data = ""
              _item.StyleNew.BackColor = Color.LightCyan
              Call borderColor()
              _item2 = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(5, index)
              _item2.Data = ""
              _item2.StyleNew.BackColor = Color.LightYellow
              _item2.StyleNew.Border.Color = Color.LightGray
              _item2.StyleNew.Border.Direction = BorderDirEnum.Both
          End Select
        Next index
      Else
        ' The first calculation uses the ハイブリッド exception mode restricted to EnergyTypes.PAC. Its
        ' result is passed as the third argument of the second, full calculation. Only the second
        ' result, c, is read by the display code that follows.
        Dim ce As CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.ハイブリッド, EnergyTypes.PAC, Nothing)
        Dim c As CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, ce)
        ' ri always points at the first row of the block being written. It starts at 4, the first
        ' non-fixed row.
        Dim ri As Integer = 4
        Dim isOUnit As Boolean = False
        ' When the system has a set outdoor unit, an extra two-row block is inserted before the
        ' per-unit outdoor rows, and isOUnit later indents the per-unit model names beneath it.
        If ts.SetOutdoorUnit IsNot Nothing Then
          isOUnit = True
          '室外機追加
          With Me.actualCapacityOfIndoorUnitC1FlexGrid.Rows
            ' Adds the two rows that the size computed earlier did not include for this extra
            ' block.
            .Count += 2
          End With
          ' A fresh outdoor unit object is created and given the set unit as its Master only so
          ' its Key can be looked up in the calculation results; it is not added to
          ' ts.OutdoorUnits here.
          Dim dummyOUnit As OutdoorUnit = _document.Root.ObjectCreator.CreateOutdoorUnit()
          dummyOUnit.Master = ts.SetOutdoorUnit
          ' When no per-unit result exists under that key, every value column below falls back to
          ' TotalOutdoorUnitResult.
          Dim hasOUnitResult As Boolean = c.OutdoorUnitCalcResults.ContainsKey(dummyOUnit.Key)
          '室外機行の表示
          For index As EActualCapacityHeaderColumns = EActualCapacityHeaderColumns.番号_図番 To EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
            ' Column DataType and TextAlign apply to the whole column, indoor rows included. When
            ' the system has outdoor units, the outdoor loop below sets these column properties
            ' again, and the last setting wins.
            Select Case index
              Case EActualCapacityHeaderColumns.番号_図番, EActualCapacityHeaderColumns.室名_品番, EActualCapacityHeaderColumns.冷暖房, EActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).DataType = GetType(String)
                If index = EActualCapacityHeaderColumns.室名_品番 Then
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.LeftTop
                ElseIf index = EActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Or index = EActualCapacityHeaderColumns.冷暖房 Then
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.CenterCenter
                Else
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.CenterTop
                End If
              Case EActualCapacityHeaderColumns.室内外接続容量比
                Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).DataType = GetType(String)
                Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.CenterTop
              Case EActualCapacityHeaderColumns.定格能力, EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱, EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱,
                   EActualCapacityHeaderColumns.補正能力, EActualCapacityHeaderColumns.着霜_除霜による補正係数
                Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.RightCenter
            End Select

            ' Identity columns become one merged cell spanning both rows of the block. The listed
            ' value columns instead get one cell per CoolHeatKeys row. All remaining columns get a
            ' blank merged white cell.
            Select Case index
              Case EActualCapacityHeaderColumns.番号_図番, EActualCapacityHeaderColumns.室名_品番, EActualCapacityHeaderColumns.室内外接続容量比
                '室外機2段目+室内機
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index)
                _item.StyleNew.BackColor = Color.White
                Call borderColor()
                If index = EActualCapacityHeaderColumns.室名_品番 Then
                  _item.Data = dummyOUnit.Master.ModelName
                ElseIf index = EActualCapacityHeaderColumns.室内外接続容量比 Then
                  ' The system's default indexer for the 冷房 key gives the connection ratio, shown
                  ' with one decimal, for example 1.234 becomes "1.2".
                  _item.Data = ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                End If
                Me.actualCapacityOfIndoorUnitC1FlexGrid.MergedRanges.Add(_item)
              Case EActualCapacityHeaderColumns.冷暖房, EActualCapacityHeaderColumns.定格能力, EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱,
                  EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱, EActualCapacityHeaderColumns.空気条件による能力補正_空気条件, EActualCapacityHeaderColumns.補正能力, EActualCapacityHeaderColumns.着霜_除霜による補正係数
                '室外機1段目
                For e As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                  _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index)
                  If e = CoolHeatKeys.冷房 Then
                    _item.StyleNew.BackColor = Color.LightCyan
                  Else
                    _item.StyleNew.BackColor = Color.LightYellow
                  End If
                  Call borderColor()

                  Select Case index
                    Case EActualCapacityHeaderColumns.冷暖房
                      ' The label comes from the text resources at offset 11 + e, so each of the
                      ' two rows gets its own label. The indoor and totals blocks use the same
                      ' scheme.
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + e)
                    Case EActualCapacityHeaderColumns.定格能力
                      If hasOUnitResult = True Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(dummyOUnit.Key).RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      Else
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.TotalOutdoorUnitResult.RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      End If
                    ' The 潜熱 display column repeats the plain rated capacity. Outdoor rows have no
                    ' separate sensible value, so the 顕熱 column shows a centred "-".
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                      If hasOUnitResult = True Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(dummyOUnit.Key).RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      Else
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.TotalOutdoorUnitResult.RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      End If
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                      With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                        .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                        .Data = "-"
                      End With
                    Case EActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                      ' The air condition text joins the dry-bulb temperature with one decimal,
                      ' the 度 resource text and a space, then the relative humidity with no
                      ' decimals and the Percent resource text. Summer values go to the 冷房 row and
                      ' Winter values to the 暖房 row.
                      Dim c1 As Double = If(e = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                      Dim s As String = c1.ToString(ConvertFormat("0.0"))
                      s &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                      c1 = If(e = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                      s &= c1.ToString(ConvertFormat("0"))
                      s &= _root.TextManager.GetText(TextResourceKeys.Percent)
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = s
                    Case EActualCapacityHeaderColumns.補正能力
                      If hasOUnitResult = True Then
                        ' The corrected capacity uses TempCapacity2 and two decimals, for example
                        ' 12.345 becomes "12.35" under normal rounding. The other capacity columns
                        ' use one decimal.
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(dummyOUnit.Key).TempCapacity2(e).ToString(ConvertFormat("0.00"))
                      Else
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.TotalOutdoorUnitResult.TempCapacity2(e).ToString(ConvertFormat("0.00"))
                      End If
                    Case EActualCapacityHeaderColumns.着霜_除霜による補正係数
                      ' For the set outdoor unit the frost/defrost factor is always blank, unlike
                      ' per-unit outdoor rows, which can show it.
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = ""
                  End Select
                Next e
              Case Else
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index)
                _item.StyleNew.BackColor = Color.White
                Call borderColor()
            End Select
            ' For columns handled by the e loop, _item at this point is the last single cell
            ' written, the 暖房 row, so that one-cell range is what gets registered.
            Me.actualCapacityOfIndoorUnitC1FlexGrid.MergedRanges.Add(_item)
          Next index
          ' Moves the cursor past the set unit's two rows, so the per-unit outdoor blocks start
          ' right after it.
          ri += 2
        End If

        ' _count counts units within the current loop and is reset again before the indoor loop,
        ' where the value 1 marks the first indoor unit.
        _count = 0
        '室外機
        For Each u As OutdoorUnit In ts.OutdoorUnits
          _count += 1
          Dim OUnitCount As Integer = ts.OutdoorUnits.Count
          ' Per-unit lookup: if this outdoor unit's key has no entry in the results, its value
          ' cells show the system total instead.
          Dim hasOUnitResult As Boolean = c.OutdoorUnitCalcResults.ContainsKey(u.Key)
          For index As EActualCapacityHeaderColumns = EActualCapacityHeaderColumns.番号_図番 To EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
            Select Case index
              Case EActualCapacityHeaderColumns.番号_図番, EActualCapacityHeaderColumns.室名_品番, EActualCapacityHeaderColumns.冷暖房, EActualCapacityHeaderColumns.室内外接続容量比,
                   EActualCapacityHeaderColumns.空気条件による能力補正_空気条件, EActualCapacityHeaderColumns.空気条件による能力補正_補正比, EActualCapacityHeaderColumns.配管相当長による補正_高低差,
                   EActualCapacityHeaderColumns.配管相当長による補正_相当長, EActualCapacityHeaderColumns.配管相当長による補正_補正係数
                ' The same alignment rules as the set unit block, extended to the air condition
                ' ratio and piping correction columns. Any column not listed is right-centred.
                Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).DataType = GetType(String)
                If index = EActualCapacityHeaderColumns.室名_品番 Then
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.LeftTop
                ElseIf index = EActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Or index = EActualCapacityHeaderColumns.冷暖房 Or index = EActualCapacityHeaderColumns.空気条件による能力補正_補正比 Or
                    index = EActualCapacityHeaderColumns.配管相当長による補正_補正係数 Then
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.CenterCenter
                ElseIf index = EActualCapacityHeaderColumns.配管相当長による補正_高低差 Or index = EActualCapacityHeaderColumns.配管相当長による補正_相当長 Then
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.RightTop
                Else
                  Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.CenterTop
                End If
              Case Else
                Me.actualCapacityOfIndoorUnitC1FlexGrid.Cols(index).TextAlign = TextAlignEnum.RightCenter
            End Select
            Select Case index
              Case EActualCapacityHeaderColumns.冷暖房, EActualCapacityHeaderColumns.定格能力, EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱,
                  EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱, EActualCapacityHeaderColumns.空気条件による能力補正_空気条件, EActualCapacityHeaderColumns.補正能力, EActualCapacityHeaderColumns.着霜_除霜による補正係数
                For e As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                  _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index)
                  If e = CoolHeatKeys.冷房 Then
                    _item.StyleNew.BackColor = Color.LightCyan
                  Else
                    _item.StyleNew.BackColor = Color.LightYellow
                  End If
                  Call borderColor()

                  Select Case index
                    Case EActualCapacityHeaderColumns.冷暖房
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + e)
                    Case EActualCapacityHeaderColumns.定格能力
                      If hasOUnitResult = True Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(u.Key).RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      Else
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.TotalOutdoorUnitResult.RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      End If
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                      If hasOUnitResult = True Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(u.Key).RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      Else
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.TotalOutdoorUnitResult.RatedCapacity(e).ToString(ConvertFormat("0.0"))
                      End If
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                      With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                        .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                        .Data = "-"
                      End With
                    Case EActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                      Dim c1 As Double = If(e = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                      Dim s As String = c1.ToString(ConvertFormat("0.0"))
                      s &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                      c1 = If(e = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                      s &= c1.ToString(ConvertFormat("0"))
                      s &= _root.TextManager.GetText(TextResourceKeys.Percent)
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = s
                    Case EActualCapacityHeaderColumns.補正能力
                      If hasOUnitResult = True Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(u.Key).TempCapacity2(e).ToString(ConvertFormat("0.00"))
                      Else
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.TotalOutdoorUnitResult.TempCapacity2(e).ToString(ConvertFormat("0.00"))
                      End If
                    ' The frost/defrost factor is shown only when a per-unit result exists, only
                    ' on the 暖房 row, and only when the model text matches a mode-specific pattern.
                    ' In 国内 mode that pattern is any first character, a hyphen, then "E"; in 海外版
                    ' mode it is any character, a hyphen, any two characters, then "M". Otherwise
                    ' nothing is written to that cell.
                    Case EActualCapacityHeaderColumns.着霜_除霜による補正係数
                      If hasOUnitResult = True Then
                        Select Case _root.ApplicationMode
                          Case Root.ApplicationModeKeys.国内
                            If System.Text.RegularExpressions.Regex.IsMatch(u.Master.Text, "^.-E") AndAlso e = CoolHeatKeys.暖房 Then
                              Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(u.Key).CapaEstimationByFrostDefrost(e).ToString(ConvertFormat("0.00"))
                            End If
                          Case Root.ApplicationModeKeys.海外版
                            If System.Text.RegularExpressions.Regex.IsMatch(u.Master.Text, "^.-..M") AndAlso e = CoolHeatKeys.暖房 Then
                              Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.OutdoorUnitCalcResult(u.Key).CapaEstimationByFrostDefrost(e).ToString(ConvertFormat("0.00"))
                            End If
                        End Select
                      End If
                  End Select
                Next e
              ' Drawing number and model name get a merged cell spanning the unit's two rows.
              Case EActualCapacityHeaderColumns.番号_図番, EActualCapacityHeaderColumns.室名_品番
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index)
                _item.StyleNew.BackColor = Color.White
                Call borderColor()
                If index = 0 Then
                  _item.Data = u.DrawingNumber
                ElseIf index = EActualCapacityHeaderColumns.室名_品番 Then
                  ' With a set outdoor unit block above, two leading spaces are added to each
                  ' per-unit model name, which indents it under that block's name.
                  If isOUnit = True Then
                    _item.Data = "  " & u.Master.ModelName
                  Else
                    _item.Data = u.Master.ModelName
                  End If
                End If
              Case Else
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index)
                _item.StyleNew.BackColor = Color.White
                Call borderColor()

            End Select
            Me.actualCapacityOfIndoorUnitC1FlexGrid.MergedRanges.Add(_item)    '4行目の文字が消える
            Me.actualCapacityOfIndoorUnitC1FlexGrid.MergedRanges.Add(_item2)
          Next index
          ' Each outdoor unit uses exactly two rows, which matches the OutdoorCount * 2 reserved
          ' in the grid size.
          ri += 2
        Next u

        '室内機
        _count = 0
        For Each ind As IndoorUnit In ts.IndoorUnits
          _count += 1
          ' ic, the number of indoor units, sets the height of the connection ratio cell that
          ' spans the whole indoor section.
          Dim ic As Integer = ts.IndoorUnits.Count
          For index As EActualCapacityHeaderColumns = EActualCapacityHeaderColumns.番号_図番 To EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
            Select Case index
              Case EActualCapacityHeaderColumns.番号_図番, EActualCapacityHeaderColumns.室名_品番, EActualCapacityHeaderColumns.室内外接続容量比, EActualCapacityHeaderColumns.着霜_除霜による補正係数,
                  EActualCapacityHeaderColumns.配管相当長による補正_相当長, EActualCapacityHeaderColumns.配管相当長による補正_高低差
                ' Only the first indoor unit creates the connection ratio range, from ri down to
                ' ri + ic * 2 - 1. For example, with ri = 6 and 3 units it covers rows 6 to 11.
                ' Later units do not build a new range for this column.
                If index = EActualCapacityHeaderColumns.室内外接続容量比 Then
                  If _count = 1 Then
                    _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + (ic * 2) - 1, index)
                    _item.Data = ""
                  End If
                Else
                  _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index)
                End If
                _item.StyleNew.BackColor = Color.White
                Call borderColor()
                Select Case index
                  Case EActualCapacityHeaderColumns.番号_図番
                    ' In VB, + binds tighter than &, so IndexOf + 1 is added before concatenation.
                    ' IndexOf 0 gives "(1)", then a line break, then the drawing number.
                    _item.Data = "(" & ind.IndexOf + 1 & ")" & ControlChars.CrLf & ind.DrawingNumber
                  Case EActualCapacityHeaderColumns.室名_品番
                    _item.Data = ind.RoomName & ControlChars.CrLf & ind.Master.ModelName
                  Case EActualCapacityHeaderColumns.配管相当長による補正_高低差
                    ' Units whose MasterDivision has AHUkitFlg set show a centred "-" in every
                    ' calculated column instead of a value from the results.
                    If ind.MasterDivision.AHUkitFlg = False Then
                      _item.Data = c.IndoorUnitCalcResult(ind.Key).Elevation.ToString(ConvertFormat("0.0"))
                    Else
                      _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                      _item.Data = "-"
                    End If
                  Case EActualCapacityHeaderColumns.配管相当長による補正_相当長
                    If ind.MasterDivision.AHUkitFlg = False Then
                      ' The equivalent length column reads the 冷房 entry of the result's default
                      ' indexer for both rows, since this cell is merged across the pair.
                      _item.Data = c.IndoorUnitCalcResult(ind.Key)(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                    Else
                      _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                      _item.Data = "-"
                    End If
                End Select
                Me.actualCapacityOfIndoorUnitC1FlexGrid.MergedRanges.Add(_item)

              Case Else
                For e As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                  ' Indoor value cells use the local sCr0 and set their light grey borders
                  ' directly, so these single cells are never added to MergedRanges and do not
                  ' disturb _item.
                  Dim sCr0 As CellRange = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index)
                  If e = CoolHeatKeys.冷房 Then
                    sCr0.StyleNew.BackColor = Color.LightCyan
                  Else
                    sCr0.StyleNew.BackColor = Color.LightYellow
                  End If
                  sCr0.StyleNew.Border.Color = Color.LightGray
                  sCr0.StyleNew.Border.Direction = BorderDirEnum.Both
                  Select Case index
                    Case EActualCapacityHeaderColumns.冷暖房
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + e)

                    Case EActualCapacityHeaderColumns.定格能力
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).RatedCapacity(e).ToString(ConvertFormat("0.0"))

                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                      Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).RatedCapacity(e).ToString(ConvertFormat("0.0"))

                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                      '冷房時のみ表示
                      If e = CoolHeatKeys.冷房 Then
                        ' Rated sensible capacity is shown only on the 冷房 row; the 暖房 row always
                        ' shows "-".
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).RatedCapacity_SH(e).ToString(ConvertFormat("0.0"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Dim c1 As Double = If(e = CoolHeatKeys.冷房, ind.Temperature.DB.Summer, ind.Temperature.DB.Winter)
                        Dim s As String = c1.ToString(ConvertFormat("0.0"))
                        s &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                        c1 = If(e = CoolHeatKeys.冷房, ind.Temperature.RH.Summer, ind.Temperature.RH.Winter)
                        s &= c1.ToString(ConvertFormat("0"))
                        s &= _root.TextManager.GetText(TextResourceKeys.Percent)
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = s
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.空気条件による能力補正_補正比
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).CapaEstimationByTemp(e).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.補正能力
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).TempNouryoku(e).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.配管相当長による補正_補正係数
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).CapaEstimationByLength(e).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.室内機配分比率
                      If ind.MasterDivision.AHUkitFlg = False Then
                        ' The distribution ratio is multiplied by 100 before formatting, so a
                        ' stored 0.25 is shown as "25.00".
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = (Convert.ToDouble(c.IndoorUnitCalcResult(ind.Key).Haibunritu(e)) * 100).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.室内機補正能力
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).TempNouryoku3(e).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    ' The 実能力 and 実能力_顕熱表示用_潜熱 columns both show ActualCapacity_kw. Only the 顕熱
                    ' column, and only on the 冷房 row, shows ActualCapacity_kw_SH.
                    Case EActualCapacityHeaderColumns.実能力
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).ActualCapacity_kw(e).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱
                      If ind.MasterDivision.AHUkitFlg = False Then
                        Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).ActualCapacity_kw(e).ToString(ConvertFormat("0.00"))
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                    Case EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                      If ind.MasterDivision.AHUkitFlg = False Then
                        If e = CoolHeatKeys.冷房 Then
                          Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + e, index) = c.IndoorUnitCalcResult(ind.Key).ActualCapacity_kw_SH(e).ToString(ConvertFormat("0.00"))
                        Else
                          With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                            .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                            .Data = "-"
                          End With
                        End If
                      Else
                        With Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + e, index, ri + e, index)
                          .StyleNew.TextAlign = TextAlignEnum.CenterCenter
                          .Data = "-"
                        End With
                      End If
                  End Select
                Next e
            End Select
          Next index
          ' After the last indoor unit, ri points at the two rows reserved for the totals, the
          ' final "+ 2" in the grid size.
          ri += 2
        Next

        ' The totals block uses row ri for 冷房 and ri + 1 for 暖房, the same colour order as the unit
        ' blocks.
        For index As EActualCapacityHeaderColumns = EActualCapacityHeaderColumns.番号_図番 To EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
          Select Case index
            Case EActualCapacityHeaderColumns.番号_図番
              ' The totals caption spans two rows and two columns, starting at 番号_図番, and takes
              ' its text from message resource 15.
              _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index + 1)
              _item.StyleNew.DataType = GetType(String)
              _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
              _item.StyleNew.BackColor = Color.White
              Call borderColor()
              _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Message, 15)

            Case EActualCapacityHeaderColumns.冷暖房
              ' ct mirrors the e offset of the unit blocks, so the totals rows get the same two
              ' labels at 11 and 12.
              Dim ct As Integer = 0
              For i As Integer = ri To ri + 1
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(i, index)
                _item.StyleNew.DataType = GetType(String)
                _item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                If i = ri Then
                  _item.StyleNew.BackColor = Color.LightCyan
                Else
                  _item.StyleNew.BackColor = Color.LightYellow
                End If
                Call borderColor()
                _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + ct)
                ct += 1
              Next
            Case EActualCapacityHeaderColumns.定格能力
              ' This range spans both rows and ten columns starting at 定格能力, column arithmetic on
              ' the enum. It is styled and merged but given no data, so those cells stay empty in
              ' the totals.
              _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index + 9)
              _item.StyleNew.DataType = GetType(String)
              _item.StyleNew.TextAlign = TextAlignEnum.RightCenter
              Call borderColor()
            Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
              _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index + 1)
              _item.StyleNew.DataType = GetType(String)
              _item.StyleNew.TextAlign = TextAlignEnum.RightCenter
              Call borderColor()
            Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
              _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri, index, ri + 1, index + 1)
              _item.StyleNew.DataType = GetType(String)
              _item.StyleNew.TextAlign = TextAlignEnum.RightCenter
              Call borderColor()
            Case EActualCapacityHeaderColumns.実能力
              ' Sums ActualCapacity_kw over every indoor unit for each key, including units whose
              ' own rows show "-". Decimal addition avoids binary rounding, for example 2.5 + 3.0
              ' is shown as "5.50".
              For ii As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                Dim ja As Decimal = 0.0D
                For Each ind As IndoorUnit In ts.IndoorUnits
                  ja += c.IndoorUnitCalcResult(ind.Key).ActualCapacity_kw(ii)
                Next
                Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + ii, index) = ja.ToString(ConvertFormat("0.00"))
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + ii, index)
                _item.StyleNew.TextAlign = TextAlignEnum.RightCenter
                If ii = CoolHeatKeys.冷房 Then
                  _item.StyleNew.BackColor = Color.LightCyan
                Else
                  _item.StyleNew.BackColor = Color.LightYellow
                End If
                Call borderColor()
              Next
            Case EActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱
              ' The 潜熱 total repeats the same ActualCapacity_kw sum as the 実能力 total, matching how
              ' the indoor rows fill both columns.
              For ii As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                Dim ja As Decimal = 0.0D
                For Each ind As IndoorUnit In ts.IndoorUnits
                  ja += c.IndoorUnitCalcResult(ind.Key).ActualCapacity_kw(ii)
                Next
                Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + ii, index) = ja.ToString(ConvertFormat("0.00"))
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + ii, index)
                _item.StyleNew.TextAlign = TextAlignEnum.RightCenter
                If ii = CoolHeatKeys.冷房 Then
                  _item.StyleNew.BackColor = Color.LightCyan
                Else
                  _item.StyleNew.BackColor = Color.LightYellow
                End If
                Call borderColor()
              Next
            Case EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
              ' The 顕熱 total sums ActualCapacity_kw_SH for both keys, even though indoor rows show
              ' that value only on the 冷房 row.
              For ii As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                Dim ja As Decimal = 0.0D
                For Each ind As IndoorUnit In ts.IndoorUnits
                  ja += c.IndoorUnitCalcResult(ind.Key).ActualCapacity_kw_SH(ii)
                Next
                Me.actualCapacityOfIndoorUnitC1FlexGrid(ri + ii, index) = ja.ToString(ConvertFormat("0.00"))
                _item = Me.actualCapacityOfIndoorUnitC1FlexGrid.GetCellRange(ri + ii, index)
                _item.StyleNew.TextAlign = TextAlignEnum.RightCenter
                If ii = CoolHeatKeys.冷房 Then
                  _item.StyleNew.BackColor = Color.LightCyan
                Else
                  _item.StyleNew.BackColor = Color.LightYellow
                End If
                Call borderColor()
              Next
            ' No cell is set up for 室名_品番 here, so the registration below adds whatever range
            ' _item still holds from the previous column.
            Case EActualCapacityHeaderColumns.室名_品番
          End Select
          Me.actualCapacityOfIndoorUnitC1FlexGrid.MergedRanges.Add(_item)    '4行目の文字が消える
        Next

      End If

    End With
    ' Re-enables painting so the grid repaints once with all the merges and styles applied above.
    Me.actualCapacityOfIndoorUnitC1FlexGrid.Redraw = True
  End Sub
#End Region

End Class

End Namespace

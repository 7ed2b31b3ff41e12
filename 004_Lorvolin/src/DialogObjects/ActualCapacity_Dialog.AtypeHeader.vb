' Builds the column headers of two C1FlexGrid controls: the system information grid and the indoor
' unit actual capacity grid. Each header cell is a merged CellRange whose caption comes from the
' text manager under one resource key and the Spread offset, with "|" in the resource text turned
' into line breaks. The system grid gets 7 columns, or 10 when the given tubing system's outdoor
' unit division is a water heat source. The three extra columns are captioned only in the domestic
' application mode. The indoor grid has 23 columns with a two-level header where some columns sit
' under a shared group caption, and the active document's SHDisplayMode hides one set of capacity
' columns or the other. The class-level _item and _item2 hold the ranges being built, and
' _headerInitialized is set once both grids are done.
Imports Lorvolin.CommonToolBase
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

#Region "メンバー変数"


#End Region

#Region "ヘッダ設定"
    ''' <summary>
    ''' セルのヘッダーを設定する。
    ''' </summary>
    ''' <param name="ts">配管系統(ダイキン室プロット仮対応)</param>
    ''' <remarks></remarks>
    Private Sub SetAtypeHeader(Optional ByVal ts As TubingSystem = Nothing)

        ' Every caption in both grids is looked up with this key pair plus a numeric index; only
        ' the index changes from cell to cell.
        Dim ikey As TextResourceKeys = TextResourceKeys.実能力計算結果確認
        Dim jkey As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread
        ' Becomes True only when the tubing system's outdoor unit division reports a water heat
        ' source; it later decides whether columns 7 to 9 get captions.
        Dim waterHeatsource As Boolean = False

        With Me.systemInformationC1FlexGrid
            ' Clear resets the grid before the column count, fixed rows and merges are rebuilt, so
            ' calling this method again starts from an empty header.
            .Clear()


            ' When ts is Nothing (the default) or has no outdoor unit division, the grid falls
            ' back to the seven standard columns.
            If IsNothing(ts) = False AndAlso IsNothing(ts.OutdoorUnitDivision) = False Then
                If ts.OutdoorUnitDivision.WaterHeatSource Then
                    'ダイキン月間プロット仮対応
                    .Cols.Count = 10
                    waterHeatsource = True
                Else
                    .Cols.Count = 7
                End If
            Else
                .Cols.Count = 7
            End If

            ' Three fixed rows form the header; each header range below spans rows 0 to 2 as one
            ' merged cell.
            .Rows.Fixed = 3

            ' Custom merging merges only the ranges listed in MergedRanges, which is why the list
            ' is cleared before this method adds its own ranges.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .MergedRanges.Clear()
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            ' ヘッダー
            For dwCnt As Integer = ASystemInformationHeaderColumns.冷暖房 To 6
                ' The range covers rows 0 through 2 of this column so the caption fills the full
                ' header height; the loop stops at the literal 6, and columns 7 to 9 are handled
                ' separately below.
                _item = .GetCellRange(0, dwCnt, 2, dwCnt)
                Select Case dwCnt
                    Case ASystemInformationHeaderColumns.冷暖房
                        ' The heating/cooling column gets an empty caption and only a width.
                        _item.Data = ""
                        .Cols(dwCnt).Width = 49
                    Case ASystemInformationHeaderColumns.室内外能力比
                        ' "|" in the resource text marks a line break; replacing it with vbCrLf
                        ' lets the caption wrap inside the three-row header.
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 35).Replace("|", vbCrLf)
                        .Cols(dwCnt).Width = 86
                    Case ASystemInformationHeaderColumns.室外温湿度条件
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 34).Replace("|", vbCrLf)
                        .Cols(dwCnt).Width = 73
                    Case ASystemInformationHeaderColumns.相当長
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 24)
                        .Cols(dwCnt).Width = 106
                    Case ASystemInformationHeaderColumns.室内機補正能力合計
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 37).Replace("|", vbCrLf)
                        .Cols(dwCnt).Width = 86
                    Case ASystemInformationHeaderColumns.室外機補正能力合計
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 38).Replace("|", vbCrLf)
                        .Cols(dwCnt).Width = 86
                    Case ASystemInformationHeaderColumns.室内外機補正能力比
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 39).Replace("|", vbCrLf)
                        .Cols(dwCnt).Width = 86
                End Select
                ' Registers the range as a merged cell so the three header rows show one caption.
                .MergedRanges.Add(_item)
            Next


            ' The extra water heat source columns are captioned only in domestic mode; in any
            ' other mode the grid still has 10 columns when waterHeatsource is True, but columns 7
            ' to 9 get no caption, width or merge here.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                If waterHeatsource Then
                    ' colcnt starts at 7, the first column past the loop's upper bound of 6, and
                    ' is incremented to 8 and then 9; the three columns take resource indices 28,
                    ' 29 and 30 in that order.
                    Dim colcnt As Integer = 7

                    _item = .GetCellRange(0, colcnt, 2, colcnt)
                    .Cols(colcnt).Width = 86
                    _item.Data = _root.TextManager.GetText(ikey, jkey, 28).Replace("|", vbCrLf)
                    .MergedRanges.Add(_item)

                    colcnt += 1

                    _item = .GetCellRange(0, colcnt, 2, colcnt)
                    .Cols(colcnt).Width = 86
                    _item.Data = _root.TextManager.GetText(ikey, jkey, 29).Replace("|", vbCrLf)
                    .MergedRanges.Add(_item)

                    colcnt += 1

                    _item = .GetCellRange(0, colcnt, 2, colcnt)
                    .Cols(colcnt).Width = 86
                    _item.Data = _root.TextManager.GetText(ikey, jkey, 30).Replace("|", vbCrLf)
                    .MergedRanges.Add(_item)
                End If
            End If
        End With


        With Me.actualCapacityOfIndoorUnitC1FlexGrid
            .Clear()
            ' 23 columns give indices 0 to 22, matching the loop bound below; the first three are
            ' fixed so they stay in view when scrolling horizontally.
            .Cols.Count = 23
            .Cols.Fixed = 3
            ' ヘッダー設定
            .Rows.Fixed = 4

            ' As in the system grid, only the ranges added below are merged, so the list is
            ' cleared first.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .MergedRanges.Clear()
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            ' ヘッダー
            For col As Integer = AActualCapacityHeaderColumns.番号_図番 To 22
                ' This first Select sets each column's range shape. Sub-columns of a group get a
                ' range on rows 2 to 3 only, and the first column of each group also builds _item2
                ' on rows 0 to 1 spanning the whole group. Every other column gets one range
                ' covering all four header rows.
                Select Case CType(col, AActualCapacityHeaderColumns)
                    Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱, AActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱, AActualCapacityHeaderColumns.空気条件による能力補正_空気条件, AActualCapacityHeaderColumns.空気条件による能力補正_補正係数, AActualCapacityHeaderColumns.配管相当長による能力補正_高低差, AActualCapacityHeaderColumns.配管相当長による能力補正_相当長, AActualCapacityHeaderColumns.配管相当長による能力補正_補正係数, AActualCapacityHeaderColumns.補正能力_kW, AActualCapacityHeaderColumns.補正能力_kcal_h, AActualCapacityHeaderColumns.実能力_kW, AActualCapacityHeaderColumns.実能力_kcal_h, AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱, AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱, AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱, AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        _item = .GetCellRange(2, col, 3, col)
                        ' Group widths: two columns starting at each of these four columns, three
                        ' starting at 高低差, four starting at 実能力_kW_顕熱表示用_潜熱; for 高低差 at index c,
                        ' the group caption spans c, c+1 and c+2.
                        If CType(col, AActualCapacityHeaderColumns) = AActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Or CType(col, AActualCapacityHeaderColumns) = AActualCapacityHeaderColumns.補正能力_kW Or CType(col, AActualCapacityHeaderColumns) = AActualCapacityHeaderColumns.実能力_kW Or CType(col, AActualCapacityHeaderColumns) = AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
                            _item2 = .GetCellRange(0, col, 1, col + 1)
                        ElseIf CType(col, AActualCapacityHeaderColumns) = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 Then
                            _item2 = .GetCellRange(0, col, 1, col + 2)
                        ElseIf CType(col, AActualCapacityHeaderColumns) = AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱 Then
                            _item2 = .GetCellRange(0, col, 1, col + 3)
                        End If
                    Case Else
                        ' Columns outside any group merge rows 0 to 3 into one caption cell.
                        _item = .GetCellRange(0, col, 3, col)
                End Select

                ' This second Select fills captions and widths; for a group-leading column it also
                ' writes the group caption into the _item2 built above.
                Select Case CType(col, AActualCapacityHeaderColumns)
                    Case AActualCapacityHeaderColumns.番号_図番
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 70).Replace("|", vbCrLf)
                        .Cols(col).Width = 81
                    Case AActualCapacityHeaderColumns.室名_品番
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 41).Replace("|", vbCrLf)
                        .Cols(col).Width = 130
                    Case AActualCapacityHeaderColumns.冷暖房
                        ' The heating/cooling column gets only a width; its merged range is still
                        ' added below with no caption set.
                        .Cols(col).Width = 49
                    Case AActualCapacityHeaderColumns.定格能力
                        ' Joins two resource texts with a line break. The column is hidden in
                        ' SHDisplayMode, where the two 顕熱表示用 rated capacity columns are shown
                        ' instead.
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 42).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 81)
                        .Cols(col).Width = 61
                        ' This method only ever sets Visible to False; it never sets a column back
                        ' to True.
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                        ' The group caption on rows 0 to 1 spans this column and the next; the
                        ' sub-caption joins two texts with no line break.
                        _item2.Data = _root.TextManager.GetText(ikey, jkey, 116)
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 119) + _root.TextManager.GetText(ikey, jkey, 121)
                        .Cols(col).Width = 61
                        ' Shown only in SHDisplayMode, the opposite of the plain 定格能力 column.
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 120) + _root.TextManager.GetText(ikey, jkey, 121)
                        .Cols(col).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.機種による能力補正係数
                        ' Three texts, each on its own line within the four-row header.
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 43).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 44).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 80)
                        .Cols(col).Width = 77
                    Case AActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                        ' Group caption over the air condition column and its correction factor
                        ' column.
                        _item2.Data = _root.TextManager.GetText(ikey, jkey, 96).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 75).Replace("|", vbCrLf)
                        .Cols(col).Width = 73
                    Case AActualCapacityHeaderColumns.空気条件による能力補正_補正係数
                        ' Uses the same indices 76 and 80 as the 配管相当長 correction factor column,
                        ' so both factor columns show the same caption.
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 76).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 80)
                        .Cols(col).Width = 73
                    Case AActualCapacityHeaderColumns.配管相当長による能力補正_高低差
                        ' Two texts are concatenated with no line break between them to form the
                        ' three-column group caption.
                        _item2.Data = _root.TextManager.GetText(ikey, jkey, 51).Replace("|", vbCrLf) + _root.TextManager.GetText(ikey, jkey, 64).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 71).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 83)
                        .Cols(col).Width = 65
                    Case AActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 72).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 83)
                        .Cols(col).Width = 65
                    Case AActualCapacityHeaderColumns.配管相当長による能力補正_補正係数
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 76).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 80)
                        .Cols(col).Width = 65
                    Case AActualCapacityHeaderColumns.着霜_除霜による補正係数
                        ' Two texts, each with "|" line breaks, joined on separate lines.
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 53).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 55).Replace("|", vbCrLf)
                        .Cols(col).Width = 79
                    Case AActualCapacityHeaderColumns.補正能力_kW
                        ' Group caption over the kW and kcal/h corrected capacity columns.
                        _item2.Data = _root.TextManager.GetText(ikey, jkey, 59).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 84)
                        .Cols(col).Width = 64
                    Case AActualCapacityHeaderColumns.補正能力_kcal_h
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 82)
                        .Cols(col).Width = 64
                    Case AActualCapacityHeaderColumns.室内外補正能力比による補正係数
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 61).Replace("|", vbCrLf)
                        .Cols(col).Width = 86
                    Case AActualCapacityHeaderColumns.実能力_kW
                        ' Same group index 62 as the 顕熱表示用 group below, which spans four columns
                        ' instead of two.
                        _item2.Data = _root.TextManager.GetText(ikey, jkey, 62).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 84)
                        .Cols(col).Width = 66
                        ' 実能力 kW and kcal/h are hidden in SHDisplayMode, where the four 顕熱表示用
                        ' actual capacity columns take their place.
                        If _root.ActiveDocument.Properties.SHDisplayMode Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.実能力_kcal_h
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 82)
                        .Cols(col).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                        _item2.Data = _root.TextManager.GetText(ikey, jkey, 62).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 119) + _root.TextManager.GetText(ikey, jkey, 121)
                        .Cols(col).Width = 66
                        ' The four 顕熱表示用 actual capacity columns are shown only in SHDisplayMode,
                        ' each pairing one of indices 119 or 120 with one of 121 or 122.
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 119) + _root.TextManager.GetText(ikey, jkey, 122)
                        .Cols(col).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 120) + _root.TextManager.GetText(ikey, jkey, 121)
                        .Cols(col).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 120) + _root.TextManager.GetText(ikey, jkey, 122)
                        .Cols(col).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then .Cols(col).Visible = False
                    Case AActualCapacityHeaderColumns.電気ヒータ
                        ' The electric heater caption joins a multi-line text with the text at
                        ' index 81, the same second line as the 定格能力 column.
                        _item.Data = _root.TextManager.GetText(ikey, jkey, 63).Replace("|", vbCrLf) + vbCrLf + _root.TextManager.GetText(ikey, jkey, 81)
                        .Cols(col).Width = 64
                End Select
                Select Case CType(col, AActualCapacityHeaderColumns)
                    ' Only group-leading columns add _item2. For every other column _item2 still
                    ' holds the range from the last group column, and adding it there would
                    ' register that range a second time.
                    Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱, AActualCapacityHeaderColumns.空気条件による能力補正_空気条件, AActualCapacityHeaderColumns.配管相当長による能力補正_高低差, AActualCapacityHeaderColumns.補正能力_kW, AActualCapacityHeaderColumns.実能力_kW, AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                        .MergedRanges.Add(_item)
                        .MergedRanges.Add(_item2)
                    Case Else
                        .MergedRanges.Add(_item)
                End Select
            Next
        End With

        ' Marks the headers as built; it is set only after both grids are finished, so it stays
        ' unchanged if an exception stops the setup partway.
        _headerInitialized = True
    End Sub
#End Region

End Class
End Namespace

' Builds the column headers of two C1FlexGrid tables on the actual-capacity dialog, and fills the
' system-information grid for one tubing system. SetCtypeHeader clears both grids and sets their
' column and fixed-row counts. It then writes header text fetched from _root.TextManager, sets
' column widths, registers each header block as a custom merged range and finally sets
' _headerInitialized. SetCtypeTubingSystem gives the system grid two data rows below its three
' fixed rows, colours them and, when a TubingSystem is given, writes its cooling and heating
' values. Both methods reuse the _item and _item2 cell-range fields, and each range is added to
' MergedRanges in the same loop pass that assigns it.
Imports Belnedex
Imports Belnedex.Tools
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

#Region " Fields "

    '== ヘッダー初期設定済フラグ ==

#End Region

#Region " Methods "

    ''' <summary>
    ''' Spread表示用
    ''' </summary>
    ''' <remarks>スプレッドのC形ヘッダー値設定メソッド</remarks>
    Private Sub SetCtypeHeader()
        ' idm selects the dialog's text resource group and id the Spread offset; the numeric third
        ' argument picks a string within them, and a "|" in a fetched string marks a line break
        ' inside the header cell.
        Dim idm As TextResourceKeys = TextResourceKeys.実能力計算結果確認
        Dim id As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread

        '== システム情報グリッド ==
        With systemInformationC1FlexGrid
            ' Clear empties the grid, which is then rebuilt with seven columns whose first three
            ' rows are fixed header rows.
            .Clear()
            .Cols.Count = 7
            .Rows.Fixed = 3

            '== ヘッダーセルマージ ==
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            ' With Custom merging, only ranges listed in MergedRanges are merged, so the list is
            ' emptied before this method adds every header range again.
            .MergedRanges.Clear()

            '== 共通項目 ==
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            ' Each system-information column gets one range over fixed rows 0 through 2, so its
            ' header text fills all three rows; this loop uses ASystemInformationHeaderColumns,
            ' while SetCtypeTubingSystem indexes the same grid with
            ' CSystemInformationHeaderColumns.
            For c As ASystemInformationHeaderColumns = ASystemInformationHeaderColumns.冷暖房 To ASystemInformationHeaderColumns.相当長
                '== マージ範囲確定 ==
                _item = .GetCellRange(0, c, 2, c)

                Select Case c
                    Case ASystemInformationHeaderColumns.冷暖房
                        ' The cooling/heating column has an empty header; its two row labels are
                        ' written into the data rows by SetCtypeTubingSystem.
                        _item.Data = ""
                        .Cols(c).Width = 49

                    Case ASystemInformationHeaderColumns.室内外能力比
                        _item.Data = _root.TextManager.GetText(idm, id, 21).Replace("|", vbNewLine)
                        .Cols(c).Width = 86

                    Case ASystemInformationHeaderColumns.室外温湿度条件
                        _item.Data = _root.TextManager.GetText(idm, id, 34).Replace("|", vbNewLine)
                        .Cols(c).Width = 73

                    Case ASystemInformationHeaderColumns.相当長
                        _item.Data = _root.TextManager.GetText(idm, id, 24).Replace("|", vbNewLine)
                        .Cols(c).Width = 106
                End Select

                ' The range is added after its Data and width are set, making the three-row block
                ' one merged header cell.
                .MergedRanges.Add(_item)
            Next
        End With

        '== 室内機情報グリッド ==
        With actualCapacityOfIndoorUnitC1FlexGrid
            ' msgId selects the Message offset, which supplies most top-level labels, while id
            ' (Spread) supplies the unit strings and the sensible/latent labels.
            Dim msgId As TestResourceOffsetKeys = TestResourceOffsetKeys.Message
            .Clear()
            ' Eighteen columns under four fixed rows: rows 0–1 hold group titles and rows 2–3 hold
            ' sub-column titles.
            .Cols.Count = 18
            .Rows.Fixed = 4

            '== ヘッダーセルマージ ==
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .MergedRanges.Clear()

            '== ヘッダーセット ==
            '== 共通項目 ==
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            For c As CActualCapacityHeaderColumns = CActualCapacityHeaderColumns.番号_図番 To CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                '== マージ範囲確定 ==
                Select Case c
                    ' These nine columns are sub-columns of a group: their own title occupies rows
                    ' 2–3, and a group title spans rows 0–1 across neighbouring columns.
                    Case CActualCapacityHeaderColumns.空気条件による能力補正_空気条件,
                         CActualCapacityHeaderColumns.空気条件による能力補正_補正比,
                         CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱,
                         CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱,
                         CActualCapacityHeaderColumns.配管相当長による補正_高低差,
                         CActualCapacityHeaderColumns.配管相当長による補正_補正係数,
                         CActualCapacityHeaderColumns.配管相当長による補正_相当長,
                         CActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱,
                         CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                        _item = .GetCellRange(2, c, 3, c)
                        ' The group width depends on the first sub-column: the air-condition
                        ' correction group and both 顕熱表示用 groups span two columns (c and c+1), and
                        ' the piping group starting at 高低差 spans three (c to c+2). _item2 is
                        ' recomputed for the other sub-columns too, but only a first sub-column's
                        ' range is added to MergedRanges below.
                        If c = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Or
                            c = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Or
                            c = CActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱 Then
                            _item2 = .GetCellRange(0, c, 1, c + 1)
                        Else
                            _item2 = .GetCellRange(0, c, 1, c + 2)
                        End If
                    Case Else
                        ' Every other column is one block running down all four fixed rows.
                        _item = .GetCellRange(0, c, 3, c)
                End Select

                Select Case c
                    Case CActualCapacityHeaderColumns.番号_図番
                        ' A stored label "A|B" becomes two header lines, A above B.
                        _item.Data = _root.TextManager.GetText(idm, msgId, 0).Replace("|", vbNewLine)
                        .Cols(c).Width = 81

                    Case CActualCapacityHeaderColumns.室名_品番
                        _item.Data = _root.TextManager.GetText(idm, msgId, 1).Replace("|", vbNewLine)
                        .Cols(c).Width = 130

                    Case CActualCapacityHeaderColumns.冷暖房
                        .Cols(c).Width = 49

                    Case CActualCapacityHeaderColumns.定格能力
                        ' The label from the Message offset gets, on its own line, the unit string
                        ' at Spread index 81; 補正能力, 室内機補正能力 and 実能力 use the same index, 室内外接続容量比,
                        ' 補正係数 and 室内機配分比率 use 80, and the two piping-length columns use 83.
                        _item.Data = _root.TextManager.GetText(idm, msgId, 2).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 81)
                        .Cols(c).Width = 61
                        ' SHDisplayMode switches between two column sets kept in the same grid.
                        ' When True, the plain rated and actual columns are hidden and the 顕熱表示用
                        ' pairs shown; when False, the reverse. Column indices therefore stay the
                        ' same in both views.
                        If _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(c).Visible = False  '顕熱ビューで潜熱を表示をしない
                        End If

                    ' The first sub-column of a display pair also sets the group title held in
                    ' _item2 (index 116 for rated, 118 for actual); each sub-title joins index 119
                    ' or 120 with the suffix at index 121.
                    Case CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                        _item2.Data = _root.TextManager.GetText(idm, id, 116)
                        _item.Data = _root.TextManager.GetText(idm, id, 119) & _root.TextManager.GetText(idm, id, 121)
                        .Cols(c).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(c).Visible = False  '通常ビューで顕熱を表示をしない
                        End If

                    Case CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(idm, id, 120) & _root.TextManager.GetText(idm, id, 121)
                        .Cols(c).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(c).Visible = False  '通常ビューで顕熱を表示をしない
                        End If

                    Case CActualCapacityHeaderColumns.室内外接続容量比
                        _item.Data = _root.TextManager.GetText(idm, msgId, 3).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 80)
                        .Cols(c).Width = 73

                    Case CActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                        _item2.Data = _root.TextManager.GetText(idm, msgId, 4).Replace("|", vbNewLine)
                        _item.Data = _root.TextManager.GetText(idm, msgId, 5).Replace("|", vbNewLine)
                        .Cols(c).Width = 73

                    Case CActualCapacityHeaderColumns.空気条件による能力補正_補正比
                        ' Unlike the neighbouring columns, the unit text is appended directly,
                        ' with no line break before it.
                        _item.Data = _root.TextManager.GetText(idm, msgId, 6).Replace("|", vbNewLine) & _root.TextManager.GetText(idm, id, 80).Replace("|", vbNewLine)
                        .Cols(c).Width = 53

                    Case CActualCapacityHeaderColumns.補正能力
                        _item.Data = _root.TextManager.GetText(idm, msgId, 7).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 81)
                        .Cols(c).Width = 73

                    Case CActualCapacityHeaderColumns.配管相当長による補正_高低差
                        _item2.Data = _root.TextManager.GetText(idm, msgId, 8).Replace("|", vbNewLine)
                        ' 高低差 is the first sub-column of the piping group, so it also carries that
                        ' group's three-column title from msgId 8.
                        _item.Data = _root.TextManager.GetText(idm, msgId, 9).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 83)
                        .Cols(c).Width = 55

                    Case CActualCapacityHeaderColumns.配管相当長による補正_相当長
                        _item.Data = _root.TextManager.GetText(idm, msgId, 10).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 83)
                        .Cols(c).Width = 46

                    Case CActualCapacityHeaderColumns.配管相当長による補正_補正係数
                        _item.Data = _root.TextManager.GetText(idm, msgId, 11).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 80)
                        .Cols(c).Width = 65

                    Case CActualCapacityHeaderColumns.室内機配分比率
                        _item.Data = _root.TextManager.GetText(idm, msgId, 12).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 80)
                        .Cols(c).Width = 61

                    Case CActualCapacityHeaderColumns.室内機補正能力
                        _item.Data = _root.TextManager.GetText(idm, msgId, 13).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 81)
                        .Cols(c).Width = 61

                    Case CActualCapacityHeaderColumns.実能力
                        _item.Data = _root.TextManager.GetText(idm, msgId, 14).Replace("|", vbNewLine) & vbNewLine & _root.TextManager.GetText(idm, id, 81)
                        .Cols(c).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(c).Visible = False  '顕熱ビューで潜熱を表示をしない
                        End If

                    Case CActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱
                        _item2.Data = _root.TextManager.GetText(idm, id, 118)
                        _item.Data = _root.TextManager.GetText(idm, id, 119) & _root.TextManager.GetText(idm, id, 121)
                        .Cols(c).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(c).Visible = False  '通常ビューで顕熱を表示をしない
                        End If

                    Case CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(idm, id, 120) & _root.TextManager.GetText(idm, id, 121)
                        .Cols(c).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(c).Visible = False  '通常ビューで顕熱を表示をしない
                        End If
                End Select
                ' These are exactly the four first sub-columns, so each group title is registered
                ' once; every other column adds only its own block.
                If c = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Or
                    c = CActualCapacityHeaderColumns.配管相当長による補正_高低差 Or
                    c = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Or
                    c = CActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱 Then
                    .MergedRanges.Add(_item)
                    .MergedRanges.Add(_item2)
                Else
                    .MergedRanges.Add(_item)
                End If

            Next
        End With

        ' Set only after both grids have been rebuilt.
        _headerInitialized = True
    End Sub

    ''' <summary>
    ''' Spread表示用
    ''' </summary>
    ''' <remarks>C形グリッドにシステム数分、列を追加する</remarks>
    ''' <param name="ts">追加するシステム</param>
    Private Sub SetCtypeTubingSystem(ByVal ts As TubingSystem)
        ' The system grid is set to four columns (SetCtypeHeader sets seven) and five rows; rows 3
        ' and 4 below the three fixed rows are the cooling and heating rows.
        With systemInformationC1FlexGrid
            .Cols.Count = 4
            .Rows.Count = 5
            .Rows.Fixed = 3
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom

            ' _systemCount receives the combo box's zero-based selected index, not a number of
            ' items.
            _systemCount = systemComboBox.SelectedIndex

            ' With no system, the data rows are only laid out and blanked, and in this branch no
            ' range is added to MergedRanges.
            If ts Is Nothing Then
                '== DataBinding ==
                For Index As CSystemInformationHeaderColumns = CSystemInformationHeaderColumns.冷暖房 To CSystemInformationHeaderColumns.相当長
                    '== 能力比と相当長部のセルマージ確定 ==
                    If Index = CSystemInformationHeaderColumns.室内外能力比 OrElse Index = CSystemInformationHeaderColumns.相当長 Then
                        ' The capacity-ratio and equivalent-length cells span both data rows,
                        ' since each shows a single value.
                        _item = .GetCellRange(3, Index, 4, Index)
                        _item.Data = ""
                        _item.StyleNew.BackColor = Color.White
                        ' borderColor is called right after _item is assigned and before _item2 is
                        ' taken, in both branches.
                        borderColor()
                    Else
                        '== セルマージ範囲確定 ==
                        _item = .GetCellRange(3, Index)
                        _item.StyleNew.BackColor = Color.LightCyan
                        borderColor()
                        _item.Data = ""
                        ' The heating-row cell is Yellow here but LightYellow when a system is
                        ' shown.
                        _item2 = .GetCellRange(4, Index)
                        _item2.StyleNew.BackColor = Color.Yellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both
                        _item2.Data = ""
                    End If
                Next

            Else
                '== DataBinding ==
                For Index As CSystemInformationHeaderColumns = CSystemInformationHeaderColumns.冷暖房 To CSystemInformationHeaderColumns.相当長
                    '== 能力比と相当長部のセルマージ確定 ==
                    If Index = CSystemInformationHeaderColumns.室内外能力比 OrElse Index = CSystemInformationHeaderColumns.相当長 Then
                        ' Same layout as the empty branch, but the columns also get their
                        ' alignment and data type, and existing Data is not blanked first.
                        _item = .GetCellRange(3, Index, 4, Index)
                        _item.StyleNew.BackColor = Color.White
                        borderColor()
                        ' The capacity ratio is aligned right-top and the equivalent-length text
                        ' centre-top, both inside the merged two-row cell.
                        If Index = CSystemInformationHeaderColumns.室内外能力比 Then
                            .Cols(Index).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                        Else
                            .Cols(Index).DataType = GetType(String)
                            .Cols(Index).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                        End If
                    Else
                        '== セルマージ範囲確定 ==
                        .Cols(Index).DataType = GetType(String)
                        .Cols(Index).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter '(なぜか左右に寄らず中央寄せ)
                        _item = .GetCellRange(3, Index)
                        _item.StyleNew.BackColor = Color.LightCyan
                        borderColor()
                        _item2 = .GetCellRange(4, Index)
                        _item2.StyleNew.BackColor = Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both
                    End If

                    ' _item is the cooling cell or merged cell, and _item2 the heating cell, both
                    ' taken above for this column; a column without a case keeps its current Data.
                    Select Case Index
                        Case CSystemInformationHeaderColumns.冷暖房
                            ' The cooling/heating column shows the two row labels from Spread
                            ' indices 11 and 12.
                            _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                            _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)

                        Case CSystemInformationHeaderColumns.室内外能力比
                            ' Only the cooling entry of ts is shown, formatted with the pattern
                            ' "0.00" passed through ConvertFormat, in the cell merged over both
                            ' rows.
                            _item.Data = ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00"))

                        Case CSystemInformationHeaderColumns.室外温湿度条件
                            For Key As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                ' Each pass builds one line: the dry-bulb temperature with pattern
                                ' "0.0", the degree text, a space, the humidity with no format,
                                ' then the percent text. Summer values go to row 3 and winter
                                ' values to row 4.
                                Dim condition As String = (If(Key = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)).ToString(ConvertFormat("0.0"))
                                condition &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                                condition &= (If(Key = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)).ToString()
                                condition &= _root.TextManager.GetText(TextResourceKeys.Percent)

                                ' Any key other than 冷房 in the loop range writes the heating cell.
                                If Key = CoolHeatKeys.冷房 Then
                                    _item.Data = condition
                                Else
                                    _item2.Data = condition
                                End If
                            Next

                        Case CSystemInformationHeaderColumns.相当長
                            ' The merged cell shows the Const0314_ text with the system's
                            ' MeasureCoefficient, formatted with "0.0", inserted as its only
                            ' argument.
                            _item.Data = _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, New String() {ts.MeasureCoefficient.ToString(ConvertFormat("0.0"))})

                    End Select

                    '室内外能力比、相当長はセルマージしているため、冷房側の範囲のみ追加
                    If Index = CSystemInformationHeaderColumns.室内外能力比 Or Index = CSystemInformationHeaderColumns.相当長 Then
                        .MergedRanges.Add(_item)
                    Else '冷暖房、室外温湿度条件は冷房側と暖房側の範囲を追加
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

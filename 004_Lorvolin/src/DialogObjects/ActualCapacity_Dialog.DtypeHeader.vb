' Builds the fixed header rows of the actual capacity dialog's two grids: a six-column system
' information grid and a twenty-column grid of results per indoor unit. Every caption is read from
' the text manager with one pair of resource keys and a numeric offset per caption, and any "|" in
' the text becomes a line break. Each header cell is a merged range held in the form fields _item
' and _item2 and added to the grid's MergedRanges. The document's SHDisplayMode decides which
' capacity columns are visible and how many columns are fixed, and _headerInitialized is set only
' once both grids are rebuilt.
Option Strict On
Option Explicit On

Imports Lorvolin.BaseObjects
Imports Lorvolin.SystemObjects
Imports Lorvolin.Enums.Systems

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits Form

#Region "プロパティ"
#End Region

#Region "非同期処理"
    ''' <summary>
    ''' actualCapacityOfIndoorUnitヘッダー部を設定
    ''' </summary>
    Private Sub SetDtypeHeader()
        ' Both keys are shared by every caption lookup below; only the third argument, the offset,
        ' changes from caption to caption.
        Dim trKey As TextResourceKeys = TextResourceKeys.実能力計算結果確認_計算DLL
        Dim tosKey As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread

        With Me.systemInformationC1FlexGrid
            ' Clearing with All wipes content and styles so a repeated call starts from a blank
            ' grid; merged ranges are removed separately below.
            .Clear(C1.Win.C1FlexGrid.ClearFlags.All)

            ' Three fixed rows hold one caption per column, each merged vertically from row 0 to
            ' row 2 in the loop.
            .Cols.Count = 6
            .Rows.Fixed = 3
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom

            ' Ranges from an earlier call must be dropped before the new ones are added, or the
            ' old merges would stay alongside them.
            .MergedRanges.Clear()

            ' Each enum value is used directly as a grid column index, so all values in this range
            ' must be valid indexes for the six columns set above.
            For index As DSystemInformationHeaderColumns = DSystemInformationHeaderColumns.冷暖房 To DSystemInformationHeaderColumns.室内機補正能力合計
                ' For a column c the caption cell covers rows 0 to 2 of column c alone.
                Me._item = .GetCellRange(0, index, 2, index)
                Select Case index
                    Case DSystemInformationHeaderColumns.冷暖房
                        Me._item.Data = ""
                        .Cols(index).Width = 49
                    Case DSystemInformationHeaderColumns.室内外能力比
                        ' This grid reads offsets 0, 1, 3, 4 and 5.
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 0).Replace("|", vbCrLf)
                        .Cols(index).Width = 86
                    Case DSystemInformationHeaderColumns.相当長
                        ' Unlike its neighbours, this caption has no "|" replacement, so any bar
                        ' in the text is shown as it is.
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 1)
                        .Cols(index).Width = 106
                    Case DSystemInformationHeaderColumns.室内機定格能力合計
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 3).Replace("|", vbCrLf)
                        .Cols(index).Width = 86
                    Case DSystemInformationHeaderColumns.室外機補正能力合計
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 4).Replace("|", vbCrLf)
                        .Cols(index).Width = 86
                    Case DSystemInformationHeaderColumns.室内機補正能力合計
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 5).Replace("|", vbCrLf)
                        .Cols(index).Width = 86
                End Select
                ' Adding the range is what makes the three fixed rows display as one cell, because
                ' AllowMerging is Custom.
                .MergedRanges.Add(Me._item)
            Next
        End With

        With Me.actualCapacityOfIndoorUnitC1FlexGrid
            .Clear(C1.Win.C1FlexGrid.ClearFlags.All)
            .Cols.Count = 20
            ' SHDisplayMode keeps four leading columns fixed instead of three.
            If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                .Cols.Fixed = 4
            Else
                .Cols.Fixed = 3
            End If
            ' Four fixed rows give two header levels: rows 0 to 1 for a group caption and rows 2
            ' to 3 for the caption of each column under it.
            .Rows.Fixed = 4
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom

            .MergedRanges.Clear()

            ' The shared Fixed style is changed, so the centring applies to every fixed cell,
            ' fixed columns included.
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            For index As DActualCapacityHeaderColumns = DActualCapacityHeaderColumns.番号_図番 To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                Select Case index
                    ' Columns in these two ranges belong to captioned groups: their own caption
                    ' covers only rows 2 to 3, and the group caption above it is held in _item2.
                    Case DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 To DActualCapacityHeaderColumns.配管相当長による能力補正_補正係数, DActualCapacityHeaderColumns.実能力_kW To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        Me._item = .GetCellRange(2, index, 3, index)
                        ' Only the first column of a group builds _item2; the later columns of the
                        ' group leave it pointing at the range already built. 実能力_kW and
                        ' 定格能力_顕熱表示用_潜熱 span 2 columns, 高低差 and 空気条件 span 3, 実能力_kW_顕熱表示用_潜熱 spans
                        ' 4.
                        If index = DActualCapacityHeaderColumns.実能力_kW Or index = DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
                            Me._item2 = .GetCellRange(0, index, 1, index + 1)
                        ElseIf index = DActualCapacityHeaderColumns.配管相当長による能力補正_高低差 Then
                            Me._item2 = .GetCellRange(0, index, 1, index + 2)
                        ElseIf index = DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱 Then
                            Me._item2 = .GetCellRange(0, index, 1, index + 3)
                        ElseIf index = DActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
                            Me._item2 = .GetCellRange(0, index, 1, index + 2)
                        End If
                    Case Else
                        ' Columns outside any group merge all four header rows into one caption
                        ' cell.
                        Me._item = .GetCellRange(0, index, 3, index)
                End Select
                Select Case index
                    Case DActualCapacityHeaderColumns.番号_図番
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 10).Replace("|", vbCrLf)
                        .Cols(index).Width = 81
                    Case DActualCapacityHeaderColumns.室名_品番
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 11).Replace("|", vbCrLf)
                        .Cols(index).Width = 130
                    Case DActualCapacityHeaderColumns.冷暖房
                        ' No caption is written for 冷暖房, so after the clear its header cell stays
                        ' empty.
                        .Cols(index).Width = 49
                    Case DActualCapacityHeaderColumns.定格能力
                        ' Some captions join two texts with a line break, for example offset 12,
                        ' with its bars turned into breaks, followed by offset 81 on a line of its
                        ' own.
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 12).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 81)
                        .Cols(index).Width = 61
                        ' In SHDisplayMode this column is hidden and its two 顕熱表示用 counterparts
                        ' are shown; outside it the reverse holds, so only one variant is visible
                        ' at a time.
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                        ' _item2 is the two-column range from the first Select, so this caption
                        ' spans this column and the next one.
                        Me._item2.Data = _root.TextManager.GetText(trKey, tosKey, 31)
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 32) & _root.TextManager.GetText(trKey, tosKey, 28)
                        .Cols(index).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 33) & _root.TextManager.GetText(trKey, tosKey, 28)
                        .Cols(index).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                        ' Only 国内 appends offset 18 on a new line; in a mode other than 国内 or 海外版
                        ' the group caption is left empty.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            Me._item2.Data = _root.TextManager.GetText(trKey, tosKey, 13).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 18)
                        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            Me._item2.Data = _root.TextManager.GetText(trKey, tosKey, 13).Replace("|", vbCrLf)
                        End If
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 21).Replace("|", vbCrLf)
                        .Cols(index).Width = 73
                    Case DActualCapacityHeaderColumns.空気条件による能力補正_補正係数
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 22).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 80)
                        .Cols(index).Width = 73
                    Case DActualCapacityHeaderColumns.空気条件による能力補正_補正能力
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 23).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 80)
                        .Cols(index).Width = 73
                    Case DActualCapacityHeaderColumns.配管相当長による能力補正_高低差
                        ' The two texts are joined without a line break between them; only the
                        ' bars inside each text become breaks.
                        Me._item2.Data = _root.TextManager.GetText(trKey, tosKey, 14).Replace("|", vbCrLf) & _root.TextManager.GetText(trKey, tosKey, 64).Replace("|", vbCrLf)
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 24).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 83)
                        .Cols(index).Width = 73
                    Case DActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 25).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 83)
                        .Cols(index).Width = 73
                    Case DActualCapacityHeaderColumns.配管相当長による能力補正_補正係数
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 26).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 80)
                        .Cols(index).Width = 73
                    Case DActualCapacityHeaderColumns.着霜_除霜による補正係数
                        ' Here the second text also has its bars replaced, unlike the other
                        ' captions that append a second text.
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 15).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 55).Replace("|", vbCrLf)
                        .Cols(index).Width = 79
                    Case DActualCapacityHeaderColumns.電気ヒータ
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 16).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(trKey, tosKey, 81)
                        .Cols(index).Width = 64
                    Case DActualCapacityHeaderColumns.実能力_kW
                        ' 実能力_kW and 実能力_kW_顕熱表示用_潜熱 use the same group caption, offset 17, so the
                        ' same heading appears in either display mode.
                        Me._item2.Data = _root.TextManager.GetText(trKey, tosKey, 17).Replace("|", vbCrLf)
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 29)
                        .Cols(index).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.実能力_kcal_h
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 30)
                        .Cols(index).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                        Me._item2.Data = _root.TextManager.GetText(trKey, tosKey, 17).Replace("|", vbCrLf)
                        ' The four 顕熱表示用 result captions each join a prefix text (32 or 33) with a
                        ' unit text (28 or 30): 32+28, 32+30, 33+28 and 33+30.
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 32) & _root.TextManager.GetText(trKey, tosKey, 28)
                        .Cols(index).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 32) & _root.TextManager.GetText(trKey, tosKey, 30)
                        .Cols(index).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 33) & _root.TextManager.GetText(trKey, tosKey, 28)
                        .Cols(index).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(index).Visible = False
                        End If
                    Case DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        Me._item.Data = _root.TextManager.GetText(trKey, tosKey, 33) & _root.TextManager.GetText(trKey, tosKey, 30)
                        .Cols(index).Width = 66
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(index).Visible = False
                        End If
                End Select
                ' This list must name the same five columns that build _item2 in the first Select;
                ' otherwise a group caption would not merge, or an earlier group's range would be
                ' added again.
                Select Case index
                    Case DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱, DActualCapacityHeaderColumns.空気条件による能力補正_空気条件, DActualCapacityHeaderColumns.配管相当長による能力補正_高低差, DActualCapacityHeaderColumns.実能力_kW, DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                        .MergedRanges.Add(Me._item)
                        .MergedRanges.Add(Me._item2)
                    Case Else
                        .MergedRanges.Add(Me._item)
                End Select
            Next
        End With

        ' Set only after both grids are fully rebuilt; an exception in either loop leaves it as it
        ' was.
        Me._headerInitialized = True
    End Sub
#End Region

End Class
End Namespace

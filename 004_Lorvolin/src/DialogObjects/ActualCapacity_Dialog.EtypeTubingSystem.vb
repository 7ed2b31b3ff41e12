' Fills the two data rows of a system information grid from a TubingSystem, or blanks them when
' none is given. SetEtypeTubingSystem walks the header-column enum from 冷暖房 to 相当長 and uses each
' value directly as a grid column index. The 室内外能力比 and 相当長 columns treat rows 3 and 4 as one
' range. The other columns style and fill each row on its own. The fields _item and _item2 carry
' the current ranges from the styling step to the data and merging steps.
Imports Lorvolin.DialogObjects.actualCapacity_Dialog
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
    Partial Friend Class actualCapacity_Dialog
        Inherits System.Windows.Forms.Form

#Region " フィールド "

        ' SpreadRangeを使用するとメモリリークが発生するので一時領域として使用する.

#End Region

#Region " メソッド(system) "


        ''' <summary>システム情報を設定します.</summary>
        Private Sub SetEtypeTubingSystem(ByVal ts As TubingSystem)
            ' Rows 0 to 2 are fixed headers, which leaves rows 3 and 4 for data; every enum value
            ' used as a column index must stay below ColCount, or Cols(...) and GetCellRange will
            ' fail.
            Const RowCount As Integer = 5
            Const ColCount As Integer = 4
            With systemInformationC1FlexGrid
                .Cols.Count = ColCount
                .Rows.Count = RowCount
                .Rows.Fixed = 3
                ' Custom merging joins only the ranges placed in MergedRanges, which is why the
                ' filled branch adds each range once its data is set.
                .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
                ' This is recorded before the Nothing check, so it is updated even when the grid
                ' is only blanked.
                Me._systemCount = systemComboBox.SelectedIndex
                If ts Is Nothing Then
                    ' System未選択状態
                    For columns As ESystemInformationHeaderColumns = ESystemInformationHeaderColumns.冷暖房 To ESystemInformationHeaderColumns.相当長
                        If columns = ESystemInformationHeaderColumns.室内外能力比 OrElse columns = ESystemInformationHeaderColumns.相当長 Then
                            _item = .GetCellRange(3, columns, 4, columns)
                            _item.Data = ""
                            _item.StyleNew.BackColor = Color.White
                            Call borderColor()
                        Else
                            _item = .GetCellRange(3, columns)
                            _item.StyleNew.BackColor = Color.LightCyan
                            Call borderColor()
                            _item.Data = ""
                            ' In the blank state row 4 is Yellow, while a loaded system uses
                            ' LightYellow.
                            _item2 = .GetCellRange(4, columns)
                            _item2.StyleNew.BackColor = Color.Yellow
                            _item2.StyleNew.Border.Color = Color.LightGray
                            _item2.StyleNew.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal
                            _item2.Data = ""
                        End If
                    Next
                Else
                    For columns As ESystemInformationHeaderColumns = ESystemInformationHeaderColumns.冷暖房 To ESystemInformationHeaderColumns.相当長 Step 1
                        If columns = ESystemInformationHeaderColumns.室内外能力比 OrElse columns = ESystemInformationHeaderColumns.相当長 Then
                            _item = .GetCellRange(3, columns, 4, columns)
                            _item.StyleNew.BackColor = Color.White
                            Call borderColor()

                            ' Only the alignment of 室内外能力比 is set here; 相当長 is also forced to
                            ' String because it receives formatted text.
                            If columns = ESystemInformationHeaderColumns.室内外能力比 Then
                                .Cols(CInt(columns)).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            Else
                                .Cols(CInt(columns)).DataType = GetType(String)
                                .Cols(CInt(columns)).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                            End If
                        Else
                            ' Two-cell columns are centred both ways, unlike the top-aligned
                            ' merged columns.
                            .Cols(CInt(columns)).DataType = GetType(String)
                            .Cols(CInt(columns)).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                            _item = .GetCellRange(3, columns)
                            _item.StyleNew.BackColor = Color.LightCyan
                            Call borderColor()
                            _item2 = .GetCellRange(4, columns)
                            _item2.StyleNew.BackColor = Color.LightYellow
                            _item2.StyleNew.Border.Color = Color.LightGray
                            _item2.StyleNew.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal
                        End If

                        ' _item and _item2 still point at the ranges chosen above, so the data
                        ' lands in the cells just styled.
                        Select Case columns
                            Case ESystemInformationHeaderColumns.冷暖房
                                _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                                _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)
                            Case ESystemInformationHeaderColumns.室内外能力比
                                ' Only the 冷房 value from the TubingSystem indexer is shown, and it
                                ' fills the whole merged range with the "0.00" pattern.
                                _item.Data = ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00"))
                            Case ESystemInformationHeaderColumns.室外温湿度条件
                                For i As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房 Step 1
                                    ' The pass for 冷房 puts the Summer DB and RH in row 3, and the
                                    ' pass for 暖房 puts the Winter values in row 4; RH uses plain
                                    ' ToString, so a humidity of 40 appears as "40" before the
                                    ' Percent text.
                                    Dim temp As String = If(i = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(ConvertFormat("0.0"))
                                    temp &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                                    temp &= If(i = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString()
                                    temp &= _root.TextManager.GetText(TextResourceKeys.Percent)
                                    If i = CoolHeatKeys.冷房 Then
                                        _item.Data = temp
                                    Else
                                        _item2.Data = temp
                                    End If
                                Next
                            Case ESystemInformationHeaderColumns.相当長
                                ' MeasureCoefficient, formatted with the "0.0" pattern, is the
                                ' single argument inserted into the Const0314_ text.
                                _item.Data = _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, New String() {ts.MeasureCoefficient.ToString(ConvertFormat("0.0"))})
                        End Select
                        ' A two-row column adds one merged range, while the other columns add row
                        ' 3 and row 4 as separate ranges, so their cooling and heating cells stay
                        ' apart.
                        If columns = ESystemInformationHeaderColumns.室内外能力比 Or columns = ESystemInformationHeaderColumns.相当長 Then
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

' Builds the headers and outdoor-unit rows of the actual-capacity confirmation dialog on two
' C1FlexGrid controls. SetEtypeHeader clears both grids and lays out their fixed header rows,
' column widths, visibility and custom merged header cells. SetDtype_OutdoorUnit then writes one
' outdoor unit into a cooling/heating row pair, taking rated capacities and correction
' coefficients from a CalculationActualCapacity. Both methods keep their current cell range in the
' shared _item field and use _root for text resources and mode flags. SetEtypeHeader clears every
' merged range and the grid contents, so it must run before any rows are written.
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid

Imports PPGDS.Kernel
Imports Lorvolin.CommonObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DrawingObjects
Imports Lorvolin.ExcelConductor

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits Form


    ''' <summary>
    ''' Fills rows row (cooling) and row + 1 (heating) for one outdoor unit. Correction columns are
    ''' written only when outputResult is True, and some coefficients are shown only when ouCount is
    ''' 1. setOuFlg indents the model name for a unit that belongs to a set.
    ''' </summary>
    Private Sub SetDtype_OutdoorUnit(ByVal calc As CalculationActualCapacity,
                                     ByVal ts As TubingSystem,
                                     ByVal ou As OutdoorUnit,
                                     ByVal row As Integer,
                                     ByVal outputResult As Boolean,
                                     ByVal ouCount As Integer,
                                     Optional setOuFlg As Boolean = False)

        '室外機を個別に選択した場合の処理を追加
        If Not calc.OutdoorUnitCalcResults.ContainsKey(ou.Key) Then
        End If

        '定格能力(M) 単体
        Dim coolSetRatedCapa As Decimal = 0
        ' Both values stay 0 unless the unit's master is a set model, and they are read only on
        ' the set branches below.
        Dim heatSetRatedCapa As Decimal = 0


        'セットの場合
        If ou.Master.Division.SetFlg Then
            ' The document's power frequency picks the 50 Hz or 60 Hz catalogue capacity, so one
            ' set unit shows different ratings under each frequency.
            coolSetRatedCapa = If(ts.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Cool50Hz, ou.Master.Cool60Hz)
            heatSetRatedCapa = If(ts.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Hot50Hz, ou.Master.Hot60Hz)
        End If

        With Me.actualCapacityOfIndoorUnitC1FlexGrid
            ' Walks every column from the number column through the last sensible-display column,
            ' styling each column and then filling the unit's cells in it.
            For col As DActualCapacityHeaderColumns = DActualCapacityHeaderColumns.番号_図番 To DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱

                ' These column-wide data types and alignments are applied again on every call, so
                ' the grid's last call decides them for all of its rows.
                Select Case col
                    Case DActualCapacityHeaderColumns.冷暖房,
                        DActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                        '列のデータ型
                        .Cols(col).DataType = GetType(String)
                        .Cols(col).TextAlign = TextAlignEnum.CenterCenter
                    Case DActualCapacityHeaderColumns.空気条件による能力補正_補正係数,
                         DActualCapacityHeaderColumns.配管相当長による能力補正_補正係数,
                         DActualCapacityHeaderColumns.着霜_除霜による補正係数
                        .Cols(col).TextAlign = TextAlignEnum.RightCenter
                    Case DActualCapacityHeaderColumns.番号_図番
                        .Cols(col).TextAlign = TextAlignEnum.CenterTop
                    Case DActualCapacityHeaderColumns.配管相当長による能力補正_高低差,
                         DActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                        .Cols(col).TextAlign = TextAlignEnum.RightTop
                    Case DActualCapacityHeaderColumns.室名_品番
                        .Cols(col).DataType = GetType(String)
                        .Cols(col).TextAlign = TextAlignEnum.LeftTop
                End Select

                ' Columns whose enum value is 0, 1, 9 or 10 hold one value for both cooling and
                ' heating. They get a single cell merged over the two rows, and the inner Select
                ' fills only those four columns.
                If CInt(col) = 0 OrElse CInt(col) = 1 OrElse CInt(col) = 9 OrElse CInt(col) = 10 Then

                    '【KEY】4行目から書いています 3行目は合併される
                    _item = .GetCellRange(row, col, row + 1, col)
                    ' A fresh style is created for the merged range, so the white background
                    ' covers only these two cells and leaves the column style alone.
                    _item.StyleNew.BackColor = Color.White
                    '罫線の色(Border Color)
                    borderColor()

                    ' The elevation and equivalent-length values come from the system-wide result,
                    ' so every outdoor unit of the system shows the same figures.
                    Select Case col
                        Case DActualCapacityHeaderColumns.番号_図番
                            _item.Data = ou.DrawingNumber
                        Case DActualCapacityHeaderColumns.室名_品番
                            'セットOF用の操作
                            If setOuFlg Then
                                _item.Data = "  " & ou.Master.ModelName
                            Else
                                _item.Data = ou.Master.ModelName
                            End If
                        Case DActualCapacityHeaderColumns.配管相当長による能力補正_高低差
                            _item.Data = calc.SystemCalcResult.Elevation.ToString(ConvertFormat("0.0"))
                            'システムのElevation
                        Case DActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                            ' The cooling entry of SystemCalcResult fills the equivalent-length
                            ' cell, and the result is formatted to one decimal place.
                            _item.Data = calc.SystemCalcResult(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                            'システムのT-Length
                        Case Else
                    End Select
                    ' The merge shows only because SetEtypeHeader set AllowMerging to Custom.
                    ' Without this Add the value would sit in the top row and the second row would
                    ' stay blank.
                    .MergedRanges.Add(_item)
                Else
                    ' eh is 0 for the cooling row and 1 for the heating row, so row + eh addresses
                    ' the two cells of each column separately.
                    For eh As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                        '余白の塗りつぶし
                        _item = .GetCellRange(row + eh, col)
                        '行に色を付ける(0:冷房, 1:暖房)
                        If eh = 0 Then
                            _item.StyleNew.BackColor = Color.LightCyan
                        Else
                            _item.StyleNew.BackColor = Color.LightYellow
                        End If
                        '罫線の色(Border Color)
                        borderColor()

                        '出力仕様書画面設定より冷房専用出力で暖房出力チェック無とする
                        If (_root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso
                             ts.OutdoorUnitDivision.CoolOnly AndAlso eh = CoolHeatKeys.暖房) AndAlso
                            Not col = DActualCapacityHeaderColumns.冷暖房 Then
                            ' Overseas mode with a cooling-only system skips every heating cell
                            ' except the cooling/heating label. The skip comes after the colour
                            ' and border step, so those cells stay coloured but empty.
                            Continue For
                        End If

                        Select Case col
                            ' The label comes from the spread offset at index eh + 11, which gives
                            ' 11 for the cooling row and 12 for the heating row.
                            Case DActualCapacityHeaderColumns.冷暖房
                                '冷房, 暖房
                                .Item(row + eh, col) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, CInt(eh) + 11)
                            Case DActualCapacityHeaderColumns.定格能力
                                'セットの場合
                                If ou.Master.Division.SetFlg Then
                                    ' A set unit uses the frequency-selected catalogue capacity,
                                    ' and any other unit uses the calculated RatedCapacity stored
                                    ' under its key. The format "#,##0.0" turns 12345.67 into
                                    ' "12,345.7".
                                    .Item(row + eh, col) = If(eh = 0, coolSetRatedCapa, heatSetRatedCapa).ToString(ConvertFormat("#,##0.0")) '定格能力
                                Else
                                    'セットで無い場合
                                    .Item(row + eh, col) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(eh).ToString(ConvertFormat("#,##0.0"))
                                End If
                            Case DActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                                ' The text is built as dry-bulb, degree sign, space, humidity and
                                ' percent sign, using summer values for cooling and winter values
                                ' for heating. For example, 35.0 and 40 become "35.0° 40%".
                                Dim db As String = (If(eh = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)).ToString(ConvertFormat("0.0"))
                                db = db & _root.TextManager.GetText(TextResourceKeys.度) & " "
                                db += (If(eh = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)).ToString(ConvertFormat("0"))
                                db += _root.TextManager.GetText(TextResourceKeys.Percent)
                                .Item(row + eh, col) = db
                            ' The temperature coefficient comes from the total outdoor-unit
                            ' result. It is printed only for a single-unit selection, so
                            ' multi-unit systems leave this column blank.
                            Case DActualCapacityHeaderColumns.空気条件による能力補正_補正係数
                                If outputResult AndAlso ouCount = 1 Then
                                    .Item(row + eh, col) = calc.TotalOutdoorUnitResult.CapaEstimationByTemp(eh).ToString(ConvertFormat("0.00"))
                                End If
                            ' Corrected capacity is the rated capacity times the percentage
                            ' coefficient divided by 100. For example, 10.0 × 95 / 100 gives
                            ' "9.50". It is written whenever outputResult is True, even when the
                            ' coefficient column itself is left blank.
                            Case DActualCapacityHeaderColumns.空気条件による能力補正_補正能力
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                        'set定格能力*室外温湿度条件補正能力
                                        .Item(row + eh, col) = (If(eh = 0, coolSetRatedCapa, heatSetRatedCapa) * calc.TotalOutdoorUnitResult.CapaEstimationByTemp(eh) / 100).ToString(ConvertFormat("0.00"))
                                    Else
                                        'セットで無い場合
                                        .Item(row + eh, col) = (calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(eh) * calc.TotalOutdoorUnitResult.CapaEstimationByTemp(eh) / 100).ToString(ConvertFormat("0.00"))
                                    End If
                                End If
                            ' Like the temperature coefficient, the equivalent-length coefficient
                            ' appears only when one outdoor unit is selected.
                            Case DActualCapacityHeaderColumns.配管相当長による能力補正_補正係数
                                If outputResult AndAlso ouCount = 1 Then
                                    .Item(row + eh, col) = calc.TotalOutdoorUnitResult.CapaEstimationByLength(eh).ToString(ConvertFormat("0.00"))
                                End If
                            Case DActualCapacityHeaderColumns.着霜_除霜による補正係数
                                If outputResult Then
                                    ' For the two water-source PAC B multi groups, the cooling row
                                    ' also gets the frost/defrost coefficient taken from the
                                    ' cooling entry.
                                    If (ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ Or
                                        ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ) AndAlso eh = CoolHeatKeys.冷房 Then
                                        .Item(row + eh, col) = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00"))
                                    End If
                                    ' 選択モデルが室外機の単体の場合
                                    If ouCount = 1 And eh = CoolHeatKeys.暖房 Then
                                        ' The heating frost/defrost coefficient is shown only for
                                        ' a single outdoor unit. ouCount greater than 1 leaves the
                                        ' heating cell empty.
                                        .Item(row + eh, col) = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(CoolHeatKeys.暖房).ToString(ConvertFormat("0.00"))
                                    End If
                                End If
                            Case DActualCapacityHeaderColumns.実能力_kW
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                    End If
                                End If
                            Case DActualCapacityHeaderColumns.実能力_kcal_h
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                    End If
                                End If
                            ' In sensible/latent display the rated capacity is repeated here,
                            ' using the same set or non-set source as the plain rated-capacity
                            ' column.
                            Case DActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                                'セットの場合
                                If ou.Master.Division.SetFlg Then
                                    .Item(row + eh, col) = If(eh = 0, coolSetRatedCapa, heatSetRatedCapa).ToString(ConvertFormat("#,##0.0")) '定格能力
                                Else
                                    'セットで無い場合
                                    .Item(row + eh, col) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(eh).ToString(ConvertFormat("#,##0.0"))
                                End If
                            Case DActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                                ' A fresh cell style centres the "-" in this cell only, overriding
                                ' whatever alignment the column style has.
                                Dim cr As CellRange = .GetCellRange(row + eh, col, row + eh, col)
                                cr.StyleNew.TextAlign = TextAlignEnum.CenterCenter
                                cr.Data = "-"
                            Case DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                    End If
                                End If
                            Case DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                    End If
                                End If
                            Case DActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                    End If
                                End If
                            Case DActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                                If outputResult Then
                                    'セットの場合
                                    If ou.Master.Division.SetFlg Then
                                    End If
                                End If
                        End Select
                    Next
                End If


            Next
        End With

    End Sub
    ''' <summary>
    ''' Resets both grids and builds their header rows. It ends by marking the headers as
    ''' initialized, and only then are rows ready to be filled.
    ''' </summary>
    Private Sub SetEtypeHeader()
        Dim txtKey As TextResourceKeys = TextResourceKeys.実能力計算結果確認 'テキストリソースキー
        Dim spreadOffset As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread
        Dim messageOffset As TestResourceOffsetKeys = TestResourceOffsetKeys.Message

        ' The system information grid gets 7 columns and 3 fixed rows, and each header cell is
        ' merged down through all three rows.
        With Me.systemInformationC1FlexGrid
            .Clear(ClearFlags.All)
            .Cols.Count = 7     '列数7
            .Rows.Fixed = 3     '行数3
            .AllowMerging = AllowMergingEnum.Custom  '合併の設定
            ' With AllowMerging set to Custom, only ranges listed in MergedRanges merge. Clearing
            ' the list here drops every earlier merge, including the data-row merges made by
            ' SetDtype_OutdoorUnit.
            .MergedRanges.Clear()   '連結をクリア
            .Styles.Fixed.TextAlign = TextAlignEnum.[CenterCenter]  '文字列の位置（センタータイプ）

            For col As ASystemInformationHeaderColumns = ASystemInformationHeaderColumns.冷暖房 To ASystemInformationHeaderColumns.相当長
                '3行分を一つにするのでRow3である
                _item = .GetCellRange(0, col, 2, col)

                ' Only four columns get a caption and a width. Every other column in the range is
                ' still merged but stays blank and keeps its default width.
                Select Case col
                    Case ASystemInformationHeaderColumns.冷暖房
                        '各列の値の代入
                        _item.Data = ""
                        .Cols(col).Width = 49
                    Case ASystemInformationHeaderColumns.室内外能力比
                        ' A "|" in the resource text marks a line break inside the header cell.
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 21).Replace("|", vbNewLine)                                            'rowのジャンプ
                        .Cols(col).Width = 86
                    Case ASystemInformationHeaderColumns.室外温湿度条件
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 34).Replace("|", vbNewLine)                                            'rowのジャンプ
                        .Cols(col).Width = 73
                    Case ASystemInformationHeaderColumns.相当長
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 24).Replace("|", vbNewLine)                                            'rowのジャンプ
                        .Cols(col).Width = 106
                End Select
                .MergedRanges.Add(_item)
            Next
        End With
        ' The capacity grid gets 19 columns and 4 fixed rows, so outdoor-unit data starts at row
        ' 4.
        With Me.actualCapacityOfIndoorUnitC1FlexGrid

            '3行目と4行目は連結しない
            '【KEY】行4を基準に結合している 行4はRow3との連結がある

            .Clear(ClearFlags.All)
            .Cols.Count = 19     '列数19
            .Rows.Fixed = 4     '行数4
            .AllowMerging = AllowMergingEnum.Custom  '合併の設定
            .MergedRanges.Clear()   '連結をクリア
            .Styles.Fixed.TextAlign = TextAlignEnum.CenterCenter  '文字列の位置（センタータイプ）

            ' Grouped columns get a lower caption in rows 2–3 and a group caption in rows 0–1 that
            ' spans several columns. Every other column is merged through all four header rows.
            For col As EActualCapacityHeaderColumns = EActualCapacityHeaderColumns.番号_図番 To EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                '2行又は4行を一つにする
                Select Case col
                    ' Columns in this list share a group caption. The caption text and the group
                    ' merge are applied only from the first column of each group.
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱, EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱,
                         EActualCapacityHeaderColumns.空気条件による能力補正_空気条件, EActualCapacityHeaderColumns.空気条件による能力補正_補正比,
                         EActualCapacityHeaderColumns.配管相当長による補正_高低差, EActualCapacityHeaderColumns.配管相当長による補正_相当長,
                         EActualCapacityHeaderColumns.配管相当長による補正_補正係数, EActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱,
                         EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                        'Rowの番号逆なので，逆にしている
                        _item = .GetCellRange(2, col, 3, col)
                        If col = EActualCapacityHeaderColumns.空気条件による能力補正_空気条件 OrElse
               col = EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 OrElse
               col = EActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱 Then
                            ' The air-condition, rated-capacity and actual-capacity
                            ' sensible/latent groups span this column and the next one.
                            _item2 = .GetCellRange(0, col, 1, col + 1)
                        Else
                            ' Any other grouped column computes a three-column span. That span is
                            ' used only by the elevation column, which starts the piping group,
                            ' and the other columns discard it.
                            _item2 = .GetCellRange(0, col, 1, col + 2)
                        End If
                    ' Ungrouped columns use a single caption over all four header rows, and _item2
                    ' is left unchanged.
                    Case Else
                        _item = .GetCellRange(0, col, 3, col)
                End Select


                Select Case col
                    Case EActualCapacityHeaderColumns.番号_図番
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 0).Replace("|", vbNewLine)
                        .Cols(col).Width = 81
                    Case EActualCapacityHeaderColumns.室名_品番
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 1).Replace("|", vbNewLine)
                        .Cols(col).Width = 130
                    Case EActualCapacityHeaderColumns.冷暖房
                        '各列の値の代入
                        .Cols(col).Width = 49
                    Case EActualCapacityHeaderColumns.定格能力
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 2).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 81)
                        .Cols(col).Width = 61
                        ' In sensible/latent display the plain rated-capacity column is hidden,
                        ' and the split latent and sensible columns are shown instead.
                        If _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(col).Visible = False
                        End If
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                        _item2.Data = _root.TextManager.GetText(txtKey, messageOffset, 16).Replace("|", vbNewLine)
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 119) &
                                     _root.TextManager.GetText(txtKey, spreadOffset, 121)
                        .Cols(col).Width = 61
                        ' The split columns are the reverse of the plain column, so they are
                        ' hidden unless sensible/latent display is on.
                        If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(col).Visible = False
                        End If
                    Case EActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 120) &
                                     _root.TextManager.GetText(txtKey, spreadOffset, 121)
                        .Cols(col).Width = 61
                        If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(col).Visible = False
                        End If

                    Case EActualCapacityHeaderColumns.室内外接続容量比
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 3).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 80)
                        .Cols(col).Width = 73
                    Case EActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                        _item2.Data = _root.TextManager.GetText(txtKey, messageOffset, 4).Replace("|", vbNewLine)
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 5).Replace("|", vbNewLine)
                        .Cols(col).Width = 73

                    Case EActualCapacityHeaderColumns.空気条件による能力補正_補正比
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 6).Replace("|", vbNewLine) &
                                     _root.TextManager.GetText(txtKey, spreadOffset, 80).Replace("|", vbNewLine)
                        .Cols(col).Width = 53
                    Case EActualCapacityHeaderColumns.補正能力
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 7).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 81)
                        .Cols(col).Width = 73
                    Case EActualCapacityHeaderColumns.着霜_除霜による補正係数
                        ' This caption is hard-coded per application mode rather than taken from
                        ' text resources. Any other mode leaves the cell without a caption.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            _item.Data = "着霜・除霜による" & vbNewLine & "能力補正値（％）"
                        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            _item.Data = "Capa. Estimation" & vbNewLine & "Coef. by" & vbNewLine & "Frost/Defrost(%)"
                        End If
                        .Cols(col).Width = 79
                    Case EActualCapacityHeaderColumns.配管相当長による補正_高低差
                        _item2.Data = _root.TextManager.GetText(txtKey, messageOffset, 8).Replace("|", vbNewLine)
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 9).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 83)
                        .Cols(col).Width = 55
                    Case EActualCapacityHeaderColumns.配管相当長による補正_相当長
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 10).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 83)
                        .Cols(col).Width = 46
                    Case EActualCapacityHeaderColumns.配管相当長による補正_補正係数
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 11).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 80)
                        .Cols(col).Width = 65
                    Case EActualCapacityHeaderColumns.室内機配分比率
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 12).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 80)
                        .Cols(col).Width = 61
                    Case EActualCapacityHeaderColumns.室内機補正能力
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 13).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 81)
                        .Cols(col).Width = 61
                    Case EActualCapacityHeaderColumns.実能力
                        _item.Data = _root.TextManager.GetText(txtKey, messageOffset, 14).Replace("|", vbNewLine) &
                                     vbNewLine & _root.TextManager.GetText(txtKey, spreadOffset, 81)
                        .Cols(col).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(col).Visible = False
                        End If
                    Case EActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱
                        _item2.Data = _root.TextManager.GetText(txtKey, messageOffset, 18).Replace("|", vbNewLine)
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 119) &
                                     _root.TextManager.GetText(txtKey, spreadOffset, 121)
                        .Cols(col).Width = 61
                        If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(col).Visible = False
                        End If
                    Case EActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(txtKey, spreadOffset, 120) &
                                     _root.TextManager.GetText(txtKey, spreadOffset, 121)
                        .Cols(col).Width = 61
                        If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                            .Cols(col).Visible = False
                        End If

                End Select
                ' The group caption is added only from the first column of each group. Adding it
                ' from the other grouped columns too would register overlapping ranges over the
                ' same header cells.
                If col = EActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Or
               col = EActualCapacityHeaderColumns.配管相当長による補正_高低差 Or
               col = EActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Or
               col = EActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱 Then
                    .MergedRanges.Add(_item)
                    .MergedRanges.Add(_item2)
                Else
                    .MergedRanges.Add(_item)
                End If
            Next
        End With


        ' Set only after both grids have been rebuilt, so the flag never marks a half-built header
        ' as ready.
        Me._headerInitialized = True

    End Sub

End Class
End Namespace

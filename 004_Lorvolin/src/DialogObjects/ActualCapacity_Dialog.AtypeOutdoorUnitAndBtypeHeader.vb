' Builds the header and outdoor-unit rows of the actual-capacity result grids for one tubing
' system. SetBtypeHeader clears and rebuilds two grids: a five-column system-information grid
' whose captions fill three merged fixed rows, and a 19-column indoor-unit grid with four fixed
' rows, in which some column groups get a two-level caption. SetAtype_OutdoorUnit writes one
' outdoor unit's two-row block, one row per cooling/heating key, into the indoor-unit grid at a
' row the caller chooses. Capacities come from that unit's own result when the calculation holds
' one and from the system totals otherwise. Both methods build each cell range in the shared _item
' field before adding it to the grid's merged ranges, and SetBtypeHeader sets _headerInitialized
' only after both grids are rebuilt.
Imports Lorvolin.DocumentObjects
Imports System.Linq

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form

#Region "配管系統を選択状態に応じて、[実能力計算結果一覧表]シートのヘッダを表示"
   


    ''' <summary>
    ''' 用途空間が選択された状態に応じてA型室外機用 の項目を設定
    ''' </summary>
    ''' <param name="calc">対象とする計算結果</param>
    ''' <param name="ts">対象とする配管系統</param>
    ''' <param name="ou">対象とする室外機</param>
    ''' <param name="row">ヘッダに追加する行Index</param>
    ''' <param name="outputResult">計算結果を表示する為の条件</param>
    ''' <param name="setOuFlg"></param>
    ''' <remarks></remarks>
    Private Sub SetAtype_OutdoorUnit(ByVal calc As CalculationActualCapacity, ByVal ts As TubingSystem, ByVal ou As OutdoorUnit, ByVal row As Integer, ByVal outputResult As Boolean, Optional ByVal setOuFlg As Boolean = False)
        ' isExist decides, for the capacity columns only, whether values come from this unit's own
        ' entry in OutdoorUnitCalcResults or from TotalOutdoorUnitResult; every correction-factor
        ' column reads the totals whatever isExist is.
        Dim isExist As Boolean = calc.OutdoorUnitCalcResults.ContainsKey(ou.Key)

        With actualCapacityOfIndoorUnitC1FlexGrid
            ' Walks every header column in enum declaration order. The ordinal test below depends
            ' on that order, so a member inserted before 室名_品番 would also become a merged two-row
            ' column.
            For Each headerColumn As AActualCapacityHeaderColumns In [Enum].GetValues(GetType(AActualCapacityHeaderColumns))
                ' These column-wide types and alignments are reassigned on every call, so with
                ' several outdoor units in one grid they are just set again to the same values.
                Select Case headerColumn
                    '列毎に、文字方向を設定
                    Case AActualCapacityHeaderColumns.冷暖房, AActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                        ' The String data type lets these columns hold composed text, such as the
                        ' temperature and humidity label built further down.
                        .Cols(headerColumn).DataType = GetType(String)
                        .Cols(headerColumn).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    Case AActualCapacityHeaderColumns.機種による能力補正係数, AActualCapacityHeaderColumns.空気条件による能力補正_補正係数, AActualCapacityHeaderColumns.着霜_除霜による補正係数, AActualCapacityHeaderColumns.配管相当長による能力補正_補正係数
                        .Cols(headerColumn).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                    Case AActualCapacityHeaderColumns.番号_図番
                        .Cols(headerColumn).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                    Case AActualCapacityHeaderColumns.配管相当長による能力補正_高低差, AActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                        .Cols(headerColumn).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom
                    Case AActualCapacityHeaderColumns.室名_品番
                        .Cols(headerColumn).DataType = GetType(String)
                End Select

                ' Identity columns (everything declared up to 室名_品番) plus elevation and equivalent
                ' length take one value per unit and span both rows of the block; every other
                ' column gets a separate cooling cell and heating cell.
                If headerColumn <= AActualCapacityHeaderColumns.室名_品番 OrElse _
                   headerColumn = AActualCapacityHeaderColumns.配管相当長による能力補正_高低差 OrElse _
                   headerColumn = AActualCapacityHeaderColumns.配管相当長による能力補正_相当長 Then
                    'マージする列(単位列以外)を設定
                    _item = .GetCellRange(row, headerColumn, row + 1, headerColumn)
                    _item.StyleNew.BackColor = Color.White

                    Call borderColor()
                    Select Case headerColumn
                        Case AActualCapacityHeaderColumns.番号_図番
                            'データに図番を設定。
                            _item.Data = ou.DrawingNumber
                        Case AActualCapacityHeaderColumns.室名_品番
                            'データに形式を設定。
                            If setOuFlg = True Then
                                _item.Data = String.Concat("  ", ou.Master.ModelName)
                            Else
                                _item.Data = ou.Master.ModelName
                            End If
                        Case AActualCapacityHeaderColumns.配管相当長による能力補正_高低差
                            '高低差
                            If outputResult = True Then
                                _item.Data = calc.SystemCalcResult.Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            End If

                        Case AActualCapacityHeaderColumns.配管相当長による能力補正_相当長
                            '相当長
                            If outputResult = True Then
                                ' Equivalent length is read through SystemCalcResult's indexer
                                ' with the cooling key only, so the single merged cell shows the
                                ' cooling value.
                                _item.Data = calc.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            End If
                    End Select

                    'セル結合
                    .MergedRanges.Add(_item)
                Else
                    ' 冷房- 暖房- を表示する場合
                    For Each coolHeat As PpgGlobalModule.CoolHeatKeys In [Enum].GetValues(GetType(PpgGlobalModule.CoolHeatKeys))
                        ' The cell row is row plus the key's integer value. For example, with keys
                        ' 0 and 1 and row 6, cooling goes to row 6 and heating to row 7, the same
                        ' two rows merged in the branch above.
                        _item = .GetCellRange(row + CInt(coolHeat), headerColumn)

                        ' Cooling cells are light cyan. Any other key gets light yellow.
                        If CInt(coolHeat) = PpgGlobalModule.CoolHeatKeys.冷房 Then
                            _item.StyleNew.BackColor = Color.LightCyan
                        Else
                            _item.StyleNew.BackColor = Color.LightYellow
                        End If

                        Call borderColor()
                        Select Case headerColumn
                            Case AActualCapacityHeaderColumns.冷暖房
                                '見出しの冷房 暖房の文字
                                .Item(row + CInt(coolHeat), headerColumn) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + CInt(coolHeat))
                            Case AActualCapacityHeaderColumns.定格能力
                                If isExist = True Then
                                    ' Formatted with a thousands separator and one decimal. If
                                    ' ConvertFormat leaves the pattern unchanged, 12345.67 shows
                                    ' as 12,345.7.
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0.0"))
                                Else
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.RatedCapacity(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0.0"))
                                End If
                            Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                                If isExist = True Then
                                    ' In the sensible/latent layout, the latent column shows the
                                    ' same rated capacity as the plain 定格能力 column.
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0.0"))
                                Else
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.RatedCapacity(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0.0"))
                                End If
                            Case AActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                                ' No sensible rated figure is written for outdoor units. Each of
                                ' the two rows gets a centred dash instead.
                                Dim item As C1.Win.C1FlexGrid.CellRange = .GetCellRange(row + coolHeat, headerColumn, row + coolHeat, headerColumn)
                                item.StyleNew.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                                item.Data = "-"
                            Case AActualCapacityHeaderColumns.機種による能力補正係数
                                ' The value is written only when outputResult is True and the
                                ' division's calc pattern is not 能力計算DLL. Here And evaluates both
                                ' operands, and the value is read through TotalOutdoorUnitResult's
                                ' default indexer.
                                If CBool(outputResult And ts.OutdoorUnitDivision.CalcPatternKey <> PpgGlobalModule.CalcPatternKeys.能力計算DLL) = True Then
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult(coolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                End If
                            Case AActualCapacityHeaderColumns.空気条件による能力補正_空気条件
                                If outputResult = True Then
                                    Dim text As String

                                    ' DBの温度部分
                                    text = (If(coolHeat = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                    text = String.Concat(text, _root.TextManager.GetText(TextResourceKeys.度), " ")
                                    ' RHの温度部分
                                    text = String.Concat(text, (If(coolHeat = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)).ToString(PpgGlobalModule.ConvertFormat("0")))
                                    text = String.Concat(text, _root.TextManager.GetText(TextResourceKeys.Percent))
                                    .Item(row + CInt(coolHeat), headerColumn) = text
                                End If

                            Case AActualCapacityHeaderColumns.空気条件による能力補正_補正係数
                                If outputResult = True Then
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.CapaEstimationByTemp(coolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                End If

                            Case AActualCapacityHeaderColumns.配管相当長による能力補正_補正係数
                                If outputResult = True Then
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.CapaEstimationByLength(coolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                End If

                            Case AActualCapacityHeaderColumns.着霜_除霜による補正係数
                                If outputResult = True Then
                                    ' VB binds AndAlso tighter than Or, so this reads 2WAY Or
                                    ' (3WAY AndAlso cooling). A 2WAY heating row is written here
                                    ' too, but the heating branch below overwrites it. The net
                                    ' result is that the cooling row gets a frost/defrost factor
                                    ' only for the two PAC_B形水熱源 multi groups, while the heating
                                    ' row always gets the heating factor.
                                    If ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ Or
                                      ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ AndAlso coolHeat = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                        .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                    End If

                                    If coolHeat = PpgGlobalModule.CoolHeatKeys.暖房 Then
                                        .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(PpgGlobalModule.CoolHeatKeys.暖房).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                    End If
                                End If

                            Case AActualCapacityHeaderColumns.補正能力_kW
                                If isExist = True Then
                                    ' Corrected capacity in kW with two decimals. The kcal/h
                                    ' column below makes the same per-unit-or-total choice but
                                    ' shows no decimals.
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.OutdoorUnitCalcResult(ou.Key).EstimationCapa_kw(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0.00"))
                                Else
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.EstimationCapa_kw(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0.00"))
                                End If
                            Case AActualCapacityHeaderColumns.補正能力_kcal_h
                                If isExist = True Then
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.OutdoorUnitCalcResult(ou.Key).EstimationCapa_kcal(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0"))
                                Else
                                    .Item(row + CInt(coolHeat), headerColumn) = calc.TotalOutdoorUnitResult.EstimationCapa_kcal(coolHeat).ToString(PpgGlobalModule.ConvertFormat("#,##0"))
                                End If

                            ' In an outdoor-unit block these result columns get colour and border
                            ' in both rows but no value.
                            Case AActualCapacityHeaderColumns.室内外補正能力比による補正係数

                            Case AActualCapacityHeaderColumns.実能力_kW
                            Case AActualCapacityHeaderColumns.実能力_kcal_h

                            Case AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                            Case AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                            Case AActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                            Case AActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                            Case AActualCapacityHeaderColumns.電気ヒータ
                        End Select
                    Next
                End If
            Next
        End With

    End Sub
#End Region

#Region "SetBType(実能力計算結果確認)"
    '実能力計算結果確認・・Bタイプ室外機

    ''' <summary>
    ''' [実能力計算結果一覧表]シートのベースとなる室名、形式、定格能力等のヘッダを表示する。
    ''' 海外モードがONの場合は、定格能力、顕熱とそれぞれの単位を別のセルに表示する。
    ''' </summary>
    ''' <param name="ts"></param>
    ''' <remarks></remarks>
    Private Sub SetBtypeHeader(ByVal ts As TubingSystem)
        ' The system-information grid is rebuilt first. Its five columns each carry one caption
        ' merged down all three fixed rows.
        With Me.systemInformationC1FlexGrid
            ' Clearing the content and then MergedRanges lets each call rebuild the header from
            ' scratch, without piling duplicate merged ranges on top of earlier ones.
            Call .Clear()
            .Cols.Count = 5
            .Rows.Fixed = 3
            ' With Custom merging, the grid joins only the ranges added to MergedRanges.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .MergedRanges.Clear()
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            'ヘッダ行:用途空間
            For Each columnHeader As BSystemInformationHeaderColumns In [Enum].GetValues(GetType(BSystemInformationHeaderColumns))
                '既定でBタイプ室外機のシステムなので追加(引数なし)
                _item = .GetCellRange(0, columnHeader, 2, columnHeader)

                Select Case columnHeader
                    Case BSystemInformationHeaderColumns.冷暖房
                        _item.Data = String.Empty
                        .Cols(columnHeader).Width = 51
                    Case BSystemInformationHeaderColumns.室外機
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 20)
                        .Cols(columnHeader).Width = 129
                    Case BSystemInformationHeaderColumns.室内外能力比
                        ' Resource texts use "|" as a line-break marker; it is replaced with CRLF
                        ' so multi-line captions wrap inside the merged cell.
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 35).Replace("|", vbCrLf)
                        .Cols(columnHeader).Width = 86
                    Case BSystemInformationHeaderColumns.室外温湿度条件
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 36).Replace("|", vbCrLf)
                        .Cols(columnHeader).Width = 75
                    Case BSystemInformationHeaderColumns.相当長
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 24)
                        .Cols(columnHeader).Width = 104
                End Select

                .MergedRanges.Add(_item)
            Next
        End With

        ' The indoor-unit grid gets 19 columns, the first three fixed, and four fixed caption rows
        ' numbered 0 to 3.
        With Me.actualCapacityOfIndoorUnitC1FlexGrid
            Call .Clear()
            .Cols.Count = 19
            .Cols.Fixed = 3
            .Rows.Fixed = 4
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .MergedRanges.Clear()
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            ' hasCoolMax selects which resource supplies the rated-capacity captions below.
            Dim hasCoolMax As Boolean = False

            ' The loop stops at the first qualifying indoor unit. Domestic mode accepts a positive
            ' CoolMax or CoolMax2, overseas mode accepts only CoolMax, and any other mode or an
            ' empty IndoorUnits list leaves the flag False.
            For Each iu As IndoorUnit In ts.IndoorUnits
                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        If iu.Master.CoolMax > 0 Or iu.Master.CoolMax2 > 0 Then
                            hasCoolMax = True
                            Exit For
                        End If
                    Case Root.ApplicationModeKeys.海外版
                        If iu.Master.CoolMax > 0 Then
                            hasCoolMax = True
                            Exit For
                        End If
                End Select
            Next

            For Each row As BActualCapacityHeaderColumns In [Enum].GetValues(GetType(BActualCapacityHeaderColumns))
                ' Columns in these two ordinal ranges get a two-level caption. The sub-caption
                ' sits in rows 2 and 3 (_item), and at each group's first column a group caption
                ' sits in rows 0 and 1 (_item2), spanning that column and the ones after it. Both
                ' ranges rely on enum declaration order.
                If (row >= BActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 AndAlso row <= BActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱) OrElse _
                   (row >= BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差 AndAlso row <= BActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱) Then
                    _item = .GetCellRange(2, row, 3, row)
                    ' Group widths: 実能力_kW and 定格能力_顕熱表示用_潜熱 span 2 columns, 高低差 spans 3 and
                    ' 実能力_kW_顕熱表示用_潜熱 spans 4. For example, if 高低差 were column 10, its group
                    ' caption would cover columns 10 to 12.
                    If row = BActualCapacityHeaderColumns.実能力_kW OrElse row = BActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
                        _item2 = .GetCellRange(0, row, 1, row + 1)
                    ElseIf row = BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差 Then
                        _item2 = .GetCellRange(0, row, 1, row + 2)
                    ElseIf row = BActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱 Then
                        _item2 = .GetCellRange(0, row, 1, row + 3)
                    End If
                Else
                    ' Any column outside those ranges gets a single caption merged down all four
                    ' fixed rows.
                    _item = .GetCellRange(0, row, 3, row)
                End If

                Select Case row
                    Case BActualCapacityHeaderColumns.番号_図番
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 65).Replace("|", vbCrLf)
                        .Cols(row).Width = 81
                    Case BActualCapacityHeaderColumns.室名_品番
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 41).Replace("|", vbCrLf)
                        .Cols(row).Width = 130
                    Case BActualCapacityHeaderColumns.冷暖房
                        .Cols(row).Width = 49
                    Case BActualCapacityHeaderColumns.定格能力
                        ' If any indoor unit has a positive CoolMax, the caption comes from the
                        ' 印刷_実能力計算表_旧 resource set instead of the screen set. Both variants add
                        ' Spread entry 81 as a further line.
                        If hasCoolMax Then
                            _item.Data = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 11).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 81)    '2段に表示   '【面積での能力補正します】
                        Else
                            _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 42).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 81)
                        End If
                        .Cols(row).Width = 61
                        ' SHDisplayMode switches between two layouts. When True, the combined 定格能力
                        ' and 実能力 columns are hidden and the sensible/latent split columns remain;
                        ' when False, the split columns are hidden instead. Visible is only ever
                        ' set to False here.
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱
                        If hasCoolMax Then
                            ' The group caption goes into _item2, rows 0 and 1 across the pair,
                            ' while _item holds this column's own unit caption in rows 2 and 3.
                            _item2.Data = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 11).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 81)    '2段に表示   '【面積での能力補正します】
                        Else
                            ' Without CoolMax the group caption is a single resource entry, with
                            ' no extra line from entry 81.
                            _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 116)
                        End If
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 119) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 121)     '冷/kW
                        .Cols(row).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 120) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 121)     '冷/kW
                        .Cols(row).Width = 61
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.室内ユニットの補正能力
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 90).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 81)
                        .Cols(row).Width = 84
                    Case BActualCapacityHeaderColumns.室内温湿度条件
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 56).Replace("|", vbCrLf)
                        .Cols(row).Width = 76
                    Case BActualCapacityHeaderColumns.温度条件による能力補正係数
                        ' Three resource texts are stacked on separate lines, each with its own
                        ' "|" markers turned into line breaks.
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 48).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 49).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 66)   '【外気温度による能力補正】
                        .Cols(row).Width = 86
                    Case BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差
                        ' 高低差 opens a three-column group, so this group caption sits above it and
                        ' the two columns declared after it.
                        _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 97).Replace("|", vbCrLf) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 80)
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 71).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 83)
                        .Cols(row).Width = 65
                    Case BActualCapacityHeaderColumns.配管相当長による能力補正係数_相当長
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 72).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 83)
                        .Cols(row).Width = 65
                    Case BActualCapacityHeaderColumns.配管相当長による能力補正係数_補正係数
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 76).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 80)
                        .Cols(row).Width = 65
                    Case BActualCapacityHeaderColumns.実能力_kW
                        ' 実能力_kW opens a two-column group whose caption also covers the kcal/h
                        ' column that follows it in the enum.
                        _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 94).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 84)
                        .Cols(row).Width = 73
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.実能力_kcal_h
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 82)
                        .Cols(row).Width = 73
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.実能力_kW_顕熱表示用_潜熱
                        ' This caption is stored in the four-column _item2 built above. The select
                        ' further down does not merge _item2 on this column itself.
                        _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 94).Replace("|", vbCrLf)
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 119) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 121)
                        .Cols(row).Width = 73
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 119) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 122)         '冷/kcal/h
                        .Cols(row).Width = 73
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.実能力_kW_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 120) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 121)     '冷/kW
                        .Cols(row).Width = 73
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(row).Visible = False
                        End If

                    Case BActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_顕熱
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 120) & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 122)       '冷/kcal/h
                        .Cols(row).Width = 73
                        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                            .Cols(row).Visible = False
                        End If
                    Case BActualCapacityHeaderColumns.電気ヒータ
                        ' The electric heater column is outside both ranges, so its caption fills
                        ' all four fixed rows.
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 95).Replace("|", vbCrLf) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 81)
                        .Cols(row).Width = 48
                End Select

                Select Case row
                    ' _item2 is merged only for these four columns. For 実能力_kcal_h_顕熱表示用_潜熱 the
                    ' loop assigns no new _item2 in that iteration, so the range merged is the one
                    ' most recently built in an earlier iteration. That is the four-column group
                    ' from 実能力_kW_顕熱表示用_潜熱 when that member comes before it in the enum.
                    Case BActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱, BActualCapacityHeaderColumns.配管相当長による能力補正係数_高低差, BActualCapacityHeaderColumns.実能力_kW, BActualCapacityHeaderColumns.実能力_kcal_h_顕熱表示用_潜熱
                        .MergedRanges.Add(_item)
                        .MergedRanges.Add(_item2)
                    Case Else
                        ' All other columns merge only their own caption range.
                        .MergedRanges.Add(_item)
                End Select
            Next
        End With

        ' The flag is set only after both grids are rebuilt, so it stays unset if either rebuild
        ' throws before this point.
        _headerInitialized = True
    End Sub

#End Region

End Class
End Namespace

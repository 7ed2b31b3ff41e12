' Writes the actual capacity calculation for every tubing system in the active document as a text
' export. It works cell by cell through the base class's SetData, using the shared _row counter
' and one-based column enums. Export writes a title row, then for each tubing system a heading and
' one of four table layouts, chosen from the outdoor unit division's calculation pattern, its
' energy type and the tubing system's layout flag. Each layout routine gets a
' CalculationActualCapacity from the tubing system, writes a system information block and then a
' unit table, and leaves _row on a row below everything it wrote. In every cooling/heating pair
' the cooling row comes first. Export calls Save only after all systems are written.
Namespace TextExportObjects
    ''' <summary>
    ''' The per-layout enums give column numbers by name, and the typed SetData overloads at the end
    ''' let each routine pass its own enum members directly as columns.
    ''' </summary>
    Friend Class TextExportActualCapacity
        Inherits TextExportObjectBase

        ''' <summary>
        ''' _row is the next row to write and is shared by Export and all four layout routines. It
        ''' starts at 1, every step only adds to it, and nothing here resets it. Each routine must
        ''' therefore leave it below everything it wrote before the next tubing system heading is
        ''' placed there.
        ''' </summary>
        Protected _row As Integer = 1

        ''' <summary>
        ''' Passes root and the output file name straight to the base, and _row keeps its initial
        ''' value of 1.
        ''' </summary>
        Sub New(ByVal root As Root, ByVal fileName As String)
            MyBase.New(root, fileName)
            '別シート用
        End Sub

#Region " 列項目Enumerator定義 "

        ''' <summary>
        ''' Columns of the system information block in the A layout. Each member after the first
        ''' takes the next integer, so 冷暖房 is column 1 and 室内外補正能力比 is column 7.
        ''' </summary>
        Enum ASystemInformationColumnKeys
            冷暖房 = 1

            室内外能力比
            室外温湿度条件
            相当長
            合計室内機補正能力
            合計室外機補正能力
            室内外補正能力比
        End Enum

        ''' <summary>
        ''' Columns of the A unit table, numbered 1 to 17 in declaration order. The _kW and _kcal_h
        ''' pairs are filled from the matching _kw and _kcal results of the same unit.
        ''' </summary>
        Enum AActualCapacityColumnKeys
            番号_図番 = 1

            室名_品番
            冷暖房
            定格能力
            機種による能力補正係数
            空気条件による能力補正_空気条件
            空気条件による能力補正_補正係数
            配管相当長による能力補正_高低差
            配管相当長による能力補正_相当長
            配管相当長による能力補正_補正係数
            着霜_除霜による補正係数
            補正能力_kW
            補正能力_kcal_h
            室内外補正能力比による補正係数
            実能力_kW
            実能力_kcal_h
            電気ヒータ
        End Enum

        ''' <summary>
        ''' The B system block starts with the outdoor model in column 1, so here 冷暖房 is column 3
        ''' rather than column 1 as in the A, C and D blocks.
        ''' </summary>
        Enum BSystemInformationColumnKeys
            室外機 = 1

            室内外能力比
            冷暖房
            室外温湿度条件
            相当長
        End Enum

        ''' <summary>
        ''' Columns of the B unit table, 1 to 13. The B routine writes only indoor units into it and
        ''' puts the electric heater in the last column.
        ''' </summary>
        Enum BActualCapacityColumnKeys
            番号_図番 = 1

            室名_品番
            冷暖房
            定格能力
            室内ユニットの補正能力
            室内温湿度条件
            温度条件による能力補正係数
            配管相当長による能力補正係数_高低差
            配管相当長による能力補正係数_相当長
            配管相当長による能力補正係数_補正係数
            実能力_kW
            実能力_kcal_h
            電気ヒータ
        End Enum

        ''' <summary>
        ''' The C system columns are the first four A system columns in the same order and with the
        ''' same numbers, 1 to 4.
        ''' </summary>
        Enum CSystemInformationColumnKeys
            冷暖房 = 1

            室内外能力比
            室外温湿度条件
            相当長
        End Enum

        ''' <summary>
        ''' Columns of the C unit table, 1 to 14. It includes the indoor distribution ratio and
        ''' indoor corrected capacity columns, which only the C routine fills, and has a single 実能力
        ''' column that receives ActualCapacity_kw.
        ''' </summary>
        Enum CActualCapacityColumnKeys
            番号_図番 = 1

            室名_品番
            冷暖房
            定格能力
            室内外接続容量比
            空気条件による能力補正_空気条件
            空気条件による能力補正_補正比
            補正能力
            配管相当長による補正_高低差
            配管相当長による補正_相当長
            配管相当長による補正_補正係数
            室内機配分比率
            室内機補正能力
            実能力
        End Enum

        ''' <summary>
        ''' The D system block has no outdoor condition column, and both the cooling and the heating
        ''' ratio go into 室内外能力比.
        ''' </summary>
        Enum DSystemInformationColumnKeys
            冷暖房 = 1

            室内外能力比
            相当長
            室内機定格能力合計
            室外機補正能力合計
            室内機補正能力合計

            ''' <summary>
            ''' max is an alias of the last column (value 6), not a separate column. If a column is
            ''' appended, max has to be pointed at the new last member or it keeps naming this one.
            ''' </summary>
            max = 室内機補正能力合計
        End Enum

        ''' <summary>
        ''' Columns of the D unit table, 1 to 14. The D routine writes the set outdoor unit, the
        ''' listed outdoor units and the indoor units into it.
        ''' </summary>
        Enum DActualCapacityColumnKeys
            番号_図番 = 1

            室名_品番
            冷暖房
            定格能力
            空気条件による能力補正_空気条件
            空気条件による能力補正_補正係数
            空気条件による能力補正_補正能力
            配管相当長による能力補正_高低差
            配管相当長による能力補正_相当長
            配管相当長による能力補正_補正係数
            着霜_除霜による補正係数
            電気ヒータ
            実能力_kW
            実能力_kcal_h

            ''' <summary>
            ''' As in the system enum, max is an alias, here with value 14, equal to 実能力_kcal_h.
            ''' </summary>
            max = 実能力_kcal_h
        End Enum

#End Region

        ''' <summary>
        ''' Returns True only when every tubing system was written without an exception and Save
        ''' then reported success. An exception raised here or inside any layout routine is shown in
        ''' a message box, Save is not called, and the method returns False.
        ''' </summary>
        Public Overrides Function Export() As Boolean

            Dim flag As Boolean = False

            Try

                ' Title row: on a fresh instance this is row 1, with the title in column 1, a
                ' second text in column 3 and the document's subject name in column 4. Column 2
                ' stays empty.
                SetData(_row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新))
                SetData(_row, 3, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 2))
                SetData(_row, 4, _root.ActiveDocument.Properties.SubjectName)

                ' Leaves one blank row, so on a fresh instance the first tubing system heading
                ' lands on row 3.
                _row += 2

                ' Tubing systems are exported in the order the collection enumerates them. Each
                ' gets a heading row, one blank row, and then its layout starting at the new _row.
                For Each ts As Lorvolin.DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
                    SetData(_row, 1, _root.TextManager.GetText(TextResourceKeys._General))
                    ' The system number is IndexOf plus one, padded to two digits. For example,
                    ' IndexOf 0 with text ABC gives [01] ABC, and IndexOf 11 gives [12].
                    SetData(_row, 2, "[" & (ts.IndexOf + 1).ToString("00") & "] " & ts.Text)
                    _row += 2
                    ' A system without an outdoor unit division still gets its heading and moves
                    ' _row down by two, but no table is written for it.
                    If Not ts.OutdoorUnitDivision Is Nothing Then
                        ' The first match wins: the calculation DLL pattern selects D whatever the
                        ' energy type. Otherwise a GHP division selects C. Otherwise the tubing
                        ' system's new-layout flag chooses A over B.
                        If ts.OutdoorUnitDivision.CalcPatternKey = PpgGlobalModule.CalcPatternKeys.能力計算DLL Then
                            ExportDtypeActualCapacity(ts)
                        Else
                            If ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
                                ExportCtypeActualCapacity(ts)
                            Else
                                If ts.IsActualCapacityNewLayout Then
                                    ExportAtypeActualCapacity(ts)
                                Else
                                    ExportBtypeActualCapacity(ts)
                                End If
                            End If
                        End If
                    End If
                Next

                ' Save runs only after the loop has finished; an exception in any system jumps
                ' past it to the Catch.
                If Save() Then
                    flag = True
                End If

            Catch ex As Exception
                ' The caption is Application.ProductName and the text is the exception's message.
                ' flag stays False, so the caller sees a failed export.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            Return flag

        End Function

        ''' <summary>
        ''' Writes the A layout for one tubing system. It first writes a system block with outdoor
        ''' conditions, cooling and heating capacity totals and their ratio. It then writes a table
        ''' with two rows per outdoor unit followed by two rows per indoor unit. When the division's
        ''' ActualCapacityCancel is set, only labels, identifiers and empty placeholders are
        ''' written. On exit, _row is two rows past the last unit.
        ''' </summary>
        Protected Sub ExportAtypeActualCapacity(ByVal ts As Lorvolin.DocumentObjects.TubingSystem)

            ' Header texts come from the 実能力計算結果確認 resource under the Spread offset group,
            ' addressed by index. Any | characters in a caption are turned into spaces, so A|B
            ' becomes A B.
            Dim resKey As TextResourceKeys = TextResourceKeys.実能力計算結果確認
            Dim resOfs As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread
            Dim data As String = "" '文字列

            Dim cr As Lorvolin.DocumentObjects.CalculationActualCapacity = Nothing
            ' The calculation is requested once and reused for every total and unit cell below.
            ' When ts is Nothing, cr stays Nothing and only the header rows are written.
            If Not ts Is Nothing Then cr = ts.Calculation(PpgGlobalModule.CalculatingExceptionMode.None, PpgGlobalModule.EnergyTypes.All, Nothing)

            'システム情報
            SetData(_row, ASystemInformationColumnKeys.室内外能力比, _root.TextManager.GetText(resKey, resOfs, 35).Replace("|", " "))
            ' In the system block header, column 1 gets no caption, because the data rows put
            ' their cooling/heating label there.
            SetData(_row, ASystemInformationColumnKeys.室外温湿度条件, _root.TextManager.GetText(resKey, resOfs, 34).Replace("|", " "))
            SetData(_row, ASystemInformationColumnKeys.相当長, _root.TextManager.GetText(resKey, resOfs, 24))
            SetData(_row, ASystemInformationColumnKeys.合計室内機補正能力, _root.TextManager.GetText(resKey, resOfs, 37))
            SetData(_row, ASystemInformationColumnKeys.合計室外機補正能力, _root.TextManager.GetText(resKey, resOfs, 38))
            SetData(_row, ASystemInformationColumnKeys.室内外補正能力比, _root.TextManager.GetText(resKey, resOfs, 39))

            ' The data rows follow directly: _row is the cooling row and _row + 1 the heating row.
            _row += 1

            If Not ts Is Nothing Then

                ' With ActualCapacityCancel set, the block shows only the two labels and a degree
                ' and percent placeholder with blank values. No ratio, length or totals are
                ' written.
                If ts.OutdoorUnitDivision.ActualCapacityCancel Then

                    ' The y offset relies on 冷房 being 0 and 暖房 being 1, as the y = 0 summer tests
                    ' below also assume. The label indexes are therefore 11 for cooling and 12 for
                    ' heating.
                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房

                        SetData(_row + y, ASystemInformationColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))
                        ' The placeholder has nine spaces before the degree text and nine before
                        ' the percent text, leaving room where values would be. The unit tables
                        ' use four spaces.
                        data = "         " & _root.TextManager.GetText(TextResourceKeys.度) & _
                                "         " & _root.TextManager.GetText(TextResourceKeys.Percent)
                        SetData(_row + y, ASystemInformationColumnKeys.室外温湿度条件, data)

                    Next

                Else

                    ' Only the cooling value of the tubing system's default indexer is printed, on
                    ' the cooling row, so the heating row's ratio cell stays empty.
                    SetData(_row, ASystemInformationColumnKeys.室内外能力比, ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                    For x As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房

                        SetData(_row + x, ASystemInformationColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + x))

                        ' The cooling row takes DB.Summer and the heating row DB.Winter, with one
                        ' decimal, followed by the degree text and a space.
                        data = (If(x = 0, ts.Temperature.DB.Summer, _
                                ts.Temperature.DB.Winter)).ToString(PpgGlobalModule.ConvertFormat("0.0"))

                        data &= _root.TextManager.GetText(TextResourceKeys.度) & " "

                        ' RH is printed with a plain ToString and no pattern, so any fractional
                        ' part appears as is. The unit rows instead round RH with the 0 pattern.
                        data &= (If(x = 0, ts.Temperature.RH.Summer, _
                                ts.Temperature.RH.Winter)).ToString

                        data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                        SetData(_row + x, ASystemInformationColumnKeys.室外温湿度条件, data)

                    Next

                    ' Const0314_ is a formatted text whose single argument is MeasureCoefficient
                    ' formatted with the 0.0 pattern. It is written on the cooling row only.
                    SetData(_row, ASystemInformationColumnKeys.相当長, _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, New String() {ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0"))}))

                    ' The indoor cooling total sums each indoor unit's EstimationCapa_kw for
                    ' cooling from cr, for example 11.20 + 11.20, printed as 22.40.
                    Dim totalIndoorKeyCapacityCooling As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.IndoorUnits.Count - 1
                        totalIndoorKeyCapacityCooling += cr.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.冷房)
                    Next
                    data = totalIndoorKeyCapacityCooling.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row, ASystemInformationColumnKeys.合計室内機補正能力, data)

                    ' The same sum is taken for heating and written on the heating row.
                    Dim totalIndoorKeyCapacityHeating As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.IndoorUnits.Count - 1
                        totalIndoorKeyCapacityHeating += cr.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.暖房)
                    Next
                    data = totalIndoorKeyCapacityHeating.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row + 1, ASystemInformationColumnKeys.合計室内機補正能力, data)

                    ' The variables ending in 1 hold one unit's contribution before it is added to
                    ' the running total. The ratio step further down reuses them as well.
                    Dim totalOutdoorKeyCapacityCooling As Decimal = Decimal.Zero
                    Dim totalOutdoorKeyCapacityCooling1 As Decimal = Decimal.Zero

                    For i As Integer = 0 To ts.OutdoorUnits.Count - 1
                        ' An outdoor unit with its own entry in OutdoorUnitCalcResults contributes
                        ' that entry's EstimationCapa_kw. A unit without one contributes
                        ' TotalOutdoorUnitResult's value instead.
                        If cr.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                            totalOutdoorKeyCapacityCooling1 = cr.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).EstimationCapa_kw( _
                            PpgGlobalModule.CoolHeatKeys.冷房)
                        Else
                            totalOutdoorKeyCapacityCooling1 = cr.TotalOutdoorUnitResult.EstimationCapa_kw( _
                            PpgGlobalModule.CoolHeatKeys.冷房)
                        End If
                        totalOutdoorKeyCapacityCooling += totalOutdoorKeyCapacityCooling1
                    Next
                    ' The outdoor cooling total is printed to two decimals on the cooling row. The
                    ' heating loop that follows mirrors it with 暖房 and writes on the next row.
                    data = totalOutdoorKeyCapacityCooling.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row, ASystemInformationColumnKeys.合計室外機補正能力, data)

                    Dim totalOutdoorKeyCapacityHeating As Decimal = Decimal.Zero
                    Dim totalOutdoorKeyCapacityHeating1 As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.OutdoorUnits.Count - 1
                        If cr.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                            totalOutdoorKeyCapacityHeating1 = cr.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).EstimationCapa_kw( _
                            PpgGlobalModule.CoolHeatKeys.暖房)
                        Else
                            totalOutdoorKeyCapacityHeating1 = cr.TotalOutdoorUnitResult.EstimationCapa_kw( _
                            PpgGlobalModule.CoolHeatKeys.暖房)
                        End If
                        totalOutdoorKeyCapacityHeating += totalOutdoorKeyCapacityHeating1
                    Next
                    data = totalOutdoorKeyCapacityHeating.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row + 1, ASystemInformationColumnKeys.合計室外機補正能力, data)

                    ' This is indoor corrected total divided by outdoor corrected total, as a
                    ' percentage. For example, 22.40 / 28.00 * 100 gives 80.00. Both operands are
                    ' Decimal, so a zero outdoor total (for example, no outdoor units) gives a ratio
                    ' of 0.00, as the dialog and the printed table show it. The per-unit scratch
                    ' variable is reused to hold the percentage.
                    totalOutdoorKeyCapacityCooling1 = If(totalOutdoorKeyCapacityCooling > 0D, totalIndoorKeyCapacityCooling / totalOutdoorKeyCapacityCooling * 100D, 0D)
                    data = totalOutdoorKeyCapacityCooling1.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row, ASystemInformationColumnKeys.室内外補正能力比, data)
                    ' The heating ratio uses the same guard and formula, for example 25.20 / 31.50
                    ' * 100 = 80.00, and goes on the heating row.
                    totalOutdoorKeyCapacityHeating1 = If(totalOutdoorKeyCapacityHeating > 0D, totalIndoorKeyCapacityHeating / totalOutdoorKeyCapacityHeating * 100D, 0D)
                    data = totalOutdoorKeyCapacityHeating1.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row + 1, ASystemInformationColumnKeys.室内外補正能力比, data)

                End If

            End If

            ' Steps over the heating row and one blank row. If the system block started at row R,
            ' its data sit on R + 1 and R + 2, and the table header starts on R + 4.
            _row += 3

            '実能力計算

            SetData(_row, AActualCapacityColumnKeys.番号_図番, _root.TextManager.GetText(resKey, resOfs, 70).Replace("|", " "))
            ' The table header spans two rows: this row holds the main captions, and _row + 1
            ' holds the sub-captions together with their unit texts.
            SetData(_row, AActualCapacityColumnKeys.室名_品番, _root.TextManager.GetText(resKey, resOfs, 41).Replace("|", " "))
            ' Unit suffixes are appended from fixed indexes of the same resource: 81 after the
            ' rated and heater captions, 80 after the coefficient captions and 83 after the height
            ' and length sub-captions.
            SetData(_row, AActualCapacityColumnKeys.定格能力, _root.TextManager.GetText(resKey, resOfs, 42).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            SetData(_row, AActualCapacityColumnKeys.機種による能力補正係数, _root.TextManager.GetText(resKey, resOfs, 43).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 44).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, AActualCapacityColumnKeys.空気条件による能力補正_空気条件, _root.TextManager.GetText(resKey, resOfs, 96).Replace("|", " "))
            SetData(_row + 1, AActualCapacityColumnKeys.空気条件による能力補正_空気条件, _root.TextManager.GetText(resKey, resOfs, 75).Replace("|", " "))
            SetData(_row + 1, AActualCapacityColumnKeys.空気条件による能力補正_補正係数, _root.TextManager.GetText(resKey, resOfs, 76).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, AActualCapacityColumnKeys.配管相当長による能力補正_高低差, _root.TextManager.GetText(resKey, resOfs, 51).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 64))
            SetData(_row + 1, AActualCapacityColumnKeys.配管相当長による能力補正_高低差, _root.TextManager.GetText(resKey, resOfs, 71).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 83))
            SetData(_row + 1, AActualCapacityColumnKeys.配管相当長による能力補正_相当長, _root.TextManager.GetText(resKey, resOfs, 72).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 83))
            SetData(_row + 1, AActualCapacityColumnKeys.配管相当長による能力補正_補正係数, _root.TextManager.GetText(resKey, resOfs, 76).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, AActualCapacityColumnKeys.着霜_除霜による補正係数, _root.TextManager.GetText(resKey, resOfs, 53).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 55).Replace("|", " "))
            SetData(_row, AActualCapacityColumnKeys.補正能力_kW, _root.TextManager.GetText(resKey, resOfs, 59).Replace("|", " "))
            SetData(_row + 1, AActualCapacityColumnKeys.補正能力_kW, _root.TextManager.GetText(resKey, resOfs, 84))
            SetData(_row + 1, AActualCapacityColumnKeys.補正能力_kcal_h, _root.TextManager.GetText(resKey, resOfs, 82))
            SetData(_row, AActualCapacityColumnKeys.室内外補正能力比による補正係数, _root.TextManager.GetText(resKey, resOfs, 61).Replace("|", " "))
            SetData(_row, AActualCapacityColumnKeys.実能力_kW, _root.TextManager.GetText(resKey, resOfs, 62).Replace("|", " "))
            SetData(_row + 1, AActualCapacityColumnKeys.実能力_kW, _root.TextManager.GetText(resKey, resOfs, 84))
            SetData(_row + 1, AActualCapacityColumnKeys.実能力_kcal_h, _root.TextManager.GetText(resKey, resOfs, 82))
            SetData(_row, AActualCapacityColumnKeys.電気ヒータ, _root.TextManager.GetText(resKey, resOfs, 63).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            ' The first unit pair starts right below the two header rows.
            _row += 2

            If Not ts Is Nothing Then

                ' Cancel mode still lists every outdoor and indoor unit with identifiers, labels
                ' and the placeholder, but writes no calculated values.
                If ts.OutdoorUnitDivision.ActualCapacityCancel Then

                    ' An outdoor unit shows its drawing number and model only on its second row;
                    ' its first row carries just the cooling label and placeholder.
                    For Each outdoor As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
                        SetData(_row + 1, AActualCapacityColumnKeys.番号_図番, outdoor.DrawingNumber)
                        SetData(_row + 1, AActualCapacityColumnKeys.室名_品番, outdoor.Master.ModelName)
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, AActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))
                            data = "    " & _root.TextManager.GetText(TextResourceKeys.度) & _
                                    "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, AActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                        Next
                        _row += 2
                    Next

                    For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                        ' The indoor number is IndexOf + 1 in parentheses after a leading
                        ' apostrophe, so IndexOf 2 gives '(3). The room name goes on the first row
                        ' and the model on the second.
                        SetData(_row, AActualCapacityColumnKeys.番号_図番, "'(" & (indoor.IndexOf + 1).ToString & ")")
                        SetData(_row + 1, AActualCapacityColumnKeys.番号_図番, indoor.DrawingNumber)
                        SetData(_row, AActualCapacityColumnKeys.室名_品番, indoor.RoomName)
                        SetData(_row + 1, AActualCapacityColumnKeys.室名_品番, indoor.Master.ModelName)
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, AActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))
                            data = "    " & _root.TextManager.GetText(TextResourceKeys.度) & _
                                    "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, AActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                        Next
                        _row += 2
                    Next

                Else

                    ' All outdoor rows come before any indoor row, and each outdoor unit gets a
                    ' cooling and a heating row.
                    For Each outdoor As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
                        SetData(_row + 1, AActualCapacityColumnKeys.番号_図番, outdoor.DrawingNumber)
                        SetData(_row + 1, AActualCapacityColumnKeys.室名_品番, outdoor.Master.ModelName)

                        ' Elevation and equivalent length come from the system-level result, so
                        ' every outdoor unit shows the same pair, on its first row only.
                        SetData(_row, AActualCapacityColumnKeys.配管相当長による能力補正_高低差, cr.SystemCalcResult.Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        SetData(_row, AActualCapacityColumnKeys.配管相当長による能力補正_相当長, cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, AActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))

                            ' The rated capacity is read per outdoor unit by outdoor.Key and shown
                            ' with one decimal.
                            SetData(_row + y, AActualCapacityColumnKeys.定格能力, cr.OutdoorUnitCalcResult(outdoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                            ' The machine-type coefficient is the default indexer of
                            ' TotalOutdoorUnitResult, so every outdoor unit in the system shows
                            ' the same value.
                            SetData(_row + y, AActualCapacityColumnKeys.機種による能力補正係数, cr.TotalOutdoorUnitResult(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                            data = (If(y = 0, ts.Temperature.DB.Summer, _
                                ts.Temperature.DB.Winter)).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                            data &= (If(y = 0, ts.Temperature.RH.Summer, _
                                ts.Temperature.RH.Winter)).ToString(PpgGlobalModule.ConvertFormat("0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, AActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)

                            ' The air-condition and piping-length coefficients also come from
                            ' TotalOutdoorUnitResult and are shared by all outdoor units.
                            SetData(_row + y, AActualCapacityColumnKeys.空気条件による能力補正_補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByTemp(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                            SetData(_row + y, AActualCapacityColumnKeys.配管相当長による能力補正_補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByLength(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            ' The frost/defrost coefficient is always written on the heating row.
                            ' On the cooling row it appears only for the two PAC_B water-source
                            ' multi groups; otherwise that cell stays empty.
                            If y = PpgGlobalModule.CoolHeatKeys.暖房 Then
                                SetData(_row + y, AActualCapacityColumnKeys.着霜_除霜による補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            Else
                                ' Or evaluates both comparisons, and a match on either group key
                                ' is enough.
                                If ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ Or _
                                    ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ Then
                                    SetData(_row + y, AActualCapacityColumnKeys.着霜_除霜による補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                                End If
                            End If
                            ' The corrected capacity is written per outdoor unit, in kW to two
                            ' decimals and in kcal/h as a whole number.
                            SetData(_row + y, AActualCapacityColumnKeys.補正能力_kW, cr.OutdoorUnitCalcResult(outdoor.Key).EstimationCapa_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            SetData(_row + y, AActualCapacityColumnKeys.補正能力_kcal_h, cr.OutdoorUnitCalcResult(outdoor.Key).EstimationCapa_kcal(y).ToString(PpgGlobalModule.ConvertFormat("0")))
                        Next
                        _row += 2
                    Next
                    ' Indoor rows follow all outdoor rows and carry the full chain from rated
                    ' capacity, through each coefficient, to actual capacity.
                    For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                        SetData(_row, AActualCapacityColumnKeys.番号_図番, "'(" & (indoor.IndexOf + 1).ToString & ")")
                        SetData(_row + 1, AActualCapacityColumnKeys.番号_図番, indoor.DrawingNumber)
                        SetData(_row, AActualCapacityColumnKeys.室名_品番, indoor.RoomName)
                        SetData(_row + 1, AActualCapacityColumnKeys.室名_品番, indoor.Master.ModelName)

                        ' Elevation and cooling equivalent length are per indoor unit here and go
                        ' on the first row only.
                        SetData(_row, AActualCapacityColumnKeys.配管相当長による能力補正_高低差, cr.IndoorUnitCalcResult(indoor.Key).Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        SetData(_row, AActualCapacityColumnKeys.配管相当長による能力補正_相当長, cr.IndoorUnitCalcResult(indoor.Key)(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, AActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))

                            SetData(_row + y, AActualCapacityColumnKeys.定格能力, cr.IndoorUnitCalcResult(indoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                            data = (If(y = 0, indoor.Temperature.DB.Summer, _
                                indoor.Temperature.DB.Winter)).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                            data &= (If(y = 0, indoor.Temperature.RH.Summer, _
                                indoor.Temperature.RH.Winter)).ToString(PpgGlobalModule.ConvertFormat("0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, AActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)

                            ' A few indoor cells format with a literal pattern instead of
                            ' ConvertFormat: both coefficients, both kcal/h values and the in/out
                            ' ratio coefficient.
                            SetData(_row + y, AActualCapacityColumnKeys.空気条件による能力補正_補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByTemp(y).ToString("0.00"))

                            SetData(_row + y, AActualCapacityColumnKeys.配管相当長による能力補正_補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByLength(y).ToString("0.00"))

                            SetData(_row + y, AActualCapacityColumnKeys.補正能力_kW, cr.IndoorUnitCalcResult(indoor.Key).EstimationCapa_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            SetData(_row + y, AActualCapacityColumnKeys.補正能力_kcal_h, cr.IndoorUnitCalcResult(indoor.Key).EstimationCapa_kcal(y).ToString("0"))
                            SetData(_row + y, AActualCapacityColumnKeys.室内外補正能力比による補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByInOut(y).ToString("0.00"))
                            SetData(_row + y, AActualCapacityColumnKeys.実能力_kW, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            SetData(_row + y, AActualCapacityColumnKeys.実能力_kcal_h, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kcal(y).ToString("0"))
                            ' The heater capacity appears only on the heating row and only when it
                            ' is above zero. And evaluates both sides.
                            If y = PpgGlobalModule.CoolHeatKeys.暖房 And indoor.Master.HeaterCapacity > 0 Then
                                SetData(_row + y, AActualCapacityColumnKeys.電気ヒータ, indoor.Master.HeaterCapacity.ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            End If

                        Next
                        _row += 2
                    Next
                End If

            End If

            ' Leaves two blank rows after the last unit, so the next tubing system heading is
            ' separated from this table.
            _row += 2

        End Sub

        ''' <summary>
        ''' Writes the B layout for one tubing system. It first writes a system block naming the
        ''' typical outdoor model with outdoor conditions, then two rows per indoor unit with their
        ''' corrections. No outdoor unit rows are written, and the values are written whatever
        ''' ActualCapacityCancel holds. The rated capacity caption switches to another resource when
        ''' an indoor unit has a positive CoolMax value.
        ''' </summary>
        Protected Sub ExportBtypeActualCapacity(ByVal ts As Lorvolin.DocumentObjects.TubingSystem)

            ' offset1 and offset2 address the alternative rated capacity caption in 印刷_実能力計算表_旧;
            ' offset1 is the integer value of TestResourceOffsetKeys.Base.
            Const offset1 As Integer = TestResourceOffsetKeys.Base
            Const offset2 As Integer = 11

            Dim resKey As TextResourceKeys = TextResourceKeys.実能力計算結果確認
            Dim resOfs As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread

            Dim d As Double
            Dim data As String '文字列

            Dim cr As Lorvolin.DocumentObjects.CalculationActualCapacity = Nothing
            If Not ts Is Nothing Then cr = ts.Calculation(PpgGlobalModule.CalculatingExceptionMode.None, PpgGlobalModule.EnergyTypes.All, Nothing)

            ' FlagHaihonkei becomes True as soon as one indoor unit qualifies, and that first
            ' match ends the scan.
            Dim FlagHaihonkei = False

            If Not ts Is Nothing Then
                For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                    ' 国内 mode checks CoolMax and CoolMax2, while 海外版 checks only CoolMax; any
                    ' other application mode leaves the flag False. Exit For leaves the For Each
                    ' loop, because Select Case is not a loop.
                    Select Case _root.ApplicationMode

                        Case Root.ApplicationModeKeys.国内 '---------------------------------
                            If indoor.Master.CoolMax > 0 Or indoor.Master.CoolMax2 > 0 Then
                                FlagHaihonkei = True
                                Exit For
                            End If

                        Case Root.ApplicationModeKeys.海外版 '---------------------------------
                            If indoor.Master.CoolMax > 0 Then
                                FlagHaihonkei = True
                                Exit For
                            End If

                    End Select
                Next
            End If

            ' In this header row, column 1 holds the outdoor model caption, and 冷暖房 in column 3
            ' gets no caption.
            SetData(_row, BSystemInformationColumnKeys.室外機, _root.TextManager.GetText(resKey, resOfs, 20))
            SetData(_row, BSystemInformationColumnKeys.室内外能力比, _root.TextManager.GetText(resKey, resOfs, 35).Replace("|", " "))
            SetData(_row, BSystemInformationColumnKeys.室外温湿度条件, _root.TextManager.GetText(resKey, resOfs, 36).Replace("|", " "))
            SetData(_row, BSystemInformationColumnKeys.相当長, _root.TextManager.GetText(resKey, resOfs, 24))

            _row += 1

            If Not ts Is Nothing Then
                ' The model name is written only when the outdoor unit collection has a typical
                ' unit.
                If Not ts.OutdoorUnits.Typical Is Nothing Then
                    SetData(_row, BSystemInformationColumnKeys.室外機, ts.OutdoorUnits.Typical.Master.ModelName)
                End If

                ' Only the cooling ratio is printed, on the first data row, as in the A layout.
                SetData(_row, BSystemInformationColumnKeys.室内外能力比, ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                    SetData(_row + y, BSystemInformationColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))
                    d = If(y = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                    data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                    data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                    ' Values pass through the Double d. RH is printed with a plain ToString, so
                    ' any fractional part appears unrounded, unlike in the unit rows.
                    d = If(y = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                    data &= d.ToString
                    data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                    SetData(_row + y, BSystemInformationColumnKeys.室外温湿度条件, data)
                Next

                SetData(_row, BSystemInformationColumnKeys.相当長, _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, New String() {ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0"))}))
            End If

            ' Steps over the heating row and one blank row to the table header, the same spacing
            ' as in A.
            _row += 3
            SetData(_row, BActualCapacityColumnKeys.番号_図番, _root.TextManager.GetText(resKey, resOfs, 65).Replace("|", " "))
            SetData(_row, BActualCapacityColumnKeys.室名_品番, _root.TextManager.GetText(resKey, resOfs, 41).Replace("|", " "))

            ' When FlagHaihonkei is set, the rated capacity caption comes from the alternative
            ' resource; otherwise it is index 42 of the Spread group. Both get the unit suffix 81.
            If FlagHaihonkei Then
                SetData(_row, BActualCapacityColumnKeys.定格能力, _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, offset1, offset2).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            Else
                SetData(_row, BActualCapacityColumnKeys.定格能力, _root.TextManager.GetText(resKey, resOfs, 42).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            End If
            SetData(_row, BActualCapacityColumnKeys.室内ユニットの補正能力, _root.TextManager.GetText(resKey, resOfs, 90).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            SetData(_row, BActualCapacityColumnKeys.室内温湿度条件, _root.TextManager.GetText(resKey, resOfs, 56).Replace("|", " "))
            SetData(_row, BActualCapacityColumnKeys.温度条件による能力補正係数, _root.TextManager.GetText(resKey, resOfs, 48).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 49).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 66))
            SetData(_row, BActualCapacityColumnKeys.配管相当長による能力補正係数_高低差, _root.TextManager.GetText(resKey, resOfs, 97).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row + 1, BActualCapacityColumnKeys.配管相当長による能力補正係数_高低差, _root.TextManager.GetText(resKey, resOfs, 71).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 83))
            SetData(_row + 1, BActualCapacityColumnKeys.配管相当長による能力補正係数_相当長, _root.TextManager.GetText(resKey, resOfs, 72).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 83))
            SetData(_row + 1, BActualCapacityColumnKeys.配管相当長による能力補正係数_補正係数, _root.TextManager.GetText(resKey, resOfs, 76).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, BActualCapacityColumnKeys.実能力_kW, _root.TextManager.GetText(resKey, resOfs, 94).Replace("|", " "))
            SetData(_row + 1, BActualCapacityColumnKeys.実能力_kW, _root.TextManager.GetText(resKey, resOfs, 84))
            SetData(_row + 1, BActualCapacityColumnKeys.実能力_kcal_h, _root.TextManager.GetText(resKey, resOfs, 82))
            SetData(_row, BActualCapacityColumnKeys.電気ヒータ, _root.TextManager.GetText(resKey, resOfs, 95).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            ' The indoor rows start below the two header rows.
            _row += 2

            If Not ts Is Nothing Then

                ' Each indoor unit shows its number and room name on the first row and its drawing
                ' number and model on the second.
                For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                    SetData(_row, BActualCapacityColumnKeys.番号_図番, "'(" & (indoor.IndexOf + 1).ToString & ")")
                    SetData(_row + 1, BActualCapacityColumnKeys.番号_図番, indoor.DrawingNumber)
                    SetData(_row, BActualCapacityColumnKeys.室名_品番, indoor.RoomName)
                    SetData(_row + 1, BActualCapacityColumnKeys.室名_品番, indoor.Master.ModelName)


                    ' Elevation and equivalent length are per indoor unit and go on the first row
                    ' only.
                    SetData(_row, BActualCapacityColumnKeys.配管相当長による能力補正係数_高低差, cr.IndoorUnitCalcResult(indoor.Key).Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                    SetData(_row, BActualCapacityColumnKeys.配管相当長による能力補正係数_相当長, cr.IndoorUnitCalcResult(indoor.Key)(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                    ' Unlike A and D, the heater value goes on the first (cooling) row and is
                    ' written outside the cooling/heating loop, and only when it is above zero.
                    If indoor.Master.HeaterCapacity > 0 Then
                        SetData(_row, BActualCapacityColumnKeys.電気ヒータ, indoor.Master.HeaterCapacity.ToString(PpgGlobalModule.ConvertFormat("0.00")))
                    End If
                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                        SetData(_row + y, BActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))

                        SetData(_row + y, BActualCapacityColumnKeys.定格能力, cr.IndoorUnitCalcResult(indoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                        ' The corrected capacity here is the indoor unit's EstimationCapa_kw in
                        ' kW. B has no kcal/h column for it.
                        SetData(_row + y, BActualCapacityColumnKeys.室内ユニットの補正能力, cr.IndoorUnitCalcResult(indoor.Key).EstimationCapa_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                        d = If(y = 0, indoor.Temperature.DB.Summer, indoor.Temperature.DB.Winter)
                        data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                        d = If(y = 0, indoor.Temperature.RH.Summer, indoor.Temperature.RH.Winter)
                        ' Indoor RH uses the 0 pattern and is rounded to a whole number, unlike in
                        ' the system block.
                        data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                        SetData(_row + y, BActualCapacityColumnKeys.室内温湿度条件, data)

                        SetData(_row + y, BActualCapacityColumnKeys.温度条件による能力補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByTemp(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        SetData(_row + y, BActualCapacityColumnKeys.配管相当長による能力補正係数_補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByLength(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                        SetData(_row + y, BActualCapacityColumnKeys.実能力_kW, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        SetData(_row + y, BActualCapacityColumnKeys.実能力_kcal_h, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kcal(y).ToString(PpgGlobalModule.ConvertFormat("0")))
                    Next
                    _row += 2
                Next
            End If

            ' Leaves two blank rows before the next tubing system heading.
            _row += 2
        End Sub

        ''' <summary>
        ''' Writes the C layout, used for GHP divisions. It writes a system block, then an optional
        ''' row pair for the tubing system's set outdoor unit, then two rows per listed outdoor
        ''' unit. These are followed by two rows per indoor unit with the distribution ratio, and a
        ''' closing row that totals indoor actual capacity. Outdoor values fall back to
        ''' TotalOutdoorUnitResult whenever a unit's key is not in OutdoorUnitCalcResults. No
        ''' ActualCapacityCancel branch exists here.
        ''' </summary>
        Protected Sub ExportCtypeActualCapacity(ByVal ts As Lorvolin.DocumentObjects.TubingSystem)

            Dim resKey As TextResourceKeys = TextResourceKeys.実能力計算結果確認
            Dim resOfs As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread
            ' Table captions come from the Message offset group, indexes 0 to 15 in column order.
            ' The cooling/heating labels and the unit suffixes still come from the Spread group.
            Dim resOfs_Old As TestResourceOffsetKeys = TestResourceOffsetKeys.Message

            Dim d As Double
            Dim cr As Lorvolin.DocumentObjects.CalculationActualCapacity
            Dim data As String '文字列

            ' The header has no caption in column 1. Resource index 21 heads the ratio column
            ' here, where A and B use 35.
            SetData(_row, CSystemInformationColumnKeys.室内外能力比, _root.TextManager.GetText(resKey, resOfs, 21).Replace("|", " "))
            SetData(_row, CSystemInformationColumnKeys.室外温湿度条件, _root.TextManager.GetText(resKey, resOfs, 34).Replace("|", " "))
            SetData(_row, CSystemInformationColumnKeys.相当長, _root.TextManager.GetText(resKey, resOfs, 24))
            _row += 1

            If Not ts Is Nothing Then
                ' The cooling ratio is printed to two decimals here. The set outdoor unit row
                ' below shows the same ratio with one decimal.
                SetData(_row, CSystemInformationColumnKeys.室内外能力比, ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                    SetData(_row + y, CSystemInformationColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + y))
                    d = If(y = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                    data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                    data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                    d = If(y = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                    data &= d.ToString
                    data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                    SetData(_row + y, CSystemInformationColumnKeys.室外温湿度条件, data)
                Next
                SetData(_row, CSystemInformationColumnKeys.相当長, _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, New String() {ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0"))}))
            End If

            ' Steps over the heating row and one blank row to the table header.
            _row += 3

            ' As in A, the captions run over two rows, with sub-captions and unit suffixes on _row
            ' + 1.
            SetData(_row, CActualCapacityColumnKeys.番号_図番, _root.TextManager.GetText(resKey, resOfs_Old, 0).Replace("|", " "))
            SetData(_row, CActualCapacityColumnKeys.室名_品番, _root.TextManager.GetText(resKey, resOfs_Old, 1).Replace("|", " "))

            SetData(_row, CActualCapacityColumnKeys.定格能力, _root.TextManager.GetText(resKey, resOfs_Old, 2).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            SetData(_row, CActualCapacityColumnKeys.室内外接続容量比, _root.TextManager.GetText(resKey, resOfs_Old, 3).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, CActualCapacityColumnKeys.空気条件による能力補正_空気条件, _root.TextManager.GetText(resKey, resOfs_Old, 4).Replace("|", " "))
            SetData(_row + 1, CActualCapacityColumnKeys.空気条件による能力補正_空気条件, _root.TextManager.GetText(resKey, resOfs_Old, 5).Replace("|", " "))
            SetData(_row + 1, CActualCapacityColumnKeys.空気条件による能力補正_補正比, _root.TextManager.GetText(resKey, resOfs_Old, 6).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, CActualCapacityColumnKeys.補正能力, _root.TextManager.GetText(resKey, resOfs_Old, 7).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            SetData(_row, CActualCapacityColumnKeys.配管相当長による補正_高低差, _root.TextManager.GetText(resKey, resOfs_Old, 8))
            SetData(_row + 1, CActualCapacityColumnKeys.配管相当長による補正_高低差, _root.TextManager.GetText(resKey, resOfs_Old, 9) & _root.TextManager.GetText(resKey, resOfs, 83))
            SetData(_row + 1, CActualCapacityColumnKeys.配管相当長による補正_相当長, _root.TextManager.GetText(resKey, resOfs_Old, 10) & _root.TextManager.GetText(resKey, resOfs, 83))
            SetData(_row + 1, CActualCapacityColumnKeys.配管相当長による補正_補正係数, _root.TextManager.GetText(resKey, resOfs_Old, 11) & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, CActualCapacityColumnKeys.室内機配分比率, _root.TextManager.GetText(resKey, resOfs_Old, 12).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 80))
            SetData(_row, CActualCapacityColumnKeys.室内機補正能力, _root.TextManager.GetText(resKey, resOfs_Old, 13).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            SetData(_row, CActualCapacityColumnKeys.実能力, _root.TextManager.GetText(resKey, resOfs_Old, 14).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            ' The first unit row is placed below the two header rows.
            _row += 2

            ' The calculation is requested here, after all headers are written, and reused for
            ' every unit row and for the closing total.
            cr = ts.Calculation(PpgGlobalModule.CalculatingExceptionMode.None, PpgGlobalModule.EnergyTypes.All, Nothing)

            If Not ts Is Nothing Then

                ' Only when the tubing system has a set outdoor unit does it get its own pair of
                ' rows, ahead of the listed outdoor units.
                If Not ts.SetOutdoorUnit Is Nothing Then

                    ' A new OutdoorUnit is created through ObjectCreator just to carry the set
                    ' unit's master. Its Key then decides between a per-unit result and
                    ' TotalOutdoorUnitResult.
                    Dim o As Lorvolin.DocumentObjects.OutdoorUnit = _root.ObjectCreator.CreateOutdoorUnit
                    o.Master = ts.SetOutdoorUnit
                    ' contain is computed once and decides the source for both rows and for both
                    ' the rated and the corrected capacity.
                    Dim contain As Boolean = cr.OutdoorUnitCalcResults.ContainsKey(o.Key)
                    SetData(_row, CActualCapacityColumnKeys.室名_品番, o.Master.ModelName)

                    ' The ratio is shown with one decimal in 室内外接続容量比, on the first row only.
                    SetData(_row, CActualCapacityColumnKeys.室内外接続容量比, ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                        SetData(_row + y, CActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))
                        ' If the set unit's key has no entry, the rated capacity of
                        ' TotalOutdoorUnitResult is shown instead.
                        If contain Then
                            SetData(_row + y, CActualCapacityColumnKeys.定格能力, cr.OutdoorUnitCalcResult(o.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        Else
                            SetData(_row + y, CActualCapacityColumnKeys.定格能力, cr.TotalOutdoorUnitResult.RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        End If
                        d = If(y = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                        data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                        d = If(y = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                        data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                        SetData(_row + y, CActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                        If contain Then
                            SetData(_row + y, CActualCapacityColumnKeys.補正能力, cr.OutdoorUnitCalcResult(o.Key).TempCapacity2(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        Else
                            SetData(_row + y, CActualCapacityColumnKeys.補正能力, cr.TotalOutdoorUnitResult.TempCapacity2(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        End If
                    Next
                    ' The set unit's row pair is followed directly by the listed outdoor units.
                    _row += 2
                End If

                For Each outdoor As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
                    Dim contain As Boolean = cr.OutdoorUnitCalcResults.ContainsKey(outdoor.Key)
                    SetData(_row + 1, CActualCapacityColumnKeys.番号_図番, outdoor.DrawingNumber)
                    ' C outdoor rows put the model on the first row and the drawing number on the
                    ' second.
                    SetData(_row, CActualCapacityColumnKeys.室名_品番, outdoor.Master.ModelName)
                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                        SetData(_row + y, CActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))

                        If contain Then
                            SetData(_row + y, CActualCapacityColumnKeys.定格能力, cr.OutdoorUnitCalcResult(outdoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        Else
                            SetData(_row + y, CActualCapacityColumnKeys.定格能力, cr.TotalOutdoorUnitResult.RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        End If
                        d = If(y = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                        data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                        d = If(y = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                        data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                        SetData(_row + y, CActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)

                        If contain Then
                            SetData(_row + y, CActualCapacityColumnKeys.補正能力, cr.OutdoorUnitCalcResult(outdoor.Key).TempCapacity2(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        Else
                            SetData(_row + y, CActualCapacityColumnKeys.補正能力, cr.TotalOutdoorUnitResult.TempCapacity2(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        End If
                    Next
                    _row += 2
                Next
                ' C indoor rows put the model on the first row and the room name on the second,
                ' the reverse of A, B and D.
                For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                    SetData(_row, CActualCapacityColumnKeys.番号_図番, "'(" & (indoor.IndexOf + 1).ToString & ")")
                    SetData(_row + 1, CActualCapacityColumnKeys.番号_図番, indoor.DrawingNumber)
                    SetData(_row, CActualCapacityColumnKeys.室名_品番, indoor.Master.ModelName)
                    SetData(_row + 1, CActualCapacityColumnKeys.室名_品番, indoor.RoomName)

                    ' Elevation and cooling equivalent length are per indoor unit and go on the
                    ' first row only.
                    SetData(_row, CActualCapacityColumnKeys.配管相当長による補正_高低差, cr.IndoorUnitCalcResult(indoor.Key).Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                    SetData(_row, CActualCapacityColumnKeys.配管相当長による補正_相当長, cr.IndoorUnitCalcResult(indoor.Key)(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                        SetData(_row + y, CActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))

                        SetData(_row + y, CActualCapacityColumnKeys.定格能力, cr.IndoorUnitCalcResult(indoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                        d = If(y = 0, indoor.Temperature.DB.Summer, indoor.Temperature.DB.Winter)
                        data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                        d = If(y = 0, indoor.Temperature.RH.Summer, indoor.Temperature.RH.Winter)
                        data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                        data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                        SetData(_row + y, CActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)

                        SetData(_row + y, CActualCapacityColumnKeys.空気条件による能力補正_補正比, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByTemp(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        ' Indoor rows fill 補正能力 with TempNouryoku, while outdoor rows fill the
                        ' same column with TempCapacity2.
                        SetData(_row + y, CActualCapacityColumnKeys.補正能力, cr.IndoorUnitCalcResult(indoor.Key).TempNouryoku(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        SetData(_row + y, CActualCapacityColumnKeys.配管相当長による補正_補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByLength(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        ' Haibunritu is converted to Double and multiplied by 100 for display, so
                        ' a value of 0.25 prints as 25.00.
                        d = CDbl(cr.IndoorUnitCalcResult(indoor.Key).Haibunritu(y)) * 100
                        SetData(_row + y, CActualCapacityColumnKeys.室内機配分比率, d.ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        ' The indoor corrected capacity is TempNouryoku3, and the last column
                        ' takes ActualCapacity_kw.
                        SetData(_row + y, CActualCapacityColumnKeys.室内機補正能力, cr.IndoorUnitCalcResult(indoor.Key).TempNouryoku3(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                        SetData(_row + y, CActualCapacityColumnKeys.実能力, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                    Next
                    _row += 2
                Next

                ' The closing total row has its caption in column 1 and the cooling and heating
                ' sums in the 実能力 column.
                SetData(_row, CActualCapacityColumnKeys.番号_図番, _root.TextManager.GetText(resKey, resOfs_Old, 15))
                For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                    SetData(_row + y, CActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(resKey, resOfs, 11 + y))

                    ' All restarts at zero for each of cooling and heating and adds every indoor
                    ' unit's ActualCapacity_kw, so units of 2.80 and 3.60 give 6.40.
                    Dim All As Decimal = Decimal.Zero
                    For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                        All += cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(y)
                    Next

                    SetData(_row + y, CActualCapacityColumnKeys.実能力, All.ToString(PpgGlobalModule.ConvertFormat("0.00")))

                Next
                _row += 2
            End If

            ' Leaves two blank rows before the next tubing system heading. The row step before it
            ' has already moved past the total pair.
            _row += 2
        End Sub

        ''' <summary>
        ''' Writes the D layout, used for the calculation DLL pattern. It writes a system block with
        ''' cooling and heating ratios and three capacity totals. The table that follows has an
        ''' optional row pair for the set outdoor unit, two rows per listed outdoor unit and two per
        ''' indoor unit. When a set unit row is written, it carries the air and piping corrections,
        ''' and the listed outdoor units show only identifiers and rated capacity. Cancel mode
        ''' writes labels and placeholders only.
        ''' </summary>
        Protected Sub ExportDtypeActualCapacity(ByVal ts As Lorvolin.DocumentObjects.TubingSystem)

            ' Captions come from the 計算DLL resource, but the cooling/heating labels are still read
            ' from 実能力計算結果確認 at 11 + y.
            Dim resKey As TextResourceKeys = TextResourceKeys.実能力計算結果確認_計算DLL
            Dim resOfs As TestResourceOffsetKeys = TestResourceOffsetKeys.Spread
            Dim data As String = "" '文字列

            Dim cr As Lorvolin.DocumentObjects.CalculationActualCapacity = Nothing
            If Not ts Is Nothing Then cr = ts.Calculation(PpgGlobalModule.CalculatingExceptionMode.None, PpgGlobalModule.EnergyTypes.All, Nothing)

            'システム情報
            SetData(_row, DSystemInformationColumnKeys.室内外能力比, _root.TextManager.GetText(resKey, resOfs, 0).Replace("|", " "))
            ' Column 1 gets no caption because it takes the labels, and D has no outdoor condition
            ' column.
            SetData(_row, DSystemInformationColumnKeys.相当長, _root.TextManager.GetText(resKey, resOfs, 1))
            SetData(_row, DSystemInformationColumnKeys.室内機定格能力合計, _root.TextManager.GetText(resKey, resOfs, 3).Replace("|", " "))
            SetData(_row, DSystemInformationColumnKeys.室外機補正能力合計, _root.TextManager.GetText(resKey, resOfs, 4).Replace("|", " "))
            SetData(_row, DSystemInformationColumnKeys.室内機補正能力合計, _root.TextManager.GetText(resKey, resOfs, 5).Replace("|", " "))

            ' The data rows follow directly, with cooling on _row and heating on _row + 1.
            _row += 1

            If Not ts Is Nothing Then

                ' Cancel mode writes only the two labels; ratios, length and totals stay empty.
                If ts.OutdoorUnitDivision.ActualCapacityCancel Then

                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房

                        SetData(_row + y, DSystemInformationColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))

                    Next

                Else

                    ' Unlike A, B and C, D prints the heating ratio as well, on the heating row.
                    SetData(_row, DSystemInformationColumnKeys.室内外能力比, ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                    SetData(_row + 1, DSystemInformationColumnKeys.室内外能力比, ts(PpgGlobalModule.CoolHeatKeys.暖房).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                    For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房

                        SetData(_row + y, DSystemInformationColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))

                    Next

                    SetData(_row, DSystemInformationColumnKeys.相当長, _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, New String() {ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0"))}))

                    ' The indoor rated total adds GetCapacity of each indoor unit for cooling, so
                    ' 5.60 + 7.10 prints 12.70.
                    Dim totalIndoorKeyCapacity_c As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.IndoorUnits.Count - 1
                        totalIndoorKeyCapacity_c += ts.IndoorUnits.ItemAt(i).GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
                    Next
                    data = totalIndoorKeyCapacity_c.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row, DSystemInformationColumnKeys.室内機定格能力合計, data)

                    Dim totalIndoorKeyCapacity_h As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.IndoorUnits.Count - 1
                        totalIndoorKeyCapacity_h += ts.IndoorUnits.ItemAt(i).GetCapacity(PpgGlobalModule.CoolHeatKeys.暖房)
                    Next
                    data = totalIndoorKeyCapacity_h.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row + 1, DSystemInformationColumnKeys.室内機定格能力合計, data)

                    Dim totalOutdoorKeyCapacity_c As Decimal = Decimal.Zero
                    Dim totalOutdoorKeyCapacity_c1 As Decimal = Decimal.Zero
                    ' With a set outdoor unit, the outdoor total is built from the system result
                    ' and percentage coefficients. Without one, it is summed over the listed
                    ' outdoor units.
                    If Not ts.SetOutdoorUnit Is Nothing Then
                        ' When SystemCalcResult(冷房) is above zero, the product is taken with each
                        ' coefficient divided by 100, for example 28.0 × 90 / 100 × 95 / 100 × 100
                        ' / 100 = 23.94. Zero or below falls back to
                        ' TotalOutdoorUnitResult.EstimationCapa_kw.
                        If cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.冷房) > 0 Then
                            totalOutdoorKeyCapacity_c = cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.冷房) * cr.TotalOutdoorUnitResult.CapaEstimationByTemp(PpgGlobalModule.CoolHeatKeys.冷房) / _
                            100 * cr.TotalOutdoorUnitResult.CapaEstimationByLength(PpgGlobalModule.CoolHeatKeys.冷房) / 100 * cr.TotalOutdoorUnitResult(PpgGlobalModule.CoolHeatKeys.冷房) / 100
                        Else
                            totalOutdoorKeyCapacity_c = cr.TotalOutdoorUnitResult.EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.冷房)
                        End If
                    Else
                        ' The listed-unit sum uses ActualCapacity_kw and takes
                        ' TotalOutdoorUnitResult's value for any unit without its own entry.
                        For i As Integer = 0 To ts.OutdoorUnits.Count - 1
                            If cr.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                                totalOutdoorKeyCapacity_c1 = cr.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).ActualCapacity_kw(PpgGlobalModule.CoolHeatKeys.冷房)
                            Else
                                totalOutdoorKeyCapacity_c1 = cr.TotalOutdoorUnitResult.ActualCapacity_kw(PpgGlobalModule.CoolHeatKeys.冷房)
                            End If
                            totalOutdoorKeyCapacity_c += totalOutdoorKeyCapacity_c1
                        Next
                    End If
                    data = totalOutdoorKeyCapacity_c.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row, DSystemInformationColumnKeys.室外機補正能力合計, data)

                    Dim totalOutdoorKeyCapacity_h As Decimal = Decimal.Zero
                    Dim totalOutdoorKeyCapacity_h1 As Decimal = Decimal.Zero
                    If Not ts.SetOutdoorUnit Is Nothing Then
                        If cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.暖房) > 0 Then
                            ' Heating also multiplies in the frost/defrost coefficient: 31.5 × 90
                            ' / 100 × 95 / 100 × 100 / 100 × 90 / 100 = 24.23925, printed as
                            ' 24.24.
                            totalOutdoorKeyCapacity_h = cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.暖房) * cr.TotalOutdoorUnitResult.CapaEstimationByTemp(PpgGlobalModule.CoolHeatKeys.暖房) / _
                            100 * cr.TotalOutdoorUnitResult.CapaEstimationByLength(PpgGlobalModule.CoolHeatKeys.暖房) / 100 * cr.TotalOutdoorUnitResult(PpgGlobalModule.CoolHeatKeys.暖房) / 100 * cr.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(PpgGlobalModule.CoolHeatKeys.暖房) / 100
                        Else
                            totalOutdoorKeyCapacity_h = cr.TotalOutdoorUnitResult.EstimationCapa_kw(PpgGlobalModule.CoolHeatKeys.暖房)
                        End If
                    Else
                        For i As Integer = 0 To ts.OutdoorUnits.Count - 1
                            If cr.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                                totalOutdoorKeyCapacity_h1 = cr.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).ActualCapacity_kw(PpgGlobalModule.CoolHeatKeys.暖房)
                            Else
                                totalOutdoorKeyCapacity_h1 = cr.TotalOutdoorUnitResult.ActualCapacity_kw(PpgGlobalModule.CoolHeatKeys.暖房)
                            End If
                            totalOutdoorKeyCapacity_h += totalOutdoorKeyCapacity_h1
                        Next
                    End If
                    data = totalOutdoorKeyCapacity_h.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row + 1, DSystemInformationColumnKeys.室外機補正能力合計, data)

                    ' The indoor corrected total adds ActualCapacity_kw, whereas the A layout's
                    ' indoor total adds EstimationCapa_kw.
                    Dim totalInKeyCapacity_c As Decimal = Decimal.Zero
                    Dim totalInKeyCapacity_c1 As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.IndoorUnits.Count - 1
                        totalInKeyCapacity_c1 = cr.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).ActualCapacity_kw(PpgGlobalModule.CoolHeatKeys.冷房)
                        totalInKeyCapacity_c += totalInKeyCapacity_c1
                    Next
                    data = totalInKeyCapacity_c.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row, DSystemInformationColumnKeys.室内機補正能力合計, data)

                    Dim totalInKeyCapacity_h As Decimal = Decimal.Zero
                    Dim totalInKeyCapacity_h1 As Decimal = Decimal.Zero
                    For i As Integer = 0 To ts.IndoorUnits.Count - 1
                        totalInKeyCapacity_h1 = cr.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).ActualCapacity_kw(PpgGlobalModule.CoolHeatKeys.暖房)
                        totalInKeyCapacity_h += totalInKeyCapacity_h1
                    Next
                    data = totalInKeyCapacity_h.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    SetData(_row + 1, DSystemInformationColumnKeys.室内機補正能力合計, data)

                End If

            End If

            ' Steps over the heating row and one blank row to the table header.
            _row += 3

            '実能力計算

            SetData(_row, DActualCapacityColumnKeys.番号_図番, _root.TextManager.GetText(resKey, resOfs, 10).Replace("|", " "))
            ' The first header row uses indexes 10 to 17. The second uses 21 to 26, plus 29 and 30
            ' for the kW and kcal/h sub-captions.
            SetData(_row, DActualCapacityColumnKeys.室名_品番, _root.TextManager.GetText(resKey, resOfs, 11).Replace("|", " "))
            SetData(_row, DActualCapacityColumnKeys.定格能力, _root.TextManager.GetText(resKey, resOfs, 12).Replace("|", " ") & _root.TextManager.GetText(resKey, resOfs, 81))
            SetData(_row, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, _root.TextManager.GetText(resKey, resOfs, 13).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, _root.TextManager.GetText(resKey, resOfs, 21).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.空気条件による能力補正_補正係数, _root.TextManager.GetText(resKey, resOfs, 22).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.空気条件による能力補正_補正能力, _root.TextManager.GetText(resKey, resOfs, 23).Replace("|", " "))
            SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_高低差, _root.TextManager.GetText(resKey, resOfs, 14).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.配管相当長による能力補正_高低差, _root.TextManager.GetText(resKey, resOfs, 24).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.配管相当長による能力補正_相当長, _root.TextManager.GetText(resKey, resOfs, 25).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.配管相当長による能力補正_補正係数, _root.TextManager.GetText(resKey, resOfs, 26).Replace("|", " "))
            SetData(_row, DActualCapacityColumnKeys.着霜_除霜による補正係数, _root.TextManager.GetText(resKey, resOfs, 15).Replace("|", " "))
            SetData(_row, DActualCapacityColumnKeys.電気ヒータ, _root.TextManager.GetText(resKey, resOfs, 16).Replace("|", " "))
            SetData(_row, DActualCapacityColumnKeys.実能力_kW, _root.TextManager.GetText(resKey, resOfs, 17).Replace("|", " "))
            SetData(_row + 1, DActualCapacityColumnKeys.実能力_kW, _root.TextManager.GetText(resKey, resOfs, 29))
            SetData(_row + 1, DActualCapacityColumnKeys.実能力_kcal_h, _root.TextManager.GetText(resKey, resOfs, 30))
            ' The unit rows start below the two header rows.
            _row += 2

            If Not ts Is Nothing Then

                If ts.OutdoorUnitDivision.ActualCapacityCancel Then

                    ' In cancel mode, outdoor units show their drawing number and model on the
                    ' second row, plus the labels and placeholder.
                    For Each outdoor As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
                        SetData(_row + 1, DActualCapacityColumnKeys.番号_図番, outdoor.DrawingNumber)
                        SetData(_row + 1, DActualCapacityColumnKeys.室名_品番, outdoor.Master.ModelName)
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, DActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))
                            data = "    " & _root.TextManager.GetText(TextResourceKeys.度) & _
                                    "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                        Next
                        _row += 2
                    Next

                    For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                        SetData(_row, DActualCapacityColumnKeys.番号_図番, "'(" & (indoor.IndexOf + 1).ToString & ")")
                        SetData(_row + 1, DActualCapacityColumnKeys.番号_図番, indoor.DrawingNumber)
                        SetData(_row, DActualCapacityColumnKeys.室名_品番, indoor.RoomName)
                        SetData(_row + 1, DActualCapacityColumnKeys.室名_品番, indoor.Master.ModelName)
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, DActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))
                            data = "    " & _root.TextManager.GetText(TextResourceKeys.度) & _
                                    "    " & _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                        Next
                        _row += 2
                    Next

                Else

                    ' summer records whether the set outdoor unit row was written. When it is
                    ' True, the listed outdoor units below skip the columns that row already
                    ' filled.
                    Dim summer As Boolean = False
                    If Not ts.SetOutdoorUnit Is Nothing Then
                        '系統吐出し量
                        Dim total_c As Decimal = 0D
                        Dim total_h As Decimal = 0D

                        ' The set unit's rated values come from its 50 Hz figures when the
                        ' document cycle is Hz50, and from the 60 Hz figures for any other cycle.
                        total_c = If(ts.Document.Properties.Cycle = Lorvolin.DocumentObjects.CycleKeys.Hz50, ts.SetOutdoorUnit.Cool50Hz, ts.SetOutdoorUnit.Cool60Hz)
                        total_h = If(ts.Document.Properties.Cycle = Lorvolin.DocumentObjects.CycleKeys.Hz50, ts.SetOutdoorUnit.Hot50Hz, ts.SetOutdoorUnit.Hot60Hz)

                        ' summer is set before the row is written and is read only by the outdoor
                        ' loop that follows.
                        summer = True

                        ' The set unit row has its model name on the second row but no drawing
                        ' number.
                        SetData(_row + 1, DActualCapacityColumnKeys.室名_品番, ts.SetOutdoorUnit.ModelName)
                        SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_高低差, cr.SystemCalcResult.Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_相当長, cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, DActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))
                            ' The rated capacity is total_c on the cooling row and total_h on the
                            ' heating row.
                            SetData(_row + y, DActualCapacityColumnKeys.定格能力, If(y = 0, total_c, total_h).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                            Dim d As Double = If(y = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                            data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                            d = If(y = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                            data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByTemp(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            ' Corrected capacity = rated × temperature coefficient / 100, so 28.0
                            ' × 90 / 100 gives 25.20.
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_補正能力, (If(y = 0, total_c, total_h) * cr.TotalOutdoorUnitResult.CapaEstimationByTemp(y) / _
                            100).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            SetData(_row + y, DActualCapacityColumnKeys.配管相当長による能力補正_補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByLength(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            ' The frost/defrost coefficient appears on the heating row only, with
                            ' no water-source exception as in A.
                            If y = PpgGlobalModule.CoolHeatKeys.暖房 Then
                                SetData(_row + y, DActualCapacityColumnKeys.着霜_除霜による補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            End If
                        Next
                        _row += 2
                    End If

                    For Each outdoor As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
                        SetData(_row + 1, DActualCapacityColumnKeys.番号_図番, outdoor.DrawingNumber)
                        SetData(_row + 1, DActualCapacityColumnKeys.室名_品番, outdoor.Master.ModelName)
                        ' Without a set unit, each listed outdoor unit shows the system-level
                        ' elevation and length on its first row. With one, these cells are left to
                        ' the set unit row.
                        If summer = False Then
                            SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_高低差, cr.SystemCalcResult.Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                            SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_相当長, cr.SystemCalcResult(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        End If
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, DActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))
                            SetData(_row + y, DActualCapacityColumnKeys.定格能力, cr.OutdoorUnitCalcResult(outdoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                            ' The conditions, coefficients and corrected capacity follow the same
                            ' rule and are written only when no set unit row exists. Rated
                            ' capacity is always written.
                            If summer = False Then

                                Dim d As Double = If(y = 0, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter)
                                data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                                d = If(y = 0, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter)
                                data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                                data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                                SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)
                                SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByTemp(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                                ' Uses this unit's own rated capacity with the shared temperature
                                ' coefficient, so 14.0 × 90 / 100 gives 12.60.
                                SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_補正能力, (cr.OutdoorUnitCalcResult(outdoor.Key).RatedCapacity(y) * cr.TotalOutdoorUnitResult.CapaEstimationByTemp(y) / _
                                100).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                                SetData(_row + y, DActualCapacityColumnKeys.配管相当長による能力補正_補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByLength(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))

                                If y = PpgGlobalModule.CoolHeatKeys.暖房 Then

                                    SetData(_row + y, DActualCapacityColumnKeys.着霜_除霜による補正係数, cr.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                                End If
                            End If
                        Next
                        _row += 2
                    Next
                    ' Indoor rows are written the same way whether or not a set unit row exists.
                    For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                        SetData(_row, DActualCapacityColumnKeys.番号_図番, "'(" & (indoor.IndexOf + 1).ToString & ")")
                        SetData(_row + 1, DActualCapacityColumnKeys.番号_図番, indoor.DrawingNumber)
                        SetData(_row, DActualCapacityColumnKeys.室名_品番, indoor.RoomName)
                        SetData(_row + 1, DActualCapacityColumnKeys.室名_品番, indoor.Master.ModelName)
                        SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_高低差, cr.IndoorUnitCalcResult(indoor.Key).Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        SetData(_row, DActualCapacityColumnKeys.配管相当長による能力補正_相当長, cr.IndoorUnitCalcResult(indoor.Key)(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                        For y As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                            SetData(_row + y, DActualCapacityColumnKeys.冷暖房, _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, resOfs, 11 + y))

                            SetData(_row + y, DActualCapacityColumnKeys.定格能力, cr.IndoorUnitCalcResult(indoor.Key).RatedCapacity(y).ToString(PpgGlobalModule.ConvertFormat("0.0")))

                            Dim d As Double = If(y = 0, indoor.Temperature.DB.Summer, indoor.Temperature.DB.Winter)
                            data = d.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                            d = If(y = 0, indoor.Temperature.RH.Summer, indoor.Temperature.RH.Winter)
                            data &= d.ToString(PpgGlobalModule.ConvertFormat("0"))
                            data &= _root.TextManager.GetText(TextResourceKeys.Percent)
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_空気条件, data)

                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByTemp(y).ToString("0.00"))
                            ' 補正能力 takes RevisionCapacity. The coefficient and corrected capacity
                            ' cells use literal patterns rather than ConvertFormat.
                            SetData(_row + y, DActualCapacityColumnKeys.空気条件による能力補正_補正能力, cr.IndoorUnitCalcResult(indoor.Key).RevisionCapacity(y).ToString("0.00"))
                            SetData(_row + y, DActualCapacityColumnKeys.配管相当長による能力補正_補正係数, cr.IndoorUnitCalcResult(indoor.Key).CapaEstimationByLength(y).ToString("0.00"))
                            ' The heater value goes only on the heating row and only when it is
                            ' above zero; And evaluates both sides.
                            If y = PpgGlobalModule.CoolHeatKeys.暖房 And indoor.Master.HeaterCapacity > 0 Then
                                SetData(_row + y, DActualCapacityColumnKeys.電気ヒータ, indoor.Master.HeaterCapacity.ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            End If
                            SetData(_row + y, DActualCapacityColumnKeys.実能力_kW, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(y).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                            SetData(_row + y, DActualCapacityColumnKeys.実能力_kcal_h, cr.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kcal(y).ToString("0"))
                        Next
                        _row += 2
                    Next
                End If

            End If

            ' Leaves two blank rows before the next tubing system heading.
            _row += 2

        End Sub

        ''' <summary>
        ''' Each overload forwards its enum value as the column number, so 実能力_kW of
        ''' AActualCapacityColumnKeys lands in column 15. All eight overloads differ only in the
        ''' enum type they accept.
        ''' </summary>
        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As AActualCapacityColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As ASystemInformationColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As BActualCapacityColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As BSystemInformationColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As CActualCapacityColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As CSystemInformationColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As DSystemInformationColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As DActualCapacityColumnKeys, ByVal data As String)
            MyBase.SetData(row, col, data)
        End Sub
    End Class
End Namespace

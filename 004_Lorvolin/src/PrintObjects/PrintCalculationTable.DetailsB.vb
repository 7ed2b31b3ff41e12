' Prints one tubing system's block of the actual-capacity calculation table (layout B) onto a
' print page, after running that system's capacity calculation. On the first pass, when
' _OutdoorIndex is zero, it draws the system title and a summary in the left column: total
' capacities, usage ratios and, for water-heat-source domestic systems, water data. It then draws
' the outdoor unit rows through SetOutdoorUnit_B, two-line indoor unit rows filled column by
' column, the vertical rules and the outer frame. The fields _OutdoorIndex and _IndoorIndex hold
' progress between calls. When space runs out the method returns False with them pointing at the
' first undrawn unit, so calling it again resumes there. _currentY is the page cursor shared with
' the rest of the class, and each drawn row advances it.
Option Strict Off
Option Explicit On

Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.IoFiles
Imports Lorvolin.PPGDSLanguage
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace PrintObjects
   Partial Friend Class PrintCalculationTable
      Inherits PrintDocumentBase


      ''' <summary>
      ''' Returns True when every outdoor and indoor row of the system fitted on the page. It
      ''' returns False when the block could not start or when a row did not fit. Before returning
      ''' it sets _currentTableUnderLine and _currentY to the bottom of what it drew, so the caller
      ''' can place the next block below.
      ''' </summary>
      Private Function SetActualCapacityOfIndoorAndOutdoorUnitsDetails_B(ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                                                                         ByVal ts As TubingSystem) As Boolean

         ' The calculation runs on every call, including resumed ones. Every per-unit value
         ' printed below is looked up in this result by the unit's Key.
         Dim cac As CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, Nothing)
         ' Despite its name, this flag ends up meaning "everything fitted". Any page-overflow
         ' check clears it, and it is the method's return value.
         Dim PreSetFlg As Boolean = True
         Dim TitleText As String = ""

         ' The Graphics object belongs to the print event. Only this local reference is cleared at
         ' the end; nothing here disposes it.
         Dim g As Graphics = e.Graphics
         ' The top of the block is remembered so the vertical column rules can run from here down
         ' to wherever the rows end.
         Dim tableStartY As Single = _currentY

         Dim OuIndex As Integer = 0
         Dim InIndex As Integer = 0
         Dim format As TextAlignKeys

         ' 表示する顕熱列があるかどうか
         Dim bIsShowSH As Boolean = False
         ' Set only when the summary section is drawn. It later forces the block to a minimum
         ' height.
         Dim bIsExistOutdoor As Boolean = False

         ' 顕熱表示を行うのであればその分の空行を計算する
         Dim AddSHRowSpace As Single = 0.0F

         ' cnt is the number of summary lines the block must make room for: 14 normally, and 18
         ' when the extra water-temperature, flow and antifreeze lines are printed. The start
         ' check needs cnt + 4 lines. With a font height of 10 that is 180 units of free space
         ' below _currentY, or 220 for a water-heat-source system.
         Dim cnt As Integer = 14
         ' The same condition guards the four extra water lines in the summary below, so this
         ' count and that output must change together.
         If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ts.OutdoorUnitDivision.WaterHeatSource = True Then cnt = cnt + 4

         '---------------------------------------------
         '開始位置のチェック
         '---------------------------------------------
         If _currentY + _normalFontHeight * (cnt + 4) > _drawArea.Bottom Then
            '描画位置が一行目の表示量を超えるとき
            Return False
         End If

         ' The frame drawn at the end spans from this top line to _currentTableUnderLine.
         _currentTableTopLine = _currentY

         '系統名・記号の文字列の修正
         AddSHRowSpace = _currentY + _normalFontTopSpace
         ' The title is the one-based system position padded to two digits, then the system text.
         ' IndexOf 0 gives "[01] name" and IndexOf 11 gives "[12] name".
         Dim tokens As String = "["
         TitleText = tokens & (ts.IndexOf + 1).ToString("00") & "] " & ts.Text

         '系統名・記号を描画する
         Dim rct As New RectangleF(_colsB(BColKeys.系統名).Left + _normalFontWidth / 2, _
                                   AddSHRowSpace, _
                                   _colsB(BColKeys.系統名).Width - (_normalFontWidth / 2), _
                                   _normalFontHeight)

         ' Character trimming cuts a long title at the edge of the rectangle, so it cannot spill
         ' into the next column. The StringFormat is disposed right after its single use.
         Dim format1 As New StringFormat()
         format1.Trimming = StringTrimming.Character
         g.DrawString(TitleText, _normalFont, Brushes.Black, rct, format1)
         format1.Dispose()

         '---------------------------------------------
         '屋外機の能力情報を描画する
         '---------------------------------------------
         If _OutdoorIndex = 0 Then
            '屋外機能力情報タイトル
            AddSHRowSpace += _normalFontHeight * 2.0F

            '冷房能力=xxx.xx
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_5行目_冷房能力入力値, ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00")))
            ' The summary lines are placed through AddSHRowSpace, a separate y cursor that starts
            ' at the title line. _currentY is not moved, so the unit rows are drawn alongside the
            ' summary in the other columns.
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight
            '冷房能力=xxx.xx(合計)
            TitleText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 71)
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '冷房能力定格=x.x(合計) kW
            Dim dcRatedCoolCap As Decimal = 0 'add 2015/03/02 
            ' The rated cooling total adds up the calculated rated capacity of every indoor unit.
            ' It needs an entry in cac for each indoor unit's Key.
            For i As Integer = 0 To ts.IndoorUnits.Count - 1
               dcRatedCoolCap += cac.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).RatedCapacity(CoolHeatKeys.冷房)
            Next

            ' Resource offset +72 formats a cooling total and +73 a heating total. The same two
            ' offsets are reused for the rated, corrected and actual totals, and each group sits
            ' under its own heading line.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 72, dcRatedCoolCap.ToString(ConvertFormat(_kw_format)))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '暖房能力定格=x.x(合計) kW
            Dim dcRatedHeatCap As Decimal = 0 'add 2015/03/02 
            ' Same summation as above, for the heating rated capacity.
            For i As Integer = 0 To ts.IndoorUnits.Count - 1
               dcRatedHeatCap += cac.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).RatedCapacity(CoolHeatKeys.暖房)
            Next

            ' The heating rated total uses the +73 heating format.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 73, dcRatedHeatCap.ToString(ConvertFormat(_kw_format)))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '              Gs = xx.x
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 74, ts.MeasureCoefficient.ToString(ConvertFormat("0.0")))
            ' This line prints the system's MeasureCoefficient with one decimal place.
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '補正能力(合計) kW
            g.DrawString(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 83), _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight
            ' The corrected totals add each indoor unit's EstimationCapa_kw. They become the
            ' numerators of the usage ratios further down.
            Dim dcDispCoolCap As Decimal = 0 'add 2015/03/0
            For i As Integer = 0 To ts.IndoorUnits.Count - 1
               dcDispCoolCap += cac.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).EstimationCapa_kw(CoolHeatKeys.冷房)
            Next

            ' The corrected cooling total is printed with the same +72 format as the rated cooling
            ' total.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 72, dcDispCoolCap.ToString(ConvertFormat(_kw_format)))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight
            '暖房能力=x.x(合計) kW
            Dim dcDispHeatCap As Decimal = 0 'add 2015/03/02 
            For i As Integer = 0 To ts.IndoorUnits.Count - 1
               dcDispHeatCap += cac.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).EstimationCapa_kw(CoolHeatKeys.暖房)
            Next

            ' The corrected heating total is printed with the +73 format.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 73, dcDispHeatCap.ToString(ConvertFormat(_kw_format)))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '実能力(合計) kW
            g.DrawString(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 84), _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '冷房能力=x.x(合計) kW
            Dim dcActualCoolCap As Decimal = 0
            ' dcOuCap is a scratch value: first each outdoor unit's capacity, later the usage
            ' percentages.
            Dim dcOuCap As Decimal = 0
            For i As Integer = 0 To ts.OutdoorUnits.Count - 1
               ' An outdoor unit with its own calculation entry adds that entry's capacity. A unit
               ' without one falls back to the value in TotalOutdoorUnitResult.
               If cac.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                  dcOuCap = cac.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).EstimationCapa_kw(CoolHeatKeys.冷房)
               Else
                  dcOuCap = cac.TotalOutdoorUnitResult.EstimationCapa_kw(CoolHeatKeys.冷房)
               End If
               dcActualCoolCap += dcOuCap
            Next
            ' The actual cooling total is printed with the +72 cooling format.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 72, dcActualCoolCap.ToString(ConvertFormat(_kw_format)))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight
            '暖房能力=x.x(合計) kW
            Dim dcActualHeatCap As Decimal = 0
            For i As Integer = 0 To ts.OutdoorUnits.Count - 1
               ' Same per-unit lookup and fallback as the cooling loop, for heating.
               If cac.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                  dcOuCap = cac.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).EstimationCapa_kw(CoolHeatKeys.暖房)
               Else
                  dcOuCap = cac.TotalOutdoorUnitResult.EstimationCapa_kw(CoolHeatKeys.暖房)
               End If
               dcActualHeatCap += dcOuCap
            Next
            ' The actual heating total is printed with the +73 heating format.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 73, dcActualHeatCap.ToString(ConvertFormat(_kw_format)))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '使用率(合計) %
            g.DrawString(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 85), _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight
            '冷房使用率(合計) = xx.xx%
            If dcActualCoolCap <> 0 Then
               ' Usage is corrected indoor capacity over actual outdoor capacity as a percentage.
               ' For example, 28 / 35 * 100 = 80, printed as "80.00". A zero actual total prints 0
               ' instead, because dividing a Decimal by zero would throw.
               dcOuCap = dcDispCoolCap / dcActualCoolCap * 100
            Else
               dcOuCap = 0
            End If
            ' The cooling usage ratio uses resource offset +86.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 86, dcOuCap.ToString(ConvertFormat("0.00")))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)
            AddSHRowSpace += _normalFontHeight

            '暖房使用率(合計) = xx.xx%
            If dcActualHeatCap <> 0 Then
               ' Same ratio for heating, with the same guard against a zero actual total.
               dcOuCap = dcDispHeatCap / dcActualHeatCap * 100
            Else
               dcOuCap = 0
            End If
            ' The heating usage ratio uses resource offset +87, printed to two decimal places.
            TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_新 + 87, dcOuCap.ToString(ConvertFormat("0.00")))
            g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)

            ' These four lines are the ones the +4 in cnt reserves space for.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ts.OutdoorUnitDivision.WaterHeatSource = True Then
               '冷却水温度(夏) = xxºC
               AddSHRowSpace += _normalFontHeight
               ' Summer cooling-water temperature, with no decimal places.
               TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_規模表_水温_夏, ts.WaterTemp.Summer.ToString(ConvertFormat("0")))
               g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)


               '冷却水温度(冬) = xxºC
               AddSHRowSpace += _normalFontHeight
               ' Winter cooling-water temperature, with no decimal places.
               TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_規模表_水温_冬, ts.WaterTemp.Winter.ToString(ConvertFormat("0")))
               g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)


               '冷却水量(夏)=xxxm3
               AddSHRowSpace += _normalFontHeight
               ' The water flows of all outdoor units are joined with "/" in list order. Flows of
               ' 5 and 6 print as "5/6", and a single unit prints just its own value.
               Dim WaterFlow As String = ""
               For Each ou As OutdoorUnit In ts.OutdoorUnits
                  If WaterFlow.Length > 0 Then WaterFlow += "/"
                  WaterFlow += ou.WaterFlow.ToString
               Next
               TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_規模表_冷却水量, WaterFlow)
               g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)

               '凍結防止液(夏) = xxL
               AddSHRowSpace += _normalFontHeight
               ' Antifreeze quantity for the system, with no decimal places.
               TitleText = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_規模表_凍結防止液, ts.AntiFreezeSolution.ToString(ConvertFormat("0")))
               g.DrawString(TitleText, _normalFont, Brushes.Black, _colsB(BColKeys.系統名).Left + _normalFontWidth, AddSHRowSpace)

            End If
            ' Marks that the summary was drawn, so the block is later stretched to at least cnt
            ' lines and the summary stays inside the frame.
            bIsExistOutdoor = True

            ' A blank line follows the summary.
            AddSHRowSpace += _normalFontHeight
         End If
         '---------------------------------------------
         '屋外機情報を描画する
         '---------------------------------------------
         If ts.OutdoorUnits.Count = 0 Then
            OuIndex = 1

         Else
            ' SetOutdoorUnit_B gets "Not bModelDisplayed" as its fifth argument, so that argument
            ' is True only for the first outdoor row drawn in this call.
            Dim bModelDisplayed As Boolean = False
            ' Tells later outdoor rows whether a preset row was drawn before them in this call.
            Dim bPreModelDisplayed As Boolean = False

            'PreSetの描画
            If Not ts.SetOutdoorUnit Is Nothing And _OutdoorIndex = 0 Then
               ' The preset row is drawn only on the first pass and needs 8 lines of space. If it
               ' does not fit, PreSetFlg is cleared and no outdoor or indoor rows follow.
               If _currentY + (_normalFontHeight * 8) > _drawArea.Bottom Then
                  '屋外機一台分の表示量を超えるとき
                  PreSetFlg = False
               Else
                  ' A new outdoor unit with the system's SetOutdoorUnit as its Master lets the
                  ' preset row be drawn by the same SetOutdoorUnit_B routine as real units.
                  Dim newOu As OutdoorUnit = _root.ObjectCreator.CreateOutdoorUnit
                  newOu.Master = ts.SetOutdoorUnit
                  SetOutdoorUnit_B(e, _
                                   cac, _
                                   ts, _
                                   newOu, _
                                   True, _
                                   False)
                  bModelDisplayed = True
                  bIsShowSH = True
               End If
               ' Set whether or not the preset fitted. When it did not fit, the loop below is
               ' skipped anyway.
               bPreModelDisplayed = True
            End If

            If PreSetFlg = True Then
               ' The field itself is the loop variable, so its value survives the call. On Exit
               ' For it stays at the unit that did not fit, which the next call resumes from. On
               ' normal completion it ends at Count. Either way it is no longer zero unless there
               ' were no units, so the summary and preset are not redrawn.
               For _OutdoorIndex = _OutdoorIndex To ts.OutdoorUnits.Count - 1
                  '屋外機一台分の表示量を超えるとき
                  If _currentY + (_normalFontHeight * 8) > _drawArea.Bottom Then
                     ' Each outdoor row needs 8 lines of space before drawing.
                     PreSetFlg = False
                     Exit For
                  End If

                  Dim ou As OutdoorUnit = ts.OutdoorUnits.ItemAt(_OutdoorIndex)
                  OuIndex += 1

                  SetOutdoorUnit_B(e, _
                                   cac, _
                                   ts, _
                                   ou, _
                                   Not bModelDisplayed, _
                                   bPreModelDisplayed)
                  bModelDisplayed = True
                  ' Any drawn outdoor row means the indoor section starts with an extra top space
                  ' and a full-width rule.
                  bIsShowSH = True
               Next
            End If
         End If
         '屋内機情報を描画する

         If PreSetFlg = True Then

            '仮設定がある場合は顕熱列の下である２行目をアンダーライン
            If bIsShowSH = True Then
               ' Adding the top space here offsets the rule and all indoor rows below it by that
               ' gap.
               _currentY += _normalFontTopSpace
               g.DrawLine(_linePen, _colsB(BColKeys.番号_図番).Left, _currentY, _colsB(BColKeys.電気ヒータ).Right, _currentY)
            End If

            '屋内機一台分のスペースの計算
            If ts.IndoorUnits.Count = 0 Then
               InIndex = 1

            Else
               ' As with outdoor units, the _IndoorIndex field is the loop variable and keeps the
               ' resume position. Each indoor row also needs 8 lines of free space.
               For _IndoorIndex = _IndoorIndex To ts.IndoorUnits.Count - 1
                  '屋内機一台分の表示量を超えるとき
                  If _currentY + (_normalFontHeight * 8) > _drawArea.Bottom Then
                     PreSetFlg = False
                     Exit For
                  End If

                  Dim indoor As IndoorUnit = ts.IndoorUnits.ItemAt(_IndoorIndex)
                  InIndex += 1

                  ' Columns are visited in enum order from 番号_図番 to 実能力_kcal_h_顕熱表示用_顕熱. Columns
                  ' that exclusionCheck_BColKeys rejects are skipped, both here and for the
                  ' vertical rules.
                  For colkey As BColKeys = BColKeys.番号_図番 To BColKeys.実能力_kcal_h_顕熱表示用_顕熱
                     If exclusionCheck_BColKeys(colkey) Then

                        ' Each indoor row has two text lines. The cooling key fills the upper line
                        ' and the heating key the lower one.
                        For aa As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                           ' Text and alignment are reset for each cell. A case that sets no text
                           ' leaves the cell blank, and a case that sets no alignment is centred.
                           format = TextAlignKeys.Center
                           TitleText = ""
                           Select Case colkey
                              Case BColKeys.番号_図番
                                 If aa = CoolHeatKeys.冷房 Then
                                    ' The upper line shows the one-based unit number in
                                    ' parentheses, e.g. IndexOf 0 gives "(1)".
                                    TitleText = "(" & indoor.IndexOf + 1 & ")"
                                 Else
                                    TitleText = indoor.DrawingNumber
                                    format = TextAlignKeys.Left
                                 End If
                              Case BColKeys.品番_室名
                                 If aa = CoolHeatKeys.冷房 Then
                                    TitleText = indoor.RoomName
                                 Else
                                    TitleText = indoor.Master.ModelName
                                 End If
                                 format = TextAlignKeys.Left

                              Case BColKeys.冷暖房
                                 ' The upper line shows the cooling label and the lower line the
                                 ' heating label.
                                 TitleText = _root.TextManager.GetText(If(aa = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))

                              Case BColKeys.定格能力
                                 TitleText = cac.IndoorUnitCalcResult(indoor.Key).RatedCapacity(aa).ToString(ConvertFormat(_kw_format))
                                 format = TextAlignKeys.Right

                              Case BColKeys.定格能力_顕熱表示用_潜熱
                                 ' This column prints the same rated value as 定格能力, for whichever
                                 ' of the two column sets exclusionCheck_BColKeys keeps.
                                 TitleText = cac.IndoorUnitCalcResult(indoor.Key).RatedCapacity(aa).ToString(ConvertFormat(_kw_format))
                                 format = TextAlignKeys.Right

                              Case BColKeys.定格能力_顕熱表示用_顕熱
                                 ' Sensible-heat values exist only for cooling, so the heating
                                 ' line shows "-".
                                 If aa = CoolHeatKeys.冷房 Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).RatedCapacity_SH(aa).ToString(ConvertFormat(_kw_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.空気条件_温湿度
                                 ' Every calculation column from here on prints "-" for units
                                 ' whose MasterDivision has AHUkitFlg set.
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    ' Builds dry-bulb temperature, degree text, a space, humidity
                                    ' and percent text. Summer DB 27 and RH 47 give "27.0", then
                                    ' the degree text, " 47", then the percent text.
                                    TitleText = (If(aa = CoolHeatKeys.冷房, indoor.Temperature.DB.Summer, indoor.Temperature.DB.Winter)).ToString(ConvertFormat("0.0"))
                                    TitleText += _root.TextManager.GetText(TextResourceKeys.度)
                                    TitleText += " "
                                    TitleText += (If(aa = CoolHeatKeys.冷房, indoor.Temperature.RH.Summer, indoor.Temperature.RH.Winter)).ToString(ConvertFormat("0"))
                                    TitleText += _root.TextManager.GetText(TextResourceKeys.Percent)
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.空気条件_補正係数
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).CapaEstimationByTemp(aa).ToString(ConvertFormat("0.00"))
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.配管相当長_高低差
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    ' Elevation and equivalent length are printed only on the
                                    ' cooling line. The heating line stays empty and is therefore
                                    ' not drawn.
                                    If aa = CoolHeatKeys.冷房 Then
                                       TitleText = cac.IndoorUnitCalcResult(indoor.Key).Elevation.ToString(ConvertFormat("0.0"))
                                    End If
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.配管相当長_相当長
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    If aa = CoolHeatKeys.冷房 Then
                                       TitleText = cac.IndoorUnitCalcResult(indoor.Key).EquivLength(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                                    End If
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If
                              ' The length correction factor is printed on both lines with two
                              ' decimal places.
                              Case BColKeys.配管相当長_補正係数
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).CapaEstimationByLength(aa).ToString(ConvertFormat("0.00"))
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.補正能力_kW
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).EstimationCapa_kw(aa).ToString(ConvertFormat(_kw_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.補正能力_kcal_h
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    ' kcal values use _kcal_format, while kW values use
                                    ' _kw_format.
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).EstimationCapa_kcal(aa).ToString(ConvertFormat(_kcal_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              ' The indoor-outdoor correction factor is printed on both lines with
                              ' two decimal places.
                              Case BColKeys.室内外補正能力比_補正係数
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).CapaEstimationByInOut(aa).ToString(ConvertFormat("0.00"))
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.実能力_kW
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(aa).ToString(ConvertFormat(_kw_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.実能力_kcal_h
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kcal(aa).ToString(ConvertFormat(_kcal_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.実能力_kW_顕熱表示用_潜熱
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(aa).ToString(ConvertFormat(_kw_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.実能力_kcal_h_顕熱表示用_潜熱
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    TitleText = cac.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kcal(aa).ToString(ConvertFormat(_kcal_format))
                                    format = TextAlignKeys.Right
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.実能力_kW_顕熱表示用_顕熱
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    ' Like the rated sensible-heat column, the actual sensible
                                    ' heat is printed only for cooling.
                                    If aa = CoolHeatKeys.冷房 Then
                                       TitleText = cac.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw_SH(aa).ToString(ConvertFormat(_kw_format))
                                       format = TextAlignKeys.Right
                                    Else
                                       TitleText = "-"
                                       format = TextAlignKeys.Center
                                    End If
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.実能力_kcal_h_顕熱表示用_顕熱
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    If aa = CoolHeatKeys.冷房 Then
                                       TitleText = cac.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kcal_SH(aa).ToString(ConvertFormat(_kcal_format))
                                       format = TextAlignKeys.Right
                                    Else
                                       TitleText = "-"
                                       format = TextAlignKeys.Center
                                    End If
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If

                              Case BColKeys.電気ヒータ
                                 If indoor.MasterDivision.AHUkitFlg = False Then
                                    ' Heater capacity is printed only on the heating line, and
                                    ' only when it is greater than zero. Otherwise the cell stays
                                    ' blank.
                                    If (aa = CoolHeatKeys.暖房) And (indoor.Master.HeaterCapacity > 0) Then
                                       TitleText = indoor.Master.HeaterCapacity.ToString(ConvertFormat("0.00"))
                                    End If
                                 Else
                                    TitleText = "-"
                                    format = TextAlignKeys.Center
                                 End If
                           End Select

                           ' When actual capacity is cancelled for the system, every column whose
                           ' enum value lies between 定格能力 and 実能力_kcal_h_顕熱表示用_顕熱 is blanked,
                           ' including cells that would show "-". This depends on the enum's
                           ' declaration order.
                           If ts.IsCancelActualCapacity Then
                              If colkey >= BColKeys.定格能力 AndAlso colkey <= BColKeys.実能力_kcal_h_顕熱表示用_顕熱 Then
                                 TitleText = "" 'ｸﾘｱする
                              End If
                           End If

                           ' Empty text is neither measured nor drawn. That is how blank cells and
                           ' cancelled columns come out.
                           If TitleText.Length > 0 Then
                              ' The measured width is needed only for centred and right-aligned
                              ' text.
                              _textSize = g.MeasureString(TitleText, _normalFont)

                              Select Case format
                                 Case TextAlignKeys.Left
                                    If aa = CoolHeatKeys.冷房 Then
                                       g.DrawString(TitleText, _
                                                    _normalFont, _
                                                    Brushes.Black, _
                                                    _colsB(colkey).Left + (_normalFontWidth / 2), _
                                                    _currentY + _normalFontTopSpace)
                                    Else
                                       ' The second line sits one font height plus two top spaces
                                       ' below the row top, so there is room for the mid-row rule
                                       ' between the lines.
                                       g.DrawString(TitleText, _
                                                    _normalFont, _
                                                    Brushes.Black, _
                                                    _colsB(colkey).Left + (_normalFontWidth / 2), _
                                                    _currentY + _normalFontHeight + (_normalFontTopSpace * 2))
                                    End If

                                 Case TextAlignKeys.Center
                                    If aa = CoolHeatKeys.冷房 Then
                                       ' Centred text is placed at the column centre minus half
                                       ' the measured width.
                                       g.DrawString(TitleText, _
                                                    _normalFont, _
                                                    Brushes.Black, _
                                                    _colsB(colkey).Center - (_textSize.Width / 2), _
                                                    _currentY + _normalFontTopSpace)
                                    Else
                                       g.DrawString(TitleText, _
                                                    _normalFont, _
                                                    Brushes.Black, _
                                                    _colsB(colkey).Center - (_textSize.Width / 2), _
                                                    _currentY + _normalFontHeight + (_normalFontTopSpace * 2))
                                    End If

                                 Case TextAlignKeys.Right
                                    If aa = CoolHeatKeys.冷房 Then
                                       ' Right-aligned text ends half a character width inside the
                                       ' column's right edge.
                                       g.DrawString(TitleText, _
                                                    _normalFont, _
                                                    Brushes.Black, _
                                                    (_colsB(colkey).Right - _textSize.Width) - (_normalFontWidth / 2), _
                                                    _currentY + _normalFontTopSpace)
                                    Else
                                       g.DrawString(TitleText, _
                                                    _normalFont, _
                                                    Brushes.Black, _
                                                    (_colsB(colkey).Right - _textSize.Width) - (_normalFontWidth / 2), _
                                                    _currentY + _normalFontHeight + (_normalFontTopSpace * 2))
                                    End If

                              End Select
                           End If

                        Next
                     End If
                  Next

                  ' The rule between the cooling and heating lines is drawn in two segments. The
                  ' number and model columns to the left of 冷暖房 get no middle rule, and neither do
                  ' the columns between 空気条件_補正係数 and 配管相当長_補正係数.
                  g.DrawLine(_linePen, _colsB(BColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsB(BColKeys.空気条件_補正係数).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                  g.DrawLine(_linePen, _colsB(BColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsB(BColKeys.電気ヒータ).Right, _currentY + _normalFontHeight + _normalFontTopSpace)

                  ' An indoor row is two font heights plus two top spaces tall. With a height of
                  ' 10 and a top space of 2 that is 24. A full-width rule then closes the row.
                  _currentY += _normalFontHeight * 2 + _normalFontTopSpace * 2
                  g.DrawLine(_linePen, _colsB(BColKeys.番号_図番).Left, _currentY, _colsB(BColKeys.電気ヒータ).Right, _currentY)

               Next

            End If
         End If

         '罫線を描画する
         For colkey As BColKeys = BColKeys.番号_図番 To BColKeys.実能力_kcal_h_顕熱表示用_顕熱
            ' Vertical rules run from the block top to the current bottom, at the left edge of
            ' every column the exclusion check keeps.
            If exclusionCheck_BColKeys(colkey) Then
               g.DrawLine(_linePen, _colsB(colkey).Left, tableStartY, _colsB(colkey).Left, _currentY)
            End If
         Next

         '----------------------------------------------------
         '描画終了位置を調整する
         '----------------------------------------------------
         _currentTableUnderLine = _currentY

         '有効データの場合は描画エリア一杯使用する
         If bIsExistOutdoor And (_currentTableUnderLine < _currentTableTopLine + (cnt * (_normalFontHeight + _normalFontTopSpace))) Then
            ' When the summary was drawn, the block is stretched to at least cnt lines of font
            ' height plus top space, so the summary stays inside the frame. With cnt 14, height 10
            ' and top space 2, the bottom is at least 168 below the top line.
            _currentTableUnderLine = _currentTableTopLine + (cnt * (_normalFontHeight + _normalFontTopSpace))
         End If

         ' Moving the shared cursor to the block bottom makes the next block start below the
         ' frame.
         _currentY = _currentTableUnderLine

         '外枠を描画する
         g.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentTableUnderLine - _currentTableTopLine)

         ' This clears only the local reference. The Graphics object still belongs to the print
         ' event.
         g = Nothing
         ' False here leaves _OutdoorIndex and _IndoorIndex at the first undrawn unit for the next
         ' call.
         Return PreSetFlg
      End Function

   End Class
End Namespace

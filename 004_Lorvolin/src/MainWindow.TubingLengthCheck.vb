' Paints a text-only report into a picture box in three stacked sections, each with a bold heading
' and a gradient rule beneath it. The first section is the capacity ratio line or lines, coloured
' against limits that depend on application mode, unit group and earlier check errors. The second
' lists every length-check item as a title row followed by a value/mark/limit row. The third is a
' heading only. DrawTubingLengthCheck leaves the bottom Y in _lastCurrentY, which the Paint
' handler then uses to resize the box and reposition the lists below it, so drawing must run
' before resizing.
Option Strict Off
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.OutdoorUnitSelect
Imports Lorvolin.DocumentObjects.Drawings

Imports Belnedex.DrawingObjects.Primitives
Imports Belnedex.DrawingObjects
Imports Belnedex.BaseCollections

Imports C1.Win.C1Command
Imports Lorvolin.SystemSelectForm

Imports C1.C1Excel
Imports Lorvolin.Extra
Imports Belnedex.DrawingObjects.typeface

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form


#Region "冷媒管径計算表示用"


    ''' <summary>
    ''' Lays out rows top-down by advancing currentY. A full row adds lineHeight, the gaps between
    ''' sections add half or one and a half rows, and the capacity rows add an extra 1.5 pixels.
    ''' </summary>
    Private Sub DrawTubingLengthCheck(ByVal gra As Graphics)

        Dim baseFont As Font = Me.Font
        ' Starts at one decimal place and becomes "0.00" in 平面図 mode. For example, 105.456 prints
        ' as "105.5" by default and as "105.46" in 平面図. Items listed at the fixed-format case
        ' below always use two places.
        Dim defaultDoubleFormat As String = "0.0" '小数点第１位まで　標準

        ' The bold copy is used only for the three section headings and is disposed when the Using
        ' block ends.
        Using fontBold As New Font(baseFont.Name, baseFont.Size, FontStyle.Bold)
            Dim leftMargin As Single = 10.0F
            Dim currentY As Single = 0.0F
            Dim lineY As Single
            Dim lineHeight As Single
            Dim measuredSize As SizeF = gra.MeasureString("f", baseFont)
            ' Row height is the measured height of one glyph plus 2 pixels of spacing. If "f"
            ' measures 12, each row takes 14, so the first rule lands at Y 14 and content starts
            ' at Y 21.
            lineHeight = measuredSize.Height + 2

            ' The gradient spans the whole visible area horizontally and is drawn through a pen,
            ' so each rule below fades from one system colour to the other across the box.
            Dim lgBrushForMeasureCurve As New System.Drawing.Drawing2D.LinearGradientBrush(gra.VisibleClipBounds, SystemColors.GradientActiveCaption, SystemColors.GradientInactiveCaption, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
            Dim penForMeasureCurve As New Pen(lgBrushForMeasureCurve)


            ' This format is used only for the rectangle-bounded title rows. Long titles get cut
            ' with an ellipsis instead of wrapping, which keeps every title exactly one lineHeight
            ' tall.
            Dim sf As New StringFormat
            sf.FormatFlags = StringFormatFlags.NoWrap
            sf.Trimming = StringTrimming.EllipsisCharacter

            Dim drawText As String = ""

            drawText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 21)

            gra.DrawString(drawText, fontBold, Brushes.Black, leftMargin, currentY)

            currentY += lineHeight
            '太線描画
            lineY = currentY
            gra.DrawLine(penForMeasureCurve, gra.VisibleClipBounds.Left, lineY, gra.VisibleClipBounds.Right, lineY)


            ' The capacity block is skipped when there is no system or no outdoor units. This
            ' half-row gap and the one-and-a-half-row gap after the block are still added either
            ' way.
            currentY += lineHeight * 0.5F
            ' From here on the code reads OutdoorUnits.Typical.Master. The Paint handler only
            ' calls this method after checking that both are non-null.
            If (_activeSystem IsNot Nothing) AndAlso (_activeSystem.OutdoorUnits.Count) > 0 Then

                '最大能力比
                If _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then
                    defaultDoubleFormat = "0.00"
                End If
                Dim capacityBrush As Brush = Brushes.Blue

                ' These are the starting limits taken from the master unit. The steps that follow
                ' may replace them, and a later step wins over an earlier one.
                Dim maxCapacityRatio As Double = _activeSystem.OutdoorUnits.Typical.Master.MaxCapacityRatio
                Dim minCapacityRatio As Double = _activeSystem.OutdoorUnits.Typical.Master.MinCapacityRatio
                ' In 国内 mode, the listed GHP groups take their upper limit from
                ' GetT1MultiMaxCapacityRatio instead of the master unit.
                If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                    Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_T1マルチ,
                             OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ,
                             OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル,
                             OutdoorUnitGroupKeys.GHP_T2マルチ,
                             OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                             OutdoorUnitGroupKeys.GHP_U1マルチ,
                             OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ,
                             OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                             OutdoorUnitGroupKeys.GHP_A1マルチ,
                             OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル,
                             OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                             OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                             OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル,
                             OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル,
                             OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                            maxCapacityRatio = _activeSystem.GetT1MultiMaxCapacityRatio()
                    End Select

                End If
                ' In 海外版 mode, selecting HighFresh caps the limit at 100 first. The listed groups
                ' then override it again with GetT1MultiMaxCapacityRatio, so for those groups the
                ' cap of 100 does not survive.
                If (_root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                    If _activeSystem.IsHighFreshSelected Then
                        maxCapacityRatio = 100 '海外版はマスター室外機の選択圧を上限１００％
                    End If
                    Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                                         OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                                          OutdoorUnitGroupKeys.GHP_ハイブリッド
                            maxCapacityRatio = _activeSystem.GetT1MultiMaxCapacityRatio()
                    End Select
                End If
                ' The master's minimum is passed through and the returned value is kept. A result
                ' of 0 turns off the under-limit check further down.
                minCapacityRatio = _activeSystem.GetGHP_WmultiMinimunCapacityRate(minCapacityRatio)

                ' When the 室外室内高低差 item exists and has IsError2 set, the upper limit drops to 100.
                ' For example, a 冷房 ratio of 105 that would pass against 130 is drawn red.
                If _activeSystem.IsOver70mTarget(_activeSystem.OutdoorUnitDivisionID) Then
                    If _activeSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) Then
                        If _activeSystem.LengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).IsError2 Then
                            maxCapacityRatio = 100.0  'エラーの場合当然110％と判定される
                        End If
                    End If
                End If


                ''追加 ''20190110
                If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision.PasswordManegement Then
                    ' For divisions with PasswordManegement set, an IsError2 on either
                    ' height-difference item also forces the upper limit to 100.
                    If _activeSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) Then
                        If _activeSystem.LengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).IsError2 Then
                            maxCapacityRatio = 100.0  'エラーの場合当然110％と判定される
                        End If
                    End If

                    If _activeSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) Then
                        If _activeSystem.LengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).IsError2 Then
                            maxCapacityRatio = 100.0  'エラーの場合当然110％と判定される
                        End If
                    End If

                End If




                ' The 30 m indoor-interval rule applies only in 国内 mode and forces the limit to
                ' 100 when 室内間高低差 carries IsError2.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    ''国内のみ　'追加 ''20200729
                    If _activeSystem.IsIndoorUnitVerticalInterval30m(_activeSystem.OutdoorUnitDivision) Then
                        If _activeSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) Then
                            If _activeSystem.LengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).IsError2 Then
                                maxCapacityRatio = 100.0  'エラーの場合当然110％と判定される
                            End If
                        End If
                    End If

                End If


                ' Divisions using 能力計算DLL get two resource-formatted lines, one for 冷房 and one for
                ' 暖房. Every other division gets a single 冷房 percentage.
                If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.能力計算DLL Then

                    If _activeSystem.OutdoorUnits.Count > 0 Then
                        Select Case _root.ApplicationMode

                            Case Root.ApplicationModeKeys.国内
                                ' The colour is decided by the 冷房 ratio alone. With max 120 and
                                ' min 50, a ratio of 125 or 45 turns red and 80 stays blue. With
                                ' min 0, no low value ever turns red.
                                If _activeSystem(CoolHeatKeys.冷房) > maxCapacityRatio Then
                                    capacityBrush = Brushes.Red
                                ElseIf minCapacityRatio <> 0 AndAlso _activeSystem(CoolHeatKeys.冷房) < minCapacityRatio Then
                                    capacityBrush = Brushes.Red
                                End If

                            Case Root.ApplicationModeKeys.海外版
                                ' This ElseIf chain takes the first match. Exceeding the maximum
                                ' gives red, a failed HighFresh check gives magenta, the listed
                                ' PAC groups are tested against 130, and only after those does the
                                ' minimum check run. For those PAC groups the minimum is therefore
                                ' never checked.
                                If _activeSystem(CoolHeatKeys.冷房) > maxCapacityRatio Then
                                    capacityBrush = Brushes.Red '最高能力比よりも高いか
                                    '200%判定Start 20190215
                                ElseIf _activeSystem.IsHighFreshSelected AndAlso _activeSystem.ErrorCheckClass.Check_HighFresh(True, Nothing) = False Then
                                    capacityBrush = Brushes.Magenta
                                    '200%判定End 20190215
                                ElseIf _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way Or
                                    _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_8_10HP Or
                                    _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2 OrElse
                                    _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                                    ' For these groups a 冷房 ratio above 130 shows in magenta, so a
                                    ' ratio of 131 becomes magenta while 130 itself stays blue.
                                    If _activeSystem(CoolHeatKeys.冷房) > 130 Then '130以上
                                        capacityBrush = Brushes.Magenta
                                    End If
                                    'R32 4-6馬力チェック追加
                                ElseIf _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32 OrElse
                                    _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_8_10HP_LZ2_R32 Then

                                    If _activeSystem(CoolHeatKeys.冷房) > 130 Then '130以上

                                        capacityBrush = Brushes.Magenta ' 厳しい色に
                                        ' Above 130, any indoor unit whose 冷房 capacity converts to
                                        ' exactly 1.5 escalates the colour to red. The loop stops
                                        ' at the first such unit.
                                        For Each indoor As IndoorUnit In _activeSystem.IndoorUnits
                                            If Convert.ToDouble(indoor.GetCapacity(CoolHeatKeys.冷房)) = 1.5 Then
                                                capacityBrush = Brushes.Red
                                                Exit For
                                            End If

                                        Next
                                    End If
                                ElseIf minCapacityRatio <> 0 AndAlso _activeSystem(CoolHeatKeys.冷房) < minCapacityRatio Then
                                    capacityBrush = Brushes.Red
                                End If
                        End Select
                    End If

                    ' The ratio is formatted with the mode-dependent format before it is inserted
                    ' into the text resource.
                    drawText = _root.TextManager.GetFormattedText(51353, {_activeSystem(CoolHeatKeys.冷房).ToString(defaultDoubleFormat)})
                    gra.DrawString(drawText, baseFont, capacityBrush, leftMargin, currentY)
                    currentY += lineHeight + 1.5F

                    drawText = _root.TextManager.GetFormattedText(51354, {_activeSystem(CoolHeatKeys.暖房).ToString(defaultDoubleFormat)})
                    ' The colour is reset, so the 暖房 line is always blue whatever colour the 冷房
                    ' line got.
                    capacityBrush = Brushes.Blue 'ここで再初期化

                    gra.DrawString(drawText, baseFont, capacityBrush, leftMargin, currentY)

                Else
                    ' On this path the format is fixed at "0.0" and a literal "%" is appended, so
                    ' defaultDoubleFormat has no effect here.
                    If (_activeSystem.OutdoorUnits.Count) > 0 Then
                        If _activeSystem(CoolHeatKeys.冷房) > maxCapacityRatio Then
                            capacityBrush = Brushes.Red
                        ElseIf minCapacityRatio <> 0 AndAlso _activeSystem(CoolHeatKeys.冷房) < minCapacityRatio Then
                            capacityBrush = Brushes.Red
                        End If
                    End If
                    gra.DrawString(String.Concat(_activeSystem(CoolHeatKeys.冷房).ToString("0.0"), "%"), baseFont, capacityBrush, leftMargin, currentY)
                End If
            End If

            ' This runs whether or not the capacity block was drawn, so the second section always
            ' starts at the same offset below the first rule.
            currentY += lineHeight * 1.5F

            If _activeSystem IsNot Nothing Then
                ' The whole second section, heading and rule included, is drawn only when the
                ' system has at least one check item.
                If _activeSystem.LengthCheckItems.Count > 0 Then
                    Dim rectText As New RectangleF(0, currentY, gra.ClipBounds.Width, lineHeight)
                    drawText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 22)

                    gra.DrawString(drawText, fontBold, Brushes.Black, leftMargin, currentY)

                    currentY += lineHeight

                    lineY = currentY
                    '太線描画
                    gra.DrawLine(penForMeasureCurve, gra.VisibleClipBounds.Left, lineY, gra.VisibleClipBounds.Right, lineY)

                    ' Each value row has three columns: the value at leftMargin (10), the mark at
                    ' 75 and the limit at 100. Longer value text can therefore run into the mark.
                    Dim offset As Single = 65.0F
                    Dim title As String
                    Dim markText As String
                    Dim tani As String

                    currentY += lineHeight * 0.5F
                    ' Items are drawn in the order the dictionary enumerates them. Each one uses
                    ' two rows, a title and then the values.
                    For Each item As KeyValuePair(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) In _activeSystem.LengthCheckItems
                        Dim val As TubingLengthCheckItem = item.Value
                        Dim format As String = ""
                        Dim format2 As String = ""
                        ' Items of type 出荷時充填分 are skipped entirely: no rows are drawn and
                        ' currentY does not move.
                        If val.ItemType <> TubingLengthCheckItemKeys.出荷時充填分 Then
                            Select Case val.ItemType
                                ' These five types always show two decimals. Every other type
                                ' follows defaultDoubleFormat.
                                Case TubingLengthCheckItemKeys.限界濃度, TubingLengthCheckItemKeys.限界濃度_最下階, TubingLengthCheckItemKeys.最大冷媒量, TubingLengthCheckItemKeys.総冷媒量, TubingLengthCheckItemKeys.吐出管追加冷媒量
                                    format = "0.00"
                                Case Else
                                    format = defaultDoubleFormat
                            End Select
                            ' The limit column uses the same format as the value column.
                            format2 = format

                            ' In 国内 mode, a fixed heading row is inserted just before the 限界濃度
                            ' item, which adds one more lineHeight.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                Select Case val.ItemType
                                    Case TubingLengthCheckItemKeys.限界濃度
                                        '限界濃度の見出しを表示
                                        title = "・限界濃度"
                                        rectText = New RectangleF(0, currentY, gra.ClipBounds.Width, lineHeight)
                                        gra.DrawString(title, baseFont, Brushes.Black, rectText, sf)
                                        currentY += lineHeight

                                End Select
                            End If

                            ' The title comes from the item's own TextKey. The mark and the unit
                            ' are read from the next two keys: for a TextKey of 1000 they come
                            ' from 1001 and 1002.
                            title = _root.TextManager.GetText(val.TextKey)
                            ' In 国内 mode every title gets a leading "・" except 限界濃度_最下階, which is
                            ' drawn without one.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                Select Case val.ItemType
                                    Case TubingLengthCheckItemKeys.出荷時充填分, TubingLengthCheckItemKeys.限界濃度_最下階
                                    Case Else
                                        title = "・" & title '項目名の先頭に「・」を付ける (限界濃度・限界濃度_最下階を除く)
                                End Select
                            End If

                            ' An item's own Mark takes precedence, and the text resource is used
                            ' only when Mark is null or empty.
                            If String.IsNullOrEmpty(val.Mark) Then
                                markText = _root.TextManager.GetText(CType(val.TextKey + 1, TextResourceKeys))
                            Else
                                markText = val.Mark
                            End If
                            tani = _root.TextManager.GetText(CType(val.TextKey + 2, TextResourceKeys))

                            ' The title is drawn into a full-width rectangle with the
                            ' no-wrap/ellipsis format, and then currentY moves down to the value
                            ' row.
                            rectText = New RectangleF(0, currentY, gra.ClipBounds.Width, lineHeight)
                            gra.DrawString(title, baseFont, Brushes.Black, rectText, sf)
                            currentY += lineHeight

                            ' Only the value column is coloured. IsError gives red first. If that
                            ' is not set, IsError2 gives magenta but only when MaxValue2 is
                            ' positive. If neither applies, 第一分岐から最長最短 is checked separately.
                            Dim valueBrush As Brush = Brushes.Blue
                            If val.IsError Then
                                valueBrush = Brushes.Red
                            ElseIf val.MaxValue2 > 0 And val.IsError2 Then
                                valueBrush = Brushes.Magenta
                            ElseIf val.ItemType = TubingLengthCheckItemKeys.第一分岐から最長最短 Then
                                Dim d50 As New Decimal(50)
                                Dim d40 As New Decimal(40)
                                ' This case is magenta only when the division's limit is exactly
                                ' 50 and the value exceeds 40. A value of 42 against a limit of 50
                                ' is magenta, while the same 42 against a limit of 60 stays blue.
                                If (_activeSystem.OutdoorUnitDivision.MaxFirstBranchLongestShortest = d50 AndAlso val.Value > d40) Then
                                    valueBrush = Brushes.Magenta
                                End If
                            End If

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    ' In 国内 mode the three columns are the formatted value plus
                                    ' unit in the result colour, the mark in black, and the
                                    ' formatted MaxValue plus unit in blue.
                                    gra.DrawString(String.Concat(val.Value.ToString(ConvertFormat(format)), tani), baseFont, valueBrush, leftMargin, currentY) '数値（色は結果）
                                    gra.DrawString(markText, baseFont, Brushes.Black, leftMargin + offset, currentY) '機器の記号
                                    gra.DrawString(String.Concat(val.MaxValue.ToString(ConvertFormat(format2)), tani), baseFont, Brushes.Blue, leftMargin + offset + 25, currentY) '許容値 Or 機器記号
                                Case Root.ApplicationModeKeys.海外版
                                    ' For 室内最低床面積 in 海外版 mode the first two numeric columns swap.
                                    ' MaxValue goes in the coloured first column and Value goes in
                                    ' the third, and a zero in either is shown as a placeholder
                                    ' instead of a number.
                                    If val.ItemType = TubingLengthCheckItemKeys.室内最低床面積 Then

                                        If val.MaxValue = 0 Then
                                            gra.DrawString("No input", baseFont, valueBrush, leftMargin, currentY)
                                        Else

                                            gra.DrawString(String.Concat(val.MaxValue.ToString(ConvertFormat(format)), tani), baseFont, valueBrush, leftMargin, currentY) '　許容値
                                        End If

                                        gra.DrawString(markText, baseFont, Brushes.Black, leftMargin + offset, currentY) '能力/kw 5.7/14.5 (1.6kw) ... 許容面積   29.1 
                                        If val.Value = 0 Then
                                            gra.DrawString("- - -", baseFont, Brushes.Blue, leftMargin + offset + 25, currentY) '　計算値
                                        Else
                                            gra.DrawString(String.Concat(val.Value.ToString(ConvertFormat(format2)), tani), baseFont, Brushes.Blue, leftMargin + offset + 25, currentY) '　計算値
                                        End If

                                    Else
                                        gra.DrawString(String.Concat(val.Value.ToString(ConvertFormat(format)), tani), baseFont, valueBrush, leftMargin, currentY) '　計算値（色は結果）
                                        gra.DrawString(markText, baseFont, Brushes.Black, leftMargin + offset, currentY) '能力/kw 5.7/14.5 (1.6kw) ...  許容値
                                        ' 総冷媒量 leaves out the limit column in 海外版 mode, so its row
                                        ' shows only the value and the mark.
                                        If val.ItemType <> TubingLengthCheckItemKeys.総冷媒量 Then
                                            gra.DrawString(String.Concat(val.MaxValue.ToString(ConvertFormat(format2)), tani), baseFont, Brushes.Blue, leftMargin + offset + 25, currentY) '　容量比   3.2 %
                                        End If
                                    End If
                            End Select
                            ' This moves past the value row. Together with the title row, that is
                            ' two lineHeights per item, plus one more before 限界濃度 in 国内 mode.
                            currentY += lineHeight
                        End If
                    Next
                End If
            End If

            currentY += lineHeight * 0.5F
            ' When _isLowWorkingAreaHeight is set, the third heading and its rule are left out,
            ' and _lastCurrentY then ends half a row below the second section.
            If Not _isLowWorkingAreaHeight Then

                ' In リニューアル operation mode the heading is the fixed literal, and in all other
                ' modes it is text resource 23.
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
                    drawText = "追加冷媒量チェック"
                Else
                    drawText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 23)
                End If
                gra.DrawString(drawText, fontBold, Brushes.Black, leftMargin, currentY)
                currentY += lineHeight

                lineY = currentY
                '太線描画
                gra.DrawLine(penForMeasureCurve, gra.VisibleClipBounds.Left, lineY, gra.VisibleClipBounds.Right, lineY)

                ' The list is moved here only when there are no check rows and DrawingMode is 系統図.
                ' It goes half a line below the rule; for example, currentY 200 with lineHeight 15
                ' gives 200 + 7 = 207.
                If _activeSystem IsNot Nothing AndAlso
                    _activeSystem.LengthCheckItems.Count = 0 AndAlso _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    ''冷媒配管長さチェック表示なし＝冷媒配管長さチェックエラーなし
                    tubeListView.Location = New Point(tubeListView.Left, CType(currentY + CType(lineHeight, Integer) \ 2, Integer))
                End If
            End If
            ' The Paint handler reads this value immediately after this method returns and uses it
            ' as the box height minus the padding.
            _lastCurrentY = currentY

            ' The pen and the gradient brush are created anew on every paint and released here
            ' after the last rule has been drawn.
            penForMeasureCurve.Dispose()
            lgBrushForMeasureCurve.Dispose()
        End Using
    End Sub


    ''' <summary>
    ''' Repaints the check panel and resizes it to fit what was just drawn.
    ''' </summary>
    Private Sub tubingLengthCheckPictureBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tubingLengthCheckPictureBox.Paint
        ' All four conditions must hold: DrawTubingLengthCheck dereferences Typical.Master once
        ' outdoor units exist, so a missing master would fail inside the drawing code.
        If _activeSystem IsNot Nothing AndAlso (_activeSystem.OutdoorUnits.Count) > 0 AndAlso _activeSystem.OutdoorUnits.Typical IsNot Nothing AndAlso _activeSystem.OutdoorUnits.Typical.Master IsNot Nothing Then
            DrawTubingLengthCheck(e.Graphics)
            ' Height follows the bottom recorded by DrawTubingLengthCheck, so the box grows or
            ' shrinks with the number of check rows. That call must run first. The extra 6 pixels
            ' keep the last row from touching the edge.
            ' Only on a change: under Mono re-laying out the lists repaints this box again.
            If tubingLengthCheckPictureBox.Height <> CInt(_lastCurrentY) + 6 Then
                tubingLengthCheckPictureBox.Height = CInt(_lastCurrentY) + 6
                RefreshTubingSizeListViewPosition()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the second panel. It is drawn only in 国内 mode and depends on DrawTubingLengthCheck2
    ''' and _lastCurrentY2 instead of the first panel's state.
    ''' </summary>
    Private Sub tubingLengthCheckPictureBox2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tubingLengthCheckPictureBox2.Paint
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnits.Count > 0 AndAlso _activeSystem.OutdoorUnits.Typical IsNot Nothing Then
            DrawTubingLengthCheck2(e.Graphics)
            ' Unlike the first handler, this one sets the height and repositions the list views on
            ' every paint, not only when the height changes.
            tubingLengthCheckPictureBox2.Height = CInt(_lastCurrentY2) + 6
            RefreshTubingSizeListViewPosition()
        End If
    End Sub

#End Region

End Class

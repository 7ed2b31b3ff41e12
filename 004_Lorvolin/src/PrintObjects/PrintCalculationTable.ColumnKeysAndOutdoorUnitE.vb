' Prints the E-layout outdoor-unit row and the note block of an actual-capacity calculation table,
' and declares the column key sets for the A to E layouts. SetOutdoorUnit_E walks the E columns in
' declaration order. It keeps only those that exclusionCheck_EColKeys allows for the current
' sensible-heat display mode, writes a cooling line and then a heating line into each kept _colsE
' cell, and moves the shared _currentY down by two text lines. SetNotes_E draws its notes from
' wherever _currentY stands, right-aligned to the same edge as the row's bottom rule.
Imports System.Text.RegularExpressions
Imports Lorvolin.DocumentObjects
Namespace PrintObjects
Partial Friend Class PrintCalculationTable
    Inherits PrintDocumentBase

#Region "列の宣言"
    '新レイアウト(Bタイプ)
    Private Enum BColKeys
        系統名
        番号_図番
        品番_室名
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        機種による能力補正係数
        空気条件_温湿度
        空気条件_補正係数
        配管相当長_高低差
        配管相当長_相当長
        配管相当長_補正係数
        着霜除霜_補正係数
        補正能力_kW
        補正能力_kcal_h
        室内外補正能力比_補正係数
        実能力_kW
        実能力_kcal_h
        実能力_kW_顕熱表示用_潜熱
        実能力_kcal_h_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        実能力_kcal_h_顕熱表示用_顕熱
        電気ヒータ
        ''' <summary>
        ''' max aliases the last member so loops can run from a first column To max; a column added
        ''' after the current last member is skipped by such loops unless max is moved to it.
        ''' </summary>
        max = 電気ヒータ
    End Enum
    '新レイアウト Aタイプ
    Private Enum AColKeys
        系統名
        番号_機番
        室名_品名
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        室内ユニット補正能力
        室内温湿度条件
        温度条件による能力補正係数
        配管相当長_高低差
        配管相当長_相当長
        配管相当長_補正係数
        実能力_kW
        実能力_kcal_h
        実能力_kW_顕熱表示用_潜熱
        実能力_kcal_h_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        実能力_kcal_h_顕熱表示用_顕熱
        電気ヒータ
        max = 電気ヒータ
    End Enum
    ''' <summary>
    ''' _colsE is indexed by these values and SetOutdoorUnit_E visits them in declaration order, so
    ''' reordering members changes both which cell is looked up and the drawing order.
    ''' </summary>
    Private Enum EColKeys
        系統名
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        室内外接続容量比
        空気条件_温湿度
        空気条件_補正係数
        補正能力_kW
        着霜除霜_補正係数
        配管相当長_高低差
        配管相当長_相当長
        配管相当長_補正係数
        室内機配分比率
        室内機補正能力
        実能力_kW
        実能力_kW_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        max = 実能力_kW_顕熱表示用_顕熱
    End Enum
    ''' <summary>
    ''' Same members as EColKeys except that it has no 着霜除霜_補正係数 column.
    ''' </summary>
    Private Enum CColKeys
        系統名
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        室内外接続容量比
        空気条件_温湿度
        空気条件_補正係数
        補正能力_kW
        配管相当長_高低差
        配管相当長_相当長
        配管相当長_補正係数
        室内機配分比率
        室内機補正能力
        実能力_kW
        実能力_kW_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        max = 実能力_kW_顕熱表示用_顕熱
    End Enum
    '新レイアウト GHP
    Private Enum DColKeys
        系統名
        番号_図番
        品番_室名
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        空気条件_温度
        空気条件_湿度
        空気条件_補正係数
        補正能力
        配管相当長_高低差
        配管相当長_相当長
        配管相当長_補正係数
        着霜除霜_補正係数
        電気ヒータ
        実能力_kW
        実能力_kcal_h
        実能力_kW_顕熱表示用_潜熱
        実能力_kcal_h_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        実能力_kcal_h_顕熱表示用_顕熱
        ''' <summary>
        ''' As in the other enums, max must keep pointing at the last member.
        ''' </summary>
        max = 実能力_kcal_h_顕熱表示用_顕熱
    End Enum
#End Region


    'Drawing

    Private Sub SetOutdoorUnit_E(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal calc As CalculationActualCapacity, ByVal ts As TubingSystem, ByVal ou As DocumentObjects.OutdoorUnit, ByVal resultOutput As Boolean, Optional ByVal setOuFlg As Boolean = False)

        Dim str As String = ""
        Dim align = TextAlignKeys.Center
        Dim g As Graphics = e.Graphics

        ' When the unit has its own result entry, the capacity columns read it; otherwise they
        ' fall back to TotalOutdoorUnitResult.
        Dim isInOu As Boolean = calc.OutdoorUnitCalcResults.ContainsKey(ou.Key)
        ' Starts after 系統名, so that column never gets text from this method.
        For col As EColKeys = EColKeys.番号_図番 To EColKeys.max
            If Me.exclusionCheck_EColKeys(col) Then
                ' Each column gets two passes, cooling first, then heating. The pass decides the
                ' vertical position used in the drawing step below.
                For ch As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                    align = TextAlignKeys.Center
                    str = ""
                    Select Case col
                        Case EColKeys.番号_図番
                            If ch = CoolHeatKeys.暖房 Then
                                str = ou.DrawingNumber
                                align = TextAlignKeys.Left
                            End If

                        Case EColKeys.室名_品番
                            If ch = CoolHeatKeys.暖房 Then
                                ' setOuFlg shifts the model name right by two spaces.
                                If setOuFlg = True Then
                                    str = "  " + ou.Master.ModelName
                                Else
                                    str = ou.Master.ModelName
                                End If
                                align = TextAlignKeys.Left
                            End If

                        Case EColKeys.冷暖房
                            str = _root.TextManager.GetText(If(ch = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))

                        Case EColKeys.定格能力
                            If isInOu Then
                                ' Rated capacity is printed with one decimal, e.g. a value of 28
                                ' prints as 28.0.
                                str = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(ch).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            Else
                                str = calc.TotalOutdoorUnitResult.RatedCapacity(ch).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            End If
                            align = TextAlignKeys.Right

                        ' In the sensible-heat display mode this latent column takes the place of
                        ' 定格能力 and shows the same rated value.
                        Case EColKeys.定格能力_顕熱表示用_潜熱
                            If isInOu Then
                                str = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(ch).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            Else
                                str = calc.TotalOutdoorUnitResult.RatedCapacity(ch).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            End If
                            align = TextAlignKeys.Right

                        Case EColKeys.定格能力_顕熱表示用_顕熱
                            ' The sensible-heat column has no rated figure for the outdoor unit,
                            ' so a centred dash fills both lines.
                            str = "-"
                            align = TextAlignKeys.Center

                            '補正係数の直下に描画するので冷房時のみの処理とする
                        Case EColKeys.室内外接続容量比
                            ' Only the cooling line is written, and only when results have been
                            ' calculated; the heating line of this cell stays empty.
                            If resultOutput And ch = CoolHeatKeys.冷房 Then    '算出済みで冷房時
                                str = ts(CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                            End If

                        Case EColKeys.空気条件_温湿度
                            '表示に合わせ室外側は小数点第一位まで表示
                            str = (If(ch = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                            ' The result reads as the dry-bulb temperature with one decimal, the
                            ' degree text, a space, then the relative humidity as a whole number
                            ' and the percent text.
                            str += _root.TextManager.GetText(TextResourceKeys.[度]) + " "
                            str += (If(ch = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString(PpgGlobalModule.ConvertFormat("0")))
                            str += _root.TextManager.GetText(TextResourceKeys.Percent)


                        Case EColKeys.補正能力_kW
                            If isInOu Then
                                ' Corrected capacity uses two decimals, unlike the one-decimal
                                ' rated columns.
                                str = calc.OutdoorUnitCalcResult(ou.Key).TempCapacity2(ch).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                            Else
                                str = calc.TotalOutdoorUnitResult.TempCapacity2(ch).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                            End If
                            align = TextAlignKeys.Right

                        ' The frost/defrost factor is written only on the heating line, only when
                        ' the unit has its own result, and only when its master text matches the
                        ' pattern for the application mode. Any other mode writes nothing.
                        Case EColKeys.着霜除霜_補正係数
                            If ch = CoolHeatKeys.暖房 Then
                                If isInOu Then
                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            '国内仕様
                                            If Regex.IsMatch(ou.Master.Text, "^.-E") Then
                                                ' "^.-E" needs the second character to be a hyphen
                                                ' and the third to be E; for example, "X-E..."
                                                ' matches and "XY-E" does not.
                                                str = (calc.OutdoorUnitCalcResult(ou.Key).CapaEstimationByFrostDefrost(ch).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                                            End If
                                        Case Root.ApplicationModeKeys.海外版
                                            ' Modify Start 2020/06/29 EU向けモード対応
                                            If Regex.IsMatch(ou.Master.Text, "^.-..M") Then
                                                ' "^.-..M" needs a hyphen in second place and M in
                                                ' fifth place, with any characters in between.
                                                str = (calc.OutdoorUnitCalcResult(ou.Key).CapaEstimationByFrostDefrost(ch).ToString(PpgGlobalModule.ConvertFormat("0.00")))
                                            End If
                                            'Modify End 2020/06/29
                                    End Select
                                End If
                            End If

                        ' These columns get no text in this row; str stays empty, so nothing is
                        ' drawn for them.
                        Case EColKeys.配管相当長_高低差
                        Case EColKeys.配管相当長_相当長
                        Case EColKeys.配管相当長_補正係数
                        Case EColKeys.室内機配分比率
                        Case EColKeys.室内機補正能力
                        Case EColKeys.実能力_kW
                        Case EColKeys.実能力_kW_顕熱表示用_潜熱
                        Case EColKeys.実能力_kW_顕熱表示用_顕熱

                    End Select


                    ' The empty string doubles as "nothing to draw", which also covers the columns
                    ' skipped above.
                    If str.Length > 0 Then
                        '文字列幅
                        _textSize = g.MeasureString(str, _normalFont)

                        ' Left text starts half a character width inside the cell, right text ends
                        ' half a character width before the cell edge, and centred text is offset
                        ' by half its measured width. The cooling line sits at _currentY plus the
                        ' top space; the heating line sits one font height plus two top spaces
                        ' down. With height 10 and top space 2, these are y+2 and y+14.
                        Select Case align
                            Case TextAlignKeys.Left
                                If ch = CoolHeatKeys.冷房 Then
                                    g.DrawString(str, _normalFont, Brushes.Black, _colsE(col).Left + _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                Else
                                    g.DrawString(str, _normalFont, Brushes.Black, _colsE(col).Left + _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                End If
                            Case TextAlignKeys.Center
                                If ch = CoolHeatKeys.冷房 Then
                                    g.DrawString(str, _normalFont, Brushes.Black, _colsE(col).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace)
                                Else
                                    g.DrawString(str, _normalFont, Brushes.Black, _colsE(col).Center - _textSize.Width / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                End If
                            Case TextAlignKeys.Right
                                If ch = CoolHeatKeys.冷房 Then
                                    g.DrawString(str, _normalFont, Brushes.Black, _colsE(col).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                Else
                                    g.DrawString(str, _normalFont, Brushes.Black, _colsE(col).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                End If
                        End Select

                    End If
                Next
            End If
        Next

        '横線
        g.DrawLine(_linePen, _colsE(EColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.空気条件_温湿度).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
        ' Together with the line above, this rule runs between the cooling and heating lines, at
        ' _currentY + font height + top space (y+12 in the example above).
        g.DrawLine(_linePen, _colsE(EColKeys.着霜除霜_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.着霜除霜_補正係数).Right, _currentY + _normalFontHeight + _normalFontTopSpace)

        ' Mid-row rules follow the visible capacity columns: the plain rated column in normal
        ' mode, the latent-to-sensible pair in sensible-heat mode.
        If Not _root.ActiveDocument.Properties.SHDisplayMode Then
            g.DrawLine(_linePen, _colsE(EColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.定格能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            g.DrawLine(_linePen, _colsE(EColKeys.補正能力_kW).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
        Else
            g.DrawLine(_linePen, _colsE(EColKeys.定格能力_顕熱表示用_潜熱).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            g.DrawLine(_linePen, _colsE(EColKeys.補正能力_kW).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
        End If

        ' Advances by one full two-line row; with height 10 and top space 2 that is 24 units. The
        ' bottom rule below is drawn at the new position.
        Me._currentY += _normalFontHeight * 2 + _normalFontTopSpace * 2

        '横線
        If Not _root.ActiveDocument.Properties.SHDisplayMode Then
            '顕熱表示用のフォーマット以外は横線が通常の実能力_kWまで伸びる
            g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, Me._currentY, _colsE(EColKeys.実能力_kW).Right, Me._currentY)
        Else
            ' In sensible-heat mode the bottom rule extends to the last sensible-heat column,
            ' which lies further right than 実能力_kW.
            g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, Me._currentY, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, Me._currentY)
        End If
        g = Nothing
    End Sub

    Private Sub SetNotes_E(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim str As String = ""

        Dim g As Graphics = e.Graphics


        ' The note block starts one top space below the row's bottom rule.
        Me._currentY += Me._normalFontTopSpace
        Dim maxWidth As Single = 0
        ' The first pass only measures the five note lines (offsets 34 to 38) to find the widest
        ' one. The block is placed by that width, so all lines share one left edge.
        For i As Integer = 0 To 4
            str = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 34 + i)
            '文字列幅
            _textSize = g.MeasureString(str, _normalFont)
            If _textSize.Width > maxWidth Then
                maxWidth = _textSize.Width
            End If
        Next

        Dim name As String
        Dim nameWidth As SizeF
        ' The domestic-only label sits on the first note line's row, just left of the block. For
        ' example, a right edge of 500, a block width of 120 and a label width of 40 place the
        ' label at x=340.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            name = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 40)
            nameWidth = g.MeasureString(name, _normalFont)
            g.DrawString(name, _normalFont, Brushes.Black, If(_root.ActiveDocument.Properties.SHDisplayMode, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _colsE(EColKeys.実能力_kW).Right) - maxWidth - nameWidth.Width, _currentY)
        End If


        ' Each line starts at the right edge minus the widest width, so only the widest line
        ' touches the edge. With the numbers above, every line starts at x=380.
        For i As Integer = 0 To 4
            str = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 34 + i)
            '文字列幅
            _textSize = g.MeasureString(str, _normalFont)
            If _root.ActiveDocument.Properties.SHDisplayMode Then
                g.DrawString(str, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right - maxWidth, _currentY)
            Else
                g.DrawString(str, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW).Right - maxWidth, _currentY)
            End If
            ' After the loop, _currentY has moved by one top space plus five font heights in
            ' total.
            Me._currentY += _normalFontHeight
        Next
        g = Nothing
    End Sub


    ''' <summary>
    ''' Returns False for columns that do not belong to the current display mode. Normal mode hides
    ''' the four sensible-heat split columns. Sensible-heat mode hides the plain rated, corrected
    ''' and actual kW columns. Every other column returns True.
    ''' </summary>
    Private Function exclusionCheck_EColKeys(ByVal col As EColKeys) As Boolean

        Dim blResult As Boolean = True

        If Not _root.ActiveDocument.Properties.SHDisplayMode Then

            If col = EColKeys.定格能力_顕熱表示用_潜熱 OrElse
                col = EColKeys.定格能力_顕熱表示用_顕熱 OrElse
                col = EColKeys.実能力_kW_顕熱表示用_潜熱 OrElse
                col = EColKeys.実能力_kW_顕熱表示用_顕熱 Then blResult = False


        Else
            Select Case col
                Case EColKeys.定格能力, EColKeys.補正能力_kW, EColKeys.実能力_kW
                    blResult = False
            End Select
        End If

        Return blResult
    End Function


End Class

End Namespace

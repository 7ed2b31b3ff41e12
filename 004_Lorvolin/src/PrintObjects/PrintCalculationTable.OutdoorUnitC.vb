' Prints the outdoor unit rows and the closing notes of actual capacity table C onto a print page,
' using layout state held on the class: the running vertical position _currentY, the column
' geometry _colsC, the normal font metrics and the shared _textSize. SetOutdoorUnit_C writes one
' unit as a two-line row, with cooling on the upper line and heating on the lower. It then draws
' the divider and closing rules and moves _currentY past the row. exclusionCheck_CColKeys decides
' which columns belong to the current display mode, so the combined rated and actual capacity
' columns are never printed together with their sensible/latent split columns. SetNotes_C starts
' from whatever _currentY the rows leave behind and advances it one font height per note line.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase


#Region "変数定義"
#End Region

#Region "機種ユニットのセット"
        ''' <summary>
        ''' 機種ユニットのセット
        ''' </summary>
        ''' <param name="e">PrintPageEvent</param>
        ''' <param name="calc">能力計算オージェクト</param>
        ''' <param name="ts">系統</param>
        ''' <param name="ou">機種オブジェクト</param>
        Private Sub SetOutdoorUnit_C(e As System.Drawing.Printing.PrintPageEventArgs,
                                     calc As CalculationActualCapacity,
                                     ts As TubingSystem,
                                     ou As OutdoorUnit,
                                     resultOutput As Boolean,
                                     Optional setOuFlg As Boolean = False)

            Dim tmpText As String = ""
            Dim textAlign As TextAlignKeys = TextAlignKeys.Center

            Dim graphic As Graphics = e.Graphics
            '能力計算結果の有無検査
            Dim getCalcResult As Boolean = calc.OutdoorUnitCalcResults.ContainsKey(ou.Key)

            ' Walks the columns in enum order from the drawing number column to the last sensible
            ' actual capacity column. Each column is visited twice, once per cooling/heating line,
            ' so every cell of the two-line row gets its own text and alignment.
            For c As CColKeys = CColKeys.番号_図番 To CColKeys.実能力_kW_顕熱表示用_顕熱
                ' Columns that belong to the other display mode are skipped entirely, so nothing
                ' at all is drawn in them.
                If exclusionCheck_CColKeys(c) Then
                    For ch As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                        ' Text and alignment are reset on every pass. Any case that leaves tmpText
                        ' empty draws nothing, which is how a cell is left blank.
                        textAlign = TextAlignKeys.Center
                        tmpText = ""
                        '位置
                        Select Case c
                            Case CColKeys.番号_図番
                                ' The drawing number is printed only on the heating pass, which is
                                ' the lower line, and it is left aligned.
                                If ch = CoolHeatKeys.暖房 Then
                                    tmpText = ou.DrawingNumber
                                    textAlign = TextAlignKeys.Left
                                End If
                            Case CColKeys.室名_品番
                                If ch = CoolHeatKeys.暖房 Then
                                    ' With setOuFlg the model name is indented by two leading
                                    ' spaces.
                                    If setOuFlg Then
                                        tmpText = "  " & ou.Master.ModelName
                                    Else
                                        tmpText = ou.Master.ModelName
                                    End If
                                    textAlign = TextAlignKeys.Left
                                End If
                            Case CColKeys.冷暖房
                                ' Labels each line with the cooling or heating text resource.
                                tmpText = _root.TextManager.GetText(If(ch = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))
                            Case CColKeys.定格能力
                                ' getCalcResult picks the source. The per-unit result stored under
                                ' ou.Key is used when it exists; otherwise the system total result
                                ' is used, for both cooling and heating.
                                If getCalcResult Then
                                    tmpText = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(ch).ToString(ConvertFormat("0.0"))
                                Else
                                    tmpText = calc.TotalOutdoorUnitResult.RatedCapacity(ch).ToString(ConvertFormat("0.0"))
                                End If
                                textAlign = TextAlignKeys.Right
                            ' In the sensible display mode this latent column carries the same
                            ' rated capacity that the combined column shows in normal mode, while
                            ' the sensible column beside it only shows a dash.
                            Case CColKeys.定格能力_顕熱表示用_潜熱
                                If getCalcResult Then
                                    tmpText = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(ch).ToString(ConvertFormat("0.0"))
                                Else
                                    tmpText = calc.TotalOutdoorUnitResult.RatedCapacity(ch).ToString(ConvertFormat("0.0"))
                                End If
                                textAlign = TextAlignKeys.Right
                            Case CColKeys.定格能力_顕熱表示用_顕熱
                                tmpText = "-"
                                textAlign = TextAlignKeys.Center
                            Case CColKeys.室内外接続容量比
                                ' The connection ratio appears only on the cooling line and only
                                ' when resultOutput is set. It is read through the tubing system's
                                ' indexer with the cooling key and printed to one decimal place.
                                If resultOutput And ch = CoolHeatKeys.冷房 Then
                                    tmpText = ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))                                 '室内外接続比率()
                                Else
                                    '表示なし
                                End If
                            Case CColKeys.空気条件_温湿度
                                ' Builds, for example, "27.0", the degree text, a space, "47",
                                ' then the percent text. Summer values are used on the cooling
                                ' line and winter values on the heating line.
                                tmpText = If(ch = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(ConvertFormat("0.0"))                         '(温度DB/湿度WB)
                                tmpText &= _root.TextManager.GetText(TextResourceKeys.度) & " "                              '"℃"
                                tmpText &= If(ch = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString(ConvertFormat("0"))                                              '(湿度)
                                tmpText &= _root.TextManager.GetText(TextResourceKeys.Percent)                               '"%"
                            Case CColKeys.補正能力_kW
                                If getCalcResult Then
                                    ' The corrected capacity uses two decimals, unlike the
                                    ' one-decimal rated capacity, and falls back to the total
                                    ' result in the same way.
                                    tmpText = calc.OutdoorUnitCalcResult(ou.Key).TempCapacity2(ch).ToString(ConvertFormat("0.00"))
                                Else
                                    tmpText = calc.TotalOutdoorUnitResult.TempCapacity2(ch).ToString(ConvertFormat("0.00"))
                                End If
                                textAlign = TextAlignKeys.Right
                            ' These columns pass the exclusion check in their mode but set no
                            ' text, so their cells stay blank for outdoor units.
                            Case CColKeys.配管相当長_高低差
                                '未使用
                            Case CColKeys.配管相当長_相当長
                                '未使用
                            Case CColKeys.配管相当長_補正係数
                                '未使用
                            Case CColKeys.室内機配分比率
                                '未使用
                            Case CColKeys.室内機補正能力
                                '未使用
                            Case CColKeys.実能力_kW
                                '未使用
                            Case CColKeys.実能力_kW_顕熱表示用_潜熱
                                '未使用
                            Case CColKeys.実能力_kW_顕熱表示用_顕熱
                                '未使用
                        End Select

                        '文字 
                        If tmpText.Length > 0 Then
                            ' The measured width goes into the shared _textSize field, which the
                            ' centre and right cases subtract from the column edge.
                            _textSize = graphic.MeasureString(tmpText, _normalFont)               '文字列取得

                            Select Case textAlign
                                Case TextAlignKeys.Left
                                    ' The ch value that converts to 0 is drawn at the top of the
                                    ' row. Any other value goes one font height plus one extra top
                                    ' space lower, on the second line.
                                    If CInt(ch) = 0 Then
                                        graphic.DrawString(tmpText, _normalFont, Brushes.Black,
                                                           _colsC.Item(c).Left + (_normalFontWidth / 2),
                                                           _currentY + _normalFontTopSpace)
                                    Else
                                        graphic.DrawString(tmpText, _normalFont, Brushes.Black,
                                                           _colsC.Item(c).Left + (_normalFontWidth / 2),
                                                           _currentY + _normalFontHeight + (_normalFontTopSpace * 2))
                                    End If
                                ' Centred text starts half its measured width to the left of the
                                ' column centre.
                                Case TextAlignKeys.Center
                                    If CInt(ch) = 0 Then
                                        graphic.DrawString(tmpText, _normalFont, Brushes.Black,
                                                           _colsC.Item(c).Center - (_textSize.Width / 2),
                                                           _currentY + _normalFontTopSpace)
                                    Else
                                        graphic.DrawString(tmpText, _normalFont, Brushes.Black,
                                                           _colsC.Item(c).Center - (_textSize.Width / 2),
                                                           _currentY + _normalFontHeight + (_normalFontTopSpace * 2))
                                    End If
                                ' Right-aligned text ends half a character width inside the
                                ' column's right edge, mirroring the left padding.
                                Case TextAlignKeys.Right
                                    If CInt(ch) = 0 Then
                                        graphic.DrawString(tmpText, _normalFont, Brushes.Black,
                                                           _colsC.Item(c).Right - _textSize.Width - (_normalFontWidth / 2),
                                                           _currentY + _normalFontTopSpace)
                                    Else
                                        graphic.DrawString(tmpText, _normalFont, Brushes.Black,
                                                           _colsC.Item(c).Right - _textSize.Width - (_normalFontWidth / 2),
                                                           _currentY + _normalFontHeight + (_normalFontTopSpace * 2))
                                    End If
                            End Select
                        End If
                    Next
                End If
            Next

            '冷房横線
            graphic.DrawLine(_linePen, _colsC(CColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.空気条件_温湿度).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            '暖房
            If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                ' Outside the sensible display mode the divider spans from the cooling/heating
                ' column to the combined rated capacity column. With the mode on, it reaches the
                ' sensible rated column so that it covers the split columns. The corrected
                ' capacity column gets its own divider in both modes.
                graphic.DrawLine(_linePen, _colsC(CColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.定格能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                graphic.DrawLine(_linePen, _colsC(CColKeys.補正能力_kW).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            Else
                graphic.DrawLine(_linePen, _colsC(CColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                graphic.DrawLine(_linePen, _colsC(CColKeys.補正能力_kW).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            End If

            ' The row height is two font heights plus two top spaces. For example, with font
            ' height 10 and top space 2, cooling text sits at +2, the divider at +12 and heating
            ' text at +14, and _currentY moves 24, to where the heating text ends.
            _currentY += (_normalFontHeight * 2 + _normalFontTopSpace * 2)

            '最終横線  
            If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                ' The closing rule runs across the full table width, ending at whichever actual
                ' capacity column is shown in the current mode.
                graphic.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW).Right, _currentY)
            Else
                graphic.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
            End If

            ' This clears only the local reference; the Graphics comes from the print event and is
            ' not disposed here.
            graphic = Nothing
        End Sub

#End Region

#Region "備考"
        ''' <summary>
        ''' 実能力計算表下部の注意文の表示
        ''' </summary>
        ''' <param name="e">PrintPageEvent</param>
        ''' <remarks>セット項目の表示</remarks>
        Private Sub SetNotes_C(e As System.Drawing.Printing.PrintPageEventArgs)
            Dim tmpText As String = ""
            Dim graphic As Graphics = e.Graphics
            ' Leaves one top space of gap below the last row's closing rule.
            _currentY += _normalFontTopSpace

            '"実能力上限kW）"の表示位置を計算
            Dim lcntSizeF As SizeF
            Dim lcntMaxLeft As Single
            Dim i As Integer
            '項目の最大サイズを取得
            lcntMaxLeft = 0.0
            ' The first pass only measures the five note lines (resource offsets 34 to 38) to find
            ' the widest, so that all notes can share one left edge.
            For i = 0 To 4
                tmpText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 34 + i)

                _textSize = graphic.MeasureString(tmpText, _normalFont)
                If _textSize.Width > lcntMaxLeft Then
                    lcntMaxLeft = _textSize.Width
                End If
            Next
            '"実能力上限kW）"の表示
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Dim lcntText As String
                ' The extra label (offset 40) is printed only in the domestic application mode. It
                ' sits on the same y as the first note and ends exactly where the note block
                ' begins.
                lcntText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 40)
                lcntSizeF = graphic.MeasureString(lcntText, _normalFont)
                ' For example, with a column right edge of 700, a widest note of 120 and a label
                ' width of 80, the notes start at 580 and the label is drawn at 500.
                graphic.DrawString(lcntText, _normalFont, Brushes.Black, _colsC(If(_root.ActiveDocument.Properties.SHDisplayMode, CColKeys.実能力_kW_顕熱表示用_顕熱, CColKeys.実能力_kW)).Right - lcntMaxLeft - lcntSizeF.Width, _currentY)
            End If
            ' The second pass draws each note left aligned at the right edge of the last visible
            ' actual capacity column minus the widest width, so the widest line ends flush with
            ' that edge.
            For i = 0 To 4
                tmpText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 34 + i)

                _textSize = graphic.MeasureString(tmpText, _normalFont)

                If _root.ActiveDocument.Properties.SHDisplayMode Then
                    graphic.DrawString(tmpText, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right - lcntMaxLeft, _currentY)
                Else
                    graphic.DrawString(tmpText, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW).Right - lcntMaxLeft, _currentY)
                End If

                ' Each note advances _currentY by one font height. This leaves _currentY five font
                ' heights plus one top space below where the method started.
                _currentY += _normalFontHeight
            Next

            graphic = Nothing
        End Sub
#End Region

        ''' <summary>印字の除外処理</summary>
        Private Function exclusionCheck_CColKeys(col As CColKeys) As Boolean
            ' Columns print by default. In normal mode only the four sensible/latent split columns
            ' are dropped, and in the sensible display mode only the combined rated and actual
            ' capacity columns are dropped, so exactly one layout of the capacity columns appears.
            Dim ret As Boolean = True

            If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                If col = CColKeys.定格能力_顕熱表示用_潜熱 OrElse col = CColKeys.定格能力_顕熱表示用_顕熱 OrElse
                        col = CColKeys.実能力_kW_顕熱表示用_潜熱 OrElse col = CColKeys.実能力_kW_顕熱表示用_顕熱 Then
                    ret = False
                End If
            Else
                If col = CColKeys.定格能力 OrElse col = CColKeys.実能力_kW Then
                    ret = False
                End If
            End If

            Return ret
        End Function
    End Class
End Namespace

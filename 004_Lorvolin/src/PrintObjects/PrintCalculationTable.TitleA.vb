' Draws the page title and the multi-row column header band of the A-layout calculation table for
' one tubing system onto a print page. A centred title and a right-aligned subject and page line
' come first, then _currentY and _currentTableTopLine are set to the top of the table. The indoor
' units of the system at _systemIndex are scanned to choose between two header texts for the
' rated-capacity columns. Each column accepted by exclusionCheck_AColKeys then gets its header
' text and divider lines, laid out in rows measured in _normalFontHeight, and SHDisplayMode
' decides where the horizontal split line runs. It reads _colsA, the fonts, the pen and _drawArea
' without assigning them, so they must be ready before the call.
Imports System.Drawing.Printing
Imports Belnedex.DrawingObjects

Namespace PrintObjects
    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase

#Region "能力Aタイトル行作成"
        ''' <summary>タイトル行作成（新方式の実能力）</summary>
        Private Sub SetActualCapacityOfIndoorAndOutdoorUnitsTitle_A(ByVal e As PrintPageEventArgs)
            ' The three header strings are declared once and are not cleared for each column, so a
            ' column keeps the previous column's text in any string its case does not assign. Each
            ' drawing branch below must therefore draw only the strings its case sets.
            Dim MajorTitle As String = ""
            Dim MinorTitle1 As String = ""
            Dim MinorTitle2 As String = ""

            ' Only a local reference to the page's Graphics; it is not disposed here, so setting
            ' it to Nothing at the end does not release the surface the caller owns.
            Dim g As Graphics = e.Graphics

            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 1)
            ' _textSize is a shared field that is overwritten before every centred or
            ' right-aligned draw, so it never carries a width from one text to the next.
            _textSize = g.MeasureString(MajorTitle, _titleFont)
            ' Centres the title horizontally in the draw area. For example, with Left 50, Width
            ' 700 and a text width of 200, x = 50 + 350 - 100 = 300.
            g.DrawString(MajorTitle, _titleFont, Brushes.Black, _drawArea.Left + (_drawArea.Width * 0.5F) - (_textSize.Width * 0.5F), _drawArea.Top)
            MajorTitle = _root.TextManager.GetFormattedText(50799, _root.ActiveDocument.Properties.SubjectName, _pageHeader & _pageNumber.ToString())
            _textSize = g.MeasureString(MajorTitle, _normalFont)
            ' Right-aligned to the right edge of the 電気ヒータ column by subtracting the text width.
            ' Its y lowers the smaller text so its bottom lines up with the bottom of the title
            ' row.
            g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(AColKeys.電気ヒータ).Right - _textSize.Width, _drawArea.Top + _titleFont.Height - _normalFontHeight)
            ' The table starts one title-font height plus a small gap below the top of the draw
            ' area. This same y is also stored as the table's top line.
            _currentY = _drawArea.Top + _titleFont.Height + _normalFontTopSpace
            _currentTableTopLine = _currentY

            'OA併用確認
            Dim UsageMahchine As Boolean = False
            Dim tmpTubingSystem As DocumentObjects.TubingSystem
            ' Only the system at _systemIndex is inspected, so the choice of text below applies to
            ' this page's system alone.
            tmpTubingSystem = Me._document.TubingSystems.ItemAt(_systemIndex)
            For Each IDU As DocumentObjects.IndoorUnit In tmpTubingSystem.IndoorUnits
                If IDU.Master IsNot Nothing Then
                    ' In 国内 mode all four maximum values count. In 海外版 mode only CoolMax and
                    ' HotMax count, and any other mode leaves the flag False. Units without a
                    ' Master are skipped.
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If IDU.Master.CoolMax > 0 Or IDU.Master.CoolMax2 > 0 Or IDU.Master.HotMax > 0 Or IDU.Master.HotMax2 > 0 Then
                                ' One qualifying unit is enough, so the scan stops at the first
                                ' match.
                                UsageMahchine = True
                                Exit For
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            If IDU.Master.CoolMax > 0 Or IDU.Master.HotMax > 0 Then
                                UsageMahchine = True
                                Exit For
                            End If
                    End Select
                End If
            Next

            tmpTubingSystem = Nothing

            ' タイトル行
            For key As AColKeys = AColKeys.系統名 To AColKeys.max
                ' Columns rejected by exclusionCheck_AColKeys get neither text nor divider lines.
                ' The order of the enum values from 系統名 to max is also the order in which the
                ' columns are drawn.
                If exclusionCheck_AColKeys(key) = True Then
                    Select Case key
                        Case AColKeys.系統名
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 3)
                        Case AColKeys.番号_機番
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 6)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 7)
                        Case AColKeys.室名_品名
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 8)
                        Case AColKeys.冷暖房
                            MajorTitle = ""
                        Case AColKeys.定格能力
                            ' The flag from the indoor-unit scan picks text 11 instead of 10 for
                            ' both rated-capacity header variants.
                            If UsageMahchine = True Then
                                MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 11)
                            Else
                                MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 10)
                            End If
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 12)
                        Case AColKeys.定格能力_顕熱表示用_潜熱
                            If UsageMahchine = True Then
                                MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 11)
                            Else
                                MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 10)
                            End If
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 83) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 85)
                        Case AColKeys.定格能力_顕熱表示用_顕熱
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 84) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 85)
                        Case AColKeys.室内ユニット補正能力
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 13)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 14)
                            MinorTitle2 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 15)
                        Case AColKeys.室内温湿度条件
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 16)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 17)
                            MinorTitle2 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 18)
                        Case AColKeys.温度条件による能力補正係数
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 19)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 20)
                            MinorTitle2 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 21)
                        Case AColKeys.配管相当長_高低差
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 24)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 22)
                            MinorTitle2 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 23)
                        Case AColKeys.配管相当長_相当長
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 25)
                        Case AColKeys.配管相当長_補正係数
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 26)
                        Case AColKeys.実能力_kW
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 29)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 27)
                            MinorTitle2 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 28)
                        Case AColKeys.実能力_kcal_h
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 30)
                        Case AColKeys.実能力_kW_顕熱表示用_潜熱
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 27)
                            MinorTitle2 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 28)
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 83) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 85)
                        Case AColKeys.実能力_kcal_h_顕熱表示用_潜熱
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 83) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 86)
                        Case AColKeys.実能力_kW_顕熱表示用_顕熱
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 84) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 85)
                        Case AColKeys.実能力_kcal_h_顕熱表示用_顕熱
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 84) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 86)
                        Case AColKeys.電気ヒータ
                            MajorTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 31)
                            MinorTitle1 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 33)
                    End Select
                    ' This measures MajorTitle for the centring below. Branches that also draw a
                    ' minor title measure again just before drawing it.
                    _textSize = g.MeasureString(MajorTitle, _normalFont)

                    Select Case key
                        Case AColKeys.系統名, AColKeys.室名_品名
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    ' The band is four font heights tall. In 国内 mode a single-line
                                    ' title sits 1.5 heights down; with a height of 10 that puts
                                    ' it at _currentY + 15.
                                    g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 3.0F / 2))
                                Case Root.ApplicationModeKeys.海外版
                                    g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight + _normalFontTopSpace)
                            End Select
                        Case AColKeys.番号_機番
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    _textSize = g.MeasureString(MinorTitle1, _normalFont)
                                    ' In 国内 mode only MinorTitle1 is drawn for this column, so
                                    ' MajorTitle is fetched but not shown.
                                    g.DrawString(MinorTitle1, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 3.0F) / 2)
                                Case Root.ApplicationModeKeys.海外版
                                    g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight)
                                    _textSize = g.MeasureString(MinorTitle1, _normalFont)
                                    g.DrawString(MinorTitle1, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight * 2)
                            End Select
                        Case AColKeys.定格能力, AColKeys.電気ヒータ
                            ' A two-line header: the major text in the second row and the minor
                            ' text in the third row, both centred on the column.
                            g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight)
                            _textSize = g.MeasureString(MinorTitle1, _normalFont)
                            g.DrawString(MinorTitle1, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight * 2)
                        Case AColKeys.定格能力_顕熱表示用_潜熱
                            ' The major text is centred over the span from this column's left edge
                            ' to the right edge of the 定格能力_顕熱表示用_顕熱 column. The minor text, drawn
                            ' next, stays centred on this column alone.
                            Dim centerX As Single = (_colsA(AColKeys.定格能力_顕熱表示用_顕熱).Right + _colsA(AColKeys.定格能力_顕熱表示用_潜熱).Left) / 2.0F
                            g.DrawString(MajorTitle, _normalFont, Brushes.Black, centerX - (_textSize.Width / 2.0F), _currentY + _normalFontHeight)
                            _textSize = g.MeasureString(MinorTitle1, _normalFont)
                            ' This y, two font heights plus four top spaces, is the same one Case
                            ' Else uses, so sub-column texts line up along one row.
                            g.DrawString(MinorTitle1, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 4)
                        Case AColKeys.室内温湿度条件
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 3.0F) / 2)
                                Case Root.ApplicationModeKeys.海外版
                                    g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight) / 2)
                                    _textSize = g.MeasureString(MinorTitle1, _normalFont)
                                    g.DrawString(MinorTitle1, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 3.0F) / 2)
                                    _textSize = g.MeasureString(MinorTitle2, _normalFont)
                                    g.DrawString(MinorTitle2, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 5.0F) / 2)
                            End Select
                        Case AColKeys.室内ユニット補正能力, AColKeys.温度条件による能力補正係数
                            ' A three-line header at 0.5, 1.5 and 2.5 font heights. With a height
                            ' of 10 the lines start at _currentY + 5, 15 and 25.
                            g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight) / 2)
                            _textSize = g.MeasureString(MinorTitle1, _normalFont)
                            g.DrawString(MinorTitle1, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 3.0F) / 2)
                            _textSize = g.MeasureString(MinorTitle2, _normalFont)
                            g.DrawString(MinorTitle2, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 5.0F) / 2)
                        Case AColKeys.配管相当長_高低差, AColKeys.実能力_kW, AColKeys.実能力_kW_顕熱表示用_潜熱
                            ' For these grouping columns the major text acts as the lower
                            ' sub-heading of this column. The two minor texts become the group
                            ' heading above, centred across several columns.
                            g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 4)
                            Dim x As Single
                            If key = AColKeys.配管相当長_高低差 Then
                                ' x is the midpoint between this column's left edge and the right
                                ' edge of the last column in its group. For example, with left 400
                                ' and right 640, x = 520.
                                x = (_colsA(AColKeys.配管相当長_補正係数).Right + _colsA(AColKeys.配管相当長_高低差).Left) / 2.0F
                            ElseIf key = AColKeys.実能力_kW Then
                                x = (_colsA(AColKeys.実能力_kcal_h).Right + _colsA(AColKeys.実能力_kW).Left) / 2.0F    '左右両方に引かれた縦線の間に中央合わせで印字する
                            ElseIf key = AColKeys.実能力_kW_顕熱表示用_潜熱 Then
                                x = (_colsA(AColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right + _colsA(AColKeys.実能力_kW_顕熱表示用_潜熱).Left) / 2.0F    '左右両方に引かれた縦線の間に中央合わせで印字する
                            End If
                            _textSize = g.MeasureString(MinorTitle1, _normalFont)
                            ' The group heading starts two top spaces below the band top. The
                            ' second line, drawn next, is offset by its own measured height so it
                            ' sits directly under the first line.
                            g.DrawString(MinorTitle1, _normalFont, Brushes.Black, x - (_textSize.Width / 2.0F), _currentY + (_normalFontTopSpace * 2.0F))
                            _textSize = g.MeasureString(MinorTitle2, _normalFont)
                            g.DrawString(MinorTitle2, _normalFont, Brushes.Black, x - (_textSize.Width / 2.0F), _currentY + _textSize.Height + (_normalFontTopSpace * 2.0F))
                        Case Else
                            ' Single-line headers go in the lower part of the band. With a height
                            ' of 10 and a top space of 2, that is _currentY + 20 + 8 = 28.
                            g.DrawString(MajorTitle, _normalFont, Brushes.Black, _colsA(key).Center - (_textSize.Width / 2.0F), _currentY + (_normalFontHeight * 2) + (_normalFontTopSpace * 4))
                    End Select
                    ' 区切り線
                    If key < 19 Then
                        If key = AColKeys.配管相当長_高低差 Or key = AColKeys.配管相当長_相当長 Or key = AColKeys.実能力_kW _
                            Or key = AColKeys.定格能力_顕熱表示用_潜熱 Or key = AColKeys.実能力_kW_顕熱表示用_潜熱 _
                            Or key = AColKeys.実能力_kW_顕熱表示用_顕熱 Or key = AColKeys.実能力_kcal_h_顕熱表示用_潜熱 Then
                            ' For columns inside a grouped heading, the divider starts at the
                            ' horizontal split line rather than the band top, so the group heading
                            ' above runs across without a break.
                            g.DrawLine(_linePen, _colsA(key).Right, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F), _colsA(key).Right, _currentY + _normalFontHeight * 4.0F)
                        Else
                            ' Other columns get a divider over the full four-row height of the
                            ' band.
                            g.DrawLine(_linePen, _colsA(key).Right, _currentY, _colsA(key).Right, _currentY + (_normalFontHeight * 4.0F))
                        End If
                    End If
                End If
            Next
            ' The split line sits at the same y as the start of the short dividers. Without SH
            ' display it runs under the piping and actual-capacity group from 配管相当長_高低差 to
            ' 実能力_kcal_h. With SH display it is drawn in two pieces: one under the rated-capacity
            ' pair and one from 配管相当長_高低差 to the sensible-heat kcal/h column.
            If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                g.DrawLine(_linePen, _colsA(AColKeys.配管相当長_高低差).Left, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F), _colsA(AColKeys.実能力_kcal_h).Right, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F))
            Else
                g.DrawLine(_linePen, _colsA(AColKeys.定格能力_顕熱表示用_潜熱).Left, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F), _colsA(AColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F))
                g.DrawLine(_linePen, _colsA(AColKeys.配管相当長_高低差).Left, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F), _colsA(AColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, _currentY + (_normalFontHeight * 2.0F) + (_normalFontTopSpace * 2.0F))
            End If
            ' _currentY moves down three font heights plus four top spaces. With a height of 10
            ' and a top space of 2 that is 38, and the closing rule across all columns is drawn at
            ' that y.
            _currentY += (_normalFontHeight * 3.0F) + (_normalFontTopSpace * 4.0F)
            g.DrawLine(_linePen, _colsA(AColKeys.系統名).Left, _currentY, _colsA(AColKeys.電気ヒータ).Right, _currentY)
            g = Nothing
        End Sub
#End Region

    End Class

End Namespace

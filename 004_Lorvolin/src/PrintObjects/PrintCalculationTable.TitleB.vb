' Draws the header block of one page of the B-layout capacity calculation table onto a print page:
' a centred title, the subject name and page number at the top right, then the captions, rules and
' dividers for every enabled BColKeys column, and finally the outer frame. It relies on layout
' state kept by the rest of the partial class (_drawArea, the fonts and spacing, the column
' geometry in _colsB) and on the page and system counters _pageNumber and _systemIndex. It leaves
' _currentTableTopLine at the table's top edge and _currentY just below the header, so any drawing
' after it must run after this call. The capacity caption wording depends on a scan of the indoor
' units of the current tubing system.
Namespace PrintObjects
    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase

#Region "Fields"

#End Region

#Region "Run 時能力計算層 BColKeys ←1  行目の処理"

        ''' <summary>
        ''' Draws in a fixed order: title, page info, the unit scan, the column captions, then the
        ''' frame. Each column is drawn in up to three stacked rows within a header that is three
        ''' normal-font lines plus four spacings tall. Columns that exclusionCheck_BColKeys rejects
        ''' get no caption and no divider, so the remaining dividers close up around them.
        ''' </summary>
        Private Sub SetActualCapacityOfIndoorAndOutdoorUnitsTitle_B(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

            ' These three caption buffers are declared once and never cleared between columns.
            ' Every drawing case that prints unitText or text3 belongs to a column whose text case
            ' assigns it first, so stale strings from earlier columns are not printed.
            Dim text As String = ""
            Dim unitText As String = ""
            Dim text3 As String = ""
            Dim g As Graphics = e.Graphics

            '1行目のタイトル
            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 1)
            ' The title is centred on the draw area as left + width/2 - textWidth/2. For example,
            ' left 50, width 700 and a text width of 200 give x = 300.
            _textSize = g.MeasureString(text, _titleFont)
            g.DrawString(text, _titleFont, Brushes.Black, _drawArea.Left + _drawArea.Width * 0.5! - _textSize.Width * 0.5!, _drawArea.Top)

            '型式、ページ情報 2行目の右
            text = _root.TextManager.GetFormattedText(TextResourceKeys.用紙右上_案件名とページ番号, {_root.ActiveDocument.Properties.SubjectName, _pageHeader + _pageNumber.ToString()})
            _textSize = g.MeasureString(text, _normalFont)
            ' Right-aligned, with y = top + titleHeight - normalHeight so the page info sits on
            ' the bottom line of the title band. For example, a title height of 30 and a normal
            ' height of 15 put it 15 units below the top.
            g.DrawString(text, _normalFont, Brushes.Black, _drawArea.Right - _textSize.Width, _drawArea.Top + _titleFont.Height - _normalFontHeight)

            '開始位置
            _currentY = _drawArea.Top + _titleFont.Height + _normalFontTopSpace
            _currentTableTopLine = _currentY

            '機種合算読みする。
            Dim largeRoomFlg As Boolean = False
            ' Scans the current tubing system's units until one of them has a nonzero maximum.
            ' Units without a Master are skipped. Domestic mode checks four values and overseas
            ' mode checks two. Any other ApplicationMode leaves the flag False, which selects
            ' caption 12 instead of 11 for the rated-capacity columns.
            With _document.TubingSystems.ItemAt(_systemIndex)
                For Each iuInfo As DocumentObjects.IndoorUnit In .IndoorUnits
                    If Not iuInfo.Master Is Nothing Then
                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If iuInfo.Master.CoolMax > 0 Or iuInfo.Master.CoolMax2 > 0 Or iuInfo.Master.HotMax > 0 Or iuInfo.Master.HotMax2 > 0 Then
                                    largeRoomFlg = True
                                    ' Exit For leaves the For Each over units, not just the
                                    ' Select, so the first qualifying unit ends the scan.
                                    Exit For
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                If iuInfo.Master.CoolMax > 0 Or iuInfo.Master.HotMax > 0 Then
                                    largeRoomFlg = True
                                    Exit For
                                End If
                        End Select
                    End If
                Next
            End With

            '各項目の名称を柱の上に表示する。
            For keyIdx5 As BColKeys = BColKeys.系統名 To BColKeys.電気ヒータ

                ' The loop steps through the numeric enum range from 系統名 to 電気ヒータ, so the
                ' declaration order of BColKeys decides which columns are visited and in what
                ' order. A key with no case in either Select below gets only its vertical divider.
                If exclusionCheck_BColKeys(keyIdx5) Then
                    ' Chooses up to three caption lines per column: text for the top, unitText for
                    ' the middle, and text3 for the bottom. Which of them are actually drawn
                    ' depends on the layout case in the second Select.
                    Select Case keyIdx5
                        Case BColKeys.系統名
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 4)
                        Case BColKeys.番号_図番
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 5)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 6)
                        Case BColKeys.品番_室名
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 9)
                        Case BColKeys.定格能力
                            ' Both rated-capacity variants pick between resources 11 and 12 using
                            ' the unit scan above, so the heading changes when any unit reports
                            ' maximum values.
                            If largeRoomFlg = True Then
                                text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 11)
                            Else
                                text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 12)
                            End If
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 13)
                        Case BColKeys.定格能力_顕熱表示用_潜熱
                            If largeRoomFlg = True Then
                                text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 11)
                            Else
                                text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 12)
                            End If

                            ' The sensible/latent display columns build their captions by joining
                            ' two resource strings: 183 or 184 followed by 185 or 186.
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 183) + _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 185)
                        Case BColKeys.定格能力_顕熱表示用_顕熱
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 184) + _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 185)
                        Case BColKeys.機種による能力補正係数
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 14)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 15)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 16)
                        Case BColKeys.空気条件_温湿度
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 17)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 18)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 19)
                        Case BColKeys.空気条件_補正係数
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 20)
                        Case BColKeys.配管相当長_高低差
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 21)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 22)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 23)
                        Case BColKeys.配管相当長_相当長
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 24)
                        Case BColKeys.配管相当長_補正係数
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 25)
                        Case BColKeys.着霜除霜_補正係数
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 26)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 27)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 28)
                        Case BColKeys.補正能力_kW
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 29)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 30)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 31)
                        Case BColKeys.補正能力_kcal_h
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 32)
                        Case BColKeys.室内外補正能力比_補正係数
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 33)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 34)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 35)
                        Case BColKeys.実能力_kW
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 36)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 37)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 38)
                        Case BColKeys.実能力_kcal_h
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 39)
                        Case BColKeys.実能力_kW_顕熱表示用_潜熱
                            ' Reuses the top and unit captions of 実能力_kW (36 and 37). Only the
                            ' bottom line differs, taking the joined 183 and 185 text.
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 36)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 37)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 183) + _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 185)
                        Case BColKeys.実能力_kcal_h_顕熱表示用_潜熱
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 183) + _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 186)
                        Case BColKeys.実能力_kW_顕熱表示用_顕熱
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 184) + _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 185)
                        Case BColKeys.実能力_kcal_h_顕熱表示用_顕熱
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 184) + _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 186)
                        Case BColKeys.電気ヒータ
                            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 40)
                            unitText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 41)
                            text3 = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 42)
                    End Select

                    '項目名を表示する。
                    _textSize = g.MeasureString(text, _normalFont)
                    ' _textSize was measured on text just above. Cases that also draw unitText or
                    ' text3 re-measure before each of those strings, so each x offset uses the
                    ' width of the string being drawn.
                    Select Case keyIdx5
                        Case BColKeys.系統名, BColKeys.品番_室名
                            ' A single caption, centred in its own column and placed one text
                            ' height plus a spacing down, in the middle row of the header.
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _textSize.Height + _normalFontTopSpace)
                        Case BColKeys.機種による能力補正係数, BColKeys.着霜除霜_補正係数, BColKeys.室内外補正能力比_補正係数, BColKeys.電気ヒータ
                            ' Three lines stacked inside the column at increasing y. The second
                            ' and third offsets use the height of the string just measured, so
                            ' their spacing follows the font's measured line height.
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace * 2)

                            _textSize = g.MeasureString(unitText, _normalFont)
                            g.DrawString(unitText, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _textSize.Height + _normalFontTopSpace * 2.5!)

                            _textSize = g.MeasureString(text3, _normalFont)
                            g.DrawString(text3, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _textSize.Height * 2 + _normalFontTopSpace * 3)
                        ' Group headings: the top two lines are centred over a span that runs from
                        ' this column's left edge to the right edge of the last column in its
                        ' group, while text3 stays in this column's own bottom row.
                        Case BColKeys.空気条件_温湿度, BColKeys.配管相当長_高低差, BColKeys.補正能力_kW, BColKeys.実能力_kW, BColKeys.実能力_kW_顕熱表示用_潜熱
                            Dim rightCordinates As Single

                            If keyIdx5 = BColKeys.空気条件_温湿度 Then
                                rightCordinates = _colsB.Item(BColKeys.空気条件_補正係数).Right
                            ElseIf keyIdx5 = BColKeys.配管相当長_高低差 Then
                                rightCordinates = _colsB.Item(BColKeys.配管相当長_補正係数).Right
                            ElseIf keyIdx5 = BColKeys.補正能力_kW Then
                                rightCordinates = _colsB.Item(BColKeys.補正能力_kcal_h).Right
                            ElseIf keyIdx5 = BColKeys.実能力_kW Then
                                rightCordinates = _colsB.Item(BColKeys.実能力_kcal_h).Right
                            ElseIf keyIdx5 = BColKeys.実能力_kW_顕熱表示用_潜熱 Then
                                rightCordinates = _colsB.Item(BColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right
                            End If

                            ' The centre of the span is (left + right)/2. For example, left 400
                            ' and right 560 give a centre of 480, and a text width of 60 puts x at
                            ' 450.
                            g.DrawString(text, _normalFont, Brushes.Black, (_colsB.Item(keyIdx5).Left + rightCordinates) / 2 - _textSize.Width / 2, _currentY + _normalFontTopSpace)

                            _textSize = g.MeasureString(unitText, _normalFont)
                            g.DrawString(unitText, _normalFont, Brushes.Black, (_colsB.Item(keyIdx5).Left + rightCordinates) / 2 - _textSize.Width / 2, _currentY + _textSize.Height + _normalFontTopSpace * 2)

                            _textSize = g.MeasureString(text3, _normalFont)
                            ' The bottom row sits at y + 2·height + 3·spacing, the same row used
                            ' by the sub-column captions in the next case, so all bottom-row
                            ' captions line up.
                            g.DrawString(text3, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 3)
                        Case BColKeys.空気条件_補正係数, BColKeys.配管相当長_相当長, BColKeys.配管相当長_補正係数, BColKeys.補正能力_kcal_h, BColKeys.実能力_kcal_h, BColKeys.実能力_kcal_h_顕熱表示用_潜熱, BColKeys.実能力_kW_顕熱表示用_顕熱, BColKeys.実能力_kcal_h_顕熱表示用_顕熱
                            ' Sub-columns under a group heading print one caption in the bottom
                            ' row, below the horizontal rule drawn further down.
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 3)
                        Case BColKeys.定格能力
                            ' x is measured from the right edge of 冷暖房 plus half this column's
                            ' width, not from this column's own Left. The two lines sit at 3/4 and
                            ' 7/4 of a line height.
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(BColKeys.冷暖房).Right + _colsB.Item(keyIdx5).Width / 2 - _textSize.Width / 2, _currentY + _normalFontHeight * 3 / 4 + _normalFontTopSpace)
                            _textSize = g.MeasureString(unitText, _normalFont)
                            g.DrawString(unitText, _normalFont, Brushes.Black, _colsB.Item(BColKeys.冷暖房).Right + _colsB.Item(keyIdx5).Width / 2 - _textSize.Width / 2, _currentY + _normalFontHeight * 7 / 4 + _normalFontTopSpace * 2)
                        Case BColKeys.定格能力_顕熱表示用_潜熱
                            ' The top caption is centred on this column's right edge (Left + Width
                            ' - textWidth/2), so it straddles into the neighbouring sensible
                            ' column. The unit line goes in this column's own bottom row.
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Left + _colsB.Item(keyIdx5).Width - _textSize.Width / 2, _currentY + _normalFontHeight * 3 / 4 + _normalFontTopSpace)
                            _textSize = g.MeasureString(unitText, _normalFont)
                            g.DrawString(unitText, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 3)
                        Case BColKeys.定格能力_顕熱表示用_顕熱
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(keyIdx5).Center - _textSize.Width / 2, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 3)
                        Case BColKeys.番号_図番
                            ' Same two-line placement as 定格能力, but anchored to the right edge of
                            ' 系統名.
                            g.DrawString(text, _normalFont, Brushes.Black, _colsB.Item(BColKeys.系統名).Right + _colsB.Item(keyIdx5).Width / 2 - _textSize.Width / 2, _currentY + _normalFontHeight * 3 / 4 + _normalFontTopSpace)
                            _textSize = g.MeasureString(unitText, _normalFont)
                            g.DrawString(unitText, _normalFont, Brushes.Black, _colsB.Item(BColKeys.系統名).Right + _colsB.Item(keyIdx5).Width / 2 - _textSize.Width / 2, _currentY + _normalFontHeight * 7 / 4 + _normalFontTopSpace * 2)
                    End Select


                    ' Draws the rule that separates a group heading from its sub-captions, at y +
                    ' 2·height + 2·spacing, from this column's left edge to the group's last right
                    ' edge. The 空気条件_温湿度 rule runs to the right edge of 配管相当長_補正係数, so it also
                    ' spans the piping columns, which get no rule of their own here.
                    If keyIdx5 = BColKeys.空気条件_温湿度 Or keyIdx5 = BColKeys.補正能力_kW Or keyIdx5 = BColKeys.実能力_kW Or _
                    keyIdx5 = BColKeys.定格能力_顕熱表示用_潜熱 Or keyIdx5 = BColKeys.実能力_kW_顕熱表示用_潜熱 Then
                        Dim rightCordinates As Single

                        If keyIdx5 = BColKeys.空気条件_温湿度 Then
                            rightCordinates = _colsB.Item(BColKeys.配管相当長_補正係数).Right
                        ElseIf keyIdx5 = BColKeys.補正能力_kW Then
                            rightCordinates = _colsB.Item(BColKeys.補正能力_kcal_h).Right
                        ElseIf keyIdx5 = BColKeys.実能力_kW Then
                            rightCordinates = _colsB.Item(BColKeys.実能力_kcal_h).Right
                        ElseIf keyIdx5 = BColKeys.定格能力_顕熱表示用_潜熱 Then
                            rightCordinates = _colsB.Item(BColKeys.定格能力_顕熱表示用_顕熱).Right
                        ElseIf keyIdx5 = BColKeys.実能力_kW_顕熱表示用_潜熱 Then
                            rightCordinates = _colsB.Item(BColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right
                        End If

                        g.DrawLine(_linePen, _colsB.Item(keyIdx5).Left, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 2, rightCordinates, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 2)
                    End If

                    '縦線を引く 
                    Select Case keyIdx5
                        ' Sub-columns start their left divider at the group rule so the line does
                        ' not cut through the shared heading above it. Both cases end at y +
                        ' 3·height + 4·spacing, the same header height added to _currentY after
                        ' the loop.
                        Case BColKeys.定格能力_顕熱表示用_顕熱, BColKeys.空気条件_補正係数, BColKeys.配管相当長_相当長, BColKeys.配管相当長_補正係数, BColKeys.補正能力_kcal_h, BColKeys.実能力_kcal_h, BColKeys.実能力_kcal_h_顕熱表示用_潜熱, BColKeys.実能力_kW_顕熱表示用_顕熱, BColKeys.実能力_kcal_h_顕熱表示用_顕熱
                            g.DrawLine(_linePen, _colsB(keyIdx5).Left, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 2, _colsB(keyIdx5).Left, _currentY + _normalFontHeight * 3 + _normalFontTopSpace * 3 + _normalFontTopSpace)
                        Case Else
                            ' Every other drawn column gets a divider from the table's top edge,
                            ' so the dividers and the frame meet.
                            g.DrawLine(_linePen, _colsB(keyIdx5).Left, _currentTableTopLine, _colsB(keyIdx5).Left, _currentY + _normalFontHeight * 3 + _normalFontTopSpace * 3 + _normalFontTopSpace)
                    End Select

                End If

            Next

            ' Moves _currentY below the header by three line heights plus four spacings. For
            ' example, a height of 15 and a spacing of 3 advance it by 57, which is also the
            ' height the frame below uses.
            _currentY += _normalFontHeight * 3 + _normalFontTopSpace * 3 + _normalFontTopSpace

            '外枠の表示
            g.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentY - _currentTableTopLine)

            ' Only the local reference is cleared. The Graphics object belongs to the print event
            ' arguments and is not disposed here.
            g = Nothing

        End Sub

#End Region


    End Class

End Namespace

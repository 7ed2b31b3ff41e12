' Draws two small legend tables on a print page for power-supply equipment: one pairs symbol
' images with equipment names, the other pairs sample wire line styles with wiring descriptions.
' Both functions move the shared layout cursors (_currentY, _currentTableTopLine,
' _currentTableUnderLine) down the page and return the new table bottom. Each table starts half a
' font height below the previous table's underline, and each row is one _normalFontHeight tall.
' When getBlockSize is True, every drawing call is skipped but the same geometry is computed, and
' the three cursors are then restored, so a caller can find where a table would end before placing
' it.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports Belnedex.DrawingObjects


Namespace PrintObjects
    Partial Public Class PrintSystemDiagram
        Inherits PrintDocumentBase

#Region "フィールド"

#End Region

#Region "表「電源関連機材　詳細表」"

        ''' <summary>1-19　電源関連機材　詳細表　印字</summary>
        Private Function SetPowerSupplyWiringMark(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

            ' The cursors are saved so the measuring pass can put them back; without this, a real
            ' draw after measuring would start below the measured table.
            Dim BackCurrentY As Single = _currentY
            Dim BackTableUnderLine As Single = _currentTableUnderLine
            Dim BackTableTopLine As Single = _currentTableTopLine

            Dim targetString As String = ""

            Dim g As Graphics = e.Graphics

            ' Leaves a half-font-height gap between this table and the bottom line of whatever was
            ' printed before it.
            _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2

            ' 表の列情報リスト
            Dim colList As New SortedList(Of PowerMarkColumns, ColumnInfo)
            Dim curColumn As ColumnInfo

            ' The columns split the info area 15% for the symbol and 85% for the name, so together
            ' they span its full width; with a width of 400, the name column starts at Left+60 and
            ' is 340 wide.
            curColumn = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.15F)
            colList.Add(PowerMarkColumns.記号, curColumn)

            curColumn = New ColumnInfo(curColumn.Left + curColumn.Width, _infoArea.Width * 0.85F)
            colList.Add(PowerMarkColumns.名称, curColumn)

            If Not getBlockSize Then


                ' Header captions are centred in their columns by shifting left half of the
                ' measured text width.
                targetString = "記号"
                _textSize = g.MeasureString(targetString, _normalFont)
                g.DrawString(targetString, _normalFont, Brushes.Black, colList(PowerMarkColumns.記号).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)
                targetString = "配線部材等の名称"
                _textSize = g.MeasureString(targetString, _normalFont)
                g.DrawString(targetString, _normalFont, Brushes.Black, colList(PowerMarkColumns.名称).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)
                g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)

            End If
            ' The cursor moves past the header row even in measuring mode, so the measured height
            ' matches the drawn height.
            _currentY = _currentTableTopLine + _normalFontHeight


            For i As Integer = 0 To 2
                If Not getBlockSize Then
                    ' The image box is sized from the font height h: row 0 is h by h, row 1 is 2h
                    ' by h, and row 2 is h/2 by h/2. With h = 20, that gives 20x20, 40x20 and
                    ' 10x10.
                    Dim w As Single = _normalFontHeight
                    Select Case i
                        Case 1
                            w *= 2
                        Case 2
                            w *= 0.5F
                    End Select

                    Dim hh As Single = _normalFontHeight
                    Select Case i
                        Case 2
                            hh *= 0.5F
                    End Select

                    ' Centres the image in the symbol column and vertically in the row; with h =
                    ' 20, the row 2 image top is _currentY + 10 - 5.
                    Dim pvImagePos As New SdoPoint(colList(PowerMarkColumns.記号).Center - w / 2, _currentY + _normalFontHeight / 2 - hh / 2)

                    Dim SetdviImageName As String = ""

                    Select Case i
                        Case 0
                            SetdviImageName = "power_switch"
                        Case 1
                            SetdviImageName = "elb"
                        Case 2
                            SetdviImageName = "pullbox"
                    End Select


                    ' If the named image is not registered, the symbol cell stays blank but the
                    ' row is still printed and counted.
                    If _root.ImageManager.Contains(SetdviImageName) Then
                        g.DrawImage(_root.ImageManager.GetImage(SetdviImageName), CSng(pvImagePos.X), CSng(pvImagePos.Y), w, hh)
                    End If


                    Select Case i
                        Case 0
                            targetString = "電源開閉器"
                        Case 1
                            targetString = "漏電遮断機(高調波対応品)"
                        Case 2
                            targetString = "プルボックス"
                    End Select


                    _textSize = g.MeasureString(targetString, _normalFont)
                    ' The name is left-aligned, half a character width to the right of the column
                    ' divider.
                    g.DrawString(targetString, _normalFont, Brushes.Black, colList(PowerMarkColumns.名称).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                End If
                ' The advance sits outside the drawing check so both passes count the same three
                ' rows.
                _currentY += _normalFontHeight
            Next

            ' The bottom of this table becomes the reference line the next table starts from.
            _currentTableUnderLine = _currentY

            If Not getBlockSize Then

                ' The divider and outer border are drawn last because they need the final table
                ' height.
                g.DrawLine(_linePen, colList(PowerMarkColumns.名称).Left, _currentTableTopLine, colList(PowerMarkColumns.名称).Left, _currentTableUnderLine)
                g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

            End If

            g = Nothing

            ' The result is the y-coordinate of the table bottom, not a height; in measuring mode
            ' it is where the table would end.
            Dim getBlockSizeResult As Single = _currentTableUnderLine

            If getBlockSize Then

                ' Restores the cursors saved on entry, undoing all layout movement made during
                ' measuring.
                _currentY = BackCurrentY
                _currentTableTopLine = BackTableTopLine
                _currentTableUnderLine = BackTableUnderLine

            End If

            Return getBlockSizeResult

        End Function

        ''' <summary>1-20　電源関連機材　詳細表　印字</summary>
        Private Function SetPowerSupplyWireType(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

            ' This table follows the same save, measure and restore contract as the symbol table.
            Dim BackCurrentY As Single = _currentY
            Dim BackTableUnderLine As Single = _currentTableUnderLine
            Dim BackTableTopLine As Single = _currentTableTopLine

            Dim targetString As String = ""

            Dim g As Graphics = e.Graphics

            _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2

            ' 表の列情報リスト
            Dim colList As New SortedList(Of PowerWireColumns, ColumnInfo)
            Dim curColumn As ColumnInfo

            ' The line-sample column gets 20% of the info area and the description column gets
            ' 80%.
            curColumn = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.2F)
            colList.Add(PowerWireColumns.線種, curColumn)

            curColumn = New ColumnInfo(curColumn.Left + curColumn.Width, _infoArea.Width * 0.8F)
            colList.Add(PowerWireColumns.名称, curColumn)

            If Not getBlockSize Then


                targetString = "図面線種"
                _textSize = g.MeasureString(targetString, _normalFont)
                g.DrawString(targetString, _normalFont, Brushes.Black, colList(PowerWireColumns.線種).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                targetString = "配線部材等の名称"
                _textSize = g.MeasureString(targetString, _normalFont)
                g.DrawString(targetString, _normalFont, Brushes.Black, colList(PowerWireColumns.名称).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)
                g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)

            End If
            _currentY = _currentTableTopLine + _normalFontHeight

            ' Four rows, one per wiring type; ratio sets how many slash ticks cross that row's
            ' sample line.
            For i As Integer = 0 To 3
                If Not getBlockSize Then

                    Dim ratio As Integer = 2
                    Select Case i
                        Case 0
                            ratio = 3
                            targetString = "三相200V 電源配線、室内外3線式"
                        Case 1
                            ratio = 4
                            targetString = "三相三線400V 電源配線"
                        Case 2
                            ratio = 5
                            targetString = "三相三線440V電源配線"
                        Case 3
                            ratio = 2
                            targetString = "単相200V 電源配線"
                    End Select

                    Dim ppwThickness As Single = 1

                    ' Only the single-phase row (i = 3) uses the Single colour; the others use
                    ' Multiple. The line runs across the sample column, inset one character width
                    ' at each end, at the vertical middle of the row.
                    Using p As New Pen(If(i = 3, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Single, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Multiple), ppwThickness)

                        g.DrawLine(p, CSng(colList(PowerWireColumns.線種).Left + _normalFontWidth), CSng(_currentY + _normalFontHeight / 2), CSng(colList(PowerWireColumns.線種).Left + colList(PowerWireColumns.線種).Width - _normalFontWidth), CSng(_currentY + _normalFontHeight / 2))

                    End Using

                    ' A zero-width GDI+ pen draws the thinnest line the device can render, so the
                    ' ticks stay fine whatever the page scale.
                    Using p As New Pen(If(i = 3, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Single, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Multiple), 0)

                        ' Ticks are spaced one third of a character width apart, and the group
                        ' starts from the column centre minus half its total width. For example,
                        ' with ratio 3 and a character width of 9, cw is 3, w is 9, and the ticks
                        ' sit at centre-4.5, centre-1.5 and centre+1.5.
                        Dim cw As Single = _normalFontWidth / 3
                        Dim w As Single = ratio * cw
                        Dim tx As Single = colList(PowerWireColumns.線種).Left + colList(PowerWireColumns.線種).Width / 2 - w / 2

                        For j As Integer = 0 To ratio - 1

                            ' Each tick runs from a quarter font height below the row middle on
                            ' the left to a quarter font height above it on the right, one cw
                            ' wide.
                            g.DrawLine(p, CSng(tx - cw / 2), CSng(_currentY + _normalFontHeight / 2 + _normalFontHeight / 4), CSng(tx + cw / 2), CSng(_currentY + _normalFontHeight / 2 - _normalFontHeight / 4))
                            tx += cw

                        Next

                    End Using

                    _textSize = g.MeasureString(targetString, _normalFont)
                    g.DrawString(targetString, _normalFont, Brushes.Black, colList(PowerWireColumns.名称).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                End If
                ' The advance sits outside the drawing check so the measured height includes all
                ' four rows.
                _currentY += _normalFontHeight
            Next

            _currentTableUnderLine = _currentY

            If Not getBlockSize Then

                ' The vertical divider between the sample and description columns spans from the
                ' top line to the final bottom.
                g.DrawLine(_linePen, colList(PowerWireColumns.名称).Left, _currentTableTopLine, colList(PowerWireColumns.名称).Left, _currentTableUnderLine)
                g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

            End If

            g = Nothing

            ' As in the symbol table, this is the bottom y-coordinate that the next table offsets
            ' from.
            Dim getBlockSizeResult As Single = _currentTableUnderLine

            If getBlockSize Then
                ' Measuring leaves the layout exactly as it was before the call.
                _currentY = BackCurrentY
                _currentTableTopLine = BackTableTopLine
                _currentTableUnderLine = BackTableUnderLine
            End If

            Return getBlockSizeResult

        End Function


#End Region

    End Class
End Namespace

''' <summary>
''' Draws three tables on a printed piping system page, using the Graphics of a PrintPageEventArgs:
''' a limit density table with one row per used tubing system, a tubing size and additional charge
''' table, and a tubing length check table. The overrides share the base class's vertical cursor
''' _currentY, the table top and under lines, the fonts, the pen and _infoArea. Each drawing call
''' starts below the current _currentTableUnderLine and leaves that line and _currentY at the bottom
''' of what it drew, so calling them in turn stacks the tables down the page. The two wide tables
''' split _usedTubingSystems into _rowCount blocks of up to four systems, one column per system.
''' With getBlockSize True they walk the same layout without drawing, restore the three cursor
''' fields and return the bottom Y the drawing would have reached.
''' </summary>
Public Class PrintSystemDiagram_OS
    Inherits PrintObjects.PrintSystemDiagram

    ''' <summary>
    ''' Hands the root and the print item to the base constructor and adds no state of its own.
    ''' Every field the overrides below read or move is inherited from PrintSystemDiagram.
    ''' </summary>
    Public Sub New(ByVal root As Root, ByVal printItem As DocumentObjects.SystemDiaglamPrintItem)
        MyBase.New(root, printItem)

    End Sub

    ''' <summary>
    ''' Always draws; it has no measuring mode. The table is a centred title row and then one row
    ''' per used tubing system with a status text and a refrigerant amount / room capacity text. It
    ''' finishes with _currentY and _currentTableUnderLine both at the bottom edge of the framed
    ''' table.
    ''' </summary>
    Public Overrides Sub SetLimitDensity(e As System.Drawing.Printing.PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim text As String = ""

        ' The table opens half a line below the previous table's underline, which leaves a small
        ' gap between stacked tables. This top line is also where the surrounding rectangle
        ' starts, so the frame encloses the title.
        _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2
        _currentY = _currentTableTopLine

        ' The title is centred over the whole info area. Example: area left 50, width 700 and a
        ' title 200 wide give x = 50 + 350 − 100 = 300.
        text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 5)
        _textSize = g.MeasureString(text, _normalFont)
        g.DrawString(text, _normalFont, Brushes.Black, _infoArea.Left + _infoArea.Width / 2 - _textSize.Width / 2, _currentY + _normalFontMarginTop)
        _currentY += _normalFontHeight

        ' Rule under the title row. The system rows start on this line because _currentY was
        ' already advanced by one line.
        g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

        'Columns情報
        Dim columns As New SortedList(Of LimitDensityColumns, ColumnInfo)
        Dim colInfo As ColumnInfo = Nothing
        ' Two columns, 47% and 53% of the area. Each column starts where the previous one ends, so
        ' together they span the full width. Example: width 700 gives 329 and 371, and the second
        ' column starts at left + 329.
        colInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.47)
        columns.Add(LimitDensityColumns.記号, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.53)
        columns.Add(LimitDensityColumns.冷媒量_室容量, colInfo)

        'システム毎の表示
        For systemIndex As Integer = 0 To _usedTubingSystems.Count - 1
            Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemIndex)
            ' Loops over the enum values from 記号 to 冷媒量_室容量 by number. This relies on the two
            ' being adjacent, because every value visited must be a key of columns.
            For colIndex As LimitDensityColumns = LimitDensityColumns.記号 To LimitDensityColumns.冷媒量_室容量
                Select Case colIndex
                    Case LimitDensityColumns.記号
                        ' The bracketed number is the system's position in its OwnerCollection
                        ' plus one, padded to two digits: index 0 gives "[01]" and index 11 gives
                        ' "[12]". It follows the owning collection, not this table's row order.
                        text = "[" & (tubingSystem.OwnerCollection.IndexOf(tubingSystem) + 1).ToString("00") & "] "
                        ' The checks run in order. Zero room capacity is caught first (text 8), so
                        ' LimitDensity is never compared for such a system. Otherwise a density at
                        ' or below the fixed limit value selects text 6; an equal value counts as
                        ' within the limit. Anything above selects text 7.
                        If tubingSystem.RoomCapacity = 0 Then
                            text &= Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 8)
                        ElseIf tubingSystem.LimitDensity <= Utilitys.ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues(LimitValueKeys.Limit_Value)) Then
                            text &= Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 6)
                        Else
                            text &= Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 7)
                        End If
                    Case LimitDensityColumns.冷媒量_室容量
                        If Not tubingSystem.OutdoorUnitDivision Is Nothing Then
                            ' Fills formatted resource 50325 with the refrigerant amount to three
                            ' decimals and the room capacity to one decimal. Example: 12.3456 and
                            ' 45.26 become "12.346" and "45.3".
                            text = Me._root.TextManager.GetFormattedText(50325, tubingSystem.GetRefrigerantAmount(False).ToString("0.000"), tubingSystem.RoomCapacity.ToString("0.0"))
                        End If
                End Select

                ' Both cells of a row are drawn half a character in from their column's left edge,
                ' on the same Y.
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columns(colIndex).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
            Next
            ' The row advances once, after both columns are drawn.
            _currentY += _normalFontHeight
        Next

        ' The underline becomes the bottom of the last row. The rectangle runs from the top line
        ' set at the start, so it frames the title and every system row.
        _currentTableUnderLine = _currentY
        _currentY = _currentTableUnderLine
        g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
        ' Clearing g drops only the local reference. The Graphics belongs to the
        ' PrintPageEventArgs and is not disposed here.
        g = Nothing

    End Sub
    ''' <summary>
    ''' For each block of up to four systems it draws two header rows, then balance tube ("BT")
    ''' rows, then rows per distinct fixed tube, then a footer of three or four charge rows. With
    ''' getBlockSize True, nothing is drawn, the cursor fields are restored and the bottom that
    ''' drawing would reach is returned. Without it, the method returns the underline of the last
    ''' block.
    ''' </summary>
    Public Overrides Function SetTubingSize(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
        ' When renewal is supported and every used system is in renewal mode, the table is left
        ' out. The method returns 0 and touches no cursor field. An empty _usedTubingSystems also
        ' takes this exit, since the count 0 equals 0.
        If _root.RenewalSupported Then
            Dim systemNoItemCount As Integer = 0
            For Each keyvalue As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
                If keyvalue.Value.OperationMode = OperationModeKeys.リニューアル Then
                    systemNoItemCount += 1
                End If
            Next
            If systemNoItemCount = _usedTubingSystems.Count Then
                Return 0
            End If
        End If

        ' Saves the three cursor fields so a measuring call can put them back at the end and leave
        ' the page position unchanged.
        Dim startY As Single = _currentY
        Dim tableUnderLine As Single = _currentTableUnderLine
        Dim startTopLine As Single = _currentTableTopLine

        Dim g As Graphics = e.Graphics
        Dim text As String = ""
        ' Keyed by FixedTube.Key. Because SortedList keeps its keys ordered, the between-tubing
        ' rows print in ascending key order. The list is rebuilt for each block.
        Dim fixedTubes As New SortedList(Of Integer, FixedDataObjects.FixedTube)

        ' Distinct balance pipe size strings. Each one becomes a "BT" row.
        Dim sizeDatas As New List(Of String)

        '各列 の 領域(Left/Width) 情報を作成
        Dim columns As New SortedList(Of TubingSizeColumnsHeader, ColumnInfo)
        Dim colInfo As ColumnInfo = Nothing
        ' Column widths are 10%, 26% and four times 16%, which adds up to 100%. Example: width 800
        ' gives 80, 208 and 128 each, so system column n starts 288 + 128·n from the left edge.
        colInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.1)
        columns.Add(TubingSizeColumnsHeader.記号, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.26)
        columns.Add(TubingSizeColumnsHeader.配管サイズ, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingSizeColumnsHeader._1, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingSizeColumnsHeader._2, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingSizeColumnsHeader._3, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingSizeColumnsHeader._4, colInfo)
        ' Index in _usedTubingSystems of the current block's first system. Each per-system pass
        ' advances it and then resets it to sysIndex, and it moves on by 4 after each block.
        ' Example: with 6 systems, block 2 starts at 4, and its passes stop at index 6 after two
        ' columns.
        Dim systemNoStart As Integer = 0
        ' The half-line gap is added only once, before the first block. Later blocks start exactly
        ' on the previous block's underline.
        _currentTableUnderLine += _normalFontHeight / 2
        For createTableIndex As Integer = 1 To _rowCount
            Dim sysIndex As Integer = systemNoStart

            sizeDatas.Clear()

            ' A balance pipe size is added only when the system at systemNoStart is not in renewal
            ' mode, is not IsUXEquipment1600, has a set outdoor unit, and has a size that isn't
            ' listed yet.
            For columnNo As Integer = 0 To 3
                If systemNoStart <= _usedTubingSystems.Count - 1 Then
                    Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                    If tubingSystem.OperationMode <> OperationModeKeys.リニューアル AndAlso Not tubingSystem.IsUXEquipment1600 AndAlso Not tubingSystem.SetOutdoorUnit Is Nothing Then
                        If Not sizeDatas.Contains(tubingSystem.OutdoorUnitDivision.BalancePipeSize) Then
                            sizeDatas.Add(tubingSystem.OutdoorUnitDivision.BalancePipeSize)
                        End If
                    End If
                End If
            Next

            'Get Between-Tubing Size
            fixedTubes.Clear()
            ' Gathers the fixed tubes used by the block's non-renewal systems: HR box between
            ' tubes first, then tube masters. ContainsValue stops a FixedTube that several systems
            ' share from being added twice.
            For bodyNoIndex As Integer = 0 To 3
                ' A short last block ends here once the index passes the end of the list.
                If systemNoStart > _usedTubingSystems.Count - 1 Then
                    Exit For
                End If
                Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                If tubingSystem.OperationMode <> OperationModeKeys.リニューアル Then
                    For Each hrbox As DocumentObjects.HRBox In tubingSystem.HRBoxes
                        ' An HR box adds its between tube only when both its Master and that
                        ' Master's SetBetweenTube are set.
                        If Not hrbox.Master Is Nothing AndAlso Not hrbox.Master.SetBetweenTube Is Nothing AndAlso Not fixedTubes.ContainsValue(hrbox.Master.SetBetweenTube) Then
                            fixedTubes.Add(hrbox.Master.SetBetweenTube.Key, hrbox.Master.SetBetweenTube)
                        End If
                    Next
                    For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                        ' Tubes without a Master add nothing.
                        If Not tube.Master Is Nothing AndAlso Not fixedTubes.ContainsValue(tube.Master) Then
                            fixedTubes.Add(tube.Master.Key, tube.Master)
                        End If
                    Next
                End If
                systemNoStart += 1
            Next

            ' Rewinds to the block's first system so the header pass walks the same four systems
            ' again.
            systemNoStart = sysIndex
            _currentTableTopLine = _currentTableUnderLine

            ' Only the text and lines are guarded. The Y positions below are computed either way,
            ' so a measuring call reaches the same heights.
            If Not getBlockSize Then
                text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 19)
                _textSize = g.MeasureString(text, _normalFont)
                ' Text 19 sits half a line down, centred vertically across both header rows of the
                ' symbol column. Texts 13 and 14 fill the two rows of the size column.
                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 13)
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 14)
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 15)
                _textSize = g.MeasureString(text, _normalFont)
                ' Text 15 is centred across the four system columns together (one width × 4). This
                ' works because all four columns are the same 16% width.
                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1).Left + (columns(TubingSizeColumnsHeader._1).Width * 4 - _textSize.Width) / 2, _currentTableTopLine + _normalFontMarginTop)

                ' Second header row: the number of each system in the block. A renewal system gets
                ' no number and its column header stays blank.
                For bodyNoIndex As Integer = 0 To 3
                    If systemNoStart > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If
                    Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                    If tubingSystem.OperationMode <> OperationModeKeys.リニューアル Then
                        text = "[" & (tubingSystem.OwnerCollection.IndexOf(tubingSystem) + 1).ToString("00") & "]"
                        _textSize = g.MeasureString(text, _normalFont)
                        ' _1 + bodyNoIndex picks the column of the block's n-th system. This
                        ' relies on _1 to _4 being consecutive enum values that are all keys of
                        ' columns.
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                    End If
                    systemNoStart += 1
                Next
                systemNoStart = sysIndex

                ' The line under row 1 spans only the system columns. The symbol and size headers
                ' therefore stay merged over both rows, while the line under row 2 runs the full
                ' width.
                g.DrawLine(_linePen, columns(TubingSizeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
            End If

            ' The body starts two rows below the top line. This is set outside the drawing guard
            ' so that measuring counts the header height.
            _currentY = _currentTableTopLine + _normalFontHeight * 2

            Dim sizeCharges As Double() = New Double(3) {}
            For i As Integer = 0 To 3
                sizeCharges(i) = 0
            Next
            ' hasAdditionalCharge becomes True when any used system, not just one in this block,
            ' has an outdoor unit whose MasterDivision group is Heatpump_Renewal.
            ' renewalExistsTubingSystems lists each such system once. The flag selects which of
            ' the two row layouts below is used.
            Dim hasAdditionalCharge As Boolean = False
            Dim renewalExistsTubingSystems As New List(Of DocumentObjects.TubingSystem)
            For Each tubingSystem In _usedTubingSystems.Values
                For Each outdoorUnit As DocumentObjects.OutdoorUnit In tubingSystem.OutdoorUnits
                    If outdoorUnit.MasterDivision.GroupKey = OutdoorUnitGroupKeys.Heatpump_Renewal Then
                        If Not hasAdditionalCharge Then
                            hasAdditionalCharge = True
                        End If
                        If Not renewalExistsTubingSystems.Contains(tubingSystem) Then
                            renewalExistsTubingSystems.Add(tubingSystem)
                        End If
                    End If
                Next
            Next
            If hasAdditionalCharge Then
                ' One "BT" row per collected size. The row advance at the bottom sits outside the
                ' drawing guard, so measuring counts these rows.
                For Each sizeData As String In sizeDatas 'match by BalancePipeSize
                    If Not getBlockSize Then
                        text = "BT"
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                        text = sizeData
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                        ' Scans the block's systems. The first one that has an outdoor unit
                        ' division gets the cell, and Exit For ends the scan there.
                        For bodyNoIndex As Integer = 0 To 3
                            If systemNoStart > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If
                            Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                            If Not tubingSystem.OutdoorUnitDivision Is Nothing Then
                                Dim totalLength As Double = 0.0
                                ' Lengths of the tubes connected to the outdoor unit are summed
                                ' only when the system's balance pipe size equals this row's size.
                                ' Otherwise the total stays 0 and "-" is drawn.
                                If tubingSystem.OutdoorUnitDivision.BalancePipeSize = sizeData Then
                                    For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                        If tube.IsConnectOutdoorUnit Then
                                            totalLength += tube.Length
                                        End If
                                    Next
                                End If
                                ' Rounds to one decimal, halves away from zero, before the zero
                                ' test: 12.25 becomes 12.3, and 0.04 becomes 0.0, which prints
                                ' "-".
                                totalLength = Math.Round(totalLength, 1, MidpointRounding.AwayFromZero)
                                If totalLength > 0.0 Then

                                    text = totalLength.ToString("0.0")
                                    _textSize = g.MeasureString(text, _normalFont)
                                    ' A cell has a length slot and a charge slot. The length is
                                    ' right-aligned a third of a character left of the column
                                    ' centre, and a zero length shows "-" near the middle of the
                                    ' left half. The "-" drawn after it fills the right half,
                                    ' which is the charge slot, left empty on BT rows.
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)
                                Else
                                    text = "-"
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - columns(TubingSizeColumnsHeader._1).Width / 4 - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                End If
                                text = "-"
                                _textSize = g.MeasureString(text, _normalFont)
                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center + columns(TubingSizeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                                Exit For
                            End If
                            systemNoStart += 1
                        Next
                        systemNoStart = sysIndex
                    End If
                    _currentY += _normalFontHeight
                Next

                'Between-Tubing Size
                For i As Integer = 0 To fixedTubes.Count - 1

                    If Not getBlockSize Then
                        Dim fixedTube As FixedDataObjects.FixedTube = fixedTubes.Values(i)

                        Dim beginIndex As Integer = 0
                        Dim isBTSingleRecord As Boolean = False
                        ' A 3-way fixed tube splits into two sub-rows (beginIndex 1) when its Key
                        ' matches the Master.Key of any tube in a renewal-containing system. This
                        ' match is made by Key, while the length sums below match by object
                        ' reference.
                        If fixedTube.TubeType = TubeTypes._3Way Then
                            For Each tubingSystem In renewalExistsTubingSystems
                                For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                    If Not tube.Master Is Nothing AndAlso tube.Master.Key = fixedTube.Key Then
                                        beginIndex = 1
                                        isBTSingleRecord = True
                                        Exit For
                                    End If
                                Next
                                If isBTSingleRecord Then
                                    Exit For
                                End If
                            Next
                        End If

                        ' sizeIndex 0 is the normal row. sizeIndex 1 appears only for a split
                        ' record, and its size text is built with the other pair of
                        ' GetTubingSizeMergedText flags.
                        For sizeIndex As Integer = 0 To beginIndex

                            text = fixedTube.Text
                            _textSize = g.MeasureString(text, _normalFont)
                            g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                            If isBTSingleRecord Then
                                If sizeIndex = 0 Then
                                    text = fixedTube.GetTubingSizeMergedText(" x ", False, True)
                                Else
                                    text = fixedTube.GetTubingSizeMergedText(" x ", True, False)
                                End If
                            Else
                                text = fixedTube.GetTubingSizeMergedText(" x ", False, False)
                            End If
                            _textSize = g.MeasureString(text, _normalFont)
                            g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                            For bodyNoIndex As Integer = 0 To 3
                                If systemNoStart > _usedTubingSystems.Count - 1 Then
                                    Exit For
                                End If

                                Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                                ' This Exit For ends the whole column scan. A system without an
                                ' outdoor unit division blanks its own column and every later
                                ' column of the block on this row.
                                If tubingSystem.OutdoorUnitDivision Is Nothing Then
                                    Exit For 'Not exists Outdoor Unit, but exists Indoor Unit.
                                End If

                                ' Columns of systems in renewal mode stay empty.
                                If tubingSystem.OperationMode <> OperationModeKeys.リニューアル Then
                                    Dim onlyOne As Boolean = False
                                    ' onlyOne selects the outdoor unit's own AdditionalCharge rate
                                    ' instead of the fixed tube's table rate. In this layout it is
                                    ' set only when the typical outdoor unit is valid for
                                    ' chargeless refrigerant and there is more than one indoor
                                    ' unit. It then stays True if the system's tubes use a single
                                    ' distinct master, or if no tube of this fixed tube has an
                                    ' IndoorUnit as its first out item.
                                    If tubingSystem.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant AndAlso tubingSystem.IndoorUnits.Count > 1 Then
                                        onlyOne = True
                                        Dim tubes As New List(Of FixedDataObjects.FixedTube)
                                        For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                            If Not tube.Master Is Nothing Then
                                                If Not tubes.Contains(tube.Master) Then
                                                    tubes.Add(tube.Master)
                                                End If
                                            End If
                                        Next
                                        If tubes.Count = 1 Then
                                            onlyOne = True
                                        Else
                                            For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                                If tube.Master Is fixedTube AndAlso tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is DocumentObjects.IndoorUnit Then
                                                    onlyOne = False
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                    End If

                                    ' Sums the lengths of the tubes whose Master is this exact
                                    ' FixedTube object. This layout does not add HR box between
                                    ' lengths.
                                    Dim tubeLength As Double = 0.0
                                    For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                        If tube.Master Is fixedTube Then
                                            tubeLength += tube.Length
                                        End If
                                    Next
                                    tubeLength = Math.Round(tubeLength, 1, MidpointRounding.AwayFromZero)

                                    If tubeLength > 0 Then
                                        ' On the second sub-row of a split record the length is
                                        ' not repeated; that row carries only the charge.
                                        If Not isBTSingleRecord OrElse sizeIndex <> 1 Then
                                            text = tubeLength.ToString("0.0")
                                            _textSize = g.MeasureString(text, _normalFont)
                                            g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                        End If
                                    Else
                                        text = "-"
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - columns(TubingSizeColumnsHeader._1).Width / 4 - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                    End If

                                    ' On the second sub-row of a split record, the charge slot
                                    ' shows the discharge pipe add value for systems listed in
                                    ' renewalExistsTubingSystems. Other systems get "-",
                                    ' right-aligned in the same place as a number.
                                    If isBTSingleRecord AndAlso sizeIndex = 1 Then
                                        If renewalExistsTubingSystems.Contains(tubingSystem) Then
                                            text = fixedTube.DischargePipeAddValue.ToString(ConvertFormat("0.000"))
                                        Else
                                            text = "-"
                                        End If
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                        sizeCharges(bodyNoIndex) += tubeLength * Convert.ToDouble(fixedTube.DischargePipeAddValue)
                                    Else
                                        If onlyOne Then
                                            ' The per-thousand rate comes from the outdoor unit
                                            ' master: an AdditionalCharge of 25 gives 0.025. It is
                                            ' right-aligned a third of a character inside the
                                            ' column's right edge.
                                            Dim addChargeValue As Decimal = New Decimal(tubingSystem.OutdoorUnits.Typical.Master.AdditionalCharge) / New Decimal(1000)
                                            text = addChargeValue.ToString(ConvertFormat("0.000"))
                                            _textSize = g.MeasureString(text, _normalFont)
                                            g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                            sizeCharges(bodyNoIndex) += tubeLength * Convert.ToDouble(addChargeValue)
                                        Else
                                            ' The table rate is looked up with the outdoor unit
                                            ' division's AddChargeIndex. A rate of 0 or less
                                            ' prints "-", centred in the charge slot.
                                            If fixedTube.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex) > 0 Then
                                                text = fixedTube.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex).ToString(ConvertFormat("0.000"))
                                                _textSize = g.MeasureString(text, _normalFont)
                                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                                sizeCharges(bodyNoIndex) += tubeLength * fixedTube.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex)
                                            Else
                                                text = "-"
                                                _textSize = g.MeasureString(text, _normalFont)
                                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center + columns(TubingSizeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                                            End If
                                        End If
                                    End If
                                End If
                                systemNoStart += 1
                            Next
                            systemNoStart = sysIndex
                            ' After the first sub-row of a split record, the cursor moves down an
                            ' extra line so the second sub-row lands beneath it. The advance after
                            ' the loop then moves past the second sub-row.
                            If isBTSingleRecord AndAlso sizeIndex = 0 Then
                                _currentY += _normalFontHeight
                            End If
                        Next
                    End If
                    ' Row advance for the fixed tube, outside the drawing guard so measuring
                    ' counts it.
                    _currentY += _normalFontHeight
                Next
            Else
                ' Layout used when no used system has a renewal outdoor unit. The "BT" rows here
                ' match the other layout.
                For Each sizeData As String In sizeDatas 'match by BalancePipeSize
                    If Not getBlockSize Then
                        text = "BT"
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                        text = sizeData
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                        For bodyNoIndex As Integer = 0 To 3
                            If systemNoStart > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If
                            Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                            If Not tubingSystem.OutdoorUnitDivision Is Nothing Then
                                Dim totalLength As Double = 0.0
                                If tubingSystem.OutdoorUnitDivision.BalancePipeSize = sizeData Then
                                    For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                        If tube.IsConnectOutdoorUnit Then
                                            totalLength += tube.Length
                                        End If
                                    Next
                                End If
                                totalLength = Math.Round(totalLength, 1, MidpointRounding.AwayFromZero)
                                If totalLength > 0.0 Then

                                    text = totalLength.ToString("0.0")
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)
                                Else
                                    text = "-"
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - columns(TubingSizeColumnsHeader._1).Width / 4 - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                End If
                                text = "-"
                                _textSize = g.MeasureString(text, _normalFont)
                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center + columns(TubingSizeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                                Exit For
                            End If
                            systemNoStart += 1
                        Next
                        systemNoStart = sysIndex
                    End If
                    _currentY += _normalFontHeight
                Next

                'Between-Tubing Size
                For i As Integer = 0 To fixedTubes.Count - 1

                    If Not getBlockSize Then
                        Dim fixedTube As FixedDataObjects.FixedTube = fixedTubes.Values(i)

                        text = fixedTube.Text
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                        text = fixedTube.GetTubingSizeMergedText(" x ", False, False)
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                        For bodyNoIndex As Integer = 0 To 3
                            If systemNoStart > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If

                            Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                            If tubingSystem.OutdoorUnitDivision Is Nothing Then
                                Exit For 'Not exists Outdoor Unit, but exists Indoor Unit.
                            End If

                            If tubingSystem.OperationMode <> OperationModeKeys.リニューアル Then
                                ' In this layout onlyOne starts True for a system with exactly one
                                ' tube. For an outdoor unit valid for chargeless refrigerant, it
                                ' is True with at most one indoor unit. With more indoor units it
                                ' follows the same single-master and first-out-item rule as the
                                ' renewal layout. A non-chargeless system with several tubes uses
                                ' the table rate.
                                Dim onlyOne As Boolean = False
                                If tubingSystem.Tubes.Count = 1 Then
                                    onlyOne = True
                                End If
                                If tubingSystem.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
                                    If tubingSystem.IndoorUnits.Count > 1 Then
                                        onlyOne = True
                                        Dim tubes As New List(Of FixedDataObjects.FixedTube)
                                        For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                            If Not tube.Master Is Nothing Then
                                                If Not tubes.Contains(tube.Master) Then
                                                    tubes.Add(tube.Master)
                                                End If
                                            End If
                                        Next
                                        If tubes.Count = 1 Then
                                            onlyOne = True
                                        Else
                                            For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                                If tube.Master Is fixedTube AndAlso tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is DocumentObjects.IndoorUnit Then
                                                    onlyOne = False
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Else
                                        onlyOne = True
                                    End If
                                End If

                                Dim tubeLength As Double = 0.0
                                ' Adds the system's HRBoxBetweenLength once for each HR box whose
                                ' between tube is this fixed tube, then adds the matching tube
                                ' lengths. Example: two such boxes at 3 plus tubes of 10.24 give
                                ' 16.24, which rounds to 16.2.
                                For Each hrbox As DocumentObjects.HRBox In tubingSystem.HRBoxes
                                    If Not hrbox.Master Is Nothing AndAlso Not hrbox.Master.SetBetweenTube Is Nothing AndAlso hrbox.Master.SetBetweenTube Is fixedTube Then
                                        tubeLength += Convert.ToDouble(tubingSystem.HRBoxBetweenLength)
                                    End If
                                Next
                                For Each tube As DocumentObjects.Tube In tubingSystem.Tubes
                                    If tube.Master Is fixedTube Then
                                        tubeLength += tube.Length
                                    End If
                                Next
                                tubeLength = Math.Round(tubeLength, 1, MidpointRounding.AwayFromZero)

                                If tubeLength > 0 Then
                                    text = tubeLength.ToString("0.0")
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)
                                Else
                                    text = "-"
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - columns(TubingSizeColumnsHeader._1).Width / 4 - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                End If

                                If onlyOne Then
                                    Dim addChargeValue As Decimal = New Decimal(tubingSystem.OutdoorUnits.Typical.Master.AdditionalCharge) / New Decimal(1000)
                                    text = addChargeValue.ToString(ConvertFormat("0.000"))
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                    sizeCharges(bodyNoIndex) += tubeLength * Convert.ToDouble(addChargeValue)
                                Else
                                    If fixedTube.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex) > 0 Then
                                        text = fixedTube.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex).ToString(ConvertFormat("0.000"))
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                        sizeCharges(bodyNoIndex) += tubeLength * fixedTube.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex)
                                    Else
                                        text = "-"
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center + columns(TubingSizeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                                    End If
                                End If
                            End If
                            systemNoStart += 1
                        Next
                        systemNoStart = sysIndex
                    End If
                    _currentY += _normalFontHeight
                Next
            End If
            ' Underline of the block: three footer rows below the body by default, raised to four
            ' if any system qualifies below.
            _currentTableUnderLine = _currentY + (_normalFontHeight * 3)

            ' A system qualifies when it has an outdoor unit division, is not in renewal mode, and
            ' either has a SystemAddChargeList or has a division group of Heatpump_Renewal. The
            ' scan covers every used system, so all blocks get the same footer height. It stops at
            ' the first match.
            Dim hasSystemAddChargeList As Boolean = False
            For Each tubingSystem In _usedTubingSystems.Values
                If Not tubingSystem.OutdoorUnitDivision Is Nothing Then
                    If tubingSystem.OperationMode <> OperationModeKeys.リニューアル AndAlso Not tubingSystem.OutdoorUnitDivision.SystemAddChargeList Is Nothing Then
                        hasSystemAddChargeList = True
                        _currentTableUnderLine = _currentY + _normalFontHeight * 4
                        Exit For
                    Else
                        If tubingSystem.OperationMode <> OperationModeKeys.リニューアル AndAlso Not hasSystemAddChargeList AndAlso tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.Heatpump_Renewal Then
                            hasSystemAddChargeList = True
                            _currentTableUnderLine = _currentY + _normalFontHeight * 4
                            Exit For
                        End If
                    End If
                End If
            Next

            If Not getBlockSize Then
                ' Despite its name, columnWidth is an x coordinate 57% of the way across the
                ' symbol and size columns together. Example: left 0 with widths 80 and 208 gives
                ' 164.16.
                Dim columnWidth As Single = columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width) * 0.57

                ' The size column's left divider runs only through the header and body. This lets
                ' the footer labels span the symbol and size columns.
                g.DrawLine(_linePen, columns(TubingSizeColumnsHeader.配管サイズ).Left, _currentTableTopLine, columns(TubingSizeColumnsHeader.配管サイズ).Left, _currentY)
                For bodyNoIndex As Integer = 0 To 3
                    ' The first system column's left line starts at the top line, because header
                    ' row 1 is merged across all four columns from there. The other three lines
                    ' start one row down. All of them run to the footer bottom.
                    g.DrawLine(_linePen, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Left, _currentTableTopLine + _normalFontHeight * (If(bodyNoIndex <> 0, 1, 0)), columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Left, _currentTableUnderLine)
                    ' A half-column divider through the body only. It separates the length slot
                    ' from the charge slot.
                    g.DrawLine(_linePen, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Left + columns(TubingSizeColumnsHeader._1).Width / 2, _currentTableTopLine + _normalFontHeight * 2, columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Left + columns(TubingSizeColumnsHeader._1).Width / 2, _currentY)
                Next

                g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)
                ' The four-row footer divides rows 1 and 2 only to the right of columnWidth,
                ' leaving an undivided three-row cell on the left. A vertical line at columnWidth
                ' closes that cell, and a full-width line starts row 4.
                If hasSystemAddChargeList Then
                    g.DrawLine(_linePen, columnWidth, _currentY + _normalFontHeight, _infoArea.Right, _currentY + _normalFontHeight)
                    g.DrawLine(_linePen, columnWidth, _currentY + _normalFontHeight * 2, _infoArea.Right, _currentY + _normalFontHeight * 2)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 3, _infoArea.Right, _currentY + _normalFontHeight * 3)
                    g.DrawLine(_linePen, columnWidth, _currentY, columnWidth, _currentY + _normalFontHeight * 3)
                Else
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight, _infoArea.Right, _currentY + _normalFontHeight)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 2, _infoArea.Right, _currentY + _normalFontHeight * 2)
                End If

                If hasSystemAddChargeList Then
                    ' Texts 48 and 49 are placed at half-row offsets, so each straddles a row
                    ' boundary inside the undivided left cell. Texts 45 to 47 label the three
                    ' right-hand rows, and text 44 labels the last row, centred across the symbol
                    ' and size columns.
                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 48)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, _infoArea.Left + _normalFontWidth / 2, _currentY + _normalFontHeight / 2 + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 49)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, _infoArea.Left + _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontHeight / 2 + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 45)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columnWidth + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 46)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columnWidth + _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 47)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columnWidth + _normalFontWidth / 2, _currentY + _normalFontHeight * 2 + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 3 + _normalFontMarginTop)

                Else
                    ' Without the system add charge list, the footer has three full-width rows
                    ' labelled 41, 42 and 44. Each label is centred across the symbol and size
                    ' columns.
                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 42)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight + _normalFontMarginTop)

                    text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 2 + _normalFontMarginTop)
                End If

                ' Footer values, one column per system in the block, using the same index walk as
                ' the rows above.
                Dim additionalTotalAmount As Double
                For bodyNoIndex As Integer = 0 To 3
                    If systemNoStart > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If


                    Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                    ' Right edge for footer numbers: a third of the column width in from the
                    ' right, plus half a character. Example: right 416, width 128 and character
                    ' width 8 give about 377.3.
                    Dim valueRight As Single = columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Right - columns(TubingSizeColumnsHeader._1).Width / 3 + _normalFontWidth / 2
                    ' Systems in renewal mode, and systems without an outdoor unit division, leave
                    ' their footer cells empty.
                    If Not tubingSystem.OutdoorUnitDivision Is Nothing AndAlso tubingSystem.OperationMode <> OperationModeKeys.リニューアル Then
                        Dim additionalTopY As Single = _currentY
                        Dim additionalLeft As Single = valueRight

                        additionalTotalAmount = tubingSystem.AdditionalChargeAmount()

                        ' For a non-multi division whose outdoor unit has NonFillupLength 0,
                        ' BasicRefrigerant is subtracted, with a floor of 0. For example 3.2 with
                        ' a basic amount of 2.0 gives 1.2, and 1.5 gives 0. Because And evaluates
                        ' both sides, Typical.Master is read for multi divisions too.
                        If Not tubingSystem.OutdoorUnitDivision.IsMulti And tubingSystem.OutdoorUnits.Typical.Master.NonFillupLength = 0 Then
                            If additionalTotalAmount < tubingSystem.OutdoorUnits.Typical.Master.BasicRefrigerant Then
                                additionalTotalAmount = 0
                            Else
                                additionalTotalAmount -= tubingSystem.OutdoorUnits.Typical.Master.BasicRefrigerant
                            End If
                        End If

                        ' Footer cells show 0 as "-" centred in the column. Other values are
                        ' right-aligned at valueRight.
                        If additionalTotalAmount = 0 Then
                            text = "-"
                        Else
                            text = additionalTotalAmount.ToString("#0.000")
                        End If

                        Dim addInitialQty As Double = 0.0
                        ' For the Heatpump_75 group with a non-zero first row, the second row is
                        ' 0.1 × the sum of UnitSize/10 over the indoor units, plus 0.3, rounded to
                        ' two decimals. Example: sizes 28 and 56 give 8.4 and then 1.14. Any other
                        ' case takes AdditionalRefrigerantAmount when it is positive, and
                        ' InitialChargeAmount otherwise.
                        If tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.Heatpump_75 And Not additionalTotalAmount = 0 Then
                            Dim addInitial75 As Decimal = 0
                            For Each indoor As DocumentObjects.IndoorUnit In tubingSystem.IndoorUnits
                                addInitial75 += New Decimal(indoor.Master.UnitSize / 10)
                            Next
                            addInitialQty = Math.Round(0.1 * Convert.ToDouble(addInitial75) + 0.3, 2)
                        Else
                            Dim totalAdd As Double = tubingSystem.AdditionalRefrigerantAmount
                            If totalAdd > 0 Then
                                addInitialQty = totalAdd
                            Else
                                addInitialQty = tubingSystem.InitialChargeAmount
                                ' Only heat recovery systems with more than one outdoor unit round
                                ' the initial charge to a whole number, halves away from zero:
                                ' 12.5 becomes 13 and 12.4 becomes 12.
                                If tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.HeatRecovery AndAlso tubingSystem.OutdoorUnits.Count > 1 Then
                                    '複数台のときはエクセル同様小数点なのでまるめ
                                    addInitialQty = Math.Round(addInitialQty, 0, MidpointRounding.AwayFromZero)
                                End If
                            End If
                        End If

                        _textSize = g.MeasureString(text, _normalFont)
                        additionalTopY = _currentY + _normalFontMarginTop
                        If text = "-" Then
                            additionalLeft = columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width / 2
                        Else
                            additionalLeft = valueRight - _textSize.Width
                        End If
                        g.DrawString(text, _normalFont, Brushes.Black, additionalLeft, additionalTopY)

                        'Second row
                        Dim addInitialText As String = "-"
                        ' A zero initial quantity shows "-".
                        If Not addInitialQty = 0 Then
                            addInitialText = addInitialQty.ToString("#0.000")
                        End If

                        _textSize = g.MeasureString(addInitialText, _normalFont)
                        additionalTopY = _currentY + _normalFontHeight + _normalFontMarginTop
                        If addInitialText = "-" Then
                            additionalLeft = columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width / 2
                        Else
                            additionalLeft = valueRight - _textSize.Width
                        End If
                        g.DrawString(addInitialText, _normalFont, Brushes.Black, additionalLeft, additionalTopY)

                        'Third
                        Dim additionalTotal As Decimal = 0
                        ' The third row exists only with the four-row footer. It shows
                        ' GetSystemRefrigerantAddCharge when that is positive and "-" otherwise;
                        ' the value also feeds the total.
                        If hasSystemAddChargeList Then
                            additionalTotal = tubingSystem.GetSystemRefrigerantAddCharge
                            Dim strAdditionalTotal As String = "-"
                            If additionalTotal > 0 Then
                                strAdditionalTotal = additionalTotal.ToString("#0.000")
                            End If

                            _textSize = g.MeasureString(strAdditionalTotal, _normalFont)
                            additionalTopY = _currentY + _normalFontHeight * 2 + _normalFontMarginTop
                            If strAdditionalTotal = "-" Then
                                additionalLeft = columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width / 2
                            Else
                                additionalLeft = valueRight - _textSize.Width
                            End If
                            g.DrawString(strAdditionalTotal, _normalFont, Brushes.Black, additionalLeft, additionalTopY)
                        End If

                        text = "-"
                        ' The total of the rows above is tested after formatting to three
                        ' decimals, so a sum below 0.0005 counts as zero. A positive total is
                        ' printed, e.g. 1.2 + 1.14 + 0 gives "2.340". Otherwise a zero first row
                        ' prints "0.000", and anything else prints "-".
                        Dim totalQty As Double = additionalTotalAmount + addInitialQty + additionalTotal
                        If CDec(totalQty.ToString("#0.000")) > 0 Then
                            totalQty = additionalTotalAmount + addInitialQty + additionalTotal
                            text = totalQty.ToString("#0.000")
                        ElseIf additionalTotalAmount = 0 Then
                            Dim totalqty_zero As Integer = 0
                            text = totalqty_zero.ToString("#0.000")
                        End If

                        _textSize = g.MeasureString(text, _normalFont)
                        ' The total always lands on the last footer row: row 4 with the list, row
                        ' 3 without it.
                        If hasSystemAddChargeList Then
                            additionalTopY = _currentY + _normalFontHeight * 3 + _normalFontMarginTop
                        Else
                            additionalTopY = _currentY + _normalFontHeight * 2 + _normalFontMarginTop
                        End If
                        If text = "-" Then
                            additionalLeft = columns(TubingSizeColumnsHeader._1 + bodyNoIndex).Center - _textSize.Width / 2
                        Else
                            additionalLeft = valueRight - _textSize.Width
                        End If
                        g.DrawString(text, _normalFont, Brushes.Black, additionalLeft, additionalTopY)

                    End If
                    systemNoStart += 1
                Next
                systemNoStart = sysIndex
                ' Frames the whole block, from its top line down to the underline that includes
                ' the footer.
                g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
            End If

            ' The next block starts on this block's underline, with systemNoStart moved on to its
            ' first system.
            _currentY = _currentTableUnderLine
            systemNoStart += 4
        Next

        g = Nothing

        ' Captured before the restore, so a measuring call returns the bottom it would have drawn
        ' to.
        Dim getTableUnderLine As Single = _currentTableUnderLine

        ' Measuring must not move the page position, so the saved cursor fields are put back.
        If getBlockSize Then
            _currentY = startY
            _currentTableTopLine = startTopLine
            _currentTableUnderLine = tableUnderLine
        End If
        Return getTableUnderLine

    End Function
    ''' <summary>
    ''' For each block of up to four systems it draws two header rows, then one row per length check
    ''' item type found in those systems. Each system cell can show a value, a unit text, an allowed
    ''' value and an error mark. Unlike SetTubingSize there is no early exit, and renewal systems
    ''' are included. It follows the same getBlockSize measure-and-restore contract and returns the
    ''' last block's underline.
    ''' </summary>
    Public Overrides Function SetRefrigerantTubingLength(e As System.Drawing.Printing.PrintPageEventArgs, Optional getBlockSize As Boolean = False) As Single
        Dim startY As Single = _currentY
        Dim tableUnderLine As Single = _currentTableUnderLine
        Dim startTopLine As Single = _currentTableTopLine

        Dim text As String = ""
        Dim g As Graphics = e.Graphics
        Dim systemNoStart As Integer = 0

        Dim columns As New SortedList(Of TubingLengthColumns, ColumnInfo)
        Dim colInfo As ColumnInfo = Nothing
        ' Half-line gap before the first block only. Later blocks start on the previous block's
        ' underline.
        _currentTableUnderLine += _normalFontHeight / 2
        ' Widths are 36% for the range column and four times 16% for the systems, which adds up to
        ' 100%. Example: width 800 gives 288 and four columns of 128.
        colInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36)
        columns.Add(TubingLengthColumns.許容範囲, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingLengthColumns._1, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingLengthColumns._2, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingLengthColumns._3, colInfo)
        colInfo = New ColumnInfo(colInfo.Left + colInfo.Width, _infoArea.Width * 0.16)
        columns.Add(TubingLengthColumns._4, colInfo)
        For index As Integer = 1 To _rowCount
            Dim sysIndex As Integer = systemNoStart
            _currentTableTopLine = _currentTableUnderLine

            ' Header: text 27 is centred over both rows of the range column and text 29 spans the
            ' four system columns. Row 2 numbers every system in the block, including those in
            ' renewal mode.
            If Not getBlockSize Then
                text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 27)
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 29)
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1).Left + (columns(TubingLengthColumns._1).Width * 4 - _textSize.Width) / 2, _currentTableTopLine + _normalFontMarginTop)

                For bodyNoIndex As Integer = 0 To 3
                    If systemNoStart > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If
                    Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)

                    text = "[" & (tubingSystem.OwnerCollection.IndexOf(tubingSystem) + 1).ToString("00") & "]"

                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                    systemNoStart += 1
                Next
                systemNoStart = sysIndex

                g.DrawLine(_linePen, columns(TubingLengthColumns._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
            End If

            ' The body starts two rows below the top line. This is set outside the drawing guard
            ' so that measuring counts the header.
            _currentY = _currentTableTopLine + _normalFontHeight * 2
            ' Collects the distinct item types across the block's systems; only the keys are used.
            ' Each type becomes one row, and a system without that type leaves its cell blank.
            Dim addItemTable As New Dictionary(Of DocumentObjects.TubingLengthCheckItemKeys, DocumentObjects.TubingLengthCheckItemKeys)

            For bodyNoIndex As Integer = 0 To 3
                If systemNoStart > _usedTubingSystems.Count - 1 Then
                    Exit For
                End If
                Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)
                For Each item As PpgGlobalModule.TubingLengthCheckItem In tubingSystem.LengthCheckItems.Values
                    If Not addItemTable.ContainsKey(item.ItemType) Then
                        addItemTable.Add(item.ItemType, item.ItemType)
                    End If
                Next
                systemNoStart += 1
            Next
            systemNoStart = sysIndex

            For Each itemType As DocumentObjects.TubingLengthCheckItemKeys In addItemTable.Keys

                If Not getBlockSize Then
                    Dim lengthCheckItem As New PpgGlobalModule.TubingLengthCheckItem(itemType)

                    ' The shipped-charge item is labelled with its own text. Every other type
                    ' appends the resource at TextKey + 2 in brackets.
                    If itemType = DocumentObjects.TubingLengthCheckItemKeys.出荷時充填分 Then
                        text = Me._root.TextManager.GetText(lengthCheckItem.TextKey)
                    Else
                        text = Me._root.TextManager.GetText(lengthCheckItem.TextKey) & " (" & Me._root.TextManager.GetText(CInt(lengthCheckItem.TextKey) + 2) & ")"
                    End If

                    _textSize = g.MeasureString(text, _normalFont)

                    ' The discharge tubing item's label is split over two lines of fixed English
                    ' text. The first line is drawn here and _currentY moves down, so that item's
                    ' values print on the label's second line.
                    If itemType = DocumentObjects.TubingLengthCheckItemKeys.吐出管追加冷媒量 Then
                        text = "Max. Additional refrigerant amount of"
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight
                        text = "discharge tubing (" & Me._root.TextManager.GetText(CInt(lengthCheckItem.TextKey) + 2) & ")"
                    End If

                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                    For bodyNoIndex As Integer = 0 To 3
                        If systemNoStart > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If
                        Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(systemNoStart)

                        ' Finds this system's item of the current type. Exit For stops at the
                        ' first match.
                        For Each item As PpgGlobalModule.TubingLengthCheckItem In tubingSystem.LengthCheckItems.Values
                            If item.ItemType = itemType Then

                                Dim strFormat As String = ""
                                Dim strAllowFormat As String = ""
                                ' The five listed types print with two decimals and the rest with
                                ' one: 0.3456 becomes "0.35", while 12.34 becomes "12.3".
                                Select Case itemType
                                    Case DocumentObjects.TubingLengthCheckItemKeys.限界濃度, DocumentObjects.TubingLengthCheckItemKeys.限界濃度_最下階, DocumentObjects.TubingLengthCheckItemKeys.最大配管相当長, DocumentObjects.TubingLengthCheckItemKeys.吐出管追加冷媒量, DocumentObjects.TubingLengthCheckItemKeys.最大冷媒量
                                        strFormat = "0.00"
                                        strAllowFormat = "0.00"
                                    Case Else
                                        strFormat = "0.0"
                                        strAllowFormat = strFormat
                                End Select

                                ' For the minimum floor area item the sides are swapped: MaxValue
                                ' sits in the left slot ("No input" when 0), the unit text in the
                                ' centre, and Value on the right ("- - -" when 0). Other items
                                ' show Value on the left and MaxValue on the right.
                                If item.ItemType = DocumentObjects.TubingLengthCheckItemKeys.室内最低床面積 Then
                                    If item.MaxValue = 0 Then
                                        text = "No input"
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Left + columns(TubingLengthColumns._1).Width / 3 - _textSize.Width + _normalFontWidth * 0.75 + (_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)
                                    Else
                                        text = item.MaxValue.ToString(strFormat)
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Left + columns(TubingLengthColumns._1).Width / 3 - _textSize.Width + _normalFontWidth * 0.75 + (_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)
                                    End If
                                    text = Me._root.TextManager.GetText(CInt(item.TextKey) + 1)
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Center - _textSize.Width / 2 + (_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)
                                    text = item.Value.ToString(strAllowFormat)
                                    If item.Value = 0 Then
                                        text = "- - -"
                                    End If
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3 + (_normalFontWidth * 1 / 4), _currentY + _normalFontMarginTop) 'Right
                                Else
                                    ' The shipped-charge item shows a derived value in the right
                                    ' slot only: the system's 最大冷媒量 item Value minus
                                    ' CalcAddChargeResults.TotalAddCharge. Example: 12.5 − 3.2
                                    ' prints "9.3" with the one-decimal format.
                                    If item.ItemType = DocumentObjects.TubingLengthCheckItemKeys.出荷時充填分 Then
                                        Dim result As DocumentObjects.TubingSystem.AddChargeResult = tubingSystem.CalcAddChargeResults
                                        Dim tubingValue As Double = tubingSystem.LengthCheckItems(DocumentObjects.TubingLengthCheckItemKeys.最大冷媒量).Value - result.TotalAddCharge
                                        text = tubingValue.ToString(strFormat)
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3 + (_normalFontWidth * 1 / 4), _currentY + _normalFontMarginTop)
                                    Else
                                        text = item.Value.ToString(strFormat)
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Left + columns(TubingLengthColumns._1).Width / 3 - _textSize.Width + _normalFontWidth * 0.75 + (_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)

                                        text = Me._root.TextManager.GetText(CInt(item.TextKey) + 1)
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Center - _textSize.Width / 2 + (_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)

                                        ' The maximum equivalent length item shows no allowed
                                        ' value.
                                        If item.ItemType <> DocumentObjects.TubingLengthCheckItemKeys.最大配管相当長 Then
                                            text = item.MaxValue.ToString(strAllowFormat)
                                            _textSize = g.MeasureString(text, _normalFont)
                                            g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Right - _textSize.Width - _normalFontWidth / 3 + (_normalFontWidth * 1 / 4), _currentY + _normalFontMarginTop) 'Right
                                        End If
                                    End If
                                End If

                                ' An error puts "*" at the column's left edge. The floor area item
                                ' is skipped when it has no input, because "No input" already
                                ' fills its cell.
                                If item.IsError Then
                                    If item.ItemType = DocumentObjects.TubingLengthCheckItemKeys.室内最低床面積 AndAlso item.MaxValue = 0 Then
                                        'Nothing...
                                    Else
                                        text = "*"
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1 + bodyNoIndex).Left + _normalFontWidth / 5, _currentY + _normalFontMarginTop)
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                        systemNoStart += 1
                    Next
                    systemNoStart = sysIndex
                End If
                ' One row per item type, advanced outside the drawing guard so measuring counts
                ' it.
                _currentY += _normalFontHeight
            Next

            ' This table has no footer, so the underline is the bottom of the last item row.
            _currentTableUnderLine = _currentY
            If Not getBlockSize Then
                ' The first system column's divider runs from the top line. Columns 2 to 4 start
                ' one row down, below the merged header that spans all four.
                g.DrawLine(_linePen, columns(TubingLengthColumns._1).Left, _currentTableTopLine, columns(TubingLengthColumns._1).Left, _currentTableUnderLine)
                For bodyNoIndex As Integer = 0 To 2
                    g.DrawLine(_linePen, columns(TubingLengthColumns._2 + bodyNoIndex).Left, _currentTableTopLine + _normalFontHeight, columns(TubingLengthColumns._2 + bodyNoIndex).Left, _currentTableUnderLine)
                Next
                g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
            End If
            _currentY = _currentTableUnderLine
            ' Moves on to the first system of the next block.
            systemNoStart += 4
        Next

        g = Nothing

        Dim getTableUnderLine As Single = _currentTableUnderLine

        ' Puts back the saved cursor fields so a measuring call leaves the page position
        ' unchanged.
        If getBlockSize Then
            _currentY = startY
            _currentTableTopLine = startTopLine
            _currentTableUnderLine = tableUnderLine
        End If

        Return getTableUnderLine
    End Function
End Class

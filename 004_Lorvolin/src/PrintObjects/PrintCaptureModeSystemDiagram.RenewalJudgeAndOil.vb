' Draws up to three ruled tables on a print page: per-system pipe-size error counts and added
' refrigerator-oil amounts for tubing systems in リニューアル mode, and added compressor-oil amounts for
' systems in the PAC_2WAY_MS3 outdoor group. Each function lays out one label column and four
' value columns across _infoArea and walks _usedTubingSystems by position, four columns per row,
' for _rowCount rows. Each table row is two font lines tall. Each function advances the shared
' _currentY, _currentTableTopLine and _currentTableUnderLine fields, so a caller can stack tables
' one after another. Called with getBlockSize True, a function draws nothing, computes where the
' table would end, and then restores those three fields.
Imports System.Math
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule

Namespace PrintObjects
Partial Public Class PrintCaptureModeSystemDiagram
    Inherits PrintDocumentBase
#Region "Fields"

#End Region

#Region "Renewalテーブル"
    ''' <summary>
    ''' 管パワーリニューアル用情報テーブル出力
    ''' </summary>
    ''' <param name="getBlockSize">ブロックサイズの取得のみ</param>
    Private Function SetRenewalSizeJudgeResult(e As System.Drawing.Printing.PrintPageEventArgs, Optional getBlockSize As Boolean = False) As Single

        'リニューアル対象台数を取得
        Dim renewalTubeCount As Integer = 0
        ' Counts the used systems in リニューアル mode. The count only decides whether the table is
        ' printed at all.
        For Each tubinSystem In _usedTubingSystems
            If tubinSystem.Value.OperationMode = OperationModeKeys.リニューアル Then
                renewalTubeCount = renewalTubeCount + 1
            End If
        Next
        If renewalTubeCount = 0 Then
            ' With no renewal system, 0 is returned instead of a Y position, and the layout fields
            ' are left as they were.
            Return 0
        End If

        'UX1600の考え方を追加
        Dim is1600 As Boolean = False
        ' In 国内 mode, is1600 records whether any used system, renewal or not, has
        ' IsUXEquipment1600. When it is set, each row starts where the previous row's column walk
        ' actually stopped, rather than four entries later.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each tubingSystem In _usedTubingSystems
                If tubingSystem.Value.IsUXEquipment1600 Then
                    is1600 = True
                    Exit For
                End If
            Next
        End If

        'もとに戻す情報を保存しておく
        Dim preCurrentY As Single = _currentY
        ' These three layout fields are captured so a getBlockSize call can put them back after
        ' measuring.
        Dim preCurrentTableBoderLine As Single = _currentTableUnderLine
        Dim preCurrentTableTopLine As Single = _currentTableTopLine

        With e.Graphics

            Dim message As String = ""

            '---横の見出し
            Dim columnsArray As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)

            ' The label column takes 36% of the area and each of the four value columns takes 16%,
            ' so together they fill the width exactly. For example, with Left 0 and Width 500, the
            ' value columns start at 180, 260, 340 and 420.
            Dim lastColumnInfo As ColumnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36)
            columnsArray.Add(RenewalTubeColumnsHeader.液管サイズ, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            ' Later lookups compute keys as RenewalTubeColumnsHeader._1 plus 0 to 3. Those sums
            ' must land on the four keys added here, or columnsArray.Item throws.
            columnsArray.Add(RenewalTubeColumnsHeader._1, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._2, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._3, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._4, lastColumnInfo)

            Dim usedTubeIdx As Integer = 0

            Dim equipment1600 As Boolean = False
            ' Leaves a half-line gap between whatever was printed above and the table's first row.
            _currentTableUnderLine += _normalFontHeight / 2

            '行でループ
            For lineno As Integer = 1 To _rowCount
                '次の列のためにもとに戻しておく
                Dim pretmpUsedTubingSystems As Integer = usedTubeIdx
                usedTubeIdx = pretmpUsedTubingSystems

                ' Each row begins at the previous row's bottom line and is two font lines tall.
                ' The first line holds the system labels and the second holds the values.
                _currentTableTopLine = _currentTableUnderLine
                ' The pairing flag is snapshotted here so the value pass below can replay exactly
                ' the same ①/② toggling that the label pass performs.
                Dim pre1600 As Boolean = equipment1600
                Dim first1600 As Integer = 0

                If Not getBlockSize Then
                    message = "配管サイズ"
                    _textSize = .MeasureString(message, _normalFont)
                    ' The label column's two text lines go at the top margin and one font height
                    ' lower, each centred horizontally in the column.
                    .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                    message = "許容範囲外配管数"
                    _textSize = .MeasureString(message, _normalFont)
                    .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight)

                    For colunmnIdx As Integer = 0 To 3
                        ' Once the index runs past the last used system, the remaining columns of
                        ' the row stay empty. The grid lines are still drawn.
                        If usedTubeIdx > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        ' Systems are taken by position from the Values of _usedTubingSystems, so
                        ' the column order follows that collection's ordering.
                        Dim tubeSystem As TubingSystem = _usedTubingSystems.Values(usedTubeIdx)

                        If tubeSystem.OperationMode = OperationModeKeys.リニューアル Then
                            ' The label is the system's 1-based position in its owner collection,
                            ' padded to two digits. Index 0 gives "[01]" and index 11 gives
                            ' "[12]".
                            message = "[" + (tubeSystem.OwnerCollection.IndexOf(tubeSystem) + 1).ToString("00") + "]"
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If tubeSystem.IsUXEquipment1600 Then
                                    ' In 国内 mode, a system flagged IsUXEquipment1600 fills two
                                    ' adjacent columns. The first column gets ① and sets the flag,
                                    ' which stops the index from advancing, so the next column
                                    ' shows the same system with ② and clears the flag.
                                    If equipment1600 = False Then
                                        message = message + "①"
                                        equipment1600 = True
                                    Else
                                        message = message + "②"
                                        equipment1600 = False
                                    End If
                                End If
                            End If

                            _textSize = .MeasureString(message, _normalFont)
                            .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader._1 + colunmnIdx).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                        Else
                            ' A non-renewal system gets no label, but it still uses up its column.
                            ' If it is flagged IsUXEquipment1600, it still toggles the pairing
                            ' flag, so it leaves two blank columns and keeps the pairing in step.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If tubeSystem.IsUXEquipment1600 Then
                                    If equipment1600 = False Then
                                        equipment1600 = True
                                    Else
                                        If equipment1600 = True Then
                                            equipment1600 = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' 国内 mode advances only when no pair is half-finished, while 海外版 mode
                        ' always moves to the next system. For any other mode value the index
                        ' stays where it is.
                        Select Case _root.ApplicationMode

                            Case Root.ApplicationModeKeys.国内
                                If equipment1600 = False Then
                                    usedTubeIdx += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                usedTubeIdx += 1
                        End Select

                    Next


                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If is1600 Then
                            ' In 国内 mode with a 1600 unit present, the index reached after four
                            ' columns is kept, because it can be less than four entries further
                            ' on. The pairing flag is then reset for the value pass.
                            first1600 = usedTubeIdx
                        End If
                        equipment1600 = pre1600
                    End If

                    ' Rewinds to the row's first system so the value pass visits the same entries
                    ' as the label pass.
                    usedTubeIdx = pretmpUsedTubingSystems

                    ' The first line divides the label line from the value line across the four
                    ' value columns only. The second line closes the row across the full width.
                    .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)

                End If

                _currentY = _currentTableTopLine

                ' The row's bottom line is set the same way whether drawing or only measuring.
                ' Because of this, the measured height always matches the drawn height.
                _currentTableUnderLine = _currentY + _normalFontHeight * 2

                If Not getBlockSize Then

                    .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    For idx1 As Integer = 0 To 3
                        ' Vertical rules are drawn at the left edge of each of the four value
                        ' columns, running the full two-line height of the row.
                        .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader._1 + idx1).Left, _currentTableTopLine, columnsArray.Item(RenewalTubeColumnsHeader._1 + idx1).Left, _currentTableUnderLine)
                    Next

                    .DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)
                    .DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 2, _infoArea.Right, _currentY + _normalFontHeight * 2)

                    For idx As Integer = 0 To 3
                        If usedTubeIdx > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim tubeSystem As TubingSystem = _usedTubingSystems.Values(usedTubeIdx)

                        Dim columnPos As Single = columnsArray.Item(RenewalTubeColumnsHeader._1 + idx).Right - columnsArray.Item(RenewalTubeColumnsHeader._1).Width / 3 + _normalFontWidth / 2

                        ' A value is drawn only for systems whose OutdoorUnitDivision is set.
                        ' Systems without one leave the pairing flag unchanged in this pass.
                        If tubeSystem.OutdoorUnitDivision IsNot Nothing Then
                            If tubeSystem.OperationMode = OperationModeKeys.リニューアル Then
                                Dim tmpY = _currentY
                                Dim tmpX = columnPos

                                ' The default error count comes from the fixed range table for the
                                ' whole system. It is replaced below for IsUXEquipment1600
                                ' systems.
                                Dim errorCount As Integer = FixedDatas.TubingSizePossibleRange.GetPipeErrorCounts(tubeSystem)

                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    If tubeSystem.IsUXEquipment1600 Then
                                        ' TubeJudgement is called before either
                                        ' Eq1600TubingSizeErrorCount is read. The first column of
                                        ' the pair shows count 1 and the second shows count 2.
                                        tubeSystem.TubeJudgement()

                                        If equipment1600 = False Then
                                            errorCount = tubeSystem.Eq1600TubingSizeErrorCount1
                                            equipment1600 = True
                                        Else
                                            errorCount = tubeSystem.Eq1600TubingSizeErrorCount2
                                            equipment1600 = False
                                        End If
                                    End If
                                End If

                                message = errorCount.ToString

                                _textSize = .MeasureString(message, _normalFont)
                                ' The count is centred in its column on the second text line of
                                ' the row.
                                tmpY = _currentY + _normalFontHeight + _normalFontMarginTop

                                tmpX = columnsArray.Item(RenewalTubeColumnsHeader._1 + idx).Center - _textSize.Width / 2
                                .DrawString(message, _normalFont, Brushes.Black, tmpX, tmpY)

                            Else
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    If tubeSystem.IsUXEquipment1600 Then
                                        '1台目
                                        If equipment1600 = False Then
                                            equipment1600 = True
                                        Else
                                            If equipment1600 = True Then
                                                equipment1600 = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        Select Case _root.ApplicationMode

                            Case Root.ApplicationModeKeys.国内
                                If equipment1600 = False Then
                                    usedTubeIdx += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                usedTubeIdx += 1
                        End Select

                    Next

                    usedTubeIdx = pretmpUsedTubingSystems

                    ' The outer rectangle spans the row from its top line to its bottom line,
                    ' which also draws the row's left, right and bottom edges.
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                End If
                _currentY = _currentTableUnderLine
                ' By default the next row starts four systems later. In 国内 mode with a 1600 unit,
                ' it starts at first1600 instead. For example, systems A, B (flagged) and C fill
                ' the columns A, B①, B② and C, so the next row starts at index 3 rather than 4.
                ' When only measuring, first1600 stays 0, but the index has no effect on the
                ' returned height.
                usedTubeIdx += 4
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If is1600 Then
                        usedTubeIdx = first1600
                    End If
                End If

            Next
        End With
        Dim tmpReturnValue As Single
        ' The returned value is the bottom line of the last row. For example, starting at 100 with
        ' a font height of 10 and two rows: 100 + 5 = 105, then 125, then 145.
        tmpReturnValue = _currentTableUnderLine

        ' When measuring, the shared layout fields are restored, so only the returned height
        ' reflects the table. When drawing, the fields stay advanced past the table.
        If getBlockSize = True Then
            _currentY = preCurrentY
            _currentTableTopLine = preCurrentTableTopLine
            _currentTableUnderLine = preCurrentTableBoderLine
        End If
        Return tmpReturnValue


    End Function

    Private Function SetRenewalOilAddVolumes(e As System.Drawing.Printing.PrintPageEventArgs, Optional getBlockSize As Boolean = False) As Single

        '台数を取得
        Dim renewalTubeCount As Integer = 0
        ' Same renewal count as the pipe-size table. With no renewal system, the function returns
        ' 0 without changing any layout field.
        For Each tubinSystem In _usedTubingSystems
            If tubinSystem.Value.OperationMode = OperationModeKeys.リニューアル Then
                renewalTubeCount = renewalTubeCount + 1
            End If
        Next
        If renewalTubeCount = 0 Then
            Return 0
        End If

        Dim is1600 As Boolean = False
        ' In 国内 mode, is1600 is set if any used system has IsUXEquipment1600. It decides whether
        ' rows follow the real column walk rather than a fixed step of four.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each tubingSystem In _usedTubingSystems
                If tubingSystem.Value.IsUXEquipment1600 Then
                    is1600 = True
                    Exit For
                End If
            Next
        End If

        ' Saved so a getBlockSize call can restore the layout fields after measuring.
        Dim preCurrentY As Single = _currentY
        Dim preCurrentTableBoderLine As Single = _currentTableUnderLine
        Dim preCurrentTableTopLine As Single = _currentTableTopLine

        With e.Graphics


            Dim message As String = ""

            '---横の見出し
            Dim columnsArray As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)

            Dim lastColumnInfo As ColumnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36)
            columnsArray.Add(RenewalTubeColumnsHeader.液管サイズ, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._1, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._2, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._3, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._4, lastColumnInfo)

            Dim usedTubeIdx As Integer = 0

            Dim equipment1600 As Boolean = False
            ' Half-line gap above the table, matching the pipe-size table.
            _currentTableUnderLine += _normalFontHeight / 2

            For lineno As Integer = 1 To _rowCount
                Dim pretmpUsedTubingSystems As Integer = usedTubeIdx
                usedTubeIdx = pretmpUsedTubingSystems
                _currentTableTopLine = _currentTableUnderLine
                ' The pairing flag is snapshotted so the value pass repeats the label pass's ①/②
                ' sequence.
                Dim pre1600 As Boolean = equipment1600

                Dim up1600 As Integer = 0

                If Not getBlockSize Then
                    message = "冷凍機油"
                    _textSize = .MeasureString(message, _normalFont)
                    .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                    message = "追加チャージ量 (cc)"
                    _textSize = .MeasureString(message, _normalFont)
                    .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight)

                    ' System labels and the middle divider lines are drawn only in 国内 mode. In 海外版
                    ' mode each row has just the two-line caption and the values.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                        For cnt1 As Integer = 0 To 3

                            If usedTubeIdx > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If

                            Dim tubeSystem As TubingSystem = _usedTubingSystems.Values(usedTubeIdx)

                            If tubeSystem.OperationMode = OperationModeKeys.リニューアル Then

                                ' The label is the 1-based position in the owner collection,
                                ' padded to two digits, followed by ① or ② for the two halves of a
                                ' 1600 unit.
                                message = "[" + (tubeSystem.OwnerCollection.IndexOf(tubeSystem) + 1).ToString("00") + "]"
                                If tubeSystem.IsUXEquipment1600 Then
                                    If equipment1600 = False Then
                                        message = message + "①"
                                        equipment1600 = True
                                    Else
                                        message = message + "②"
                                        equipment1600 = False
                                    End If
                                End If

                                _textSize = .MeasureString(message, _normalFont)
                                .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader._1 + cnt1).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                            ElseIf tubeSystem.IsUXEquipment1600 Then

                                '1台目
                                If equipment1600 = False Then
                                    ' A non-renewal 1600 unit shows no label, but it still flips
                                    ' the pairing flag, so its two blank columns stay aligned with
                                    ' the value pass.
                                    equipment1600 = True
                                Else
                                    If equipment1600 = True Then
                                        equipment1600 = False
                                    End If
                                End If

                            End If


                            ' This advance needs no mode check because the whole label pass runs
                            ' only in 国内 mode. A pending pair keeps the index on the same system.
                            If Not equipment1600 Then
                                usedTubeIdx += 1
                            End If

                        Next

                        If is1600 Then
                            ' The index after four columns becomes the next row's start when a
                            ' 1600 unit exists. The flag and index are then rewound for the value
                            ' pass.
                            up1600 = usedTubeIdx
                        End If
                        usedTubeIdx = pretmpUsedTubingSystems
                        equipment1600 = pre1600
                        .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                        .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                    End If
                End If

                _currentY = _currentTableTopLine

                _currentTableUnderLine = _currentY + _normalFontHeight * 2

                If Not getBlockSize Then
                    .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    For idx1 As Integer = 0 To 3
                        .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader._1 + idx1).Left, _currentTableTopLine, columnsArray.Item(RenewalTubeColumnsHeader._1 + idx1).Left, _currentTableUnderLine)
                    Next

                    ' Top edge of the row. The bottom edge comes from the rectangle drawn after
                    ' the values.
                    .DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

                    For idx As Integer = 0 To 3

                        If usedTubeIdx > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim tubeSystem As TubingSystem = _usedTubingSystems.Values(usedTubeIdx)
                        Dim columnPos As Single = columnsArray.Item(RenewalTubeColumnsHeader._1 + idx).Right - columnsArray.Item(RenewalTubeColumnsHeader._1).Width / 3 + _normalFontWidth / 2

                        If tubeSystem.OutdoorUnitDivision IsNot Nothing Then
                            If tubeSystem.OperationMode = OperationModeKeys.リニューアル Then

                                Dim tmpY = _currentY
                                Dim tmpX = columnPos
                                ' The quantity for the first half is fetched by default. For the
                                ' second column of a 1600 pair, it is replaced by the value
                                ' requested with argument 2.
                                Dim oilQuty As Double = FixedDatas.TubingSizePossibleRange.GetAddOilQuty(tubeSystem, 1)

                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                                    If tubeSystem.IsUXEquipment1600 Then
                                        If equipment1600 = False Then

                                            oilQuty = FixedDatas.TubingSizePossibleRange.GetAddOilQuty(tubeSystem, 1)
                                            equipment1600 = True
                                        Else
                                            oilQuty = FixedDatas.TubingSizePossibleRange.GetAddOilQuty(tubeSystem, 2)
                                            equipment1600 = False
                                        End If
                                    End If
                                End If

                                ' A zero quantity prints as "-". Otherwise "#0" rounds to a whole
                                ' number without grouping, so 125.6 prints as "126".
                                If oilQuty = 0 Then
                                    message = "-"
                                Else
                                    message = oilQuty.ToString("#0")
                                End If

                                _textSize = .MeasureString(message, _normalFont)
                                ' In 国内 mode the value sits on the second line, under the label.
                                ' In 海外版 mode there is no label line, so the value goes half a
                                ' line down, in the middle of the two-line cell.
                                Select Case _root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        tmpY = _currentY + _normalFontHeight + _normalFontMarginTop
                                    Case Root.ApplicationModeKeys.海外版
                                        tmpY = _currentY + _normalFontHeight / 2 + _normalFontMarginTop
                                End Select

                                tmpX = columnsArray.Item(RenewalTubeColumnsHeader._1 + idx).Center - _textSize.Width / 2
                                .DrawString(message, _normalFont, Brushes.Black, tmpX, tmpY)
                            Else
                                ' The same toggle as in the label pass, applied to non-renewal
                                ' 1600 units, so both passes pair the same columns.
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    If tubeSystem.IsUXEquipment1600 Then
                                        '1台目
                                        If equipment1600 = False Then
                                            equipment1600 = True
                                        Else
                                            If equipment1600 = True Then
                                                equipment1600 = False
                                            End If
                                        End If
                                    End If
                                End If


                            End If
                        End If

                        ' Same advancement rule as the label pass. In 海外版 mode each column simply
                        ' takes the next system.
                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If equipment1600 = False Then
                                    usedTubeIdx += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                usedTubeIdx += 1
                        End Select


                    Next
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If is1600 Then
                            ' up1600 is overwritten with the index the value pass reached, and
                            ' this value sets the next row's start. When only measuring it stays
                            ' 0, which does not affect the height.
                            up1600 = usedTubeIdx
                        End If
                    End If
                    usedTubeIdx = pretmpUsedTubingSystems

                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                End If
                _currentY = _currentTableUnderLine

                ' The default step is four systems per row. It is replaced by up1600 in 国内 mode
                ' when any 1600 unit is present.
                usedTubeIdx += 4
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If is1600 Then
                        usedTubeIdx = up1600
                    End If
                End If

            Next
        End With

        Dim tmpReturnValue As Single
        ' Returns the bottom line of the last row. In measuring mode the three layout fields are
        ' then restored.
        tmpReturnValue = _currentTableUnderLine
        If getBlockSize = True Then
            _currentY = preCurrentY
            _currentTableTopLine = preCurrentTableTopLine
            _currentTableUnderLine = preCurrentTableBoderLine
        End If
        Return tmpReturnValue
    End Function

#End Region

    ''' <summary>
    ''' 2way-MS3用（追加コンプレッサー）
    ''' </summary>
    Private Function SetMS3OilAddVolumes(e As System.Drawing.Printing.PrintPageEventArgs, Optional getBlockSize As Boolean = False) As Single

        ' Counts systems whose outdoor unit division belongs to the PAC_2WAY_MS3 group. Systems
        ' without a division are skipped before GroupKey is read.
        Dim countSystem As Integer = 0
        For Each s In _usedTubingSystems
            If s.Value.OutdoorUnitDivision IsNot Nothing Then
                If s.Value.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                    countSystem = countSystem + 1
                End If
            End If
        Next

        ' With no such system, the function returns 0 and leaves the layout fields unchanged.
        If countSystem = 0 Then
            '更新タイプ　大能力２WAY-MS3　無し
            Return 0
        End If

        ' Saved so measuring mode can restore the shared layout state.
        Dim preCurrentY As Single = _currentY
        Dim preCurrentTableBoderLine As Single = _currentTableUnderLine
        Dim preCurrentTableTopLine As Single = _currentTableTopLine

        With e.Graphics

            Dim message As String = ""

            '---横の見出し
            Dim columnsArray As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)

            Dim lastColumnInfo As ColumnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36)
            columnsArray.Add(RenewalTubeColumnsHeader.液管サイズ, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._1, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._2, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._3, lastColumnInfo)

            lastColumnInfo = New ColumnInfo(lastColumnInfo.Left + lastColumnInfo.Width, _infoArea.Width * 0.16)
            columnsArray.Add(RenewalTubeColumnsHeader._4, lastColumnInfo)

            Dim usedTubeIdx As Integer = 0

            ' Half-line gap above the first row, as in the renewal tables.
            _currentTableUnderLine += _normalFontHeight / 2

            ' Each row covers four consecutive entries of _usedTubingSystems. There is no pairing
            ' here, so each system takes exactly one column.
            For lineno As Integer = 1 To _rowCount
                Dim pretmpUsedTubingSystems As Integer = usedTubeIdx
                usedTubeIdx = pretmpUsedTubingSystems

                _currentTableTopLine = _currentTableUnderLine

                If Not getBlockSize Then
                    message = "Additional compressor"
                    _textSize = .MeasureString(message, _normalFont)
                    .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                    message = "oil charge amount (cc)"
                    _textSize = .MeasureString(message, _normalFont)
                    .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight)

                    For cnt As Integer = 0 To 3

                        If usedTubeIdx > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim tubeSystem As TubingSystem = _usedTubingSystems.Values(usedTubeIdx)

                        ' Only PAC_2WAY_MS3 systems get a label. Other systems still take up their
                        ' column and leave it blank.
                        If tubeSystem.OutdoorUnitDivision IsNot Nothing AndAlso tubeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                            message = "[" + (tubeSystem.OwnerCollection.IndexOf(tubeSystem) + 1).ToString("00") + "]"
                            _textSize = .MeasureString(message, _normalFont)
                            .DrawString(message, _normalFont, Brushes.Black, columnsArray.Item(RenewalTubeColumnsHeader._1 + cnt).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)
                        End If

                        ' The index always moves on one column at a time, regardless of
                        ' application mode.
                        usedTubeIdx += 1
                    Next

                    ' Rewinds so the value pass below reads the same four systems.
                    usedTubeIdx = pretmpUsedTubingSystems

                    ' The first line separates the label line from the value line over the value
                    ' columns. The second line closes the row across the full width.
                    .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                End If

                _currentY = _currentTableTopLine

                _currentTableUnderLine = _currentY + _normalFontHeight * 2

                If Not getBlockSize Then
                    ' Vertical rules are drawn at each value column's left edge for the full row
                    ' height.
                    .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, columnsArray.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    For idx1 As Integer = 0 To 3
                        .DrawLine(_linePen, columnsArray.Item(RenewalTubeColumnsHeader._1 + idx1).Left, _currentTableTopLine, columnsArray.Item(RenewalTubeColumnsHeader._1 + idx1).Left, _currentTableUnderLine)
                    Next

                    .DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)


                    For idx As Integer = 0 To 3

                        If usedTubeIdx > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim tubeSystem As TubingSystem = _usedTubingSystems.Values(usedTubeIdx)
                        Dim columnPos As Single = columnsArray.Item(RenewalTubeColumnsHeader._1 + idx).Right - columnsArray.Item(RenewalTubeColumnsHeader._1).Width / 3 + _normalFontWidth / 2

                        If tubeSystem.OutdoorUnitDivision IsNot Nothing Then
                            ' A value is printed only for PAC_2WAY_MS3 systems, in the same column
                            ' as their label.
                            If tubeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                                Dim tmpY = _currentY
                                Dim tmpX = columnPos

                                ' The quantity comes from the system itself, with argument 1,
                                ' rather than from the fixed range table used for renewal oil.
                                Dim oilQutyAc As Double = tubeSystem.GetAddOilQuty_MS3(tubeSystem, 1)

                                ' Zero prints as "-". Otherwise "#,0" rounds to a whole number
                                ' with group separators, so 1250 prints as "1,250" under a culture
                                ' that uses commas.
                                If oilQutyAc = 0 Then
                                    message = "-"
                                Else
                                    message = oilQutyAc.ToString("#,0")
                                End If

                                _textSize = .MeasureString(message, _normalFont)
                                tmpY = _currentY + _normalFontHeight + _normalFontMarginTop

                                tmpX = columnsArray.Item(RenewalTubeColumnsHeader._1 + idx).Center - _textSize.Width / 2

                                .DrawString(message, _normalFont, Brushes.Black, tmpX, tmpY)

                            End If
                        End If

                        usedTubeIdx += 1

                    Next

                    usedTubeIdx = pretmpUsedTubingSystems

                    ' The rectangle draws the row's outer border from its top line to its bottom
                    ' line.
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                End If

                _currentY = _currentTableUnderLine
                ' The next row starts exactly four systems later, because no column repeats a
                ' system.
                usedTubeIdx = usedTubeIdx + 4
            Next
        End With
        Dim tmpReturnValue As Single
        ' Returns the last row's bottom line. A getBlockSize call restores the saved layout fields
        ' before returning.
        tmpReturnValue = _currentTableUnderLine

        If getBlockSize = True Then
            _currentY = preCurrentY
            _currentTableTopLine = preCurrentTableTopLine
            _currentTableUnderLine = preCurrentTableBoderLine
        End If
        Return tmpReturnValue
    End Function

End Class
End Namespace

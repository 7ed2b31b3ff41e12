' Draws three two-line table bands on a printed system diagram page: pipe size judgement counts
' for renewal systems, additional compressor oil for MS3 systems, and additional oil for renewal
' systems. Each band puts up to four tubing systems per row beside a label column. Each method
' reads the shared layout cursor fields _currentY, _currentTableTopLine and
' _currentTableUnderLine, moves them row by row and returns the new bottom edge, so the caller
' must place the cursor before the call. Passing getBlockSize = True runs the same row arithmetic
' without drawing and then restores the three cursor fields, so a caller can learn a band's height
' before printing it. In domestic mode a UX 1600 tubing system spans two columns, marked ① and ②,
' and a toggling flag decides when the column cursor moves on to the next system.
Imports Lorvolin.FixedDataObjects

Namespace PrintObjects
Partial Public Class PrintSystemDiagram
    Inherits PrintDocumentBase

    ''' <summary>リニューアル機器 液管サイズ判定テーブル</summary>
    Private Function SetRenewalSizeJudgeResult(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

        '対象となる配管系統件数
        Dim useCount As Integer = 0
        ' The count is only tested against zero. When no system in _usedTubingSystems is in
        ' renewal mode, the method returns 0 without drawing or moving the cursor. Otherwise it
        ' returns the bottom line of the last row, whether that row was drawn or only measured.
        For Each kvp As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
            '稼働モードがリニューアルの場合
            If kvp.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                useCount += 1
            End If
        Next

        If useCount = 0 Then
            Return 0.0F

        End If

        ' firstFlg is set only in domestic mode, and only if some system is a UX 1600 unit. It
        ' makes each row start where the previous row actually stopped instead of at a fixed +4,
        ' because a two-column system leaves room for fewer than four systems in a row.
        Dim firstFlg As Boolean = False
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each kvp As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
                If kvp.Value.IsUXEquipment1600 Then
                    firstFlg = True
                    Exit For
                End If
            Next
        End If

        ' Saved so that a measure-only call (getBlockSize = True) can put the shared cursor back
        ' where it found it.
        Dim storeY As Single = _currentY
        Dim storeUnderLine As Single = _currentTableUnderLine
        Dim storeTopLine As Single = _currentTableTopLine
        With e.Graphics
            Dim printStr As String = ""
            '描く場所の情報保持
            Dim col As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)

            Dim current As ColumnInfo

            ' The label column takes 36% of the info area and each of the four value columns takes
            ' 16%, so together they fill it exactly. For example, a width of 500 gives 180 for the
            ' label and 80 per value column, with column _1 starting at Left + 180.
            current = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36F)
            col.Add(RenewalTubeColumnsHeader.液管サイズ, current)

            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._1, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._2, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._3, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._4, current)


            ' tbsysColIndex indexes _usedTubingSystems.Values for the current column. secondFlg is
            ' True after the first half (①) of a UX 1600 system has been placed and while its
            ' second half (②) is still due.
            Dim tbsysColIndex = 0 '単一配管系識別用
            Dim secondFlg As Boolean = False '２重系識別用

            ' Leaves half a line of space above the first row; each row is then two font heights
            ' tall. For example, with underline 100, font height 12 and two rows, the rows span
            ' 106–130 and 130–154, and 154 is returned.
            _currentTableUnderLine += _normalFontHeight / 2

            ' _rowCount is a shared field. Rows past the last system still get their labels and
            ' grid, but their value cells stay empty because of the index check below.
            For i As Integer = 1 To _rowCount
                ' Each row is walked twice, once for system numbers and once for values. The
                ' starting index and half flag are saved here and restored between the passes so
                ' that both passes land on the same systems.
                Dim storeColIndex = tbsysColIndex
                '現在の表の上罫線位置に下罫線を描画
                _currentTableTopLine = _currentTableUnderLine
                Dim storeSecondFlag = secondFlg

                ' Holds the index reached at the end of the header pass in domestic mode when a UX
                ' 1600 system exists. It becomes the next row's starting index in place of index +
                ' 4.
                Dim renewal3rdPipeCnt As Integer = 0

                If getBlockSize = False Then
                    '項目
                    printStr = "配管サイズ"
                    ' Each label line is centred horizontally in the label column, on the first
                    ' and second text lines of the row.
                    _textSize = .MeasureString(printStr, _normalFont)
                    .DrawString(printStr, _normalFont, Brushes.Black, _
                                col.Item(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                _currentTableTopLine + _normalFontMarginTop)

                    printStr = "許容範囲外配管数"
                    _textSize = .MeasureString(printStr, _normalFont)
                    .DrawString(printStr, _normalFont, Brushes.Black, _
                                col.Item(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                _currentTableTopLine + _normalFontHeight)

                    '値
                    For t As Integer = 0 To 3
                        ' Stops once the systems run out, leaving the remaining columns blank.
                        If tbsysColIndex > _usedTubingSystems.Count - 1 Then Exit For

                        ' A non-renewal system still takes a column. Its cell stays blank, but the
                        ' index moves past it as usual.
                        Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tbsysColIndex)
                        '稼働モード＝リニューアルの場合
                        If tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                            '配管系統No
                            printStr = "[" & (tubingSystem.OwnerCollection.IndexOf(tubingSystem) + 1).ToString("00") & "]"

                            ' The system number is its zero-based position in its owning
                            ' collection plus one, in two digits, so position 4 prints "[05]". In
                            ' domestic mode a UX 1600 system also gets ① in its first column and ②
                            ' in its second, and each one toggles secondFlg.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso tubingSystem.IsUXEquipment1600 Then
                                If secondFlg = False Then
                                    printStr = printStr & "①"
                                    secondFlg = True
                                Else
                                    printStr = printStr & "②"
                                    secondFlg = False
                                End If
                            End If

                            _textSize = .MeasureString(printStr, _normalFont)
                            .DrawString(printStr, _normalFont, Brushes.Black, _
                                    col.Item(RenewalTubeColumnsHeader._1 + t).Center - (_textSize.Width / 2), _
                                    _currentTableTopLine + _normalFontMarginTop)

                        Else
                            ' A non-renewal UX 1600 system must toggle the flag too, so that it
                            ' uses up two blank columns and the index stays in step with the
                            ' renewal case.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso tubingSystem.IsUXEquipment1600 Then
                                If secondFlg = False Then
                                    secondFlg = True
                                ElseIf secondFlg = True Then
                                    secondFlg = False
                                End If
                            End If
                        End If

                        ' In domestic mode the index stays on a UX 1600 system after its ① column,
                        ' so the next column shows its ②. The index only moves on once secondFlg
                        ' is back to False. Overseas mode moves one system per column.
                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If secondFlg = False Then
                                    tbsysColIndex += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                tbsysColIndex += 1
                        End Select
                    Next

                    ' Example in domestic mode with firstFlg set, and systems A, B (UX 1600), C,
                    ' D: the columns get A, B①, B② and C, and the index ends at 3, so the next row
                    ' starts at D, where a plain +4 would have skipped it. The flag is restored so
                    ' that the value pass repeats the same toggles.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If firstFlg Then
                            renewal3rdPipeCnt = tbsysColIndex
                        End If
                        secondFlg = storeSecondFlag
                    End If

                    ' Rewinds so that the value pass below walks the same systems as the header
                    ' pass.
                    tbsysColIndex = storeColIndex
                    '各項目ヘッダーの線
                    .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _
                                        _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    ' The previous line splits the system number line from the value line across
                    ' the value columns only. This one marks the bottom of the two-line row.
                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _
                                        _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                End If

                ' These cursor updates run whether or not anything is drawn, so a measured bottom
                ' line equals the drawn one.
                _currentY = _currentTableTopLine

                _currentTableUnderLine = _currentY + _normalFontHeight * 2

                If getBlockSize = False Then
                    Dim lcol As ColumnInfo = col.Item(RenewalTubeColumnsHeader.液管サイズ)
                    Dim ccol As ColumnInfo = col.Item(RenewalTubeColumnsHeader.液管サイズ)

                    '項目欄の列区切り線
                    .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, col.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    ' Draws the left border of each value column at full row height. The columns
                    ' are reached by adding tCnt to _1, which relies on _1 to _4 being consecutive
                    ' keys.
                    For tCnt = 0 To 3
                        .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader._1 + tCnt).Left, _currentTableTopLine, _
                                            col.Item(RenewalTubeColumnsHeader._1 + tCnt).Left, _currentTableUnderLine)
                    Next
                    '各項目 下罫線
                    .DrawLine(_linePen, _infoArea.Left, _currentY, _
                                        _infoArea.Right, _currentY)
                    .DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 2, _
                                        _infoArea.Right, _currentY + _normalFontHeight * 2)

                    '値
                    For t As Integer = 0 To 3
                        ' Same bound as in the header pass: columns after the last system stay
                        ' empty.
                        If tbsysColIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tbsysColIndex)
                        Dim tbSizeLeft As Single = col.Item(RenewalTubeColumnsHeader._1 + t).Right - _
                                                    (col.Item(RenewalTubeColumnsHeader._1).Width / 3) + _normalFontWidth / 2

                        ' A system with no OutdoorUnitDivision leaves its cell empty and does not
                        ' toggle secondFlg in this pass.
                        If tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                            '稼働モード＝リニューアルの場合
                            If tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                                'エラーカウント印字
                                Dim tbTop As Single = _currentY
                                Dim tbLeft As Single = tbSizeLeft

                                ' The default count comes from the fixed range table for the whole
                                ' system. For a domestic UX 1600 system, TubeJudgement() is called
                                ' first. The count is then read from Eq1600TubingSizeErrorCount1
                                ' for the ① column and from Eq1600TubingSizeErrorCount2 for the ②
                                ' column.
                                Dim errCnt As Integer = FixedDatas.TubingSizePossibleRange.GetPipeErrorCounts(tubingSystem)
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso tubingSystem.IsUXEquipment1600 Then
                                    tubingSystem.TubeJudgement()
                                    If secondFlg = False Then
                                        errCnt = tubingSystem.Eq1600TubingSizeErrorCount1
                                        secondFlg = True
                                    Else
                                        errCnt = tubingSystem.Eq1600TubingSizeErrorCount2
                                        secondFlg = False
                                    End If
                                End If

                                ' The count is centred in its column on the second text line,
                                ' under the system number printed by the header pass.
                                printStr = errCnt.ToString
                                _textSize = .MeasureString(printStr, _normalFont)
                                tbTop = _currentY + _normalFontHeight + _normalFontMarginTop
                                tbLeft = col.Item(RenewalTubeColumnsHeader._1 + t).Center - _textSize.Width / 2
                                .DrawString(printStr, _normalFont, Brushes.Black, tbLeft, tbTop)

                            Else
                                ' A non-renewal UX 1600 system toggles the flag here too, for the
                                ' same reason as in the header pass.
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso tubingSystem.IsUXEquipment1600 Then
                                    If secondFlg = False Then
                                        secondFlg = True
                                    ElseIf secondFlg = True Then
                                        secondFlg = False
                                    End If
                                End If
                            End If

                        End If

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If secondFlg = False Then
                                    tbsysColIndex += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                tbsysColIndex += 1
                        End Select

                    Next

                    ' Only the index is rewound after the value pass; secondFlg keeps its value
                    ' into the next row. So a UX 1600 system whose ① fell in the last column
                    ' continues with ② in the first column of the next row, where the header-pass
                    ' index (renewal3rdPipeCnt) also points.
                    tbsysColIndex = storeColIndex

                    '行区切り線の描画
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

                End If

                ' In overseas mode, and in domestic mode without a UX 1600 system, the next row
                ' starts four systems later.
                _currentY = _currentTableUnderLine
                tbsysColIndex += 4

                ' When a UX 1600 system exists, the index reached in the header pass replaces the
                ' +4. In measure-only mode that value stays 0, but no system is read when nothing
                ' is drawn.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If firstFlg Then
                        tbsysColIndex = renewal3rdPipeCnt
                    End If
                End If


            Next
        End With

        ' Captured before the cursor is restored, so a measure-only call still returns the
        ' computed bottom.
        Dim undeLine As Single = _currentTableUnderLine

        ' A measure-only call leaves the shared cursor exactly as it was before the call.
        If getBlockSize Then
            _currentY = storeY
            _currentTableTopLine = storeTopLine
            _currentTableUnderLine = storeUnderLine
        End If

        Return undeLine

    End Function


    'MS3用冷凍機追加チャージ量
    Private Function SetMS3OilAddVolumes(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

        ' Counts systems whose outdoor unit division group is PAC_2WAY_MS3 and returns 0 without
        ' drawing or moving the cursor when there are none. Here each system takes exactly one
        ' column with no half-splitting, so the index moves by one per column and by four per row.
        Dim useCount As Integer = 0
        For Each kvp As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
            If kvp.Value.OutdoorUnitDivision IsNot Nothing AndAlso kvp.Value.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                useCount += 1
            End If
        Next

        If useCount = 0 Then
            Return 0.0F
        End If

        ' Saved so that a measure-only call can restore the shared cursor.
        Dim storeY As Single = _currentY
        Dim storeUnderLine As Single = _currentTableUnderLine
        Dim storeTopLine As Single = _currentTableTopLine
        With e.Graphics
            Dim printStr As String = ""
            '描く場所の情報保持
            Dim col As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)

            Dim current As ColumnInfo
            ' Same 36% label and four 16% value columns as the renewal tables.
            current = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36F)
            col.Add(RenewalTubeColumnsHeader.液管サイズ, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._1, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._2, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._3, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._4, current)

            Dim tbsysColIndex = 0 '単一配管系識別用

            ' Half a line of space above the first row, as in the size judgement table.
            _currentTableUnderLine += _normalFontHeight / 2

            ' Example with six systems and _rowCount 2: row 1 shows indexes 0–3 and row 2 shows
            ' indexes 4–5, with its last two columns blank.
            For i As Integer = 1 To _rowCount
                Dim storeColIndex = tbsysColIndex

                '現在の表の上罫線位置に下罫線を描画
                _currentTableTopLine = _currentTableUnderLine

                If getBlockSize = False Then

                    '項目
                    printStr = "Additional compressor"
                    _textSize = .MeasureString(printStr, _normalFont)
                    .DrawString(printStr, _normalFont, Brushes.Black, _
                                col.Item(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                _currentTableTopLine + _normalFontMarginTop)

                    printStr = "oil charge amount (cc)"
                    _textSize = .MeasureString(printStr, _normalFont)
                    .DrawString(printStr, _normalFont, Brushes.Black, _
                                col.Item(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                _currentTableTopLine + _normalFontHeight)

                    '値
                    For t As Integer = 0 To 3
                        If tbsysColIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tbsysColIndex)
                        ' A non-MS3 system still takes a column but gets no number. MS3 systems
                        ' get their two-digit, one-based collection position in brackets.
                        If tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                            '配管系統No
                            printStr = "[" & (tubingSystem.OwnerCollection.IndexOf(tubingSystem) + 1).ToString("00") & "]"
                            _textSize = .MeasureString(printStr, _normalFont)
                            .DrawString(printStr, _normalFont, Brushes.Black, _
                                    col.Item(RenewalTubeColumnsHeader._1 + t).Center - (_textSize.Width / 2), _
                                    _currentTableTopLine + _normalFontMarginTop)
                        End If

                        ' Moves on by one system for every column, whatever kind of system it was.
                        tbsysColIndex += 1
                    Next

                    ' Rewinds so that the value pass reads the same four systems.
                    tbsysColIndex = storeColIndex

                    '各項目ヘッダーの線
                    .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _
                                        _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    ' Bottom rule of the two-line row; the line above it separates the number line
                    ' from the value line in the value columns.
                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _
                                        _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)

                End If

                ' Row geometry is updated in both modes so that a measured height matches a
                ' printed one.
                _currentY = _currentTableTopLine

                _currentTableUnderLine = _currentY + _normalFontHeight * 2

                If getBlockSize = False Then

                    Dim lcol As ColumnInfo = col.Item(RenewalTubeColumnsHeader.液管サイズ)
                    Dim ccol As ColumnInfo = col.Item(RenewalTubeColumnsHeader.液管サイズ)

                    '項目欄の列区切り線
                    .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, col.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    For tCnt = 0 To 3
                        .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader._1 + tCnt).Left, _currentTableTopLine, _
                                            col.Item(RenewalTubeColumnsHeader._1 + tCnt).Left, _currentTableUnderLine)
                    Next
                    '各項目 下罫線
                    .DrawLine(_linePen, _infoArea.Left, _currentY, _
                                        _infoArea.Right, _currentY)

                    '値
                    For t As Integer = 0 To 3
                        If tbsysColIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tbsysColIndex)
                        Dim tbSizeLeft As Single = col.Item(RenewalTubeColumnsHeader._1 + t).Right - _
                                                    (col.Item(RenewalTubeColumnsHeader._1).Width / 3) + _normalFontWidth / 2

                        If tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                            'チャージ量印字
                            Dim tbTop As Single = _currentY
                            Dim tbLeft As Single = tbSizeLeft

                            ' The amount comes from the system's own GetAddOilQuty_MS3 with
                            ' argument 1. Zero prints a dash. Other amounts are rounded to whole
                            ' units with the current culture's group separator, so 1234.6 prints
                            ' as "1,235".
                            Dim err As Double = tubingSystem.GetAddOilQuty_MS3(tubingSystem, 1)

                            printStr = If(err = 0.0, "-", err.ToString("#,0"))
                            _textSize = .MeasureString(printStr, _normalFont)
                            ' The value is centred on the second text line, under the system
                            ' number.
                            tbTop = _currentY + _normalFontHeight + _normalFontMarginTop
                            tbLeft = col.Item(RenewalTubeColumnsHeader._1 + t).Center - _textSize.Width / 2
                            .DrawString(printStr, _normalFont, Brushes.Black, tbLeft, tbTop)
                        End If

                        tbsysColIndex += 1

                    Next

                    ' Rewinds, then the row end adds four to reach the next row's first system.
                    tbsysColIndex = storeColIndex


                    '行区切り線の描画
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

                End If

                _currentY = _currentTableUnderLine
                tbsysColIndex += 4

            Next
        End With

        ' Captured before the cursor is restored so that measure-only calls return the computed
        ' bottom.
        Dim undeLine As Single = _currentTableUnderLine

        ' A measure-only call undoes its cursor movement.
        If getBlockSize Then
            _currentY = storeY
            _currentTableTopLine = storeTopLine
            _currentTableUnderLine = storeUnderLine
        End If

        Return undeLine

    End Function

    ''' <summary>
    ''' Prints the additional oil charge for each renewal-mode system. It uses the same row layout
    ''' and UX 1600 two-column stepping as the size judgement table and returns 0 when no system is
    ''' in renewal mode.
    ''' </summary>
    Private Function SetRenewalOilAddVolumes(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

        Dim useCount As Integer = 0
        For Each kvp As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
            If kvp.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                useCount += 1
            End If
        Next

        If useCount = 0 Then
            Return 0.0F
        End If

        ' firstFlg is only ever set in domestic mode, so in overseas mode every row starts four
        ' systems after the previous one.
        Dim firstFlg As Boolean = False
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each kvp As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
                If kvp.Value.IsUXEquipment1600 Then
                    firstFlg = True
                    Exit For
                End If
            Next
        End If

        ' Saved so that a measure-only call can restore the shared cursor.
        Dim storeY As Single = _currentY
        Dim storeUnderLine As Single = _currentTableUnderLine
        Dim storeTopLine As Single = _currentTableTopLine
        With e.Graphics
            Dim printStr As String = ""
            '描く場所の情報保持
            Dim col As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)

            Dim current As ColumnInfo
            ' Same 36% label and four 16% value columns as the other tables.
            current = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36F)
            col.Add(RenewalTubeColumnsHeader.液管サイズ, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._1, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._2, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._3, current)
            current = New ColumnInfo(current.Left + current.Width, _infoArea.Width * 0.16F)
            col.Add(RenewalTubeColumnsHeader._4, current)

            ' SecondFlg plays the same role as secondFlg in the size judgement table: True while a
            ' UX 1600 system's ② column is still due.
            Dim tbsysColIndex = 0 '単一配管系識別用
            Dim SecondFlg As Boolean = False '２重系識別用

            ' Half a line of space above the first row; each row below is two font heights tall.
            _currentTableUnderLine += _normalFontHeight / 2

            For i As Integer = 1 To _rowCount
                ' Saved so that the domestic header pass can be undone before the value pass walks
                ' the same systems.
                Dim storeColIndex = tbsysColIndex
                Dim storeSecondFlag = SecondFlg
                Dim renewal3rdPipeCnt As Integer = 0
                '現在の表の上罫線位置に下罫線を描画
                _currentTableTopLine = _currentTableUnderLine

                If getBlockSize = False Then

                    '項目
                    printStr = "冷凍機油"
                    _textSize = .MeasureString(printStr, _normalFont)
                    .DrawString(printStr, _normalFont, Brushes.Black, _
                                col.Item(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                _currentTableTopLine + _normalFontMarginTop)

                    printStr = "追加チャージ量 (cc)"
                    _textSize = .MeasureString(printStr, _normalFont)
                    .DrawString(printStr, _normalFont, Brushes.Black, _
                                col.Item(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                _currentTableTopLine + _normalFontHeight)

                    ' System numbers and the header rule lines are drawn only in domestic mode.
                    ' Overseas rows show just the labels and one centred value per column.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        '値
                        For t As Integer = 0 To 3
                            If tbsysColIndex > _usedTubingSystems.Count - 1 Then Exit For

                            Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tbsysColIndex)
                            '稼働モード＝リニューアルの場合
                            If tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                                '配管系統No
                                printStr = "[" & (tubingSystem.OwnerCollection.IndexOf(tubingSystem) + 1).ToString("00") & "]"

                                ' No mode check is needed here because this whole pass runs only
                                ' in domestic mode.
                                If tubingSystem.IsUXEquipment1600 Then
                                    If SecondFlg = False Then
                                        printStr = printStr & "①"
                                        SecondFlg = True
                                    Else
                                        printStr = printStr & "②"
                                        SecondFlg = False
                                    End If
                                End If

                                _textSize = .MeasureString(printStr, _normalFont)
                                .DrawString(printStr, _normalFont, Brushes.Black, _
                                        col.Item(RenewalTubeColumnsHeader._1 + t).Center - (_textSize.Width / 2), _
                                        _currentTableTopLine + _normalFontMarginTop)

                            Else
                                ' A non-renewal UX 1600 system still uses up two blank columns
                                ' through the toggle.
                                If tubingSystem.IsUXEquipment1600 Then
                                    If SecondFlg = False Then
                                        SecondFlg = True
                                    ElseIf SecondFlg = True Then
                                        SecondFlg = False
                                    End If
                                End If
                            End If
                            ' The index moves on only when no ② is pending, so a UX 1600 system
                            ' stays in place for its second column.
                            If SecondFlg = False Then
                                tbsysColIndex += 1
                            End If
                        Next
                        ' Records where the next row starts when two-column systems exist; the
                        ' value pass below recomputes it.
                        If firstFlg Then
                            renewal3rdPipeCnt = tbsysColIndex
                        End If
                        ' The index and flag are rewound so that the value pass reproduces the
                        ' same column-to-system mapping.
                        tbsysColIndex = storeColIndex
                        SecondFlg = storeSecondFlag
                        '各項目ヘッダーの線
                        .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _
                                            _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                        .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _
                                            _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                    End If
                End If

                ' Row geometry is updated in both modes so that a measured height matches a
                ' printed one.
                _currentY = _currentTableTopLine

                _currentTableUnderLine = _currentY + _normalFontHeight * 2

                If getBlockSize = False Then

                    Dim lcol As ColumnInfo = col.Item(RenewalTubeColumnsHeader.液管サイズ)
                    Dim ccol As ColumnInfo = col.Item(RenewalTubeColumnsHeader.液管サイズ)

                    '項目欄の列区切り線
                    .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, col.Item(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    ' Left borders of the four value columns, at full row height.
                    For tCnt = 0 To 3
                        .DrawLine(_linePen, col.Item(RenewalTubeColumnsHeader._1 + tCnt).Left, _currentTableTopLine, _
                                            col.Item(RenewalTubeColumnsHeader._1 + tCnt).Left, _currentTableUnderLine)
                    Next
                    '各項目 下罫線
                    .DrawLine(_linePen, _infoArea.Left, _currentY, _
                                        _infoArea.Right, _currentY)

                    '値
                    For t As Integer = 0 To 3
                        If tbsysColIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim tubingSystem As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tbsysColIndex)
                        Dim tbSizeLeft As Single = col.Item(RenewalTubeColumnsHeader._1 + t).Right - _
                                                    (col.Item(RenewalTubeColumnsHeader._1).Width / 3) + _normalFontWidth / 2

                        ' A system with no OutdoorUnitDivision leaves its cell empty and does not
                        ' toggle SecondFlg.
                        If tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                            '稼働モード＝リニューアルの場合
                            If tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                                'チャージ量印字
                                Dim tbTop As Single = _currentY
                                Dim tbLeft As Single = tbSizeLeft

                                ' The amount comes from GetAddOilQuty with argument 1. For a
                                ' domestic UX 1600 system the ① column asks for argument 1 and the
                                ' ② column for argument 2, so each half shows its own figure.
                                Dim err As Double = FixedDatas.TubingSizePossibleRange.GetAddOilQuty(tubingSystem, 1)
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso tubingSystem.IsUXEquipment1600 Then
                                    If SecondFlg = False Then
                                        err = FixedDatas.TubingSizePossibleRange.GetAddOilQuty(tubingSystem, 1)
                                        SecondFlg = True
                                    Else
                                        err = FixedDatas.TubingSizePossibleRange.GetAddOilQuty(tubingSystem, 2)
                                        SecondFlg = False
                                    End If
                                End If

                                ' Zero prints a dash. Other amounts are rounded to whole units
                                ' without group separators, so 1234.6 prints as "1235".
                                printStr = If(err = 0.0, "-", err.ToString("#0"))
                                _textSize = .MeasureString(printStr, _normalFont)


                                ' In domestic mode the value goes on the second line, under the
                                ' system number. Overseas rows have no number line, so the value
                                ' sits half a line down, roughly centred in the two-line row.
                                Select Case _root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        tbTop = _currentY + _normalFontHeight + _normalFontMarginTop
                                    Case Root.ApplicationModeKeys.海外版
                                        tbTop = _currentY + (_normalFontHeight / 2) + _normalFontMarginTop
                                End Select
                                tbLeft = col.Item(RenewalTubeColumnsHeader._1 + t).Center - _textSize.Width / 2

                                .DrawString(printStr, _normalFont, Brushes.Black, tbLeft, tbTop)

                            Else
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso tubingSystem.IsUXEquipment1600 Then
                                    If SecondFlg = False Then
                                        SecondFlg = True
                                    ElseIf SecondFlg = True Then
                                        SecondFlg = False
                                    End If
                                End If
                            End If
                        End If

                        ' Same stepping as the header pass: in domestic mode the index waits on a
                        ' UX 1600 system until its ② column is done, and in overseas mode it moves
                        ' one per column.
                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If SecondFlg = False Then
                                    tbsysColIndex += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                tbsysColIndex += 1
                        End Select

                    Next
                    ' Overwrites the header-pass value with the index reached after the value
                    ' pass. That is the start position used for the next row.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If firstFlg Then
                            renewal3rdPipeCnt = tbsysColIndex
                        End If
                    End If

                    ' Only the index is rewound; SecondFlg carries on so that a ② cut off at the
                    ' end of a row opens the next row.
                    tbsysColIndex = storeColIndex

                    '行区切り線の描画
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

                End If

                _currentY = _currentTableUnderLine

                ' By default the next row starts four systems on. In domestic mode with a UX 1600
                ' system it starts where this row stopped. In measure-only mode that stop is 0,
                ' but nothing reads the systems when nothing is drawn.
                tbsysColIndex = tbsysColIndex + 4
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If firstFlg Then
                        tbsysColIndex = renewal3rdPipeCnt
                    End If
                End If
            Next
        End With

        ' Captured before the cursor is restored so that the measured bottom is still returned.
        Dim undeLine As Single = _currentTableUnderLine

        ' A measure-only call puts the shared cursor back exactly as it found it.
        If getBlockSize Then
            _currentY = storeY
            _currentTableTopLine = storeTopLine
            _currentTableUnderLine = storeUnderLine
        End If

        Return undeLine

    End Function

End Class
End Namespace

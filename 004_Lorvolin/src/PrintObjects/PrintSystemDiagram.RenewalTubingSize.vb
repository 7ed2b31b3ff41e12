' Draws the renewal liquid-pipe table of the refrigerant piping diagram. It can also only measure
' the table: with getBlockSize it works out the table's bottom edge without drawing and then puts
' the layout fields back. Flags gathered from the renewal systems in _usedTubingSystems decide
' which pipe-size and per-metre-rate rows the table has. The table is laid out in blocks of up to
' four system columns. Each block walks the same systems several times (gathering lengths, header,
' footer totals), and a shared counter and UX1600 flag are reset to the block's start between
' walks. The method advances _currentY, _currentTableTopLine and _currentTableUnderLine for the
' next drawing step and returns the final bottom line.
Imports System.Drawing.Drawing2D
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    Partial Public Class PrintSystemDiagram
        Inherits PrintDocumentBase

#Region "冷媒配管系統図事項の表の描画"

        '２．全検割副管枝管の冷媒配管系統
        Private Function SetRenewalTubingSize(e As System.Drawing.Printing.PrintPageEventArgs, Optional getBlockSize As Boolean = False) As Single

            ' ＰＡＣ,ＧＨＰ-, KHPリニューアルの判定フラグ
            Dim pacRein As Boolean = False
            ' The three flags are exclusive per system but not across systems. A system counts as
            ' PAC by its energy type, else as the A1 multi renewal group by its group key, else as
            ' GHP. Any mix of them can be set at once, and each mix yields a different row set
            ' below.
            Dim ghpRein As Boolean = False
            Dim ghp_A1マルチ_リニューアル_Rein As Boolean = False

            '使用冷媒配管系統データのカウント
            Dim renewalSystemCount As Integer = 0

            ' Only renewal-mode systems set flags or are counted here; other systems still take a
            ' column slot later but get no figures.
            For Each tsEntry In _usedTubingSystems
                If tsEntry.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then

                    If tsEntry.Value.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.PAC Then
                        pacRein = True
                    ElseIf tsEntry.Value.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル Then
                        ghp_A1マルチ_リニューアル_Rein = True
                    Else
                        ghpRein = True
                    End If

                    renewalSystemCount += 1
                End If
            Next
            ' With no renewal system the method returns 0 before saving or changing any layout
            ' field, so both a measuring and a drawing call see a zero-height table and nothing is
            ' drawn.
            If renewalSystemCount = 0 Then
                Return 0 ' 冷媒配管系統データがない
            End If

            ' UX1600の判定フラグ
            Dim ux1600 As Boolean = False
            ' ux1600 is only set in domestic mode and checks every system, renewal or not, in the
            ' whole list. It later decides whether the next block's start comes from the header
            ' walk instead of a fixed step of four.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each tsEntry In _usedTubingSystems
                    If tsEntry.Value.IsUXEquipment1600 = True Then
                        ux1600 = True
                        Exit For
                    End If
                Next
            End If

            '総冷媒量の判定
            Dim IsDrawGrandTotalAddCharge As Boolean = False
            ' One renewal system asking for the grand total is enough to add the grand-total row
            ' to every block; systems that do not ask get "-" in that row.
            For Each tsEntry In _usedTubingSystems
                If tsEntry.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then

                    If tsEntry.Value.IsDrawGrandTotalAddCharge(tsEntry.Value) Then
                        IsDrawGrandTotalAddCharge = True
                        Exit For
                    End If
                End If
            Next

            'ブロックの場合、退避
            Dim _prevCurrentY As Single = _currentY
            ' These fields are written throughout the method and restored at the end only when
            ' getBlockSize is True, so a measuring call leaves the layout cursor where it was.
            Dim _prevTableUnderLine As Single = _currentTableUnderLine
            Dim _prevCurrentTableTopLine As Single = _currentTableTopLine

            '液管サイズの配列を作る
            Dim tubeSizes As Decimal() = {6.35D, 9.52D, 12.7D, 15.88D,
                                19.05D, 22.22D, 25.4D}
            ' tubeSizes and addGaz are paired by index: row i prints tubeSizes(i) with rate
            ' addGaz(i). The base table has seven sizes but six rates. Any renewal system sets at
            ' least one flag, so at least one branch below runs and makes the two arrays the same
            ' length.
            Dim addGaz As Decimal() = {0.026D, 0.056D, 0.128D, 0.185D, 0.259D, 0.366D}

            If ghpRein = True Then
                ' ReDim Preserve with the current Length as the new upper bound grows the array by
                ' one element, which is then filled at the new last index: six rates become seven,
                ' with 0.456 at the end.
                ReDim Preserve addGaz(addGaz.Length)
                addGaz(addGaz.Length - 1) = 0.456D 'GHP
            End If

            ' PAC appends 0.49 after any GHP rate. When both are present the rates number eight,
            ' so tubeSizes gets a second 25.4 entry to keep the arrays aligned. The last two rows
            ' are then 25.4 with 0.456 and 25.4 with 0.49.
            If pacRein Then
                ReDim Preserve addGaz(addGaz.Length)
                addGaz(addGaz.Length - 1) = 0.49D 'PAC


                If ghpRein = True Then
                    ReDim Preserve tubeSizes(tubeSizes.Length)
                    tubeSizes(tubeSizes.Length - 1) = 25.4D
                End If
            End If

            'GHPリニューアルUX
            If ghp_A1マルチ_リニューアル_Rein = True Then

                ' size1 holds the seven per-metre rates used for A1 multi renewal rows, one for
                ' each entry of the base tubeSizes.
                Dim size1 As Decimal() = {0.023D, 0.05D, 0.09D, 0.135D,
                                    0.195D, 0.28D, 0.355D}
                ' GHPのみでも混合の場合でも
                If ghpRein = False AndAlso pacRein = False Then
                    ' With only A1 systems, the six base rates are grown to seven and then all
                    ' overwritten by size1, so the table is the seven base sizes with the A1
                    ' rates.
                    ReDim Preserve addGaz(addGaz.Length)
                    For i As Integer = 0 To addGaz.Length - 1
                        addGaz(i) = size1(i)
                    Next
                ElseIf ghpRein OrElse pacRein = True Then

                    'SizeとAddGazと同じ長さの配列を用意
                    Dim addGazCopy(addGaz.Length - 1) As Decimal
                    ' Copies are needed because the ReDim below, without Preserve, discards the
                    ' arrays' contents.
                    Dim tubeSizesCopy(tubeSizes.Length - 1) As Decimal

                    'SizeとAddGazの配列を新配列にコピー
                    For i As Integer = 0 To addGaz.Length - 1
                        addGazCopy(i) = addGaz(i)
                    Next
                    For i As Integer = 0 To tubeSizes.Length - 1
                        tubeSizesCopy(i) = tubeSizes(i)
                    Next

                    '通常新全、GHP+PAC-UXマルチ
                    If ghpRein AndAlso pacRein <> False Then
                        '通常新全
                        ReDim addGaz((addGaz.Length * 2) - 2)
                        ' With both GHP and PAC the copies hold eight rows. The new upper bound
                        ' 2×8−2 gives 15 slots, one fewer than twice, because the last copied row
                        ' (25.4 at 0.49) gets no A1 partner.
                        ReDim tubeSizes((tubeSizes.Length * 2) - 2)
                    Else
                        ' With only one of GHP or PAC the copies hold seven rows, so the upper
                        ' bound 2×7−1 gives exactly 14 slots: each row plus its A1 partner.
                        ReDim addGaz((addGaz.Length * 2) - 1)
                        ReDim tubeSizes((tubeSizes.Length * 2) - 1)
                    End If

                    ' cnt is the write position in the rebuilt arrays. For GHP plus A1 the result
                    ' starts 6.35/0.026, 6.35/0.023, 9.52/0.056, 9.52/0.05 and ends 25.4/0.456,
                    ' 25.4/0.355.
                    Dim cnt As Integer = 0
                    For i As Integer = 0 To addGazCopy.Length - 1
                        addGaz(cnt) = addGazCopy(i)
                        tubeSizes(cnt) = tubeSizesCopy(i)
                        cnt += 1
                        'GHP-UX1600の小計なし行削除と通常

                        If Not (ghpRein AndAlso pacRein) OrElse Not i = addGazCopy.Length - 1 Then
                            ' The A1 row reuses the standard row's tube size, so both rows match
                            ' the same pipes by liquid size; the per-system row selection below
                            ' keeps a system from counting them twice. size1(i) is only read for i
                            ' up to 6, since the one case with an eighth copied row skips it.
                            addGaz(cnt) = size1(i)
                            tubeSizes(cnt) = tubeSizesCopy(i)
                            cnt += 1
                        End If
                    Next
                End If
            End If

            Dim g As Graphics = e.Graphics
            Dim caption As String = ""

            ' Column widths are fractions of _infoArea.Width that add up to 1.0: 0.18 for sizes,
            ' 0.18 for rates and 0.16 for each of the four system slots. Later code finds a slot's
            ' column with CType(2 + slot, RenewalTubeColumnsHeader), so the slot keys must follow
            ' the two fixed keys in the enum's numbering.
            Dim columnsInfo As New SortedList(Of RenewalTubeColumnsHeader, ColumnInfo)
            Dim ci = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.18!)
            columnsInfo.Add(RenewalTubeColumnsHeader.液管サイズ, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.18!)
            columnsInfo.Add(RenewalTubeColumnsHeader.追加冷媒量, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16!)
            columnsInfo.Add(RenewalTubeColumnsHeader._1, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16!)
            columnsInfo.Add(RenewalTubeColumnsHeader._2, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16!)
            columnsInfo.Add(RenewalTubeColumnsHeader._3, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16!)
            columnsInfo.Add(RenewalTubeColumnsHeader._4, ci)

            ' tubingSystemCounter is the position in _usedTubingSystems of the system in the
            ' current slot. ux1600bln tells whether that system's first half has already been
            ' used.
            Dim tubingSystemCounter As Integer = 0
            Dim ux1600bln As Boolean = False
            ' Half a text row of space is left above the first block only; later blocks start at
            ' the previous block's bottom line.
            _currentTableUnderLine += _normalFontHeight / 2.0!

            '一度列で作っておいてから、あとで行で書く
            For cntRowCount As Integer = 1 To _rowCount
                ' Each pass over _rowCount lays out one block of up to four system columns. The
                ' counter and flag are saved here because the gathering, header and footer walks
                ' each advance them over the same systems, and each walk must start from the
                ' block's first system.
                Dim tubingSystemCounter_prev1 = tubingSystemCounter
                Dim ux1600bln_prev As Boolean = ux1600bln

                ' These capture where the header walk stopped. When a UX1600 system fills two
                ' columns, that is where the next block has to begin.
                Dim nextBlockCounter As Integer = 0
                Dim nextBlockUx1600bln As Boolean = False

                ' Keyed by slot 0 to 3; each list holds one _RenTube per table row, in tubeSizes
                ' order. A slot whose system is not in renewal mode gets no key, which leaves its
                ' column empty in the row pass.
                Dim renewalTubesBySlot As New Dictionary(Of Integer, List(Of _RenTube))

                For k As Integer = 0 To 3
                    Dim slotTubes As New List(Of _RenTube)

                    ' Past the last system the remaining slots of the block stay empty; the header
                    ' and footer walks use the same end test.
                    If tubingSystemCounter > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If

                    ' Systems are addressed by position in _usedTubingSystems, not by key, so slot
                    ' order follows that collection's order.
                    Dim ts As TubingSystem = _usedTubingSystems.Values(tubingSystemCounter)

                    'リニューアル以外をとっぱらう
                    If ts.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then

                        For i As Integer = 0 To tubeSizes.Length - 1
                            'リニューアル機器の場合、一つの冷媒配管系統になる。
                            Dim newData As New _RenTube(tubeSizes(i), addGaz(i))

                            ' Only the domestic branch sums pipe lengths; no other mode has a
                            ' branch here, so nothing is added to newData in those modes.
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    Dim usingTubes As Tubes = ts.Tubes
                                    ' In domestic mode a UX1600 system fills two columns. Every
                                    ' row of the first visit reads Eq1600Tubes1 and every row of
                                    ' the second reads Eq1600Tubes2; the flag flips once per
                                    ' visit, after its rows. The counter advances only while the
                                    ' flag is clear, so both visits land on the same system.
                                    If ts.IsUXEquipment1600 Then
                                        If ux1600bln = False Then
                                            usingTubes = ts.Eq1600Tubes1
                                        ElseIf ux1600bln Then
                                            usingTubes = ts.Eq1600Tubes2
                                        End If
                                    End If

                                    ' f decides whether row i belongs to this system's kind.
                                    ' Without a mix of kinds every row is used. With a mix, a row
                                    ' is used only when its rate is one the system's kind adds to
                                    ' the table, so a 25.4 pipe is not counted under both the GHP
                                    ' and PAC rates.
                                    Dim f As Boolean = False
                                    'PACとGHPリニューアルの混在のパターン
                                    If pacRein = True And ghpRein = True And ghp_A1マルチ_リニューアル_Rein = False Then
                                        If ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
                                            ' Mixed GHP and PAC without A1: a GHP system skips the
                                            ' 0.49 row and a PAC system skips the 0.456 row, since
                                            ' both rows are 25.4.
                                            If addGaz(i) = 0.49D Then
                                                f = False
                                            Else
                                                f = True
                                            End If

                                        ElseIf ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.PAC Then
                                            If addGaz(i) = 0.456D Then
                                                f = False
                                            Else
                                                f = True
                                            End If
                                        End If
                                    ElseIf ghp_A1マルチ_リニューアル_Rein = True Then
                                        '新全と新Excellの混在、新Excell単体、新全のみ、GHPとの混在にも対応
                                        If pacRein OrElse ghpRein Then

                                            ' With A1 and other kinds present, rows are split by
                                            ' rate. A1 systems take only the seven size1 rates,
                                            ' GHP systems take the six base rates plus 0.456, and
                                            ' PAC systems take the six base rates plus 0.49. The
                                            ' lists share no value, so each row is counted by one
                                            ' kind only.
                                            If ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル Then
                                                Select Case addGaz(i)
                                                    Case 0.023D, 0.05D, 0.09D, 0.135D, 0.195D, 0.28D, 0.355D 'UX
                                                        f = True
                                                    Case Else
                                                        f = False
                                                End Select

                                            ElseIf ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then 'PACとGHPの混在時(GHPループ)
                                                Select Case addGaz(i)
                                                    Case 0.026D, 0.056D, 0.128D, 0.185D, 0.259D, 0.366D, 0.456D 'UX
                                                        f = True
                                                    Case Else
                                                        f = False
                                                End Select

                                            ElseIf ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.PAC Then 'PACとGHPの混在時(PACループ)
                                                Select Case addGaz(i)
                                                    Case 0.026D, 0.056D, 0.128D, 0.185D, 0.259D, 0.366D, 0.49D  'UX
                                                        f = True
                                                    Case Else
                                                        f = False
                                                End Select
                                            End If
                                        Else
                                            ' A1 systems alone: every row is an A1 row, so all
                                            ' rows are used.
                                            f = True
                                        End If

                                    Else
                                        'リニューアル機器の時、取り出した配管のみ選択する。

                                        f = True
                                    End If

                                    '取り出した配管のみにする
                                    If f Then
                                        ' A tube counts only when both renewal pipe strings are
                                        ' non-empty, its length is positive and its renewal liquid
                                        ' size equals the row's size. Each length is rounded to
                                        ' one decimal, half away from zero, before summing; for
                                        ' example 3.25 m and 4.14 m add as 3.3 + 4.1 = 7.4.
                                        For Each targetTube As Tube In usingTubes
                                            If targetTube.RenewalGazPipe.Length > 0 AndAlso targetTube.RenewalLiquidPipe.Length > 0 Then
                                                If targetTube.Length > 0.0# AndAlso newData.LiquidSize = CDbl(targetTube.RenewalLiquidPipe) Then
                                                    newData.Length += Math.Round(targetTube.Length, 1, MidpointRounding.AwayFromZero)
                                                End If
                                            End If
                                        Next
                                    End If

                            End Select
                            'Add TotalAddGaz
                            newData.TotalAddGaz = newData.AddGaz * newData.Length
                            ' Each entry is added at the same index as tubeSizes(i), so
                            ' renewalTubesBySlot(k)(i) later reads the row being printed. Its subtotal
                            ' is rate times summed length, e.g. 0.128 kg/m × 10.5 m = 1.344 kg.
                            slotTubes.Add(newData)
                        Next
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ts.IsUXEquipment1600 Then
                            ux1600bln = Not ux1600bln
                        End If
                    ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ts.IsUXEquipment1600 Then

                        ' Non-renewal UX1600 systems flip the flag as well, so they also take two
                        ' slots and keep this walk's slot assignment equal to the header and
                        ' footer walks.
                        If Not ux1600bln Then
                            ux1600bln = True
                        ElseIf ux1600bln Then
                            ux1600bln = False
                        End If

                    End If

                    ' Overseas mode has no UX1600 handling, so each slot there is exactly one
                    ' system.
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If Not ux1600bln Then
                                tubingSystemCounter += 1
                            End If

                        Case Root.ApplicationModeKeys.海外版
                            tubingSystemCounter += 1
                    End Select
                    If slotTubes.Count > 0 Then
                        If Not renewalTubesBySlot.ContainsKey(k) Then
                            renewalTubesBySlot.Add(k, slotTubes)
                        End If
                    End If
                Next
                ' Back to the block's first system so the header walk visits the same systems in
                ' the same slots; the flag is only restored in domestic mode, the only mode that
                ' changes it.
                tubingSystemCounter = tubingSystemCounter_prev1
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    ux1600bln = ux1600bln_prev
                End If

                'Prev When Beginning Next Block
                _currentTableTopLine = _currentTableUnderLine

                'Draw Header
                If getBlockSize = False Then
                    ' The header takes two text rows. Each fixed column has its name on the first
                    ' row and its unit on the second. The first row of the four slot columns
                    ' carries one caption centred across all of them, four times the _1 width,
                    ' since every slot is 0.16 wide.
                    caption = "液管サイズ"
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2.0!, _currentTableTopLine + _normalFontMarginTop)
                    caption = "(mmφ)"
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2.0!, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                    caption = "追加冷媒量"
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Center - _textSize.Width / 2.0!, _currentTableTopLine + _normalFontMarginTop)
                    caption = "(kg/ｍ)"
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Center - _textSize.Width / 2.0!, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                    caption = "数量(ｍ) ／ 小計(kg)"
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader._1).Left + (columnsInfo(RenewalTubeColumnsHeader._1).Width * 4.0! - _textSize.Width) / 2.0!, _currentTableTopLine + _normalFontMarginTop)

                    ' offset is the slot being labelled. A renewal slot shows the system's
                    ' one-based position in its owner collection as two digits, e.g. index 4 gives
                    ' "[05]". A UX1600 system gets "[05]①" on its first slot and "[05]②" on its
                    ' second.
                    Dim offset As Integer = 0
                    For i As Integer = 0 To 3

                        If tubingSystemCounter > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim ts As TubingSystem = _usedTubingSystems.Values(tubingSystemCounter)

                        If ts.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                            caption = "[" & (ts.OwnerCollection.IndexOf(ts) + 1).ToString("00") & "]"

                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If ts.IsUXEquipment1600 Then
                                    If ux1600bln = False Then
                                        caption = caption & "①"
                                        ux1600bln = True
                                    Else
                                        caption = caption & "②"
                                        ux1600bln = False
                                    End If
                                End If
                            End If

                            _textSize = g.MeasureString(caption, Me._normalFont)
                            g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(CType(2 + offset, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                        Else

                            ' A non-renewal slot is left blank but still flips the UX1600 flag,
                            ' matching the gathering walk so that both put each system in the same
                            ' slot.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If ts.IsUXEquipment1600 Then
                                    If ux1600bln = False Then
                                        ux1600bln = True
                                    ElseIf ux1600bln Then
                                        ux1600bln = False
                                    End If
                                End If
                            End If
                        End If

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If Not ux1600bln Then
                                    tubingSystemCounter += 1
                                End If

                            Case Root.ApplicationModeKeys.海外版
                                tubingSystemCounter += 1
                        End Select

                        offset += 1
                    Next
                    ' The position reached after four slots is recorded as the next block's start
                    ' when any UX1600 system exists, because a system filling two slots makes the
                    ' block cover fewer than four systems.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If ux1600 Then
                            nextBlockCounter = tubingSystemCounter
                            nextBlockUx1600bln = ux1600bln
                        End If
                        ux1600bln = ux1600bln_prev
                    End If
                    tubingSystemCounter = tubingSystemCounter_prev1

                    ' The first rule runs under the shared slot caption, across the slot columns
                    ' only; the second closes the header across the full width.
                    g.DrawLine(_linePen, columnsInfo(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2.0!, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2.0!)
                End If
                ' _currentY moves past the header even when only measuring, so measured and drawn
                ' heights agree; data rows start here.
                _currentY = _currentTableTopLine + _normalFontHeight * 2.0!

                If getBlockSize = False Then
                    ' Sizes print with two decimals and rates with three, e.g. 12.7 as "12.70" and
                    ' 0.05 as "0.050".
                    Dim sizeRowY As Single = _currentY
                    For i As Integer = 0 To tubeSizes.Length - 1
                        caption = tubeSizes(i).ToString("0.00")
                        _textSize = g.MeasureString(caption, Me._normalFont)
                        g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Center - _textSize.Width / 2.0!, sizeRowY + _normalFontMarginTop)

                        caption = addGaz(i).ToString("0.000")
                        _textSize = g.MeasureString(caption, Me._normalFont)
                        g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Center - _textSize.Width / 2.0!, sizeRowY + _normalFontMarginTop)
                        sizeRowY += _normalFontHeight
                    Next
                End If

                ' One row per tubeSizes entry. _currentY advances for every row in both modes,
                ' which gives the measuring call its height.
                For i As Integer = 0 To tubeSizes.Length - 1
                    If getBlockSize = False Then
                        Dim slot As Integer = 0
                        Do
                            If renewalTubesBySlot.ContainsKey(slot) Then
                                ' Every stored list was built with one entry per row, so index i
                                ' is always in range.
                                Dim newDataSet As _RenTube = renewalTubesBySlot(slot)(i)

                                ' The counter is at the block's first system here and this loop
                                ' does not advance it, so the test only stops drawing when the
                                ' block starts past the last system.
                                If tubingSystemCounter > _usedTubingSystems.Count - 1 Then
                                    Exit Do
                                End If

                                ' Each slot column is split at its middle. The length is
                                ' right-aligned a third of a character left of the centre, and the
                                ' subtotal a third of a character inside the right edge. A zero
                                ' value shows "-" centred in its half, a quarter of the column
                                ' width either side of the centre.
                                If newDataSet.Length > 0 Then
                                    caption = newDataSet.Length.ToString("0.0")
                                    _textSize = g.MeasureString(caption, Me._normalFont)
                                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(CType(2 + slot, RenewalTubeColumnsHeader)).Center - _textSize.Width - _normalFontWidth / 3.0!, _currentY + _normalFontMarginTop)
                                Else
                                    caption = "-"
                                    _textSize = g.MeasureString(caption, Me._normalFont)
                                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(CType(2 + slot, RenewalTubeColumnsHeader)).Center - columnsInfo(RenewalTubeColumnsHeader._1).Width / 4.0! - _normalFontWidth / 2.0!, _currentY + _normalFontMarginTop)
                                End If

                                If newDataSet.TotalAddGaz > 0 Then
                                    caption = newDataSet.TotalAddGaz.ToString("0.000")
                                    _textSize = g.MeasureString(caption, Me._normalFont)
                                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(CType(2 + slot, RenewalTubeColumnsHeader)).Right - _textSize.Width - _normalFontWidth / 3.0!, _currentY + _normalFontMarginTop)
                                Else
                                    caption = "-"
                                    _textSize = g.MeasureString(caption, Me._normalFont)
                                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(CType(2 + slot, RenewalTubeColumnsHeader)).Center + columnsInfo(RenewalTubeColumnsHeader._1).Width / 4.0! - _textSize.Width / 2.0!, _currentY + _normalFontMarginTop)
                                End If
                            End If
                            slot += 1
                        Loop While slot <= 3
                        tubingSystemCounter = tubingSystemCounter_prev1
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            ux1600bln = ux1600bln_prev
                        End If
                    End If
                    _currentY += _normalFontHeight
                Next

                ' The bottom line sits below the footer rows: six rows in domestic mode (the extra
                ' row holds the note that factory-filled refrigerant is excluded) and five
                ' overseas, plus one more for the grand-total row.
                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        _currentTableUnderLine = _currentY + _normalFontHeight * 6

                    Case Root.ApplicationModeKeys.海外版
                        _currentTableUnderLine = _currentY + _normalFontHeight * 5

                End Select

                If IsDrawGrandTotalAddCharge Then
                    _currentTableUnderLine += _normalFontHeight
                End If

                ' If any renewal system in the whole list, not only this block, has a
                ' SystemAddChargeList, the bottom is set to four rows below the data, replacing
                ' both heights chosen above. bln also turns on the system add-charge figure in the
                ' footer.
                Dim bln As Boolean = False
                For Each ts_2 As TubingSystem In _usedTubingSystems.Values
                    If ts_2.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル AndAlso (Not ts_2.OutdoorUnitDivision.SystemAddChargeList Is Nothing) Then
                        bln = True

                        _currentTableUnderLine = CSng(_currentY + _normalFontHeight * 4.0!)
                        Exit For
                    End If
                Next

                If getBlockSize = False Then
                    Dim x1 = columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left
                    Dim x2 = columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Right
                    Dim x3 = columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Right

                    ' The size and rate columns are ruled only down to the end of the data rows,
                    ' since their footer labels span both columns.
                    g.DrawLine(_linePen, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left, _currentTableTopLine, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left, _currentY)
                    g.DrawLine(_linePen, columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Left, _currentTableTopLine, columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Left, _currentY)

                    For i = 0 To 3
                        ' Slot 0's left rule starts at the table top; the others start one row
                        ' lower so the shared caption row stays unbroken. All four run to the
                        ' bottom line, while the length/subtotal divider is drawn through the data
                        ' rows only.
                        g.DrawLine(_linePen, columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Left, _currentTableTopLine + _normalFontHeight * CSng(If(i <> 0, 1, 0)), columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Left, _currentTableUnderLine)
                        g.DrawLine(_linePen, columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Left + columnsInfo(RenewalTubeColumnsHeader._1).Width / 2.0!, _currentTableTopLine + _normalFontHeight * 2.0!, columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Left + columnsInfo(RenewalTubeColumnsHeader._1).Width / 2.0!, _currentY)
                    Next
                    ' Footer rows start at _currentY. Rules are drawn at row offsets 0 to 4, and
                    ' at 6 only when there is a grand total. With no rule at 5, rows 4 and 5 form
                    ' one cell in domestic mode.
                    g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight, _infoArea.Right, _currentY + _normalFontHeight)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 2.0!, _infoArea.Right, _currentY + _normalFontHeight * 2.0!)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 3.0!, _infoArea.Right, _currentY + _normalFontHeight * 3.0!)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 4.0!, _infoArea.Right, _currentY + _normalFontHeight * 4.0!)
                    If IsDrawGrandTotalAddCharge Then
                        g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 6.0!, _infoArea.Right, _currentY + _normalFontHeight * 6.0!)
                    End If

                    ' Footer labels come from the text manager under the diagram resource with the
                    ' offsets shown. They are centred across the combined width of the size and
                    ' rate columns, one per row for offsets 0 to 4.
                    caption = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontMarginTop)
                    caption = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontHeight + _normalFontMarginTop)
                    caption = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontHeight * 2.0! + _normalFontMarginTop)
                    caption = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontHeight * 3.0! + _normalFontMarginTop)
                    caption = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    _textSize = g.MeasureString(caption, Me._normalFont)
                    g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontHeight * 4.0! + _normalFontMarginTop)

                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            caption = "（工場出荷時封入量は含まず）"
                            _textSize = g.MeasureString(caption, Me._normalFont)
                            g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontHeight * 5.0! + _normalFontMarginTop)

                    End Select

                    If IsDrawGrandTotalAddCharge Then
                        caption = "総冷媒量(kg)"
                        _textSize = g.MeasureString(caption, Me._normalFont)
                        g.DrawString(caption, _normalFont, Brushes.Black, columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Left + (columnsInfo(RenewalTubeColumnsHeader.液管サイズ).Width + columnsInfo(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2.0!, _currentY + _normalFontHeight * 6.0! + _normalFontMarginTop)
                    End If

                    ' The footer walk repeats the slot assignment a third time to place each
                    ' system's charge figures in its column.
                    For i As Integer = 0 To 3
                        If tubingSystemCounter > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim t As TubingSystem = _usedTubingSystems.Values(tubingSystemCounter)
                        ' r_right is the edge used to right-align numbers: a third of a slot width
                        ' in from the column's right side, moved half a character outward.
                        Dim r_right As Single = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Right - columnsInfo(RenewalTubeColumnsHeader._1).Width / 3.0! + _normalFontWidth / 2.0!

                        If Not t.OutdoorUnitDivision Is Nothing AndAlso t.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                            Dim _y As Single = _currentY
                            Dim _x As Single = r_right
                            ' Row 0 shows the pipe charge: AdditionalChargeAmount, or for a
                            ' domestic UX1600 system the amount for its first or second half
                            ' according to the flag, the same split used for the tube sets.
                            Dim addChargeValue As Double = t.AdditionalChargeAmount

                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso t.IsUXEquipment1600 Then
                                If ux1600bln Then
                                    addChargeValue = t.Eq1600AdditionalChargeAmount(2)
                                Else
                                    addChargeValue = t.Eq1600AdditionalChargeAmount(1)
                                End If
                            End If

                            ' A zero amount shows "-" centred; any other value, negative included,
                            ' is formatted with three decimals and right-aligned.
                            If addChargeValue = 0.0# Then
                                caption = "-"
                            Else
                                caption = addChargeValue.ToString("#0.000")
                            End If

                            Dim infulatedRefrigerantWeight As Double = 0.0#
                            Dim additionalRefrigerantAmount As Double = 0

                            ' Row 1's outdoor-unit figure has two rules. With a valid chargeless
                            ' refrigerant and more than one indoor unit, the twin value is used
                            ' for two units and the over-triple value for more; it is scaled by
                            ' 1/1000 and negated so it lowers the total, e.g. 1500 becomes −1.500.
                            ' Otherwise the outdoor unit's own additional amount is used when
                            ' positive, else the initial charge amount.
                            If t.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant AndAlso t.IndoorUnits.Count > 1 Then
                                additionalRefrigerantAmount = 0.0#
                                Select Case t.IndoorUnits.Count
                                    Case 1
                                        additionalRefrigerantAmount = t.OutdoorUnits.Typical.Master.ChargelessRefrigerantSingle
                                    Case 2
                                        additionalRefrigerantAmount = t.OutdoorUnits.Typical.Master.ChargelessRefrigerantTwin
                                    Case Else
                                        additionalRefrigerantAmount = t.OutdoorUnits.Typical.Master.ChargelessRefrigerantOverTriple
                                End Select
                                additionalRefrigerantAmount /= 1000
                                additionalRefrigerantAmount *= -1
                            Else
                                Dim addRefAmountOfODU As Double = t.AdditionalRefrigerantAmountOfOutdoorUnit
                                If addRefAmountOfODU > 0 Then
                                    additionalRefrigerantAmount = addRefAmountOfODU
                                Else
                                    ' イニシャルチャージ
                                    additionalRefrigerantAmount = t.InitialChargeAmount
                                End If
                            End If

                            ' Row 2's indoor-unit figure is set only in domestic mode and only for
                            ' the listed groups. It is the total cooling capacity of all indoor
                            ' units times 0.1, plus 0.3, halved for a UX1600 system because each
                            ' half gets its own column, and rounded to two decimals. Capacity 28.0
                            ' gives 3.1, or 1.55 for UX1600. Other groups leave it 0.
                            Dim addAirConRefAmountOfIndoorUnit As Double = 0
                            Select Case t.OutdoorUnitDivision.GroupKey

                                ' 業務用ニューマルチ'' 業務用ニューマルチ '' K5マルチ '' K4シリーズ基本タイプ '' K4シリーズ設備用
                                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用
                                    Dim totalCapacity As Decimal
                                    For Each unit As IndoorUnit In t.IndoorUnits
                                        totalCapacity += unit.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
                                    Next
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                        Dim divisor As Integer = 1
                                        If t.IsUXEquipment1600 Then
                                            divisor = 2
                                        End If
                                        addAirConRefAmountOfIndoorUnit = Math.Round(((0.1 * CType(totalCapacity, Double)) + 0.3) / divisor, 2)
                                    End If

                                ' エアコン用ビルマルチニュー
                                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル

                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                        Dim totalCapacity As Decimal
                                        For Each unit As IndoorUnit In t.IndoorUnits
                                            totalCapacity += unit.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
                                        Next
                                        Dim divisor As Integer = 1
                                        If t.IsUXEquipment1600 Then
                                            divisor = 2
                                        End If
                                        addAirConRefAmountOfIndoorUnit = Math.Round(((0.1 * CType(totalCapacity, Double)) + 0.3) / divisor, 2)
                                    End If

                                ' GHP
                                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
                                    '何もしない
                                    addAirConRefAmountOfIndoorUnit = 0

                            End Select

                            ' Row 3 takes the ice thermal storage amount only when positive; zero
                            ' or negative values leave it at 0.
                            Dim iceThermalAddChargeAmount As Double = 0

                            Dim iceThermalAmount As Double = t.AdditionalRefrigerantAmountOfIceThermalStorageUnit
                            If iceThermalAmount > 0.0# Then
                                iceThermalAddChargeAmount = iceThermalAmount
                            End If

                            ' This sum of the outdoor-unit, indoor-unit and ice-storage figures
                            ' feeds the total and grand-total rows.
                            infulatedRefrigerantWeight = additionalRefrigerantAmount + addAirConRefAmountOfIndoorUnit + iceThermalAddChargeAmount

                            _textSize = g.MeasureString(caption, Me._normalFont)
                            _y = _currentY + _normalFontMarginTop

                            If caption = "-" Then
                                _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                            Else
                                _x = r_right - _textSize.Width
                            End If

                            g.DrawString(caption, _normalFont, Brushes.Black, _x, _y)

                            Dim infulatedCaption As String = "-"
                            ' Zero tests use the value rounded to three decimals, so a figure that
                            ' would print as 0.000 shows "-" instead; a negative chargeless figure
                            ' still prints.
                            If Math.Round(additionalRefrigerantAmount, 3, MidpointRounding.AwayFromZero) <> 0.0# Then
                                infulatedCaption = additionalRefrigerantAmount.ToString("#0.000")
                            End If
                            _textSize = g.MeasureString(infulatedCaption, Me._normalFont)
                            _y = _currentY + _normalFontHeight + _normalFontMarginTop
                            If infulatedCaption = "-" Then
                                _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                            Else
                                _x = r_right - _textSize.Width
                            End If
                            g.DrawString(infulatedCaption, _normalFont, Brushes.Black, _x, _y)

                            Dim infulatedCaption2 As String = "-"
                            If Math.Round(addAirConRefAmountOfIndoorUnit, 3, MidpointRounding.AwayFromZero) <> 0.0# Then
                                infulatedCaption2 = addAirConRefAmountOfIndoorUnit.ToString("#0.000")
                            End If
                            _textSize = g.MeasureString(infulatedCaption2, Me._normalFont)
                            _y = _currentY + _normalFontHeight * 2.0! + _normalFontMarginTop
                            If infulatedCaption2 = "-" Then
                                _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                            Else
                                _x = r_right - _textSize.Width
                            End If
                            g.DrawString(infulatedCaption2, _normalFont, Brushes.Black, _x, _y)

                            Dim infulatedCaption3 As String = "-"
                            If Math.Round(iceThermalAddChargeAmount, 3, MidpointRounding.AwayFromZero) <> 0.0# Then
                                infulatedCaption3 = iceThermalAddChargeAmount.ToString("#0.000")
                            End If
                            _textSize = g.MeasureString(infulatedCaption3, Me._normalFont)

                            _y = _currentY + _normalFontHeight * 3.0! + _normalFontMarginTop
                            If infulatedCaption3 = "-" Then
                                _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                            Else
                                _x = r_right - _textSize.Width
                            End If
                            g.DrawString(infulatedCaption3, _normalFont, Brushes.Black, _x, _y)

                            Dim systemAddChargeKG As Decimal = 0

                            ' The system add-charge figure is a Decimal; only positive values
                            ' print, and it is written on row 2.
                            If bln Then
                                '系統添加冷媒量(kg)
                                systemAddChargeKG = t.GetSystemRefrigerantAddCharge

                                Dim systemAddChargeKG_Caption As String = "-"

                                If systemAddChargeKG > Decimal.Zero Then
                                    systemAddChargeKG_Caption = systemAddChargeKG.ToString("#0.000")
                                End If
                                _textSize = g.MeasureString(systemAddChargeKG_Caption, Me._normalFont)
                                _y = _currentY + _normalFontHeight * 2.0! + _normalFontMarginTop

                                If systemAddChargeKG_Caption = "-" Then
                                    _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                                Else
                                    _x = r_right - _textSize.Width
                                End If
                                g.DrawString(systemAddChargeKG_Caption, _normalFont, Brushes.Black, _x, _y)
                            End If

                            ' Total = pipe charge + summed figures + system add charge. A nonzero
                            ' sum prints with three decimals. A zero sum prints "0.000" when the
                            ' pipe charge is zero and "-" otherwise, e.g. a pipe charge of 1.5
                            ' cancelled by a chargeless figure of −1.5.
                            Dim total As String = "-"
                            If addChargeValue + infulatedRefrigerantWeight + systemAddChargeKG <> 0 Then
                                Dim dblTotal As Double = addChargeValue + infulatedRefrigerantWeight + systemAddChargeKG
                                total = dblTotal.ToString("#0.000")
                            ElseIf addChargeValue = 0.0# Then
                                Dim sTotal As String = 0.ToString("#0.000")
                                total = sTotal
                            End If
                            _textSize = g.MeasureString(total, Me._normalFont)
                            ' Domestic totals sit at 4.5 rows, centred in the merged cell of rows
                            ' 4 and 5; overseas totals sit on row 4.
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    _y = CSng(_currentY + _normalFontHeight * 4.5 + _normalFontMarginTop)

                                Case Root.ApplicationModeKeys.海外版
                                    _y = _currentY + _normalFontHeight * 4.0! + _normalFontMarginTop

                            End Select

                            If total = "-" Then
                                _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                            Else
                                _x = r_right - _textSize.Width
                            End If
                            g.DrawString(total, _normalFont, Brushes.Black, _x, _y)

                            ' The grand total adds TotalInitialCharge to the same sum, with the
                            ' same zero handling. It is filled only for systems whose own check
                            ' returns True and goes on row 6.
                            If IsDrawGrandTotalAddCharge Then
                                Dim grandTotalAddChargeFigure As String = "-"

                                If t.IsDrawGrandTotalAddCharge(t) Then
                                    If addChargeValue + infulatedRefrigerantWeight + systemAddChargeKG + t.TotalInitialCharge <> 0 Then
                                        Dim dblTotal As Double = addChargeValue + infulatedRefrigerantWeight + systemAddChargeKG + t.TotalInitialCharge
                                        grandTotalAddChargeFigure = dblTotal.ToString("#0.000")
                                    ElseIf addChargeValue = 0.0# Then
                                        Dim sTotal As String = 0.ToString("#0.000")
                                        grandTotalAddChargeFigure = sTotal
                                    End If
                                End If

                                _textSize = g.MeasureString(grandTotalAddChargeFigure, Me._normalFont)
                                _y = _currentY + _normalFontHeight * 6.0! + _normalFontMarginTop
                                If grandTotalAddChargeFigure = "-" Then
                                    _x = columnsInfo(CType(2 + i, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2.0!
                                Else
                                    _x = r_right - _textSize.Width
                                End If
                                g.DrawString(grandTotalAddChargeFigure, _normalFont, Brushes.Black, _x, _y)
                            End If
                        End If

                        ' The same flag flip and counter step as the earlier walks, for renewal
                        ' and non-renewal systems alike, so each column shows the system the
                        ' header labelled.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso t.IsUXEquipment1600 Then
                            If ux1600bln = False Then
                                ux1600bln = True
                            Else
                                ux1600bln = False
                            End If
                        End If

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If Not ux1600bln Then
                                    tubingSystemCounter += 1
                                End If

                            Case Root.ApplicationModeKeys.海外版
                                tubingSystemCounter += 1
                        End Select
                    Next

                    ' Restored again so the block-advance step below starts from the block's first
                    ' system and flag.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ux1600bln = ux1600bln_prev
                    End If
                    tubingSystemCounter = tubingSystemCounter_prev1

                    ' The outer border runs from the block's top line to its bottom line.
                    g.DrawRectangle(Me._linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                End If

                'Prev When Beginning Next Block
                _currentY = _currentTableUnderLine
                ' Without UX1600 systems each slot is one system, so four slots move the counter
                ' by four. With any UX1600 system, the position and flag recorded by the header
                ' walk replace that step, so the second half of a split system can open the next
                ' block.
                tubingSystemCounter += 4
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If ux1600 Then
                        tubingSystemCounter = nextBlockCounter
                        ux1600bln = nextBlockUx1600bln
                    End If
                End If

            Next
            ' Only clears the local variable; the Graphics object itself is not disposed here.
            g = Nothing

            ' The return value is the bottom line of the last block. With getBlockSize the three
            ' layout fields are then restored, so a caller can measure the table first and call
            ' again to draw it.
            Dim returnValue As Single = _currentTableUnderLine

            If getBlockSize Then
                _currentY = _prevCurrentY
                _currentTableTopLine = _prevCurrentTableTopLine
                _currentTableUnderLine = _prevTableUnderLine
            End If

            Return returnValue
        End Function

#End Region

    End Class
End Namespace

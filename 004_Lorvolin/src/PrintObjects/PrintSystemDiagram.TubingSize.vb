' Draws the tubing-size and additional-refrigerant table of the system diagram on a print page, in
' blocks of four equipment columns; with getBlockSize set it only measures how tall those blocks
' would be. For each of _rowCount blocks, it walks _usedTubingSystems from a shared index. It
' first collects the balance-pipe sizes and distinct tube masters in use, then draws a two-row
' header, one row per size and a summary of at least six rows. A system flagged IsUXEquipment1600
' fills two adjacent columns, tracked by a toggling flag, so each pass saves, advances and rewinds
' the index and flag in the same way. The method moves the shared _currentY, _currentTableTopLine
' and _currentTableUnderLine fields and restores them only when measuring.
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects.JudgmentObjects
Imports C1.C1Excel
Imports Talvato.CalculationObjects.Retentions
Namespace PrintObjects
Partial Public Class PrintSystemDiagram
    Inherits PrintDocumentBase
#Region "配管サイズ"
    ''' <summary>
    ''' 配管サイズ
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="getBlockSize">ブロックサイズ取得判定</param>
    ''' <returns>配管サイズ高さ</returns>
    ''' <remarks></remarks>
    Public Overridable Function SetTubingSize(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
        'リニューアル判定
        If _root.RenewalSupported Then
            ' Counts renewal-mode systems. When RenewalSupported is on and every used system is in
            ' renewal mode, nothing is drawn or measured; an empty collection also takes this
            ' path, because 0 equals 0.
            Dim renewalCount As Integer = 0
            For Each eq As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
                If eq.Value.OperationMode = OperationModeKeys.リニューアル Then
                    renewalCount += 1
                End If
            Next

            If renewalCount = _usedTubingSystems.Count Then
                ' Exit Function leaves the return value at its default of 0 and does not touch any
                ' Y field, so the caller gets a zero height.
                Exit Function
            End If
        End If

        ' True when any system is a two-column 1600 unit. Only then are the block-end positions
        ' recorded and used to start the next block; otherwise one column always holds exactly one
        ' system.
        Dim isExistEq1600 As Boolean = False
        For Each eq As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
            If eq.Value.IsUXEquipment1600 Then
                isExistEq1600 = True
                Exit For
            End If
        Next

        '地中熱観測装置接続、非接続機器混在判定
        Dim ExistGrandTotalAddCharge As Boolean = False
        ' If any non-renewal system wants a grand-total line, every block's summary gets one extra
        ' row and separator, so all columns keep the same layout.
        For Each eq As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
            If eq.Value.OperationMode <> OperationModeKeys.リニューアル AndAlso eq.Value.IsDrawGrandTotalAddCharge(eq.Value) Then
                ExistGrandTotalAddCharge = True
                Exit For
            End If
        Next

        '開始Y座標設定
        Dim backup_currentY As Single = _currentY
        ' These three fields are restored at the end only when getBlockSize is True, so a
        ' measuring call leaves the page position as it found it.
        Dim backup_currentTableUnderLine As Single = _currentTableUnderLine
        Dim backup_currentTableTopLine As Single = _currentTableTopLine

        Dim g As System.Drawing.Graphics = e.Graphics
        Dim valStr As String = ""

        'ブロックサイズ用
        Dim usedTubingCollection As New SortedList(Of Integer, FixedTube)
        ' usedTubingCollection holds the block's distinct tube masters keyed by Master.Key, so
        ' their rows come out in key order. usedTubingStrList holds the distinct balance-pipe
        ' sizes, and each becomes one "BT" row.
        Dim usedTubingStrList As New List(Of String)

        'エクセル用列情報
        Dim usedTubingCols As New SortedList(Of TubingSizeColumnsHeader, ColumnInfo)

        '**************************************************
        '* 罫線情報設定
        '**************************************************
        'タイトルオフセット設定
        Dim columnInfo As ColumnInfo

        ' Column widths are fractions of _infoArea.Width that sum to 1.0 (0.10 + 0.26 + 4 × 0.16),
        ' each starting at the previous column's right edge. For a width of 1000, the symbol
        ' column spans 0–100, the size column 100–360 and the equipment columns 360–520, 520–680,
        ' 680–840 and 840–1000, measured from the left edge.
        columnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.1!)
        usedTubingCols.Add(TubingSizeColumnsHeader.記号, columnInfo)
        columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.26!)
        usedTubingCols.Add(TubingSizeColumnsHeader.配管サイズ, columnInfo)
        columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16!)
        ' Equipment columns are later looked up as CType(2 + eqCount, TubingSizeColumnsHeader), so
        ' _1 to _4 must have the underlying values 2 to 5. Every block has exactly four such
        ' columns, however many systems remain.
        usedTubingCols.Add(TubingSizeColumnsHeader._1, columnInfo)
        columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16!)
        usedTubingCols.Add(TubingSizeColumnsHeader._2, columnInfo)
        columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16!)
        usedTubingCols.Add(TubingSizeColumnsHeader._3, columnInfo)
        columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16!)
        usedTubingCols.Add(TubingSizeColumnsHeader._4, columnInfo)

        '使用冷媒配管全てのサイズ取得（ブロック、エクセル共通）
        Dim tubeIdx As Integer = 0

        'デュアル判定用
        Dim isUxEquipment1600 As Boolean = False

        ' Leaves half a row of space above the first block; each later block starts directly at
        ' the previous block's bottom line.
        _currentTableUnderLine += _normalFontHeight / 2

        ' Each iteration is one block of up to four equipment columns. tubeIdx and
        ' isUxEquipment1600 mark where the block starts. Every inner pass walks forward from there
        ' with the same advance rule and is rewound afterwards, so the header, each size row and
        ' the summary all line up column by column.
        For idx As Integer = 1 To _rowCount
            '前回サイズのリセット（ブロック、エクセル共通）
            Dim backuptubeIdx As Integer = tubeIdx
            Dim backup_isUxEquipment1600 As Boolean = isUxEquipment1600

            'デュアルユニット判定用変数
            Dim joinedOutdoorUnitIdx1600 As Integer = 0
            ' Holds where the walk ends after this block's four columns. When a 1600 unit is
            ' present, this position starts the next block instead of the fixed +4 step, because
            ' such a unit can be split: its first half in column 4 and its second half opening the
            ' next block.
            Dim joinedIsUxEquipment1600 As Boolean = False

            '**************************************************
            '* ブロックサイズ取得
            '**************************************************
            usedTubingStrList.Clear()

            ' Collects balance-pipe sizes of non-renewal, non-1600 systems that have an outdoor
            ' unit set. The advance rule is written differently from the later loops but walks the
            ' same way. For systems A (normal), B (1600) and C, the four columns read A, B, B, C.
            For joinedOutdoorUnitNo As Integer = 0 To 3
                ' Past the end of the list the remaining columns are simply empty; this loop keeps
                ' iterating but does nothing.
                If tubeIdx <= _usedTubingSystems.Count - 1 Then
                    Dim TubingSys As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tubeIdx)
                    If TubingSys.OperationMode <> OperationModeKeys.リニューアル Then
                        ' A size already in the list is not added again, so columns sharing one
                        ' balance-pipe size produce a single BT row.
                        If TubingSys.IsUXEquipment1600 = False AndAlso Not (TubingSys.SetOutdoorUnit Is Nothing) AndAlso Not (usedTubingStrList.Contains(TubingSys.OutdoorUnitDivision.BalancePipeSize)) Then
                            usedTubingStrList.Add(TubingSys.OutdoorUnitDivision.BalancePipeSize)
                        End If
                    End If
                    ' A 1600 system is visited twice: tubeIdx steps only on the second visit, when
                    ' the flag is already True, and the flag toggles on each visit.
                    If TubingSys.IsUXEquipment1600 = False OrElse isUxEquipment1600 Then
                        tubeIdx += 1
                    End If
                    If TubingSys.IsUXEquipment1600 Then
                        isUxEquipment1600 = Not isUxEquipment1600
                    End If
                End If
            Next
            ' Rewinds to the block start so the next pass sees the same columns.
            tubeIdx = backuptubeIdx
            isUxEquipment1600 = backup_isUxEquipment1600

            '----------------------------------------------
            '使用冷媒配管全てのサイズ取得（ブロック、エクセル共通）
            usedTubingCollection.Clear()
            ' Gathers the tube masters used by each column. Tubes without a master are ignored,
            ' and a master already present is not added again.
            For eqCount As Integer = 0 To 3
                If Not (tubeIdx <= _usedTubingSystems.Count - 1) Then Exit For
                Dim TubingSys As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tubeIdx)
                If TubingSys.OperationMode <> OperationModeKeys.リニューアル Then

                    Dim targetTubes As DocumentObjects.Tubes = TubingSys.Tubes
                    ' A 1600 system contributes Eq1600Tubes1 on its first column and Eq1600Tubes2
                    ' on its second; any other system contributes its whole Tubes collection.
                    If TubingSys.IsUXEquipment1600 = True Then
                        If isUxEquipment1600 = False Then
                            targetTubes = TubingSys.Eq1600Tubes1
                            isUxEquipment1600 = True
                        ElseIf isUxEquipment1600 = True Then
                            targetTubes = TubingSys.Eq1600Tubes2
                            isUxEquipment1600 = False
                        End If
                    End If

                    For Each tube As DocumentObjects.Tube In targetTubes
                        If Not (tube.Master Is Nothing) AndAlso Not (usedTubingCollection.ContainsValue(tube.Master)) Then
                            usedTubingCollection.Add(tube.Master.Key, tube.Master)
                        End If
                    Next
                Else
                    '機器を飛ばす場合（ブロック、エクセル共通）
                    If TubingSys.IsUXEquipment1600 = True Then
                        ' Renewal systems contribute no rows but still toggle the 1600 flag, so
                        ' they keep occupying their one or two columns.
                        If isUxEquipment1600 = False Then
                            isUxEquipment1600 = True
                        ElseIf isUxEquipment1600 = True Then
                            isUxEquipment1600 = False
                        End If
                    End If
                End If

                ' tubeIdx moves on only when the flag is False, that is after a normal system or
                ' after the second half of a 1600 unit. Every column loop below ends with this
                ' same step.
                If isUxEquipment1600 = False Then
                    tubeIdx += 1
                End If
            Next
            '----------------------------------------------

            If isExistEq1600 Then
                ' Records the position reached after four columns, including the flag, for
                ' starting the next block.
                joinedOutdoorUnitIdx1600 = tubeIdx
                joinedIsUxEquipment1600 = isUxEquipment1600
            End If
            '使用後変数の戻し
            tubeIdx = backuptubeIdx
            isUxEquipment1600 = backup_isUxEquipment1600
            '----------------------------------------------

            '使用冷媒配管全てのサイズ取得終了

            'ブロックラインの高さをセット
            _currentTableTopLine = _currentTableUnderLine

            '**************************************************
            '* 記号・配管サイズタイトル部出力（ブロック・エクセル）
            '**************************************************
            'ブロックのみ文言出力
            If Not (getBlockSize) Then

                '記号
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 19)
                _textSize = g.MeasureString(valStr, _normalFont)
                ' The symbol heading is shifted half a row down so it sits centred across both
                ' header rows. The size heading is drawn as two texts, one in each header row.
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                '配管サイズ1 
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 13)
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                '配管サイズ2
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 14)
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                '配管サイズ設置
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 15)

                _textSize = g.MeasureString(valStr, _normalFont)
                ' Centres the heading over all four equipment columns together, using four times
                ' the first column's width because the four columns share one width.
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader._1).Left + (usedTubingCols(TubingSizeColumnsHeader._1).Width * 4 - _textSize.Width) / 2, _currentTableTopLine + _normalFontMarginTop)

                '配管項目設計
                For eqCount As Integer = 0 To 3
                    ' Labels each column in the second header row with "[", the system's 1-based
                    ' position in its owner collection padded to two digits, and "]". The two
                    ' halves of a 1600 unit get ① or ② appended, so a third system that is a 1600
                    ' unit yields "[03]①" and "[03]②" in adjacent columns.
                    If Not (tubeIdx <= _usedTubingSystems.Count - 1) Then Exit For
                    Dim TubingSys As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tubeIdx)
                    If TubingSys.OperationMode <> OperationModeKeys.リニューアル Then
                        valStr = "["
                        valStr &= (TubingSys.OwnerCollection.IndexOf(TubingSys) + 1).ToString("00")
                        valStr &= "]"
                        If TubingSys.IsUXEquipment1600 = True Then
                            If isUxEquipment1600 = False Then
                                valStr &= "①"
                                isUxEquipment1600 = True
                            Else
                                valStr &= "②"
                                isUxEquipment1600 = False
                            End If
                        End If

                        _textSize = g.MeasureString(valStr, _normalFont)
                        ' Renewal systems get no label but still keep their columns through the
                        ' same flag toggling and advance as the other passes.
                        g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                    Else
                        '機器を飛ばす場合
                        If TubingSys.IsUXEquipment1600 = True Then
                            If isUxEquipment1600 = False Then
                                isUxEquipment1600 = True
                            ElseIf isUxEquipment1600 = True Then
                                isUxEquipment1600 = False
                            End If
                        End If
                    End If

                    If isUxEquipment1600 = False Then
                        tubeIdx += 1
                    End If
                Next

                ' Records the same block-end position as the earlier pass. The flag is restored
                ' only inside this branch, because without any 1600 unit it is never toggled;
                ' tubeIdx is rewound in every case just below.
                If isExistEq1600 Then
                    joinedOutdoorUnitIdx1600 = tubeIdx
                    joinedIsUxEquipment1600 = isUxEquipment1600
                    isUxEquipment1600 = backup_isUxEquipment1600

                End If
                tubeIdx = backuptubeIdx
                'タイトル下線（左）
                g.DrawLine(_linePen, usedTubingCols(TubingSizeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + (_normalFontHeight * 2), _infoArea.Right, _currentTableTopLine + (_normalFontHeight * 2))
            End If
            ' Size rows start below the two header rows. _currentY advances one row per size row
            ' even when only measuring, so the returned height counts them.
            _currentY = _currentTableTopLine + _normalFontHeight * 2

            '**************************************************
            '* [パイピングサイズ]附加冷媒量の出力
            '**************************************************
            Dim addChargeArray As Double() = New Double(3) {}
            ' addChargeArray gathers, for each equipment column, the products of a row's length
            ' and its charge value; it starts at zero for every block.
            For i As Integer = 0 To 3
                addChargeArray(i) = 0
            Next

            '**************************************************
            'ブロックサイズ・エクセル共通
            '**************************************************
            For Each val As String In usedTubingStrList
                'ブロックのみ文言出力
                If Not (getBlockSize) Then

                    '記号
                    valStr = "BT"
                    ' One row per balance-pipe size, labelled "BT". The left half of each
                    ' equipment cell shows the summed length, and the right half always shows "-".
                    _textSize = g.MeasureString(valStr, _normalFont)
                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                    '配管1サイズ
                    valStr = val
                    _textSize = g.MeasureString(valStr, _normalFont)
                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                    '----------------------------------------------
                    '使用冷媒配管全てのサイズ取得（ブロック、エクセル共通）
                    For eqCount As Integer = 0 To 3
                        If Not (tubeIdx <= _usedTubingSystems.Count - 1) Then Exit For
                        Dim TubingSys As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tubeIdx)
                        ' A system without an outdoor-unit division ends this row's walk, leaving
                        ' its column and every later column of the block blank.
                        If TubingSys.OutdoorUnitDivision Is Nothing Then Exit For
                        If TubingSys.OperationMode <> OperationModeKeys.リニューアル Then

                            '附加冷媒計算
                            Dim AddChargeTotal As Double = 0
                            ' A 1600 unit only toggles the flag here, so both of its columns show
                            ' "-". Any other system adds the raw lengths of its tubes connected to
                            ' the outdoor unit, but only when its balance-pipe size equals this
                            ' row's size.
                            If TubingSys.IsUXEquipment1600 Then
                                If isUxEquipment1600 Then
                                    isUxEquipment1600 = False
                                Else
                                    isUxEquipment1600 = True
                                End If
                            Else
                                If TubingSys.OutdoorUnitDivision.BalancePipeSize = val Then
                                    For Each outdoorTube As Tube In TubingSys.Tubes
                                        If outdoorTube.IsConnectOutdoorUnit Then
                                            AddChargeTotal += outdoorTube.Length
                                        End If
                                    Next
                                End If
                            End If
                            ' The sum is rounded once, half away from zero, to one decimal; a
                            ' single tube of 3.25 shows as "3.3".
                            AddChargeTotal = System.Math.Round(AddChargeTotal, 1, MidpointRounding.AwayFromZero)
                            If AddChargeTotal > 0 Then
                                valStr = AddChargeTotal.ToString("0.0")
                                _textSize = g.MeasureString(valStr, _normalFont)
                                ' A length is right-aligned a third of a character left of the
                                ' cell centre, inside the left half. A zero total shows "-"
                                ' centred in the left half, at the centre minus a quarter of the
                                ' column width.
                                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)
                            Else
                                '空白セル用
                                valStr = "-"
                                _textSize = g.MeasureString(valStr, _normalFont)
                                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - usedTubingCols(TubingSizeColumnsHeader._1).Width / 4 - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                            End If

                            valStr = "-"
                            _textSize = g.MeasureString(valStr, _normalFont)
                            ' The centre plus a quarter of the column width is the middle of the
                            ' right half, where the mid-line drawn later splits each cell at its
                            ' centre.
                            g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center + usedTubingCols(TubingSizeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                        Else
                            '機器を飛ばす場合
                            If TubingSys.IsUXEquipment1600 = True Then
                                If isUxEquipment1600 = False Then
                                    isUxEquipment1600 = True
                                ElseIf isUxEquipment1600 = True Then
                                    isUxEquipment1600 = False
                                End If
                            End If
                        End If

                        'ダミーセルのスキップ処理
                        If isUxEquipment1600 = False Then
                            tubeIdx += 1
                        End If
                    Next
                    ' Rewinds after each row so the next row starts again at the block's first
                    ' column.
                    tubeIdx = backuptubeIdx
                    isUxEquipment1600 = backup_isUxEquipment1600
                    '----------------------------------------------


                End If
                _currentY += _normalFontHeight
            Next
            ' One row per distinct tube master, in key order, showing the master's text in the
            ' symbol column and its merged size text in the size column.
            For pipe As Integer = 0 To usedTubingCollection.Count - 1
                If Not (getBlockSize) Then

                    Dim tubingSysTube As FixedTube = usedTubingCollection.Values(pipe)

                    '記号
                    valStr = tubingSysTube.Text
                    _textSize = g.MeasureString(valStr, _normalFont)
                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                    '配管1サイズ
                    valStr = tubingSysTube.GetTubingSizeMergedText(" x ", False, False)
                    _textSize = g.MeasureString(valStr, _normalFont)
                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                    '----------------------------------------------
                    '使用冷媒配管全てのサイズ取得（ブロック、エクセル共通）
                    For eqCount As Integer = 0 To 3
                        If Not (tubeIdx <= _usedTubingSystems.Count - 1) Then Exit For
                        Dim TubingSys As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tubeIdx)
                        If TubingSys.OutdoorUnitDivision Is Nothing Then Exit For
                        If TubingSys.OperationMode <> OperationModeKeys.リニューアル Then

                            '冷媒不要のW1600A判定
                            Dim W1600Only2Pipeing As Boolean = False
                            Dim W1600limited2Combination As Boolean = False

                            ' Decides whether this row's charge shows the outdoor unit's fixed
                            ' AdditionalCharge instead of the tube's own value. This applies only
                            ' when the typical outdoor master reports IsValidChargelessRerigerant.
                            ' It then holds for one indoor unit or fewer, or for several indoor
                            ' units all served by a single tube master.
                            If TubingSys.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
                                If TubingSys.IndoorUnits.Count > 1 Then
                                    W1600Only2Pipeing = True
                                    Dim consideredTubes As New List(Of FixedDataObjects.FixedTube)
                                    For Each t As DocumentObjects.Tube In TubingSys.Tubes
                                        If Not (t.Master Is Nothing) AndAlso Not consideredTubes.Contains(t.Master) Then
                                            consideredTubes.Add(t.Master)
                                        End If
                                    Next
                                    '気筒径が1つのみの場合
                                    If consideredTubes.Count = 1 Then
                                        W1600Only2Pipeing = True
                                    Else
                                        ' With several tube masters, the fixed value is dropped if
                                        ' a tube of this row's master leads directly to an indoor
                                        ' unit as its first outlet. For a non-multi division with
                                        ' exactly four indoor units, a branch-to-branch tube of
                                        ' this master also drops it and marks
                                        ' W1600limited2Combination. The first matching tube
                                        ' decides.
                                        For Each t As DocumentObjects.Tube In TubingSys.Tubes
                                            If t.Master Is tubingSysTube Then
                                                '図面上室内機が1台のみの配管がある場合
                                                If t.OutItems.Count > 0 AndAlso TypeOf t.OutItems(0) Is IndoorUnit Then
                                                    W1600Only2Pipeing = False
                                                    Exit For
                                                End If

                                                '２機種のいずれかの場合
                                                If TubingSys.OutdoorUnitDivision.IsMulti = False AndAlso TubingSys.IndoorUnits.Count = 4 Then
                                                    'W1600A10専用枝管パターン２
                                                    If t.OutItems.Count > 0 AndAlso TypeOf t.OutItems(0) Is Branch AndAlso t.InItems.Count > 0 AndAlso TypeOf t.InItems(0) Is Branch Then
                                                        W1600Only2Pipeing = False
                                                        W1600limited2Combination = True
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Else
                                    W1600Only2Pipeing = True
                                End If
                            End If

                            '附加冷媒計算
                            Dim AddChargeTotal As Double = 0
                            ' Length summing uses the same half selection as the collection pass,
                            ' while the chargeless check above always looks at the whole Tubes
                            ' collection.
                            Dim targetTubes As Tubes = TubingSys.Tubes
                            If TubingSys.IsUXEquipment1600 Then
                                If isUxEquipment1600 Then
                                    targetTubes = TubingSys.Eq1600Tubes2
                                    isUxEquipment1600 = False
                                Else
                                    targetTubes = TubingSys.Eq1600Tubes1
                                    isUxEquipment1600 = True
                                End If
                            End If

                            '自動判定
                            For Each tube As DocumentObjects.Tube In targetTubes
                                If tube.Master Is tubingSysTube Then
                                    ' Each length is rounded to one decimal before summing, and
                                    ' the sum is rounded again. Lengths 2.34 and 1.25 give 2.3 +
                                    ' 1.3, which is slightly under 3.6 in floating point and is
                                    ' shown as "3.6".
                                    AddChargeTotal += System.Math.Round(tube.Length, 1, MidpointRounding.AwayFromZero)
                                End If
                            Next

                            AddChargeTotal = System.Math.Round(AddChargeTotal, 1, MidpointRounding.AwayFromZero)
                            If AddChargeTotal > 0 Then
                                valStr = AddChargeTotal.ToString("0.0")
                                _textSize = g.MeasureString(valStr, _normalFont)
                                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)
                            Else
                                '空白セル用
                                valStr = "-"
                                _textSize = g.MeasureString(valStr, _normalFont)
                                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - usedTubingCols(TubingSizeColumnsHeader._1).Width / 4 - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                            End If

                            ' The fixed value is divided by 1000 and right-aligned a third of a
                            ' character inside the column's right edge, in the right half; an
                            ' AdditionalCharge of 20 becomes 0.02 before formatting.
                            If W1600Only2Pipeing = True Then
                                Dim AddChargeResult As Decimal = TubingSys.OutdoorUnits.Typical.Master.AdditionalCharge / 1000
                                valStr = AddChargeResult.ToString(ConvertFormat("0.000"))
                                _textSize = g.MeasureString(valStr, _normalFont)
                                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)
                                ' The column's accumulator gets length × that divided value.
                                addChargeArray(eqCount) += AddChargeTotal * AddChargeResult
                            Else
                                '通常配管
                                If tubingSysTube.AddCharge(TubingSys.OutdoorUnitDivision.AddChargeIndex) > 0 Then
                                    Dim AddChargeResult As Double = 0
                                    '冷媒不要のW1600A10専用枝管パターン２の場合
                                    If TubingSys.OutdoorUnitDivision.IsMulti = False AndAlso TubingSys.IndoorUnits.Count > 1 Then
                                        Select Case TubingSys.IndoorUnits.Count
                                            Case 2
                                                AddChargeResult = TubingSys.OutdoorUnits.Typical.Master.AddChargeTwin
                                            Case 3
                                                AddChargeResult = TubingSys.OutdoorUnits.Typical.Master.AddChargeTriple
                                            Case 4
                                                '自動判定
                                                If W1600limited2Combination Then
                                                    AddChargeResult = TubingSys.OutdoorUnits.Typical.Master.AddChargeDT1st
                                                Else
                                                    AddChargeResult = TubingSys.OutdoorUnits.Typical.Master.AddChargeDT2nd
                                                End If
                                        End Select

                                    End If

                                    If AddChargeResult > 0 Then
                                        Dim addChargeValue As Double = AddChargeResult / 1000
                                        valStr = addChargeValue.ToString(ConvertFormat("0.000"))
                                    Else
                                        valStr = tubingSysTube.AddCharge(TubingSys.OutdoorUnitDivision.AddChargeIndex).ToString(ConvertFormat("0.000"))
                                    End If

                                    '附加冷媒サイズ
                                    _textSize = g.MeasureString(valStr, _normalFont)
                                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Right - _textSize.Width - _normalFontWidth / 3, _currentY + _normalFontMarginTop)

                                    ' Unlike the displayed text, the accumulator here always
                                    ' multiplies by the tube's own coefficient.
                                    addChargeArray(eqCount) += AddChargeTotal * tubingSysTube.AddCharge(TubingSys.OutdoorUnitDivision.AddChargeIndex)
                                Else

                                    '空白セル用
                                    valStr = "-"
                                    _textSize = g.MeasureString(valStr, _normalFont)
                                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center + usedTubingCols(TubingSizeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                                End If
                            End If

                        Else
                            '機器を飛ばす場合
                            If TubingSys.IsUXEquipment1600 = True Then
                                If isUxEquipment1600 = False Then
                                    isUxEquipment1600 = True
                                ElseIf isUxEquipment1600 = True Then
                                    isUxEquipment1600 = False
                                End If
                            End If
                        End If

                        'ダミーセルのスキップ処理
                        If isUxEquipment1600 = False Then
                            tubeIdx += 1
                        End If
                    Next
                    ' Rewinds after each tube row, like the BT rows, so every row reads the
                    ' block's columns from the start.
                    tubeIdx = backuptubeIdx
                    isUxEquipment1600 = backup_isUxEquipment1600
                    '----------------------------------------------

                End If
                _currentY += _normalFontHeight
            Next

            ' The summary area is six rows below the size rows: tube total, outdoor units, indoor
            ' units and storage units, then an estimated-total cell spanning two rows whose second
            ' row holds the factory-charge note. A seventh row is added for the grand total.
            _currentTableUnderLine = _currentY + _normalFontHeight * 6
            '総冷媒量
            If ExistGrandTotalAddCharge Then
                _currentTableUnderLine += _normalFontHeight
            End If
            '系統冷媒量
            Dim existSystemAddchargeList As Boolean = False
            ' existSystemAddchargeList enables the per-system charge value in the summary. It is
            ' set when any non-renewal system's division has a SystemAddChargeList.
            For Each Eq As TubingSystem In _usedTubingSystems.Values
                If Not (Eq.OutdoorUnitDivision Is Nothing) AndAlso Eq.OperationMode <> OperationModeKeys.リニューアル AndAlso Not (Eq.OutdoorUnitDivision.SystemAddChargeList Is Nothing) Then
                    existSystemAddchargeList = True
                    _currentTableUnderLine = System.Math.Max(_currentTableUnderLine, _currentY + _normalFontHeight * 4)
                    Exit For
                End If
            Next

            'ブロックのみ
            If Not (getBlockSize) Then
                '---------------------------------------- 記号・配管サイズ名称枠
                '配管名称枠
                g.DrawLine(_linePen, usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Left, _currentTableTopLine, usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Left, _currentY)

                '機器枠
                For eqCount As Integer = 0 To 3
                    ' The first equipment column's left edge starts at the table top, separating
                    ' the size column from the heading in both header rows. The others start one
                    ' row lower so the shared heading spans all four. All of them reach the bottom
                    ' of the summary.
                    g.DrawLine(_linePen, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Left, _currentTableTopLine + (_normalFontHeight * (If(eqCount <> 0, 1, 0))), usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Left, _currentTableUnderLine)
                    ' Mid-lines split each equipment cell into its length and charge halves, drawn
                    ' only between the header and the summary.
                    g.DrawLine(_linePen, usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Left + usedTubingCols(TubingSizeColumnsHeader._1).Width / 2, _currentTableTopLine + (_normalFontHeight * 2), usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Left + usedTubingCols(TubingSizeColumnsHeader._1).Width / 2, _currentY)
                Next

                '---------------------------------------- 附加冷媒項目枠
                '附加冷媒項目（上）
                g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)
                '附加冷媒項目（下）
                g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight, _infoArea.Right, _currentY + _normalFontHeight)
                ' Summary rows 0 to 4 are separated by lines. No line falls between the
                ' estimated-total row and the note row, so the two form one cell.
                g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 2, _infoArea.Right, _currentY + _normalFontHeight * 2)
                g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 3, _infoArea.Right, _currentY + _normalFontHeight * 3)
                g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 4, _infoArea.Right, _currentY + _normalFontHeight * 4)
                If ExistGrandTotalAddCharge Then
                    '総冷媒量（下）
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 6, _infoArea.Right, _currentY + _normalFontHeight * 6)
                End If

                '---------------------------------------- 附加冷媒量表示欄
                'セル内文字設置
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                _textSize = g.MeasureString(valStr, _normalFont)
                ' Summary labels are centred across the symbol and size columns taken together.
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontMarginTop)
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight + _normalFontMarginTop)
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 2 + _normalFontMarginTop)
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 3 + _normalFontMarginTop)
                valStr = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 4 + _normalFontMarginTop)
                valStr = "（工場出荷時封入量は含まず）"
                _textSize = g.MeasureString(valStr, _normalFont)
                g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 5 + _normalFontMarginTop)

                '総冷媒量
                If ExistGrandTotalAddCharge Then
                    ' The grand-total label goes in the seventh summary row, added only when some
                    ' system asked for it.
                    valStr = "総冷媒量(kg)"
                    _textSize = g.MeasureString(valStr, _normalFont)
                    g.DrawString(valStr, _normalFont, System.Drawing.Brushes.Black, usedTubingCols(TubingSizeColumnsHeader.記号).Left + (usedTubingCols(TubingSizeColumnsHeader.記号).Width + usedTubingCols(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2, _currentY + _normalFontHeight * 6 + _normalFontMarginTop)
                End If


                '計算値取得および描写
                For eqCount As Integer = 0 To 3
                    ' Draws each column's precomputed results. A normal system uses
                    ' CalcAddChargeResults(0); a 1600 unit uses (1) for its first column and (2)
                    ' for its second.
                    If Not (tubeIdx <= _usedTubingSystems.Count - 1) Then Exit For
                    Dim TubingSys As DocumentObjects.TubingSystem = _usedTubingSystems.Values(tubeIdx)
                    ' topTableXline is the right-alignment edge for summary values: a third of a
                    ' column width left of the column's right edge, moved back half a character.
                    ' Any value equal to "-" is centred in its column instead.
                    Dim topTableXline As Single = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Right - usedTubingCols(TubingSizeColumnsHeader._1).Width / 3 + _normalFontWidth / 2
                    If TubingSys.OutdoorUnitDivision IsNot Nothing AndAlso TubingSys.OperationMode <> OperationModeKeys.リニューアル Then

                        Dim eqNameYline As Single = _currentY
                        Dim eqNameXline As Single = topTableXline
                        Dim addChargeResult As TubingSystem.AddChargeResult = TubingSys.CalcAddChargeResults(0)
                        If TubingSys.IsUXEquipment1600 Then
                            If isUxEquipment1600 Then
                                addChargeResult = TubingSys.CalcAddChargeResults(2)
                                isUxEquipment1600 = False
                            Else
                                addChargeResult = TubingSys.CalcAddChargeResults(1)
                                isUxEquipment1600 = True
                            End If
                        End If

                        '配管計 
                        _textSize = g.MeasureString(addChargeResult.TubeAddChargeStr, _normalFont)
                        eqNameYline = _currentY + _normalFontMarginTop
                        If addChargeResult.TubeAddChargeStr = "-" Then
                            eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                        Else
                            eqNameXline = topTableXline - _textSize.Width
                        End If
                        g.DrawString(addChargeResult.TubeAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)

                        '機器２
                        _textSize = g.MeasureString(addChargeResult.OutdoorUnitsAddChargeStr, _normalFont)
                        eqNameYline = _currentY + _normalFontHeight + _normalFontMarginTop
                        If addChargeResult.OutdoorUnitsAddChargeStr = "-" Then
                            eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                        Else
                            eqNameXline = topTableXline - _textSize.Width
                        End If
                        g.DrawString(addChargeResult.OutdoorUnitsAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)

                        '機器３
                        _textSize = g.MeasureString(addChargeResult.IndoorUnitsAddChargeStr, _normalFont)
                        eqNameYline = _currentY + _normalFontHeight * 2 + _normalFontMarginTop
                        If addChargeResult.IndoorUnitsAddChargeStr = "-" Then
                            eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                        Else
                            eqNameXline = topTableXline - _textSize.Width
                        End If
                        g.DrawString(addChargeResult.IndoorUnitsAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)

                        '機器４
                        _textSize = g.MeasureString(addChargeResult.StorageUnitsAddChargeStr, _normalFont)
                        eqNameYline = _currentY + _normalFontHeight * 3 + _normalFontMarginTop
                        If addChargeResult.StorageUnitsAddChargeStr = "-" Then
                            eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                        Else
                            eqNameXline = topTableXline - _textSize.Width
                        End If
                        g.DrawString(addChargeResult.StorageUnitsAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)

                        If existSystemAddchargeList Then
                            '系統冷媒量
                            _textSize = g.MeasureString(addChargeResult.SystemAddChargeStr, _normalFont)
                            eqNameYline = _currentY + _normalFontHeight * 2 + _normalFontMarginTop
                            If addChargeResult.SystemAddChargeStr = "-" Then
                                eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                eqNameXline = topTableXline - _textSize.Width
                            End If
                            g.DrawString(addChargeResult.SystemAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)
                        End If

                        '概算（kg）
                        _textSize = g.MeasureString(addChargeResult.TotalAddChargeStr, _normalFont)
                        ' The estimated total is placed at 4.5 rows, so its text is centred in the
                        ' two-row cell it shares with the note row.
                        eqNameYline = _currentY + _normalFontHeight * 4.5 + _normalFontMarginTop
                        If addChargeResult.TotalAddChargeStr = "-" Then
                            eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                        Else
                            eqNameXline = topTableXline - _textSize.Width
                        End If
                        g.DrawString(addChargeResult.TotalAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)

                        '総冷媒量
                        If ExistGrandTotalAddCharge Then
                            _textSize = g.MeasureString(addChargeResult.GrandTotalAddChargeStr, _normalFont)
                            ' The grand total sits in the extra seventh row, matching the
                            ' separator drawn at six rows.
                            eqNameYline = _currentY + _normalFontHeight * 6 + _normalFontMarginTop
                            If addChargeResult.GrandTotalAddChargeStr = "-" Then
                                eqNameXline = usedTubingCols(CType(2 + eqCount, TubingSizeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                eqNameXline = topTableXline - _textSize.Width
                            End If
                            g.DrawString(addChargeResult.GrandTotalAddChargeStr, _normalFont, System.Drawing.Brushes.Black, eqNameXline, eqNameYline)
                        End If

                    Else
                        '機器を飛ばす場合
                        If TubingSys.IsUXEquipment1600 = True Then
                            If isUxEquipment1600 = False Then
                                isUxEquipment1600 = True
                            ElseIf isUxEquipment1600 = True Then
                                isUxEquipment1600 = False
                            End If
                        End If
                    End If

                    'ダミーセルのスキップ処理
                    If isUxEquipment1600 = False Then
                        tubeIdx += 1
                    End If
                Next

                tubeIdx = backuptubeIdx
                isUxEquipment1600 = backup_isUxEquipment1600
                '----------------------------------------------
                g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
            End If

            ' The next block starts at this block's bottom line.
            _currentY = _currentTableUnderLine

            '宣言時に使用することがある
            tubeIdx += 4

            ' When a 1600 unit exists, the recorded end position overrides the +4 step. A unit
            ' split across blocks then continues with its second half, marked by the carried-over
            ' True flag.
            If isExistEq1600 Then
                tubeIdx = joinedOutdoorUnitIdx1600
                isUxEquipment1600 = joinedIsUxEquipment1600
            End If

        Next
        ' Clearing the local only drops this reference; the Graphics object belongs to the event
        ' arguments.
        g = Nothing

        ' The return value is the bottom line of the last block, read before any restore; with a
        ' _rowCount of 0 it is the starting line plus the half-row gap.
        Dim ret As Single = _currentTableUnderLine

        ' When only measuring, the three Y fields are put back so a following drawing call starts
        ' from the same position.
        If getBlockSize Then
            _currentY = backup_currentY
            _currentTableTopLine = backup_currentTableTopLine
            _currentTableUnderLine = backup_currentTableUnderLine
        End If
        Return ret
    End Function
#End Region '配管サイズ"

End Class
End Namespace

' Prints a refrigerant tubing size table as blocks of four system columns, or, when getBlockSize
' is True, only works out how tall those blocks would be. For each block, the code walks the used
' tubing systems several times, each time from the same saved index and EQ1600 flag. The walks
' collect balance pipe sizes and distinct tube masters, then draw the headers, the length and
' charge cells for each row, and the charge summary for each system. An EQ1600 system fills two
' neighbouring columns: a flag toggles on each visit, and the index moves on only when the flag
' flips back to False. Layout state lives in shared fields (_currentY and the table top and
' underline); the method advances them and, when only measuring, restores them before returning
' the table's bottom Y.
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace PrintObjects
    Partial Public Class PrintCaptureModeSystemDiagram
        Inherits PrintDocumentBase

#Region "メソッド"

        ''' <summary>
        ''' <para>冷媒配管サイズ表の印刷処理を行います。</para>
        ''' </summary>
        ''' <param name="e">印刷イベント情報</param>
        ''' <returns>描画を行った後のY座標を返します。</returns>
        Public Overridable Function SetTubingSize(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

            ' With renewal support on, a table made up only of リニューアル systems prints nothing, and
            ' the method returns 0 before any field is touched. An empty _usedTubingSystems also
            ' takes this path, because both counts are then 0.
            If _root.RenewalSupported Then                 'リニューアル対応の場合

                '全てが、リニューアルかチェック
                '運転モードごとにチェックする場合
                '直膨、ペア用

                Dim count As Integer = 0
                For Each t As KeyValuePair(Of Integer, Lorvolin.DocumentObjects.TubingSystem) In _usedTubingSystems

                    '運転モードがリニューアルかチェック
                    If t.Value.OperationMode = OperationModeKeys.リニューアル Then
                        count += 1
                    End If
                Next

                '全てリニューアルの場合
                If count = _usedTubingSystems.Count Then
                    Return 0
                End If

            End If

            ' True when any used system is EQ1600. It switches the advance at the bottom of the
            ' block loop from a flat +4 to the position where the header walk stopped.
            Dim IsEq1600 As Boolean = False

            For Each t As KeyValuePair(Of Integer, Lorvolin.DocumentObjects.TubingSystem) In _usedTubingSystems
                If t.Value.IsUXEquipment1600 = True Then
                    IsEq1600 = True
                    Exit For
                End If
            Next

            ' is_drawGrandTotalCharge adds a grand-total line under every block when any 通常 system
            ' reports IsDrawGrandTotalAddCharge. The other two variables carry the walk position
            ' from the header pass to the next block when EQ1600 systems are present.
            Dim is_drawGrandTotalCharge As Boolean = False
            Dim grandtotal_item_height As Integer = 0
            Dim grandtotal_isOuterEq1600 As Boolean = False
            For Each t As KeyValuePair(Of Integer, Lorvolin.DocumentObjects.TubingSystem) In _usedTubingSystems
                '運転モードが直膨、ペアの場合は対象外とする
                If t.Value.OperationMode = OperationModeKeys.通常 AndAlso t.Value.IsDrawGrandTotalAddCharge(t.Value) Then
                    is_drawGrandTotalCharge = True
                    Exit For
                End If
            Next

            ' Snapshots of the shared layout fields. They are put back at the end when
            ' getBlockSize is True, so a measuring call reports the height without moving the page
            ' layout.
            Dim _innerY As Single = _currentY
            Dim _innerCurrentTableUnderLine As Single = _currentTableUnderLine
            Dim _innerCurrentTableTopLine As Single = _currentTableTopLine

            ' Graphics is read even when only measuring, so e must not be Nothing in that mode
            ' either.
            Dim g As Graphics = e.Graphics
            Dim text As String = ""
            ' list holds this block's distinct tube masters keyed by Master.Key, and tubes holds
            ' its distinct balance pipe sizes; both are cleared at the start of each block.
            Dim list As New SortedList(Of Integer, FixedTube)
            Dim tubes As New List(Of String)
            Dim columns As New SortedList(Of TubingSizeColumnsHeader, ColumnInfo)
            'ページごとの列情報
            Dim column As New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.1F)
            columns.Add(TubingSizeColumnsHeader.記号, column)
            column = New ColumnInfo(column.Left + column.Width, _infoArea.Width * 0.26F)
            columns.Add(TubingSizeColumnsHeader.配管サイズ, column)
            '2016/08/30 column幅変更 _infoArea.Width * 0.15 -> 0.16
            column = New ColumnInfo(column.Left + column.Width, _infoArea.Width * 0.16F)
            ' Later code addresses the system columns as _1 + j, so _1 to _4 must stay consecutive
            ' values of TubingSizeColumnsHeader.
            columns.Add(TubingSizeColumnsHeader._1, column)
            column = New ColumnInfo(column.Left + column.Width, _infoArea.Width * 0.16F)
            columns.Add(TubingSizeColumnsHeader._2, column)
            column = New ColumnInfo(column.Left + column.Width, _infoArea.Width * 0.16F)
            columns.Add(TubingSizeColumnsHeader._3, column)
            column = New ColumnInfo(column.Left + column.Width, _infoArea.Width * 0.16F)
            columns.Add(TubingSizeColumnsHeader._4, column)

            ' _outerSystemsIndex is the position in _usedTubingSystems.Values of the system shown
            ' in the current column. _isOuterEq1600 is True between the first and second column of
            ' an EQ1600 system.
            Dim _outerSystemsIndex As Integer = 0
            Dim _isOuterEq1600 As Boolean = False
            ' Half-line gap before the first block; every block's top is then taken from the
            ' previous underline.
            _currentTableUnderLine += _normalFontHeight / 2.0F

            '行の総数分処理
            For row As Integer = 1 To _rowCount

                'EQ1600のテーブルに必要な後の処理用に孔砂
                Dim tmpOuterIndex As Integer = _outerSystemsIndex
                ' Every four-column pass below starts from this saved index and flag and restores
                ' them afterwards, so each pass sees the same systems in the same columns.
                ' Example: with EQ1600 system X at the saved index and the flag False, columns 1
                ' and 2 show X's two halves and column 3 shows the next system.
                Dim IsTmpOuterEq1600 As Boolean = _isOuterEq1600

                'バランス配管サイズなどの取りまとめ対象を配列に保持
                tubes.Clear()

                Dim i As Integer = 0

                '配管サイズ表には室外ユニットの台数
                '台数制御の場合は制御台数セットごと
                For i = 0 To 3
                    ' Once the index passes the last system, the remaining columns of the block
                    ' stay blank.
                    If _outerSystemsIndex <= _usedTubingSystems.Count - 1 Then            '空白行を考慮して
                        ' Balance pipe sizes come only from non-リニューアル, non-EQ1600 systems that
                        ' have an outdoor unit set. Each distinct size becomes one BT row in this
                        ' block.
                        If _usedTubingSystems.Values(_outerSystemsIndex).OperationMode <> OperationModeKeys.リニューアル Then
                            '直膨、ペアの場合
                            'XKO-3300(VRF)
                            If _usedTubingSystems.Values(_outerSystemsIndex).IsUXEquipment1600 = True Then
                            Else
                                '直膨、ペアの場合
                                If _usedTubingSystems.Values(_outerSystemsIndex).SetOutdoorUnit IsNot Nothing Then
                                    If Not (tubes.Contains(_usedTubingSystems.Values(_outerSystemsIndex).OutdoorUnitDivision.BalancePipeSize)) Then
                                        tubes.Add(_usedTubingSystems.Values(_outerSystemsIndex).OutdoorUnitDivision.BalancePipeSize)
                                    End If
                                End If
                            End If

                        End If
                        ' Each column takes the next system; an EQ1600 system fills two, as in the loops below.
                        If _usedTubingSystems.Values(_outerSystemsIndex).IsUXEquipment1600 = True Then _isOuterEq1600 = Not _isOuterEq1600
                        ' Because the index moves on only when the flag is False, an EQ1600 system
                        ' is read twice. On its first column the flag goes False→True with no
                        ' advance; on its second it goes True→False and the index advances.
                        If _isOuterEq1600 = False Then _outerSystemsIndex += 1
                    End If
                Next
                ' Restored so the master-collecting pass starts from the same system.
                _outerSystemsIndex = tmpOuterIndex
                _isOuterEq1600 = IsTmpOuterEq1600

                '次の行のバランス配管用に配列を初期化
                list.Clear()

                Dim ii As Integer = 0
                'ここから先はリニューアル対応か要チェック
                For ii = 0 To 3

                    ' Past the last system nothing more is collected for this block.
                    If _outerSystemsIndex > _usedTubingSystems.Count - 1 Then Exit For

                    Dim system As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(_outerSystemsIndex)

                    If system.OperationMode <> OperationModeKeys.リニューアル Then


                        ' An EQ1600 system's first column takes masters from Eq1600Tubes1 and its
                        ' second from Eq1600Tubes2; other systems use Tubes.
                        Dim _tubes As Tubes = system.Tubes
                        If system.IsUXEquipment1600 = True Then
                            If _isOuterEq1600 = False Then

                                _tubes = system.Eq1600Tubes1

                                _isOuterEq1600 = True

                            ElseIf _isOuterEq1600 = True Then

                                _tubes = system.Eq1600Tubes2

                                _isOuterEq1600 = False

                            End If
                        End If

                        'バランス配管サイズを収集
                        For Each tube As DocumentObjects.Tube In _tubes

                            ' Each master is kept once. Because list is a SortedList keyed by
                            ' Master.Key, the master rows print in ascending key order, whatever
                            ' order the tubes come in.
                            If tube.Master IsNot Nothing AndAlso Not list.ContainsValue(tube.Master) Then
                                list.Add(tube.Master.Key, tube.Master)
                            End If

                        Next

                    ElseIf _usedTubingSystems.Values(_outerSystemsIndex).IsUXEquipment1600 = True Then
                        ' A リニューアル EQ1600 system contributes no masters, but it still toggles the
                        ' flag so that it fills two columns like any other EQ1600 system.
                        If _isOuterEq1600 = False Then

                            _isOuterEq1600 = True

                        ElseIf _isOuterEq1600 = True Then

                            _isOuterEq1600 = False

                        End If


                    End If

                    If _isOuterEq1600 = False Then
                        _outerSystemsIndex += 1
                    End If

                Next

                _outerSystemsIndex = tmpOuterIndex
                _isOuterEq1600 = IsTmpOuterEq1600

                ' The block's top is the previous block's underline; for the first block it is the
                ' start position plus half a line.
                _currentTableTopLine = _currentTableUnderLine

                ' Everything inside If Not getBlockSize only draws. The Y arithmetic outside it
                ' runs in both modes, so measuring yields the same height as drawing.
                If Not (getBlockSize) Then

                    '項目部分印刷
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 19)
                    _textSize = g.MeasureString(text, _normalFont)
                    ' Header text 19 is pushed down half a line so it sits centred across both
                    ' header lines; texts 13 and 14 stack on lines one and two of the size column.
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontHeight / 2.0F + _normalFontMarginTop)
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 13)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontMarginTop)

                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 14)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 15)
                    _textSize = g.MeasureString(text, _normalFont)
                    ' Text 15 is centred across all four system columns using four times the first
                    ' column's width, which relies on the four columns being equally wide.
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1).Left + (columns(TubingSizeColumnsHeader._1).Width * 4 - _textSize.Width) / 2.0F, _currentTableTopLine + _normalFontMarginTop)

                    For i = 0 To 3

                        If _outerSystemsIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim system As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(_outerSystemsIndex)

                        If system.OperationMode <> OperationModeKeys.リニューアル Then
                            '直膨ペアの場合
                            text = "[" & (system.OwnerCollection.IndexOf(system) + 1).ToString("00") & "]"

                            If (system.IsUXEquipment1600 = True) Then
                                If _isOuterEq1600 = False Then

                                    text = text + "①"

                                    _isOuterEq1600 = True

                                ElseIf _isOuterEq1600 = True Then

                                    text = text + "②"

                                    _isOuterEq1600 = False

                                End If
                            End If

                            _textSize = g.MeasureString(text, _normalFont)
                            ' Headings sit on the second header line, centred in column _1 + i.
                            g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + i).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                        ElseIf system.IsUXEquipment1600 = True Then
                            If _isOuterEq1600 = False Then

                                _isOuterEq1600 = True

                            ElseIf _isOuterEq1600 = True Then

                                _isOuterEq1600 = False

                            End If
                        End If

                        If _isOuterEq1600 = False Then
                            _outerSystemsIndex += 1
                        End If

                    Next

                    ' With EQ1600 systems present, the index and flag reached after four columns
                    ' are saved as the next block's start, because such a system uses two columns
                    ' and a flat +4 would skip systems. Example: A (EQ1600), B, C, D fill A①, A②,
                    ' B, C and stop at index 3, so D opens the next block. If the fourth column is
                    ' an EQ1600 first half, the saved flag True makes the next block open with its
                    ' ② half.
                    If (IsEq1600) Then

                        grandtotal_item_height = _outerSystemsIndex
                        grandtotal_isOuterEq1600 = _isOuterEq1600
                        _isOuterEq1600 = IsTmpOuterEq1600

                    End If

                    _outerSystemsIndex = tmpOuterIndex

                    '項目のアンダーラインの線
                    g.DrawLine(_linePen, columns(TubingSizeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    'テーブルのアンダー―ライン
                    g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2.0F, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2.0F)

                End If

                ' Body rows start two lines below the block top, under the two header lines.
                _currentY = _currentTableTopLine + _normalFontHeight * 2.0F

                Dim columnCharges(3) As Double
                Dim k As Integer = 0
                For k = 0 To 3
                    columnCharges(k) = 0.0
                Next

                'バランス配管情報

                For Each tubing As String In tubes
                    ' Each BT row shows the balance size in the size column and a balance length
                    ' for each system column.
                    If Not getBlockSize Then

                        '記号の部分
                        text = "BT"
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
                        text = tubing
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)

                        Dim j As Integer = 0
                        'ここから先はリニューアル対応
                        For j = 0 To 3
                            ' Columns past the last system jump to NEXT_COLUMN and stay blank.
                            If _outerSystemsIndex > _usedTubingSystems.Count - 1 Then
                                GoTo NEXT_COLUMN
                            End If

                            Dim system As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(_outerSystemsIndex)

                            ' Left blank when the system has no OutdoorUnitDivision.
                            If system.OutdoorUnitDivision Is Nothing Then GoTo NEXT_COLUMN

                            If system.OperationMode <> OperationModeKeys.リニューアル Then
                                Dim setting As Double = 0

                                ' A length is shown only for a non-EQ1600 system whose own
                                ' BalancePipeSize matches this row's size; an EQ1600 system just
                                ' toggles its half and gets "-". The length sums, over tubes
                                ' connected to the outdoor unit, each tube's length plus the
                                ' height of a first outgoing UpDown or riser pair.
                                If system.IsUXEquipment1600 = True Then

                                    If _isOuterEq1600 = True Then

                                        _isOuterEq1600 = False

                                    Else

                                        _isOuterEq1600 = True
                                    End If
                                ElseIf system.OutdoorUnitDivision.BalancePipeSize = tubing Then
                                    '1600でないならば

                                    'バランス配管集計の場合　2系統以上の場合
                                    'アウターから参照している現在のチューブ情報
                                    For Each tube As Lorvolin.DocumentObjects.Tube In system.Tubes

                                        If tube.IsConnectOutdoorUnit Then

                                            ' Example: a 3.24 tube whose first out item is an
                                            ' UpDown of height -1.5 adds 3.24 + 1.5 = 4.74, which
                                            ' prints as 4.7.
                                            setting += tube.Length

                                            If tube.OutItems.Count > 0 Then
                                                If TypeOf tube.OutItems(0) Is UpDown Then
                                                    setting += Math.Abs(CType(tube.OutItems(0), UpDown).UpDownHeight)
                                                ElseIf TypeOf tube.OutItems(0) Is Riser Then
                                                    setting += Math.Abs(CType(tube.OutItems(0), Riser).GetBetweenRiserHeight())
                                                End If
                                            End If

                                        End If

                                    Next
                                End If

                                ' One decimal, with midpoints rounded away from zero, so 2.25
                                ' becomes 2.3 instead of the banker's 2.2.
                                setting = Math.Round(setting, 1, MidpointRounding.AwayFromZero)

                                ' Each system column is split in half. The left half holds the
                                ' length, right-aligned a third of a character short of the
                                ' centre; a zero or lower sum shows a "-" in the middle of that
                                ' half.
                                If (setting > 0) Then
                                    text = setting.ToString("0.0")
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width - _normalFontWidth / 3.0F, _currentY + _normalFontMarginTop)
                                Else
                                    text = "-"
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Center - columns(TubingSizeColumnsHeader._1).Width / 4.0F - _normalFontWidth / 2.0F, _currentY + _normalFontMarginTop)
                                End If

                                ' The right half holds the charge per metre, which for balance
                                ' pipe rows is always "-".
                                text = "-"
                                _textSize = g.MeasureString(text, _normalFont)
                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Center + columns(TubingSizeColumnsHeader._1).Width / 4.0F - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
                            ElseIf system.IsUXEquipment1600 = True Then
                                If _isOuterEq1600 = False Then

                                    _isOuterEq1600 = True

                                ElseIf _isOuterEq1600 = True Then

                                    _isOuterEq1600 = False

                                End If
                            End If

                            If _isOuterEq1600 = False Then
                                _outerSystemsIndex += 1
                            End If

NEXT_COLUMN:
                        Next

                        ' Restored so the next BT row walks the same columns again.
                        _outerSystemsIndex = tmpOuterIndex
                        _isOuterEq1600 = IsTmpOuterEq1600

                    End If

                    ' Advances in both modes, so BT rows count toward the block height even when
                    ' nothing is drawn.
                    _currentY += _normalFontHeight

                Next

                ' One row per distinct tube master collected for this block, in key order. Each
                ' row shows the master's text and its merged size text joined with " x ".
                For i = 0 To list.Count - 1

                    If Not (getBlockSize) Then
                        '記号の部分
                        Dim fixed As FixedTube = list.Values(i)

                        text = fixed.Text

                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)

                        'マスタ・チューブ情報それぞれから参照

                        text = fixed.GetTubingSizeMergedText(" x ", False, False)

                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.配管サイズ).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)


                        Dim j As Integer = 0
                        'ここから先はリニューアル対応
                        For j = 0 To 3
                            If _outerSystemsIndex > _usedTubingSystems.Count - 1 Then
                                GoTo NEXT_LINE_TUBE
                            End If

                            Dim system As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(_outerSystemsIndex)

                            If system.OutdoorUnitDivision Is Nothing Then GoTo NEXT_LINE_TUBE

                            If system.OperationMode <> OperationModeKeys.リニューアル Then

                                ' isSumupAddCharge makes the outdoor master's AdditionalCharge the
                                ' charge per metre; isDtAddCharge selects the DT1st value for a
                                ' four-unit split. Both stay False when
                                ' IsValidChargelessRerigerant is False, and the tube master's own
                                ' AddCharge then decides.
                                Dim isSumupAddCharge As Boolean = False
                                Dim isDtAddCharge As Boolean = False

                                ' With one indoor unit or none, the flag is simply True. With
                                ' more, it stays True unless the system uses several masters and a
                                ' tube of this row's master either ends at an IndoorUnit or, in a
                                ' non-multi system with four indoor units, runs between two Branch
                                ' items. The Branch case also sets isDtAddCharge; the first such
                                ' tube decides and ends the scan.
                                If system.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
                                    '冷媒算出の対象となる
                                    If system.IndoorUnits.Count > 1 Then
                                        'すべて複数接続する場合
                                        'それ以外は、冷媒ならし対象外
                                        isSumupAddCharge = True

                                        'マスタを集める
                                        Dim wkMaster As New List(Of FixedTube)
                                        ' Distinct masters across the whole system; tubes without
                                        ' a master are ignored.
                                        For Each tube As DocumentObjects.Tube In system.Tubes
                                            If (tube.Master IsNot Nothing) Then
                                                If (wkMaster.Contains(tube.Master) = False) Then
                                                    wkMaster.Add(tube.Master)
                                                End If
                                            End If
                                        Next

                                        If (wkMaster.Count = 1) Then
                                            isSumupAddCharge = True
                                        Else
                                            For Each tube As DocumentObjects.Tube In system.Tubes

                                                If tube.Master Is fixed Then

                                                    If tube.OutItems.Count > 0 Then
                                                        If TypeOf tube.OutItems(0) Is IndoorUnit Then
                                                            'この管の末端に室内機がある場合は、過渡的状況なのでカウントしない。
                                                            isSumupAddCharge = False
                                                            Exit For
                                                        Else
                                                            'それ以外の場合、
                                                            If Not system.OutdoorUnitDivision.IsMulti Then
                                                                If system.IndoorUnits.Count = 4 Then
                                                                    If tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is Branch AndAlso
                                                                        tube.InItems.Count > 0 AndAlso TypeOf tube.InItems(0) Is Branch Then
                                                                        'このチューブはDT分岐に関連したもの
                                                                        isSumupAddCharge = False
                                                                        isDtAddCharge = True
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Else
                                        isSumupAddCharge = True
                                    End If
                                End If


                                ' Each matching tube's length is rounded to one decimal before
                                ' summing. So 1.04 + 1.04 gives 1.0 + 1.0 = 2.0, not the 2.1 that
                                ' rounding 2.08 would give.
                                Dim current As Double = 0.0
                                Dim tmpTube = system.Tubes  'EQ1600
                                ' EQ1600 halves read Eq1600Tubes1 on the first column and
                                ' Eq1600Tubes2 on the second, matching the collecting pass; the
                                ' flag is tested the other way round here but toggles the same
                                ' way.
                                If system.IsUXEquipment1600 = True Then

                                    If _isOuterEq1600 = True Then
                                        tmpTube = system.Eq1600Tubes2
                                        _isOuterEq1600 = False
                                    Else
                                        tmpTube = system.Eq1600Tubes1
                                        _isOuterEq1600 = True
                                    End If

                                End If
                                For Each tube As DocumentObjects.Tube In tmpTube
                                    If (tube.Master Is fixed) Then
                                        current = current + Math.Round(tube.Length, 1, MidpointRounding.AwayFromZero)
                                    End If
                                Next

                                ' Inside risers add vertical length to a tube's master. With a
                                ' reducer, the upstream length goes to the incoming tube's master
                                ' and the downstream length to the master of the tube leaving the
                                ' connected riser. Without one, the between-riser height goes to
                                ' the incoming tube's master, or, if the first incoming item is
                                ' not a tube, to the master of the tube leaving the connected
                                ' riser.
                                For Each r As DocumentObjects.Riser In system.Risers
                                    If (r.IsInsideRiser) Then
                                        If (r.HasReducer) Then
                                            If (r.InItems.Count > 0) AndAlso (TypeOf r.InItems(0) Is DocumentObjects.Tube) AndAlso
                                                (CType(r.InItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                                current = current + r.UpStreamLength
                                            End If
                                            Dim rr As DocumentObjects.Riser = r.ConnectedRiser
                                            If (rr.OutItems.Count > 0) AndAlso (TypeOf rr.OutItems(0) Is DocumentObjects.Tube) AndAlso
                                                (CType(rr.OutItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                                current = current + r.DownStreamLength
                                            End If
                                        Else
                                            If (r.InItems.Count > 0) AndAlso (TypeOf r.InItems(0) Is DocumentObjects.Tube) Then
                                                If (CType(r.InItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                                    current = current + r.GetBetweenRiserHeight()
                                                End If
                                            Else
                                                Dim rr As DocumentObjects.Riser = r.ConnectedRiser
                                                If (rr.OutItems.Count > 0) AndAlso (TypeOf rr.OutItems(0) Is DocumentObjects.Tube) AndAlso
                                                    (CType(rr.OutItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                                    current = current + rr.GetBetweenRiserHeight()
                                                End If
                                            End If

                                        End If
                                    End If
                                Next

                                ' UpDowns follow the same split. With a reducer, the upstream and
                                ' downstream lengths go to the incoming and outgoing tube masters.
                                ' Otherwise the absolute height counts for the incoming tube when
                                ' the first in item is a tube, else for the outgoing tube, so a
                                ' height of -2.0 adds 2.0.
                                For Each u As DocumentObjects.UpDown In system.UpDowns
                                    If (u.HasReducer) Then
                                        If (u.InItems.Count > 0) AndAlso (TypeOf u.InItems(0) Is DocumentObjects.Tube) AndAlso
                                            (CType(u.InItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                            current = current + u.UpStreamLength
                                        End If
                                        If (u.OutItems.Count > 0) AndAlso (TypeOf u.OutItems(0) Is DocumentObjects.Tube) AndAlso
                                            (CType(u.OutItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                            current = current + u.DownStreamLength
                                        End If
                                    Else
                                        If (u.InItems.Count > 0) AndAlso (TypeOf u.InItems(0) Is DocumentObjects.Tube) Then
                                            If (CType(u.InItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                                current = current + Math.Abs(u.UpDownHeight)
                                            End If
                                        Else
                                            If (u.OutItems.Count > 0) AndAlso (TypeOf u.OutItems(0) Is DocumentObjects.Tube) AndAlso
                                                (CType(u.OutItems(0), DocumentObjects.Tube).Master Is fixed) Then
                                                current = current + Math.Abs(u.UpDownHeight)
                                            End If
                                        End If
                                    End If
                                Next

                                ' The sum is rounded once more and drawn like the balance length:
                                ' right-aligned short of the centre, or "-" when zero.
                                current = Math.Round(current, 1, MidpointRounding.AwayFromZero)

                                If (current > 0) Then
                                    text = current.ToString("0.0")
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width - _normalFontWidth / 3.0F, _currentY + _normalFontMarginTop)
                                Else
                                    text = "-"
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Center - columns(TubingSizeColumnsHeader._1).Width / 4.0F - _normalFontWidth / 2.0F, _currentY + _normalFontMarginTop)
                                End If

                                ' The charge per metre is right-aligned a third of a character
                                ' from the column's right edge. The outdoor master's
                                ' AdditionalCharge is divided by 1000 in Decimal (25 becomes
                                ' 0.025) before formatting with the pattern ConvertFormat returns.
                                If isSumupAddCharge Then
                                    Dim decTemp As Decimal = New Decimal(system.OutdoorUnits.Typical.Master.AdditionalCharge) / New Decimal(1000)
                                    text = decTemp.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Right - _textSize.Width - _normalFontWidth / 3.0F, _currentY + _normalFontMarginTop)
                                    columnCharges(j) += current * Convert.ToDouble(decTemp)
                                ElseIf fixed.AddCharge(system.OutdoorUnitDivision.AddChargeIndex) > 0 Then
                                    '2系統以上で接続する場合の追加封入量
                                    Dim district As Integer = 0
                                    ' For a non-multi system with several indoor units, the
                                    ' outdoor master supplies a value by unit count: 2 twin, 3
                                    ' triple, and 4 either DT1st (when this master's tube sits
                                    ' between two branches) or DT2nd. Any other count leaves
                                    ' district at 0.
                                    If system.OutdoorUnitDivision.IsMulti = False AndAlso
                                        system.IndoorUnits.Count > 1 Then
                                        '台数制御でないE&H系
                                        Select Case system.IndoorUnits.Count
                                            Case 2
                                                district = system.OutdoorUnits.Typical.Master.AddChargeTwin
                                            Case 3
                                                district = system.OutdoorUnits.Typical.Master.AddChargeTriple
                                            Case 4
                                                If (isDtAddCharge) Then
                                                    'ダブル
                                                    district = system.OutdoorUnits.Typical.Master.AddChargeDT1st

                                                Else
                                                    'シングル
                                                    district = system.OutdoorUnits.Typical.Master.AddChargeDT2nd

                                                End If
                                        End Select
                                    End If

                                    ' A positive district value is shown divided by 1000 (30
                                    ' becomes 0.03 before formatting). Otherwise the tube master's
                                    ' AddCharge for the division's AddChargeIndex is shown as it
                                    ' is, without division.
                                    If district > 0 Then
                                        text = (district / 1000.0).ToString(PpgGlobalModule.ConvertFormat("0.000"))
                                    Else
                                        'Fixedマスタから値を取得する
                                        text = fixed.AddCharge(system.OutdoorUnitDivision.AddChargeIndex).ToString(PpgGlobalModule.ConvertFormat("0.000"))
                                    End If

                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Right - _textSize.Width - _normalFontWidth / 3.0F, _currentY + _normalFontMarginTop)
                                    columnCharges(j) += current * fixed.AddCharge(system.OutdoorUnitDivision.AddChargeIndex)      'Fixedマスタから値を取得する
                                Else
                                    ' With no charge per metre, the right half shows a centred
                                    ' "-".
                                    text = "-"
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader._1 + j).Center + columns(TubingSizeColumnsHeader._1).Width / 4.0F - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
                                End If
                            ElseIf system.IsUXEquipment1600 = True Then
                                If _isOuterEq1600 = False Then

                                    _isOuterEq1600 = True

                                ElseIf _isOuterEq1600 = True Then

                                    _isOuterEq1600 = False

                                End If
                            End If


                            If _isOuterEq1600 = False Then
                                _outerSystemsIndex += 1
                            End If
NEXT_LINE_TUBE:
                        Next

                        ' Restored so the next master row walks the same columns.
                        _outerSystemsIndex = tmpOuterIndex
                        _isOuterEq1600 = IsTmpOuterEq1600

                    End If

                    ' Advances in both modes, like the BT rows.
                    _currentY += _normalFontHeight
                Next

                ' Six summary lines follow the body: labels 41, 50, 51 and 52 take one line each,
                ' then label 44 and a note share a two-line cell. The grand total adds a seventh
                ' line.
                _currentTableUnderLine = _currentY + _normalFontHeight * 6.0F

                If is_drawGrandTotalCharge = True Then
                    'すべて複数接続する場合、全機種が冷媒ならし対象機種の場合に表示する
                    _currentTableUnderLine += _normalFontHeight
                End If

                '環境別対応
                Dim is_drawPipes As Boolean = False
                ' Every used system is checked, not only this block's four, so one qualifying
                ' system anywhere turns on the SystemAddChargeStr value in every block.
                For Each ts As DocumentObjects.TubingSystem In _usedTubingSystems.Values
                    If ts.OutdoorUnitDivision IsNot Nothing AndAlso ts.OperationMode <> OperationModeKeys.リニューアル AndAlso
                       ts.OutdoorUnitDivision.SystemAddChargeList IsNot Nothing Then
                        is_drawPipes = True
                        ' Any non-リニューアル system with a SystemAddChargeList needs four rows below the
                        ' pipe rows; the end set above, which covers the total rows, is kept.
                        _currentTableUnderLine = System.Math.Max(_currentTableUnderLine, _currentY + _normalFontHeight * 4.0F)
                        Exit For
                    End If
                Next

                If Not (getBlockSize) Then

                    ' The divider between the symbol and size columns stops at the end of the
                    ' body, because the summary labels below are centred across both columns.
                    g.DrawLine(_linePen, columns(TubingSizeColumnsHeader.配管サイズ).Left, _currentTableTopLine, columns(TubingSizeColumnsHeader.配管サイズ).Left, _currentY)

                    Dim j As Integer = 0

                    For j = 0 To 3
                        ' Every system column's left border except the first starts one line down,
                        ' leaving header text 15 uncut across the four columns. The half-split
                        ' line runs only through the body rows.
                        g.DrawLine(_linePen, columns(TubingSizeColumnsHeader._1 + j).Left, _currentTableTopLine + _normalFontHeight * If(j <> 0, 1, 0), columns(TubingSizeColumnsHeader._1 + j).Left, _currentTableUnderLine)
                        g.DrawLine(_linePen, columns(TubingSizeColumnsHeader._1 + j).Left + columns(TubingSizeColumnsHeader._1).Width / 2.0F, _currentTableTopLine + _normalFontHeight * 2.0F, columns(TubingSizeColumnsHeader._1 + j).Left + columns(TubingSizeColumnsHeader._1).Width / 2.0F, _currentY)
                    Next
                    ' Horizontal rules are drawn at the end of the body and after each of the
                    ' first four summary lines. None is drawn at five lines, so label 44 and the
                    ' note form one two-line cell.
                    g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight, _infoArea.Right, _currentY + _normalFontHeight)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 2.0F, _infoArea.Right, _currentY + _normalFontHeight * 2.0F)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 3.0F, _infoArea.Right, _currentY + _normalFontHeight * 3.0F)
                    g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 4.0F, _infoArea.Right, _currentY + _normalFontHeight * 4.0F)

                    If is_drawGrandTotalCharge Then
                        g.DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight * 6.0F, _infoArea.Right, _currentY + _normalFontHeight * 6.0F)
                    End If

                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontMarginTop)
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontHeight + _normalFontMarginTop)


                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
                    _textSize = g.MeasureString(text, _normalFont)

                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontHeight * 2.0F + _normalFontMarginTop)

                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontHeight * 3.0F + _normalFontMarginTop)
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontHeight * 4.0F + _normalFontMarginTop)

                    text = "（工場出荷時封入量は含まず）"
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontHeight * 5.0F + _normalFontMarginTop)

                    If is_drawGrandTotalCharge = True Then
                        text = "総冷媒量(kg)"
                        _textSize = g.MeasureString(text, _normalFont)

                        g.DrawString(text, _normalFont, Brushes.Black, columns(TubingSizeColumnsHeader.記号).Left + (columns(TubingSizeColumnsHeader.記号).Width + columns(TubingSizeColumnsHeader.配管サイズ).Width - _textSize.Width) / 2.0F, _currentY + _normalFontHeight * 6.0F + _normalFontMarginTop)
                    End If

                    ' Per-system summary values, again walking four columns from the saved start.
                    For j = 0 To 3

                        If _outerSystemsIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim system As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(_outerSystemsIndex)

                        ' Values end a third of a column width short of the column's right edge,
                        ' moved half a character right. For a 160-wide column with Right 520, that
                        ' is about 466.7 plus half a character.
                        Dim rightPos As Single = columns(TubingSizeColumnsHeader._1 + j).Right - columns(TubingSizeColumnsHeader._1).Width / 3.0F + _normalFontWidth / 2.0F

                        If system.OutdoorUnitDivision IsNot Nothing AndAlso system.OperationMode <> OperationModeKeys.リニューアル Then

                            Dim posY As Single = _currentY
                            Dim posX As Single = rightPos

                            ' Result 0 serves ordinary systems; EQ1600 halves read result 1 in
                            ' their first column and result 2 in their second.
                            Dim tmpResult As Lorvolin.DocumentObjects.TubingSystem.AddChargeResult = system.CalcAddChargeResults(0)

                            If system.IsUXEquipment1600 = True Then

                                If _isOuterEq1600 = True Then
                                    tmpResult = system.CalcAddChargeResults(2)
                                    _isOuterEq1600 = False
                                Else
                                    tmpResult = system.CalcAddChargeResults(1)
                                    _isOuterEq1600 = True
                                End If
                            End If

                            _textSize = g.MeasureString(tmpResult.TubeAddChargeStr, _normalFont)
                            posY = _currentY + _normalFontMarginTop

                            ' A value that is exactly "-" is centred in the column; anything else
                            ' is right-aligned at rightPos. The same rule holds for every summary
                            ' line below.
                            If tmpResult.TubeAddChargeStr = "-" Then
                                posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                            Else
                                posX = rightPos - _textSize.Width

                            End If

                            g.DrawString(tmpResult.TubeAddChargeStr, _normalFont, Brushes.Black, posX, posY)

                            _textSize = g.MeasureString(tmpResult.OutdoorUnitsAddChargeStr, _normalFont)
                            posY = _currentY + _normalFontHeight + _normalFontMarginTop

                            If tmpResult.OutdoorUnitsAddChargeStr = "-" Then
                                posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                            Else
                                posX = rightPos - _textSize.Width          '調整量

                            End If

                            g.DrawString(tmpResult.OutdoorUnitsAddChargeStr, _normalFont, Brushes.Black, posX, posY)

                            _textSize = g.MeasureString(tmpResult.IndoorUnitsAddChargeStr, _normalFont)
                            posY = _currentY + _normalFontHeight * 2.0F + _normalFontMarginTop

                            If tmpResult.IndoorUnitsAddChargeStr = "-" Then
                                posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                            Else
                                posX = rightPos - _textSize.Width          '調整量

                            End If

                            g.DrawString(tmpResult.IndoorUnitsAddChargeStr, _normalFont, Brushes.Black, posX, posY)

                            _textSize = g.MeasureString(tmpResult.StorageUnitsAddChargeStr, _normalFont)
                            posY = _currentY + _normalFontHeight * 3.0F + _normalFontMarginTop

                            If tmpResult.StorageUnitsAddChargeStr = "-" Then
                                posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                            Else
                                posX = rightPos - _textSize.Width          '調整量

                            End If

                            g.DrawString(tmpResult.StorageUnitsAddChargeStr, _normalFont, Brushes.Black, posX, posY)

                            If is_drawPipes Then
                                _textSize = g.MeasureString(tmpResult.SystemAddChargeStr, _normalFont)
                                posY = _currentY + _normalFontHeight * 2.0F + _normalFontMarginTop

                                If tmpResult.SystemAddChargeStr = "-" Then
                                    posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                                Else
                                    posX = rightPos - _textSize.Width          '調整量

                                End If

                                g.DrawString(tmpResult.SystemAddChargeStr, _normalFont, Brushes.Black, posX, posY)
                            End If

                            _textSize = g.MeasureString(tmpResult.TotalAddChargeStr, _normalFont)
                            ' The total sits 4.5 lines down, vertically centred in the two-line
                            ' cell of label 44 and the note.
                            posY = _currentY + _normalFontHeight * 4.5 + _normalFontMarginTop

                            If tmpResult.TotalAddChargeStr = "-" Then
                                posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                            Else
                                posX = rightPos - _textSize.Width          '調整量

                            End If

                            g.DrawString(tmpResult.TotalAddChargeStr, _normalFont, Brushes.Black, posX, posY)

                            ' The grand total is drawn on the seventh line only when that line was
                            ' added for every block.
                            If is_drawGrandTotalCharge = True Then

                                _textSize = g.MeasureString(tmpResult.GrandTotalAddChargeStr, _normalFont)
                                posY = _currentY + _normalFontHeight * 6.0F + _normalFontMarginTop

                                If tmpResult.GrandTotalAddChargeStr = "-" Then
                                    posX = columns(TubingSizeColumnsHeader._1 + j).Center - _textSize.Width / 2.0F
                                Else
                                    posX = rightPos - _textSize.Width          '調整量

                                End If

                                g.DrawString(tmpResult.GrandTotalAddChargeStr, _normalFont, Brushes.Black, posX, posY)

                            End If

                        ElseIf system.IsUXEquipment1600 = True Then

                            If (system.IsUXEquipment1600 = True) Then

                                If _isOuterEq1600 = False Then

                                    _isOuterEq1600 = True

                                ElseIf _isOuterEq1600 = True Then

                                    _isOuterEq1600 = False

                                End If
                            End If

                        End If

                        ' Same advance rule as the other passes.
                        If _isOuterEq1600 = False Then _outerSystemsIndex += 1

                    Next
                    _outerSystemsIndex = tmpOuterIndex
                    _isOuterEq1600 = IsTmpOuterEq1600

                    ' Outer border from the block top to its underline, which already includes the
                    ' summary and any grand-total line.
                    g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

                End If

                ' The next block starts at this block's underline.
                _currentY = _currentTableUnderLine
                ' Without EQ1600 systems the next block starts four systems further on; when any
                ' EQ1600 system exists, the stop recorded in the header pass replaces this.
                _outerSystemsIndex += 4

                If IsEq1600 Then
                    _outerSystemsIndex = grandtotal_item_height
                    _isOuterEq1600 = grandtotal_isOuterEq1600
                End If

            Next

            ' Only clears the local reference; the Graphics object belongs to the print event and
            ' is not disposed here.
            g = Nothing

            ' The bottom of the last block, in both modes.
            Dim returnValue = _currentTableUnderLine

            ' Layout fields written while measuring are put back; _textSize, also a field, keeps
            ' its last measured value.
            If getBlockSize Then
                _currentY = _innerY
                _currentTableTopLine = _innerCurrentTableTopLine
                _currentTableUnderLine = _innerCurrentTableUnderLine
            End If

            Return returnValue

        End Function

#End Region


    End Class

End Namespace

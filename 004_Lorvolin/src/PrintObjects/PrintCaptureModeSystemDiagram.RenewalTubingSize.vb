' Builds and prints the renewal additional-refrigerant table for the system diagram page, or only
' measures its height when getBlockSize is True. The table shows the seven liquid pipe sizes with
' their per-metre charge rates, then up to four system columns per block. Each column splits into
' the pipe length and subtotal for every size, followed by summary rows of charge amounts.
' SetRenewalTubingSize walks the same systems three times per block: once to total lengths, once
' for column headers, once for summaries. It resets the system index and the UX branch flag before
' each walk so all three passes line up. It reads and moves the shared cursor fields _currentY,
' _currentTableTopLine and _currentTableUnderLine.
Imports Lorvolin.DocumentObjects

Imports PpgGlobalModule

Imports System.Drawing.Printing
Imports Lorvolin.CalcFramework

Namespace PrintObjects
Partial Public Class PrintCaptureModeSystemDiagram
    Inherits PrintDocumentBase

#Region " プリント: 追加冷媒量表 (再生モード系統図) "

    ''' <summary>
    ''' The ordinal values are used as column positions: 液管サイズ is 0, 追加冷媒量 is 1, and _1 to _4 are 2
    ''' to 5, so CType(2 + z, RenewalTubeColumnsHeader) maps system slot z = 0..3 onto _1.._4.
    ''' </summary>
    Private Enum RenewalTubeColumnsHeader
        液管サイズ
        追加冷媒量
        _1
        _2
        _3
        _4
    End Enum

    ''' <summary>
    ''' リニューアル配管情報保持用クラス
    ''' </summary>
    Private Class _RenTube
        ''' <summary>
        ''' Only size and per-metre rate are set here; Length starts at 0 and gathers matching pipe
        ''' runs, and TotalAddGaz is set after all runs are added.
        ''' </summary>
        Sub New(liquidSizeValue As Double, addGazValue As Double)
            LiquidSize = liquidSizeValue
            AddGaz = addGazValue
        End Sub

        ''' <summary>
        ''' 液管サイズ
        ''' </summary>
        Public Property LiquidSize As Double
        ''' <summary>
        ''' 追加冷媒量
        ''' </summary>
        Public Property AddGaz As Double
        ''' <summary>
        ''' 液管長さ
        ''' </summary>
        Public Property Length As Double
        ''' <summary>
        ''' 小計
        ''' </summary>
        Public Property TotalAddGaz As Double
    End Class

    ''' <summary>
    ''' プリント: 追加冷媒量表 (再生モード系統図)
    ''' </summary>
    ''' <param name="e">印刷イベント引数</param>
    ''' <param name="getBlockSize">サイズ取得のみの場合は True、描画する場合は False を指定します。</param>
    ''' <returns>ブロックの下部位置</returns>
    Private Function SetRenewalTubingSize(e As System.Drawing.Printing.PrintPageEventArgs, Optional getBlockSize As Boolean = False) As Single

        '空は返却
        Dim RenewalCount As Integer = 0
        ' Counts systems in renewal mode; with none, the function returns 0 at once, drawing
        ' nothing and leaving every cursor field untouched.
        For Each tubingInfo In _usedTubingSystems
            If tubingInfo.Value.OperationMode = OperationModeKeys.リニューアル Then
                RenewalCount += 1
            End If
        Next

        If RenewalCount = 0 Then
            Return 0
        End If

        '国内かつUX設備の場合は追加冷媒量リスト１つに対して2系統を格納する
        Dim uXEquipment1600Exist As Boolean = False
        ' Selects which half of a domestic UX system is being handled. False means branch ①
        ' (Eq1600Tubes1, Eq1600AdditionalChargeAmount(1)) and True means branch ② (Eq1600Tubes2,
        ' Eq1600AdditionalChargeAmount(2)). It is flipped every time any pass visits a UX system,
        ' so one such system fills two neighbouring columns.
        Dim isWriteEquipment1600BrunchNumber As Boolean = False
        ' UX detection runs only in domestic mode, so in overseas mode uXEquipment1600Exist stays
        ' False and the end-of-block index restore is skipped.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each tubingInfo In _usedTubingSystems
                If tubingInfo.Value.IsUXEquipment1600 Then
                    uXEquipment1600Exist = True
                    Exit For
                End If
            Next
        End If

        '小計を出す必要があるか？をさらに国内か海外かで判断
        Dim isDrawGrandTotal As Boolean = False
        ' The grand-total row is added when at least one renewal system asks for it; the check
        ' stops at the first match and governs every block printed by this call.
        For Each tubingInfo In _usedTubingSystems
            If tubingInfo.Value.OperationMode = OperationModeKeys.リニューアル AndAlso
               tubingInfo.Value.IsDrawGrandTotalAddCharge(tubingInfo.Value) Then
                isDrawGrandTotal = True
                Exit For
            End If
        Next

        ' Saved so a measure-only call can put the cursor fields back before returning; in measure
        ' mode the caller gets the height without the layout moving.
        Dim backY As Single = _currentY
        Dim backUnderLine As Single = _currentTableUnderLine
        Dim backTopLine As Single = _currentTableTopLine
        ' Seven sizes, each paired by position with the charge rate at the same index of
        ' addAddChargeWithBRList, and with the seven entries of each _RenTube list built below.
        Dim addTubeSize() As Decimal = {6.35D, 9.52D, 12.7D, 15.88D, 19.05D, 22.22D, 25.4D} '液管サイズ(mm)

        Dim addAddChargeWithBRList() As Decimal = {0.026D, 0.056D, 0.128D, 0.185D, 0.259D, 0.366D} '追加冷媒量　GHP/PACの場合
        ' ReDim Preserve with upper bound equal to the old Length grows the array from six to
        ' seven entries, keeping the first six; the new last slot lines up with 25.4 mm.
        ReDim Preserve addAddChargeWithBRList(addAddChargeWithBRList.Length) '要素をひとつ追加
        ' The rate for the largest size is chosen once from _ts before the loops run, so every
        ' column in the table uses the same rate list.
        If _ts.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
            addAddChargeWithBRList(addAddChargeWithBRList.Length - 1) = 0.456D 'GHP:主管のBR工賃部分
        Else
            addAddChargeWithBRList(addAddChargeWithBRList.Length - 1) = 0.49D 'PAC:主管のBR工賃部分
        End If

        ' For the GHP A1 groups all seven rates are replaced, including the seventh slot just set
        ' from the energy type.
        If _ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ OrElse
           _ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1シングル OrElse
           _ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル Then

            addAddChargeWithBRList(0) = 0.023D
            addAddChargeWithBRList(1) = 0.05D
            addAddChargeWithBRList(2) = 0.09D
            addAddChargeWithBRList(3) = 0.135D
            addAddChargeWithBRList(4) = 0.195D
            addAddChargeWithBRList(5) = 0.28D
            addAddChargeWithBRList(6) = 0.355D
        End If

        With e.Graphics
            Dim stringHelapler As String = ""

            ' Keyed by the enum so each column can be looked up by name or by CType(2 + z, ...)
            ' for the four system slots.
            Dim columnDic = _
                New SortedList(Of RenewalTubeColumnsHeader, PrintDocumentBase.ColumnInfo)

            ' Widths are fractions of the info area: 0.18 + 0.18 + 4 × 0.16 = 1.0, so the six
            ' columns fill it exactly. With a width of 1000 the left edges fall at 0, 180, 360,
            ' 520, 680 and 840 from _infoArea.Left.
            Dim columnInfo = New PrintDocumentBase.ColumnInfo( _
            _infoArea.Left, _infoArea.Width * 0.18)

            columnDic.Add(RenewalTubeColumnsHeader.液管サイズ, columnInfo)

            columnInfo = New PrintDocumentBase.ColumnInfo( _
            columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.18)

            columnDic.Add(RenewalTubeColumnsHeader.追加冷媒量, columnInfo)


            columnInfo = New PrintDocumentBase.ColumnInfo( _
            columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16)

            columnDic.Add(RenewalTubeColumnsHeader._1, columnInfo)

            columnInfo = New PrintDocumentBase.ColumnInfo( _
            columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16)

            columnDic.Add(RenewalTubeColumnsHeader._2, columnInfo)

            columnInfo = New PrintDocumentBase.ColumnInfo( _
            columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16)

            columnDic.Add(RenewalTubeColumnsHeader._3, columnInfo)

            columnInfo = New PrintDocumentBase.ColumnInfo( _
            columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16)

            columnDic.Add(RenewalTubeColumnsHeader._4, columnInfo)

            Dim tubingSystemIndex As Integer = 0
            ' Leaves half a line of space between whatever was printed last and the first block's
            ' top line.
            _currentTableUnderLine += _normalFontHeight / 2

            ' Each pass lays out one block: a header, seven size rows and the summary rows for up
            ' to four system columns, placed below the previous block's bottom line.
            For i = 1 To _rowCount

                ' Each of the three walks over the block's systems starts from these saved values,
                ' so the data, header and summary passes all map the same system to the same
                ' column.
                Dim tubingSystemIndexBackup As Integer = tubingSystemIndex
                Dim isWriteEquipment1600BrunchNumberBackup1 As Boolean = isWriteEquipment1600BrunchNumber

                ' Filled in by the header pass in domestic mode with UX systems present, and used
                ' at the end of the block to choose where the next block begins.
                Dim tubingSystemIndexEquipment1600Prev As Integer = 0
                Dim resetTubingSysyemIndexEquipment1600Prev As Boolean = False

                ' Maps column slot z to that system's seven per-size rows; slots holding a
                ' non-renewal system, or past the last system, get no key and print no data.
                Dim denseTubeList As New Dictionary(Of System.Int32, List(Of _RenTube))
                For z = 0 To 3 'Main部分

                    Dim _renTubingList As New List(Of _RenTube)

                    ' Stops filling columns once every system has been placed, so the last block
                    ' may have fewer than four columns.
                    If tubingSystemIndex > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If

                    ' The system for this slot is taken by position from the values of
                    ' _usedTubingSystems, which is how tubingSystemIndex relates columns to
                    ' systems.
                    Dim _ts As TubingSystem = _usedTubingSystems.Values(tubingSystemIndex)
                    If _ts.OperationMode = OperationModeKeys.リニューアル Then
                        ' One _RenTube per size, in the same order as addTubeSize, so a list index
                        ' l later picks the row for the same size.
                        For l = 0 To addTubeSize.Length - 1  '液管サイズ
                            Dim _rTube As New _RenTube(addTubeSize(l), addAddChargeWithBRList(l))

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内

                                    ' Non-UX systems use all their tubes; a UX system swaps in the
                                    ' tube set of the half it is currently on.
                                    Dim smallTubes As Tubes = _ts.Tubes

                                    'UXの場合、同じサイズであっても2系統になる
                                    If _ts.IsUXEquipment1600 Then
                                        ' For a UX system the tube set follows the flag:
                                        ' Eq1600Tubes1 when it is False, Eq1600Tubes2 when it is
                                        ' True. The flag flips once per system, after all sizes.
                                        If Not isWriteEquipment1600BrunchNumber Then
                                            smallTubes = _ts.Eq1600Tubes1
                                        Else 'isWriteEquipment1600BrunchNumber = True
                                            smallTubes = _ts.Eq1600Tubes2
                                        End If
                                    End If

                                    ' A tube counts only when its renewal gas and liquid pipe
                                    ' names are both set and its length is positive; it then adds
                                    ' to the size whose value equals the liquid pipe name read as
                                    ' a number. Lengths are rounded to one decimal half away from
                                    ' zero, so 3.25 adds 3.3.
                                    For Each st As Tube In smallTubes
                                        If st.RenewalGazPipe.Length > 0 AndAlso
                                            st.RenewalLiquidPipe.Length > 0 Then

                                            If st.Length > 0 Then
                                                If _rTube.LiquidSize = CDbl(st.RenewalLiquidPipe) Then
                                                    _rTube.Length += Math.Round(st.Length, 1, MidpointRounding.AwayFromZero)
                                                End If
                                            End If
                                        End If
                                    Next

                                    '親子関係
                                    For Each r As Riser In _ts.Risers
                                        If r.InItems.Count > 0 AndAlso
                                           TypeOf r.InItems(0) Is Tube Then

                                            If r.HasReducer Then

                                                'UP
                                                Dim ct As Tube = CType(r.InItems(0), Tube)
                                                If ct.RenewalLiquidPipe.Length > 0 Then
                                                    If _rTube.LiquidSize = CDbl(ct.RenewalLiquidPipe) Then
                                                        _rTube.Length += CDbl(Math.Round(r.UpStreamLength, 1, MidpointRounding.AwayFromZero))
                                                    End If
                                                End If

                                                'DOWN
                                                If r.ConnectedRiser IsNot Nothing Then
                                                    If r.ConnectedRiser.OutItems.Count > 0 AndAlso
                                                       TypeOf r.ConnectedRiser.OutItems(0) Is Tube Then
                                                        Dim ct1 As Tube = CType(r.ConnectedRiser.OutItems(0), Tube)

                                                        If ct1.RenewalLiquidPipe.Length > 0 Then
                                                            If _rTube.LiquidSize = CDbl(ct1.RenewalLiquidPipe) Then
                                                                _rTube.Length += CDbl(Math.Round(r.DownStreamLength, 1, MidpointRounding.AwayFromZero))
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            Else 'ReducerがNG
                                                '親の長さはBetweenRiserHeight
                                                Dim ct As Tube = CType(r.InItems(0), Tube)
                                                If ct.RenewalLiquidPipe.Length > 0 Then
                                                    If _rTube.LiquidSize = CDbl(ct.RenewalLiquidPipe) Then
                                                        _rTube.Length += Math.Round(r.GetBetweenRiserHeight(), 1, MidpointRounding.AwayFromZero)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    'updowns

                                    For Each ud As UpDown In _ts.UpDowns
                                        If ud.HasReducer Then

                                            '小径でのアップダウンであって、大径側は変わらない
                                            'UP
                                            If ud.InItems.Count > 0 AndAlso
                                                TypeOf ud.InItems(0) Is Tube Then
                                                Dim ct As Tube = CType(ud.InItems(0), Tube)
                                                If ct.RenewalLiquidPipe.Length > 0 Then
                                                    If _rTube.LiquidSize = CDbl(ct.RenewalLiquidPipe) Then
                                                        _rTube.Length += CDbl(Math.Round(ud.UpStreamLength, 1, MidpointRounding.AwayFromZero))
                                                    End If
                                                End If
                                            End If

                                            'DOWN
                                            If ud.OutItems.Count > 0 AndAlso
                                               TypeOf ud.OutItems(0) Is Tube Then
                                                Dim ct As Tube = CType(ud.OutItems(0), Tube)
                                                If ct.RenewalLiquidPipe.Length > 0 Then
                                                    If _rTube.LiquidSize = CDbl(ct.RenewalLiquidPipe) Then
                                                        _rTube.Length += CDbl(Math.Round(ud.DownStreamLength, 1, MidpointRounding.AwayFromZero))
                                                    End If
                                                End If
                                            End If

                                        Else 'Reducerを使用しないアップダウン

                                            '親の長さはUpDownHeight
                                            If ud.InItems.Count > 0 AndAlso
                                                TypeOf ud.InItems(0) Is Tube Then
                                                Dim ct As Tube = CType(ud.InItems(0), Tube)
                                                If ct.RenewalLiquidPipe.Length > 0 Then
                                                    If _rTube.LiquidSize = CDbl(ct.RenewalLiquidPipe) Then
                                                        _rTube.Length += CDbl(Math.Round(Math.Abs(ud.UpDownHeight), 1, MidpointRounding.AwayFromZero))
                                                    End If
                                                End If
                                            End If

                                        End If
                                    Next

                                ' Outside domestic mode no pipe lengths are gathered, so every
                                ' length and subtotal stays 0 and the data cells print "-".
                                Case Else

                            End Select
                            ' Subtotal in kg is rate times metres; for 12.7 mm at 0.128 kg/m with
                            ' 10.5 m gathered, it is 1.344.
                            _rTube.TotalAddGaz = _rTube.AddGaz * _rTube.Length
                            _renTubingList.Add(_rTube)
                        Next
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _ts.IsUXEquipment1600 Then
                            isWriteEquipment1600BrunchNumber = Not isWriteEquipment1600BrunchNumber
                        End If
                    Else
                        ' Non-renewal UX systems flip the flag too, so they still take two column
                        ' slots and the three passes stay in step.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                            _ts.IsUXEquipment1600 Then
                            If Not isWriteEquipment1600BrunchNumber Then
                                isWriteEquipment1600BrunchNumber = True
                            ElseIf isWriteEquipment1600BrunchNumber Then
                                isWriteEquipment1600BrunchNumber = False
                            End If
                        End If
                    End If

                    ' Domestic mode moves to the next system only when the flag is back to False.
                    ' With systems A, B(UX), C, the slots become A, B①, B②, C. Overseas mode
                    ' always moves on.
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If Not isWriteEquipment1600BrunchNumber Then
                                tubingSystemIndex += 1
                            End If

                        Case Root.ApplicationModeKeys.海外版

                            tubingSystemIndex += 1

                    End Select

                    ' Each slot z is visited once per block, so the ContainsKey check never
                    ' rejects an entry here; only renewal systems produce a list.
                    If _renTubingList.Count > 0 AndAlso Not denseTubeList.ContainsKey(z) Then
                        denseTubeList.Add(z, _renTubingList)
                    End If
                Next '追加冷媒量 Main処理 テーブル外

                ' Undoes the index and flag moves made while totalling, so the header pass starts
                ' again at the block's first system.
                tubingSystemIndex = tubingSystemIndexBackup
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    isWriteEquipment1600BrunchNumber = isWriteEquipment1600BrunchNumberBackup1
                End If

                ' The block starts where the previous block, or the half-line gap, left the
                ' underline.
                _currentTableTopLine = _currentTableUnderLine

                If Not getBlockSize Then

                    stringHelapler = "液管サイズ"
                    _textSize = .MeasureString(stringHelapler, _normalFont)
                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                       columnDic(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                       _currentTableTopLine + _normalFontMarginTop)

                    stringHelapler = "(mmφ)"
                    _textSize = .MeasureString(stringHelapler, _normalFont)
                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                       columnDic(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                       _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                    stringHelapler = "追加冷媒量"
                    _textSize = .MeasureString(stringHelapler, _normalFont)
                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                       columnDic(RenewalTubeColumnsHeader.追加冷媒量).Center - (_textSize.Width / 2), _
                       _currentTableTopLine + _normalFontMarginTop)

                    stringHelapler = "(kg/ｍ)"
                    _textSize = .MeasureString(stringHelapler, _normalFont)
                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                       columnDic(RenewalTubeColumnsHeader.追加冷媒量).Center - (_textSize.Width / 2), _
                       _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                    ' Centred over the four system columns together, since _1 to _4 share the same
                    ' width and four times one width spans them all.
                    stringHelapler = "数量(ｍ) ／ 小計(kg)"
                    _textSize = .MeasureString(stringHelapler, _normalFont)
                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                           columnDic(RenewalTubeColumnsHeader._1).Left + (columnDic(RenewalTubeColumnsHeader._1).Width * 4 - _textSize.Width) / 2, _
                           _currentTableTopLine + _normalFontMarginTop)

                    For z = 0 To 3 '系統部分

                        If tubingSystemIndex > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim _ts As TubingSystem = _usedTubingSystems.Values(tubingSystemIndex)

                        If _ts.OperationMode = OperationModeKeys.リニューアル Then
                            ' Shows the system's 1-based position in its owning collection as two
                            ' digits, so position 4 prints "[05]".
                            stringHelapler = "[" + (_ts.OwnerCollection.IndexOf(_ts) + 1).ToString("00") + "]"

                            '国内UX設備の場合、文字列後部に①②
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _ts.IsUXEquipment1600 Then
                                ' The circled suffix marks which UX half this column holds, and
                                ' flipping here keeps ① and ② in order for the next slot.
                                If Not isWriteEquipment1600BrunchNumber Then
                                    stringHelapler = stringHelapler + "①"
                                    isWriteEquipment1600BrunchNumber = True
                                Else 'isWriteEquipment1600BrunchNumber = True
                                    stringHelapler = stringHelapler + "②"
                                    isWriteEquipment1600BrunchNumber = False
                                End If
                            End If

                            _textSize = .MeasureString(stringHelapler, _normalFont)
                            .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                    columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - (_textSize.Width / 2), _
                                    _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                        Else 'OperationMode <> Renewal
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _ts.IsUXEquipment1600 Then
                                If Not isWriteEquipment1600BrunchNumber Then
                                    isWriteEquipment1600BrunchNumber = True
                                ElseIf isWriteEquipment1600BrunchNumber Then
                                    isWriteEquipment1600BrunchNumber = False
                                End If
                            End If
                        End If

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If Not isWriteEquipment1600BrunchNumber Then
                                    tubingSystemIndex += 1
                                End If

                            Case Root.ApplicationModeKeys.海外版

                                tubingSystemIndex += 1

                        End Select

                    Next '追加冷媒量　系統部分　ヘッダー

                    ' When UX systems exist, the index and flag reached after four header slots
                    ' are kept for the next block. Two-column UX systems mean four slots can cover
                    ' fewer than four systems.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If uXEquipment1600Exist Then
                            tubingSystemIndexEquipment1600Prev = tubingSystemIndex 'ヘッダー部分での系統indexというか Iteratorを保存
                            resetTubingSysyemIndexEquipment1600Prev = isWriteEquipment1600BrunchNumber
                        End If
                        isWriteEquipment1600BrunchNumber = isWriteEquipment1600BrunchNumberBackup1
                    End If

                    tubingSystemIndex = tubingSystemIndexBackup

                    '枠
                    .DrawLine(_linePen, columnDic(RenewalTubeColumnsHeader._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight) 'middle
                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2) 'bottom

                End If

                ' Data rows begin two font heights below the block's top, under the two-line
                ' header.
                _currentY = _currentTableTopLine + _normalFontHeight * 2


                ' ytemp walks the size and rate columns separately, so _currentY can be advanced
                ' one row per size in the next loop, in measure mode as well.
                If Not getBlockSize Then
                    'データ
                    Dim ytemp As Single = _currentY

                    For l = 0 To addTubeSize.Length - 1  '液管サイズ
                        '外径
                        stringHelapler = addTubeSize(l).ToString("0.00")
                        _textSize = .MeasureString(stringHelapler, _normalFont)
                        .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                columnDic(RenewalTubeColumnsHeader.液管サイズ).Center - (_textSize.Width / 2), _
                                ytemp + _normalFontMarginTop)

                        '長さあたり追加冷媒量
                        stringHelapler = addAddChargeWithBRList(l).ToString("0.000")
                        _textSize = .MeasureString(stringHelapler, _normalFont)
                        .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                columnDic(RenewalTubeColumnsHeader.追加冷媒量).Center - (_textSize.Width / 2), _
                                ytemp + _normalFontMarginTop)

                        ytemp += _normalFontHeight
                    Next
                End If '系統部分　データ部分

                ' _currentY moves one row per size even when measuring, so the measured height
                ' includes all seven data rows.
                For l = 0 To addTubeSize.Length - 1  '液管サイズ
                    If Not getBlockSize Then
                        For z = 0 To 3 '系統部分　データ部分　系統部分

                            If denseTubeList.ContainsKey(z) Then

                                ' Index l picks the same size as this row because each list was
                                ' built in addTubeSize order.
                                Dim renT As _RenTube = denseTubeList(z)(l)

                                If tubingSystemIndex > _usedTubingSystems.Count - 1 Then
                                    Exit For
                                End If

                                ' The length goes right-aligned just left of the column centre, in
                                ' the left half. A zero length prints "-" placed around the middle
                                ' of that half.
                                If renT.Length > 0 Then

                                    '液管数量
                                    stringHelapler = renT.Length.ToString("0.0")
                                    _textSize = .MeasureString(stringHelapler, _normalFont)
                                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                                columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width - _normalFontWidth / 3, _
                                                _currentY + _normalFontMarginTop)

                                Else
                                    stringHelapler = "-"
                                    _textSize = .MeasureString(stringHelapler, _normalFont)
                                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                                columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _
                                                columnDic(RenewalTubeColumnsHeader._1).Width / 4 - (_normalFontWidth / 2), _
                                                _currentY + _normalFontMarginTop)

                                End If

                                ' The subtotal goes right-aligned against the column's right edge,
                                ' in the right half, and a zero subtotal prints "-" centred in
                                ' that half; overseas columns always show "-".
                                If renT.TotalAddGaz > 0 Then

                                    '小計
                                    stringHelapler = renT.TotalAddGaz.ToString("0.000")
                                    _textSize = .MeasureString(stringHelapler, _normalFont)
                                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                                columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Right - _textSize.Width - _normalFontWidth / 3, _
                                                _currentY + _normalFontMarginTop)

                                Else
                                    stringHelapler = "-"
                                    _textSize = .MeasureString(stringHelapler, _normalFont)

                                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                                                columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center + _
                                                columnDic(RenewalTubeColumnsHeader._1).Width / 4 - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)

                                End If

                            End If
                        Next '系統部分　データ部分　系統部分

                        ' Resets the index and flag after every size row, so the next size row
                        ' begins again at the block's first system.
                        tubingSystemIndex = tubingSystemIndexBackup
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            isWriteEquipment1600BrunchNumber = isWriteEquipment1600BrunchNumberBackup1
                        End If
                    End If

                    _currentY += _normalFontHeight
                Next '追加冷媒量枠線　データ部分

                ' The bottom line leaves room for the summary rows: six in domestic mode,
                ' including the factory-charge note row, and five in overseas mode.
                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        _currentTableUnderLine = _currentY + (_normalFontHeight * 6)

                    Case Root.ApplicationModeKeys.海外版
                        _currentTableUnderLine = _currentY + (_normalFontHeight * 5)
                End Select

                ' One more row is reserved for the grand total, which prints six rows below the
                ' data.
                If isDrawGrandTotal Then
                    _currentTableUnderLine += _normalFontHeight
                End If

                'システム用途に追加冷媒量が入力されている
                Dim isDrawSystemChargeAddCharge As Boolean = False
                For Each ts As TubingSystem In _usedTubingSystems.Values
                    If ts.OperationMode = OperationModeKeys.リニューアル Then
                        If ts.OutdoorUnitDivision.SystemAddChargeList IsNot Nothing Then
                            isDrawSystemChargeAddCharge = True
                            ' When any renewal system has a system charge list, the bottom line is
                            ' kept at least four summary rows below the data, without reducing the
                            ' height set above.
                            _currentTableUnderLine = Math.Max(_currentTableUnderLine, _currentY + (_normalFontHeight * 4))
                            Exit For
                        End If
                    End If
                Next

                ' The two left column lines run only through the header and data, since the
                ' summary labels span both columns below them.
                If Not getBlockSize Then
                    '枠線
                    .DrawLine(_linePen, columnDic(RenewalTubeColumnsHeader.液管サイズ).Left,
                              _currentTableTopLine, columnDic(RenewalTubeColumnsHeader.液管サイズ).Left,
                              _currentY)

                    .DrawLine(_linePen, columnDic(RenewalTubeColumnsHeader.追加冷媒量).Left,
                              _currentTableTopLine, columnDic(RenewalTubeColumnsHeader.追加冷媒量).Left,
                              _currentY)

                    ' Only the first system column's left line starts at the block top; the others
                    ' start one row lower, leaving the top header row as one cell over all four
                    ' system columns.
                    For z = 0 To 3
                        Select Case z
                            Case 0
                                .DrawLine(_linePen, columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Left,
                                                   _currentTableTopLine, columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Left,
                                                   _currentTableUnderLine)

                            Case Else '1-3
                                .DrawLine(_linePen, columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Left,
                                   _currentTableTopLine + _normalFontHeight,
                                   columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Left,
                                   _currentTableUnderLine)
                        End Select

                        ' The centre line of each system column separates length from subtotal,
                        ' and runs only from below the header to the end of the data rows.
                        .DrawLine(_linePen,
                                  columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Left + columnDic(RenewalTubeColumnsHeader._1).Width / 2,
                                  _currentTableTopLine + _normalFontHeight * 2,
                                  columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Left + columnDic(RenewalTubeColumnsHeader._1).Width / 2,
                                  _currentY)

                    Next

                    ' Horizontal lines close the data and the first four summary rows. No line is
                    ' drawn at five rows, so in domestic mode the total value at 4.5 rows sits
                    ' across the label row and the note row.
                    .DrawLine(_linePen, _infoArea.Left,
                              _currentY, _infoArea.Right,
                              _currentY)

                    .DrawLine(_linePen, _infoArea.Left,
                              _currentY + _normalFontHeight, _infoArea.Right,
                              _currentY + _normalFontHeight)

                    .DrawLine(_linePen, _infoArea.Left,
                              _currentY + _normalFontHeight * 2, _infoArea.Right,
                              _currentY + _normalFontHeight * 2)

                    .DrawLine(_linePen, _infoArea.Left,
                              _currentY + _normalFontHeight * 3, _infoArea.Right,
                              _currentY + _normalFontHeight * 3)

                    .DrawLine(_linePen, _infoArea.Left,
                              _currentY + _normalFontHeight * 4, _infoArea.Right,
                              _currentY + _normalFontHeight * 4)

                    If isDrawGrandTotal Then

                        .DrawLine(_linePen, _infoArea.Left,
                              _currentY + _normalFontHeight * 6, _infoArea.Right,
                              _currentY + _normalFontHeight * 6)
                    End If

                    '集計部分の項目
                    stringHelapler = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                    _textSize = .MeasureString(stringHelapler, _normalFont)

                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                        columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                        (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                        _currentY + _normalFontMarginTop)

                    stringHelapler = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
                    _textSize = .MeasureString(stringHelapler, _normalFont)

                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                        columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                        (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                        _currentY + _normalFontHeight + _normalFontMarginTop)

                    stringHelapler = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
                    _textSize = .MeasureString(stringHelapler, _normalFont)

                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                        columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                        (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                        _currentY + _normalFontHeight * 2 + _normalFontMarginTop)

                    stringHelapler = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
                    _textSize = .MeasureString(stringHelapler, _normalFont)

                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                        columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                        (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                        _currentY + _normalFontHeight * 3 + _normalFontMarginTop)

                    stringHelapler = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    _textSize = .MeasureString(stringHelapler, _normalFont)

                    .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                        columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                        (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                        _currentY + _normalFontHeight * 4 + _normalFontMarginTop)

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        stringHelapler = "（工場出荷時封入量は含まず）"
                        _textSize = .MeasureString(stringHelapler, _normalFont)

                        .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                            columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                            (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                            _currentY + _normalFontHeight * 5 + _normalFontMarginTop)
                    End If

                    If isDrawGrandTotal Then

                        stringHelapler = "総冷媒量(kg)"
                        _textSize = .MeasureString(stringHelapler, _normalFont)

                        .DrawString(stringHelapler, _normalFont, Brushes.Black, _
                            columnDic(RenewalTubeColumnsHeader.液管サイズ).Left +
                            (columnDic(RenewalTubeColumnsHeader.液管サイズ).Width + columnDic(RenewalTubeColumnsHeader.追加冷媒量).Width - _textSize.Width) / 2,
                            _currentY + _normalFontHeight * 6 + _normalFontMarginTop)

                    End If

                    ' The summary pass walks the block's systems once more, again from the saved
                    ' index and flag, so each figure lands under its own header.
                    For z = 0 To 3 '系統部分　集計部分

                        If tubingSystemIndex > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If

                        Dim _ts As TubingSystem = _usedTubingSystems.Values(tubingSystemIndex)
                        ' Numbers in the summary rows are right-aligned to this edge, one third of
                        ' a system width in from the column's right side, shifted back by half a
                        ' character width.
                        Dim numberRightEdge = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Right - columnDic(RenewalTubeColumnsHeader._1).Width / 3 + (_normalFontWidth / 2)

                        ' Summary figures print only for renewal systems with an outdoor unit
                        ' division; other slots stay blank but still move the index and flag.
                        If _ts.OutdoorUnitDivision IsNot Nothing AndAlso
                           _ts.OperationMode = OperationModeKeys.リニューアル Then

                            Dim tempY = _currentY
                            Dim TempX = numberRightEdge
                            '追加冷媒量　最大
                            Dim addCharge1 As Double = _ts.AdditionalChargeAmount

                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _ts.IsUXEquipment1600 Then
                                If isWriteEquipment1600BrunchNumber Then
                                    addCharge1 = _ts.Eq1600AdditionalChargeAmount(2)
                                Else
                                    addCharge1 = _ts.Eq1600AdditionalChargeAmount(1)
                                End If
                            End If

                            ' A zero charge prints "-" and leaves the factory, additional and
                            ' ice-storage figures at 0 below.
                            If addCharge1 = 0 Then
                                stringHelapler = "-"
                            Else
                                stringHelapler = addCharge1.ToString("#0.000")
                            End If

                            '工場出荷時封入量
                            Dim addCharge2 As Double = 0

                            If addCharge1 <> 0 Then
                                ' The factory charge is reduced only when the chargeless value is
                                ' valid and there is at least one indoor unit. The master value
                                ' is divided by 1000 and negated, so 1500 becomes -1.500.
                                If _ts.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant AndAlso _ts.IndoorUnits.Count > 0 Then
                                    addCharge2 = 0

                                    Select Case _ts.IndoorUnits.Count
                                        Case 1
                                            addCharge2 = _ts.OutdoorUnits.Typical.Master.ChargelessRefrigerantSingle
                                        Case 2
                                            addCharge2 = _ts.OutdoorUnits.Typical.Master.ChargelessRefrigerantTwin
                                        Case Else
                                            addCharge2 = _ts.OutdoorUnits.Typical.Master.ChargelessRefrigerantOverTriple
                                    End Select

                                    addCharge2 = addCharge2 / 1000 * (-1)
                                Else
                                    '外部入力値
                                    Dim tempAddcharge1 = _ts.AdditionalRefrigerantAmountOfOutdoorUnit
                                    If tempAddcharge1 > 0 Then
                                        addCharge2 = tempAddcharge1
                                    Else
                                        '計算値 '計算書の値をそのまま取得
                                        addCharge2 = _ts.InitialChargeAmount
                                    End If
                                End If
                            End If

                            '追加充填量
                            Dim addCharge3 As Double = 0

                            ' The extra fill is computed only in domestic mode for the listed PAC
                            ' groups as 0.1 × total cooling capacity + 0.3, halved for UX systems
                            ' and rounded to two decimals. A total of 28 gives 3.1, or 1.55 for a
                            ' UX system.
                            If addCharge1 <> 0 Then
                                Select Case _ts.OutdoorUnitDivision.GroupKey
                                    Case OutdoorUnitGroupKeys.PAC_E形グリーンマルチ,
                                        OutdoorUnitGroupKeys.PAC_UX4_2WAY,
                                        OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                                        OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用,
                                        OutdoorUnitGroupKeys.PAC_UX4_設備用 '3.2.3
                                        Dim sumIndoorCapa As Decimal = 0
                                        For Each ind As IndoorUnit In _ts.IndoorUnits
                                            sumIndoorCapa += ind.GetCapacity(CoolHeatKeys.冷房)
                                        Next

                                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            Dim Equipment1600Division = 1
                                            If _ts.IsUXEquipment1600 Then
                                                Equipment1600Division = 2
                                            End If

                                            addCharge3 = Math.Round(((0.1 * CDbl(sumIndoorCapa)) + 0.3) / Equipment1600Division, 2)
                                        End If


                                    Case OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                                         OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                                         OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                                         OutdoorUnitGroupKeys.PAC_UX5_2WAY,
                                         OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                                         OutdoorUnitGroupKeys.PAC_UXPR5_2WAY,
                                         OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                                         OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用,
                                         OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                                         OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル '3.2.4
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            Dim sumIndoorCapa As Decimal = 0
                                            For Each ind As IndoorUnit In _ts.IndoorUnits
                                                sumIndoorCapa += ind.GetCapacity(CoolHeatKeys.冷房)
                                            Next

                                            Dim Equipment1600Division = 1
                                            If _ts.IsUXEquipment1600 Then
                                                Equipment1600Division = 2
                                            End If

                                            addCharge3 = Math.Round(((0.1 * CDbl(sumIndoorCapa)) + 0.3) / Equipment1600Division, 2)
                                        End If
                                    Case OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
                                        addCharge3 = 0
                                    Case Else
                                End Select

                            End If

                            '追加充填量(蓄熱ユニット用）
                            Dim addCharge4 As Double = 0
                            ' Only a positive ice-storage amount is added; zero or negative values
                            ' leave addCharge4 at 0.
                            Dim addCharge5 As Double = _ts.AdditionalRefrigerantAmountOfIceThermalStorageUnit
                            If addCharge5 > 0 Then
                                addCharge4 = addCharge5
                            End If

                            ' Sum of the factory, extra fill and ice-storage figures, added to the
                            ' first charge for the total rows.
                            Dim addCharge6 = addCharge2 + addCharge3 + addCharge4

                            _textSize = .MeasureString(stringHelapler, _normalFont)
                            tempY = _currentY + _normalFontMarginTop

                            ' A "-" is centred in the column, while numbers are right-aligned to
                            ' numberRightEdge.
                            If stringHelapler = "-" Then
                                ' A "-" is centred in the column, while a number is placed so its
                                ' right side meets numberRightEdge.
                                TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                TempX = numberRightEdge - _textSize.Width
                            End If
                            .DrawString(stringHelapler, _normalFont, Brushes.Black, TempX, tempY)


                            ' Negative factory charges from the chargeless branch still print,
                            ' with their minus sign, since only exactly zero becomes "-".
                            Dim str2 = "-"
                            If addCharge2 <> 0 Then
                                str2 = addCharge2.ToString("#0.000")
                            End If

                            _textSize = .MeasureString(str2, _normalFont)
                            tempY = _currentY + _normalFontHeight + _normalFontMarginTop
                            If str2 = "-" Then
                                TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                TempX = numberRightEdge - _textSize.Width
                            End If
                            .DrawString(str2, _normalFont, Brushes.Black, TempX, tempY)

                            Dim str3 = "-"
                            If addCharge3 <> 0 Then
                                str3 = addCharge3.ToString("#0.000")
                            End If

                            _textSize = .MeasureString(str3, _normalFont)
                            tempY = _currentY + _normalFontHeight * 2 + _normalFontMarginTop
                            If str3 = "-" Then
                                TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                TempX = numberRightEdge - _textSize.Width
                            End If
                            .DrawString(str3, _normalFont, Brushes.Black, TempX, tempY)

                            Dim str4 = "-"
                            If addCharge4 <> 0 Then
                                str4 = addCharge4.ToString("#0.000")
                            End If

                            _textSize = .MeasureString(str4, _normalFont)
                            tempY = _currentY + _normalFontHeight * 3 + _normalFontMarginTop
                            If str4 = "-" Then
                                TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                TempX = numberRightEdge - _textSize.Width
                            End If
                            .DrawString(str4, _normalFont, Brushes.Black, TempX, tempY)

                            Dim addCharge7 As Decimal = 0
                            ' The system-use charge is read only when some renewal system has a
                            ' system charge list, and a positive value is drawn in the third
                            ' summary row.
                            If isDrawSystemChargeAddCharge Then
                                addCharge7 = _ts.GetSystemRefrigerantAddCharge
                                Dim str7 = "-"
                                If addCharge7 > 0 Then
                                    str7 = addCharge7.ToString("#0.000")
                                End If

                                _textSize = .MeasureString(str7, _normalFont)
                                tempY = _currentY + _normalFontHeight * 2 + _normalFontMarginTop
                                If str7 = "-" Then
                                    TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                                Else
                                    TempX = numberRightEdge - _textSize.Width
                                End If
                                .DrawString(str7, _normalFont, Brushes.Black, TempX, tempY)

                            End If


                            Dim str5 = "-"
                            ' The total is the first charge plus addCharge6 plus the system-use
                            ' charge. For 5.2 with a factory value of -1.5 it prints "3.700". A
                            ' zero sum prints "0.000" when the first charge was zero and "-"
                            ' otherwise.
                            If addCharge1 + addCharge6 + CDbl(addCharge7) <> 0 Then
                                Dim addCharge5D = addCharge1 + addCharge6 + CDbl(addCharge7)
                                str5 = addCharge5D.ToString("#0.000")
                            ElseIf addCharge1 = 0 Then
                                str5 = 0.ToString("#0.000")
                            End If
                            _textSize = .MeasureString(str5, _normalFont)
                            ' Domestic mode places the total half a row lower, across the label
                            ' row and the note row.
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    tempY = _currentY + _normalFontHeight * 4.5 + _normalFontMarginTop
                                Case Root.ApplicationModeKeys.海外版
                                    tempY = _currentY + _normalFontHeight * 4 + _normalFontMarginTop
                            End Select

                            If str5 = "-" Then
                                TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                            Else
                                TempX = numberRightEdge - _textSize.Width
                            End If
                            .DrawString(str5, _normalFont, Brushes.Black, TempX, tempY)

                            If isDrawGrandTotal Then
                                Dim str8 = "-"
                                ' The grand total adds the system's total initial charge to the
                                ' same sum, in the row reserved below the summary, with the same
                                ' zero rules.
                                If addCharge1 + addCharge6 + CDbl(addCharge7) + _ts.TotalInitialCharge <> 0 Then
                                    Dim addCharge8 = addCharge1 + addCharge6 + CDbl(addCharge7) + _ts.TotalInitialCharge
                                    str8 = addCharge8.ToString("#0.000")
                                ElseIf addCharge1 = 0 Then
                                    str8 = 0.ToString("#0.000")
                                End If

                                _textSize = .MeasureString(str8, _normalFont)
                                tempY = _currentY + _normalFontHeight * 6 + _normalFontMarginTop

                                If str8 = "-" Then
                                    TempX = columnDic(CType(2 + z, RenewalTubeColumnsHeader)).Center - _textSize.Width / 2
                                Else
                                    TempX = numberRightEdge - _textSize.Width
                                End If
                                .DrawString(str8, _normalFont, Brushes.Black, TempX, tempY)

                            End If

                        End If

                        ' Each UX slot flips the flag here whether or not anything was printed,
                        ' matching the flips made in the data and header passes.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _ts.IsUXEquipment1600 Then
                            If Not isWriteEquipment1600BrunchNumber Then
                                isWriteEquipment1600BrunchNumber = True
                            Else
                                isWriteEquipment1600BrunchNumber = False
                            End If
                        End If

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If Not isWriteEquipment1600BrunchNumber Then
                                    tubingSystemIndex += 1
                                End If

                            Case Root.ApplicationModeKeys.海外版
                                tubingSystemIndex += 1

                        End Select

                    Next '系統部分　集計部分

                    ' Restores the index and flag after the summary pass, ready for the
                    ' end-of-block step.
                    tubingSystemIndex = tubingSystemIndexBackup

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        isWriteEquipment1600BrunchNumber = isWriteEquipment1600BrunchNumberBackup1
                    End If

                    ' The outer frame spans from the block's top to the bottom line set for the
                    ' summary rows.
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine) '外枠
                End If

                ' The next block starts at this block's bottom line.
                _currentY = _currentTableUnderLine
                ' By default the next block begins four systems later.
                tubingSystemIndex += 4 '系統

                ' With UX systems in domestic mode, the index and flag saved after the header pass
                ' replace the four-system step. For A, B(UX), C, D the header slots cover A, B①,
                ' B② and C, so the next block starts at D.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If uXEquipment1600Exist Then
                        tubingSystemIndex = tubingSystemIndexEquipment1600Prev
                        isWriteEquipment1600BrunchNumber = resetTubingSysyemIndexEquipment1600Prev
                    End If
                End If

            Next '追加冷媒量 各シートごと表の上部から始む

        End With

        ' Returns the bottom of the last block. In measure mode the cursor fields are put back
        ' afterwards, so only the returned value shows the height.
        Dim returnLine = _currentTableUnderLine

        If getBlockSize Then
            _currentY = backY
            _currentTableTopLine = backTopLine
            _currentTableUnderLine = backUnderLine
        End If

        Return returnLine

    End Function

#End Region

End Class

End Namespace

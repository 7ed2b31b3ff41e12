' Draws three stacked tables onto the page Graphics of a print event: a limit-density check per
' tubing system, a tubing-size and additional-charge table, and a table of tubing-length check
' items. All three read and move the shared base-class layout fields _currentY,
' _currentTableTopLine and _currentTableUnderLine, so each table starts half a line below wherever
' the previous one ended. The two block methods lay the systems of _usedTubingSystems out four per
' block across _rowCount blocks. With getBlockSize True they skip the drawing calls but still
' advance the layout, return the bottom they reached, and restore the saved layout fields.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PrintObjects.PrintDocumentBase
''' <summary>
''' Overrides three table routines of the base capture-mode diagram; the constructor only forwards
''' its arguments, so all layout state and the system list come from the base class.
''' </summary>
Public Class PrintCaptureModeSystemDiagram_OS : Inherits PrintObjects.PrintCaptureModeSystemDiagram
    Sub New(ByVal root As Root, ByVal ts As DocumentObjects.TubingSystem)
        MyBase.New(root, ts)
    End Sub

    ''' <summary>
    ''' 最大冷媒量制限に関する印刷
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLimitDensity(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' The Graphics belongs to the print event; only the local reference is used and cleared at
        ' the end, nothing is disposed here.
        Dim g As Graphics = e.Graphics
        Dim s As String = ""

        '項目テーブルの描画
        Me._currentTableTopLine = Me._currentTableUnderLine + Me._normalFontHeight / 2
        Me._currentY = Me._currentTableTopLine

        ' Title text comes from the diagram text resources by index and is centred across the
        ' whole info area.
        s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 5)
        Me._textSize = g.MeasureString(s, Me._normalFont)
        ' Centring subtracts half the measured text width from the area midpoint: with an area
        ' left of 100, width 600 and text 120 wide, x = 100 + 300 - 60 = 340.
        g.DrawString(s, Me._normalFont, Brushes.Black, Me._infoArea.Left + Me._infoArea.Width / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)
        ' Data rows begin one font height below the title; the separator is drawn at that new y.
        Me._currentY += Me._normalFontHeight

        g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentY, Me._infoArea.Right, Me._currentY)

        'カラム情報
        Dim col As New SortedList(Of LimitDensityColumns, ColumnInfo)
        ' Two columns split the info area 47% / 53%; with a width of 600 that is 282 and 318, the
        ' second starting where the first ends.
        Dim cInfo As ColumnInfo = New ColumnInfo(Me._infoArea.Left, Me._infoArea.Width * 0.47)
        '系統表記
        col.Add(LimitDensityColumns.記号, cInfo)
        ' Each column's left edge is the previous column's left plus width, so the columns tile
        ' the area with no gaps.
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.53)
        col.Add(LimitDensityColumns.冷媒量_室容量, cInfo)

        'データ
        For j As Integer = 0 To Me._usedTubingSystems.Count - 1
            ' Systems are drawn in the sorted-list order of _usedTubingSystems, one text row per
            ' system.
            Dim ts As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(j)
            ' The loop walks the enum values from 0 up to 冷媒量_室容量, so every value in that range
            ' needs an entry in col, or the col(k) lookup below throws KeyNotFoundException.
            For k As LimitDensityColumns = 0 To LimitDensityColumns.冷媒量_室容量
                Select Case k
                    Case LimitDensityColumns.記号
                        ' The label is the system's 1-based position in its owning collection,
                        ' padded to two digits: position index 2 gives "[03] ".
                        s = String.Concat("[", (ts.OwnerCollection.IndexOf(ts) + 1).ToString("00"), "] ")
                        ' A room capacity of exactly zero skips the density comparison and appends
                        ' resource text 8 instead.
                        If ts.RoomCapacity = 0.0 Then
                            s = String.Concat(s, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 8))
                        Else
                            ' Density equal to the fixed LimitDensity value still takes the text 6
                            ' branch; only a strictly larger density selects text 7.
                            If ts.LimitDensity <= Utilitys.ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues(LimitValueKeys.LimitDensity)) Then
                                s = String.Concat(s, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 6))
                            Else
                                s = String.Concat(s, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 7))
                            End If
                        End If
                    Case LimitDensityColumns.冷媒量_室容量
                        If ts.OutdoorUnitDivision IsNot Nothing Then
                            ' The formatted resource receives the refrigerant amount to three
                            ' decimals and the room capacity to one, e.g. 12.3456 and 45 become
                            ' "12.346" and "45.0".
                            s = Me._root.TextManager.GetFormattedText(50325, New String() {ts.GetRefrigerantAmount(False, 0).ToString("0.000"), ts.RoomCapacity.ToString("0.0")})
                        End If
                End Select
                Me._textSize = g.MeasureString(s, Me._normalFont)
                ' Every cell is drawn half a character width inside its column's left edge.
                g.DrawString(s, Me._normalFont, Brushes.Black, col(k).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
            Next
            ' y advances once per system after both columns, so each system occupies exactly one
            ' row.
            Me._currentY += Me._normalFontHeight
        Next
        ' The table bottom becomes the last row's bottom; the next section and the frame below
        ' both use it.
        Me._currentTableUnderLine = Me._currentY
        Me._currentY = Me._currentTableUnderLine

        'テーブルを描画
        g.DrawRectangle(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine, Me._infoArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)
        ' Releases only the local reference; the Graphics object remains owned by the print event.
        g = Nothing
    End Sub
#Region "管・冷媒システム図"
    ''' <summary>
    ''' Draws, block by block, the balance-pipe rows, the fixed-tube rows with their lengths and
    ''' charge per metre, and a footer of per-system charge totals. Returns the bottom y of the last
    ''' block. In measuring mode the same y arithmetic runs without drawing and the layout fields
    ''' are put back afterwards.
    ''' </summary>
    Public Overrides Function SetTubingSize(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
        'メモ
        '新RBC連動したシステムをスキップする処理を追加
        If Me._root.RenewalSupported Then
            ' Counts RBC-linked systems so the whole table can be skipped when nothing else
            ' remains.
            Dim deleteTubingCount As Integer = 0
            For Each item As KeyValuePair(Of Integer, TubingSystem) In Me._usedTubingSystems
                If item.Value.OperationMode = OperationModeKeys.LinkedByRbc Then
                    deleteTubingCount += 1
                End If
            Next
            ' When every system is RBC-linked, which also holds for an empty list (0 = 0), the
            ' method returns 0 without moving any layout field; this check is only made when
            ' RenewalSupported is set.
            If deleteTubingCount = Me._usedTubingSystems.Count Then
                Return 0.0F
            End If
        End If

        ' Snapshot of the layout fields, restored at the end when the call only measures the block
        ' height.
        Dim currentY As Single = Me._currentY
        Dim tableUnderLine As Single = Me._currentTableUnderLine
        Dim tableTopLine As Single = Me._currentTableTopLine
        Dim g As Graphics = e.Graphics
        Dim s As String = ""
        ' Keyed by FixedTube.Key, so fixed-tube rows print in ascending key order within each
        ' block.
        Dim fixedTubes As New SortedList(Of Integer, FixedDataObjects.FixedTube)
        ' Distinct balance-pipe size strings for the current block; each one becomes one "BT" row.
        Dim foundPaths As New List(Of String) '見付けた配管の管径

        'カラム情報
        Dim col As New SortedList(Of TubingSizeColumnsHeader, ColumnInfo)
        ' Six columns take 10%, 30% and four times 15% of the width; with 600 that is 60, 180 and
        ' 90 each for the four system columns.
        Dim cInfo As ColumnInfo = New ColumnInfo(Me._infoArea.Left, Me._infoArea.Width * 0.1)
        '系統表記
        col.Add(TubingSizeColumnsHeader.記号, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.3)
        '液管
        col.Add(TubingSizeColumnsHeader.配管サイズ, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.15)
        '用途(下#1)
        col.Add(TubingSizeColumnsHeader._1, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.15)
        '用途(下#2)
        col.Add(TubingSizeColumnsHeader._2, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.15)
        '用途(下#3)
        col.Add(TubingSizeColumnsHeader._3, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.15)
        '用途(下#4)
        col.Add(TubingSizeColumnsHeader._4, cInfo)

        ' Index into _usedTubingSystems of the first system in the current block; it advances by
        ' four per block.
        Dim row As Integer = 0
        ' Half-line gap above the first block, separating it from the previous table.
        Me._currentTableUnderLine += Me._normalFontHeight / 2.0
        ' Each block covers systems row through row+3; indexes at or past Count are skipped by the
        ' guards, so with 6 systems the second block draws systems 4 and 5 and leaves two columns
        ' empty.
        For i As Integer = 1 To Me._rowCount
            '初期化
            Dim tA As Integer = row '系統アドレス
            ' Cleared per block so pipe sizes are collected only from the four systems being
            ' drawn.
            foundPaths.Clear()

            ' First pass over the block: collects balance-pipe sizes, skipping RBC-linked systems,
            ' IsUXEquipment1600 systems and systems with no SetOutdoorUnit.
            For z As Integer = 0 To 4 - 1
                If row <= Me._usedTubingSystems.Count - 1 Then
                    Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                    If ts1.OperationMode <> OperationModeKeys.LinkedByRbc Then
                        If Not ts1.IsUXEquipment1600 Then
                            ' Equal size strings are collapsed, so two systems sharing a
                            ' balance-pipe size produce a single row.
                            If ts1.SetOutdoorUnit IsNot Nothing AndAlso Not foundPaths.Contains(ts1.OutdoorUnitDivision.BalancePipeSize) Then '同じ管径は除外
                                foundPaths.Add(ts1.OutdoorUnitDivision.BalancePipeSize)
                            End If
                        End If
                    End If
                End If
                row += 1
            Next
            ' Every pass over the block advances row by four, so it is reset to the block start
            ' after each pass.
            row = tA

            ' Second pass gathers the distinct master tube definitions used by the block's non-RBC
            ' systems, from HR-box between-tubes and from ordinary tubes.
            fixedTubes.Clear()
            For z As Integer = 0 To 4 - 1
                If row <= Me._usedTubingSystems.Count - 1 Then
                    Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                    If ts1.OperationMode <> OperationModeKeys.LinkedByRbc Then


                        ' Only HR boxes that have a master and a between-tube definition
                        ' contribute a row.
                        For Each hrb As DocumentObjects.HRBox In ts1.HRBoxes
                            If hrb.Master IsNot Nothing Then
                                If hrb.Master.SetBetweenTube IsNot Nothing Then
                                    If Not fixedTubes.ContainsValue(hrb.Master.SetBetweenTube) Then fixedTubes.Add(hrb.Master.SetBetweenTube.Key, hrb.Master.SetBetweenTube)
                                End If
                            End If
                        Next
                        ' Tubes without a master definition are ignored and get no row.
                        For Each tube As DocumentObjects.Tube In ts1.Tubes
                            If tube.Master IsNot Nothing Then
                                If Not fixedTubes.ContainsValue(tube.Master) Then fixedTubes.Add(tube.Master.Key, tube.Master)
                            End If
                        Next
                    End If
                End If
                row += 1
            Next
            row = tA

            ' Each block starts where the previous block's footer ended.
            Me._currentTableTopLine = Me._currentTableUnderLine

            ' All header drawing is skipped when only measuring; the y arithmetic afterwards does
            ' not depend on it.
            If getBlockSize = False Then
                'ヘッダー『冷媒管（銅管）』の表示
                s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 19)
                Me._textSize = g.MeasureString(s, Me._normalFont)
                ' Shifting the row label down half a line centres it vertically across the two
                ' header rows.
                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontMarginTop)

                '『液管』の表示
                s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 13)
                Me._textSize = g.MeasureString(s, Me._normalFont)
                ' First header row of the size column; the second header row below it holds
                ' resource text 14.
                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.配管サイズ).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontMarginTop)

                '追加冷媒量
                s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 14)
                Me._textSize = g.MeasureString(s, Me._normalFont)
                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.配管サイズ).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontMarginTop)

                '追充填冷媒量[kg]
                s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 15)
                Me._textSize = g.MeasureString(s, Me._normalFont)
                ' The spanning title is centred over the four system columns together: with
                ' columns 90 wide and text 100 wide, it starts (360 - 100) / 2 = 130 past the
                ' first column's left edge.
                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1).Left + (col(TubingSizeColumnsHeader._1).Width * 4 - Me._textSize.Width) / 2, Me._currentTableTopLine + Me._normalFontMarginTop)

                ' Writes a "[NN]" label above each system column; RBC-linked systems leave their
                ' column header blank.
                For z As Integer = 0 To 4 - 1
                    If row <= Me._usedTubingSystems.Count - 1 Then
                        Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                        If ts1.OperationMode <> OperationModeKeys.LinkedByRbc Then
                            s = "["
                            ' The owner collection is cast to TubingSystems; a different
                            ' collection type would make the cast throw.
                            Dim tsIndex As Integer = (CType(ts1.OwnerCollection, TubingSystems).IndexOf(ts1) + 1)
                            s += tsIndex.ToString("00") + "]"
                            Me._textSize = g.MeasureString(s, Me._normalFont)
                            ' Column keys are reached as _1 + z, which assumes _1 to _4 are
                            ' consecutive enum values.
                            g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + z).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontMarginTop)
                        End If
                    End If
                    row += 1
                Next
                row = tA

                ' The line under the spanning title covers only the four system columns; the
                ' full-width line below closes the two header rows.
                g.DrawLine(Me._linePen, col(TubingSizeColumnsHeader._1).Left, Me._currentTableTopLine + Me._normalFontHeight, Me._infoArea.Right, Me._currentTableTopLine + Me._normalFontHeight)
                g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine + Me._normalFontHeight * 2, Me._infoArea.Right, Me._currentTableTopLine + Me._normalFontHeight * 2)
            End If

            ' Data rows start two font heights below the block top, under both header rows.
            Me._currentY = Me._currentTableTopLine + Me._normalFontHeight * 2
            '必要な管径の数値を出力
            Dim addLine(3) As Double
            For j As Integer = 0 To 3
                addLine(j) = 0.0
            Next

            ' One row per collected pipe size; y still advances when measuring, so the row is
            ' counted in the block height.
            For Each pipeDia As String In foundPaths
                If getBlockSize = False Then
                    s = "BT"
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)

                    s = pipeDia
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)

                    ' Scans the block's columns; Exit For ends the scan after the first system
                    ' that has an outdoor unit division, so at most one column of a BT row
                    ' receives a value.
                    For y As Integer = 0 To 4 - 1
                        If row <= Me._usedTubingSystems.Count - 1 Then
                            Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                            If ts1.OutdoorUnitDivision IsNot Nothing Then
                                Dim totalLength As Double = 0

                                ' Only tubes marked as connected to the outdoor unit count, and
                                ' only when the system's balance-pipe size equals this row's size;
                                ' otherwise the length stays 0 and a dash is drawn.
                                If ts1.OutdoorUnitDivision.BalancePipeSize = pipeDia Then
                                    'なぜかとぶ？
                                    For Each tube As DocumentObjects.Tube In ts1.Tubes
                                        If tube.IsConnectOutdoorUnit Then
                                            totalLength += tube.Length
                                        End If
                                    Next
                                End If

                                ' Rounds half away from zero to one decimal: 2.25 becomes 2.3,
                                ' where the default banker's rounding would give 2.2.
                                totalLength = Math.Round(totalLength, 1, MidpointRounding.AwayFromZero)

                                ' Lengths go in the left half of the column, right-aligned a third
                                ' of a character left of the centre; zero shows as a dash instead.
                                If totalLength > 0.0 Then
                                    s = totalLength.ToString("0.0")
                                    Me._textSize = g.MeasureString(s, Me._normalFont)
                                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y).Center - Me._textSize.Width - Me._normalFontWidth / 3, Me._currentY + Me._normalFontMarginTop)
                                Else
                                    'データなし
                                    s = "-"
                                    Me._textSize = g.MeasureString(s, Me._normalFont)
                                    ' The dash sits a quarter column width left of centre; widths
                                    ' are taken from column _1, which works because all four
                                    ' system columns are equal.
                                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y).Center - col(TubingSizeColumnsHeader._1).Width / 4 - Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
                                End If
                                ' The right (charge) half of a BT row always shows a dash.
                                s = "-"
                                Me._textSize = g.MeasureString(s, Me._normalFont)
                                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y).Center + col(TubingSizeColumnsHeader._1).Width / 4 - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)

                                Exit For '異なる管径を見付けた場合終了
                            End If
                        End If

                        row += 1
                    Next
                    row = tA
                End If

                ' Each BT row is one font height tall regardless of how many columns were filled.
                Me._currentY += Me._normalFontHeight
            Next

            ' One row per distinct master tube definition collected for the block.
            For y As Integer = 0 To fixedTubes.Count - 1
                If getBlockSize = False Then
                    Dim fixedTube As FixedDataObjects.FixedTube = fixedTubes.Values(y)
                    ' The row label is the tube definition's Text; the size column joins its sizes
                    ' with " x ".
                    s = fixedTube.Text
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)
                    s = fixedTube.GetTubingSizeMergedText(" x ", False, False)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)

                    ' Fills the length and the charge per metre for this tube definition in each
                    ' system column.
                    For y2 As Integer = 0 To 4 - 1
                        If row <= Me._usedTubingSystems.Count - 1 Then
                            Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                            ' A system without an outdoor unit division ends the scan, leaving its
                            ' column and all later ones empty on this row.
                            If ts1.OutdoorUnitDivision IsNot Nothing Then
                                If ts1.OperationMode <> OperationModeKeys.LinkedByRbc Then
                                    '小数点第１位まで求める
                                    Dim length As Double = 0
                                    ' When flag ends up True, the charge per metre comes from the
                                    ' outdoor unit's AdditionalCharge / 1000 instead of the tube's
                                    ' AddCharge table.
                                    Dim flag As Boolean = False
                                    ' A system with exactly one tube always uses the outdoor-unit
                                    ' charge.
                                    If ts1.Tubes.Count = 1 Then
                                        flag = True
                                    End If
                                    '室外機は新タイプであるか？
                                    If ts1.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
                                        ' With one indoor unit the outdoor-unit charge is used.
                                        ' With several, it is used unless the block has more than
                                        ' one tube definition and a tube of this definition feeds
                                        ' an indoor unit directly.
                                        If ts1.IndoorUnits.Count > 1 Then
                                            flag = True

                                            ' Distinct master definitions among the system's
                                            ' tubes; a single one keeps flag True.
                                            Dim t As New List(Of FixedDataObjects.FixedTube)
                                            For Each tube As DocumentObjects.Tube In ts1.Tubes
                                                If tube.Master IsNot Nothing Then
                                                    If t.Contains(tube.Master) = False Then
                                                        t.Add(tube.Master)
                                                    End If
                                                End If
                                            Next

                                            If t.Count = 1 Then
                                                flag = True
                                            Else
                                                'チェック分岐、室内機に繋がっているか
                                                For Each tube As DocumentObjects.Tube In ts1.Tubes
                                                    ' Example: tube definitions A and B, this row is A,
                                                    ' and an A tube's first out-item is an IndoorUnit.
                                                    ' flag becomes False and the row uses A's AddCharge
                                                    ' value.
                                                    If tube.Master Is fixedTube Then
                                                        If tube.OutItems.Count > 0 Then
                                                            If TypeOf tube.OutItems.Item(0) Is IndoorUnit Then
                                                                flag = False
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Else
                                            flag = True
                                        End If
                                    End If

                                    ' Adds the system-wide HRBoxBetweenLength once per HR box
                                    ' whose between-tube definition is this row's, so two such HR
                                    ' boxes add it twice.
                                    For Each hrb As DocumentObjects.HRBox In ts1.HRBoxes
                                        If hrb.Master IsNot Nothing Then
                                            If hrb.Master.SetBetweenTube IsNot Nothing Then
                                                If hrb.Master.SetBetweenTube Is fixedTube Then
                                                    length += ts1.HRBoxBetweenLength
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Sums the lengths of tubes with this definition, plus reducer
                                    ' segments of the riser or up-down at either end.
                                    For Each tube As DocumentObjects.Tube In ts1.Tubes
                                        If tube.Master Is fixedTube Then
                                            length += tube.Length

                                            ' Only the first in-item is examined; a reducer
                                            ' fitting there adds its downstream length to this
                                            ' tube.
                                            If tube.InItems.Count > 0 Then
                                                If TypeOf tube.InItems(0) Is DocumentObjects.Riser Then
                                                    Dim riser As DocumentObjects.Riser = CType(tube.InItems(0), DocumentObjects.Riser)
                                                    If riser.HasReducer Then
                                                        length += riser.DownStreamLength
                                                    End If
                                                ElseIf TypeOf tube.InItems(0) Is DocumentObjects.UpDown Then
                                                    Dim updown As DocumentObjects.UpDown = CType(tube.InItems(0), DocumentObjects.UpDown)
                                                    If updown.HasReducer Then
                                                        length += updown.DownStreamLength
                                                    End If
                                                End If
                                            End If
                                            ' Likewise only the first out-item; a reducer fitting
                                            ' there adds its upstream length.
                                            If tube.OutItems.Count > 0 Then
                                                If TypeOf tube.OutItems.Item(0) Is DocumentObjects.Riser Then
                                                    Dim riser As DocumentObjects.Riser = CType(tube.OutItems(0), DocumentObjects.Riser)
                                                    If riser.HasReducer Then
                                                        length += riser.UpStreamLength
                                                    End If
                                                ElseIf TypeOf tube.OutItems.Item(0) Is DocumentObjects.UpDown Then
                                                    Dim updown As DocumentObjects.UpDown = CType(tube.OutItems(0), DocumentObjects.UpDown)
                                                    If updown.HasReducer Then
                                                        length += updown.UpStreamLength
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    'ライザー
                                    For Each riser As DocumentObjects.Riser In ts1.Risers
                                        ' Inside risers without a reducer count their height
                                        ' toward the tube feeding them. When the in-side is not a
                                        ' tube, the connected riser's outgoing tube and that
                                        ' riser's height are used.
                                        If riser.IsInsideRiser Then
                                            If riser.HasReducer = False Then
                                                If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems.Item(0) Is DocumentObjects.Tube Then
                                                    Dim tube As DocumentObjects.Tube = CType(riser.InItems.Item(0), DocumentObjects.Tube)
                                                    If tube.Master Is fixedTube Then
                                                        length += riser.GetBetweenRiserHeight
                                                    End If
                                                Else
                                                    '1個前のライザー
                                                    Dim beforeRiser As DocumentObjects.Riser = riser.ConnectedRiser
                                                    If beforeRiser.OutItems.Count > 0 Then
                                                        If TypeOf beforeRiser.OutItems.Item(0) Is DocumentObjects.Tube Then
                                                            Dim tube As DocumentObjects.Tube = CType(beforeRiser.OutItems.Item(0), DocumentObjects.Tube)
                                                            If tube.Master Is fixedTube Then
                                                                length += beforeRiser.GetBetweenRiserHeight
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    'アップダウン
                                    For Each updown As DocumentObjects.UpDown In ts1.UpDowns
                                        ' Up-downs without a reducer add their height to the tube
                                        ' on the in side, or failing that on the out side;
                                        ' Math.Abs makes a drop of -1.5 add 1.5.
                                        If updown.HasReducer = False Then
                                            If updown.InItems.Count > 0 AndAlso TypeOf updown.InItems.Item(0) Is DocumentObjects.Tube Then
                                                Dim tube As DocumentObjects.Tube = CType(updown.InItems.Item(0), DocumentObjects.Tube)
                                                If tube.Master Is fixedTube Then
                                                    length += Math.Abs(updown.UpDownHeight)
                                                End If
                                            Else
                                                If updown.OutItems.Count > 0 Then
                                                    If TypeOf updown.OutItems.Item(0) Is DocumentObjects.Tube Then
                                                        Dim tube As DocumentObjects.Tube = CType(updown.OutItems.Item(0), DocumentObjects.Tube)
                                                        If tube.Master Is fixedTube Then
                                                            length += Math.Abs(updown.UpDownHeight)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Same rounding as the BT rows: a sum of 3.5 + 0.75 = 4.25
                                    ' prints as 4.3.
                                    length = Math.Round(length, 1, MidpointRounding.AwayFromZero)
                                    ' A positive length goes right-aligned in the left half; zero
                                    ' shows a dash.
                                    If length > 0.0 Then
                                        s = length.ToString("0.0")
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y2).Center - Me._textSize.Width - Me._normalFontWidth / 3, Me._currentY + Me._normalFontMarginTop)
                                    Else
                                        'データなし
                                        s = "-"
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y2).Center - col(TubingSizeColumnsHeader._1).Width / 4 - Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
                                    End If

                                    ' The outdoor-unit charge is stored per 1000, so an
                                    ' AdditionalCharge of 20 prints as 0.020; length times that
                                    ' value accumulates into addLine for the column.
                                    If flag Then
                                        Dim decDensity As Decimal = (CDec(ts1.OutdoorUnits.Typical.Master.AdditionalCharge) / 1000)
                                        ' The display format is whatever
                                        ' PpgGlobalModule.ConvertFormat returns for "0.000".
                                        s = decDensity.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y2).Right - Me._textSize.Width - Me._normalFontWidth / 3, Me._currentY + Me._normalFontMarginTop)

                                        addLine(y2) += length * decDensity

                                    ElseIf fixedTube.AddCharge(ts1.OutdoorUnitDivision.AddChargeIndex) > 0.0 Then
                                        s = fixedTube.AddCharge(ts1.OutdoorUnitDivision.AddChargeIndex).ToString(PpgGlobalModule.ConvertFormat("0.000"))
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y2).Right - Me._textSize.Width - Me._normalFontWidth / 3, Me._currentY + Me._normalFontMarginTop)

                                        addLine(y2) += length * fixedTube.AddCharge(ts1.OutdoorUnitDivision.AddChargeIndex)
                                    Else
                                        ' No applicable charge: a dash is drawn a quarter column
                                        ' right of centre, in the charge half.
                                        s = "-"
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader._1 + y2).Center + col(TubingSizeColumnsHeader._1).Width / 4 - Me._textSize.Width / 2, Me._currentY + Me._normalFontMarginTop)
                                    End If

                                End If
                            Else
                                ' Ends the column scan for this fixed-tube row at the first system
                                ' with no outdoor unit division.
                                Exit For
                            End If
                        End If
                        row += 1
                    Next
                    row = tA
                End If

                ' Each fixed-tube row is one font height, counted in measuring mode too.
                Me._currentY += Me._normalFontHeight
            Next


            '室外機追加管　[m]
            Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight * 3

            ' The footer gets an extra row (four instead of three below the data) when any non-RBC
            ' system in the whole list, not just this block, has a SystemAddChargeList or belongs
            ' to group P80.
            Dim remarkUsed As Boolean = False
            For Each ts1 As DocumentObjects.TubingSystem In Me._usedTubingSystems.Values
                If ts1.OutdoorUnitDivision IsNot Nothing AndAlso ts1.OutdoorUnitDivision.SystemAddChargeList IsNot Nothing Then
                    If ts1.OperationMode <> OperationModeKeys.LinkedByRbc Then
                        remarkUsed = True
                        Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight * 4
                        Exit For
                    End If
                ElseIf ts1.OutdoorUnitDivision IsNot Nothing AndAlso ts1.OperationMode <> OperationModeKeys.LinkedByRbc AndAlso remarkUsed = False AndAlso ts1.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.P80 Then
                    remarkUsed = True
                    Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight * 4
                End If
            Next

            'テーブルの縦線を描画
            If getBlockSize = False Then
                ' x where the footer's sub-labels start: 57% of the first two columns' combined
                ' width. With 60 + 180 = 240 that is 136.8 past the left edge.
                Dim left As Single
                left = col(TubingSizeColumnsHeader.記号).Left + (col(TubingSizeColumnsHeader.記号).Width + col(TubingSizeColumnsHeader.配管サイズ).Width) * 0.57F
                ' The divider between label and size columns stops at the end of the data rows;
                ' the footer labels span both columns.
                g.DrawLine(Me._linePen, col(TubingSizeColumnsHeader.配管サイズ).Left, Me._currentTableTopLine, col(TubingSizeColumnsHeader.配管サイズ).Left, Me._currentY)
                For z As Integer = 0 To 4 - 1
                    ' The first system column's line starts at the block top; the others start one
                    ' row down, under the spanning title. All of them run through the footer to
                    ' the block bottom.
                    g.DrawLine(Me._linePen, col(TubingSizeColumnsHeader._1 + z).Left, Me._currentTableTopLine + If(z <> 0, Me._normalFontHeight, 0), col(TubingSizeColumnsHeader._1 + z).Left, Me._currentTableUnderLine)
                    ' The mid-column divider between length and charge exists only in the data
                    ' rows.
                    g.DrawLine(Me._linePen, col(TubingSizeColumnsHeader._1 + z).Left + col(TubingSizeColumnsHeader._1).Width / 2, Me._currentTableTopLine + Me._normalFontHeight * 2, col(TubingSizeColumnsHeader._1 + z).Left + col(TubingSizeColumnsHeader._1).Width / 2, Me._currentY)
                Next
                g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentY, Me._infoArea.Right, Me._currentY)

                ' The extra-row layout draws short dividers starting at the sub-label x with a
                ' vertical line there, then a full-width line above the total row. The plain
                ' layout has only two full-width footer lines.
                If remarkUsed Then
                    g.DrawLine(Me._linePen, left, Me._currentY + Me._normalFontHeight, Me._infoArea.Right, Me._currentY + Me._normalFontHeight)
                    g.DrawLine(Me._linePen, left, Me._currentY + Me._normalFontHeight * 2, Me._infoArea.Right, Me._currentY + Me._normalFontHeight * 2)
                    g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentY + Me._normalFontHeight * 3, Me._infoArea.Right, Me._currentY + Me._normalFontHeight * 3)
                    g.DrawLine(Me._linePen, left, Me._currentY, left, Me._currentY + Me._normalFontHeight * 3)
                Else
                    g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentY + Me._normalFontHeight, Me._infoArea.Right, Me._currentY + Me._normalFontHeight)
                    g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentY + Me._normalFontHeight * 2, Me._infoArea.Right, Me._currentY + Me._normalFontHeight * 2)
                End If

                '室外機追加管　[m]
                If remarkUsed Then
                    'タイトル
                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 48)
                    ' The two title lines sit half a row down so each straddles two of the three
                    ' footer rows on the left.
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, Me._infoArea.Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontMarginTop)

                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 49)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, Me._infoArea.Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontHeight + Me._normalFontHeight / 2 + Me._normalFontMarginTop)

                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 45)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    ' Three sub-labels, one per footer row, start just right of the sub-label x.
                    g.DrawString(s, Me._normalFont, Brushes.Black, left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)

                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 46)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontHeight + Me._normalFontMarginTop)

                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 47)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontMarginTop)

                    'データ行
                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    ' The total label goes in the fourth footer row, centred across the first two
                    ' columns.
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Left + (col(TubingSizeColumnsHeader.記号).Width + col(TubingSizeColumnsHeader.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontHeight * 3 + Me._normalFontMarginTop)
                Else
                    'タイトル
                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    ' Plain layout: two titles in the first two footer rows, centred across the
                    ' first two columns, with the total in the third.
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Left + (col(TubingSizeColumnsHeader.記号).Width + col(TubingSizeColumnsHeader.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontMarginTop)

                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 42)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Left + (col(TubingSizeColumnsHeader.記号).Width + col(TubingSizeColumnsHeader.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontHeight + Me._normalFontMarginTop)

                    'データ行
                    s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingSizeColumnsHeader.記号).Left + (col(TubingSizeColumnsHeader.記号).Width + col(TubingSizeColumnsHeader.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontMarginTop)
                End If

                ' Footer values per system column: adjusted charge, fill-up amount, optional
                ' system charge and total.
                For y As Integer = 0 To 4 - 1
                    If row <= Me._usedTubingSystems.Count - 1 Then
                        Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                        ' Numbers are right-aligned to this x: for a column with right edge 460,
                        ' width 90 and a character width of 8, x = 460 - 30 + 4 = 434.
                        Dim x As Single = col(TubingSizeColumnsHeader._1 + y).Right - col(TubingSizeColumnsHeader._1).Width / 3 + Me._normalFontWidth / 2

                        If ts1.OutdoorUnitDivision IsNot Nothing Then
                            If ts1.OperationMode <> OperationModeKeys.LinkedByRbc Then
                                Dim yy As Single = Me._currentY
                                Dim xx As Single = x
                                ' Starts from the system's additional charge amount before any
                                ' basic-refrigerant deduction.
                                Dim value As Double = ts1.AdditionalChargeAmount

                                'チャージ量の除外処理
                                If ts1.OutdoorUnitDivision.IsMulti = False And ts1.OutdoorUnits.Typical.Master.NonFillupLength = 0.0 Then
                                    If value < ts1.OutdoorUnits.Typical.Master.BasicRefrigerant Then
                                        value = 0
                                    Else
                                        value -= ts1.OutdoorUnits.Typical.Master.BasicRefrigerant
                                    End If
                                End If

                                ' Zero prints as a dash; any other value prints with three
                                ' decimals, e.g. 2.2 as "2.200".
                                If value = 0.0 Then
                                    s = "-"
                                Else
                                    s = value.ToString("#0.000")
                                End If

                                Dim fillupValue As Double = 0.0
                                '[PRODUCT FUNCTION]追加冷媒量を最大冷媒量に変更する
                                If ts1.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.TypeP125 And value <> 0.0 Then
                                    ' TypeP125 systems with a nonzero value use a fill-up derived
                                    ' from the connected indoor units; all other systems use
                                    ' stored amounts.
                                    Dim newValue As Decimal = 0

                                    '室内機連結データを求める
                                    For Each unit As IndoorUnit In ts1.IndoorUnits
                                        ' Sums UnitSize / 10 per indoor unit. Sizes 56 and 71 give
                                        ' 12.7, so the fill-up is 0.1 × 12.7 + 0.3 = 1.57, rounded
                                        ' to two decimals.
                                        newValue += CType((unit.Master.UnitSize / 10), Decimal)
                                    Next
                                    '最大冷媒量を求める
                                    fillupValue = Math.Round(0.1 * CType(newValue, Double) + 0.3, 2) '小数点第３位
                                Else
                                    ' A positive additional refrigerant amount wins; otherwise the
                                    ' initial charge amount is used.
                                    Dim additionalAmount As Double = ts1.AdditionalRefrigerantAmount
                                    If additionalAmount > 0 Then
                                        '追加冷媒量
                                        fillupValue = additionalAmount
                                    Else
                                        '初期冷媒量
                                        fillupValue = ts1.InitialChargeAmount
                                        ' P80Multi systems with more than one outdoor unit show
                                        ' the initial charge rounded to a whole number, half away
                                        ' from zero: 2.5 becomes 3.
                                        If ts1.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.P80Multi AndAlso ts1.OutdoorUnits.Count > 1 Then
                                            fillupValue = Math.Round(fillupValue, 0, MidpointRounding.AwayFromZero)
                                        End If
                                    End If

                                End If

                                ' First footer row: a dash is centred in the column, a number is
                                ' right-aligned to x.
                                Me._textSize = g.MeasureString(s, Me._normalFont)
                                yy = Me._currentY + Me._normalFontMarginTop
                                If s = "-" Then
                                    xx = col(TubingSizeColumnsHeader._1 + y).Center - Me._textSize.Width / 2
                                Else
                                    xx = x - Me._textSize.Width
                                End If
                                g.DrawString(s, Me._normalFont, Brushes.Black, xx, yy)

                                ' Second footer row holds the fill-up value, with a dash when it
                                ' is zero.
                                Dim fillString As String = "-"
                                If fillupValue <> 0.0 Then
                                    fillString = fillupValue.ToString("#0.000")
                                End If
                                Me._textSize = g.MeasureString(fillString, Me._normalFont)
                                yy = Me._currentY + Me._normalFontHeight + Me._normalFontMarginTop
                                If fillString = "-" Then
                                    xx = col(TubingSizeColumnsHeader._1 + y).Center - Me._textSize.Width / 2
                                Else
                                    xx = x - Me._textSize.Width
                                End If
                                g.DrawString(fillString, Me._normalFont, Brushes.Black, xx, yy)

                                '追加管
                                Dim systemValue As Decimal = 0
                                '追加注入量[kg]追加
                                If remarkUsed Then
                                    ' The system add charge is read and drawn only in the
                                    ' extra-row layout; otherwise it stays 0 and does not enter
                                    ' the total.
                                    systemValue = ts1.GetSystemRefrigerantAddCharge

                                    Dim systemString As String = "-"
                                    If systemValue > 0 Then
                                        systemString = systemValue.ToString("#0.000")
                                    End If
                                    Me._textSize = g.MeasureString(systemString, Me._normalFont)
                                    yy = Me._currentY + Me._normalFontHeight * 2 + Me._normalFontMarginTop
                                    If systemString = "-" Then
                                        xx = col(TubingSizeColumnsHeader._1 + y).Center - Me._textSize.Width / 2
                                    Else
                                        xx = x - Me._textSize.Width
                                    End If
                                    g.DrawString(systemString, Me._normalFont, Brushes.Black, xx, yy)
                                End If

                                Dim remark As String = "-"
                                ' The total is the sum of adjusted value, fill-up and system
                                ' charge.
                                Dim totalValue As Double = value + fillupValue + systemValue
                                ' The positivity test uses the total rounded to three decimals, so
                                ' a total of 0.0004 formats as "0.000" and counts as not positive.
                                If CDec(totalValue.ToString("#0.000")) > 0 Then
                                    totalValue = value + fillupValue + systemValue
                                    remark = totalValue.ToString("#0.000")
                                Else
                                    ' A non-positive total shows "0.000" when the adjusted value
                                    ' is zero, and stays a dash otherwise.
                                    If value = 0 Then
                                        Dim sW As Integer = 0
                                        remark = sW.ToString("#0.000")
                                    End If
                                End If
                                Me._textSize = g.MeasureString(remark, Me._normalFont)

                                ' The total lands in the fourth footer row in the extra-row layout
                                ' and in the third otherwise, matching the label positions above.
                                If remarkUsed Then
                                    yy = Me._currentY + Me._normalFontHeight * 3 + Me._normalFontMarginTop
                                Else
                                    yy = Me._currentY + Me._normalFontHeight * 2 + Me._normalFontMarginTop
                                End If
                                If remark = "-" Then
                                    xx = col(TubingSizeColumnsHeader._1 + y).Center - Me._textSize.Width / 2
                                Else
                                    xx = x - Me._textSize.Width
                                End If
                                g.DrawString(remark, Me._normalFont, Brushes.Black, xx, yy)
                            End If
                        End If
                    End If
                    row += 1
                Next
                row = tA

                ' Frames the whole block from its top through the footer.
                g.DrawRectangle(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine, Me._infoArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)
            End If
            ' The next block, or the next section, starts at this block's bottom.
            Me._currentY = Me._currentTableUnderLine

            ' Moves to the next four systems.
            row += 4 '行の更新
        Next
        g = Nothing

        ' The bottom of the last block. With _rowCount 0 this is the starting underline plus the
        ' half-line gap.
        Dim res As Single = Me._currentTableUnderLine

        ' Measuring must not disturb the page layout, so the saved fields are written back before
        ' returning.
        If getBlockSize Then
            Me._currentY = currentY
            Me._currentTableTopLine = tableTopLine
            Me._currentTableUnderLine = tableUnderLine
        End If

        Return res
    End Function


#End Region

#Region "冷媒管長"
    ''' <summary>
    ''' 冷媒管長及び一次冷媒量に関する印刷処理
    ''' </summary>
    ''' <param name="e"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SetRefrigerantTubingLength(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
        ' Draws, per block of four systems, one row for each length-check item type found in those
        ' systems, with value, min/max label and limit per column and a star on errors. The return
        ' value and layout restore work as in SetTubingSize.
        Dim currentY As Single = Me._currentY
        Dim tableUnderLine As Single = Me._currentTableUnderLine
        Dim tableTopLine As Single = Me._currentTableTopLine

        Dim s As String = ""
        Dim g As Graphics = e.Graphics
        Dim row As Integer = 0
        'テーブルヘッダの描画
        Me._currentTableUnderLine += Me._normalFontHeight / 2

        'カラム情報
        Dim col As New SortedList(Of TubingLengthColumns, ColumnInfo)
        ' Label column 38%, then four system columns of 15.5% each; with a width of 600 that is
        ' 228 and 93 apiece.
        Dim cInfo As ColumnInfo = New ColumnInfo(Me._infoArea.Left, Me._infoArea.Width * 0.38)
        '項目
        col.Add(TubingLengthColumns.許容範囲, cInfo)
        '数値
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.155)
        ' The system columns are added as _1 to _4 and later addressed as _1 + y, so their enum
        ' values must be consecutive.
        col.Add(TubingLengthColumns._1, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.155)
        col.Add(TubingLengthColumns._2, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.155)
        col.Add(TubingLengthColumns._3, cInfo)
        cInfo = New ColumnInfo(cInfo.Left + cInfo.Width, Me._infoArea.Width * 0.155)
        col.Add(TubingLengthColumns._4, cInfo)

        ' Same block scheme as the tubing table: systems row to row+3, with indexes past the end
        ' skipped.
        For i As Integer = 1 To Me._rowCount
            '初期化
            Dim tA As Integer = row '系統アドレス
            ' Each block starts at the previous bottom, the first one half a line below the
            ' preceding table.
            Me._currentTableTopLine = Me._currentTableUnderLine

            If getBlockSize = False Then
                ' Drawn half a row down so the row label is centred across both header rows.
                s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 27)
                Me._textSize = g.MeasureString(s, Me._normalFont)
                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns.許容範囲).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontMarginTop)

                '「室内機連結長」を描画
                s = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 29)
                Me._textSize = g.MeasureString(s, Me._normalFont)
                ' The spanning title is centred over the four system columns together.
                g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1).Left + (col(TubingLengthColumns._1).Width * 4 - Me._textSize.Width) / 2, Me._currentTableTopLine + Me._normalFontMarginTop)

                ' Here no operation-mode check is made, so every existing system in the block gets
                ' its "[NN]" header.
                For z As Integer = 0 To 4 - 1
                    If row <= Me._usedTubingSystems.Count - 1 Then
                        Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                        s = "["
                        Dim tsIndex As Integer = (CType(ts1.OwnerCollection, TubingSystems).IndexOf(ts1) + 1)
                        s += tsIndex.ToString("00") + "]"
                        Me._textSize = g.MeasureString(s, Me._normalFont)
                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + z).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontMarginTop)
                    End If
                    row += 1
                Next
                row = tA
                ' The first line closes only the spanning title over the system columns; the
                ' second closes the header across the full width.
                g.DrawLine(Me._linePen, col(TubingLengthColumns._1).Left, Me._currentTableTopLine + Me._normalFontHeight, Me._infoArea.Right, Me._currentTableTopLine + Me._normalFontHeight)
                g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine + Me._normalFontHeight * 2, Me._infoArea.Right, Me._currentTableTopLine + Me._normalFontHeight * 2)
            End If
            ' Item rows start two font heights below the block top.
            Me._currentY = Me._currentTableTopLine + Me._normalFontHeight * 2

            'PPG 冷媒管の管径情報取得
            Dim ra As New Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItemKeys)

            ' Collects each item type present in any of the block's systems; the dictionary is
            ' used only as a set of keys.
            For y As Integer = 0 To 4 - 1
                If row <= Me._usedTubingSystems.Count - 1 Then
                    Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                    For Each costData As TubingLengthCheckItem In ts1.LengthCheckItems.Values
                        If Not ra.ContainsKey(costData.ItemType) Then
                            ra.Add(costData.ItemType, costData.ItemType)
                        End If
                    Next
                End If
                row += 1
            Next
            row = tA

            For Each key As TubingLengthCheckItemKeys In ra.Keys
                If getBlockSize = False Then
                    ' A throwaway item is built from the key only to reach its TextKey for the row
                    ' label.
                    Dim pData As New TubingLengthCheckItem(key)
                    'タイトル
                    If key = TubingLengthCheckItemKeys.出荷時充填分 Then
                        ' Labels use resource ids next to TextKey: the label at TextKey, a
                        ' parenthesised suffix at TextKey + 2 and the min/max word at TextKey + 1.
                        ' 出荷時充填分 gets no suffix.
                        s = Me._root.TextManager.GetText(pData.TextKey)
                    Else
                        s = String.Concat(Me._root.TextManager.GetText(pData.TextKey), " (", Me._root.TextManager.GetText(CType(pData.TextKey, Integer) + 2), ")")
                    End If
                    Me._textSize = g.MeasureString(s, Me._normalFont)
                    ' This item's label is replaced by two fixed English lines; the first is drawn
                    ' here and y moves down, so the row takes two font heights.
                    If key = TubingLengthCheckItemKeys.吐出管追加冷媒量 Then
                        s = "Max. Additional refrigerant amount of"
                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns.許容範囲).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
                        Me._currentY += Me._normalFontHeight
                        s = "discharge tubing (" & Me._root.TextManager.GetText(CType(pData.TextKey, Integer) + 2) & ")"
                    End If

                    ' Draws the label, or the second line of the two-line label, half a character
                    ' inside the label column.
                    g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns.許容範囲).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)

                    '値
                    For y As Integer = 0 To 4 - 1
                        If row <= Me._usedTubingSystems.Count - 1 Then
                            Dim ts1 As DocumentObjects.TubingSystem = Me._usedTubingSystems.Values(row)
                            ' Finds this key's item in the system; Exit For stops at the first
                            ' match, so each system fills at most one cell per row.
                            For Each costItem As TubingLengthCheckItem In ts1.LengthCheckItems.Values
                                If costItem.ItemType = key Then
                                    '最大値・最小値単位の小数点位置求める
                                    Dim minmax_format As String = ""
                                    Dim val_format As String = ""
                                    ' Density and refrigerant-amount items get two decimals,
                                    ' everything else one: 3.456 prints "3.46" or "3.5".
                                    Select Case key
                                        Case TubingLengthCheckItemKeys.限界濃度 _
                                             , TubingLengthCheckItemKeys.限界濃度_最下階 _
                                             , TubingLengthCheckItemKeys.最大冷媒量 _
                                             , TubingLengthCheckItemKeys.総冷媒量 _
                                             , TubingLengthCheckItemKeys.吐出管追加冷媒量

                                            minmax_format = "0.00"
                                            val_format = "0.00"
                                        Case Else
                                            minmax_format = "0.0"
                                            val_format = minmax_format
                                    End Select


                                    Dim aResult As TubingSystem.AddChargeResult
                                    Dim addValue As Double = 0.0

                                    ' The minimum floor area layout: limit (MaxValue) left of
                                    ' centre, the min/max word in the middle, the actual Value on
                                    ' the right. A zero limit prints "No input" and a zero value
                                    ' prints "- - -".
                                    If costItem.ItemType = TubingLengthCheckItemKeys.室内最低床面積 Then
                                        If costItem.MaxValue = 0 Then
                                            s = "No input"
                                            Me._textSize = g.MeasureString(s, Me._normalFont)
                                            ' Right-aligned at a third of the column plus 1.15
                                            ' character widths: with width 93 and character width
                                            ' 8, the text ends 31 + 6 + 3.2 = 40.2 past the
                                            ' column's left edge.
                                            g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Left + col(TubingLengthColumns._1).Width / 3 - Me._textSize.Width + Me._normalFontWidth * 3 / 4 + CType(Me._normalFontWidth * 0.4, Single), Me._currentY + Me._normalFontMarginTop)
                                        Else
                                            s = costItem.MaxValue.ToString(minmax_format)
                                            Me._textSize = g.MeasureString(s, Me._normalFont)
                                            g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Left + col(TubingLengthColumns._1).Width / 3 - Me._textSize.Width + Me._normalFontWidth * 3 / 4 + CType(Me._normalFontWidth * 0.4, Single), Me._currentY + Me._normalFontMarginTop)
                                        End If

                                        'minまたはmax
                                        s = Me._root.TextManager.GetText(CType(costItem.TextKey, Integer) + 1)
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        ' The min/max word is centred, nudged right by 0.4 of a
                                        ' character to match the shifted numbers.
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Center - Me._textSize.Width / 2 + CType(Me._normalFontWidth * 0.4, Single), Me._currentY + Me._normalFontMarginTop)

                                        'メイン定義mm
                                        s = costItem.Value.ToString(val_format)
                                        If costItem.Value = 0 Then
                                            s = "- - -"
                                        End If
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        ' Right-hand values end a twelfth of a character width
                                        ' left of the column's right edge (-1/3 + 1/4).
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Right - Me._textSize.Width - Me._normalFontWidth / 3 + Me._normalFontWidth * 1 / 4, Me._currentY + Me._normalFontMarginTop)
                                    ElseIf costItem.ItemType = TubingLengthCheckItemKeys.出荷時充填分 Then
                                        '不足量を求める
                                        aResult = ts1.CalcAddChargeResults(0)
                                        '最大冷媒量-必要冷媒量
                                        addValue = ts1.LengthCheckItems.Item(TubingLengthCheckItemKeys.最大冷媒量).Value - CType(aResult.TotalAddCharge, Double) '不足量
                                        ' The shortfall is the 最大冷媒量 item's value minus the total
                                        ' additional charge from CalcAddChargeResults(0): 30.0 -
                                        ' 27.5 prints "2.5", since this key uses one decimal.
                                        s = addValue.ToString(minmax_format)
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Right - Me._textSize.Width - Me._normalFontWidth / 3 + Me._normalFontWidth * 1 / 4, Me._currentY + Me._normalFontMarginTop)
                                    Else
                                        'メイン定義mm
                                        s = costItem.Value.ToString(minmax_format)
                                        ' General items show Value on the left and the limit on
                                        ' the right, with the min/max word between them.
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Left + col(TubingLengthColumns._1).Width / 3 - Me._textSize.Width + Me._normalFontWidth * 3 / 4 + CType(Me._normalFontWidth * 0.4, Single), Me._currentY + Me._normalFontMarginTop)

                                        'minまたはmax
                                        s = Me._root.TextManager.GetText(CType(costItem.TextKey, Integer) + 1)
                                        Me._textSize = g.MeasureString(s, Me._normalFont)
                                        g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Center - Me._textSize.Width / 2 + CType(Me._normalFontWidth * 0.4, Single), Me._currentY + Me._normalFontMarginTop)

                                        ' 総冷媒量 shows no limit value on the right.
                                        If costItem.ItemType <> TubingLengthCheckItemKeys.総冷媒量 Then
                                            '最大値
                                            s = costItem.MaxValue.ToString(val_format)
                                            Me._textSize = g.MeasureString(s, Me._normalFont)
                                            g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Right - Me._textSize.Width - Me._normalFontWidth / 3 + Me._normalFontWidth * 1 / 4, Me._currentY + Me._normalFontMarginTop)
                                        End If
                                    End If

                                    ' Items flagged as errors get a "*" at the column's left edge.
                                    If costItem.IsError Then
                                        ' The empty branch suppresses the star for a floor-area
                                        ' item that has no input.
                                        If costItem.ItemType = TubingLengthCheckItemKeys.室内最低床面積 AndAlso costItem.MaxValue = 0 Then
                                        Else
                                            s = "*"
                                            Me._textSize = g.MeasureString(s, Me._normalFont)
                                            g.DrawString(s, Me._normalFont, Brushes.Black, col(TubingLengthColumns._1 + y).Left + Me._normalFontWidth / 5, Me._currentY + Me._normalFontMarginTop)
                                        End If
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        row += 1
                    Next
                    row = tA
                End If
                ' Every item row advances y, also when measuring, so it counts toward the returned
                ' height.
                Me._currentY += Me._normalFontHeight
            Next
            ' The block bottom is the bottom of its last item row.
            Me._currentTableUnderLine = Me._currentY

            If getBlockSize = False Then
                'テーブルの縦線を描画
                g.DrawLine(Me._linePen, col(TubingLengthColumns._1).Left, Me._currentTableTopLine, col(TubingLengthColumns._1).Left, Me._currentTableUnderLine)
                For z As Integer = 0 To 3 - 1
                    g.DrawLine(Me._linePen, col(TubingLengthColumns._2 + z).Left, Me._currentTableTopLine + Me._normalFontHeight, col(TubingLengthColumns._2 + z).Left, Me._currentTableUnderLine)
                Next
                ' Frames the block; the next block starts at its bottom.
                g.DrawRectangle(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine, Me._infoArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)
            End If
            Me._currentY = Me._currentTableUnderLine

            ' Moves to the next four systems.
            row += 4 '行の更新
        Next
        ' Clears only the local reference; the event still owns the Graphics.
        g = Nothing

        ' The returned value is the last block's bottom, or the half-line-shifted start when
        ' _rowCount is 0.
        Dim res As Single = Me._currentTableUnderLine

        ' In measuring mode the saved layout fields are restored so no position change leaks to
        ' later drawing.
        If getBlockSize Then
            Me._currentY = currentY
            Me._currentTableTopLine = tableTopLine
            Me._currentTableUnderLine = tableUnderLine
        End If

        Return res
    End Function

#End Region
End Class

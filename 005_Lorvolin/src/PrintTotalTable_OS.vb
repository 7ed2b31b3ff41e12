' Draws the tubing sections of the refrigerant piping total table into the right half of the draw
' area. There is an R410A table, an R32 table and a separate renewal table, and each has a two-row
' header, one or more rows per tube list entry, and a footer with the total additional charge. The
' methods share their vertical layout through _currentY, _currentTableTopLine and
' _currentTableUnderLine. Each table starts at _currentTableTopLine, moves _currentY down as it
' draws, and leaves its bottom edge in _currentTableUnderLine. When both refrigerant tables are
' drawn, the R32 table starts one font height below the R410A one. SetTubingListRenewal likewise
' starts one font height below whatever bottom edge the previous table left.
Imports PPGDS.Kernel
Imports How_To = PPGDS.Kernel.HowToFunctions

Imports PPGDS.Kernel.GlobalConstants
Imports PPGDS.Kernel.GlobalVariable
Imports System.Drawing
Imports System.Drawing.Printing
Imports Talvato.Kernel.AutoReplaceModule

''' <summary>
''' Overrides the tubing list sections of the total table. The fonts, pen, draw area, unit lists and
''' layout cursors it uses are class members, read and updated through Me rather than held as
''' locals.
''' </summary>
Public Class PrintTotalTable_OS
    Inherits PrintObjects.PrintTotalTable

#Region " Constructor"

    ''' <summary>
    ''' Passes root straight to the base constructor. The methods below read all their localized
    ''' texts through Me._root.TextManager.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        MyBase.New(root)
    End Sub

#End Region

    ''' <summary>
    ''' Offsets of the column and caption texts under TextResourceKeys.印刷_冷媒配管系統図集計表, the
    ''' same texts the base table takes for its model, size, length, charge and gas/liquid titles.
    ''' </summary>
    Private Enum TotalTableTitleOffsets
        ''' <summary>
        ''' Each value is passed as the third argument of TextManager.GetText together with
        ''' TestResourceOffsetKeys.Base, so changing a number selects a different text.
        ''' </summary>
        pipeLength = 9
        charge = 10
        unitModel = 18
        pipeSize = 19
        gasAndLiquid = 20
        totalPiping = 21
        total = 22
        refrigerant = 23
    End Enum

    ''' <summary>配管一覧を出力する</summary>
    Public Overrides Sub SetTubingList(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Draws the R410A table when _ulmR410A has tubing systems, then the R32 table when _ulmR32
        ' has any. With neither, nothing is drawn and the layout fields keep their incoming
        ' values. separator is shared by both blocks and puts " x " between pipe sizes.
        Dim str As String = ""
        Dim separator As String = " x "
        Dim gr As Graphics

        ' In the R410A block, the table top is whatever _currentTableTopLine held before this
        ' call. The block ends by storing its bottom edge in _currentTableUnderLine.
        If Me._ulmR410A.TubingSystems.Count > 0 Then
            gr = e.Graphics
            Me._currentY = Me._currentTableTopLine

            ' The four columns are keyed by TubingSizeColumns, so later code can look a column up
            ' by name or by its integer index.
            Dim cw As New SortedList(Of TubingSizeColumns, ColumnInfo)
            Dim cwInfo As ColumnInfo = Nothing
            ' The widths are a twelfth, a quarter, a twelfth and a twelfth of the area, which adds
            ' up to exactly half. With an area 1200 wide starting at 0, the columns start at 600,
            ' 700, 1000 and 1100, and the last one ends at 1200.
            cwInfo = New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, Me._drawArea.Width / 2 / 6)
            cw.Add(TubingSizeColumns.記号, cwInfo)
            cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 2)
            cw.Add(TubingSizeColumns.配管サイズ, cwInfo)
            cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 6)
            cw.Add(TubingSizeColumns.数量, cwInfo)
            cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 6)
            cw.Add(TubingSizeColumns.チャージ量, cwInfo)

            ' _currentX steps across the column boundaries in the header loop, so each vertical
            ' divider lands on the right edge of the column just handled.
            Me._currentX = Me._drawArea.Left + Me._drawArea.Width * 5 / 10

            ' The Select picks each title through the enum value of titleIndex. The caption and
            ' dividers drawn at index 2 assume the length column comes third and the charge column
            ' fourth.
            For titleIndex As Integer = 0 To 3
                Select Case CType(titleIndex, TubingSizeColumns)
                    Case TubingSizeColumns.記号
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.unitModel)
                    Case TubingSizeColumns.配管サイズ
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.pipeSize)
                    Case TubingSizeColumns.チャージ量
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.charge)
                    Case TubingSizeColumns.数量
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.pipeLength)
                End Select

                ' The header has two text rows. The first is at _currentY plus one top space, and
                ' the second is one font height and one more top space lower. The measured width
                ' centres each text on its column.
                Me._textSize = gr.MeasureString(str, Me._normalFont)

                ' The symbol column shows the refrigerant name on the first row and the unit model
                ' title on the second, so the title fetched in the Select is replaced before
                ' anything is drawn.
                If titleIndex = TubingSizeColumns.記号 Then
                    str = "R410A"
                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.unitModel)
                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                ElseIf titleIndex = TubingSizeColumns.配管サイズ Then
                    ' The size column puts the pipe size title on the first row and the gas/liquid
                    ' title beneath it.
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.gasAndLiquid)
                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                ElseIf titleIndex >= 2 Then
                    ' The length and charge titles go on the second row only, which leaves the
                    ' first row free for one caption spanning both columns.
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)

                    ' This caption is drawn once, at index 2, and centred on the combined width of
                    ' the length and charge columns measured from the size column's right edge.
                    If titleIndex = 2 Then
                        If Me._renewalIncluded Then
                            str = "リニューアル以外の合計"
                        Else
                            ' The format arguments are "01" and the document's tubing system count
                            ' padded to two digits. Three systems give "03", twelve give "12", and
                            ' 123 still prints in full.
                            str = Me._root.TextManager.GetFormattedText(TextResourceKeys.印刷_冷媒配管系統図集計表 + 17, (1).ToString("00"), Me._document.TubingSystems.Count.ToString("00"))
                        End If

                        Me._textSize = gr.MeasureString(str, Me._normalFont)
                        gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Right + (cw(TubingSizeColumns.数量).Width + cw(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
                    End If
                End If

                ' After columns 0 and 1, a full-height line runs from the table top through both
                ' header rows. After column 2, a rule separates the two header rows across the
                ' table, and only a second-row line splits length from charge, so the caption
                ' above stays unbroken. Nothing is drawn after column 3, because the outer
                ' rectangle closes that edge.
                If titleIndex < 3 Then
                    Me._currentX += cw(titleIndex).Width
                    If titleIndex = 2 Then
                        gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                        gr.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                    Else
                        gr.DrawLine(Me._linePen, Me._currentX, Me._currentTableTopLine, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                    End If
                End If
            Next titleIndex

            ' Moves below both header rows and rules off the header across the right half.
            Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2

            gr.DrawLine(Me._linePen, Me._drawArea.Right - (Me._drawArea.Width / 2), Me._currentY, Me._drawArea.Right, Me._currentY)

            ' Resets _currentX to the left edge of the table. The body rows below position
            ' themselves through cw, not through this cursor.
            Me._currentX = Me._drawArea.Right - (Me._drawArea.Width / 2)

            Dim str2 As String


            ' otList collects the distinct master tubes of 3-way tubes in every tubing system of
            ' _ulm that has at least one outdoor unit in the Package group. R410A entries whose
            ' tube is in this list get a second row below their first.
            Dim ltR410A As New List(Of DocumentObjects.TubingSystem)
            Dim otList As New List(Of FixedDataObjects.FixedTube)

            For Each cpTs As DocumentObjects.TubingSystem In _ulm.TubingSystems.Values
                For Each cpOu As DocumentObjects.OutdoorUnit In cpTs.OutdoorUnits
                    If cpOu.MasterDivision.GroupKey = OutdoorUnitGroupKeys.Package Then
                        For Each cpTb As DocumentObjects.Tube In cpTs.Tubes
                            If cpTb.Type = TubeTypes._3Way Then
                                ' Contains keeps each master only once. Without it, a system with
                                ' several Package outdoor units would add the same tubes again for
                                ' every such unit.
                                If Not otList.Contains(cpTb.Master) Then
                                    otList.Add(cpTb.Master)
                                End If
                            End If
                        Next cpTb
                    End If
                Next cpOu
            Next cpTs

            Dim siz As String
            Dim str3 As String
            siz = ""

            ' siz ends up as the longest size text, by character count, over _ulm.TubeList with
            ' "x" as separator. On equal lengths the earlier entry stays, because the comparison
            ' is strictly greater than.
            For Each keyValue As KeyValuePair(Of Integer, DocumentObjects.UnitListItem) In Me._ulm.TubeList
                Dim ft = DirectCast(keyValue.Value.LinkObject, FixedDataObjects.FixedTube)
                If ft.GetTubingSizeMergedText("x", False, False).Length > siz.Length Then
                    siz = ft.GetTubingSizeMergedText("x", False, False)
                End If
            Next keyValue

            Dim oKey As Boolean
            Dim additem As Integer

            Dim maxUnitWidths As Single = cw(TubingSizeColumns.配管サイズ).Width
            ' Measures that longest size text in the normal font, next to the size column's own
            ' width.
            Dim maxSizeWidths As Single = gr.MeasureString(siz, Me._normalFont).Width


            ' Each R410A tube list entry is drawn as a block, in the enumeration order of
            ' TubeList.
            For Each keyValue As KeyValuePair(Of Integer, DocumentObjects.UnitListItem) In Me._ulmR410A.TubeList
                Dim ft = DirectCast(keyValue.Value.LinkObject, FixedDataObjects.FixedTube)
                oKey = False

                oKey = otList.Contains(ft)
                ' additem is 1 for tubes found in otList, so the inner loop runs for i = 0 and 1
                ' and prints two rows. Otherwise it runs once.
                additem = CInt(If(oKey, 1, 0))

                For i As Integer = 0 To (additem)
                    ' The tube symbol is repeated on every row of the entry, centred in the symbol
                    ' column.
                    Me._textSize = gr.MeasureString(ft.Text, Me._normalFont)
                    gr.DrawString(ft.Text, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + _normalFontTopSpace)


                    ' Package 3-way tubes pass the flag pair (False, True) for their first row and
                    ' (True, False) for their second. Every other tube passes (False, False). Each
                    ' row shows whatever GetTubingSizeMergedText returns for those flags.
                    If (oKey) Then

                        If i = 0 Then
                            str3 = ft.GetTubingSizeMergedText(separator, False, True)
                        Else
                            str3 = ft.GetTubingSizeMergedText(separator, True, False)
                        End If
                    Else
                        str3 = ft.GetTubingSizeMergedText(separator, False, False)
                    End If


                    Me._textSize = gr.MeasureString(str3, Me._normalFont)
                    gr.DrawString(str3, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + _normalFontTopSpace)

                    ' The first row shows the entry's total length with one decimal, right-aligned
                    ' one normal font width inside the length column. For example, 12.34 prints as
                    ' "12.3" and 5 prints as "5.0".
                    If i = 0 Then
                        Dim printLen = keyValue.Value.LengthTotal
                        str2 = printLen.ToString("0.0")
                        Me._textSize = gr.MeasureString(str2, Me._normalFont)
                        gr.DrawString(str2, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.数量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)
                    Else
                        ' The second row takes its length from the entry of
                        ' _ulmR410AAddDischargePipe.TubeList whose tube text matches this tube's
                        ' text. With no match it stays "0.0", and with several matches the last
                        ' one enumerated wins.
                        str2 = "0.0"
                        For Each kvPair As KeyValuePair(Of Integer, DocumentObjects.UnitListItem) In Me._ulmR410AAddDischargePipe.TubeList
                            Dim ft2 = DirectCast(kvPair.Value.LinkObject, FixedDataObjects.FixedTube)
                            If ft.Text = ft2.Text Then
                                Dim printLen = kvPair.Value.LengthTotal
                                str2 = printLen.ToString("0.0")
                            End If
                        Next kvPair
                        Me._textSize = gr.MeasureString(str2, Me._normalFont)
                        gr.DrawString(str2, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.数量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)
                    End If
                    ' The charge column follows the same split. The first row shows the entry's
                    ' add charge text, and the second shows the tube's DischargePipeAddValue in
                    ' its default ToString form.
                    If i = 0 Then
                        str2 = keyValue.Value.AddChargeTotalText
                        Me._textSize = gr.MeasureString(str2, Me._normalFont)
                        gr.DrawString(str2, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)
                    Else
                        str2 = ft.DischargePipeAddValue.ToString()
                        Me._textSize = gr.MeasureString(str2, Me._normalFont)
                        gr.DrawString(str2, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)
                    End If


                    ' Each row is one font height plus one top space tall and is ruled off across
                    ' all four columns, including the second row of a two-row entry.
                    Me._currentY += Me._normalFontHeight + _normalFontTopSpace
                    gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Left, Me._currentY, cw(TubingSizeColumns.チャージ量).Right, Me._currentY)
                Next i

            Next keyValue

            ' These column dividers run through the header and body from the table top. The
            ' length/charge divider starts below the first header row so it does not cross the
            ' spanning caption.
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Right, Me._currentTableTopLine, cw(TubingSizeColumns.記号).Right, Me._currentY)
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Right, Me._currentTableTopLine, cw(TubingSizeColumns.配管サイズ).Right, Me._currentY)
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cw(TubingSizeColumns.数量).Right, Me._currentY)
            ' cY marks the bottom of the tube rows. The footer's only inner divider starts here.
            Dim cY As Single = Me._currentY

            ' In the footer, the two-line total label is centred over the symbol and size columns,
            ' starting one top space below the last row.
            Me._currentY += Me._normalFontTopSpace

            str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.totalPiping) _
                  & vbNewLine & Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.total)
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Left + (cw(TubingSizeColumns.記号).Width + cw(TubingSizeColumns.配管サイズ).Width) / 2 - Me._textSize.Width / 2, Me._currentY + _normalFontTopSpace)

            Dim sAdd As Double = _ulmR410A.TotalAddCharge

            ' The total add charge is printed with three decimals, for example 1.5 as "1.500". It
            ' is centred over the length and charge columns, level with the label's second line.
            str2 = sAdd.ToString("0.000")
            Me._textSize = gr.MeasureString(str2, Me._normalFont)
            gr.DrawString(str2, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Right + (cw(TubingSizeColumns.数量).Width + cw(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
            ' Moves down 1.5 font heights plus two top spaces before the refrigerant label row.
            Me._currentY += Me._normalFontHeight * 1.5F + Me._normalFontTopSpace * 2

            str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.refrigerant)
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Left + (cw(TubingSizeColumns.記号).Width + cw(TubingSizeColumns.配管サイズ).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
            ' _currentTableUnderLine becomes this table's bottom edge. The R32 block and
            ' SetTubingListRenewal place their tables relative to it.
            Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2

            ' The footer is split only at the size column's right edge, so each total spans both
            ' value columns. The rectangle then frames the whole right half from the table top
            ' down to the bottom edge.
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Right, cY, cw(TubingSizeColumns.配管サイズ).Right, Me._currentTableUnderLine)
            gr.DrawRectangle(Me._linePen, Me._drawArea.Right - (Me._drawArea.Width / 2), Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
            ' This clears only the local reference. The Graphics still belongs to e and is not
            ' disposed here.
            gr = Nothing
        End If
        ' The R32 block uses the same column layout, header and footer as the R410A block, with
        ' its rows and total taken from _ulmR32.
        If Me._ulmR32.TubingSystems.Count > 0 Then
            gr = e.Graphics
            ' If the R410A table was drawn, the R32 table starts one font height below that
            ' table's bottom edge and takes this as its own top. Otherwise it starts at the top
            ' set before the call.
            If Me._ulmR410A.TubingSystems.Count > 0 Then

                Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
                Me._currentTableTopLine = Me._currentY
            End If
            Me._currentY = Me._currentTableTopLine

            Dim cw As New SortedList(Of TubingSizeColumns, ColumnInfo)
            Dim cwInfo As ColumnInfo = Nothing
            ' The column widths are the same as in the R410A table: a twelfth, a quarter, a
            ' twelfth and a twelfth of the area, starting at its horizontal midpoint.
            cwInfo = New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, Me._drawArea.Width / 2 / 6)
            cw.Add(TubingSizeColumns.記号, cwInfo)
            cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 2)
            cw.Add(TubingSizeColumns.配管サイズ, cwInfo)
            cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 6)
            cw.Add(TubingSizeColumns.数量, cwInfo)
            cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 6)
            cw.Add(TubingSizeColumns.チャージ量, cwInfo)

            Me._currentX = Me._drawArea.Left + Me._drawArea.Width * 5 / 10

            For titleIndex As Integer = 0 To 3
                Select Case CType(titleIndex, TubingSizeColumns)
                    Case TubingSizeColumns.記号
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.unitModel)
                    Case TubingSizeColumns.配管サイズ
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.pipeSize)
                    Case TubingSizeColumns.チャージ量
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.charge)
                    Case TubingSizeColumns.数量
                        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.pipeLength)
                End Select

                Me._textSize = gr.MeasureString(str, Me._normalFont)

                If titleIndex = TubingSizeColumns.記号 Then
                    ' The header matches the R410A table except that "R32" is the refrigerant name
                    ' in the symbol column.
                    str = "R32"
                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.unitModel)
                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                ElseIf titleIndex = TubingSizeColumns.配管サイズ Then
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.gasAndLiquid)
                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                ElseIf titleIndex >= 2 Then
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)

                    ' The spanning caption uses the same renewal test and count formatting as the
                    ' R410A header.
                    If titleIndex = 2 Then
                        If Me._renewalIncluded Then
                            str = "リニューアル以外の合計"
                        Else
                            str = Me._root.TextManager.GetFormattedText(TextResourceKeys.印刷_冷媒配管系統図集計表 + 17, (1).ToString("00"), Me._document.TubingSystems.Count.ToString("00"))
                        End If

                        Me._textSize = gr.MeasureString(str, Me._normalFont)
                        gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Right + (cw(TubingSizeColumns.数量).Width + cw(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
                    End If
                End If

                ' Dividers follow the R410A header: full-height lines after columns 0 and 1, and a
                ' row rule plus a second-row split after column 2.
                If titleIndex < 3 Then
                    Me._currentX += cw(titleIndex).Width
                    If titleIndex = 2 Then
                        gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                        gr.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                    Else
                        gr.DrawLine(Me._linePen, Me._currentX, Me._currentTableTopLine, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                    End If
                End If
            Next titleIndex

            Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2

            gr.DrawLine(Me._linePen, Me._drawArea.Right - (Me._drawArea.Width / 2), Me._currentY, Me._drawArea.Right, Me._currentY)

            Me._currentX = Me._drawArea.Right - (Me._drawArea.Width / 2)


            Dim ltR410A As New List(Of DocumentObjects.TubingSystem)
            Dim otList As New List(Of FixedDataObjects.FixedTube)

            ' additem is always 0 here, so every R32 entry prints a single row, with no
            ' discharge-pipe row as in the R410A block.
            Dim additem As Integer

            Dim siz As String
            Dim str3 As String

            ' Draws one row per R32 tube list entry, in the enumeration order of TubeList.
            For Each keyValue As KeyValuePair(Of Integer, DocumentObjects.UnitListItem) In Me._ulmR32.TubeList
                Dim ft = DirectCast(keyValue.Value.LinkObject, FixedDataObjects.FixedTube)
                additem = CInt(If(False, 1, 0))
                For i As Integer = 0 To (additem)
                    Me._textSize = gr.MeasureString(ft.Text, Me._normalFont)
                    gr.DrawString(ft.Text, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    ' The size text is built from the tube's own sizes with two decimals. Gas
                    ' 15.88 and liquid 9.52 give "15.88 x 9.52", and a 3-way tube with discharge
                    ' size 12.7 gets " x 12.70" appended.
                    str3 = ft.GasPipeSize.ToString("0.00") & separator
                    str3 = str3 & ft.LiquidPipeSize.ToString("0.00")
                    If ft.TubeType = TubeTypes._3Way Then
                        str3 = str3 & separator & ft.DischargePipeSize.ToString("0.00")
                    End If
                    Me._textSize = gr.MeasureString(str3, Me._normalFont)
                    gr.DrawString(str3, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    ' siz is reused here as a scratch string for the length and charge texts,
                    ' which are laid out as in the first R410A row.
                    Dim printLen = keyValue.Value.LengthTotal
                    siz = printLen.ToString("0.0")
                    Me._textSize = gr.MeasureString(siz, Me._normalFont)
                    gr.DrawString(siz, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.数量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)

                    siz = keyValue.Value.AddChargeTotalText
                    Me._textSize = gr.MeasureString(siz, Me._normalFont)
                    gr.DrawString(siz, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)

                    Me._currentY += Me._normalFontHeight + _normalFontTopSpace
                    gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Left, Me._currentY, cw(TubingSizeColumns.チャージ量).Right, Me._currentY)
                Next i

            Next keyValue

            ' Column dividers and the cY mark follow the R410A table, so the footer keeps the same
            ' split.
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Right, Me._currentTableTopLine, cw(TubingSizeColumns.記号).Right, Me._currentY)
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Right, Me._currentTableTopLine, cw(TubingSizeColumns.配管サイズ).Right, Me._currentY)
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cw(TubingSizeColumns.数量).Right, Me._currentY)
            Dim cY As Single = Me._currentY

            Me._currentY += Me._normalFontTopSpace

            str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.totalPiping) _
                  & vbNewLine & Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.total)
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Left + (cw(TubingSizeColumns.記号).Width + cw(TubingSizeColumns.配管サイズ).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

            ' The footer total comes from _ulmR32.TotalAddCharge and is printed with three
            ' decimals, like the R410A total.
            Dim sAdd As Double = _ulmR32.TotalAddCharge

            siz = sAdd.ToString("0.000")
            Me._textSize = gr.MeasureString(siz, Me._normalFont)
            gr.DrawString(siz, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Right + (cw(TubingSizeColumns.数量).Width + cw(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
            Me._currentY += Me._normalFontHeight * 1.5F + Me._normalFontTopSpace * 2

            str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.refrigerant)
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Left + (cw(TubingSizeColumns.記号).Width + cw(TubingSizeColumns.配管サイズ).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
            ' Overwrites _currentTableUnderLine with the R32 table's bottom edge. When both tables
            ' were drawn, a following renewal table therefore goes under R32.
            Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2

            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Right, cY, cw(TubingSizeColumns.配管サイズ).Right, Me._currentTableUnderLine)
            gr.DrawRectangle(Me._linePen, Me._drawArea.Right - (Me._drawArea.Width / 2), Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
            gr = Nothing
        End If

    End Sub

    ''' <summary>リニューアルを出力する</summary>
    Public Overrides Sub SetTubingListRenewal(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Draws the renewal table one font height below _currentTableUnderLine and takes that
        ' point as its table top, so its position depends on the bottom edge left by the previous
        ' table. It ends by storing its own bottom edge in the same field.
        Dim str As String = ""

        Dim gr As Graphics = e.Graphics

        Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
        Me._currentTableTopLine = Me._currentY

        Dim cw As New SortedList(Of TubingSizeColumns, ColumnInfo)
        Dim cwInfo As ColumnInfo = Nothing

        ' Uses the same four columns as SetTubingList, so the renewal table lines up under the
        ' refrigerant tables.
        cwInfo = New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, Me._drawArea.Width / 2 / 6)
        cw.Add(TubingSizeColumns.記号, cwInfo)
        cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 2)
        cw.Add(TubingSizeColumns.配管サイズ, cwInfo)
        cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 6)
        cw.Add(TubingSizeColumns.数量, cwInfo)
        cwInfo = New ColumnInfo(cwInfo.Left + cwInfo.Width, Me._drawArea.Width / 2 / 6)
        cw.Add(TubingSizeColumns.チャージ量, cwInfo)

        Me._currentX = Me._drawArea.Left + Me._drawArea.Width * 5 / 10

        ' In the renewal header, the symbol column shows only a renewal title and the size column
        ' shows a liquid pipe size title. Both are fixed strings, not resource texts.
        For titleIndex As Integer = 0 To 3
            Select Case CType(titleIndex, TubingSizeColumns)
                Case TubingSizeColumns.記号
                    str = "リニューアル"
                Case TubingSizeColumns.配管サイズ
                    str = "液管サイズ"
                Case TubingSizeColumns.チャージ量
                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.charge)
                Case TubingSizeColumns.数量
                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.pipeLength)
            End Select

            Me._textSize = gr.MeasureString(str, Me._normalFont)

            If titleIndex = TubingSizeColumns.記号 Then
                ' The renewal title is drawn half a font height lower than the first row so that
                ' it sits across both header rows.
                gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
            ElseIf titleIndex = TubingSizeColumns.配管サイズ Then
                gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.gasAndLiquid)
                Me._textSize = gr.MeasureString(str, Me._normalFont)
                ' Puts the gas/liquid title under the liquid pipe size title, as in the other
                ' tables.
                gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
            ElseIf titleIndex >= 2 Then
                gr.DrawString(str, Me._normalFont, Brushes.Black, cw(titleIndex).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)

                If titleIndex = 2 Then
                    ' The spanning caption reads as the renewal total when renewal is included.
                    ' Otherwise it is the same formatted count text as the other tables.
                    If Me._renewalIncluded Then
                        str = "リニューアルの合計"
                    Else
                        str = Me._root.TextManager.GetFormattedText(TextResourceKeys.印刷_冷媒配管系統図集計表 + 17, (1).ToString("00"), Me._document.TubingSystems.Count.ToString("00"))
                    End If

                    Me._textSize = gr.MeasureString(str, Me._normalFont)
                    gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Right + (cw(TubingSizeColumns.数量).Width + cw(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
                End If
            End If

            If titleIndex < 3 Then
                Me._currentX += cw(titleIndex).Width
                ' The header's horizontal rule starts at the size column instead of the symbol
                ' column, so the renewal title spanning both rows is not crossed.
                If titleIndex = 2 Then
                    gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                    gr.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                Else
                    gr.DrawLine(Me._linePen, Me._currentX, Me._currentTableTopLine, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                End If
            End If
        Next titleIndex

        ' Moves below the two header rows and rules off the header across the right half.
        Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2

        gr.DrawLine(Me._linePen, Me._drawArea.Right - (Me._drawArea.Width / 2), Me._currentY, Me._drawArea.Right, Me._currentY)

        Me._currentX = Me._drawArea.Right - (Me._drawArea.Width / 2)

        ' Draws one row per entry of _ulm.TubeListRenewal, with "-" in the symbol column and the
        ' entry's model name in the size column.
        For Each keyValue As KeyValuePair(Of Integer, DocumentObjects.UnitListItem) In Me._ulm.TubeListRenewal
            Dim ft = CType(keyValue.Value.LinkObject, FixedDataObjects.FixedTube)
            str = "-"
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

            str = keyValue.Value.ModelName
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

            ' The length is printed with one decimal and right-aligned one font width inside its
            ' column. The add charge text that follows is aligned the same way.
            Dim printLen = keyValue.Value.LengthTotal
            str = printLen.ToString("0.0")

            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.数量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)

            str = keyValue.Value.AddChargeTotalText
            Me._textSize = gr.MeasureString(str, Me._normalFont)
            gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - _normalFontWidth, Me._currentY + _normalFontTopSpace)

            ' Each row is one font height plus one top space tall and is ruled off across the
            ' table.
            Me._currentY += Me._normalFontHeight + _normalFontTopSpace
            gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Left, Me._currentY, cw(TubingSizeColumns.チャージ量).Right, Me._currentY)
        Next keyValue

        ' The dividers start from the renewal table's own top, and the length/charge divider skips
        ' the first header row.
        gr.DrawLine(Me._linePen, cw(TubingSizeColumns.記号).Right, Me._currentTableTopLine, cw(TubingSizeColumns.記号).Right, Me._currentY)
        gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Right, Me._currentTableTopLine, cw(TubingSizeColumns.配管サイズ).Right, Me._currentY)
        gr.DrawLine(Me._linePen, cw(TubingSizeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cw(TubingSizeColumns.数量).Right, Me._currentY)
        Dim cY As Single = Me._currentY

        ' The footer layout matches SetTubingList: a two-line total label on the left and the
        ' total centred over the length and charge columns.
        Me._currentY += Me._normalFontTopSpace

        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.totalPiping) _
              & vbNewLine & Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.total)
        Me._textSize = gr.MeasureString(str, Me._normalFont)
        gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Left + (cw(TubingSizeColumns.記号).Width + cw(TubingSizeColumns.配管サイズ).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

        ' The renewal total comes from _ulm.TotalAddChargeRenewal and is printed with three
        ' decimals.
        Dim sAdd As Double = _ulm.TotalAddChargeRenewal

        Dim sNum = sAdd.ToString("0.000")
        Me._textSize = gr.MeasureString(sNum, Me._normalFont)
        gr.DrawString(sNum, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.配管サイズ).Right + (cw(TubingSizeColumns.数量).Width + cw(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)

        Me._currentY += Me._normalFontHeight * 1.5F + Me._normalFontTopSpace * 2

        str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, TotalTableTitleOffsets.refrigerant)
        Me._textSize = gr.MeasureString(str, Me._normalFont)

        gr.DrawString(str, Me._normalFont, Brushes.Black, cw(TubingSizeColumns.記号).Left + (cw(TubingSizeColumns.記号).Width + cw(TubingSizeColumns.配管サイズ).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
        ' The renewal table's bottom edge replaces _currentTableUnderLine for whatever is drawn
        ' next.
        Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2

        gr.DrawLine(Me._linePen, cw(TubingSizeColumns.配管サイズ).Right, cY, cw(TubingSizeColumns.配管サイズ).Right, Me._currentTableUnderLine)
        ' Frames the renewal table from its own top to its bottom edge across the right half of
        ' the draw area.
        gr.DrawRectangle(Me._linePen, Me._drawArea.Right - (Me._drawArea.Width / 2), Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
        gr = Nothing


    End Sub

End Class

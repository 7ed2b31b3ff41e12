' Prints one bordered table per controller of the active document, and starts each controller on a
' new page. PrintPageEventHandler walks the collections in block order: system controllers and,
' only in 国内 mode, multi controllers of type MultiController, then those of type ONOFFController,
' then intelligent controllers and communication adapters. It passes each one to a Set… method
' that draws the title lines, a two-row header and one row per address. Progress survives between
' pages in private fields: the last finished block, an index per collection, the address row to
' resume at and a count of finished controllers. Rows that overflow continue on the next page
' under a redrawn header, and Reset clears the progress.
Namespace PrintObjects

    ''' <summary>
    ''' Draws with _root, _pd, _titleFont, _normalFont, _linePen, _pageNumber and _outputMode, which
    ''' are not declared here. It keeps all page layout and paging progress in instance fields that
    ''' persist from one PrintPage call to the next.
    ''' </summary>
    Friend Class PrintControllerTable
        Inherits PrintDocumentBase

        ''' <summary>
        ''' Printable rectangle of the current page, refreshed through GetDrawArea at the start of
        ''' every page. Every column position, the centred title lines and the page-break test
        ''' against its Bottom are derived from it.
        ''' </summary>
        Private _drawArea As RectangleF
        ''' <summary>
        ''' Scratch size shared by all drawing steps. Each MeasureString result is stored here and
        ''' read straight away to centre text or advance the cursor, so its value carries no meaning
        ''' from one step to the next.
        ''' </summary>
        Private _textSize As SizeF
        ''' <summary>
        ''' _currentY is the vertical drawing cursor. Each Set… method sets it to the top of the
        ''' draw area and pushes it down after every title line, after the header and after each
        ''' address row. _currentX holds the x of a title line just before it is drawn.
        ''' </summary>
        Private _currentY, _currentX As Single
        ''' <summary>
        ''' Width of "M" in the normal font. Half of it is the left padding for left-aligned cell
        ''' text, so a width of 12 places the text 6 units inside the column edge.
        ''' </summary>
        Private _normalFontWidth As Single
        Private _normalFontHeight As Single
        ''' <summary>
        ''' Gap added below each title line: 15% of the normal font height, so a height of 20 gives
        ''' 3.
        ''' </summary>
        Private _normalFontTopSpace As Single
        ''' <summary>
        ''' Y just below the controller caption, where the framed table starts. Together with
        ''' _currentTableUnderLine, the y after the last row drawn on this page, it gives the top
        ''' and height of the outer rectangle.
        ''' </summary>
        Private _currentTableTopLine As Single
        Private _currentTableUnderLine As Single
        ''' <summary>
        ''' Height of one table row, set each page to the font height plus the 20% top and bottom
        ''' spaces. The header uses two of these rows.
        ''' </summary>
        Private _rowHeight As Single = 0
        ''' <summary>
        ''' Padding above cell text. The bottom space only enters the row height, because text is
        ''' placed from the row top.
        ''' </summary>
        Private _textTopSpace As Single = 0
        Private _textBottomSpace As Single = 0
        ''' <summary>
        ''' Column order for intelligent controller tables, left to right by value. The first and
        ''' last members take page width but lie outside the framed rectangle and never get text.
        ''' min and max share the values 1 and 12 with the first and last drawn columns, so the
        ''' header loop min To max and the row loop 系統名 To 右余白 - 1 cover the same twelve columns.
        ''' </summary>
        Private Enum IntelligentColumns
            左余白
            系統名
            室内機機番
            室名称
            品番
            ゾーン
            リンク配線
            ユニット名
            集中制御アドレス
            テナント
            按分
            室内ユニット系統_室内
            アダプタアドレス
            右余白
            min = 1
            max = 12
        End Enum
        ''' <summary>
        ''' Same scheme with nine drawn columns (min 1 to max 9). SetMultiController and
        ''' SetCommunicationAdapter both lay out their tables with it.
        ''' </summary>
        Private Enum MultiColumns
            左余白
            系統名
            室内機機番
            室名称
            品番
            ゾーン
            設定スイッチ
            ボタン番号
            集中制御アドレス
            室内ユニット系統_室内
            右余白
            min = 1
            max = 9
        End Enum
        ''' <summary>
        ''' Same scheme with eight drawn columns, min 1 to max 8, used by SetSystemController.
        ''' </summary>
        Private Enum SystemColumns
            左余白
            系統名
            室内機機番
            室名称
            品番
            ゾーン
            グループ
            集中制御アドレス
            室内ユニット系統_室内
            右余白
            min = 1
            max = 8
        End Enum
        ''' <summary>
        ''' Progress marker for PrintPageEventHandler. The handler compares it with &lt;, so the
        ''' member order here is the order in which the blocks print, and None (0) means no block
        ''' has finished yet.
        ''' </summary>
        Private Enum PrintBlockKeys
            None
            システムコントローラ
            マルチコントローラ
            ''' <summary>
            ''' Sits between the multi and intelligent blocks. Both this block and マルチコントローラ read
            ''' the MultiControllers collection, split by each entry's Type.
            ''' </summary>
            ONOFF集中コントローラ
            インテリジェントコントローラ
            通信アダプタ
        End Enum

        ''' <summary>
        ''' Hands the title text resource to the base constructor, then prepares the page settings.
        ''' </summary>
        Public Sub New(ByVal root As Root)
            MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書))

            _documentNames = New SortedList(Of Integer, String)
            ' Set on the default page settings, so each page's draw area, and with it every column
            ' width, is taken from the landscape page.
            _pd.DefaultPageSettings.Landscape = True
        End Sub

        ''' <summary>
        ''' Clears the paging progress held in the fields below, after the base reset. Without it, a
        ''' second run on the same instance starts from the saved block and indices. After a
        ''' complete run the marker is already past every block, so the handler would draw nothing
        ''' and end on its first page.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()
            _lastPrintBlockKey = PrintBlockKeys.None
            _systemControllerIndex = 0
            _multiControllerIndex = 0
            _intelligentControllerIndex = 0
            _communicationAdapterIndex = 0
            _lastAddressIndex = 0

            _printedControllerCount = 0
        End Sub

        ''' <summary>
        ''' Last block that finished completely. A block runs only while this is below its key, so a
        ''' finished block is not revisited until Reset.
        ''' </summary>
        Private _lastPrintBlockKey As PrintBlockKeys = PrintBlockKeys.None
        ''' <summary>
        ''' Address row where the controller in progress resumes on the next page. A Set… method
        ''' saves it when rows no longer fit, and the handler sets it back to 0 whenever a
        ''' controller finishes.
        ''' </summary>
        Private _lastAddressIndex As Integer = 0
        ''' <summary>
        ''' Position within each collection. Each field is itself the loop variable of its For in
        ''' the handler, so a page that leaves the loop early keeps the field pointing at the
        ''' controller to resume. _multiControllerIndex serves both the MultiController and the
        ''' ONOFFController pass.
        ''' </summary>
        Private _systemControllerIndex As Integer = 0
        Private _multiControllerIndex As Integer = 0
        Private _intelligentControllerIndex As Integer = 0
        Private _communicationAdapterIndex As Integer = 0

        ''' <summary>
        ''' Controllers printed completely in this run. The handler compares it with the total to
        ''' decide whether a finished controller is followed by another page.
        ''' </summary>
        Private _printedControllerCount As Integer = 0

        ''' <summary>
        ''' Prints at most one controller per call, or the part of one that fits. It resumes the
        ''' first unfinished block at its saved index, draws the controller and records completion.
        ''' While anything remains it returns early with HasMorePages set, and it falls through to
        ''' the end only when every block is exhausted. Example: in 国内 mode with 2 system
        ''' controllers and 1 intelligent controller the total is 3. Page 1 prints system controller
        ''' 0, page 2 system controller 1, and page 3 the intelligent one, which ends the job.
        ''' </summary>
        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            ' Recomputed on every page and compared with _printedControllerCount to decide whether
            ' another page follows a finished controller. In 国内 mode it counts both multi
            ' controller types and every other collection; otherwise only system controllers.
            Dim TotalControllerCount As Integer = _root.ActiveDocument.SystemControllers.Count
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                TotalControllerCount += _root.ActiveDocument.MultiControllers.Count + _
                                        _root.ActiveDocument.IntelligentControllers.Count + _root.ActiveDocument.ComunicationAdapters.Count
            End If
            ' Draw area and page number are refreshed on every page. The number appears as "C - n"
            ' in the second title line of every table, including continuation pages.
            _drawArea = Me.GetDrawArea(e)
            _pageNumber += 1

            ' "M" is measured as a reference character. Its height drives all vertical spacing and
            ' its width the cell padding, so changing _normalFont rescales the whole table.
            _textSize = e.Graphics.MeasureString("M", _normalFont)
            _normalFontWidth = _textSize.Width
            _normalFontHeight = _textSize.Height
            _normalFontTopSpace = _textSize.Height * 0.15F

            ' Example: a font height of 20 gives 4 above and 4 below, so each row is 28 high and
            ' the two-row header 56.
            _textTopSpace = _normalFontHeight * 0.2F
            _textBottomSpace = _normalFontHeight * 0.2F

            _rowHeight = _normalFontHeight + _textTopSpace + _textBottomSpace

            ' System controllers print in every application mode. The block is skipped once the
            ' marker has passed it.
            If _lastPrintBlockKey < PrintBlockKeys.システムコントローラ Then
                ' Starts at the saved index rather than 0. This lets a page continue with the
                ' right controller after a page that left a controller unfinished or ended right
                ' after finishing one.
                For _systemControllerIndex = _systemControllerIndex To _root.ActiveDocument.SystemControllers.Count - 1
                    Dim CurrentSystemController As DocumentObjects.SystemController = _root.ActiveDocument.SystemControllers.ItemAt(_systemControllerIndex)
                    Me.SetSystemController(e, CurrentSystemController)
                    ' A Set… method leaves HasMorePages false only after drawing the controller's
                    ' last address row. The index is advanced here by hand because Exit Sub below
                    ' skips the loop's own Next; without it, the next page would print the same
                    ' controller again.
                    If Not e.HasMorePages Then
                        _printedControllerCount += 1
                        _lastAddressIndex = 0
                        _systemControllerIndex += 1
                    End If
                    ' While the count is below the total, a new page is forced even though this
                    ' controller finished, so each controller begins on its own page. Once the
                    ' count reaches the total, HasMorePages stays false and control runs on
                    ' through the remaining blocks to the end.
                    If _printedControllerCount < TotalControllerCount Then e.HasMorePages = True
                    If e.HasMorePages Then Exit Sub
                Next
                ' Reached once every system controller is done. An empty collection also gets
                ' here, since the loop then runs zero times.
                _lastPrintBlockKey = PrintBlockKeys.システムコントローラ
            End If

            ' Outside 国内 mode only system controllers print, which matches the total counted
            ' above.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                If _lastPrintBlockKey < PrintBlockKeys.マルチコントローラ Then
                    For _multiControllerIndex = _multiControllerIndex To _root.ActiveDocument.MultiControllers.Count - 1
                        Dim CurrentMultiController As DocumentObjects.MultiController = _root.ActiveDocument.MultiControllers.ItemAt(_multiControllerIndex)
                        ' This pass prints only entries of type MultiController. Other entries in
                        ' the same collection are skipped by the loop's Next and wait for the
                        ' ONOFF pass below.
                        If CurrentMultiController.Type = DocumentObjects.MultiControllerKeys.MultiController Then
                            Me.SetMultiController(e, CurrentMultiController)
                            If Not e.HasMorePages Then
                                _printedControllerCount += 1
                                _lastAddressIndex = 0
                                _multiControllerIndex += 1
                            End If
                            If _printedControllerCount < TotalControllerCount Then e.HasMorePages = True
                            If e.HasMorePages Then Exit Sub
                        End If
                    Next
                    _lastPrintBlockKey = PrintBlockKeys.マルチコントローラ
                    ' Both passes walk MultiControllers with the same index field, so it is
                    ' rewound here. Otherwise the ONOFF pass would start past the end and print
                    ' nothing.
                    _multiControllerIndex = 0
                End If

                ' Second pass over MultiControllers, taking only ONOFFController entries. The same
                ' page-per-controller and resume rules apply.
                If _lastPrintBlockKey < PrintBlockKeys.ONOFF集中コントローラ Then
                    For _multiControllerIndex = _multiControllerIndex To _root.ActiveDocument.MultiControllers.Count - 1
                        Dim CurrentMultiController As DocumentObjects.MultiController = _root.ActiveDocument.MultiControllers.ItemAt(_multiControllerIndex)
                        If CurrentMultiController.Type = DocumentObjects.MultiControllerKeys.ONOFFController Then
                            Me.SetMultiController(e, CurrentMultiController)
                            If Not e.HasMorePages Then
                                _printedControllerCount += 1
                                _lastAddressIndex = 0
                                _multiControllerIndex += 1
                            End If
                            If _printedControllerCount < TotalControllerCount Then e.HasMorePages = True
                            If e.HasMorePages Then Exit Sub
                        End If
                    Next
                    _lastPrintBlockKey = PrintBlockKeys.ONOFF集中コントローラ
                End If

                ' Intelligent controllers, each drawn with its own wider column layout.
                If _lastPrintBlockKey < PrintBlockKeys.インテリジェントコントローラ Then
                    For _intelligentControllerIndex = _intelligentControllerIndex To _root.ActiveDocument.IntelligentControllers.Count - 1
                        Dim CurrentIntelligentController As DocumentObjects.IntelligentController = _root.ActiveDocument.IntelligentControllers.ItemAt(_intelligentControllerIndex)
                        Me.SetIntelligentController(e, CurrentIntelligentController)
                        If Not e.HasMorePages Then
                            _printedControllerCount += 1
                            _lastAddressIndex = 0
                            _intelligentControllerIndex += 1
                        End If
                        If _printedControllerCount < TotalControllerCount Then e.HasMorePages = True
                        If e.HasMorePages Then Exit Sub
                    Next
                    _lastPrintBlockKey = PrintBlockKeys.インテリジェントコントローラ
                End If

                ' Communication adapters form the last block. An adapter that finishes with
                ' nothing left leaves HasMorePages false.
                If _lastPrintBlockKey < PrintBlockKeys.通信アダプタ Then
                    For _communicationAdapterIndex = _communicationAdapterIndex To _root.ActiveDocument.ComunicationAdapters.Count - 1
                        Dim CurrentCommunicationAdapter As DocumentObjects.ComunicationAdapter = _root.ActiveDocument.ComunicationAdapters.ItemAt(_communicationAdapterIndex)
                        Me.SetCommunicationAdapter(e, CurrentCommunicationAdapter)
                        If Not e.HasMorePages Then
                            _printedControllerCount += 1
                            _lastAddressIndex = 0
                            _communicationAdapterIndex += 1
                        End If
                        If _printedControllerCount < TotalControllerCount Then e.HasMorePages = True
                        If e.HasMorePages Then Exit Sub
                    Next
                    _lastPrintBlockKey = PrintBlockKeys.通信アダプタ
                End If

            End If

            ' Reached only when no block returned early, so the print job ends on this page.
            e.HasMorePages = False
            ' In preview mode the page count is refreshed once the final page is known.
            If _outputMode = OutputModes.Preview Then
                Me.PerformPageCountRefresh()
            End If

        End Sub

        Private _documentNames As SortedList(Of Integer, String) = Nothing
        ''' <summary>
        ''' Draws a full page for one system controller. It prints two centred title lines, the
        ''' caption with the controller number and a two-row header, then address rows from
        ''' _lastAddressIndex until the list ends or the page is full. On overflow it sets
        ''' e.HasMorePages and saves the next row index; it only ever sets HasMorePages to True. The
        ''' column layout is rebuilt on every call from the page's draw area.
        ''' </summary>
        Private Sub SetSystemController(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal sc As DocumentObjects.SystemController)
            Dim Text As String = ""
            Dim G As Graphics = e.Graphics

            Dim ColumnsByTitle As SortedList(Of SystemColumns, ColumnInfo) = New SortedList(Of SystemColumns, ColumnInfo)
            ' Each column begins at the previous column's Right and takes a share of the width in
            ' thirtieths: 5,4,3,3,3,1,2,2,2,5, summing to 30. On a 900-wide area that gives
            ' 150,120,90,90,90,30,60,60,60,150, a 600-wide framed table between two 150 margins.
            Dim CurrentColumnInfo As ColumnInfo = New ColumnInfo(_drawArea.Left, _drawArea.Width * 5 / 30)
            ColumnsByTitle.Add(SystemColumns.左余白, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(SystemColumns.系統名, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(SystemColumns.室内機機番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(SystemColumns.室名称, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(SystemColumns.品番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 1 / 30)
            ColumnsByTitle.Add(SystemColumns.ゾーン, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(SystemColumns.グループ, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(SystemColumns.集中制御アドレス, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(SystemColumns.室内ユニット系統_室内, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 5 / 30)
            ColumnsByTitle.Add(SystemColumns.右余白, CurrentColumnInfo)

            ' The table top starts at the draw area top and is moved below the title block before
            ' the header is drawn.
            _currentTableTopLine = _drawArea.Top
            _currentY = _currentTableTopLine

            ' Title line: resource 31 in the title font, centred on the draw area.
            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 31)
            _textSize = G.MeasureString(Text, _titleFont)
            _currentX = _drawArea.Left + _drawArea.Width / 2 - _textSize.Width / 2
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            ' Second line: formatted text 50604 filled with the subject name and "C - " plus the
            ' page number, centred. Each continuation page of the same controller carries its own
            ' number.
            Text = _root.TextManager.GetFormattedText(50604, _root.ActiveDocument.Properties.SubjectName, "C - " + _pageNumber.ToString)
            _textSize = G.MeasureString(Text, _normalFont)
            _currentX = _drawArea.Left + (_drawArea.Width - _textSize.Width) / 2
            G.DrawString(Text, _normalFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace


            ' Caption is left-aligned with the table's left edge, the Right of the left margin
            ' column, and built from text 50601 and the controller number.
            _currentX = ColumnsByTitle(SystemColumns.左余白).Right
            Text = _root.TextManager.GetFormattedText(50601, sc.Number.ToString())
            _textSize = G.MeasureString(Text, _titleFont)
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            ' The cursor moves by the caption's height only, so the framed table starts directly
            ' under the caption.
            _currentY += _textSize.Height

            ' Everything below this y lies inside the outer rectangle drawn at the end.
            _currentTableTopLine = _currentY

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8

            ' Header cells span two rows. Where text goes depends on the column group, so that the
            ' shared caption above the zone-to-address columns can sit in the upper row.
            For CurrentColumn As SystemColumns = SystemColumns.min To SystemColumns.max
                Select Case CurrentColumn
                    Case SystemColumns.系統名
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 5)
                    Case SystemColumns.室内機機番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 6)
                    Case SystemColumns.室名称
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 8)
                    Case SystemColumns.品番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 9)
                    Case SystemColumns.ゾーン
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 15)
                    Case SystemColumns.グループ
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 12)
                    Case SystemColumns.集中制御アドレス
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 18)
                    Case SystemColumns.室内ユニット系統_室内
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 24)
                End Select

                _textSize = G.MeasureString(Text, _normalFont)

                ' Single-line labels are centred across both rows. With rows of 28 and text 20
                ' high, the offset is (56 - 20) / 2 = 18.
                If (CurrentColumn = SystemColumns.系統名 Or CurrentColumn = SystemColumns.室名称 Or CurrentColumn = SystemColumns.品番) Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + (_rowHeight * 2 - _textSize.Height) / 2)
                ElseIf (CurrentColumn = SystemColumns.室内機機番 Or CurrentColumn = SystemColumns.室内ユニット系統_室内) Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight - _textSize.Height)
                    If (CurrentColumn = SystemColumns.室内機機番) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 7)
                        _textSize = G.MeasureString(Text, _normalFont)
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                    ElseIf (CurrentColumn = SystemColumns.室内ユニット系統_室内) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 25)
                        _textSize = G.MeasureString(Text, _normalFont)
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                    End If
                ElseIf SystemColumns.ゾーン <= CurrentColumn And CurrentColumn <= SystemColumns.集中制御アドレス Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight + _textTopSpace)
                    ' The shared caption, text 10, is drawn once, when the loop reaches the first
                    ' spanned column.
                    If (CurrentColumn = SystemColumns.ゾーン) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 10)
                        _textSize = G.MeasureString(Text, _normalFont)
                        Dim ZoneWidth As Single = 0
                        ' Span width is the sum of the spanned columns, 1 + 2 + 2 = 5 thirtieths.
                        ' The caption is centred at 品番's Right plus half of that width, which is
                        ' the middle of the span.
                        For ColumnIndex As SystemColumns = SystemColumns.ゾーン To SystemColumns.集中制御アドレス
                            ZoneWidth += ColumnsByTitle(ColumnIndex).Width
                        Next
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(SystemColumns.品番).Right + ZoneWidth / 2 - _textSize.Width / 2, _currentY + _textTopSpace)
                        ' Rule between the caption row and the column labels, limited to the span
                        ' so the neighbouring two-row cells stay undivided.
                        G.DrawLine(_linePen, ColumnsByTitle(SystemColumns.ゾーン).Left, _currentY + _rowHeight, ColumnsByTitle(SystemColumns.集中制御アドレス).Right, _currentY + _rowHeight)
                    End If
                End If

                ' No divider after the last drawn column, since the outer rectangle supplies that
                ' edge.
                If (CurrentColumn < SystemColumns.max) Then
                    ' Inside the span the dividers run only through the lower row, so they do not
                    ' cut the shared caption. 集中制御アドレス ends the span and gets a full-height line
                    ' like the other columns.
                    If (SystemColumns.ゾーン <= CurrentColumn And CurrentColumn <= SystemColumns.グループ) Then
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    Else
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    End If
                End If

            Next
            ' The cursor moves below both header rows, and a rule separates header from data
            ' across the framed width.
            _currentY += _rowHeight * 2

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            G.DrawLine(_linePen, ColumnsByTitle(SystemColumns.左余白).Right, _currentY, ColumnsByTitle(SystemColumns.右余白).Left, _currentY)

            ' Reset on every page, so the first row of a continuation page shows its system name
            ' even if the previous page's last row had the same one.
            Dim PreviousSystemName As String = ""

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            ' Resumes at the saved row. On a controller's first page the handler has left the
            ' index at 0.
            For i As Integer = _lastAddressIndex To sc.Addresses.Count - 1
                ' Page-break test before each row. With Bottom 700, a cursor of 680 and rows of
                ' 28, the sum 708 exceeds 700, so this row moves to the next page and its index is
                ' saved.
                If _currentY + _rowHeight > _drawArea.Bottom Then
                    e.HasMorePages = True
                    _lastAddressIndex = i
                    Exit For
                End If

                ' The row's top rule starts at 室内機機番 rather than 系統名, so consecutive rows of the
                ' same system share one merged name cell.
                G.DrawLine(_linePen, ColumnsByTitle(SystemColumns.室内機機番).Left, _currentY, ColumnsByTitle(SystemColumns.室内ユニット系統_室内).Right, _currentY)

                Dim CurrentAddress As DocumentObjects.ControllerAddress = sc.Addresses.ItemAt(i)

                For CurrentColumn As SystemColumns = SystemColumns.系統名 To SystemColumns.右余白 - 1

                    Select Case CurrentColumn

                        Case SystemColumns.系統名

                            ' The system name is printed only when it differs from the previous
                            ' row's, and a repeat becomes empty text. A change after the first row
                            ' also closes the merged cell with a rule across the 系統名 column.
                            Text = CurrentAddress.IndoorUnit.OwnerCollection.TubingSystem.Text
                            If Text = PreviousSystemName Then
                                Text = ""
                            Else
                                If PreviousSystemName.Length > 0 Then
                                    G.DrawLine(_linePen, ColumnsByTitle(SystemColumns.系統名).Left, _currentY, ColumnsByTitle(SystemColumns.系統名).Right, _currentY)
                                End If
                                PreviousSystemName = Text
                            End If

                        Case SystemColumns.室内機機番

                            Text = CurrentAddress.IndoorUnit.DrawingNumber

                        Case SystemColumns.室名称

                            Text = CurrentAddress.IndoorUnit.RoomName

                        Case SystemColumns.品番

                            Text = CurrentAddress.IndoorUnit.Master.ModelName

                        Case SystemColumns.ゾーン

                            Text = CurrentAddress.ZoneNumber.ToString

                        Case SystemColumns.グループ

                            Text = CurrentAddress.GroupNumber.ToString

                        Case SystemColumns.集中制御アドレス

                            Text = CurrentAddress.Address.ToString

                        Case SystemColumns.室内ユニット系統_室内

                            ' This combined string only makes the cell non-empty so the block
                            ' below runs. The cell is then drawn as a dash between two separately
                            ' placed numbers.
                            Text = CurrentAddress.SystemNumber.ToString + " － " + CurrentAddress.IndoorUnitNumber.ToString

                    End Select

                    If Text.Length > 0 Then
                        If CurrentColumn = SystemColumns.室内ユニット系統_室内 Then
                            ' Dash style follows the mode: a full-width dash in 国内 and a spaced
                            ' hyphen in 海外版, centred in the column.
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    Text = "－"
                                Case Root.ApplicationModeKeys.海外版
                                    Text = " - "
                            End Select
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)

                            ' Each number is centred a quarter column away from the centre and
                            ' printed only when above 0. Example: a 60-wide column centred at 330
                            ' puts the system number at 315 and the unit number at 345.
                            If CurrentAddress.SystemNumber > 0 Then
                                Text = CurrentAddress.SystemNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                            If CurrentAddress.IndoorUnitNumber > 0 Then
                                Text = CurrentAddress.IndoorUnitNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center + ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                        Else
                            _textSize = G.MeasureString(Text, _normalFont)
                            ' Text columns 系統名 through 品番 are left-aligned with half an "M" of
                            ' padding, and the numeric columns are centred.
                            If SystemColumns.系統名 <= CurrentColumn And CurrentColumn <= SystemColumns.品番 Then
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Left + _normalFontWidth / 2, _currentY + _textTopSpace)
                            Else
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If
                        End If
                    End If

                    ' Each cell's right divider is drawn for the full row height, whether or not
                    ' the cell had text.
                    G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight)

                Next
                _currentY += _rowHeight
            Next

            ' Bottom of the rows drawn on this page, which falls short of the full list when the
            ' page broke.
            _currentTableUnderLine = _currentY

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            _currentY += _currentTableUnderLine
            ' Outer frame from the Right of the left margin to the Left of the right margin, and
            ' from the top of the header to the last row drawn, which supplies the table's outer
            ' edges.
            G.DrawRectangle(_linePen, ColumnsByTitle(SystemColumns.左余白).Right, _currentTableTopLine, ColumnsByTitle(SystemColumns.右余白).Left - ColumnsByTitle(SystemColumns.左余白).Right, _currentTableUnderLine - _currentTableTopLine)

            G = Nothing
        End Sub

        ''' <summary>
        ''' Same page structure as SetSystemController, for one multi controller of either the
        ''' MultiController or the ONOFFController type. The type chooses the caption texts, and the
        ''' columns follow MultiColumns, including two columns that show fixed dashes.
        ''' </summary>
        Private Sub SetMultiController(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal mc As DocumentObjects.MultiController)
            Dim Text As String = ""
            Dim G As Graphics = e.Graphics

            Dim ColumnsByTitle As SortedList(Of MultiColumns, ColumnInfo) = New SortedList(Of MultiColumns, ColumnInfo)
            ' Widths in thirtieths are 4,4,3,3,3,1,2,2,2,2,4. On a 900-wide area the margins are
            ' 120 each and the framed table is 660.
            Dim CurrentColumnInfo As ColumnInfo = New ColumnInfo(_drawArea.Left, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(MultiColumns.左余白, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(MultiColumns.系統名, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(MultiColumns.室内機機番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(MultiColumns.室名称, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(MultiColumns.品番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 1 / 30)
            ColumnsByTitle.Add(MultiColumns.ゾーン, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.設定スイッチ, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.ボタン番号, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.集中制御アドレス, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.室内ユニット系統_室内, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(MultiColumns.右余白, CurrentColumnInfo)

            _currentTableTopLine = _drawArea.Top
            _currentY = _currentTableTopLine

            ' Title and subject lines match every other table type, so all pages share the same
            ' top block.
            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 31)
            _textSize = G.MeasureString(Text, _titleFont)
            _currentX = _drawArea.Left + _drawArea.Width / 2 - _textSize.Width / 2
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            Text = _root.TextManager.GetFormattedText(50604, _root.ActiveDocument.Properties.SubjectName, "C - " + _pageNumber.ToString)
            _textSize = G.MeasureString(Text, _normalFont)
            _currentX = _drawArea.Left + (_drawArea.Width - _textSize.Width) / 2
            G.DrawString(Text, _normalFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            _currentX = ColumnsByTitle(MultiColumns.左余白).Right
            ' MultiController entries use formatted text 50602 with the number. Any other type
            ' gets a fixed literal caption with the number in parentheses.
            If mc.Type = DocumentObjects.MultiControllerKeys.MultiController Then
                Text = _root.TextManager.GetFormattedText(50602, mc.Number.ToString())
            Else
                Text = "ON/OFF集中コントローラー(" + mc.Number.ToString() + ")"
            End If
            _textSize = G.MeasureString(Text, _titleFont)
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height

            _currentTableTopLine = _currentY

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8

            For CurrentColumn As MultiColumns = MultiColumns.min To MultiColumns.max
                Select Case CurrentColumn
                    Case MultiColumns.系統名
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 5)
                    Case MultiColumns.室内機機番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 6)
                    Case MultiColumns.室名称
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 8)
                    Case MultiColumns.品番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 9)
                    Case MultiColumns.ゾーン
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 15)
                    Case MultiColumns.設定スイッチ
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 16)
                    Case MultiColumns.ボタン番号
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 17)
                    Case MultiColumns.集中制御アドレス
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 18)
                    Case MultiColumns.室内ユニット系統_室内
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 24)
                End Select

                _textSize = G.MeasureString(Text, _normalFont)

                ' Header cells follow the same two-row placement as the system table.
                If (CurrentColumn = MultiColumns.系統名 Or CurrentColumn = MultiColumns.室名称 Or CurrentColumn = MultiColumns.品番) Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + (_rowHeight * 2 - _textSize.Height) / 2)
                ElseIf (CurrentColumn = MultiColumns.室内機機番 Or CurrentColumn = MultiColumns.室内ユニット系統_室内) Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight - _textSize.Height)
                    If (CurrentColumn = MultiColumns.室内機機番) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 7)
                        _textSize = G.MeasureString(Text, _normalFont)
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                    ElseIf (CurrentColumn = MultiColumns.室内ユニット系統_室内) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 25)
                        _textSize = G.MeasureString(Text, _normalFont)
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                    End If
                ElseIf MultiColumns.ゾーン <= CurrentColumn And CurrentColumn <= MultiColumns.集中制御アドレス Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight + _textTopSpace)
                    If (CurrentColumn = MultiColumns.ゾーン) Then
                        ' The shared caption over ゾーン to 集中制御アドレス also depends on the type: text
                        ' 14 for MultiController, and a literal otherwise.
                        If mc.Type = DocumentObjects.MultiControllerKeys.MultiController Then
                            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 14)
                        Else
                            Text = "ON/OFF集中コントローラー"
                        End If
                        _textSize = G.MeasureString(Text, _normalFont)
                        Dim ZoneWidth As Single = 0
                        ' Four spanned columns, 1 + 2 + 2 + 2 = 7 thirtieths, or 210 on a 900-wide
                        ' area.
                        For ColumnIndex As MultiColumns = MultiColumns.ゾーン To MultiColumns.集中制御アドレス
                            ZoneWidth += ColumnsByTitle(ColumnIndex).Width
                        Next
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(MultiColumns.品番).Right + ZoneWidth / 2 - _textSize.Width / 2, _currentY + _textTopSpace)
                        G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.ゾーン).Left, _currentY + _rowHeight, ColumnsByTitle(MultiColumns.集中制御アドレス).Right, _currentY + _rowHeight)
                    End If
                End If

                If (CurrentColumn < MultiColumns.max) Then
                    ' Interior span dividers, from ゾーン to ボタン番号, stay in the lower row.
                    If (MultiColumns.ゾーン <= CurrentColumn And CurrentColumn <= MultiColumns.ボタン番号) Then
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    Else
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    End If
                End If

            Next
            ' Same two-row header height as the other tables.
            _currentY += _rowHeight * 2

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.左余白).Right, _currentY, ColumnsByTitle(MultiColumns.右余白).Left, _currentY)

            Dim PreviousSystemName As String = ""

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            ' Same resume and page-break rules as the system table, driven by the shared
            ' _lastAddressIndex.
            For i As Integer = _lastAddressIndex To mc.Addresses.Count - 1
                If _currentY + _rowHeight > _drawArea.Bottom Then
                    e.HasMorePages = True
                    _lastAddressIndex = i
                    Exit For
                End If

                G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.室内機機番).Left, _currentY, ColumnsByTitle(MultiColumns.室内ユニット系統_室内).Right, _currentY)

                Dim CurrentAddress As DocumentObjects.ControllerAddress = mc.Addresses.ItemAt(i)

                For CurrentColumn As MultiColumns = MultiColumns.系統名 To MultiColumns.右余白 - 1

                    Select Case CurrentColumn

                        Case MultiColumns.系統名

                            Text = CurrentAddress.IndoorUnit.OwnerCollection.TubingSystem.Text
                            If Text = PreviousSystemName Then
                                Text = ""
                            Else
                                If PreviousSystemName.Length > 0 Then
                                    G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.系統名).Left, _currentY, ColumnsByTitle(MultiColumns.系統名).Right, _currentY)
                                End If
                                PreviousSystemName = Text
                            End If

                        Case MultiColumns.室内機機番

                            Text = CurrentAddress.IndoorUnit.DrawingNumber

                        Case MultiColumns.室名称

                            Text = CurrentAddress.IndoorUnit.RoomName

                        Case MultiColumns.品番

                            Text = CurrentAddress.IndoorUnit.Master.ModelName

                        Case MultiColumns.ゾーン

                            Text = CurrentAddress.ZoneNumber.ToString

                        ' Both this column and the next show "-" for every address; no address
                        ' data is read for them.
                        Case MultiColumns.設定スイッチ

                            Text = "-"

                        Case MultiColumns.ボタン番号

                            Text = "-"

                        Case MultiColumns.集中制御アドレス

                            Text = CurrentAddress.Address.ToString

                        Case MultiColumns.室内ユニット系統_室内

                            Text = CurrentAddress.SystemNumber.ToString + " － " + CurrentAddress.IndoorUnitNumber.ToString

                    End Select

                    ' Only the system-number column gets the dash-and-numbers drawing. All other
                    ' cells are left- or centre-aligned as in the system table.
                    If Text.Length > 0 Then
                        If CurrentColumn = MultiColumns.室内ユニット系統_室内 Then
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    Text = "－"
                                Case Root.ApplicationModeKeys.海外版
                                    Text = " - "
                            End Select
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)

                            If CurrentAddress.SystemNumber > 0 Then
                                Text = CurrentAddress.SystemNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                            If CurrentAddress.IndoorUnitNumber > 0 Then
                                Text = CurrentAddress.IndoorUnitNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center + ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                        Else
                            _textSize = G.MeasureString(Text, _normalFont)
                            If MultiColumns.系統名 <= CurrentColumn And CurrentColumn <= MultiColumns.品番 Then
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Left + _normalFontWidth / 2, _currentY + _textTopSpace)
                            Else
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If
                        End If
                    End If

                    G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight)

                Next
                _currentY += _rowHeight
            Next

            _currentTableUnderLine = _currentY

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            _currentY += _currentTableUnderLine
            ' Outer frame between the two 4/30 margins, from the top of the header to the last row
            ' on this page.
            G.DrawRectangle(_linePen, ColumnsByTitle(MultiColumns.左余白).Right, _currentTableTopLine, ColumnsByTitle(MultiColumns.右余白).Left - ColumnsByTitle(MultiColumns.左余白).Right, _currentTableUnderLine - _currentTableTopLine)

            G = Nothing
        End Sub

        ''' <summary>
        ''' Same page structure for one intelligent controller, with the widest layout: twelve drawn
        ''' columns and a span over six. It uses Select Case ranges instead of comparison chains,
        ''' and those ranges rely on the enum order.
        ''' </summary>
        Private Sub SetIntelligentController(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal ic As DocumentObjects.IntelligentController)
            Dim Text As String = ""
            Dim G As Graphics = e.Graphics

            Dim ColumnsByTitle As SortedList(Of IntelligentColumns, ColumnInfo) = New SortedList(Of IntelligentColumns, ColumnInfo)
            ' Widths in thirtieths are 1,4,3,3,3,1, then seven columns of 2, then 1. On a 900-wide
            ' area the margins are only 30 each and the framed table is 840.
            Dim CurrentColumnInfo As ColumnInfo = New ColumnInfo(_drawArea.Left, _drawArea.Width * 1 / 30)
            ColumnsByTitle.Add(IntelligentColumns.左余白, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(IntelligentColumns.系統名, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(IntelligentColumns.室内機機番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(IntelligentColumns.室名称, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(IntelligentColumns.品番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 1 / 30)
            ColumnsByTitle.Add(IntelligentColumns.ゾーン, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.リンク配線, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.ユニット名, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.集中制御アドレス, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.テナント, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.按分, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.室内ユニット系統_室内, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(IntelligentColumns.アダプタアドレス, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 1 / 30)
            ColumnsByTitle.Add(IntelligentColumns.右余白, CurrentColumnInfo)

            _currentTableTopLine = _drawArea.Top
            _currentY = _currentTableTopLine

            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 31)
            _textSize = G.MeasureString(Text, _titleFont)
            _currentX = _drawArea.Left + _drawArea.Width / 2 - _textSize.Width / 2
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            Text = _root.TextManager.GetFormattedText(50604, _root.ActiveDocument.Properties.SubjectName, "C - " + _pageNumber.ToString)
            _textSize = G.MeasureString(Text, _normalFont)
            _currentX = _drawArea.Left + (_drawArea.Width - _textSize.Width) / 2
            G.DrawString(Text, _normalFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            _currentX = ColumnsByTitle(IntelligentColumns.左余白).Right
            ' Caption from formatted text 50603 with the controller number.
            Text = _root.TextManager.GetFormattedText(50603, ic.Number.ToString())
            _textSize = G.MeasureString(Text, _titleFont)
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height

            _currentTableTopLine = _currentY

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8

            For CurrentColumn As IntelligentColumns = IntelligentColumns.min To IntelligentColumns.max
                Select Case CurrentColumn
                    Case IntelligentColumns.系統名
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 5)

                    Case IntelligentColumns.室内機機番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 6)

                    Case IntelligentColumns.室名称
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 8)

                    Case IntelligentColumns.品番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 9)

                    Case IntelligentColumns.ゾーン
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 15)

                    Case IntelligentColumns.リンク配線
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 21)

                    Case IntelligentColumns.ユニット名
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 26)

                    Case IntelligentColumns.集中制御アドレス
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 18)
                    Case IntelligentColumns.テナント
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 27)

                    Case IntelligentColumns.按分
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 28)

                    Case IntelligentColumns.室内ユニット系統_室内
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 24)

                    Case IntelligentColumns.アダプタアドレス
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 30)

                End Select

                _textSize = G.MeasureString(Text, _normalFont)

                Select Case CurrentColumn
                    Case IntelligentColumns.系統名, IntelligentColumns.室名称, IntelligentColumns.品番
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + (_rowHeight * 2 - _textSize.Height) / 2)
                    ' Three columns have two-line labels here. The first line ends at the row
                    ' boundary, and the second, text 7, 25 or 29, starts there.
                    Case IntelligentColumns.室内機機番, IntelligentColumns.室内ユニット系統_室内, IntelligentColumns.アダプタアドレス
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight - _textSize.Height)
                        If (CurrentColumn = IntelligentColumns.室内機機番) Then
                            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 7)
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                        ElseIf (CurrentColumn = IntelligentColumns.室内ユニット系統_室内) Then
                            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 25)
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                        ElseIf (CurrentColumn = IntelligentColumns.アダプタアドレス) Then
                            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 29)
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                        End If
                    ' The range covers ゾーン through 按分 by enum value, so a member added inside that
                    ' range lands under the shared caption.
                    Case IntelligentColumns.ゾーン To IntelligentColumns.按分
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight + _textTopSpace)
                        If (CurrentColumn = IntelligentColumns.ゾーン) Then

                            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 14)
                            _textSize = G.MeasureString(Text, _normalFont)
                            Dim ZoneWidth As Single = 0
                            ' Six spanned columns, 1 + 2×5 = 11 thirtieths, or 330 on a 900-wide
                            ' area.
                            For ColumnIndex As IntelligentColumns = IntelligentColumns.ゾーン To IntelligentColumns.按分
                                ZoneWidth += ColumnsByTitle(ColumnIndex).Width
                            Next
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(IntelligentColumns.品番).Right + ZoneWidth / 2 - _textSize.Width / 2, _currentY + _textTopSpace)
                            G.DrawLine(_linePen, ColumnsByTitle(IntelligentColumns.ゾーン).Left, _currentY + _rowHeight, ColumnsByTitle(IntelligentColumns.按分).Right, _currentY + _rowHeight)
                        End If
                End Select

                If (CurrentColumn < IntelligentColumns.max) Then
                    ' Interior span dividers run from ゾーン to テナント, and 按分 closes the span with a
                    ' full-height line.
                    If (IntelligentColumns.ゾーン <= CurrentColumn And CurrentColumn <= IntelligentColumns.テナント) Then
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    Else
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    End If
                End If

            Next
            _currentY += _rowHeight * 2

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            G.DrawLine(_linePen, ColumnsByTitle(IntelligentColumns.左余白).Right, _currentY, ColumnsByTitle(IntelligentColumns.右余白).Left, _currentY)

            Dim PreviousSystemName As String = ""

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8

            For i As Integer = _lastAddressIndex To ic.Addresses.Count - 1
                If _currentY + _rowHeight > _drawArea.Bottom Then
                    e.HasMorePages = True
                    _lastAddressIndex = i
                    Exit For
                End If

                ' The row's top rule reaches to アダプタアドレス, the last drawn column in this layout.
                G.DrawLine(_linePen, ColumnsByTitle(IntelligentColumns.室内機機番).Left, _currentY, ColumnsByTitle(IntelligentColumns.アダプタアドレス).Right, _currentY)

                Dim CurrentAddress As DocumentObjects.ControllerAddress = ic.Addresses.ItemAt(i)

                For CurrentColumn As IntelligentColumns = IntelligentColumns.系統名 To IntelligentColumns.右余白 - 1

                    ' Cleared for every column because the テナント and 按分 cases assign text only for
                    ' values above 0. Without this, the previous column's text would be printed in
                    ' their cells.
                    Text = ""
                    Select Case CurrentColumn

                        Case IntelligentColumns.系統名
                            Text = CurrentAddress.IndoorUnit.OwnerCollection.TubingSystem.Text
                            If Text = PreviousSystemName Then
                                Text = ""
                            Else
                                If PreviousSystemName.Length > 0 Then
                                    G.DrawLine(_linePen, ColumnsByTitle(IntelligentColumns.系統名).Left, _currentY, ColumnsByTitle(IntelligentColumns.系統名).Right, _currentY)
                                End If
                                PreviousSystemName = Text
                            End If

                        Case IntelligentColumns.室内機機番

                            Text = CurrentAddress.IndoorUnit.DrawingNumber

                        Case IntelligentColumns.室名称

                            Text = CurrentAddress.IndoorUnit.RoomName

                        Case IntelligentColumns.品番

                            Text = CurrentAddress.IndoorUnit.Master.ModelName

                        Case IntelligentColumns.ゾーン

                            Text = CurrentAddress.ZoneNumber.ToString

                        Case IntelligentColumns.リンク配線

                            Text = CurrentAddress.GroupNumber.ToString

                        Case IntelligentColumns.ユニット名

                            Text = CurrentAddress.UnitName

                        Case IntelligentColumns.集中制御アドレス

                            Text = CurrentAddress.Address.ToString

                        Case IntelligentColumns.テナント
                            ' Tenant and 按分 cells stay blank for 0 or negative values instead of
                            ' printing the number.
                            If CurrentAddress.Tenant > 0 Then
                                Text = CurrentAddress.Tenant.ToString
                            End If

                        Case IntelligentColumns.按分
                            If CurrentAddress.Devide > 0 Then
                                Text = CurrentAddress.Devide.ToString
                            End If

                        Case IntelligentColumns.室内ユニット系統_室内

                            Text = CurrentAddress.SystemNumber.ToString + " － " + CurrentAddress.IndoorUnitNumber.ToString

                        ' No per-address value is printed in this column, so it stays blank.
                        Case IntelligentColumns.アダプタアドレス
                            Text = ""

                    End Select

                    If Text.Length > 0 Then
                        If CurrentColumn = IntelligentColumns.室内ユニット系統_室内 Then
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    Text = "－"
                                Case Root.ApplicationModeKeys.海外版
                                    Text = " - "
                            End Select
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)

                            If CurrentAddress.SystemNumber > 0 Then
                                Text = CurrentAddress.SystemNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                            If CurrentAddress.IndoorUnitNumber > 0 Then
                                Text = CurrentAddress.IndoorUnitNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center + ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                        Else
                            _textSize = G.MeasureString(Text, _normalFont)
                            Select Case CurrentColumn
                                ' ユニット名 is left-aligned along with the text columns 系統名 to 品番, and
                                ' every other non-empty cell is centred.
                                Case IntelligentColumns.系統名 To IntelligentColumns.品番, IntelligentColumns.ユニット名
                                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Left + _normalFontWidth / 2, _currentY + _textTopSpace)
                                Case Else
                                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)
                            End Select
                        End If
                    End If

                    G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight)

                Next
                _currentY += _rowHeight
            Next

            _currentTableUnderLine = _currentY

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            _currentY += _currentTableUnderLine
            ' Outer frame between the narrow 1/30 margins, covering all twelve drawn columns.
            G.DrawRectangle(_linePen, ColumnsByTitle(IntelligentColumns.左余白).Right, _currentTableTopLine, ColumnsByTitle(IntelligentColumns.右余白).Left - ColumnsByTitle(IntelligentColumns.左余白).Right, _currentTableUnderLine - _currentTableTopLine)

            G = Nothing
        End Sub

        ''' <summary>
        ''' Same page structure for one communication adapter, reusing the MultiColumns layout with
        ''' its two fixed-dash columns. The caption and the shared caption are fixed literals rather
        ''' than text resources.
        ''' </summary>
        Private Sub SetCommunicationAdapter(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal ca As DocumentObjects.ComunicationAdapter)
            Dim Text As String = ""
            Dim G As Graphics = e.Graphics

            Dim ColumnsByTitle As SortedList(Of MultiColumns, ColumnInfo) = New SortedList(Of MultiColumns, ColumnInfo)
            Dim CurrentColumnInfo As ColumnInfo = New ColumnInfo(_drawArea.Left, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(MultiColumns.左余白, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(MultiColumns.系統名, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(MultiColumns.室内機機番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(MultiColumns.室名称, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 3 / 30)
            ColumnsByTitle.Add(MultiColumns.品番, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 1 / 30)
            ColumnsByTitle.Add(MultiColumns.ゾーン, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.設定スイッチ, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.ボタン番号, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.集中制御アドレス, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 2 / 30)
            ColumnsByTitle.Add(MultiColumns.室内ユニット系統_室内, CurrentColumnInfo)
            CurrentColumnInfo = New ColumnInfo(CurrentColumnInfo.Right, _drawArea.Width * 4 / 30)
            ColumnsByTitle.Add(MultiColumns.右余白, CurrentColumnInfo)

            _currentTableTopLine = _drawArea.Top
            _currentY = _currentTableTopLine

            Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 31)
            _textSize = G.MeasureString(Text, _titleFont)
            _currentX = _drawArea.Left + _drawArea.Width / 2 - _textSize.Width / 2
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            Text = _root.TextManager.GetFormattedText(50604, _root.ActiveDocument.Properties.SubjectName, "C - " + _pageNumber.ToString)
            _textSize = G.MeasureString(Text, _normalFont)
            _currentX = _drawArea.Left + (_drawArea.Width - _textSize.Width) / 2
            G.DrawString(Text, _normalFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height + _normalFontTopSpace

            _currentX = ColumnsByTitle(MultiColumns.左余白).Right
            ' Caption is a literal with the adapter number in parentheses, the same in every
            ' application mode.
            Text = "通信アダプタ(" + ca.Number.ToString() + ")"
            _textSize = G.MeasureString(Text, _titleFont)
            G.DrawString(Text, _titleFont, Brushes.Black, _currentX, _currentY)
            _currentY += _textSize.Height

            _currentTableTopLine = _currentY

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8

            ' The header reuses texts 16 and 17 for the two fixed-dash columns, as the multi
            ' controller table does.
            For CurrentColumn As MultiColumns = MultiColumns.min To MultiColumns.max
                Select Case CurrentColumn
                    Case MultiColumns.系統名
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 5)

                    Case MultiColumns.室内機機番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 6)

                    Case MultiColumns.室名称
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 8)

                    Case MultiColumns.品番
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 9)

                    Case MultiColumns.ゾーン
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 15)

                    Case MultiColumns.設定スイッチ
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 16)

                    Case MultiColumns.ボタン番号
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 17)

                    Case MultiColumns.集中制御アドレス
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 18)

                    Case MultiColumns.室内ユニット系統_室内
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 24)

                End Select

                _textSize = G.MeasureString(Text, _normalFont)

                If (CurrentColumn = MultiColumns.系統名 Or CurrentColumn = MultiColumns.室名称 Or CurrentColumn = MultiColumns.品番) Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + (_rowHeight * 2 - _textSize.Height) / 2)
                ElseIf (CurrentColumn = MultiColumns.室内機機番 Or CurrentColumn = MultiColumns.室内ユニット系統_室内) Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight - _textSize.Height)
                    If (CurrentColumn = MultiColumns.室内機機番) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 7)
                        _textSize = G.MeasureString(Text, _normalFont)
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                    ElseIf (CurrentColumn = MultiColumns.室内ユニット系統_室内) Then
                        Text = _root.TextManager.GetText(TextResourceKeys.印刷_コントローラ施工計画書, TestResourceOffsetKeys.Base, 25)
                        _textSize = G.MeasureString(Text, _normalFont)
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight)
                    End If
                ElseIf MultiColumns.ゾーン <= CurrentColumn And CurrentColumn <= MultiColumns.集中制御アドレス Then
                    G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _rowHeight + _textTopSpace)
                    If (CurrentColumn = MultiColumns.ゾーン) Then

                        ' Shared caption over ゾーン to 集中制御アドレス, also a literal.
                        Text = "通信アダプタ"
                        _textSize = G.MeasureString(Text, _normalFont)
                        Dim ZoneWidth As Single = 0
                        For ColumnIndex As MultiColumns = MultiColumns.ゾーン To MultiColumns.集中制御アドレス
                            ZoneWidth += ColumnsByTitle(ColumnIndex).Width
                        Next
                        G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(MultiColumns.品番).Right + ZoneWidth / 2 - _textSize.Width / 2, _currentY + _textTopSpace)
                        G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.ゾーン).Left, _currentY + _rowHeight, ColumnsByTitle(MultiColumns.集中制御アドレス).Right, _currentY + _rowHeight)

                    End If
                End If

                If (CurrentColumn < MultiColumns.max) Then
                    If (MultiColumns.ゾーン <= CurrentColumn And CurrentColumn <= MultiColumns.ボタン番号) Then
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    Else
                        G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight * 2)
                    End If
                End If

            Next
            _currentY += _rowHeight * 2

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.左余白).Right, _currentY, ColumnsByTitle(MultiColumns.右余白).Left, _currentY)

            Dim PreviousSystemName As String = ""

            _currentX = _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            ' Resume and page-break rules match the other tables, so a long address list continues
            ' under a redrawn header.
            For i As Integer = _lastAddressIndex To ca.Addresses.Count - 1
                If _currentY + _rowHeight > _drawArea.Bottom Then
                    e.HasMorePages = True
                    _lastAddressIndex = i
                    Exit For
                End If

                G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.室内機機番).Left, _currentY, ColumnsByTitle(MultiColumns.室内ユニット系統_室内).Right, _currentY)

                Dim CurrentAddress As DocumentObjects.ControllerAddress = ca.Addresses.ItemAt(i)

                For CurrentColumn As MultiColumns = MultiColumns.系統名 To MultiColumns.右余白 - 1

                    Select Case CurrentColumn

                        Case MultiColumns.系統名

                            Text = CurrentAddress.IndoorUnit.OwnerCollection.TubingSystem.Text
                            If Text = PreviousSystemName Then
                                Text = ""
                            Else
                                If PreviousSystemName.Length > 0 Then
                                    G.DrawLine(_linePen, ColumnsByTitle(MultiColumns.系統名).Left, _currentY, ColumnsByTitle(MultiColumns.系統名).Right, _currentY)
                                End If
                                PreviousSystemName = Text
                            End If

                        Case MultiColumns.室内機機番

                            Text = CurrentAddress.IndoorUnit.DrawingNumber

                        Case MultiColumns.室名称

                            Text = CurrentAddress.IndoorUnit.RoomName

                        Case MultiColumns.品番

                            Text = CurrentAddress.IndoorUnit.Master.ModelName

                        Case MultiColumns.ゾーン

                            Text = CurrentAddress.ZoneNumber.ToString

                        ' Fixed dashes, as in the multi controller table.
                        Case MultiColumns.設定スイッチ

                            Text = "-"

                        Case MultiColumns.ボタン番号

                            Text = "-"

                        Case MultiColumns.集中制御アドレス

                            Text = CurrentAddress.Address.ToString

                        Case MultiColumns.室内ユニット系統_室内

                            ' As in the other tables, this string only marks the cell as non-empty
                            ' before the dash and the numbers are drawn separately.
                            Text = CurrentAddress.SystemNumber.ToString + " － " + CurrentAddress.IndoorUnitNumber.ToString

                    End Select

                    If Text.Length > 0 Then
                        If CurrentColumn = MultiColumns.室内ユニット系統_室内 Then
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    Text = "－"
                                Case Root.ApplicationModeKeys.海外版
                                    Text = " - "
                            End Select
                            _textSize = G.MeasureString(Text, _normalFont)
                            G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)

                            If CurrentAddress.SystemNumber > 0 Then
                                Text = CurrentAddress.SystemNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                            If CurrentAddress.IndoorUnitNumber > 0 Then
                                Text = CurrentAddress.IndoorUnitNumber.ToString
                                _textSize = G.MeasureString(Text, _normalFont)
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center + ColumnsByTitle(CurrentColumn).Width / 4 - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If

                        Else
                            _textSize = G.MeasureString(Text, _normalFont)
                            If MultiColumns.系統名 <= CurrentColumn And CurrentColumn <= MultiColumns.品番 Then
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Left + _normalFontWidth / 2, _currentY + _textTopSpace)
                            Else
                                G.DrawString(Text, _normalFont, Brushes.Black, ColumnsByTitle(CurrentColumn).Center - _textSize.Width / 2, _currentY + _textTopSpace)
                            End If
                        End If
                    End If

                    G.DrawLine(_linePen, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY, ColumnsByTitle(CurrentColumn).Left + ColumnsByTitle(CurrentColumn).Width, _currentY + _rowHeight)

                Next
                _currentY += _rowHeight
            Next

            _currentTableUnderLine = _currentY

            _currentX = _drawArea.Left + _drawArea.Width / 2 - _drawArea.Width * 3 / 8
            _currentY += _currentTableUnderLine
            ' Frame over the same span as the multi controller table, between the two 4/30
            ' margins.
            G.DrawRectangle(_linePen, ColumnsByTitle(MultiColumns.左余白).Right, _currentTableTopLine, ColumnsByTitle(MultiColumns.右余白).Left - ColumnsByTitle(MultiColumns.左余白).Right, _currentTableUnderLine - _currentTableTopLine)

            G = Nothing
        End Sub

    End Class

End Namespace

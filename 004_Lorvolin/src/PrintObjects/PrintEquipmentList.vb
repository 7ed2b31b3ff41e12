Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    ''' <summary>
    ''' 機器表: one block per tubing system, outdoor units on the left and indoor units on the
    ''' right. A system that does not fit continues on the next page from the unit indexes.
    ''' </summary>
    Public Class PrintEquipmentList
        Inherits PrintDocumentBase

        ''' <summary>Columns from left to right; the order is the drawing order.</summary>
        Public Enum TableColumns
            tsText
            ModelText
            ModelNameText
            S1SW
            S3SW
            S2SW
            S5SW
            S4SW
            S6SW
            S10SW
            IndoorNumberText
            DrawingNumberText
            RoomText
            DivisionText
            MasterModelNameText
        End Enum

        ''' <summary>
        ''' Outdoor division groups whose units take an address on the DIP switches. They are
        ''' compared with the division's GroupKey, so they start at 1001, clear of the values of
        ''' OutdoorUnitGroupKeys; a division of one of these groups carries that number as GroupKey.
        ''' </summary>
        Public Enum DivisionGroupKeys
            None
            CityMultiR2 = 1001
            CityMultiR3
            CityR2
            CityR3
            MediumCityMultiR2
            MediumCityMultiR3
            MediumCityR2
            MediumCityR3
            PVMultiR2
            PVMultiR3
        End Enum

        ''' <summary>
        ''' Recomputed at the start of every page from GetDrawArea, and every column and frame is
        ''' laid out against it.
        ''' </summary>
        Protected _drawArea As RectangleF
        Protected _textSize As SizeF
        Protected _currentX As Single
        ''' <summary>
        ''' The vertical cursor of the page; the title, the header row and each system block move it
        ''' down in turn.
        ''' </summary>
        Protected _currentY As Single
        Protected _normalFontWidth As Single
        Protected _normalFontHeight As Single
        ''' <summary>
        ''' Padding above text inside a row, 15% of the height of "M"; for example, a height of 20
        ''' gives 3.
        ''' </summary>
        Protected _normalFontTopSpace As Single
        Protected _currentTableTopLine As Single
        Protected _currentTableUnderLine As Single
        ''' <summary>
        ''' Taken off the frame width so that each rectangle's right edge lands this much inside the
        ''' area's right edge.
        ''' </summary>
        Protected _rectangleOffset As Single = 1.0F
        ''' <summary>
        ''' Used directly as the For loop variable in SetEquipmentListDetails, so after an Exit For
        ''' it holds the first unit not yet printed, and the next page resumes there.
        ''' </summary>
        Protected _OutdoorIndex As Integer = 0
        Protected _IndoorIndex As Integer = 0
        ''' <summary>
        ''' The system being printed; it is kept across pages and goes back to 0 only in Reset.
        ''' </summary>
        Private _systemIndex As Integer = 0

        Public Sub New(ByVal root As Root)
            MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表))
            _pd.DefaultPageSettings.Landscape = True
        End Sub

        ''' <summary>
        ''' Must run before the document is printed again, or printing resumes at the old system and
        ''' unit indexes.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()
            _systemIndex = 0
            _OutdoorIndex = 0
            _IndoorIndex = 0
        End Sub

        ''' <summary>
        ''' For each page: measure font metrics from "M", draw the numbered title, the version info
        ''' and the column header, then print whole systems until one no longer fits.
        ''' </summary>
        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            _drawArea = Me.GetDrawArea(e)
            _textSize = e.Graphics.MeasureString("M", _normalFont)
            _normalFontWidth = _textSize.Width
            _normalFontHeight = _textSize.Height
            _normalFontTopSpace = _textSize.Height * 0.15F
            _pageNumber += 1

            _currentY = _drawArea.Top
            ' The page number follows the title, separated by two spaces.
            e.Graphics.DrawString(Me.ToString() & "  " & _pageNumber.ToString(), _titleFont, Brushes.Black, _drawArea.Left, _currentY)
            _currentY += _titleFont.GetHeight(e.Graphics)
            Me.SetVersionInfo(e)
            Me.SetEquipmentListTitle(e)

            ' Each system resumes at the saved unit indexes when the previous page filled up.
            While _systemIndex < _document.TubingSystems.Count
                ' On False, _systemIndex stays where it is, so the next page redraws the header
                ' and calls this again for the same system, which continues from the saved unit
                ' indexes.
                If Not Me.SetEquipmentListDetails(e, _document.TubingSystems.ItemAt(_systemIndex)) Then
                    e.HasMorePages = True
                    Return
                End If
                _systemIndex += 1
                ' Both indexes go back to 0 only after a system is fully printed, so the next
                ' system starts at its first units.
                _OutdoorIndex = 0
                _IndoorIndex = 0
            End While

            e.HasMorePages = False
            ' Runs only after the last page of a preview, once the total page count is known.
            If _outputMode = OutputModes.Preview Then
                Me.PerformPageCountRefresh()
            End If
        End Sub

        ''' <summary>The columns of this list, each starting at the previous one's right edge.</summary>
        Private Function GetColumns() As SortedList(Of TableColumns, ColumnInfo)
            ' Keyed by the enum, so iteration and lookups follow the column order.
            Dim columns As New SortedList(Of TableColumns, ColumnInfo)
            ' One relative width per TableColumns value, in enum order, indexed by the enum value.
            ' The seven switch columns get 0. The nonzero widths add up to 65: 8 + 5 + 10 + 3 + 5
            ' + 12 + 12 + 10.
            Dim widths() As Single = {8, 5, 10, 0, 0, 0, 0, 0, 0, 0, 3, 5, 12, 12, 10}
            Dim total As Single = 65.0F
            Dim left As Single = _drawArea.Left
            For Each col As TableColumns In [Enum].GetValues(GetType(TableColumns))
                ' Each share is the page width scaled by width/65. For example, a 1300-wide area
                ' gives tsText 1300 × 8 / 65 = 160.
                Dim info As New ColumnInfo(left, _drawArea.Width * widths(col) / total)
                ' Zero-width columns are still added, so looking up any key never fails; they sit
                ' at the same left as the next column.
                columns.Add(col, info)
                left = info.Right
            Next
            Return columns
        End Function

        ''' <summary>
        ''' Columns with no case here, the switch columns, get an empty title.
        ''' </summary>
        Private Function GetColumnTitle(ByVal column As TableColumns) As String
            Select Case column
                Case TableColumns.tsText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 26)
                Case TableColumns.ModelText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 28)
                Case TableColumns.ModelNameText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 29)
                Case TableColumns.IndoorNumberText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 39)
                Case TableColumns.DrawingNumberText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 40)
                Case TableColumns.RoomText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 41)
                Case TableColumns.DivisionText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 42)
                Case TableColumns.MasterModelNameText
                    Return _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 43)
            End Select
            Return String.Empty
        End Function

        ''' <summary>能力表のタイトル行を作成する</summary>
        Public Overridable Sub SetEquipmentListTitle(ByVal e As PrintPageEventArgs)
            Dim g As Graphics = e.Graphics
            Dim columns As SortedList(Of TableColumns, ColumnInfo) = Me.GetColumns()
            ' Leaves a gap of two padding units between the version info and the table.
            _currentY += _normalFontTopSpace * 2
            _currentTableTopLine = _currentY
            For Each col As TableColumns In columns.Keys
                ' Zero-width columns get neither a title nor a right border.
                If columns(col).Width > 0 Then
                    Dim title As String = Me.GetColumnTitle(col)
                    _textSize = g.MeasureString(title, _normalFont)
                    ' Centred horizontally in the column and moved down by one padding unit.
                    g.DrawString(title, _normalFont, Brushes.Black, columns(col).Center - _textSize.Width / 2.0F, _currentY + _normalFontTopSpace)
                    g.DrawLine(_linePen, columns(col).Right, _currentY, columns(col).Right, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                End If
            Next
            ' The header row is one font height plus padding above and below.
            _currentY += _normalFontHeight + _normalFontTopSpace * 2
            _currentTableUnderLine = _currentY
            g.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width - _rectangleOffset, _currentTableUnderLine - _currentTableTopLine)
        End Sub

        ''' <summary>
        ''' 能力表の機種行１つ分を作成する. Returns False when the page is full; the unit indexes
        ''' then mark where the next page resumes.
        ''' </summary>
        Public Overridable Function SetEquipmentListDetails(ByVal e As PrintPageEventArgs, ByVal ts As TubingSystem) As Boolean
            Dim g As Graphics = e.Graphics
            Dim columns As SortedList(Of TableColumns, ColumnInfo) = Me.GetColumns()
            ' Keeps each cell to one line and cuts long text with an ellipsis, so a row is always
            ' exactly one font height.
            Dim format As New StringFormat With {.FormatFlags = StringFormatFlags.NoWrap, .Trimming = StringTrimming.EllipsisCharacter}
            ' The outdoor list and the indoor list both start at this Y and run side by side.
            Dim startY As Single = _currentY
            Dim result As Boolean = True
            Dim outdoorRows As Integer = 0
            Dim indoorRows As Integer = 0

            ' A block needs room for 1.5 rows. For example, with a bottom of 700 and a row height
            ' of 20, a cursor at 671 gives 701 > 700, so nothing of this system is drawn on this
            ' page.
            If _currentY + _normalFontHeight * 1.5F > _drawArea.Bottom Then Return False
            ' The system name is drawn again on every page the system continues on.
            g.DrawString(ts.Text, _normalFont, Brushes.Black, New RectangleF(columns(TableColumns.tsText).Left, startY, columns(TableColumns.tsText).Width, _normalFontHeight), format)

            ' When the outdoor list finished on an earlier page, _OutdoorIndex already equals
            ' Count, so this loop does nothing and only the indoor list resumes.
            For _OutdoorIndex = _OutdoorIndex To ts.OutdoorUnits.Count - 1
                ' The row position counts rows drawn on this page, not the unit index.
                Dim y As Single = startY + outdoorRows * _normalFontHeight
                If y + _normalFontHeight * 1.5F > _drawArea.Bottom Then
                    result = False
                    Exit For
                End If
                Dim ou As OutdoorUnit = ts.OutdoorUnits.ItemAt(_OutdoorIndex)
                Me.DrawCell(g, ou.DrawingNumber, columns(TableColumns.ModelText), y, format)
                If ou.Master IsNot Nothing Then Me.DrawCell(g, ou.Master.ModelName, columns(TableColumns.ModelNameText), y, format)
                outdoorRows += 1
            Next

            ' The indoor list runs on its own from startY, with the same bottom check.
            For _IndoorIndex = _IndoorIndex To ts.IndoorUnits.Count - 1
                Dim y As Single = startY + indoorRows * _normalFontHeight
                If y + _normalFontHeight * 1.5F > _drawArea.Bottom Then
                    result = False
                    Exit For
                End If
                Dim iu As IndoorUnit = ts.IndoorUnits.ItemAt(_IndoorIndex)
                ' Shows IndexOf + 1; for example, an IndexOf of 0 prints "(1)".
                Me.DrawCell(g, "(" & (iu.IndexOf + 1).ToString() & ")", columns(TableColumns.IndoorNumberText), y, format)
                Me.DrawCell(g, iu.DrawingNumber, columns(TableColumns.DrawingNumberText), y, format)
                Me.DrawCell(g, iu.RoomName, columns(TableColumns.RoomText), y, format)
                If iu.MasterDivision IsNot Nothing Then Me.DrawCell(g, iu.MasterDivision.ShortDivisionName, columns(TableColumns.DivisionText), y, format)
                If iu.Master IsNot Nothing Then Me.DrawCell(g, iu.Master.ModelName, columns(TableColumns.MasterModelNameText), y, format)
                indoorRows += 1
            Next

            ' The block is as tall as its longer list, and at least one row for the system name.
            _currentY = startY + Math.Max(1, Math.Max(outdoorRows, indoorRows)) * _normalFontHeight + _normalFontTopSpace
            ' Column borders go down only over the height of this block.
            For Each col As TableColumns In columns.Keys
                If columns(col).Width > 0 Then g.DrawLine(_linePen, columns(col).Right, startY, columns(col).Right, _currentY)
            Next
            g.DrawRectangle(_linePen, _drawArea.Left, startY, _drawArea.Width - _rectangleOffset, _currentY - startY)
            Return result
        End Function

        Private Sub DrawCell(ByVal g As Graphics, ByVal text As String, ByVal column As ColumnInfo, ByVal y As Single, ByVal format As StringFormat)
            ' The text box is inset by half an "M" width on each side, so it is one "M" narrower
            ' than the column, and is moved down by the top padding.
            g.DrawString(text, _normalFont, Brushes.Black, New RectangleF(column.Left + _normalFontWidth / 2.0F, y + _normalFontTopSpace, column.Width - _normalFontWidth, _normalFontHeight), format)
        End Sub

        ''' <summary>
        ''' Draws a DIP switch of count levers at (x + offsetX, y) showing value in binary, lever 1
        ''' being the lowest bit (the highest when reverse). A lever that is on is filled.
        ''' </summary>
        Protected Sub DrawDipSwitch(ByVal e As PrintPageEventArgs, ByVal x As Single, ByVal y As Single, ByVal value As Integer, ByVal count As Integer, ByVal offsetX As Single, ByVal height As Single, ByVal reverse As Boolean)
            ' Each lever is half as wide as it is tall; for example, height 10 and count 4 give
            ' levers 5 wide and a switch 20 wide.
            Dim leverWidth As Single = height / 2.0F
            For i As Integer = 0 To count - 1
                ' Maps lever position to bit. For example, value 6 (binary 110) with count 3 fills
                ' levers 1 and 2, but levers 0 and 1 when reverse.
                Dim bit As Integer = If(reverse, count - 1 - i, i)
                Dim lever As New RectangleF(x + offsetX + i * leverWidth, y, leverWidth, height)
                e.Graphics.DrawRectangle(_linePen, lever.X, lever.Y, lever.Width, lever.Height)
                If ((value >> bit) And 1) = 1 Then
                    ' An on lever has its upper half filled.
                    e.Graphics.FillRectangle(Brushes.Black, lever.X, lever.Y, lever.Width, lever.Height / 2.0F)
                End If
            Next
        End Sub

    End Class
End Namespace

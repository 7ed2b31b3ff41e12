' Draws the lower part of a printed piping-system diagram page as three stacked framed blocks: a
' title with a per-system summary table, a limit-density verdict table, and a notes box. The three
' methods share layout state on the class. _infoArea gives the horizontal bounds, and _currentY,
' _currentTableTopLine and _currentTableUnderLine carry the vertical position from one block to
' the next. When the methods are called in that order, SetLimitDensity starts half a line below
' the bottom SetTitle recorded, and SetNote continues from the _currentY that SetLimitDensity
' leaves. Each block walks _usedTubingSystems in its sorted order and draws all text with the
' page's Graphics from the PrintPageEventArgs.
Option Strict On
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.FixedDataObjects.ExcelMasterDatabase

Namespace PrintObjects

    Partial Public Class PrintSystemDiagram
        Inherits PrintDocumentBase

        ''' <summary>
        ''' Draws the page number, the title, a header row and one row per used system. It leaves
        ''' _currentTableUnderLine at the bottom of the table, and SetLimitDensity reads that value.
        ''' </summary>
        Private Sub SetTitle(ByVal e As PrintPageEventArgs)
            Dim text As String = ""
            Dim g As Graphics = e.Graphics
            Dim titleFont As Font
            Dim key As NameColumns
            Dim columns As SortedList(Of NameColumns, ColumnInfo)
            Dim columnInfo As ColumnInfo

            ' Recorded so that the outer frame drawn at the end starts at the top of the info
            ' area.
            _currentTableTopLine = _infoArea.Top

            text = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_ページ数, New String() {_pageHeader & _pageNumber.ToString()})
            _textSize = g.MeasureString(text, _normalFont)
            ' The y position is raised by the text's own height, so the page number sits just
            ' above the info area's top-right corner, outside the frame.
            g.DrawString(text, _normalFont, Brushes.Black, _infoArea.Right - _textSize.Width, _infoArea.Top - _textSize.Height)

            text = _printItem.Text

            If _root.RenewalSupported Then
                Dim cntRenewal As Integer = 0
                ' Counts systems in renewal mode to choose a title suffix: one suffix if all are
                ' renewal, the other if only some are. For example, 1 of 3 takes the second
                ' suffix.
                For Each entry As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
                    If entry.Value.OperationMode = OperationModeKeys.リニューアル Then
                        cntRenewal = cntRenewal + 1
                    End If
                Next
                ' With no systems, no renewal suffix is appended.
                If _usedTubingSystems.Count > 0 AndAlso cntRenewal = _usedTubingSystems.Count Then
                    text &= "(リニューアル判定)"
                ElseIf cntRenewal > 0 AndAlso cntRenewal < _usedTubingSystems.Count Then
                    text &= "(リニューアル判定含む)"
                End If
            End If

            _textSize = g.MeasureString(text, _titleFont)
            titleFont = _titleFont
            ' A title wider than the info area in _titleFont falls back to _normalFont and is
            ' measured again, so the centring uses the width of the font actually drawn. The text
            ' is never wrapped, so even the normal font can still overflow.
            If _textSize.Width > _infoArea.Width Then
                titleFont = _normalFont
                _textSize = g.MeasureString(text, _normalFont)
            End If
            g.DrawString(text, titleFont, Brushes.Black, _infoArea.Left + _infoArea.Width / 2 - _textSize.Width / 2, _infoArea.Top + _textSize.Height * 0.15F)
            ' The title is drawn 0.15 of its height below the top, and the dividing line goes 1.2
            ' heights down, leaving space under the text.
            _currentY = CSng(_infoArea.Top + _textSize.Height * 1.2F)
            g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

            '見出しのカラムグリッドパラメータ設定

            columns = New SortedList(Of NameColumns, ColumnInfo)

            ' The widths 0.15 + 0.4 + 0.15 + 0.3 add up to the full width. Each column starts at
            ' the previous column's Left + Width, so with a width of 1000 the lefts are at offsets
            ' 0, 150, 550 and 700, and the last column ends at _infoArea.Right.
            columnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * CSng(0.15))
            columns.Add(NameColumns.物件名称_タイトル, columnInfo)

            columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * CSng(0.4) _
                            )
            columns.Add(NameColumns.物件名称, columnInfo)

            columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * CSng(0.15))
            columns.Add(NameColumns.周波数_タイトル, columnInfo)

            columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * CSng(0.3))
            columns.Add(NameColumns.周波数, columnInfo)

            _currentX = _infoArea.Left

            '見出しを表示

            For key = NameColumns.物件名称_タイトル To NameColumns.周波数
                ' The For loop steps through the enum's integer values, so the four keys must be
                ' consecutive in this order. A gap would make columns(key) throw because the key
                ' is missing from the SortedList.
                Select Case key
                    Case NameColumns.物件名称_タイトル
                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 2)
                    Case NameColumns.物件名称
                        text = _root.ActiveDocument.Properties.SubjectName
                    Case NameColumns.周波数_タイトル
                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 35)
                    Case NameColumns.周波数
                        ' Any cycle other than Hz50 prints as 60Hz.
                        text = If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, "50Hz", "60Hz")
                End Select
                _textSize = g.MeasureString(text, _normalFont)
                ' Title cells are centred in their column; value cells are left-aligned with an
                ' indent of one character width.
                If (key = NameColumns.物件名称_タイトル) Or (key = NameColumns.周波数_タイトル) Then
                    g.DrawString(text, _normalFont, Brushes.Black, columns(key).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                Else
                    g.DrawString(text, _normalFont, Brushes.Black, columns(key).Left + _normalFontWidth, _currentY + _normalFontMarginTop)
                End If

                ' Vertical dividers go only after the first three columns, because the outer
                ' rectangle drawn at the end supplies the last column's right edge.
                If key < NameColumns.周波数 Then
                    g.DrawLine(_linePen, columns(key).Left + columns(key).Width, _currentY, columns(key).Left + columns(key).Width, _currentY + _normalFontHeight)
                End If

            Next

            _currentY += _normalFontHeight
            g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

            ' Marks the top of the system list so that the two vertical dividers at the end begin
            ' here rather than in the header row.
            Dim t = _currentY

            text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 4)

            _textSize = g.MeasureString(text, _normalFont)
            ' The list heading goes in the third column with a half-character indent, above the
            ' per-system ratio text written to that column below.
            g.DrawString(text, _normalFont, Brushes.Black, columns(NameColumns.周波数_タイトル).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

            _currentY += _normalFontHeight

            Dim pos As Integer
            Dim loadingRate As Double
            Dim tubSystem As TubingSystem
            Dim column As NameColumns
            Dim systemNumber As Integer

            ' One row per system. With no systems, no rows are drawn and the table ends one line
            ' below the list heading.
            For pos = 0 To _usedTubingSystems.Count - 1
                tubSystem = _usedTubingSystems.Values(pos)
                ' Only the first three columns are filled. The fourth gets no row text, and
                ' because no divider is drawn between the third and fourth columns in this area,
                ' ratio text from the third column can run across it.
                For column = NameColumns.物件名称_タイトル To NameColumns.周波数_タイトル
                    text = ""
                    Select Case column
                        Case NameColumns.物件名称_タイトル
                            ' The list label appears only on the first row.
                            If pos = 0 Then
                                text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 3)
                            End If
                        Case NameColumns.物件名称
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    ' The number is the system's 1-based position in its owner
                                    ' collection, not in _usedTubingSystems, padded to two digits;
                                    ' an index of 4 gives "[05] ". 国内 mode uses SystemName, 海外版
                                    ' uses Text, and any other mode leaves the cell empty.
                                    systemNumber = tubSystem.OwnerCollection.IndexOf(tubSystem) + 1
                                    text = "[" & systemNumber.ToString("00") & "] " & tubSystem.SystemName
                                Case Root.ApplicationModeKeys.海外版
                                    systemNumber = tubSystem.OwnerCollection.IndexOf(tubSystem) + 1
                                    text = "[" & systemNumber.ToString("00") & "] " & tubSystem.Text
                            End Select
                        Case NameColumns.周波数_タイトル
                            '能力計算DLLが取込まれているシステムの場合、冷房能力、暖房能力の負荷率を表示
                            If tubSystem.OutdoorUnitDivision IsNot Nothing Then
                                ' With the 能力計算DLL pattern, both the 冷房 and 暖房 ratios go into a
                                ' formatted resource. Otherwise only the 冷房 ratio is shown, with
                                ' "%" appended, so 85.5 prints as "85.50%". A system without an
                                ' OutdoorUnitDivision leaves this cell empty.
                                If tubSystem.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.能力計算DLL Then
                                    text = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_能力計算DLL負荷率表示, New String() _
                                                           {tubSystem.CapacityRatio(CoolHeatKeys.冷房).ToString("0.00"), _
                                                            tubSystem.CapacityRatio(CoolHeatKeys.暖房).ToString("0.00")})
                                Else
                                    loadingRate = tubSystem.CapacityRatio(CoolHeatKeys.冷房)
                                    text = loadingRate.ToString("0.00") & "%"
                                End If
                            End If
                    End Select
                    ' Empty cells are neither measured nor drawn.
                    If text.Length > 0 Then
                        _textSize = g.MeasureString(text, _normalFont)
                        If column = NameColumns.物件名称_タイトル Then
                            g.DrawString(text, _normalFont, Brushes.Black, columns(column).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                        Else
                            g.DrawString(text, _normalFont, Brushes.Black, columns(column).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                        End If
                    End If
                Next column

                ' Every system row advances exactly one line, whatever it contains.
                _currentY += _normalFontHeight
            Next pos

            ' SetLimitDensity reads this bottom edge to position its own table.
            _currentTableUnderLine = _currentY

            g.DrawLine(_linePen, columns(NameColumns.物件名称).Left, t, columns(NameColumns.物件名称).Left, _currentTableUnderLine)
            ' Both dividers span only from t to the bottom, so they separate the system rows
            ' without cutting through the title or header.
            g.DrawLine(_linePen, columns(NameColumns.周波数_タイトル).Left, t, columns(NameColumns.周波数_タイトル).Left, _currentTableUnderLine)

            ' One frame encloses the header row, the list and the area from the info area's top,
            ' including the title.
            g.DrawRectangle(_linePen, _infoArea.Left, _infoArea.Top, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

            ' This clears only the local reference. The Graphics belongs to the event args and is
            ' not disposed here.
            g = Nothing

        End Sub

        ''' <summary>
        ''' Draws a heading and then, for each system, its number and a verdict block whose height
        ''' depends on the branch taken. It leaves _currentTableUnderLine and _currentY at the
        ''' bottom of the last block.
        ''' </summary>
        Public Overridable Sub SetLimitDensity(ByVal e As PrintPageEventArgs)

            Dim g As Graphics = e.Graphics


            Dim text As String = ""
            Dim pos As Integer
            Dim columns As SortedList(Of LimitDensityColumns, ColumnInfo)
            Dim columnInfo As ColumnInfo

            ' Starts half a line below the table SetTitle finished, so it relies on
            ' _currentTableUnderLine having been set first.
            _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2
            _currentY = _currentTableTopLine

            '第3表標題を表示
            text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 5)
            _textSize = g.MeasureString(text, _normalFont)
            g.DrawString(text, _normalFont, Brushes.Black, _infoArea.Left + _infoArea.Width / 2 - _textSize.Width / 2, _currentY + _normalFontMarginTop)
            _currentY += _normalFontHeight

            g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

            '第3表の見出しのカラムグリッドパラメータ設定
            columns = New SortedList(Of LimitDensityColumns, ColumnInfo)

            ' The two columns (0.47 + 0.53) cover the full width. Only the 記号 column's Left and
            ' the 冷媒量_室容量 column's Right are used, and verdict text is indented from the 記号 left
            ' edge, so it spans both columns.
            columnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * CSng(0.47))
            columns.Add(LimitDensityColumns.記号, columnInfo)

            columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * CSng(0.53))
            columns.Add(LimitDensityColumns.冷媒量_室容量, columnInfo)

            '内容を表示
            Dim refrigerantAmount As Double
            Dim roomCap As Double
            Dim tubSystem As TubingSystem
            Dim systemNumber As Integer

            For pos = 0 To _usedTubingSystems.Count - 1
                tubSystem = _usedTubingSystems.Values(pos)
                '中高層間(二層の場合、1tube=1systemの管理なので構成冷媒の配列はすべてFALSE)
                refrigerantAmount = tubSystem.GetRefrigerantAmount(False, 0)
                roomCap = tubSystem.RoomCapacity
                Dim lmtDensityE As Double = 0.0 '限界濃度
                If roomCap <> 0 Then
                    '限界濃度を求める
                    lmtDensityE = Math.Round(refrigerantAmount / roomCap, 3)
                End If
                '最下室(単室の場合、1tube=1systemの管理なので構成冷媒の配列はすべてFALSE)
                Dim bottomRoomCap As Double = tubSystem.BottomRoomCapacity
                Dim lmtDensityF As Double = 0.0 '限界濃度
                If bottomRoomCap <> 0 Then
                    '限界濃度を求める
                    lmtDensityF = Math.Round(refrigerantAmount / tubSystem.BottomRoomCapacity, 3)
                End If

                If pos > 0 Then
                    ' A separator goes above every system except the first, because the line drawn
                    ' under the heading already bounds the first.
                    g.DrawLine(_linePen, columns(LimitDensityColumns.記号).Left, _currentY, columns(LimitDensityColumns.冷媒量_室容量).Right, _currentY)
                End If
                systemNumber = tubSystem.OwnerCollection.IndexOf(tubSystem) + 1
                text = "[" & systemNumber.ToString("00") & "] "
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                'ALLシリーズのとき
                If tubSystem.OutdoorUnitDivision IsNot Nothing AndAlso tubSystem.OutdoorUnitDivision.LimitDensityDisableFlag Then
                    ' When the division's LimitDensityDisableFlag is set, this fixed two-line
                    ' message replaces any ratio verdict. The check comes before the zero-capacity
                    ' test, so the flag wins even when both capacities are zero.
                    text = "各室内機の設置高さ、部屋の面積、総冷媒量により設置可否の判定が必要です。" & vbLf &
                        "詳しくは据付工事説明書を確認してください。"
                    ' The wrap width is the info width minus the 2.5-character indent, and the
                    ' height is capped at ten lines. The measured height becomes the rectangle
                    ' height, and _currentY advances by it plus a margin, so the next row starts
                    ' below the wrapped text.
                    Dim w As Single = _infoArea.Width - _normalFontWidth * 2.5F
                    Dim layoutRectangle As SizeF = New SizeF(w, _normalFontHeight * 10)

                    Dim format As StringFormat = New StringFormat
                    format.Trimming = StringTrimming.Word

                    _textSize = g.MeasureString(text, _normalFont, layoutRectangle, format)

                    Dim rect As New RectangleF(columns(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop, w, _textSize.Height)

                    g.DrawString(text, _normalFont, Brushes.Black, rect, format)
                    _currentY += rect.Height + _normalFontMarginTop
                    format.Dispose()

                ElseIf roomCap = 0 And bottomRoomCap = 0 Then
                    ' Both capacities are zero, so both ratios stayed 0; this case is reported
                    ' with its own resource text instead of the pass message.
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 8)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight
                ElseIf (lmtDensityE <= 0.42) And (lmtDensityF <= 0.39) Then
                    ' Pass when E ≤ 0.42 and F ≤ 0.39. For example, E 0.315 and F 0.35 lands here,
                    ' and so does E 0.30 with a zero bottom capacity.
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 6)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight

                Else

                    ' The Else branch is reached when E > 0.42 or F > 0.39. ppmFlg turns False
                    ' once the E block is printed, so that an F block in the 0.39–0.42 band adds a
                    ' blank line before it.
                    Dim ppmFlg As Boolean = True
                    If lmtDensityE > 0.42 Then
                        ppmFlg = False
                        ' The E block is three parts: message 49 with the fixed suffix, an
                        ' amount/capacity line indented 3.5 characters, and wrapped message 51.
                        text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 49) & "で基準値を超えています。"
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight

                        ' The amount is shown with three decimals and the capacity with one, so
                        ' 12.6 and 25 print as "12.600kg" and "25.0m3".
                        text = "冷媒量(" & refrigerantAmount.ToString("0.000") & "kg)" & " 最小居室容量(" & roomCap.ToString("0.0") & "m3)"
                        g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight

                        text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 51)
                        Dim w As Single = _infoArea.Width - _normalFontWidth * 3.5F
                        Dim layoutRectangle As SizeF = New SizeF(w, _normalFontHeight * 10)

                        Dim format As StringFormat = New StringFormat
                        format.Trimming = StringTrimming.Word

                        _textSize = g.MeasureString(text, _normalFont, layoutRectangle, format)

                        Dim rect As New RectangleF(columns(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop, w, _textSize.Height)

                        g.DrawString(text, _normalFont, Brushes.Black, rect, format)
                        _currentY += rect.Height + _normalFontMarginTop
                        format.Dispose()

                    End If

                    ' F is checked against two bands. Above 0.42 uses messages 50 and 53; from
                    ' just over 0.39 up to 0.42 uses messages 50 and 52. So F = 0.45 takes this
                    ' block, F = 0.40 takes the ElseIf, and E = 0.5 with F = 0.2 prints only the E
                    ' block.
                    If lmtDensityF > 0.42 Then
                        text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50) & "で基準値を超えています。"
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight

                        text = "冷媒量(" & refrigerantAmount.ToString("0.000") & "kg)" & " 最小居室容量(" & bottomRoomCap.ToString("0.0") & "m3)"
                        g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight

                        text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 53)
                        Dim w As Single = _infoArea.Width - _normalFontWidth * 3.5F
                        Dim layoutRectangle As SizeF = New SizeF(w, _normalFontHeight * 10)

                        Dim format As StringFormat = New StringFormat
                        format.Trimming = StringTrimming.Word

                        _textSize = g.MeasureString(text, _normalFont, layoutRectangle, format)

                        Dim rect As New RectangleF(columns(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop, w, _textSize.Height)

                        g.DrawString(text, _normalFont, Brushes.Black, rect, format)
                        _currentY += rect.Height + _normalFontMarginTop
                        format.Dispose()

                    ElseIf lmtDensityF > 0.39 Then
                        ' The extra gap appears only in this band. The F > 0.42 block follows an E
                        ' block without one.
                        If ppmFlg = False Then
                            _currentY += _normalFontHeight
                        End If
                        text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50) & "で基準値を超えています。"
                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight

                        text = "冷媒量(" & refrigerantAmount.ToString("0.000") & "kg)" & " 最小居室容量(" & bottomRoomCap.ToString("0.0") & "m3)"
                        g.DrawString(text, _normalFont, Brushes.Black, columns(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop)
                        _currentY += _normalFontHeight

                        text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 52)
                        Dim w As Single = _infoArea.Width - _normalFontWidth * 3.5F
                        Dim layoutRectangle As SizeF = New SizeF(w, _normalFontHeight * 10)

                        Dim format As StringFormat = New StringFormat
                        format.Trimming = StringTrimming.Word

                        _textSize = g.MeasureString(text, _normalFont, layoutRectangle, format)

                        Dim rect As New RectangleF(columns(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop, w, _textSize.Height)

                        g.DrawString(text, _normalFont, Brushes.Black, rect, format)
                        _currentY += rect.Height + _normalFontMarginTop
                        format.Dispose()

                    End If
                End If
            Next

            _currentTableUnderLine = _currentY

            _currentY = _currentTableUnderLine

            ' The frame runs from the heading's top line to the bottom of the last verdict block.
            g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

            g = Nothing

        End Sub

        ''' <summary>
        ''' Collects one note per diagram type in use from the master data's "Notes" table, adds
        ''' building-multi and renewal notes where they apply, and draws the result as one wrapped,
        ''' framed box below _currentY.
        ''' </summary>
        Private Sub SetNote(ByVal e As PrintPageEventArgs)
            Dim buildingMulti As Boolean = False
            Dim pos As Integer

            ' buildingMulti becomes True if IsBuildingMulti holds for any used system's division.
            ' It is computed only in 国内 mode and stays False otherwise.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For pos = 0 To _usedTubingSystems.Count - 1
                    buildingMulti = buildingMulti Or IsBuildingMulti(_usedTubingSystems.Values(pos).OutdoorUnitDivision)
                Next
            End If

            Dim g As Graphics = e.Graphics
            Dim text As String = ""
            Dim w As Single
            Dim layoutRectangle As SizeF
            Dim format As StringFormat
            Dim rect As RectangleF
            Dim top As Single
            Dim diagram As InputModeTypes

            ' Steps through the InputModeTypes values from 冷媒配管 to 電源配線 in numeric order, so notes
            ' appear in that order and only for the diagrams in _usedDiagrams.
            For diagram = InputModeTypes.冷媒配管 To InputModeTypes.電源配線
                If _usedDiagrams.Contains(diagram) Then
                    Dim table As ExcelMasterDatabase.Table = _root.MasterData.Tables("Notes")
                    ' A line break goes between notes, never before the first one.
                    If text.Length > 0 Then
                        text &= vbCrLf
                    End If
                    ' In 国内 mode with building multi, the power-wiring note gets a bullet prefix
                    ' that matches the bullet lines appended after it.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso diagram = InputModeTypes.電源配線 Then
                        If buildingMulti Then
                            text &= "・"
                        End If
                    End If
                    ' Takes only the first record whose Key equals the diagram's numeric value. If
                    ' no record matches, the separator and bullet are still added.
                    For Each record As ExcelMasterDatabase.Record In table.RecordSet
                        If CInt(record.Item("Key")) = diagram Then
                            text &= record.Item("Note").ToString()
                            Exit For
                        End If
                    Next
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso diagram = InputModeTypes.電源配線 Then
                        If buildingMulti Then
                            text &= vbCrLf & "・ビル用マルチ組合せ室外機は個別電源配線を推奨しています。" & vbCrLf &
                                "　組合せ室外機を１電源配線にする場合は、プルボックス等を使用して配線してください。" & vbCrLf &
                                "　配線方法は技術資料等で確認してください。"
                        End If
                    End If
                End If
            Next

            ' Renewal notes are considered only when the 冷媒配管 diagram is in use.
            If _root.RenewalSupported AndAlso _usedDiagrams.Contains(InputModeTypes.冷媒配管) Then
                Dim cntRenewal As Integer = 0
                Dim renewalNote As String = ""
                ' Application modes other than these two leave renewalNote empty.
                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        renewalNote = "・分岐後主管サイズは、主管サイズを超えないこと。" & vbCrLf &
                            "・既設の冷媒配管は第1種冷媒配管もしくはそれ以上の設計圧力であること。" & vbCrLf &
                            "・分岐管の最高使用圧力は3.3MPa以上であること。または、当社純正品であること。" & vbCrLf &
                            "  純正品を使用する場合は下記の継手種類品番を参照ください。"
                    Case Root.ApplicationModeKeys.海外版
                        renewalNote = "・既設の冷媒配管は第1種冷媒配管もしくはそれ以上の設計圧力であること。" & vbCrLf &
                            "・分岐管の最高使用圧力は3.3MPa以上であること。または、当社純正品であること。" & vbCrLf &
                            "  純正品を使用する場合は下記の継手種類品番を参照ください。"
                End Select
                For Each item As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
                    If item.Value.OperationMode = OperationModeKeys.リニューアル Then
                        cntRenewal = cntRenewal + 1
                    End If
                Next
                ' With no systems, neither branch is taken. When every system is renewal,
                ' the renewal note replaces all the diagram notes gathered above rather than
                ' adding to them.
                If _usedTubingSystems.Count > 0 AndAlso cntRenewal = _usedTubingSystems.Count Then
                    text = renewalNote
                ElseIf cntRenewal > 0 AndAlso cntRenewal < _usedTubingSystems.Count Then
                    ' In a mixed case the renewal note is appended under its own header line after
                    ' the diagram notes.
                    text = text & vbCrLf & "※リニューアル判定時" & vbCrLf & renewalNote
                End If
            End If

            ' Leaves half a line of space below the previous block before the notes box.
            _currentY += _normalFontHeight / 2
            _currentX = _infoArea.Left
            ' The wrap width leaves half a character of padding on each side.
            w = _infoArea.Width - _normalFontWidth / 2 * 2
            layoutRectangle = New SizeF(w, _normalFontHeight * 10)
            format = New StringFormat
            format.Trimming = StringTrimming.Word
            ' The height is capped at ten lines of the normal font. The measured height drives
            ' both the text rectangle and the frame, so empty text yields a box of margins only.
            _textSize = g.MeasureString(text, _normalFont, layoutRectangle, format)
            rect = New RectangleF(_currentX + _normalFontWidth / 2, _currentY + _normalFontMarginTop, w, _textSize.Height)
            g.DrawString(text, _normalFont, Brushes.Black, rect, format)
            format.Dispose()
            top = _currentY
            ' The box bottom is the text height plus a margin above and below, and _currentY is
            ' moved there for anything drawn afterwards.
            _currentTableUnderLine = _currentY + _textSize.Height + _normalFontMarginTop * 2
            g.DrawRectangle(_linePen, _infoArea.Left, top, _infoArea.Width, _currentTableUnderLine - top)
            _currentY = _currentTableUnderLine
            g = Nothing
        End Sub

    End Class

End Namespace

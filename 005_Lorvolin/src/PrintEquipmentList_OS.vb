' Prints an equipment list table where each piping system gets one block of rows: outdoor units
' with their switch settings on the left, and indoor units on the right. SetEquipmentListTitle
' draws a two-row header with group captions and records the table's top and bottom lines.
' SetEquipmentListDetails then draws one system's block below it. Both methods lay out the same
' fifteen columns as fractions of the drawing area width, so the two layouts must stay identical
' for cells to line up under their headings. The shared _currentX/_currentY position and the
' _OutdoorIndex/_IndoorIndex counters carry state between calls, so a system that overruns the
' page continues where it stopped.
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports Lorvolin.ObjectManipulationAncestors

Public Class PrintEquipmentList_OS
	Inherits PrintObjects.PrintEquipmentList

	''' <summary>
	''' Only forwards root to the base class; all drawing state such as fonts, pens, the drawing
	''' area and the current position comes from there.
	''' </summary>
	Sub New(ByVal root As Root)
		MyBase.New(root)
	End Sub

	''' <summary>能力表のタイトル行を作成する(工事部材集計表はこれを利用する)</summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Public Overrides Sub SetEquipmentListTitle(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		Dim columnTitle As String = ""
		' Moves down two top-space gaps before the header so that it sits below the preceding
		' content.
		_currentY += _normalFontTopSpace * 2 '下寄せする
		_currentTableTopLine = _currentY '表の開始位置を記憶(縦罫線を描く際に必要)

		' Starts at the table's left edge. _currentX is then moved to each column's right edge in
		' turn, so when a group caption is drawn it holds the left boundary of that group.
		_currentX = _drawArea.Left

		'ヘッダーを表示
		Dim g As Graphics = e.Graphics

		'最初に列幅を計算してしまう(ソートされていること)

		Dim columns As New SortedList(Of TableColumns, PrintObjects.PrintDocumentBase.ColumnInfo)

		Dim colInfo As PrintObjects.PrintDocumentBase.ColumnInfo

		' Widths are expressed in 71ths of the drawing area. The parts add up to 68, so the last
		' column ends at Left + Width*68/71. For example, a width of 710 gives tsText 80 and
		' ModelText 30, with MasterModelNameText ending 680 from the left. This layout must match
		' the one in SetEquipmentListDetails.
		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(_drawArea.Left, _drawArea.Width * 8.0! / 71.0!)
		columns.Add(TableColumns.tsText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.0! / 71.0!)
		columns.Add(TableColumns.ModelText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 7.0! / 71.0!)
		columns.Add(TableColumns.ModelNameText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.1 / 71)
		columns.Add(TableColumns.S1SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.3 / 71)
		columns.Add(TableColumns.S3SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.1 / 71)
		columns.Add(TableColumns.S2SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.3 / 71)
		columns.Add(TableColumns.S5SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.0! / 71.0!)
		columns.Add(TableColumns.S4SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.3 / 71)
		columns.Add(TableColumns.S6SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.65 / 71)
		columns.Add(TableColumns.S10SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.0! / 71.0!)
		columns.Add(TableColumns.IndoorNumberText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 4.0! / 71.0!)
		columns.Add(TableColumns.DrawingNumberText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 10.0! / 71.0!)
		columns.Add(TableColumns.RoomText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 10.0! / 71.0!)
		columns.Add(TableColumns.DivisionText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 5.25 / 71)
		columns.Add(TableColumns.MasterModelNameText, colInfo)

		' Iterates over the enum's numeric range, so every value from 0 to MasterModelNameText
		' must be a key added above, or the SortedList indexer throws. The order of the values
		' also decides the left-to-right drawing order used by _currentX.
		For eachColumn As TableColumns = 0 To TableColumns.MasterModelNameText
			Select Case eachColumn
				Case TableColumns.tsText
					'ss対系統
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 26)
				Case TableColumns.ModelText
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 28)
				Case TableColumns.ModelNameText
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 29)
				Case TableColumns.S1SW
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 47)
				Case TableColumns.S3SW
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 36)
				Case TableColumns.S2SW
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 32)
				Case TableColumns.S5SW
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 33)
				Case TableColumns.S4SW
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 34)
				Case TableColumns.S6SW
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 35)
				Case TableColumns.S10SW
					columnTitle = String.Empty
				Case TableColumns.IndoorNumberText
					'接続番号
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 39)
				Case TableColumns.DrawingNumberText
					'図面記号
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 40)
				Case TableColumns.RoomText
					'室名称
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 41)
				Case TableColumns.DivisionText
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 42)
				Case TableColumns.MasterModelNameText
					'機種名
					columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 43)
			End Select

			' Measures the heading so that it can be centred horizontally in its column.
			_textSize = g.MeasureString(columnTitle, _normalFont)
			' The system column has no group caption, so its heading is lowered by half a row,
			' centring it across both header rows.
			If eachColumn = TableColumns.tsText Then
				g.DrawString(columnTitle, _normalFont, Brushes.Black, columns(eachColumn).Center - _textSize.Width / 2.0!, _currentY + (_normalFontHeight / 2) + _normalFontTopSpace * 2)
			ElseIf eachColumn >= TableColumns.ModelText Then
				' Headings inside the three groups go in the second header row, one row plus two
				' top-space gaps below the header top.
				g.DrawString(columnTitle, _normalFont, Brushes.Black, columns(eachColumn).Center - _textSize.Width / 2.0!, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
				' ModelText, S1SW and IndoorNumberText are the first columns of their groups. Only
				' at these points is a vertical separator drawn through the upper row, so each
				' group caption spans its whole group without inner lines.
				If eachColumn = TableColumns.ModelText Or eachColumn = TableColumns.S1SW Or eachColumn = TableColumns.IndoorNumberText Then
					g.DrawLine(_linePen, _currentX, _currentY, _currentX, _currentY + _normalFontHeight + _normalFontTopSpace)
					If eachColumn = TableColumns.ModelText Then
						columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 27)
						_textSize = g.MeasureString(columnTitle, _normalFont)
						' The caption is centred over ModelText and ModelNameText combined. For
						' example, with widths 30 and 70 its centre lies 50 to the right of
						' ModelText's left edge.
						g.DrawString(columnTitle, _normalFont, Brushes.Black, columns(eachColumn).Left + (columns(eachColumn).Width + columns(TableColumns.ModelNameText).Width) / 2.0! - _textSize.Width / 2.0!, _currentY + _normalFontTopSpace)
						' The horizontal line between the two header rows starts at the system
						' column's right edge, because _currentX still holds that edge. This
						' leaves the system cell undivided across both rows.
						g.DrawLine(_linePen, _currentX, _currentY + _normalFontHeight + _normalFontTopSpace, _drawArea.Right - _rectangleOffset, _currentY + _normalFontHeight + _normalFontTopSpace)
					ElseIf eachColumn = TableColumns.S1SW Then
						columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 30)
						_textSize = g.MeasureString(columnTitle, _normalFont)
						' The caption is centred across the whole switch group, from S1SW's left
						' edge to S10SW's right edge.
						g.DrawString(columnTitle, _normalFont, Brushes.Black, columns(eachColumn).Left + (columns(TableColumns.S10SW).Right - columns(eachColumn).Left) / 2.0! - _textSize.Width / 2.0!, _currentY + _normalFontTopSpace)
					ElseIf eachColumn = TableColumns.IndoorNumberText Then
						columnTitle = _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 38)
						_textSize = g.MeasureString(columnTitle, _normalFont)
						' The caption is centred across the indoor group, from IndoorNumberText to
						' the right edge of MasterModelNameText.
						g.DrawString(columnTitle, _normalFont, Brushes.Black, columns(eachColumn).Left + (columns(TableColumns.MasterModelNameText).Right - columns(eachColumn).Left) / 2.0! - _textSize.Width / 2.0!, _currentY + _normalFontTopSpace)
					End If
				End If
			Else
				g.DrawString(columnTitle, _normalFont, Brushes.Black, columns(eachColumn).Center - _textSize.Width / 2.0!, _normalFontHeight + _normalFontTopSpace)
			End If
			' Column separators below the caption row are drawn after every column except the
			' last, because the right side of the last column is closed by the outer rectangle.
			If eachColumn < TableColumns.MasterModelNameText Then
				_currentX = columns(eachColumn).Right
				g.DrawLine(_linePen, _currentX, _currentY + _normalFontHeight + _normalFontTopSpace, _currentX, _currentY + (_normalFontHeight * 2) + (_normalFontTopSpace * 2))
			End If
		Next

		' Advances past both header rows. This must match the heights used above so that detail
		' rows start directly under the header.
		_currentY += (_normalFontHeight * 2) + (_normalFontTopSpace * 2)
		_currentTableUnderLine = _currentY '表の終了位置を記憶(縦罫線を描く際に必要)

		' Frames the header from the recorded top line to the new bottom line, using the full
		' width minus _rectangleOffset.
		g.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width - _rectangleOffset, _currentTableUnderLine - _currentTableTopLine)

		' Only drops the local reference. The Graphics object belongs to the print event and is
		' not disposed here.
		g = Nothing
	End Sub

	''' <summary>能力表の機種行１つ分を作成する(工事部材集計表はこれを利用する)</summary>
	''' <param name="e"></param>
	''' <param name="ts"></param>
	''' <remarks></remarks>
	Public Overrides Function SetEquipmentListDetails(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal ts As TubingSystem) As Boolean
		'機器表を作成完了でTrue
		Dim drawResult As Boolean = True

		Dim msg As String = "" '描画文字列
		' Side length of the square switch image and the gap used to place the text after it: one
		' row height less one top-space gap.
		Dim dipSWVerticalOffset As Single = _normalFontHeight - _normalFontTopSpace
		' NoWrap with ellipsis trimming keeps long names on a single line, cut off with an
		' ellipsis instead of spilling into the next row.
		Dim strFormat As New StringFormat
		strFormat.FormatFlags = StringFormatFlags.NoWrap
		strFormat.Trimming = StringTrimming.EllipsisCharacter

		Dim g As System.Drawing.Graphics = e.Graphics
		' The top of this system's block. Outdoor and indoor rows both start from here, and the
		' final borders are drawn from it.
		Dim startYPos As Single = _currentY
		Dim outdoorLeftXPos As Single = 0.0!
		Dim rowOutdoorNumber As Integer = 0 '行数(室外機)
		Dim rowIndoorNumber As Integer = 0  '行数(室内機)

		' Adds a top-space gap so that text does not touch the line above.
		_currentY += _normalFontTopSpace '上寄せする

		Dim columns As New SortedList(Of TableColumns, PrintObjects.PrintDocumentBase.ColumnInfo)

		Dim colInfo As PrintObjects.PrintDocumentBase.ColumnInfo

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(_drawArea.Left, _drawArea.Width * 8.0! / 71.0!)
		columns.Add(TableColumns.tsText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.0! / 71.0!)
		columns.Add(TableColumns.ModelText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 7.0! / 71.0!)
		columns.Add(TableColumns.ModelNameText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.1 / 71)
		columns.Add(TableColumns.S1SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.3 / 71)
		columns.Add(TableColumns.S3SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.1 / 71)
		columns.Add(TableColumns.S2SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.3 / 71)
		columns.Add(TableColumns.S5SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.0! / 71.0!)
		columns.Add(TableColumns.S4SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.3 / 71)
		columns.Add(TableColumns.S6SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 3.65 / 71)
		columns.Add(TableColumns.S10SW, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 2.0! / 71.0!)
		columns.Add(TableColumns.IndoorNumberText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 4.0! / 71.0!)
		columns.Add(TableColumns.DrawingNumberText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 10.0! / 71.0!)
		columns.Add(TableColumns.RoomText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 10.0! / 71.0!)
		columns.Add(TableColumns.DivisionText, colInfo)

		colInfo = New PrintObjects.PrintDocumentBase.ColumnInfo(colInfo.Right, _drawArea.Width * 5.25 / 71)
		columns.Add(TableColumns.MasterModelNameText, colInfo)

		'ss対系統
		g.DrawString(ts.Text, _normalFont, Brushes.Black, columns(TableColumns.tsText).Left + _normalFontWidth / 2.0!, _currentY)

		' A system with no units still gets one row, so that its name and frame are printed.
		If ts.OutdoorUnits.Count = 0 And ts.IndoorUnits.Count = 0 Then
			rowOutdoorNumber = 1
		Else
			' Fixed offsets handed to DrawDipSwitch, which places the switch graphic relative to
			' the column's left edge.
			Dim dipSwitchX As Single = _normalFontWidth / 2
			Dim dipSwitchY As Single = _normalFontHeight - (_normalFontTopSpace * 2) + 1

			' Starts from _OutdoorIndex rather than 0, so a call made for a continuation page
			' resumes at the first undrawn unit. The counter is not reset in this method.
			For _OutdoorIndex = _OutdoorIndex To ts.OutdoorUnits.Count - 1
				' Stops before a row whose bottom plus half a row would pass the page bottom. For
				' example, with a bottom of 1000 and a row height of 20, any row starting above
				' 970 is deferred. The False result tells the caller that more remains.
				If _currentY + _normalFontHeight * 1.5! > _drawArea.Bottom Then
					'用紙からオーバーする場合
					drawResult = False
					Exit For
				End If

				Dim ou As OutdoorUnit = ts.OutdoorUnits.ItemAt(_OutdoorIndex)

				rowOutdoorNumber += 1
				Dim isMainUnit As Boolean = True
				' A unit without a master record counts as a main unit. Otherwise it is a main
				' unit only when its division's MainUnitKey is 0.
				If Not ou.Master Is Nothing Then
					isMainUnit = (ou.Master.Division.MainUnitKey = 0)
				End If
				' Only the outdoor columns are filled here. The indoor columns are filled by the
				' second loop on the same rows.
				For eachColumn As TableColumns = TableColumns.ModelText To TableColumns.S10SW
					Select Case eachColumn
						Case TableColumns.ModelText
							'図面記号
							msg = ou.DrawingNumber
						Case TableColumns.ModelNameText
							'機種名
							msg = If(ou.Master Is Nothing, "", ou.Master.ModelName)
						Case TableColumns.S1SW
							msg = "S1"
						Case TableColumns.S3SW
							msg = "S3"
						Case TableColumns.S2SW
							msg = "S2"
						Case TableColumns.S5SW
							msg = "S5"
						Case TableColumns.S4SW
							msg = "S4"
						Case TableColumns.S6SW
							msg = "S6"
						Case TableColumns.S10SW
							msg = "S10"
					End Select

					_textSize = g.MeasureString(msg, _normalFont)

					If eachColumn = TableColumns.ModelText Or eachColumn = TableColumns.ModelNameText Then
						Dim msgRect As New RectangleF(columns(eachColumn).Left + _normalFontWidth / 2.0!, _currentY, columns(eachColumn).Width - _normalFontWidth, _normalFontHeight)
						g.DrawString(msg, _normalFont, Brushes.Black, msgRect, strFormat)
					ElseIf eachColumn = TableColumns.S1SW Then
						' S1 shows the indoor unit count for Separate systems and the unit number
						' for the listed R2/R3 groups. For any other division the cell stays
						' empty.
						If ts.OutdoorUnitDivision.Type = EnergyTypes.Separate Then
							'ベース面のxとは異なるため、引数で指定
							DrawDipSwitch(e, columns(eachColumn).Left, _currentY, ts.IndoorUnits.Count, 5, dipSwitchX, dipSwitchY, False)
						ElseIf ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityR2 Or
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityR3 Or
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityMultiR2 Or
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityMultiR3 Or
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.PVMultiR2 Or
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.PVMultiR3 Or
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityR2 OrElse
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityR3 OrElse
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityMultiR2 OrElse
								ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityMultiR3 Then
							'ベース面のxとは異なるため、引数で指定
							DrawDipSwitch(e, columns(eachColumn).Left, _currentY, ou.UnitNumber, 3, dipSwitchX, dipSwitchY, False)
						End If
					ElseIf eachColumn = TableColumns.S3SW Then
						' S3 is set only on the main unit numbered 1 of a Multi-type system
						' flagged IsMulti. Its value is the number of outdoor units in the system.
						If isMainUnit AndAlso _
							(ou.UnitNumber = 1 AndAlso _
							ts.OutdoorUnitDivision.Type = EnergyTypes.Multi AndAlso _
							ts.OutdoorUnitDivision.IsMulti = True) Then
							If ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityR2 Or
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityR3 Or
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityMultiR2 Or
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityMultiR3 Or
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.PVMultiR2 Or
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.PVMultiR3 Or
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityR2 OrElse
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityR3 OrElse
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityMultiR2 OrElse
											ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityMultiR3 Then
								DrawDipSwitch(e, columns(eachColumn).Left, _currentY, ts.OutdoorUnits.Count, 3, dipSwitchX, dipSwitchY, False)
							End If
						End If
					ElseIf eachColumn = TableColumns.S2SW Then
						If isMainUnit AndAlso _
										 ou.UnitNumber = 1 AndAlso _
										 ts.OutdoorUnitDivision.Type = EnergyTypes.Multi Then
							' Integer division keeps the tens digit of the system address. For
							' example, address 53 gives 5, and its ones digit 3 appears in S5.
							DrawDipSwitch(e, columns(eachColumn).Left, _currentY, ou.SystemAddress \ 10, 2, dipSwitchX, dipSwitchY, False)
						End If
					ElseIf eachColumn = TableColumns.S5SW Then
						If ts.OutdoorUnitDivision.Type = EnergyTypes.Separate Then
							' Separate systems show the whole system address in S5 through
							' DrawDipSwitch, rather than a rotary image.
							DrawDipSwitch(e, columns(eachColumn).Left, _currentY, ou.SystemAddress, 5, dipSwitchX, dipSwitchY, False)
						Else
							If isMainUnit AndAlso _
								ou.UnitNumber = 1 Then
								g.DrawImage(_root.ImageManager.GetImage("address_switch"), columns(eachColumn).Left + _normalFontWidth / 2.0!, _currentY, dipSWVerticalOffset, dipSWVerticalOffset)
								' Ones digit of the address, drawn as text after the rotary image.
								' Address 53 gives 3.
								Dim addressNumber As Integer = ou.SystemAddress Mod 10
								msg = addressNumber.ToString
								_textSize = g.MeasureString(msg, _normalFont)
								g.DrawString(msg, _normalFont, Brushes.Black, columns(eachColumn).Left + _normalFontWidth + (dipSWVerticalOffset), _currentY)
							End If
						End If
					ElseIf eachColumn = TableColumns.S4SW Then
						If isMainUnit AndAlso _
										 ou.UnitNumber = 1 AndAlso _
										 ts.OutdoorUnitDivision.Type = EnergyTypes.Multi AndAlso _
										 ts.OutdoorUnitDivision.IsMulti Then
							If ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityR2 Or
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityR3 Or
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityMultiR2 Or
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.CityMultiR3 Or
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.PVMultiR2 Or
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.PVMultiR3 Or
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityR2 OrElse
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityR3 OrElse
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityMultiR2 OrElse
							ts.OutdoorUnitDivision.GroupKey = DivisionGroupKeys.MediumCityMultiR3 Then
								' Tens digit of the indoor plus ice thermal storage unit count.
								' For example, 23 units give 2, and the ones digit goes to S6.
								DrawDipSwitch(e, columns(eachColumn).Left, _currentY, (ts.IndoorUnits.Count + ts.IceThermalStorageUnits.Count) \ 10, 3, dipSwitchX, dipSwitchY, True)
							End If
						End If
					ElseIf eachColumn = TableColumns.S6SW Then
						If isMainUnit AndAlso _
										 ou.UnitNumber = 1 AndAlso _
										 ts.OutdoorUnitDivision.Type = EnergyTypes.Multi Then
							g.DrawImage(_root.ImageManager.GetImage("address_switch"), columns(eachColumn).Left + _normalFontWidth / 2.0!, _currentY, dipSWVerticalOffset, dipSWVerticalOffset)
							' With IsMulti, S6 shows only the ones digit of the count (23 gives
							' 3). Otherwise it shows the whole count in hexadecimal (23 gives
							' "17").
							If ts.OutdoorUnitDivision.IsMulti Then
								Dim addressNumber As Integer = (ts.IndoorUnits.Count + ts.IceThermalStorageUnits.Count) Mod 10
								msg = addressNumber.ToString
							Else
								msg = Hex(ts.IndoorUnits.Count + ts.IceThermalStorageUnits.Count)
							End If
							_textSize = g.MeasureString(msg, _normalFont)
							g.DrawString(msg, _normalFont, Brushes.Black, columns(eachColumn).Left + _normalFontWidth + (dipSWVerticalOffset), _currentY)
						End If
					ElseIf eachColumn = TableColumns.S10SW Then
						'ガス判別
						If ts.OutdoorUnitDivision.Type = EnergyTypes.Separate AndAlso ts.Document.Properties.GasTypeName.Length > 0 Then
							' The gas type name is printed directly after the image, without the
							' extra half-font gap used in S5 and S6.
							g.DrawImage(_root.ImageManager.GetImage("address_switch"), columns(eachColumn).Left + _normalFontWidth / 2.0!, _currentY, dipSWVerticalOffset, dipSWVerticalOffset)
							g.DrawString(ts.Document.Properties.GasTypeName, _normalFont, Brushes.Black, columns(eachColumn).Left + _normalFontWidth / 2.0! + (dipSWVerticalOffset), _currentY)
						End If
					End If
				Next

				' One row per outdoor unit. The outdoor row count drives the final block height
				' together with the indoor count.
				_currentY += _normalFontHeight
			Next

			outdoorLeftXPos = _currentX
			' Rewinds to the block's first row, so indoor units print beside the outdoor units
			' instead of below them.
			_currentY = startYPos + _normalFontTopSpace

			' Resumes from _IndoorIndex, like the outdoor loop. This loop runs even if the outdoor
			' loop stopped on overflow, and it runs its own page-bottom check.
			For _IndoorIndex = _IndoorIndex To ts.IndoorUnits.Count - 1
				If _currentY + _normalFontHeight * 1.5! > _drawArea.Bottom Then
					'用紙からオーバーする場合
					drawResult = False
					Exit For
				End If

				Dim iu As IndoorUnit = ts.IndoorUnits.ItemAt(_IndoorIndex)

				rowIndoorNumber += 1
				_currentX = outdoorLeftXPos

				'接続番号のみ中央揃えとする
				For eachColumn As TableColumns = TableColumns.IndoorNumberText To TableColumns.MasterModelNameText
					Select Case eachColumn
						' The connection number is the unit's zero-based IndexOf plus one, in
						' parentheses. IndexOf 0 prints "(1)".
						Case TableColumns.IndoorNumberText
							'室内機接続番号(通し番号)
							msg = "(" & (iu.IndexOf + 1).ToString & ")"
						Case TableColumns.DrawingNumberText
							'図面記号
							msg = iu.DrawingNumber
						Case TableColumns.RoomText
							'室名称
							msg = iu.RoomName
						Case TableColumns.DivisionText
							'マスタ機種::部課コード名称
							msg = iu.MasterDivision.ShortDivisionName
						Case TableColumns.MasterModelNameText
							'マスタ機種::機種名
							msg = If(iu.Master Is Nothing, "", iu.Master.ModelName)
					End Select

					_textSize = g.MeasureString(msg, _normalFont)

					' Only the connection number is centred. The other indoor columns are
					' left-aligned in a rectangle inset by half a font width on each side and
					' trimmed with an ellipsis.
					If eachColumn = TableColumns.IndoorNumberText Then
						g.DrawString(msg, _normalFont, Brushes.Black, columns(eachColumn).Center - _textSize.Width / 2.0!, _currentY)
					Else
						Dim msgRect As New RectangleF(columns(eachColumn).Left + _normalFontWidth / 2.0!, _currentY, columns(eachColumn).Width - _normalFontWidth, _normalFontHeight)
						g.DrawString(msg, _normalFont, Brushes.Black, msgRect, strFormat)
					End If

				Next

				_currentY += _normalFontHeight
			Next
		End If


		' The block is as tall as the longer of the two columns. For example, 2 outdoor rows and 5
		' indoor rows at a row height of 20 end 100 plus one top-space gap below startYPos. After
		' an overflow, only the rows drawn in this call are counted.
		Dim rowCount As Integer = Math.Max(rowOutdoorNumber, rowIndoorNumber)
		_currentX = _drawArea.Left
		_currentY = rowCount * _normalFontHeight + _normalFontTopSpace + startYPos
		'縦罫線
		For eachColumn As TableColumns = 0 To TableColumns.MasterModelNameText
			_currentX = columns(eachColumn).Right
			g.DrawLine(_linePen, _currentX, startYPos, _currentX, _currentY)
		Next

		' Frames the whole block so that it closes against the next system's block or the header.
		g.DrawRectangle(_linePen, _drawArea.Left, startYPos, _drawArea.Width - _rectangleOffset, _currentY - startYPos)

		g = Nothing
		' Releases the StringFormat created at the start. The Graphics is left to its owner.
		strFormat.Dispose()
		Return drawResult
	End Function

End Class

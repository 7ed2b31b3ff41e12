' Prints a multi-page summary sheet for a tubing document: a page box and title table on each
' page, a per-system table and refrigerant tubing tables with added-charge totals on the first
' page, then joint, unit and controller lists that can span pages. The constructor sorts the
' tubing systems into UnitListManager instances and refreshes their lists once.
' PrintPageEventHandler calls the drawing methods in a fixed order, and each table is placed from
' the edges the previous one left in _currentTableTopLine and _currentTableUnderLine. The list
' methods keep their row positions between pages, and the handler asks for another page until all
' three lists are done.
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects
Imports Belnedex.DrawingObjects
Namespace PrintObjects
''' <summary>
''' Relies on PrintDocumentBase for the print document _pd, _root, _document, the fonts, _linePen,
''' _pageNumber, _outputMode, GetDrawArea and SetVersionInfo; this class lays out and draws the page
''' content inside the area the base returns.
''' </summary>
Public Class PrintTotalTable
	Inherits PrintDocumentBase
#Region "Private constant"

	Private Const _rowSystemCount As Integer = 4

	''' <summary>
	''' Prefix for the page number in the box at the top right; on the third page the box reads "T -
	''' 3".
	''' </summary>
	Private Const _pageHeader As String = "T - "
	''' <summary>
	''' Shown in place of any added-charge total that is zero or less, so an empty total prints as a
	''' dash instead of "0.000".
	''' </summary>
	Private Const _noCountString As String = "-"

#End Region

#Region "Private enumeration"
	''' <summary>
	''' Column positions of the title table. In every enum here, max repeats the value of the last
	''' member, so loops written "first To max" visit each column exactly once.
	''' </summary>
	Private Enum TitleColumns
		物件名称 = 0
		物件名称_名称 = 1
		周波数 = 2
		max = 2
	End Enum
	''' <summary>
	''' Columns of the per-system table; the 記号 and 系統名称 headers share one merged header cell.
	''' </summary>
	Private Enum SystemNameColumns
		記号 = 0
		系統名称 = 1
		室外機台数 = 2
		室内機台数 = 3
		室内外容量比 = 4
		max = 4
	End Enum
	''' <summary>
	''' Columns of the three tubing tables. SetTubingList and SetTubingListRenewal rely on the
	''' numbers: "&lt; チャージ量" means every column but the last, and "2 &lt;= tubingSize" picks 数量 and
	''' チャージ量.
	''' </summary>
	Public Enum TubingSizeColumns
		記号 = 0
		配管サイズ = 1
		数量 = 2
		チャージ量 = 3
		max = 3
	End Enum
	''' <summary>
	''' Columns of the joint list; each column is one sixth of the draw width, so the three fill the
	''' right half.
	''' </summary>
	Private Enum JointTypeColumns
		継手類種類 = 0
		品番 = 1
		数量 = 2
		max = 2
	End Enum
	''' <summary>
	''' Columns of the unit list, laid out the same way as the joint list.
	''' </summary>
	Private Enum TypeColumns
		タイプ = 0
		品番 = 1
		数量 = 2
		max = 2
	End Enum
	''' <summary>
	''' Columns of the controller list; the first column takes two sixths of the width, so the two
	''' together still fill the right half.
	''' </summary>
	Private Enum ControllerColumns
		タイプ = 0
		数量 = 1
		max = 1
	End Enum
#End Region

#Region "Protected field"
	''' <summary>
	''' Printable area for the current page, refreshed at the start of every page; all widths and
	''' positions below are fractions of it.
	''' </summary>
	Protected _drawArea As RectangleF
	''' <summary>
	''' Scratch result of the latest MeasureString, overwritten by nearly every drawing step, so it
	''' is only meaningful right after the measurement that set it.
	''' </summary>
	Protected _textSize As SizeF
	''' <summary>
	''' Layout cursor shared by all drawing methods; each method resets it from the table-edge
	''' fields before it draws anything.
	''' </summary>
	Protected _currentY As Single
	Protected _currentX As Single
	''' <summary>
	''' Width of "M" in the normal font, used as a one-character indent for left-aligned text and as
	''' padding for right-aligned numbers.
	''' </summary>
	Protected _normalFontWidth As Single
	''' <summary>
	''' Height of "M" in the normal font; a body row is this height plus _normalFontTopSpace, and
	''' the gap between stacked tables is one of this height.
	''' </summary>
	Protected _normalFontHeight As Single
	''' <summary>
	''' Space above the text inside a row, 15 percent of _normalFontHeight.
	''' </summary>
	Protected _normalFontTopSpace As Single
#End Region

#Region "Private fields"
	Private _systemIndex As Integer = 0
	''' <summary>
	''' Top of the table being drawn; SetSystemList sets it and SetTubingList reuses it so the
	''' tubing tables start level with the system table.
	''' </summary>
	Protected _currentTableTopLine As Single
	''' <summary>
	''' Bottom of the last finished table; the next table starts one font height below it. On pages
	''' after the first, SetTitle leaves it at the bottom of the title table, so resumed lists start
	''' there.
	''' </summary>
	Protected _currentTableUnderLine As Single
	''' <summary>
	''' Bottom of the title table, from which SetSystemList places its table one font height lower.
	''' </summary>
	Private _titleTableUnderLine As Single
	''' <summary>
	''' Next item to print in each list. They persist across PrintPageEventHandler calls so a list
	''' cut off at the bottom of one page resumes on the next, and the handler rewinds them after
	''' the last page.
	''' </summary>
	Private _jointListIndex As Integer = 0
	Private _unitListIndex As Integer = 0
	Private _controllerListIndex As Integer = 0
	Private _rowCount As Integer = 1

	Private _documentNames As SortedList(Of Integer, String) = Nothing
	Private _usedTubingSystems As SortedList(Of Integer, TubingSystem) = Nothing
	''' <summary>
	''' Manager for every tubing system not in 平面図 drawing mode; its joint, unit, controller and
	''' renewal tube lists feed the paginated lists and the renewal table.
	''' </summary>
	Protected _ulm As UnitListManager = Nothing
	''' <summary>
	''' Manager holding only non-renewal systems with R32 refrigerant; when it holds none, the R32
	''' table is skipped.
	''' </summary>
	Protected _ulmR32 As UnitListManager = Nothing
	''' <summary>
	''' Created only in 海外版 mode and left Nothing otherwise, so any use has to test the application
	''' mode first, as the constructor does.
	''' </summary>
	Protected _ulmR410AAddDischargePipe As UnitListManager = Nothing
	''' <summary>
	''' Manager holding non-renewal systems whose refrigerant is R410 or None; when it holds none,
	''' the R410A table is skipped.
	''' </summary>
	Protected _ulmR410A As UnitListManager = Nothing
	''' <summary>
	''' True when any tubing system in the document is in リニューアル mode; it adds the renewal table on
	''' the first page and changes the merged header text of the other tubing tables.
	''' </summary>
	Protected _renewalIncluded As Boolean = False

#End Region

#Region "Constructor"
	''' <summary>
	''' Builds all unit lists before printing starts; the handler reads the list counts on every
	''' page, so every manager must be filled and refreshed here.
	''' </summary>
	Public Sub New(root As Root)
		' The base receives the root and the title text for this printout.
		MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表))
		Me._documentNames = New SortedList(Of Integer, String)()
		' Landscape, since the page is split into a left area of 5/11 and a right area of one half
		' of the draw width.
		Me._pd.DefaultPageSettings.Landscape = True

		' Every tubing system except those in 平面図 drawing mode is added under its Key, and the
		' lists are built once from the full set.
		Me._ulm = Me._root.ObjectCreator.CreateUnitListManager(Me._root)
		For Each ts As TubingSystem In Me._document.TubingSystems
			If ts.DrawingMode <> DrawingModeKeys.平面図 Then
				Me._ulm.TubingSystems.Add(ts.Key, ts)
			End If
		Next
		Me._ulm.UpdateUnitList()

		Me._ulmR32 = Me._root.ObjectCreator.CreateUnitListManager(Me._root)
		Me._ulmR410A = Me._root.ObjectCreator.CreateUnitListManager(Me._root)
		If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
			Me._ulmR410AAddDischargePipe = Me._root.ObjectCreator.CreateUnitListManager(Me._root)
		End If
		For Each ts As TubingSystem In Me._document.TubingSystems
			' A system goes to a refrigerant manager only when it is not in リニューアル mode, not in
			' 平面図 mode and has an outdoor unit division; renewal systems are totalled separately
			' by SetTubingListRenewal, and the others appear in neither tubing table.
			If ts.OperationMode <> PpgGlobalModule.OperationModeKeys.リニューアル AndAlso ts.DrawingMode <> DrawingModeKeys.平面図 AndAlso ts.OutdoorUnitDivision IsNot Nothing Then
				' A refrigerant of None is grouped with R410, so systems without a set refrigerant
				' appear in the R410A table.
				If ts.OutdoorUnitDivision.RefrigerantType = FixedDataObjects.RefrigerantTypeKeys.R410 OrElse ts.OutdoorUnitDivision.RefrigerantType = FixedDataObjects.RefrigerantTypeKeys.None Then
					Me._ulmR410A.TubingSystems.Add(ts.Key, ts)
					' The add-discharge-pipe manager receives a subset of the R410A systems: those
					' in the PAC_3WAY_MF3 group, and only in 海外版 mode, the one mode in which that
					' manager exists.
					If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3 Then
						Me._ulmR410AAddDischargePipe.TubingSystems.Add(ts.Key, ts)
					End If
				End If
				If ts.OutdoorUnitDivision.RefrigerantType = FixedDataObjects.RefrigerantTypeKeys.R32 Then
					Me._ulmR32.TubingSystems.Add(ts.Key, ts)
				End If
			End If
		Next
		' Lists are refreshed only after every system has been added; the add-discharge-pipe
		' manager is refreshed under the same mode test that created it, since it is Nothing
		' otherwise.
		Me._ulmR32.UpdateUnitList()
		Me._ulmR410A.UpdateUnitList()
		If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
			Me._ulmR410AAddDischargePipe.UpdateUnitList()
		End If

		' Every list starts at its first item.
		Me._jointListIndex = 0
		Me._unitListIndex = 0
		Me._controllerListIndex = 0
		' The scan covers all systems, including 平面図 ones, and stops at the first renewal system
		' found; a renewal system in 平面図 mode sets the flag but adds no rows, because _ulm
		' excludes it.
		For Each ts As TubingSystem In Me._document.TubingSystems
			If ts.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
				Me._renewalIncluded = True
				Exit For
			End If
		Next
	End Sub
#End Region

#Region "Protected function"
	''' <summary>
	''' Draws one page and sets HasMorePages. Every page gets the title; page 1 also gets the system
	''' and tubing tables, which are never split and must fit on that page. Then the joint, unit and
	''' controller lists follow in that order; the first one that runs out of room ends the page
	''' with HasMorePages True, and the next call resumes it below the title table.
	''' </summary>
	Protected Overrides Sub PrintPageEventHandler(sender As Object, e As PrintPageEventArgs)
		' The draw area is read again for each page, since every position below scales from it.
		Me._drawArea = Me.GetDrawArea(e)
		Dim ts As TubingSystem = Me._document.TubingSystems.ItemAt(Me._systemIndex)
		' Metrics come from measuring "M" on this page's Graphics. With a height of 20, the top
		' space is 3 and a body row is 23 units tall.
		Me._textSize = e.Graphics.MeasureString("M", Me._normalFont)
		Me._normalFontWidth = Me._textSize.Width
		Me._normalFontHeight = Me._textSize.Height
		Me._normalFontTopSpace = Me._textSize.Height * 0.15F
		' Counted before SetTitle draws it, so the box shows this page's number and the page-1
		' test below sees it.
		Me._pageNumber += 1

		Me.SetTitle(e)
		Me.SetVersionInfo(e)
		' Only the first page carries the system and tubing tables; later pages hold just the
		' title and the rest of the lists.
		If Me._pageNumber = 1 Then
			Me.SetSystemList(e)
			Me.SetTubingList(e)
			If Me._renewalIncluded Then
				Me.SetTubingListRenewal(e)
			End If
		End If
		' A list is entered only while its index still points at an item, so an empty list is
		' skipped header and all, a list finished on an earlier page is skipped, and a list
		' finished mid-page lets the next list start below it on the same page.
		If Me._jointListIndex <= Me._ulm.JointList.Count - 1 Then
			' False means rows are left over; the page ends here and the same list continues on
			' the next page.
			If Not Me.SetJyointTypeList(e) Then
				e.HasMorePages = True
				Return
			End If
		End If
		If Me._unitListIndex <= Me._ulm.UnitList.Count - 1 Then
			If Not Me.SetTypeList(e) Then
				e.HasMorePages = True
				Return
			End If
		End If
		If Me._controllerListIndex <= Me._ulm.ControllerList.Count - 1 Then
			If Not Me.SetControllerList(e) Then
				e.HasMorePages = True
				Return
			End If
		End If

		' Reached only once all three lists are finished.
		e.HasMorePages = False
		' In preview mode PerformPageCountRefresh is called once the last page is drawn.
		If Me._outputMode = OutputModes.Preview Then
			Me.PerformPageCountRefresh()
		End If
		' The list positions are rewound, so a later run with this instance starts each list at
		' its first row.
		Me._jointListIndex = 0
		Me._unitListIndex = 0
		Me._controllerListIndex = 0
	End Sub

	''' <summary>
	''' Draws the page box at the top right and the title table at the top left. It sets
	''' _titleTableUnderLine for SetSystemList and leaves _currentTableUnderLine at the title table
	''' bottom, which continuation pages use as the start for resumed lists.
	''' </summary>
	Private Sub SetTitle(e As PrintPageEventArgs)
		Dim _text As String = ""
		Dim g As Graphics = e.Graphics

		Me._currentTableTopLine = Me._drawArea.Top
		Me._currentY = Me._currentTableTopLine
		' The page box is 1/20 of the draw width at the right edge, and its texts are centred at
		' _currentX + Width/40. With a width of 1000, the box is 50 wide and its texts centre 25
		' in from its left side.
		Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 20

		_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 26)
		Me._textSize = g.MeasureString(_text, Me._normalFont)
		g.DrawString(_text, Me._normalFont, Brushes.Black, Me._currentX + Me._drawArea.Width / 40 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
		' Divides the box under its first text row.
		g.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._textSize.Height + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._textSize.Height + Me._normalFontTopSpace)
		_text = _pageHeader & Me._pageNumber.ToString()
		Me._textSize = g.MeasureString(_text, Me._normalFont)
		g.DrawString(_text, Me._normalFont, Brushes.Black, Me._currentX + Me._drawArea.Width / 40 - Me._textSize.Width / 2, Me._currentY + Me._textSize.Height + Me._normalFontTopSpace * 2)
		' The box height is two text rows with their top spaces; this value only sizes the
		' rectangle below and is replaced at the end of the method.
		Me._currentTableUnderLine = Me._currentY + Me._textSize.Height * 2 + Me._normalFontTopSpace * 2
		g.DrawRectangle(Me._linePen, Me._currentX, Me._drawArea.Top, Me._drawArea.Width / 20, Me._currentTableUnderLine - Me._drawArea.Top)

		' The title uses the title font and starts at the top left, level with the page box.
		_text = " " & Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 27)
		Me._textSize = g.MeasureString(_text, Me._titleFont)
		g.DrawString(_text, Me._titleFont, Brushes.Black, Me._drawArea.Left, Me._drawArea.Top + Me._normalFontTopSpace)
		' The title table starts right under the title text measured in the title font.
		Me._currentY = Me._drawArea.Top + Me._textSize.Height + Me._normalFontTopSpace
		g.DrawLine(Me._linePen, Me._drawArea.Left, Me._currentY, Me._drawArea.Left + Me._drawArea.Width * 5 / 11, Me._currentY)
		Dim cis As New SortedList(Of TitleColumns, ColumnInfo)()
		' Widths are 12, 68 and 20 percent of 5/11 of the draw width, each column starting at the
		' previous Left + Width. With a width of 1100 the table is 500 wide and the columns are
		' 60, 340 and 100.
		Dim ci As New ColumnInfo(Me._drawArea.Left, CSng(Me._drawArea.Width * 5 / 11 * 0.12))
		cis.Add(TitleColumns.物件名称, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width * 5 / 11 * 0.68))
		cis.Add(TitleColumns.物件名称_名称, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width * 5 / 11 * 0.2))
		cis.Add(TitleColumns.周波数, ci)

		Me._currentX = Me._drawArea.Left
		For titleColumn As TitleColumns = TitleColumns.物件名称 To TitleColumns.max
			Select Case titleColumn
				Case TitleColumns.物件名称
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 1)
				Case TitleColumns.物件名称_名称
					_text = Me._document.Properties.SubjectName
				Case TitleColumns.周波数
					' Any cycle other than Hz50 is printed as 60Hz.
					_text = If(Me._document.Properties.Cycle = CycleKeys.Hz50, "50Hz", "60Hz")
			End Select
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			' The label and the frequency are centred; the subject name is left aligned one
			' character width in.
			If titleColumn = TitleColumns.物件名称 Or titleColumn = TitleColumns.周波数 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(titleColumn).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Else
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(titleColumn).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			End If
			' Separators after every column but the last; the outer rectangle closes the right
			' side.
			If titleColumn < TitleColumns.周波数 Then
				g.DrawLine(Me._linePen, cis(titleColumn).Left + cis(titleColumn).Width, Me._currentY, cis(titleColumn).Left + cis(titleColumn).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
			End If
		Next
		' The title table has one body row below the title text.
		Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace
		Me._titleTableUnderLine = Me._currentTableUnderLine
		' Advances the cursor; SetSystemList places its own table from _titleTableUnderLine and
		' resets the cursor itself.
		Me._currentY += Me._normalFontHeight * 2
		' The frame spans from the top of the draw area, so it encloses the title text as well as
		' the body row.
		g.DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width * 5 / 11, Me._currentTableUnderLine - Me._currentTableTopLine)
	End Sub

	''' <summary>
	''' Draws the left-hand table with one row per tubing system not in 平面図 mode, one font height
	''' under the title table. It sets _currentTableTopLine, which SetTubingList reuses so the
	''' tubing tables sit beside this one, and leaves _currentTableUnderLine at its bottom.
	''' </summary>
	Private Sub SetSystemList(e As PrintPageEventArgs)
		Dim _text As String = ""
		Dim groupDictionary As New SortedList(Of Integer, Object)()
		Dim tubeDictionary As New SortedList(Of Integer, FixedDataObjects.FixedTube)()

		Dim g As Graphics = e.Graphics

		Me._currentTableTopLine = Me._titleTableUnderLine + Me._normalFontHeight
		Me._currentY = Me._currentTableTopLine
		Dim cis As New SortedList(Of SystemNameColumns, ColumnInfo)()
		' Columns take 12, 28, 20, 20 and 20 percent of 5/11 of the draw width, adding up to the
		' whole table width.
		Dim ci As New ColumnInfo(Me._drawArea.Left, CSng(Me._drawArea.Width * 5 / 11 * 0.12))
		cis.Add(SystemNameColumns.記号, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width * 5 / 11 * 0.28))
		cis.Add(SystemNameColumns.系統名称, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width * 5 / 11 * 0.2))
		cis.Add(SystemNameColumns.室外機台数, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width * 5 / 11 * 0.2))
		cis.Add(SystemNameColumns.室内機台数, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width * 5 / 11 * 0.2))
		cis.Add(SystemNameColumns.室内外容量比, ci)
		Me._currentX = Me._drawArea.Left

		For systemName As SystemNameColumns = SystemNameColumns.記号 To SystemNameColumns.max
			Select Case systemName
				Case SystemNameColumns.記号
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 2)
				Case SystemNameColumns.室外機台数
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 3)
				Case SystemNameColumns.室内機台数
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 4)
				Case SystemNameColumns.室内外容量比
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 5)
			End Select
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			If systemName = SystemNameColumns.記号 Then
				' The 記号 header is centred across the 記号 and 系統名称 columns together; the 系統名称
				' branch draws nothing, leaving one merged header cell.
				g.DrawString(_text, Me._normalFont, Brushes.Black, Me._currentX + (cis(systemName).Width + cis(SystemNameColumns.系統名称).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			ElseIf systemName = SystemNameColumns.系統名称 Then

			Else
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(systemName).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			End If
			If systemName < SystemNameColumns.室内外容量比 Then
				Me._currentX += cis(systemName).Width
				' No separator after 記号, which keeps the merged header cell open.
				If systemName <> SystemNameColumns.記号 Then
					g.DrawLine(Me._linePen, Me._currentX, Me._currentY, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
				End If
			End If
		Next
		' Rows start one body row below the table top.
		Me._currentY = Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace
		Dim systemNameLineY As Single = Me._currentY
		Me._currentX = Me._drawArea.Left
		For Each ts As TubingSystem In Me._document.TubingSystems
			' Same filter as _ulm, so the rows match the systems counted in the lists.
			If ts.DrawingMode <> DrawingModeKeys.平面図 Then
				g.DrawLine(Me._linePen, Me._drawArea.Left, Me._currentY, Me._drawArea.Left + Me._drawArea.Width * 5 / 11, Me._currentY)
				For systemName As SystemNameColumns = SystemNameColumns.記号 To SystemNameColumns.max
					Select Case systemName
						Case SystemNameColumns.記号
							' The mark is the zero-based IndexOf plus one, in two digits; IndexOf
							' 0 gives "[01]" and 11 gives "[12]".
							_text = "[" & (ts.IndexOf + 1).ToString("00") & "]"
						Case SystemNameColumns.系統名称
							_text = " " & ts.Text
						Case SystemNameColumns.室外機台数
							_text = ts.OutdoorUnits.Count.ToString()
						Case SystemNameColumns.室内機台数
							_text = ts.IndoorUnits.Count.ToString()
						Case SystemNameColumns.室内外容量比
							' The cooling capacity ratio is rounded to a whole number, for example
							' 98.6 gives "99 %".
							_text = ts.CapacityRatio(PpgGlobalModule.CoolHeatKeys.冷房).ToString("0") & " %"
					End Select
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					If systemName = SystemNameColumns.系統名称 Then
						g.DrawString(_text, Me._normalFont, Brushes.Black, cis(systemName).Left, Me._currentY + Me._normalFontTopSpace)
					ElseIf systemName = SystemNameColumns.室内外容量比 Then
						' Numbers are right aligned: the text ends one character width right of
						' the column centre, or two for the ratio column, so values of different
						' lengths line up on their last digit.
						g.DrawString(_text, Me._normalFont, Brushes.Black, cis(systemName).Center + Me._normalFontWidth * 2 - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
					Else
						g.DrawString(_text, Me._normalFont, Brushes.Black, cis(systemName).Center + Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
					End If
				Next
				Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace
			End If
		Next
		' The table bottom follows the last system row; with no systems it is just the header row.
		Me._currentTableUnderLine = Me._currentY
		' The separator after 記号 starts below the header row, matching the merged header; the
		' other separators run the full table height.
		g.DrawLine(Me._linePen, cis(SystemNameColumns.記号).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(SystemNameColumns.記号).Right, Me._currentTableUnderLine)
		For systemName As SystemNameColumns = SystemNameColumns.系統名称 To SystemNameColumns.室内外容量比
			g.DrawLine(Me._linePen, cis(systemName).Right, Me._currentTableTopLine, cis(systemName).Right, Me._currentTableUnderLine)
		Next
		Me._currentY = systemNameLineY + (Me._normalFontHeight + Me._normalFontTopSpace)

		g.DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width * 5 / 11, Me._currentTableUnderLine - Me._currentTableTopLine)
	End Sub
	' 配管長さ合計表.
	Public Overridable Sub SetTubingList(e As PrintPageEventArgs)
		' Draws the R410A table, then the R32 table below it, on the right half of the page; a
		' manager with no systems skips its table. Each table has a two-row header, one row per
		' tube and an added-charge totals block. _currentTableUnderLine ends at the bottom of the
		' last table drawn; if neither is drawn it keeps the bottom of the system table.
		Dim _text As String = ""
		Dim middle As String = " × "

		If Me._ulmR410A.TubingSystems.Count > 0 Then
			Dim g As Graphics = e.Graphics

			Dim cis As SortedList(Of TubingSizeColumns, ColumnInfo)
			Dim ci As ColumnInfo

			' Starts level with the system table, since _currentTableTopLine still holds that
			' table's top.
			Me._currentY = Me._currentTableTopLine
			cis = New SortedList(Of TubingSizeColumns, ColumnInfo)()
			' The right half starts at the page centre and splits into widths of 1/12, 1/4, 1/12
			' and 1/12 of the draw width. With a width of 1200 the columns are 100, 300, 100 and
			' 100, filling the 600 units of the half.
			ci = New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, CSng(Me._drawArea.Width / 2 / 6))
			cis.Add(TubingSizeColumns.記号, ci)
			ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 2))
			cis.Add(TubingSizeColumns.配管サイズ, ci)
			ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 6))
			cis.Add(TubingSizeColumns.数量, ci)
			ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 6))
			cis.Add(TubingSizeColumns.チャージ量, ci)

			Me._currentX = Me._drawArea.Left + Me._drawArea.Width * 5 / 10
			' The header is two body rows tall; the loop draws each column's texts and its
			' right-hand separator.
			For tubingSize As TubingSizeColumns = TubingSizeColumns.記号 To TubingSizeColumns.max
				Select Case tubingSize
					Case TubingSizeColumns.記号
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 18)
					Case TubingSizeColumns.配管サイズ
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 19)
					Case TubingSizeColumns.数量
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 9)
					Case TubingSizeColumns.チャージ量
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 10)
				End Select
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				If tubingSize = TubingSizeColumns.記号 Then
					' The refrigerant name goes in the top row and the 記号 label under it,
					' replacing the label measured just above.
					_text = "冷媒 R410A"
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 18)
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				ElseIf tubingSize = TubingSizeColumns.配管サイズ Then
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 20)
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				ElseIf 2 <= tubingSize Then
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
					If tubingSize = TubingSizeColumns.数量 Then
						If Me._renewalIncluded Then
							_text = "リニューアル以外の合計"
						Else
							' Without renewal systems, the shared label is formatted text 51017
							' filled with "01" and the document's system count, for example "01"
							' and "07" for seven systems.
							_text = Me._root.TextManager.GetFormattedText(51017, {1.ToString("00"), Me._document.TubingSystems.Count.ToString("00")})
						End If
						Me._textSize = g.MeasureString(_text, Me._normalFont)
						g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					End If
				End If
				If tubingSize < TubingSizeColumns.チャージ量 Then
					Me._currentX += cis(tubingSize).Width
					If tubingSize = TubingSizeColumns.数量 Then
						' After 数量 the line dividing the header rows is drawn, and the separator
						' between 数量 and チャージ量 spans only the bottom row, because their top row is
						' one merged cell.
						g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
						g.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
					Else
						' Separators after 記号 and 配管サイズ run the full header height.
						g.DrawLine(Me._linePen, Me._currentX, Me._currentTableTopLine, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
					End If
				End If
			Next
			' The cursor moves to the bottom of the two-row header, where the first tube row
			' begins.
			Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
			g.DrawLine(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentY, Me._drawArea.Right, Me._currentY)

			Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 2

			Dim tsl = New List(Of TubingSystem)
			Dim tl = New List(Of FixedDataObjects.FixedTube)
			' One row per entry of the R410A tube list, in the order the list returns them.
			For Each kvp As KeyValuePair(Of Integer, UnitListItem) In Me._ulmR410A.TubeList
				Dim tube As FixedDataObjects.FixedTube = CType(kvp.Value.LinkObject, FixedDataObjects.FixedTube)
				' The upper bound If(False, 1, 0) is 0, so the body runs once per tube.
				For index As Integer = 0 To If(False, 1, 0)
					Me._textSize = g.MeasureString(tube.Text, Me._normalFont)
					g.DrawString(tube.Text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					' Sizes are joined with " × " in two decimals, for example "15.88 × 9.52";
					' 3-way tubes add the discharge size as a third value.
					_text = tube.GasPipeSize.ToString("0.00") & middle
					_text += tube.LiquidPipeSize.ToString("0.00")
					If tube.TubeType = PpgGlobalModule.TubeTypes._3Way Then
						_text += middle & tube.DischargePipeSize.ToString("0.00")
					End If
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					Dim lengthTotal As Double = kvp.Value.LengthTotal
					_text = lengthTotal.ToString("0.0")
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					' Length and charge texts are right aligned one character width inside their
					' columns.
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.数量).Right - Me._textSize.Width - Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
					_text = kvp.Value.AddChargeTotalText
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
					' Each tube row is one body row, closed by the line drawn under it.
					Me._currentY += (Me._normalFontHeight + Me._normalFontTopSpace)

					' 横線 
					g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, Me._currentY, cis(TubingSizeColumns.チャージ量).Right, Me._currentY)
				Next index
			Next
			' 縦線
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Right, Me._currentTableTopLine, cis(TubingSizeColumns.記号).Right, Me._currentY)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Right, Me._currentTableTopLine, cis(TubingSizeColumns.配管サイズ).Right, Me._currentY)
			' The separator after 数量 starts below the top header row, because the top header cell
			' spans 数量 and チャージ量.
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(TubingSizeColumns.数量).Right, Me._currentY)

			' Every label, value and line of the totals block is placed at totalLineY plus a
			' multiple of totalRowHight, 1.2 font heights. With a font height of 20, rows are 24
			' units and row 3 starts 72 below totalLineY.
			Dim totalLineY As Single = Me._currentY
			Dim totalRowHight = Me._normalFontHeight * 1.2F
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			' Labels are centred across the 記号 and 配管サイズ columns; rows 0 to 3 hold one label each.
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 2 + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 3 + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			' The row-4 label and the note drawn in row 5 share one cell, since no line is drawn
			' at row 5.
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 4 + Me._normalFontTopSpace * 2)
			_text = "（工場出荷時封入量は含まず）"
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 5)


			' Flag shared across the loop so that systems with IsUXEquipment1600 alternate between
			' CalcAddChargeResults(1) and (2) in loop order; three such systems get 1, 2 and 1.
			' Every other system uses argument 0.
			Dim IsTrasparent As Boolean = False
			Dim totalTubeAddCharge = 0D
			Dim totalOutdoorUnitsAddCharge = 0D
			Dim totalIndoorUnitsAddCharge = 0D
			Dim totalStorageUnitsAddCharge = 0D
			Dim grandTotalAddCharge = 0D
			' The sums are decimals over all R410A systems; the loop order decides which UX system
			' gets which argument.
			For Each ts As TubingSystem In Me._ulmR410A.TubingSystems.Values
				Dim result As TubingSystem.AddChargeResult = ts.CalcAddChargeResults(0)
				If ts.IsUXEquipment1600 Then
					If IsTrasparent Then
						result = ts.CalcAddChargeResults(2)
						IsTrasparent = False
					Else
						result = ts.CalcAddChargeResults(1)
						IsTrasparent = True
					End If
				End If
				totalTubeAddCharge += result.TubeAddCharge
				totalOutdoorUnitsAddCharge += result.OutdoorUnitsAddCharge
				totalIndoorUnitsAddCharge += result.IndoorUnitsAddCharge
				totalStorageUnitsAddCharge += result.StorageUnitsAddCharge
				grandTotalAddCharge += result.TotalAddCharge
			Next
			' Totals above zero use three decimals, so 1.5 prints "1.500"; anything else prints
			' _noCountString.
			If totalTubeAddCharge > 0 Then
				_text = totalTubeAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			' Values are centred across the 数量 and チャージ量 columns, on the same rows as their
			' labels.
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			' Each later value is placed from totalLineY rather than from the previous value, so
			' the rows stay aligned with the label rows.
			Me._currentY = totalLineY + (totalRowHight * 1) + Me._normalFontTopSpace
			If totalOutdoorUnitsAddCharge > 0 Then
				_text = totalOutdoorUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 2) + Me._normalFontTopSpace
			If totalIndoorUnitsAddCharge > 0 Then
				_text = totalIndoorUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 3) + Me._normalFontTopSpace
			If totalStorageUnitsAddCharge > 0 Then
				_text = totalStorageUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			' The grand total is drawn half a text height above row 5, near the middle of the
			' two-row cell formed by rows 4 and 5.
			Me._currentY = totalLineY + (totalRowHight * 5) - Me._textSize.Height / 2
			If grandTotalAddCharge > 0 Then
				_text = grandTotalAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			' The totals block is six rows tall; horizontal lines are drawn only at rows 1 to 4,
			' leaving rows 4 and 5 as one cell.
			Me._currentTableUnderLine = totalLineY + (totalRowHight * 6)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Right, totalLineY, cis(TubingSizeColumns.配管サイズ).Right, Me._currentTableUnderLine)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 1), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 1))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 2), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 2))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 3), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 3))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 4), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 4))
			' The frame encloses the header, tube rows and totals of this table.
			g.DrawRectangle(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
		End If

		' The R32 table repeats the R410A layout, with one extra total row when
		' isDrawGrandTotalAddCharge is set.
		If Me._ulmR32.TubingSystems.Count > 0 Then
			Dim g As Graphics = e.Graphics
			' Stacks one font height below the R410A table when that table was drawn; otherwise it
			' starts level with the system table.
			If Me._ulmR410A.TubingSystems.Count > 0 Then
				Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
				Me._currentTableTopLine = Me._currentY
			End If

			' The extra total row is shown when any system in _ulm is in 通常 mode, has R32
			' refrigerant and returns True from IsDrawGrandTotalAddCharge for itself; the test
			' scans _ulm, not _ulmR32.
			Dim isDrawGrandTotalAddCharge = False
			For Each kvp As KeyValuePair(Of Integer, TubingSystem) In Me._ulm.TubingSystems
				If kvp.Value.OperationMode = PpgGlobalModule.OperationModeKeys.通常 AndAlso kvp.Value.OutdoorUnitDivision IsNot Nothing AndAlso kvp.Value.OutdoorUnitDivision.RefrigerantType = FixedDataObjects.RefrigerantTypeKeys.R32 AndAlso kvp.Value.IsDrawGrandTotalAddCharge(kvp.Value) Then
					isDrawGrandTotalAddCharge = True
					Exit For
				End If
			Next

			Me._currentY = Me._currentTableTopLine
			Dim cis = New SortedList(Of TubingSizeColumns, ColumnInfo)()
			Dim ci = New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, CSng(Me._drawArea.Width / 2 / 6))
			cis.Add(TubingSizeColumns.記号, ci)
			ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 2))
			cis.Add(TubingSizeColumns.配管サイズ, ci)
			ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 6))
			cis.Add(TubingSizeColumns.数量, ci)
			ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 6))
			cis.Add(TubingSizeColumns.チャージ量, ci)

			Me._currentX = Me._drawArea.Left + Me._drawArea.Width * 5 / 10
			For tubingSize As TubingSizeColumns = TubingSizeColumns.記号 To TubingSizeColumns.max
				Select Case tubingSize
					Case TubingSizeColumns.記号
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 18)
					Case TubingSizeColumns.配管サイズ
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 19)
					Case TubingSizeColumns.数量
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 9)
					Case TubingSizeColumns.チャージ量
						_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 10)
				End Select
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				If tubingSize = TubingSizeColumns.記号 Then
					' Same header as the R410A table except for the refrigerant name.
					_text = "冷媒 R32"
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 18)
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				ElseIf tubingSize = TubingSizeColumns.配管サイズ Then
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 20)
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				ElseIf 2 <= tubingSize Then
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
					If tubingSize = TubingSizeColumns.数量 Then
						If Me._renewalIncluded Then
							_text = "リニューアル以外の合計"
						Else
							_text = Me._root.TextManager.GetFormattedText(51017, {1.ToString("00"), Me._document.TubingSystems.Count.ToString("00")})
						End If
						Me._textSize = g.MeasureString(_text, Me._normalFont)
						g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					End If
				End If
				If tubingSize < TubingSizeColumns.チャージ量 Then
					Me._currentX += cis(tubingSize).Width
					If tubingSize = TubingSizeColumns.数量 Then
						g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
						g.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
					Else
						g.DrawLine(Me._linePen, Me._currentX, Me._currentTableTopLine, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
					End If
				End If
			Next
			Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
			g.DrawLine(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentY, Me._drawArea.Right, Me._currentY)

			Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 2

			Dim tsl = New List(Of TubingSystem)
			Dim tl = New List(Of FixedDataObjects.FixedTube)
			' Tube rows come from the R32 manager only, drawn exactly like the R410A rows.
			For Each kvp As KeyValuePair(Of Integer, UnitListItem) In Me._ulmR32.TubeList
				Dim tube As FixedDataObjects.FixedTube = CType(kvp.Value.LinkObject, FixedDataObjects.FixedTube)
				For index As Integer = 0 To If(False, 1, 0)
					Me._textSize = g.MeasureString(tube.Text, Me._normalFont)
					g.DrawString(tube.Text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					_text = tube.GasPipeSize.ToString("0.00") & middle
					_text += tube.LiquidPipeSize.ToString("0.00")
					If tube.TubeType = PpgGlobalModule.TubeTypes._3Way Then
						_text += middle & tube.DischargePipeSize.ToString("0.00")
					End If
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
					Dim lengthTotal As Double = kvp.Value.LengthTotal
					_text = lengthTotal.ToString("0.0")
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.数量).Right - Me._textSize.Width - Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
					_text = kvp.Value.AddChargeTotalText
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
					Me._currentY += (Me._normalFontHeight + Me._normalFontTopSpace)

					' 横線 
					g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, Me._currentY, cis(TubingSizeColumns.チャージ量).Right, Me._currentY)
				Next index
			Next
			' 縦線
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Right, Me._currentTableTopLine, cis(TubingSizeColumns.記号).Right, Me._currentY)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Right, Me._currentTableTopLine, cis(TubingSizeColumns.配管サイズ).Right, Me._currentY)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(TubingSizeColumns.数量).Right, Me._currentY)

			Dim totalLineY As Single = Me._currentY
			Dim totalRowHight = Me._normalFontHeight * 1.2F
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 2 + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 3 + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 4 + Me._normalFontTopSpace * 2)
			_text = "（工場出荷時封入量は含まず）"
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 5)
			' Label of the extra total row, drawn in row 6.
			If isDrawGrandTotalAddCharge Then
				_text = "総冷媒量(kg)"
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 6 + Me._normalFontTopSpace)
			End If


			Dim IsTrasparent As Boolean = False
			Dim totalTubeAddCharge = 0D
			Dim totalOutdoorUnitsAddCharge = 0D
			Dim totalIndoorUnitsAddCharge = 0D
			Dim totalStorageUnitsAddCharge = 0D
			Dim grandTotalAddCharge = 0D
			' The grand-grand total is summed for every R32 system but printed only when the flag
			' is set.
			Dim grandGrandTotalAddCharge = 0D
			For Each ts As TubingSystem In Me._ulmR32.TubingSystems.Values
				Dim result As TubingSystem.AddChargeResult = ts.CalcAddChargeResults(0)
				If ts.IsUXEquipment1600 Then
					If IsTrasparent Then
						result = ts.CalcAddChargeResults(2)
						IsTrasparent = False
					Else
						result = ts.CalcAddChargeResults(1)
						IsTrasparent = True
					End If
				End If
				totalTubeAddCharge += result.TubeAddCharge
				totalOutdoorUnitsAddCharge += result.OutdoorUnitsAddCharge
				totalIndoorUnitsAddCharge += result.IndoorUnitsAddCharge
				totalStorageUnitsAddCharge += result.StorageUnitsAddCharge
				grandTotalAddCharge += result.TotalAddCharge
				grandGrandTotalAddCharge += result.GrandTotalAddCharge
			Next
			If totalTubeAddCharge > 0 Then
				_text = totalTubeAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 1) + Me._normalFontTopSpace
			If totalOutdoorUnitsAddCharge > 0 Then
				_text = totalOutdoorUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 2) + Me._normalFontTopSpace
			If totalIndoorUnitsAddCharge > 0 Then
				_text = totalIndoorUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 3) + Me._normalFontTopSpace
			If totalStorageUnitsAddCharge > 0 Then
				_text = totalStorageUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 5) - Me._textSize.Height / 2
			If grandTotalAddCharge > 0 Then
				_text = grandTotalAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			' Row 6 of the totals block holds the extra total.
			Me._currentY = totalLineY + (totalRowHight * 6) - 0
			If isDrawGrandTotalAddCharge Then
				If grandGrandTotalAddCharge > 0 Then
					_text = grandGrandTotalAddCharge.ToString("0.000")
				Else
					_text = _noCountString
				End If
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
				Me._currentY = totalLineY + (totalRowHight * 7) - Me._normalFontTopSpace
			End If
			' The block grows from six rows to seven when the extra row is shown, with a line at
			' row 6 separating it.
			Me._currentTableUnderLine = totalLineY + (totalRowHight * 6)
			If isDrawGrandTotalAddCharge Then
				Me._currentTableUnderLine += totalRowHight
			End If
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Right, totalLineY, cis(TubingSizeColumns.配管サイズ).Right, Me._currentTableUnderLine)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 1), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 1))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 2), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 2))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 3), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 3))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 4), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 4))
			If isDrawGrandTotalAddCharge Then
				g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 6), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 6))
			End If
			' The frame height follows _currentTableUnderLine, so it includes the extra row only
			' when that row is shown.
			g.DrawRectangle(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
		End If

	End Sub

	''' <summary>
	''' Draws the renewal table below the last tubing table, listing the renewal tubes from _ulm.
	''' The totals block, column separators and frame are drawn only in 国内 mode; outside it the rows
	''' are drawn and _currentTableUnderLine keeps the value from the previous table, which is where
	''' the next list is placed from.
	''' </summary>
	Public Overridable Sub SetTubingListRenewal(e As PrintPageEventArgs)
		Dim _text As String = ""
		Dim g As Graphics = e.Graphics

		' The extra total row is shown when any renewal system in _ulm returns True from
		' IsDrawGrandTotalAddCharge.
		Dim isDrawGrandTotalAddCharge = False
		For Each kvp As KeyValuePair(Of Integer, TubingSystem) In Me._ulm.TubingSystems
			If kvp.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル AndAlso kvp.Value.IsDrawGrandTotalAddCharge(kvp.Value) Then
				isDrawGrandTotalAddCharge = True
				Exit For
			End If
		Next

		' The table starts one font height below _currentTableUnderLine.
		Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
		Me._currentTableTopLine = Me._currentY
		Dim cis = New SortedList(Of TubingSizeColumns, ColumnInfo)()
		Dim ci = New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, CSng(Me._drawArea.Width / 2 / 6))
		cis.Add(TubingSizeColumns.記号, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 2))
		cis.Add(TubingSizeColumns.配管サイズ, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 6))
		cis.Add(TubingSizeColumns.数量, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 2 / 6))
		cis.Add(TubingSizeColumns.チャージ量, ci)

		Me._currentX = Me._drawArea.Left + Me._drawArea.Width * 5 / 10
		For tubingSize As TubingSizeColumns = TubingSizeColumns.記号 To TubingSizeColumns.max
			Select Case tubingSize
				Case TubingSizeColumns.記号
					' The first two headers use fixed texts in place of text resources.
					_text = "リニューアル"
				Case TubingSizeColumns.配管サイズ
					_text = "液管サイズ"
				Case TubingSizeColumns.数量
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 9)
				Case TubingSizeColumns.チャージ量
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 10)
			End Select
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			If tubingSize = TubingSizeColumns.記号 Then
				' The top row holds "リニューアル" and the bottom row the refrigerant "冷媒 R410A".
				_text = "リニューアル"
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
				_text = "冷媒 R410A"
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
			ElseIf tubingSize = TubingSizeColumns.配管サイズ Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
				_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 20)
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
			ElseIf 2 <= tubingSize Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(tubingSize).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				If tubingSize = TubingSizeColumns.数量 Then
					' The handler calls this only when _renewalIncluded is True, so it prints
					' "リニューアルの合計"; the formatted text 51017 is only reached by other callers.
					If Me._renewalIncluded Then
						_text = "リニューアルの合計"
					Else
						_text = Me._root.TextManager.GetFormattedText(51017, {1.ToString("00"), Me._document.TubingSystems.Count.ToString("00")})
					End If
					Me._textSize = g.MeasureString(_text, Me._normalFont)
					g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
				End If
			End If
			If tubingSize < TubingSizeColumns.チャージ量 Then
				Me._currentX += cis(tubingSize).Width
				If tubingSize = TubingSizeColumns.数量 Then
					' This header divider starts at the left of 配管サイズ, so the first column keeps
					' one undivided two-row header cell.
					g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
					g.DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
				Else
					g.DrawLine(Me._linePen, Me._currentX, Me._currentTableTopLine, Me._currentX, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
				End If
			End If
		Next
		Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
		g.DrawLine(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentY, Me._drawArea.Right, Me._currentY)

		Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 2
		' One row per renewal tube: a dash in the first column, the model name in the second, then
		' length and charge right aligned as in the other tables.
		For Each kvp As KeyValuePair(Of Integer, UnitListItem) In Me._ulm.TubeListRenewal
			Dim tube As FixedDataObjects.FixedTube = CType(kvp.Value.LinkObject, FixedDataObjects.FixedTube)
			_text = "-"
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			_text = kvp.Value.ModelName
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Dim lengthTotal As Double = kvp.Value.LengthTotal
			_text = lengthTotal.ToString("0.0")
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.数量).Right - Me._textSize.Width - Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			_text = kvp.Value.AddChargeTotalText
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.チャージ量).Right - Me._textSize.Width - Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			Me._currentY += (Me._normalFontHeight + Me._normalFontTopSpace)

			' 横線 
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, Me._currentY, cis(TubingSizeColumns.チャージ量).Right, Me._currentY)
		Next

		' Separators, totals and the frame exist only in 国内 mode.
		If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Right, Me._currentTableTopLine, cis(TubingSizeColumns.記号).Right, Me._currentY)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Right, Me._currentTableTopLine, cis(TubingSizeColumns.配管サイズ).Right, Me._currentY)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(TubingSizeColumns.数量).Right, Me._currentY)

			Dim totalLineY As Single = Me._currentY
			Dim totalRowHight = Me._normalFontHeight * 1.2F
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 2 + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 3 + Me._normalFontTopSpace)
			_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 4 + Me._normalFontTopSpace * 2)
			_text = "（工場出荷時封入量は含まず）"
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 5)
			If isDrawGrandTotalAddCharge Then
				_text = "総冷媒量(kg)"
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.記号).Left + (cis(TubingSizeColumns.記号).Width + cis(TubingSizeColumns.配管サイズ).Width - Me._textSize.Width) / 2, Me._currentY + totalRowHight * 6 + Me._normalFontTopSpace)
			End If


			Dim IsTrasparent As Boolean = False
			Dim totalTubeAddCharge = 0D
			Dim totalOutdoorUnitsAddCharge = 0D
			Dim totalIndoorUnitsAddCharge = 0D
			Dim totalStorageUnitsAddCharge = 0D
			Dim grandTotalAddCharge = 0D
			Dim grandGrandTotalAddCharge = 0D
			' Walks _ulm, so renewal systems in 平面図 mode are not summed.
			For Each ts As TubingSystem In Me._ulm.TubingSystems.Values
				' Only renewal systems are summed, and the UX alternation flag runs over those
				' systems only.
				If ts.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
					Dim result As TubingSystem.AddChargeResult = ts.CalcAddChargeResults(0)
					If ts.IsUXEquipment1600 Then
						If IsTrasparent Then
							result = ts.CalcAddChargeResults(2)
							IsTrasparent = False
						Else
							result = ts.CalcAddChargeResults(1)
							IsTrasparent = True
						End If
					End If
					totalTubeAddCharge += result.TubeAddCharge
					totalOutdoorUnitsAddCharge += result.OutdoorUnitsAddCharge
					totalIndoorUnitsAddCharge += result.IndoorUnitsAddCharge
					totalStorageUnitsAddCharge += result.StorageUnitsAddCharge
					grandTotalAddCharge += result.TotalAddCharge
					grandGrandTotalAddCharge += result.GrandTotalAddCharge
				End If
			Next
			If totalTubeAddCharge > 0 Then
				_text = totalTubeAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 1) + Me._normalFontTopSpace
			If totalOutdoorUnitsAddCharge > 0 Then
				_text = totalOutdoorUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 2) + Me._normalFontTopSpace
			If totalIndoorUnitsAddCharge > 0 Then
				_text = totalIndoorUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 3) + Me._normalFontTopSpace
			If totalStorageUnitsAddCharge > 0 Then
				_text = totalStorageUnitsAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 5) - Me._textSize.Height / 2
			If grandTotalAddCharge > 0 Then
				_text = grandTotalAddCharge.ToString("0.000")
			Else
				_text = _noCountString
			End If
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			Me._currentY = totalLineY + (totalRowHight * 7) - Me._textSize.Height / 2
			If isDrawGrandTotalAddCharge Then
				If grandGrandTotalAddCharge > 0 Then
					_text = grandGrandTotalAddCharge.ToString("0.000")
				Else
					_text = _noCountString
				End If
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				' The extra total ends up at totalLineY + 6.5 rows - half a text height + top
				' space; with a font height of 20 that is 149 below totalLineY, inside row 6 (144
				' to 168).
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TubingSizeColumns.配管サイズ).Right + (cis(TubingSizeColumns.数量).Width + cis(TubingSizeColumns.チャージ量).Width) / 2 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace - totalRowHight / 2)
				Me._currentY = totalLineY + (totalRowHight * 8) - Me._normalFontTopSpace
			End If
			' As in the R32 table, the block is six rows, or seven with the extra total row.
			Me._currentTableUnderLine = totalLineY + (totalRowHight * 6)
			If isDrawGrandTotalAddCharge Then
				Me._currentTableUnderLine += totalRowHight
			End If
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.配管サイズ).Right, totalLineY, cis(TubingSizeColumns.配管サイズ).Right, Me._currentTableUnderLine)
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 1), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 1))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 2), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 2))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 3), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 3))
			g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 4), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 4))
			If isDrawGrandTotalAddCharge Then
				g.DrawLine(Me._linePen, cis(TubingSizeColumns.記号).Left, totalLineY + (totalRowHight * 6), cis(TubingSizeColumns.チャージ量).Right, totalLineY + (totalRowHight * 6))
			End If
			' The frame encloses header, renewal rows and totals of this table.
			g.DrawRectangle(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
		End If

	End Sub

	''' <summary>
	''' Draws the joint list one font height below _currentTableUnderLine, on the right half, in
	''' three equal columns of Width/6. The loop stops at the bottom of the draw area, and this
	''' returns True once _jointListIndex is past the last item. Leaves _currentTableUnderLine at
	''' the table bottom for the next list.
	''' </summary>
	Private Function SetJyointTypeList(e As PrintPageEventArgs) As Boolean
		Dim _text As String = ""
		Dim g As Graphics = e.Graphics

		Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
		Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 2
		Me._currentTableTopLine = Me._currentY
		Dim cis As New SortedList(Of JointTypeColumns, ColumnInfo)()
		' Three columns of one sixth each start at the page centre, which is where _currentX was
		' just set, since Left + Width/2 equals Right - Width/2.
		Dim ci As New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, CSng(Me._drawArea.Width / 6))
		cis.Add(JointTypeColumns.継手類種類, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 6))
		cis.Add(JointTypeColumns.品番, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 6))
		cis.Add(JointTypeColumns.数量, ci)

		For jointType As JointTypeColumns = JointTypeColumns.継手類種類 To JointTypeColumns.max
			Select Case jointType
				Case JointTypeColumns.継手類種類
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 13)
				Case JointTypeColumns.品番
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 15)
				Case JointTypeColumns.数量
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 16)
			End Select
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			' Type and model headers are vertically centred in the two-row header by starting half
			' a font height lower; 数量 has its label in the bottom row and formatted text 51017
			' above it.
			If jointType = JointTypeColumns.継手類種類 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(jointType).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
			ElseIf jointType = JointTypeColumns.品番 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(jointType).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
			ElseIf jointType = JointTypeColumns.数量 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(jointType).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				_text = Me._root.TextManager.GetFormattedText(51017, {1.ToString("00"), Me._document.TubingSystems.Count.ToString("00")})
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(jointType).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			End If
		Next
		' The header is two body rows tall; item rows start under it.
		Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
		g.DrawLine(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentY, Me._drawArea.Right, Me._currentY)

		Dim groupKey As String = ""
		' Fit example: with a bottom of 700, _currentY at 680, a font height of 20 and a top space
		' of 3, 703 > 700 stops the loop and leaves that item for the next page.
		While Me._jointListIndex <= Me._ulm.JointList.Count - 1
			Dim ui As UnitListItem = Me._ulm.JointList.Values(Me._jointListIndex)
			' The test comes before drawing, so an item is either drawn whole or left for the next
			' page; the header is drawn before any test.
			If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then
				Exit While
			End If
			g.DrawLine(Me._linePen, cis(JointTypeColumns.継手類種類).Left, Me._currentY, cis(JointTypeColumns.数量).Right, Me._currentY)
			_text = ui.DivisionName
			' Consecutive rows with the same division name: in 国内 mode the Ditto text replaces the
			' repeated name; in 海外版 the name is printed again. groupKey is reset on each call, so
			' the comparison only looks at rows on the same page.
			If _text = groupKey Then
				Select Case Me._root.ApplicationMode
					Case Root.ApplicationModeKeys.国内
						_text = Me._root.TextManager.GetText(TextResourceKeys.Ditto)
					Case Root.ApplicationModeKeys.海外版
						groupKey = ui.DivisionName
				End Select
			Else
				groupKey = ui.DivisionName
			End If
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(JointTypeColumns.継手類種類).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			_text = ui.ModelName
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(JointTypeColumns.品番).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			' A count of zero or less leaves the quantity cell blank.
			If ui.CountTotal > 0 Then
				_text = ui.CountTotal.ToString("0")
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(JointTypeColumns.数量).Center + Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
			End If
			Me._currentY += (Me._normalFontHeight + Me._normalFontTopSpace)
			' Advanced only after the row is drawn, so the index always names the next undrawn
			' item.
			Me._jointListIndex += 1
		End While

		' The bottom is where the last drawn row ended; if no row fit, the table is just its
		' header.
		Me._currentTableUnderLine = Me._currentY
		g.DrawRectangle(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
		' Line under the top header row across 数量 only; the other two header cells span both rows.
		g.DrawLine(Me._linePen, cis(JointTypeColumns.数量).Left, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(JointTypeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace)
		g.DrawLine(Me._linePen, cis(JointTypeColumns.継手類種類).Right, Me._currentTableTopLine, cis(JointTypeColumns.継手類種類).Right, Me._currentTableUnderLine)
		g.DrawLine(Me._linePen, cis(JointTypeColumns.品番).Right, Me._currentTableTopLine, cis(JointTypeColumns.品番).Right, Me._currentTableUnderLine)

		' True when every joint is drawn; the handler then moves on to the unit list on the same
		' page.
		Return Me._jointListIndex > Me._ulm.JointList.Count - 1

	End Function

	''' <summary>
	''' Same layout, paging and ditto handling as SetJyointTypeList, for _ulm.UnitList and
	''' _unitListIndex; unlike the joint list, the count is always printed, zero included.
	''' </summary>
	Private Function SetTypeList(e As PrintPageEventArgs) As Boolean
		Dim _text As String = ""
		Dim g As Graphics = e.Graphics

		Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
		Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 2
		Me._currentTableTopLine = Me._currentY
		Dim cis As New SortedList(Of TypeColumns, ColumnInfo)()
		Dim ci As New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, CSng(Me._drawArea.Width / 6))
		cis.Add(TypeColumns.タイプ, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 6))
		cis.Add(TypeColumns.品番, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 6))
		cis.Add(TypeColumns.数量, ci)

		For types As TypeColumns = TypeColumns.タイプ To TypeColumns.max
			Select Case types
				Case TypeColumns.タイプ
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 14)
				Case TypeColumns.品番
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 15)
				Case TypeColumns.数量
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 16)
			End Select
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			If types = TypeColumns.タイプ Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(types).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
			ElseIf types = TypeColumns.品番 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(types).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
			ElseIf types = TypeColumns.数量 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(types).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				_text = Me._root.TextManager.GetFormattedText(51017, {1.ToString("00"), Me._document.TubingSystems.Count.ToString("00")})
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(types).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			End If
		Next
		Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
		g.DrawLine(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentY, Me._drawArea.Right, Me._currentY)

		Dim groupKey As String = ""
		' Resumes at _unitListIndex, so rows drawn on an earlier page are not repeated.
		While Me._unitListIndex <= Me._ulm.UnitList.Count - 1
			Dim ui As UnitListItem = Me._ulm.UnitList.Values(Me._unitListIndex)
			If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then
				Exit While
			End If
			g.DrawLine(Me._linePen, cis(TypeColumns.タイプ).Left, Me._currentY, cis(TypeColumns.数量).Right, Me._currentY)
			_text = ui.DivisionName
			If _text = groupKey Then
				Select Case Me._root.ApplicationMode
					Case Root.ApplicationModeKeys.国内
						_text = Me._root.TextManager.GetText(TextResourceKeys.Ditto)
					Case Root.ApplicationModeKeys.海外版
						groupKey = ui.DivisionName
				End Select
			Else
				groupKey = ui.DivisionName
			End If
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TypeColumns.タイプ).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			_text = ui.ModelName
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TypeColumns.品番).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			_text = ui.CountTotal.ToString("0")
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(TypeColumns.数量).Center + Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
			Me._currentY += (Me._normalFontHeight + Me._normalFontTopSpace)
			Me._unitListIndex += 1
		End While

		Me._currentTableUnderLine = Me._currentY
		g.DrawRectangle(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
		g.DrawLine(Me._linePen, cis(TypeColumns.数量).Left, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(TypeColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace)
		g.DrawLine(Me._linePen, cis(TypeColumns.タイプ).Right, Me._currentTableTopLine, cis(TypeColumns.タイプ).Right, Me._currentTableUnderLine)
		g.DrawLine(Me._linePen, cis(TypeColumns.品番).Right, Me._currentTableTopLine, cis(TypeColumns.品番).Right, Me._currentTableUnderLine)

		' True when every unit is drawn, which lets the controller list follow on the same page.
		Return Me._unitListIndex > Me._ulm.UnitList.Count - 1
	End Function

	''' <summary>
	''' Same paging and ditto handling for _ulm.ControllerList and _controllerListIndex, with a type
	''' column and a quantity column and no model column.
	''' </summary>
	Private Function SetControllerList(e As PrintPageEventArgs) As Boolean
		Dim _text As String = ""
		Dim g As Graphics = e.Graphics

		Me._currentY = Me._currentTableUnderLine + Me._normalFontHeight
		Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 2
		Me._currentTableTopLine = Me._currentY
		Dim cis As New SortedList(Of ControllerColumns, ColumnInfo)()
		' The type column is two sixths of the draw width and the quantity column one sixth, so
		' together they fill the right half.
		Dim ci As New ColumnInfo(Me._drawArea.Left + Me._drawArea.Width * 5 / 10, CSng(Me._drawArea.Width / 6) * 2)
		cis.Add(ControllerColumns.タイプ, ci)
		ci = New ColumnInfo(ci.Left + ci.Width, CSng(Me._drawArea.Width / 6))
		cis.Add(ControllerColumns.数量, ci)

		For controller As ControllerColumns = ControllerColumns.タイプ To ControllerColumns.max
			Select Case controller
				Case ControllerColumns.タイプ
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 29)
				Case ControllerColumns.数量
					_text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, TestResourceOffsetKeys.Base, 16)
			End Select
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			If controller = ControllerColumns.タイプ Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(controller).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
			ElseIf controller = ControllerColumns.数量 Then
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(controller).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace * 2)
				_text = Me._root.TextManager.GetFormattedText(51017, {1.ToString("00"), Me._document.TubingSystems.Count.ToString("00")})
				Me._textSize = g.MeasureString(_text, Me._normalFont)
				g.DrawString(_text, Me._normalFont, Brushes.Black, cis(controller).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
			End If
		Next
		Me._currentY += Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
		g.DrawLine(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentY, Me._drawArea.Right, Me._currentY)

		Dim groupKey As String = ""
		' Resumes at _controllerListIndex, so rows drawn on an earlier page are not repeated.
		While Me._controllerListIndex <= Me._ulm.ControllerList.Count - 1
			Dim ui As UnitListItem = Me._ulm.ControllerList.Values(Me._controllerListIndex)
			If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then
				Exit While
			End If
			g.DrawLine(Me._linePen, cis(ControllerColumns.タイプ).Left, Me._currentY, cis(ControllerColumns.数量).Right, Me._currentY)
			_text = ui.DivisionName
			If _text = groupKey Then
				Select Case Me._root.ApplicationMode
					Case Root.ApplicationModeKeys.国内
						_text = Me._root.TextManager.GetText(TextResourceKeys.Ditto)
					Case Root.ApplicationModeKeys.海外版
						groupKey = ui.DivisionName
				End Select
			Else
				groupKey = ui.DivisionName
			End If
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(ControllerColumns.タイプ).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
			_text = ui.CountTotal.ToString("0")
			Me._textSize = g.MeasureString(_text, Me._normalFont)
			g.DrawString(_text, Me._normalFont, Brushes.Black, cis(ControllerColumns.数量).Center + Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
			Me._currentY += (Me._normalFontHeight + Me._normalFontTopSpace)
			Me._controllerListIndex += 1
		End While

		Me._currentTableUnderLine = Me._currentY
		g.DrawRectangle(Me._linePen, Me._drawArea.Right - Me._drawArea.Width / 2, Me._currentTableTopLine, Me._drawArea.Width / 2, Me._currentTableUnderLine - Me._currentTableTopLine)
		g.DrawLine(Me._linePen, cis(ControllerColumns.数量).Left, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace, cis(ControllerColumns.数量).Right, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace)
		g.DrawLine(Me._linePen, cis(ControllerColumns.タイプ).Right, Me._currentTableTopLine, cis(ControllerColumns.タイプ).Right, Me._currentTableUnderLine)

		' True when every controller is drawn; only then does the handler end the print run.
		Return Me._controllerListIndex > Me._ulm.ControllerList.Count - 1
	End Function
	''' <summary>
	''' Returns the argument unchanged.
	''' </summary>
	Public Function ConvertFormat(formatString As String) As String
		Return formatString
	End Function

#End Region
End Class
End Namespace

' Draws the title block and the four-row column header of the actual capacity calculation table
' onto one print page. It sets _currentY and _currentTableTopLine from _drawArea, and places every
' header string, separator and rule relative to those two values. Column positions come from
' _colsD, and each column's center or group edges are used for alignment. Columns that
' exclusionCheck_DColKeys rejects get no header text and no separator line. The method finishes by
' advancing _currentY past the header and boxing it in, so any table rows drawn afterwards start
' directly under the header.
Option Strict Off
Option Explicit On
Imports Lorvolin.BaseCollections
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.Components
Imports Lorvolin.CalculationObjects
Imports Lorvolin.ApplicationSettings
Imports System.Drawing
Namespace PrintObjects
Partial Friend Class PrintCalculationTable
	Inherits PrintDocumentBase
	
	
	'タイトル部分を作成する
	Private Sub SetActualCapacityOfIndoorAndOutdoorUnitsTitle_能力計算DLL(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		
		' These are initialized to empty because the Length checks further down draw any string
		' that is not empty.
		Dim strTitle As String = ""
		Dim strRowHeader As String = ""
		Dim strColHeader As String = ""
		Dim strText As String = ""
		
		With e.Graphics
			
			' The page title is text resource index 1 of the DLL capacity table resources.
			strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 1)
			_textSize = .MeasureString(strTitle, _titleFont)
			' Centers the title horizontally in the draw area using Left + Width/2 - textWidth/2.
			' For example, Left 50, Width 700 and a 200-wide title give x = 50 + 350 - 100 = 300.
			.DrawString(strTitle,  _titleFont, Brushes.Black, _drawArea.Left + (_drawArea.Width * 0.5F) - (_textSize.Width * 0.5F), _drawArea.Top)
			
			' Builds the right-hand caption from format text 51352, filled with the subject name
			' and the page header followed by the page number.
			strText = _root.TextManager.GetFormattedText(51352, _root.ActiveDocument.Properties.SubjectName, _pageHeader & _pageNumber.ToString)
			_textSize = .MeasureString(strText, _normalFont)
			' The caption is right-aligned against _drawArea.Right. Its Y is Top +
			' titleFont.Height - normalFontHeight, so its bottom edge lines up with the bottom of
			' the larger title line.
			.DrawString(strText, _normalFont, Brushes.Black, _drawArea.Right - _textSize.Width, _drawArea.Top + _titleFont.Height - _normalFontHeight)
			
			' The header starts one title line plus a small gap below the top.
			' _currentTableTopLine keeps this value because the full-height separators and the
			' closing rectangle both need it after _currentY has moved.
			_currentY = _drawArea.Top + _titleFont.Height + _normalFontTopSpace
			_currentTableTopLine = _currentY
			
			'室内機があるか確認
			With _document.TubingSystems.ItemAt(_systemIndex)
				For Each indoor As IndoorUnit In .IndoorUnits
					If Not indoor.Master Is Nothing Then
						Select Case _root.ApplicationMode
							Case Root.ApplicationModeKeys.国内
								If (indoor.Master.CoolMax > 0) Or (indoor.Master.CoolMax2 > 0) Or (indoor.Master.HotMax > 0) Or _
								   (indoor.Master.HotMax2 > 0) Then '冷房能力又は暖房能力がある場合
									Exit For
								End If
							Case Root.ApplicationModeKeys.海外版
								If (indoor.Master.CoolMax > 0) Or (indoor.Master.HotMax > 0) Then '冷房能力又は暖房能力がある場合
									Exit For
								End If
						End Select
					End If
				Next
			End With
			
			' Visits every column key from 系統名 through max in enum order, so _colsD must have an
			' entry for each key that passes the exclusion check.
			For currentCold As DColKeys = DColKeys.系統名 To DColKeys.max
				If exclusionCheck_DColKeys(currentCold) Then
					' All four strings are cleared for each column so that a value left over from
					' the previous column is not redrawn by the generic row-2 and row-3 blocks
					' below.
					strColHeader = "" : strRowHeader = "" : strText = "" : strTitle = ""
					' Several cases set no strTitle. These are later columns of a group whose
					' title was already drawn once, centered across the whole group, by the
					' group's first column.
					Select Case currentCold
						Case DColKeys.系統名
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 3)
						Case DColKeys.番号_図番
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 4)
							strRowHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 5)
							
						Case DColKeys.品番_室名
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 8)
							
						Case DColKeys.定格能力
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 9)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 11)
							
						Case DColKeys.定格能力_顕熱表示用_潜熱
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 9)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 55) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 57)
							
						Case DColKeys.定格能力_顕熱表示用_顕熱
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 56) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 57)
							
						Case DColKeys.空気条件_温度
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 12)
							strRowHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 13)
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 14)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 15)
							
						Case DColKeys.空気条件_湿度
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 17)
							
						Case DColKeys.空気条件_補正係数
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 16)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 17)
							
						Case DColKeys.補正能力
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 18)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 19)
							
						Case DColKeys.配管相当長_高低差
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 20)
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 21)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 22)
							
						Case DColKeys.配管相当長_相当長
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 23)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 24)
							
						Case DColKeys.配管相当長_補正係数
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 25)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 26)
							
						Case DColKeys.着霜除霜_補正係数
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 27)
							strRowHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 28)
							strColHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 29)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 30)
							
						Case DColKeys.電気ヒータ
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 31)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 32)
							
						Case DColKeys.実能力_kW
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 33)
							strRowHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 34)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 35)
							
						Case DColKeys.実能力_kcal_h
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 36)
							
						Case DColKeys.実能力_kW_顕熱表示用_潜熱
							strTitle = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 33)
							strRowHeader = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 34)
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 55) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 57)
							
						Case DColKeys.実能力_kcal_h_顕熱表示用_潜熱
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 55) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 58)
							
						Case DColKeys.実能力_kW_顕熱表示用_顕熱
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 56) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 57)
							
						Case DColKeys.実能力_kcal_h_顕熱表示用_顕熱
							strText = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 56) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 58)
							
					End Select
					
					' strTitle is measured once here. Cases that draw a second string re-measure
					' before drawing it, because _textSize is shared.
					_textSize = .MeasureString(strTitle, _normalFont)
					
					Select Case currentCold
						Case DColKeys.系統名, _
							 DColKeys.品番_室名
							
							' Columns with only a title place it in the lower part of the header,
							' at about the third text row.
							.DrawString(strTitle, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + (_normalFontHeight * 2) + _normalFontTopSpace * 2)
							
						Case DColKeys.番号_図番
							
							' The title goes in row 1 and strRowHeader in row 2, both centered on
							' this single column.
							.DrawString(strTitle, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + (_normalFontHeight * 1) + _normalFontTopSpace)
							
							_textSize = .MeasureString(strRowHeader, _normalFont)
							.DrawString(strRowHeader, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + (_normalFontHeight * 2) + _normalFontTopSpace * 2)
							
							
						Case DColKeys.空気条件_温度
							' w is the horizontal midpoint of the air condition group, which runs
							' from the left edge of the temperature column to the right edge of
							' the corrected capacity column. For example, edges at 300 and 500
							' give w = 400, and the title is drawn at 400 - width/2.
							Dim w As Single = (_colsD(DColKeys.空気条件_温度).Left + _colsD(DColKeys.補正能力).Right) / 2
							
							.DrawString(strTitle, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + _normalFontTopSpace)
							
							_textSize = .MeasureString(strRowHeader, _normalFont)
							' The vertical offset uses the measured height of strRowHeader instead
							' of _normalFontHeight.
							.DrawString(strRowHeader, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + _textSize.Height + _normalFontTopSpace * 2)
							
							' The temperature column header spans the temperature and humidity
							' columns, so it is centered on their combined midpoint.
							w = (_colsD(DColKeys.空気条件_温度).Left + _colsD(DColKeys.空気条件_湿度).Right) / 2
							_textSize = .MeasureString(strColHeader, _normalFont)
							.DrawString(strColHeader, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + ((_normalFontHeight + _normalFontTopSpace) * 2) + _normalFontTopSpace)
							' Cleared so that the generic column-header block below does not draw
							' it a second time, centered on the temperature column alone.
							strColHeader = ""
							
						Case DColKeys.配管相当長_高低差
							Dim w As Single = (_colsD(DColKeys.配管相当長_高低差).Left + _colsD(DColKeys.配管相当長_補正係数).Right) / 2
							
							' This group has no row header. Its title sits half a row lower,
							' between rows 0 and 1, which leaves room for the horizontal rule
							' drawn under the group later.
							.DrawString(strTitle, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + ((_normalFontHeight + _normalFontTopSpace) * 0.5) + _normalFontTopSpace)
							
						Case DColKeys.着霜除霜_補正係数
							.DrawString(strTitle, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + (_normalFontHeight / 2) + _normalFontTopSpace)
							
							_textSize = .MeasureString(strRowHeader, _normalFont)
							.DrawString(strRowHeader, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + (_normalFontHeight + (_normalFontHeight / 2)) + _normalFontTopSpace)
							
						Case DColKeys.定格能力, _
							 DColKeys.電気ヒータ
							
							' These columns have only a title, so it sits in row 1 and their unit
							' text sits in row 3.
							.DrawString(strTitle, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + (_normalFontHeight + _normalFontTopSpace) + _normalFontTopSpace)
							
						Case DColKeys.実能力_kW
							' The actual capacity title and row header are centered across the kW
							' and kcal/h columns together.
							Dim w As Single = (_colsD(DColKeys.実能力_kW).Left + _colsD(DColKeys.実能力_kcal_h).Right) / 2
							
							.DrawString(strTitle, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + (_normalFontHeight / 2) + _normalFontTopSpace)
							
							_textSize = .MeasureString(strRowHeader, _normalFont)
							.DrawString(strRowHeader, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + (_normalFontHeight + (_normalFontHeight / 2)) + _normalFontTopSpace)
							
						Case DColKeys.定格能力_顕熱表示用_潜熱
							' In sensible/latent mode, the rated capacity title spans the latent
							' and sensible rated columns.
							Dim w As Single = (_colsD(DColKeys.定格能力_顕熱表示用_潜熱).Left + _colsD(DColKeys.定格能力_顕熱表示用_顕熱).Right) / 2
							
							.DrawString(strTitle, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + (_normalFontHeight + _normalFontTopSpace) + _normalFontTopSpace)
							
						Case DColKeys.実能力_kW_顕熱表示用_潜熱
							' The sensible/latent actual capacity heading spans four columns, from
							' latent kW to sensible kcal/h.
							Dim w As Single = (_colsD(DColKeys.実能力_kW_顕熱表示用_潜熱).Left + _colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right) / 2
							
							.DrawString(strTitle, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + (_normalFontHeight / 2) + _normalFontTopSpace)
							
							_textSize = .MeasureString(strRowHeader, _normalFont)
							.DrawString(strRowHeader, _normalFont, Brushes.Black, w - (_textSize.Width / 2), _currentY + (_normalFontHeight + (_normalFontHeight / 2)) + _normalFontTopSpace)
							
					End Select
					
					
					' Any column header still set is drawn in row 2, centered on the current
					' column. Row n begins about n*(height + topSpace) + topSpace below _currentY.
					If strColHeader.Length > 0 Then
						_textSize = .MeasureString(strColHeader, _normalFont)
						.DrawString(strColHeader, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + ((_normalFontHeight + _normalFontTopSpace) * 2) + _normalFontTopSpace)
					End If
					
					' Unit or label text always goes in the bottom row, row 3.
					If strText.Length > 0 Then
						_textSize = .MeasureString(strText, _normalFont)
						.DrawString(strText, _normalFont, Brushes.Black, _colsD(currentCold).Center - (_textSize.Width / 2), _currentY + ((_normalFontHeight + _normalFontTopSpace) * 3) + _normalFontTopSpace)
					End If
					
					'過渡縦線
					Select Case currentCold
						' Columns that share a heading row with their left neighbor get a short
						' left separator. It covers only row 3 here, or rows 2 and 3 in the next
						' case, so it does not cut through the shared heading. All other columns
						' get a full-height line from the table top. Every line ends at _currentY
						' + 4h + 5s, the same amount _currentY is later advanced by.
						Case DColKeys.定格能力_顕熱表示用_顕熱, _
							 DColKeys.空気条件_湿度, _
							 DColKeys.実能力_kcal_h, _
							 DColKeys.実能力_kcal_h_顕熱表示用_潜熱, _
							 DColKeys.実能力_kW_顕熱表示用_顕熱, _
							 DColKeys.実能力_kcal_h_顕熱表示用_顕熱
							
							.DrawLine(_linePen, _colsD(currentCold).Left, _currentY + (_normalFontHeight * 3) + _normalFontTopSpace * 3, _colsD(currentCold).Left, _currentY + (_normalFontHeight * 4) + _normalFontTopSpace * 4 + _normalFontTopSpace)
							
						Case DColKeys.空気条件_補正係数, _
							 DColKeys.補正能力, _
							 DColKeys.配管相当長_相当長, _
							 DColKeys.配管相当長_補正係数
							
							.DrawLine(_linePen, _colsD(currentCold).Left, _currentY + (_normalFontHeight * 2) + _normalFontTopSpace * 2, _colsD(currentCold).Left, _currentY + (_normalFontHeight * 4) + _normalFontTopSpace * 4 + _normalFontTopSpace)
							
						Case Else
							.DrawLine(_linePen, _colsD(currentCold).Left, _currentTableTopLine, _colsD(currentCold).Left, _currentY + (_normalFontHeight * 4) + _normalFontTopSpace * 4 + _normalFontTopSpace)
							
					End Select
				End If
			Next
			
			
			' Draws the rule under the pipe-length group title across its three columns, at the
			' top of row 2.
			.DrawLine(_linePen, _colsD(DColKeys.配管相当長_高低差).Left, _currentY + (_normalFontHeight + _normalFontTopSpace) * 2, _colsD(DColKeys.配管相当長_補正係数).Right, _currentY + (_normalFontHeight + _normalFontTopSpace) * 2)
			
			' The row-2 rule under the air condition heading is the same in both modes. Only the
			' row-3 rule changes: its span depends on whether the sensible/latent column set or
			' the plain rated-to-kcal/h columns are shown.
			If _root.ActiveDocument.Properties.SHDisplayMode Then
				.DrawLine(_linePen, _colsD(DColKeys.空気条件_温度).Left, _currentY + (_normalFontHeight + _normalFontTopSpace) * 2, _colsD(DColKeys.補正能力).Right, _currentY + (_normalFontHeight + _normalFontTopSpace) * 2)
				.DrawLine(_linePen, _colsD(DColKeys.定格能力_顕熱表示用_潜熱).Left, _currentY + (_normalFontHeight + _normalFontTopSpace) * 3, _colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, _currentY + (_normalFontHeight + _normalFontTopSpace) * 3)
			Else
				.DrawLine(_linePen, _colsD(DColKeys.空気条件_温度).Left, _currentY + (_normalFontHeight + _normalFontTopSpace) * 2, _colsD(DColKeys.補正能力).Right, _currentY + (_normalFontHeight + _normalFontTopSpace) * 2)
				.DrawLine(_linePen, _colsD(DColKeys.定格能力).Left, _currentY + (_normalFontHeight + _normalFontTopSpace) * 3, _colsD(DColKeys.実能力_kcal_h).Right, _currentY + (_normalFontHeight + _normalFontTopSpace) * 3)
			End If
			
			' Moves _currentY below the header. For example, a font height of 12 and a top space
			' of 2 give 48 + 10 = 58.
			_currentY += _normalFontHeight * 4 + _normalFontTopSpace * 4 + _normalFontTopSpace
			
			' The outline spans the full draw-area width from the stored table top to the new
			' _currentY. It is drawn last so it can use the updated _currentY.
			.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentY - _currentTableTopLine)
			
		End With
	End Sub
	
End Class
End Namespace

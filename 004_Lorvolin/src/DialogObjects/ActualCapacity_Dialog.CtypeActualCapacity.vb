' Fills the dialog's actualCapacityOfIndoorUnitC1FlexGrid with the results of one TubingSystem
' calculation. Below four fixed header rows, each unit gets a two-row block, with the cooling row
' first and the heating row second. Blocks appear in this order: an optional block for the
' system's SetOutdoorUnit, one per outdoor unit, one per indoor unit, then a two-row footer that
' holds the totals. Cell ranges are passed through the shared fields _item and _item2 and the
' shared counter _count, so the order of assignments inside each column loop decides which range
' is styled and merged. With no system, the grid shows a single empty placeholder block.
Imports C1.Win.C1FlexGrid
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.Sheets
Imports Lorvolin.DrawingObjects

Namespace DialogObjects

Partial Friend Class actualCapacity_Dialog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Builds the whole grid from ts in one pass, and ts may be Nothing. Every result is read from
	''' the single calc object computed near the top, so the grid shows one calculation run.
	''' </summary>
	Private Sub SetCtypeActualCapacity(ByVal ts As DocumentObjects.TubingSystem)

		With Me.actualCapacityOfIndoorUnitC1FlexGrid
			' The layout is fixed at 18 columns. The column loops run over
			' CActualCapacityHeaderColumns from 番号_図番 to 実能力_顕熱表示用_顕熱, so they must stay within
			' this count.
			.Cols.Count = 18
			' Reserves 4 header rows, 2 rows per outdoor or indoor unit and 2 footer rows. For
			' example, 1 outdoor unit and 3 indoor units give 4 + 8 + 2 = 14 rows. With no system
			' this gives 6 rows, which are the header plus the placeholder rows 4 and 5.
			.Rows.Count = 4 + If(ts Is Nothing, 0, (ts.OutdoorUnits.Count + ts.IndoorUnits.Count) * 2) + 2

			' In SHDisplayMode one more leading column stays frozen while scrolling horizontally.
			If _root.ActiveDocument.Properties.SHDisplayMode Then
				.Cols.Fixed = 4
			Else
				.Cols.Fixed = 3
			End If

			' Custom merging means only ranges added to MergedRanges are joined. Every span below
			' depends on that list.
			.Rows.Fixed = 4
			'結合
			.AllowMerging = AllowMergingEnum.Custom

			'計算実行
			Dim calc As DocumentObjects.CalculationActualCapacity = Nothing
			' Runs the calculation once for all energy types with no exception handling mode. The
			' per-unit lookups below read from this result.
			If ts IsNot Nothing Then calc = ts.Calculation(PpgGlobalModule.CalculatingExceptionMode.None, _
																					PpgGlobalModule.EnergyTypes.All, _
																					Nothing)

			' With no system, rows 4 and 5 receive empty cells, so the grid keeps its block shape.
			If ts Is Nothing Then

				' The listed columns become one blank white cell spanning both rows. The other
				' columns keep separate cyan and yellow cells, matching the cooling/heating
				' coloring of a real block.
				For j As CActualCapacityHeaderColumns = CActualCapacityHeaderColumns.番号_図番 To CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
					If j = CActualCapacityHeaderColumns.番号_図番 _
					   OrElse j = CActualCapacityHeaderColumns.室名_品番 _
					   OrElse j = CActualCapacityHeaderColumns.室内外接続容量比 _
					   OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_高低差 _
					   OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_相当長 _
					   OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_補正係数 _
					   OrElse j = CActualCapacityHeaderColumns.室内機配分比率 _
					   OrElse j = CActualCapacityHeaderColumns.室内機補正能力 Then

						' The range spans rows 4 to 5 of column j, so the placeholder matches a
						' merged single-value cell.
						_item = .GetCellRange(4, j, 5, j)
						_item.Data = ""
						_item.StyleNew.BackColor = Color.White
						Me.borderColor()

					Else
						' Row 4 stands in for the cooling row.
						_item = .GetCellRange(4, j)
						_item.Data = ""
						_item.StyleNew.BackColor = Color.LightCyan
						Me.borderColor()

						' Row 5 stands in for the heating row and uses _item2, not _item, with a
						' light gray horizontal border.
						_item2 = .GetCellRange(5, j)
						_item2.Data = ""
						_item2.StyleNew.BackColor = Color.LightYellow
						_item2.StyleNew.Border.Color = Color.LightGray
						_item2.StyleNew.Border.Direction = BorderDirEnum.Horizontal

					End If
				Next

			Else

				' i is the first row of the block currently being written, and it advances by 2
				' after each unit. It starts at 4, just under the fixed header rows.
				Dim i As Integer = 4
				' Records whether a SetOutdoorUnit block was written. Later, outdoor unit model
				' names are indented under it when it is True.
				Dim find As Boolean = False

				' The SetOutdoorUnit block is not counted in the initial row total, so two more
				' rows are appended here.
				If Not ts.SetOutdoorUnit Is Nothing Then
					find = True
					.Rows.Count += 2

					' Builds an outdoor unit object only to obtain a key, whose Master is the
					' SetOutdoorUnit, for looking up its calculation result.
					Dim ou = _document.Root.ObjectCreator.CreateOutdoorUnit()
					ou.Master = ts.SetOutdoorUnit
					' When calc has no per-unit result for this key, the rated and corrected
					' capacities fall back to TotalOutdoorUnitResult.
					Dim hasResult = calc.OutdoorUnitCalcResults.ContainsKey(ou.Key)

					For j As CActualCapacityHeaderColumns = CActualCapacityHeaderColumns.番号_図番 To CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
						If j = CActualCapacityHeaderColumns.番号_図番 _
						   OrElse j = CActualCapacityHeaderColumns.室名_品番 _
						   OrElse j = CActualCapacityHeaderColumns.冷暖房 _
						   OrElse j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
							' Column data types and alignments are set on the whole column inside
							' the unit loop. The last block written therefore decides the final
							' column formatting.
							CType(.Cols(j), RowCol).DataType = GetType(String)
							If j = CActualCapacityHeaderColumns.室名_品番 Then
								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.LeftTop
							ElseIf j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 OrElse
								j = CActualCapacityHeaderColumns.冷暖房 Then
								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.CenterCenter
							Else
								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.CenterTop
							End If


						ElseIf j = CActualCapacityHeaderColumns.室内外接続容量比 Then
							CType(.Cols(j), RowCol).DataType = GetType(String)
							CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.CenterTop

						ElseIf j = CActualCapacityHeaderColumns.定格能力 OrElse
							j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 OrElse
							j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 OrElse
							j = CActualCapacityHeaderColumns.補正能力 Then

							CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.RightCenter

						End If

						' Number, name/model and connection-ratio cells hold one value per unit,
						' so each spans both rows of the block.
						If j = CActualCapacityHeaderColumns.番号_図番 _
						   OrElse j = CActualCapacityHeaderColumns.室名_品番 _
						   OrElse j = CActualCapacityHeaderColumns.室内外接続容量比 Then
							_item = .GetCellRange(i, j, i + 1, j)

							_item.StyleNew.BackColor = Color.White
							Me.borderColor()

							If j = CActualCapacityHeaderColumns.室名_品番 Then
								_item.Data = ou.Master.ModelName

							ElseIf j = CActualCapacityHeaderColumns.室内外接続容量比 Then
								' Shows the system's cooling connection capacity ratio with one
								' decimal, for example 1.05 shown as "1.1" under the usual
								' rounding. Only the cooling value appears here.
								_item.Data = ts(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0"))

							End If

							' For these columns the two-row range is added here and again after
							' the If block, so the same range is registered twice.
							.MergedRanges.Add(_item)

						ElseIf j = CActualCapacityHeaderColumns.冷暖房 OrElse
							j = CActualCapacityHeaderColumns.定格能力 OrElse
							j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 OrElse
							j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 OrElse
							j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 OrElse
							j = CActualCapacityHeaderColumns.補正能力 Then

							' k is used both as the row offset from i and in the text resource
							' offset 11 + k. Cooling is written to the first row of the block and
							' heating to the second.
							For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
								_item = .GetCellRange(i + k, j)

								If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
									_item.StyleNew.BackColor = Color.LightCyan
								Else
									_item.StyleNew.BackColor = Color.LightYellow
								End If

								Me.borderColor()

								If j = CActualCapacityHeaderColumns.冷暖房 Then
									' Takes the row label from the 実能力計算結果確認 spread texts, at
									' offset 11 for cooling and the next offset for heating.
									.Item(i + k, j) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + k)

								ElseIf j = CActualCapacityHeaderColumns.定格能力 Then
									' Uses this unit's rated capacity when calc holds it, and
									' otherwise the total over outdoor units, with one decimal.
									If hasResult Then
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									End If

								ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
									' This column shows the same RatedCapacity value as 定格能力, not
									' a separate latent figure.
									If hasResult Then
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									End If

								ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 Then
									If hasResult Then
										' Only this column reads RatedCapacity_SH, the value kept
										' for the sensible-heat display.
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity_SH(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.RatedCapacity_SH(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									End If

								ElseIf j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
									' Builds text such as "27.0" plus the degree text, a space,
									' "47" and the percent text. The summer values are used for
									' cooling and the winter values for heating, with dry bulb at
									' one decimal and humidity at none.
									Dim aircon As String = If(k = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(PpgGlobalModule.ConvertFormat("0.0"))
									aircon += _root.TextManager.GetText(TextResourceKeys.度) + " "
									aircon += If(k = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString(PpgGlobalModule.ConvertFormat("0"))
									aircon += _root.TextManager.GetText(TextResourceKeys.Percent)
									.Item(i + k, j) = aircon

								ElseIf j = CActualCapacityHeaderColumns.補正能力 Then
									If hasResult Then
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(ou.Key).TempCapacity2(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.TempCapacity2(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))

									End If

								End If

							Next

						Else
							' Columns with no data for this block are still merged over both rows
							' and painted white, so the block looks uniform.
							_item = .GetCellRange(i, j, i + 1, j)
							_item.StyleNew.BackColor = Color.White
							Me.borderColor()

						End If

						' After the k loop, _item is the heating-row cell of the last column
						' handled, so that single cell is the range added.
						.MergedRanges.Add(_item)

					Next

					' Moves to the next two-row block.
					i += 2

				End If

				' _count is a shared field. It numbers units within each loop and is reset before
				' each loop.
				_count = 0

				For Each o As OutdoorUnit In ts.OutdoorUnits
					_count += 1

					' Outdoor units use the same fallback to TotalOutdoorUnitResult as the
					' SetOutdoorUnit block.
					Dim hasResult = calc.OutdoorUnitCalcResults.ContainsKey(o.Key)

					For j As CActualCapacityHeaderColumns = CActualCapacityHeaderColumns.番号_図番 To CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱
						If j = CActualCapacityHeaderColumns.番号_図番 _
						   OrElse j = CActualCapacityHeaderColumns.室名_品番 _
						   OrElse j = CActualCapacityHeaderColumns.冷暖房 _
						   OrElse j = CActualCapacityHeaderColumns.室内外接続容量比 _
						   OrElse j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 _
						   OrElse j = CActualCapacityHeaderColumns.空気条件による能力補正_補正比 _
						   OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_高低差 _
						   OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_相当長 _
						   OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_補正係数 Then

							' Outdoor unit blocks treat more columns as text, including the
							' correction-ratio and piping columns. These columns are aligned
							' before any data is written.
							CType(.Cols(j), RowCol).DataType = GetType(String)
							If j = CActualCapacityHeaderColumns.室名_品番 Then
								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.LeftTop
							ElseIf j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 _
									OrElse j = CActualCapacityHeaderColumns.冷暖房 _
									OrElse j = CActualCapacityHeaderColumns.空気条件による能力補正_補正比 _
									OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_補正係数 Then

								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.CenterCenter
							ElseIf j = CActualCapacityHeaderColumns.配管相当長による補正_高低差 _
									OrElse j = CActualCapacityHeaderColumns.配管相当長による補正_相当長 Then
								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.RightTop
							Else
								CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.CenterTop
							End If

						Else
							CType(.Cols(j), RowCol).TextAlign = TextAlignEnum.RightCenter

						End If

						Dim settingRange As CellRange

						' The columns in this list hold a separate value for cooling and for
						' heating, so each gets one unmerged cell per row.
						If j = CActualCapacityHeaderColumns.冷暖房 OrElse
							j = CActualCapacityHeaderColumns.定格能力 OrElse
							j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 OrElse
							j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 OrElse
							j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 OrElse
							j = CActualCapacityHeaderColumns.補正能力 Then

							For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
								_item = .GetCellRange(i + k, j)

								If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
									_item.StyleNew.BackColor = Color.LightCyan
								Else
									_item.StyleNew.BackColor = Color.LightYellow
								End If

								Me.borderColor()

								If j = CActualCapacityHeaderColumns.冷暖房 Then
									.Item(i + k, j) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + k)

								ElseIf j = CActualCapacityHeaderColumns.定格能力 Then
									If hasResult Then
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(o.Key).RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									End If

								ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
									If hasResult Then
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(o.Key).RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									End If

								ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 Then
									' Outdoor units show "-" centered in the sensible
									' rated-capacity column for both rows, instead of a value.
									settingRange = .GetCellRange(i + k, j, i + k, j)
									settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
									settingRange.Data = "-"

								ElseIf j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
									Dim aircon As String = If(k = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(PpgGlobalModule.ConvertFormat("0.0"))
									aircon += _root.TextManager.GetText(TextResourceKeys.度) + " "
									aircon += If(k = PpgGlobalModule.CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString(PpgGlobalModule.ConvertFormat("0"))
									aircon += _root.TextManager.GetText(TextResourceKeys.Percent)
									.Item(i + k, j) = aircon

								ElseIf j = CActualCapacityHeaderColumns.補正能力 Then
									If hasResult Then
										.Item(i + k, j) = calc.OutdoorUnitCalcResult(o.Key).TempCapacity2(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))

									Else
										.Item(i + k, j) = calc.TotalOutdoorUnitResult.TempCapacity2(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))

									End If

								End If

							Next

						ElseIf j = CActualCapacityHeaderColumns.番号_図番 _
								OrElse j = CActualCapacityHeaderColumns.室名_品番 Then
							' Number and name/model cells span both rows of the block.
							_item = .GetCellRange(i, j, i + 1, j)
							_item.StyleNew.BackColor = Color.White
							Me.borderColor()

							' Compares j with the numeric value 0 to pick the drawing number
							' column.
							If j = 0 Then
								_item.Data = o.DrawingNumber
							ElseIf j = CActualCapacityHeaderColumns.室名_品番 Then
								' Two leading spaces indent the model name when a SetOutdoorUnit
								' block is shown above it.
								If find Then
									_item.Data = "  " + o.Master.ModelName
								Else
									_item.Data = o.Master.ModelName
								End If
							End If

						Else
							_item = .GetCellRange(i, j, i + 1, j)
							_item.StyleNew.BackColor = Color.White
							Me.borderColor()
						End If

						.MergedRanges.Add(_item)
						.MergedRanges.Add(_item2)

					Next

					' Each outdoor unit takes two rows, so indoor blocks start right after the
					' last outdoor block.
					i += 2

				Next

				' Restarting _count at 0 lets _count = 1 mark the first indoor unit below.
				_count = 0

				For Each i0 As IndoorUnit In ts.IndoorUnits

					_count += 1

					' Used to size the connection-ratio cell that spans all indoor blocks.
					Dim maxcount As Integer = ts.IndoorUnits.Count

					For j As CActualCapacityHeaderColumns = CActualCapacityHeaderColumns.番号_図番 To CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱

						' These columns hold one value per unit: number, name/model, connection
						' ratio, elevation and equivalent length. All other columns take the
						' cooling/heating branch.
						If j <= CActualCapacityHeaderColumns.室名_品番 OrElse
							j = CActualCapacityHeaderColumns.室内外接続容量比 OrElse
							j >= CActualCapacityHeaderColumns.配管相当長による補正_高低差 AndAlso
							j <= CActualCapacityHeaderColumns.配管相当長による補正_相当長 Then

							If j = CActualCapacityHeaderColumns.室内外接続容量比 Then

								' The ratio cell is built only for the first indoor unit. It then
								' covers every indoor row, and later units do not reassign _item
								' for this column.
								If _count = 1 Then
									' Spans maxcount * 2 rows from the first indoor block. With 3
									' indoor units starting at row 8 it covers rows 8 to 13.
									_item = .GetCellRange(i, j, i + maxcount * 2 - 1, j)
									_item.Data = ""
								End If

							Else
								_item = .GetCellRange(i, j, i + 1, j)
							End If

							_item.StyleNew.BackColor = Color.White
							Me.borderColor()

							If j = CActualCapacityHeaderColumns.番号_図番 Then
								' Shows the one-based position in parentheses, then the drawing
								' number on a new line. For example, IndexOf 0 with drawing number
								' A1 gives "(1)" and "A1".
								_item.Data = "(" + (i0.IndexOf + 1).ToString + ")" + vbCrLf + i0.DrawingNumber

							ElseIf j = CActualCapacityHeaderColumns.室名_品番 Then
								' Room name and model name are stacked on two lines in a single
								' merged cell.
								_item.Data = i0.RoomName + vbCrLf + i0.Master.ModelName

							ElseIf j = CActualCapacityHeaderColumns.配管相当長による補正_高低差 Then

								' Units whose MasterDivision has AHUkitFlg set show a centered "-"
								' instead of piping data. The same rule applies to each value
								' column below.
								If i0.MasterDivision.AHUkitFlg = False Then
									_item.Data = calc.IndoorUnitCalcResult(i0.Key).Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0"))
								Else
									_item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
									_item.Data = "-"
								End If

							ElseIf j = CActualCapacityHeaderColumns.配管相当長による補正_相当長 Then

								' Shows only the cooling equivalent length, because this cell
								' spans both rows.
								If i0.MasterDivision.AHUkitFlg = False Then
									_item.Data = calc.IndoorUnitCalcResult(i0.Key).EquivLength(PpgGlobalModule.CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0"))
								Else
									_item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
									_item.Data = "-"
								End If

							End If

							.MergedRanges.Add(_item)

						Else
							' Each value column gets a cooling cell and a heating cell. These
							' cells are styled directly and are not added to MergedRanges.
							For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
								Dim displayRange As CellRange = .GetCellRange(i + k, j)
								Dim settingRange As CellRange

								If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
									displayRange.StyleNew.BackColor = Color.LightCyan
								Else
									displayRange.StyleNew.BackColor = Color.LightYellow
								End If

								' A light gray horizontal border separates the cooling and heating
								' rows inside an indoor block.
								displayRange.StyleNew.Border.Color = Color.LightGray
								displayRange.StyleNew.Border.Direction = BorderDirEnum.Horizontal


								If j = CActualCapacityHeaderColumns.冷暖房 Then
									.Item(i + k, j) = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + k)

								ElseIf j = CActualCapacityHeaderColumns.定格能力 Then
									.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

								ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
									.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).RatedCapacity(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

								ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 Then
									' Sensible-heat rated capacity exists only for cooling, so the
									' heating row shows "-".
									If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).RatedCapacity_SH(k).ToString(PpgGlobalModule.ConvertFormat("0.0"))

									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"

									End If

								ElseIf j = CActualCapacityHeaderColumns.空気条件による能力補正_空気条件 Then
									' Indoor units use their own temperature conditions, while
									' outdoor rows use the system's.
									If i0.MasterDivision.AHUkitFlg = False Then
										Dim aircon As String = If(k = PpgGlobalModule.CoolHeatKeys.冷房, i0.Temperature.DB.Summer, i0.Temperature.DB.Winter).ToString(PpgGlobalModule.ConvertFormat("0.0"))
										aircon += _root.TextManager.GetText(TextResourceKeys.度) + " "
										aircon += If(k = PpgGlobalModule.CoolHeatKeys.冷房, i0.Temperature.RH.Summer, i0.Temperature.RH.Winter).ToString(PpgGlobalModule.ConvertFormat("0"))
										aircon += _root.TextManager.GetText(TextResourceKeys.Percent)
										.Item(i + k, j) = aircon
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								ElseIf j = CActualCapacityHeaderColumns.空気条件による能力補正_補正比 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).CapaEstimationByTemp(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								ElseIf j = CActualCapacityHeaderColumns.補正能力 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).TempNouryoku(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If
								ElseIf j = CActualCapacityHeaderColumns.配管相当長による補正_補正係数 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).CapaEstimationByLength(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								ElseIf j = CActualCapacityHeaderColumns.室内機配分比率 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										' The distribution ratio is stored as a fraction and shown
										' as a percentage. For example, 0.2534 times 100 is shown
										' as "25.34".
										.Item(i + k, j) = (Convert.ToDouble(calc.IndoorUnitCalcResult(i0.Key).Haibunritu(k)) * 100).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								ElseIf j = CActualCapacityHeaderColumns.室内機補正能力 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).TempNouryoku3(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								ElseIf j = CActualCapacityHeaderColumns.実能力 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).ActualCapacity_kw(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If


								ElseIf j = CActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱 Then
									If i0.MasterDivision.AHUkitFlg = False Then
										.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).ActualCapacity_kw(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								ElseIf j = CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱 Then
									' Sensible actual capacity is shown for cooling only. The
									' heating row, and AHU kit units in both rows, show "-".
									If i0.MasterDivision.AHUkitFlg = False Then
										If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
											.Item(i + k, j) = calc.IndoorUnitCalcResult(i0.Key).ActualCapacity_kw_SH(k).ToString(PpgGlobalModule.ConvertFormat("0.00"))

										Else
											settingRange = .GetCellRange(i + k, j, i + k, j)
											settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
											settingRange.Data = "-"

										End If
									Else
										settingRange = .GetCellRange(i + k, j, i + k, j)
										settingRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
										settingRange.Data = "-"
									End If

								End If

							Next

						End If

					Next

					i += 2

				Next

				' The footer block starts at the row where i stopped, which is the last two rows
				' of the grid.
				For j As CActualCapacityHeaderColumns = CActualCapacityHeaderColumns.番号_図番 To CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱

					'最後処理　1)
					If j = CActualCapacityHeaderColumns.番号_図番 Then
						'最終処理：備考
						_item = .GetCellRange(i, j, i + 1, j + 1)
						' The footer note covers a 2x2 area, both footer rows across the first two
						' columns, and shows message text 15.
						_item.StyleNew.DataType = GetType(String)
						_item.StyleNew.TextAlign = TextAlignEnum.CenterCenter
						_item.StyleNew.BackColor = Color.White
						Me.borderColor()
						_item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Message, 15)

					ElseIf j = CActualCapacityHeaderColumns.冷暖房 Then
						' c follows the row offset, so the labels use the same text offsets 11 and
						' 12 as the k loops above.
						Dim c = 0
						For o = i To (i + 1)
							_item = .GetCellRange(o, j)
							_item.StyleNew.DataType = GetType(String)
							_item.StyleNew.TextAlign = TextAlignEnum.CenterCenter

							If o = i Then
								_item.StyleNew.BackColor = Color.LightCyan
							Else
								_item.StyleNew.BackColor = Color.LightYellow
							End If

							Me.borderColor()

							_item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11 + c)
							c += 1
						Next

					ElseIf j = CActualCapacityHeaderColumns.定格能力 Then
						' Merges a blank two-row area across ten columns starting at 定格能力, leaving
						' room for the totals to its right.
						_item = .GetCellRange(i, j, i + 1, j + 9)
						_item.StyleNew.DataType = GetType(String)
						_item.StyleNew.TextAlign = TextAlignEnum.RightCenter
						Me.borderColor()

					ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_潜熱 Then
						' A two-row by two-column blank area, like the one set for 定格能力_顕熱表示用_顕熱
						' below.
						_item = .GetCellRange(i, j, i + 1, j + 1)
						_item.StyleNew.DataType = GetType(String)
						_item.StyleNew.TextAlign = TextAlignEnum.RightCenter
						Me.borderColor()

					ElseIf j = CActualCapacityHeaderColumns.定格能力_顕熱表示用_顕熱 Then
						_item = .GetCellRange(i, j, i + 1, j + 1)
						_item.StyleNew.DataType = GetType(String)
						_item.StyleNew.TextAlign = TextAlignEnum.RightCenter
						Me.borderColor()

					ElseIf j = CActualCapacityHeaderColumns.実能力 Then
						'最終処理：実能力２
						For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
							' Sums ActualCapacity_kw over every indoor unit for the current mode,
							' for example 2.80 + 3.60 = "6.40". Units shown as "-" above are still
							' included, and each unit's key must exist in calc.
							Dim v As Decimal = 0
							For Each io As IndoorUnit In ts.IndoorUnits
								v += calc.IndoorUnitCalcResult(io.Key).ActualCapacity_kw(k)
							Next
							.Item(i + k, j) = v.ToString(PpgGlobalModule.ConvertFormat("0.00"))
							_item = .GetCellRange(i + k, j)
							_item.StyleNew.TextAlign = TextAlignEnum.RightCenter

							If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
								_item.StyleNew.BackColor = Color.LightCyan
							Else
								_item.StyleNew.BackColor = Color.LightYellow
							End If

							Me.borderColor()
						Next

					ElseIf j = CActualCapacityHeaderColumns.実能力_顕熱表示用_潜熱 Then
						'最終処理：実能力２
						For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
							' Computes the same total as the 実能力 column, shown again under the
							' latent display column.
							Dim v As Decimal = 0
							For Each io As IndoorUnit In ts.IndoorUnits
								v += calc.IndoorUnitCalcResult(io.Key).ActualCapacity_kw(k)
							Next
							.Item(i + k, j) = v.ToString(PpgGlobalModule.ConvertFormat("0.00"))
							_item = .GetCellRange(i + k, j)
							_item.StyleNew.TextAlign = TextAlignEnum.RightCenter

							If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
								_item.StyleNew.BackColor = Color.LightCyan
							Else
								_item.StyleNew.BackColor = Color.LightYellow
							End If

							Me.borderColor()
						Next

					ElseIf j = CActualCapacityHeaderColumns.実能力_顕熱表示用_顕熱 Then
						'最終処理：実能力２
						For k As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
							' Sums the sensible actual capacity for both rows, although the indoor
							' rows show it only for cooling.
							Dim v As Decimal = 0
							For Each io As IndoorUnit In ts.IndoorUnits
								v += calc.IndoorUnitCalcResult(io.Key).ActualCapacity_kw_SH(k)
							Next
							.Item(i + k, j) = v.ToString(PpgGlobalModule.ConvertFormat("0.00"))
							_item = .GetCellRange(i + k, j)
							_item.StyleNew.TextAlign = TextAlignEnum.RightCenter

							If k = PpgGlobalModule.CoolHeatKeys.冷房 Then
								_item.StyleNew.BackColor = Color.LightCyan
							Else
								_item.StyleNew.BackColor = Color.LightYellow
							End If

							Me.borderColor()
						Next

					End If

					' Adds whichever range _item last held. For the total columns this is the
					' heating-row cell.
					.MergedRanges.Add(_item)

				Next

			End If

		End With

		' Turns grid redraw on, so the finished layout is painted.
		Me.actualCapacityOfIndoorUnitC1FlexGrid.Redraw = True
	End Sub

End Class
End Namespace

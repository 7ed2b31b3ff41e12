' Estimates a rated-capacity ratio, in percent, for one indoor unit from the pipe length and
' height of the system held in _ts. The function first picks a length. That is either the longest
' first outgoing tube of the outdoor units or the connected tube length for the unit. It then
' scales the length to meters with MeasureCoefficient and takes a height from the unit or the
' system. The calculation pattern, the outdoor unit size and, in some patterns, a SizeUpped 19.05
' gas tube choose one linear formula, with ReibouFlag choosing between height-dependent and
' length-only formulas. The result is capped at 100 and rounded to one decimal.
Option Strict Off
Option Explicit On

Imports Lorvolin.UpdateCheck
Imports Lorvolin.DocumentObjects

Namespace DocumentObjects
Partial Public Class CalculationActualCapacity

#Region "用語解説 効率/能力　の計算"

	''' <summary>
	''' 用語解説 効率/能力　の計算
	''' </summary>
	''' <param name="iu">計算対象の室内機ObjectDrawing</param>
	''' <returns>算出された定格能力比率</returns>
	Private Function GetCapacityEstimationByLength(ByVal iu As Lorvolin.DocumentObjects.IndoorUnit, ByVal ReibouFlag As Boolean) As Double

		' Stays 0 when no branch below assigns it, so unlisted calculation patterns, unit sizes or
		' PAC keys make the function return 0.
		Dim stdCapacity As Double

		' [***156] 【暫定】冷房専用機の実能力計算式 開始

		' Escape dropped when calculating estimated actual capacity with same toe when checking the ratio using the length of connecting tube
		' Escape dropped when calculating estimated actual capacity at cooling and heating from the total length with same toe.
		' Update logic for DRJ200GVMA to estimate actual capacity.
		'ここだけでいい。
		Dim length As Double
		' Zero remains the length when the group key matches but no outdoor unit has a Tube as its
		' first out item, or, for the large-capacity keys, when the system does not have exactly
		' two outdoor units.
		length = 0
		Select Case _ts.GroupKey

			'マルチ40,60馬力High Power Plus大容量「P1」
			Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト32_40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
				' Takes the longest first outgoing tube over all outdoor units; later out items
				' are not examined. First tubes of 12 and 18 give 18.
				For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In _ts.OutdoorUnits

					If ou.OutItems.Count > 0 AndAlso TypeOf ou.OutItems(0) Is Tube Then
						Dim outTube As Lorvolin.DocumentObjects.Tube = DirectCast(ou.OutItems(0), Lorvolin.DocumentObjects.Tube)

						If length < outTube.Length Then
							length = outTube.Length
						End If
					End If
				Next
			Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
				' Only a pair of outdoor units is measured; any other count leaves length at 0.
				If _ts.OutdoorUnits.Count = 2 Then
					For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In _ts.OutdoorUnits

						If ou.OutItems.Count > 0 AndAlso TypeOf ou.OutItems(0) Is Tube Then
							Dim outTube As Lorvolin.DocumentObjects.Tube = DirectCast(ou.OutItems(0), Lorvolin.DocumentObjects.Tube)

							If length < outTube.Length Then
								length = outTube.Length
							End If
						End If
					Next
				End If
			Case Else
				' Other groups use the connected tube length for this indoor unit, with True as
				' the third argument.
				length = _ts.Connection.GetTopConnectedTubeLength(iu, Nothing, True, Nothing)

		End Select

		' Runs after the group-key step and overwrites its length, so these two patterns always
		' use the connected length with False as the third argument, whatever the group key.
		Select Case _ts.OutdoorUnitDivision.CalcPatternKey
			Case PpgGlobalModule.CalcPatternKeys.A2大容量, PpgGlobalModule.CalcPatternKeys.U1大容量
				length = _ts.Connection.GetTopConnectedTubeLength(iu, Nothing, False, Nothing)

		End Select
		' [***156] 【暫定】冷房専用機の実能力計算式 終了

		Dim L As Double
		' Converted to meters, scaled and rounded to one decimal before any comparison, so
		' thresholds such as 13.0 and 16.0 test the rounded value.
		L = Math.Round(Localize.GetMeter(length) * _ts.MeasureCoefficient, 1)

		Dim tonnage As Integer
		' Size of the typical outdoor unit's master; the tonnage ranges below compare against it.
		tonnage = _ts.OutdoorUnits.Typical.Master.UnitSize

		Dim H As Double
		H = iu.Elevation
		' A zero unit elevation is treated as unset and replaced with the system elevation before
		' conversion to meters.
		If H = 0 Then
			H = _ts.Elevation
		End If
		H = Localize.GetMeter(H)

		Select Case _ts.OutdoorUnitDivision.CalcPatternKey

			Case PpgGlobalModule.CalcPatternKeys.Eエスパシオ

				If ReibouFlag Then

					'    HEX,P1
					Select Case tonnage
						Case 40 To 63
							' 0.0296... is 1/33.75, so L = 30 and H = 0 give (3405 - 270) / 33.75
							' = 92.9 after rounding.
							stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
							' To calculate 80,120,160 actual capacity for TUB1.
						Case 80 To 160
							' Both formulas give 98 where 9L + H = 97.5, so switching at
							' judgeLength keeps the curve continuous; with H = 0 the switch is at
							' L = 10.83.
							Dim judgeLength As Double = -H / 9 + 10.833333333333334
							' To calculate 80,120,160 actual capacity for TUB1.
							If L >= judgeLength Then
								stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
							Else
								stdCapacity = 0.044444444444444446 * (-9 * L - H + 2302.5)
							End If
						Case Else
							' L = 30 and H = 0 give 0.02 * 4780 = 95.6.
							stdCapacity = 0.02 * (-10 * L - H + 5080)
					End Select

				Else
					'    HEX,P1
					Select Case tonnage
						Case 40 To 63
							stdCapacity = 0.125 * (-L + 805)
							' To calculate 80,120,160 actual capacity for TUB1.
						Case 80 To 160
							' (805 - L) / 8 and (607 - L) / 6 both give 99 at L = 13, so the
							' branch change has no jump.
							If L >= 13.0 Then
								stdCapacity = 0.125 * (-L + 805)
							Else
								stdCapacity = 0.16666666666666666 * (-L + 607)
							End If
						Case Else
							' (758.5 - L) / 7.5 and (907 - L) / 9 both give 99 at L = 16.
							If L >= 16.0 Then
								stdCapacity = 0.13333333333333333 * (-L + 758.5)
							Else
								stdCapacity = 0.1111111111111111 * (-L + 907)
							End If
					End Select
				End If

				'[R32]ESP/P1から配管長さによる条件が移動
				If stdCapacity > 100 Then
					' Short pipes push the formulas past 100. For example, L = 0 in the
					' length-only 40-63 formula gives 100.625, which is clamped here.
					stdCapacity = 100
				End If

			Case PpgGlobalModule.CalcPatternKeys.Eスーパーエスパシオ

				If ReibouFlag Then

					'    HEX,P1
					Select Case tonnage
						Case 40 To 63
							stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
							' To calculate 80,120,160 actual capacity for TUB1.
						Case 80 To 160
							Dim use16mmFlag As Boolean = False

							'[R32][同径接続対応
							If tonnage >= 112 AndAlso tonnage <= 160 Then
								' Any SizeUpped tube with a 19.05 gas pipe moves sizes 112 to 160
								' to the formula of the larger units; sizes 80 to 111 never scan
								' the tubes.
								For Each tb As Tube In _ts.Tubes

									If tb.SizeUpped AndAlso CDbl(tb.Master.GasPipeSize) = 19.05 Then
										use16mmFlag = True
										Exit For
									End If
								Next
							End If

							If use16mmFlag Then
								stdCapacity = 0.02 * (-10 * L - H + 5080)
							Else
								Dim judgeLength As Double = -H / 9 + 10.833333333333334

								If L >= judgeLength Then
									stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
								Else
									stdCapacity = 0.044444444444444446 * (-9 * L - H + 2302.5)
								End If
							End If
						Case Else
							stdCapacity = 0.02 * (-10 * L - H + 5080)
					End Select

				Else
					' A CoolOnly division returns a fixed 100 here without looking at L.
					If _ts.OutdoorUnitDivision.CoolOnly Then
						stdCapacity = 100
					Else
						'    HEX,P1
						Select Case tonnage
							Case 40 To 63
								stdCapacity = 0.125 * (-L + 805)
								' To calculate 80,120,160 actual capacity for TUB1.
							Case 80 To 160
								Dim use16mmFlag As Boolean = False

								'[R32][同径接続対応
								If tonnage >= 112 AndAlso tonnage <= 160 Then
									' A match on the same 19.05 tube test selects the 16 m split
									' pair instead of the 13 m pair.
									For Each tb As Tube In _ts.Tubes

										If tb.SizeUpped AndAlso CDbl(tb.Master.GasPipeSize) = 19.05 Then
											use16mmFlag = True
											Exit For
										End If
									Next
								End If

								If use16mmFlag Then
									If L >= 16 Then
										stdCapacity = 0.13333333333333333 * (-L + 758.5)
									Else
										stdCapacity = 0.1111111111111111 * (-L + 907)
									End If
								Else
									If L >= 13.0 Then
										stdCapacity = 0.125 * (-L + 805)
									Else
										stdCapacity = 0.16666666666666666 * (-L + 607)
									End If
								End If
							Case Else
								If L >= 16.0 Then
									stdCapacity = 0.13333333333333333 * (-L + 758.5)
								Else
									stdCapacity = 0.1111111111111111 * (-L + 907)
								End If
						End Select
					End If
				End If

				'[R32]ESP/P1から配管長さによる条件が移動
				If stdCapacity > 100 Then
					stdCapacity = 100
				End If
			' This pattern has no inner cap, but the final cap still applies. Sizes outside 40-63,
			' 80-160, 224 and 280 leave the ratio at 0.
			Case PpgGlobalModule.CalcPatternKeys.B1エスパシオ

				If ReibouFlag Then

					'    HEX,P1
					Select Case tonnage
						Case 40 To 63
							stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
						Case 80 To 160
							Dim judgeLength As Double = -H / 9 + 10.833333333333334
							If L >= judgeLength Then
								stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
							Else
								stdCapacity = 0.044444444444444446 * (-9 * L - H + 2302.5)
							End If
						Case 224, 280
							stdCapacity = 0.02 * (-10 * L - H + 5080)
							'未来の冷房専用機型の追加
					End Select

				Else
					'    HEX,P1
					Select Case tonnage
						Case 40 To 63
							stdCapacity = 0.125 * (-L + 805)
						Case 80 To 160
							If L >= 13.0 Then
								stdCapacity = 0.125 * (-L + 805)
							Else
								stdCapacity = 0.16666666666666666 * (-L + 607)
							End If
						Case 224, 280
							If L >= 16.0 Then
								stdCapacity = 0.13333333333333333 * (-L + 758.5)
							Else
								stdCapacity = 0.1111111111111111 * (-L + 907)
							End If
							'未来の冷房専用機型の追加
					End Select
				End If

			Case PpgGlobalModule.CalcPatternKeys.B1スーパーエスパシオ

				If ReibouFlag Then

					'[R32]ESP/P1から配管長さによる条件が移動
					' Ver.10.1 の計算方法を修正

					Select Case tonnage
						Case 40 To 63
							stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
						Case 80 To 160
							'    HEX,P1

							Dim sizeCd As Integer = 1
							'[R32]同径接続対応
							If tonnage > 80 Then
								' Every size from 81 to 160 scans the tubes here, not only 112 and
								' up; a match sets sizeCd to 2 and selects the larger-unit
								' formula.
								For Each tb As Tube In _ts.Tubes

									If tb.SizeUpped AndAlso CDbl(tb.Master.GasPipeSize) = 19.05 Then
										sizeCd = 2
										Exit For
									End If
								Next
							End If

							Select Case sizeCd
								Case 1
									Dim judgeLength As Double = -H / 9 + 10.833333333333334
									If L >= judgeLength Then
										stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
									Else
										stdCapacity = 0.044444444444444446 * (-9 * L - H + 2302.5)
									End If
								Case Else
									stdCapacity = 0.02 * (-10 * L - H + 5080)
							End Select
						' Sizes outside 40-160 assign nothing, so the function returns 0.
						Case Else
							'[R32]ESP/P1から配管長さによる条件が移動
					End Select

				Else

					Select Case tonnage
						Case 40 To 63
							stdCapacity = 0.125 * (-L + 805)
						Case 80 To 160
							Dim sizeCd As Integer = 1
							'[R32]同径接続対応
							If tonnage > 80 Then
								For Each tb As Tube In _ts.Tubes

									If tb.SizeUpped AndAlso CDbl(tb.Master.GasPipeSize) = 19.05 Then
										sizeCd = 2
										Exit For
									End If
								Next
							End If

							Select Case sizeCd
								Case 1
									If L >= 13.0 Then
										stdCapacity = 0.125 * (-L + 805)
									Else
										stdCapacity = 0.16666666666666666 * (-L + 607)
									End If
								Case Else
									If L >= 16.0 Then
										stdCapacity = 0.13333333333333333 * (-L + 758.5)
									Else
										stdCapacity = 0.1111111111111111 * (-L + 907)
									End If
							End Select
						Case Else
							'[R32]ESP/P1から配管長さによる条件が移動
					End Select

				End If

			Case PpgGlobalModule.CalcPatternKeys.PAC_P1

				'標準能力比率を求めるための定数
				Dim stdCapacityKey1 As Integer = _ts.OutdoorUnits.Typical.Master.PAC_Tube_CalcPatternKey1

				'[R32]同径接続対応
				If _ts.OutdoorUnits.Typical.Master.PAC_Tube_CalcPatternKey2 <> 0 Then
					' The key starts from PAC_Tube_CalcPatternKey1. It is replaced by
					' PAC_Tube_CalcPatternKey2 only when that key is nonzero and some tube is
					' SizeUpped with a 19.05 gas pipe. Keys 1, 2 and 3 map to the same three
					' formula families used by the tonnage ranges elsewhere; other values give 0.
					For Each tb As Tube In _ts.Tubes

						If tb.SizeUpped AndAlso CDbl(tb.Master.GasPipeSize) = 19.05 Then
							stdCapacityKey1 = _ts.OutdoorUnits.Typical.Master.PAC_Tube_CalcPatternKey2
							Exit For
						End If
					Next
				End If

				If ReibouFlag Then

					Select Case stdCapacityKey1
						Case 1
							stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
						Case 2
							Dim judgeLength As Double = -H / 9 + 10.833333333333334
							If L >= judgeLength Then
								stdCapacity = 0.02962962962962963 * (-9 * L - H + 3405)
								' Exit Select skips the assignment below, so that assignment acts
								' as the Else branch.
								Exit Select
							End If
							stdCapacity = 0.044444444444444446 * (-9 * L - H + 2302.5)
						Case 3
							stdCapacity = 0.02 * (-10 * L - H + 5080)
					End Select

				Else
					'一般パターン
					If _ts.OutdoorUnitDivision.CoolOnly Then
						stdCapacity = 100
					Else
						Select Case stdCapacityKey1
							Case 1
								stdCapacity = 0.125 * (-L + 805)
							Case 2
								If L >= 13.0 Then
									stdCapacity = 0.125 * (-L + 805)
								Else
									stdCapacity = 0.16666666666666666 * (-L + 607)
								End If
							Case 3
								If L >= 16.0 Then
									stdCapacity = 0.13333333333333333 * (-L + 758.5)
								Else
									stdCapacity = 0.1111111111111111 * (-L + 907)
								End If
						End Select
					End If

				End If

			Case PpgGlobalModule.CalcPatternKeys.AKR

				' Sizes other than 10, 18, 25 and 36 assign nothing and return 0.
				Select Case _ts.OutdoorUnits.Typical.Master.UnitSize
					Case 10
						'パッケージエアコン
						If ReibouFlag Then
							stdCapacity = ((-0.15 * H - L + 505)) / 5
						Else
							' L = 20 gives 101.125 - 2.5 = 98.6 after rounding.
							If L > 10.2 Then
								stdCapacity = L / -8 + 101.125
							Else
								stdCapacity = (L - 525) / -5.2
							End If
						End If

					Case 18
						If ReibouFlag Then
							' The length thresholds move with height; at H = 0 they are 26, 19 and
							' 15, and L = 30 takes this formula: (602 - 30) / 6 = 95.3.
							If L > -0.3 * H + 26 Then
								stdCapacity = ((-6.7 * H - L + 602)) / (-6 / 90 * H + 6)
							ElseIf L > (-0.1 * H + 19) Then
								stdCapacity = ((-19.5 * H - L + 698)) / (-0.2 * H + 7)
							ElseIf L > (-0.1 * H + 15) Then
								stdCapacity = (-0.1 * H - L + 407) / 4
							Else
								stdCapacity = (-0.1 * H - L + 505) / 5
							End If
						Else
							If L > 15 Then
								stdCapacity = (-L + 897) / 9
							ElseIf L > 10.2 Then
								stdCapacity = (-L + 485 + 0.4) / 4.8
							Else
								stdCapacity = (-L + 525) / 5.2
							End If
						End If


					Case 25, 36
						If ReibouFlag Then
							stdCapacity = (-0.1 * H - L + 355) / 3.5
						Else
							stdCapacity = (-L + 805) / 8
						End If

				End Select

			Case PpgGlobalModule.CalcPatternKeys.一般

				If ReibouFlag Then
					' 0.02857... is 1/35; L = 30 and H = 0 give (3560 - 300) / 35 = 93.1 after
					' rounding.
					stdCapacity = 0.02857142857142857 * (-1 * H - 10 * L + 3560)
				Else
					stdCapacity = 0.125 * (-L + 805)

				End If

		End Select

		' Every pattern passes through this cap. Only an upper bound is applied, so long pipes can
		' drive the ratio below 0.
		If stdCapacity > 100 Then
			stdCapacity = 100
		End If

		'Ver.14.7 小数点第2位まで計算
		Return Math.Round(stdCapacity, 1)

	End Function

#End Region

End Class
End Namespace

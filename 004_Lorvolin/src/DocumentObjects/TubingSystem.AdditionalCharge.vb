' Computes refrigerant top-up quantities for a tubing system from its tubes, the risers and
' up/down fittings next to them, HR boxes, outdoor units and ice thermal storage units.
' AdditionalChargeAmount chooses one formula from the typical outdoor unit's master data, the
' application mode, the operation mode and the outdoor-unit group. It collects rounded tube
' lengths, grouped either per tube master or per renewal liquid-pipe value, and adds reducer or
' height segments through GetConnectedAddCharge and GetConnectedTubeLength.
' Eq1600AdditionalChargeAmount applies a simpler per-length sum to one selected tube set.
' AdditionalRefrigerantAmount adds fixed per-unit quantities that do not depend on tube length.
Option Strict Off
Option Explicit On

Namespace DocumentObjects

Partial Public Class TubingSystem
	Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "冷媒追加量の計算"
	''' <summary>台帳用冷媒追加量の計算</summary>
	Public ReadOnly Property AdditionalChargeAmount() As Double
		Get
			' The result stays 0 when the system has no typical outdoor unit, because the formulas
			' below take their path and their rates from that unit's master.
			Dim val As Double = 0
			If Me.OutdoorUnits.Typical Is Nothing Then
				Return val
			End If
			Dim fOutdoorUnit As Lorvolin.FixedDataObjects.FixedOutdoorUnit = Me.OutdoorUnits.Typical.Master

			' The linear formula applies only when the master has a positive charge rate and a
			' positive no-top-up length, and is not flagged chargeless. Otherwise the else part
			' tries, in order, the chargeless, LE2-group, renewal and default per-master formulas,
			' so a chargeless unit never reaches the later ones.
			If fOutdoorUnit.AdditionalCharge > 0 AndAlso fOutdoorUnit.NonFillupLength > 0 AndAlso Not fOutdoorUnit.IsValidChargelessRerigerant Then
				Dim addChargeLength As Double = 0
				' Every tube counts here, including tubes without a master. Each also adds the
				' segment of its first upstream and first downstream item, and every length is
				' rounded to one decimal before it is summed.
				For Each pipe As Tube In _tubes
					Dim tmpLength As Double = 0
					'自身の配管の長さ
					tmpLength = Math.Round(pipe.Length, 1, MidpointRounding.AwayFromZero)
					addChargeLength += tmpLength

					If pipe.InItems.Count > 0 Then
						addChargeLength += GetConnectedTubeLength(pipe.InItems(0), TubingSystem.DirectionType.InType)
					End If
					If pipe.OutItems.Count > 0 Then
						addChargeLength += GetConnectedTubeLength(pipe.OutItems(0), TubingSystem.DirectionType.OutType)
					End If
				Next
				' The total is rounded again and only the part above NonFillupLength is charged.
				' Example in 国内 mode: AdditionalCharge 20, NonFillupLength 30 and a total of 45.3
				' give 20 × 15.3 / 1000 = 0.306. Application modes other than 国内 and 海外版 leave the
				' result at 0.
				addChargeLength = Math.Round(addChargeLength, 1, MidpointRounding.AwayFromZero)
				'追加冷媒量合計計算
				If addChargeLength > fOutdoorUnit.NonFillupLength Then
					If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
						val = fOutdoorUnit.AdditionalCharge * (addChargeLength - fOutdoorUnit.NonFillupLength) / 1000
					ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
						' In 海外版 mode the over-50 rate is used when it is positive and the total
						' exceeds 50. It then replaces the normal rate for the whole excess, so
						' NonFillupLength 30 and a total of 60 charge the over-50 rate on 30.
						If fOutdoorUnit.AdditionalChargeOver50m > 0 AndAlso addChargeLength > 50 Then
							val = fOutdoorUnit.AdditionalChargeOver50m * (addChargeLength - fOutdoorUnit.NonFillupLength) / 1000
						Else
							val = fOutdoorUnit.AdditionalCharge * (addChargeLength - fOutdoorUnit.NonFillupLength) / 1000
						End If
					End If
				End If
			Else
				If fOutdoorUnit.IsValidChargelessRerigerant Then
					'S20(R410/32) (PAC-Mini 4～6HP)
					Dim dicExcludTubeLength As New Dictionary(Of Lorvolin.FixedDataObjects.FixedTube, Double)
					' Lengths are grouped per tube master. The list counts the distinct masters,
					' so the indoor and branch checks below run only when the system mixes two or
					' more masters.
					Dim lstAddChargeMaster As New List(Of Lorvolin.FixedDataObjects.FixedTube)
					' Tubes without a master are skipped, which keeps the dictionary key non-null
					' inside GetConnectedAddCharge.
					For Each tb As Tube In _tubes
						If tb.Master Is Nothing Then
							Continue For
						End If
						If lstAddChargeMaster.Contains(tb.Master) = False Then
							lstAddChargeMaster.Add(tb.Master)
						End If
						Dim totalLenth As Double = 0
						totalLenth = Math.Round(tb.Length, 1, MidpointRounding.AwayFromZero)
						If dicExcludTubeLength.ContainsKey(tb.Master) = False Then
							dicExcludTubeLength.Add(tb.Master, totalLenth)
						Else
							dicExcludTubeLength(tb.Master) += totalLenth
						End If
						'コネクションから追加必要配管長を取得
						Me.GetConnectedAddCharge(tb, dicExcludTubeLength)
					Next

					' The default factor for every master group is the unit's rate divided by
					' 1000, computed in Decimal.
					Dim AddchargeFactor As Decimal = CDec(fOutdoorUnit.AdditionalCharge) / 1000

					For Each kvp As KeyValuePair(Of Lorvolin.FixedDataObjects.FixedTube, Double) In dicExcludTubeLength
						Dim isStu As Boolean = False
						Dim isDuct As Boolean = False
						' With a single master no flag is set. Otherwise the scan stops at the
						' first tube of the group that either feeds an indoor unit, or sits
						' between two branches in a 国内, non-multi system with exactly four indoor
						' units; that tube decides the flag.
						If lstAddChargeMaster.Count <> 1 Then
							For Each tb As Tube In Me.Tubes
								If tb.Master Is kvp.Key Then
									If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit Then
										isStu = True
										Exit For
									ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso OutdoorUnitDivision.IsMulti = False AndAlso Me.IndoorUnits.Count = 4 AndAlso tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Branch AndAlso tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is Branch Then
										isDuct = True
										Exit For
									End If
								End If
							Next
						End If
						' A group with a positive default factor and no flag is charged the factor
						' times its length. Any other group falls through to the indoor-count
						' rates or to the tube master's own rate.
						If AddchargeFactor > 0 AndAlso Not isStu AndAlso Not isDuct Then
							val += AddchargeFactor * kvp.Value
						Else
							Dim NonfillupAddcharge As Integer = 0
							' Only 国内, non-multi systems with two to four indoor units get a
							' count-specific rate. With four units, the branch-to-branch group
							' takes AddChargeDT1st and any other group takes AddChargeDT2nd. Any
							' other count leaves the rate at 0.
							If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso OutdoorUnitDivision.IsMulti = False AndAlso Me.IndoorUnits.Count > 1 Then
								Select Case Me.IndoorUnits.Count
									Case 2
										NonfillupAddcharge = fOutdoorUnit.AddChargeTwin
									Case 3
										NonfillupAddcharge = fOutdoorUnit.AddChargeTriple
									Case 4
										If isDuct Then
											NonfillupAddcharge = fOutdoorUnit.AddChargeDT1st
										Else
											NonfillupAddcharge = fOutdoorUnit.AddChargeDT2nd
										End If
								End Select
							End If
							' A positive count-specific rate is divided by 1000, like the default
							' factor. A zero rate falls back to the tube master's AddCharge entry
							' at the division's index, which is applied without any division.
							If NonfillupAddcharge > 0 Then
								val += (NonfillupAddcharge / 1000) * kvp.Value
							Else
								val += kvp.Key.AddCharge(OutdoorUnitDivision.AddChargeIndex) * kvp.Value
							End If
						End If
					Next
				ElseIf OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2 Then
					'VRF標準品(LE2)は異常な計算方法の為、別計算
					Dim dicLength As New Dictionary(Of Lorvolin.FixedDataObjects.FixedTube, Double)
					' HR boxes seed the map: each box whose master names a between-tube adds
					' HRBoxBetweenLength under that tube master. Real tubes of the same master
					' then accumulate on top of that entry.
					For Each hrb As HRBox In _hrBoxes
						If hrb.Master Is Nothing Then
							Continue For
						End If
						If hrb.Master.SetBetweenTube Is Nothing Then
							Continue For
						End If
						If dicLength.ContainsKey(hrb.Master.SetBetweenTube) = False Then
							dicLength.Add(hrb.Master.SetBetweenTube, Me.HRBoxBetweenLength)
						Else
							dicLength(hrb.Master.SetBetweenTube) += Me.HRBoxBetweenLength
						End If
					Next

					For Each tb As Tube In _tubes
						If tb.Master Is Nothing Then
							Continue For
						End If
						Dim totalLenth As Double = 0
						totalLenth = Math.Round(tb.Length, 1, MidpointRounding.AwayFromZero)
						If dicLength.ContainsKey(tb.Master) = False Then
							dicLength.Add(tb.Master, totalLenth)
						Else
							dicLength(tb.Master) += totalLenth
						End If
						'コネクションから追加必要配管長を取得
						Me.GetConnectedAddCharge(tb, dicLength)
					Next
					' Both totals are needed because the threshold tests the summed length, while
					' the deduction applies to the summed charge.
					Dim totaltipeLength As Double = 0
					Dim AddCharge As Double = 0
					For Each kvp As KeyValuePair(Of Lorvolin.FixedDataObjects.FixedTube, Double) In dicLength
						totaltipeLength += kvp.Value
						AddCharge += kvp.Key.AddCharge(OutdoorUnitDivision.AddChargeIndex) * kvp.Value
					Next
					' A total length of 50 or less gives no charge. Above 50, a fixed 2.8 is
					' deducted and the result is floored at 0. Example: length 60 with a summed
					' charge of 3.5 gives 0.7, and a summed charge of 2.0 gives 0.
					If totaltipeLength <= 50 Then
						AddCharge = 0
					Else
						If AddCharge - 2.8 < 0 Then
							AddCharge = 0
						Else
							AddCharge = AddCharge - 2.8
						End If
					End If

					val = AddCharge
					'リニューアルシステムのケース 2016/07/19 1関数に統合
				ElseIf _operationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
					' Renewal systems key lengths by the numeric liquid-pipe value instead of a
					' tube master. Tubes whose value is not numeric are skipped, which also lets
					' the Decimal overload of GetConnectedAddCharge convert the value.
					Dim dicLength As New Dictionary(Of Decimal, Double)
					For Each tb As Tube In _tubes
						If Not IsNumeric(tb.RenewalLiquidPipe) Then
							Continue For
						End If
						Dim key As Decimal = CDec(tb.RenewalLiquidPipe)
						Dim totalLenth As Double = 0
						totalLenth = Math.Round(tb.Length, 1, MidpointRounding.AwayFromZero)
						If dicLength.ContainsKey(key) = False Then
							dicLength.Add(key, totalLenth)
						Else
							dicLength(key) += totalLenth
						End If
						'コネクションから追加必要配管長を取得
						Me.GetConnectedAddCharge(tb, dicLength)
					Next

					For Each kvp As KeyValuePair(Of Decimal, Double) In dicLength
						' Each group's charge is rounded to three decimals before it is added, so
						' the result is a sum of rounded parts.
						val += Math.Round(Convert.ToDouble(GetAddChargeValue(kvp.Key)) * kvp.Value, 3, MidpointRounding.AwayFromZero)
					Next
				Else
					Dim dicLength As New Dictionary(Of Lorvolin.FixedDataObjects.FixedTube, Double)

					' HR-box between-lengths are seeded here only when the root reports HR-box
					' support, whereas the LE2 formula seeds them in every case.
					If _root.HRBoxSupported() Then '2015.11.18 HiperGUIから計算流用時差分 GuiědéÆ-014
						For Each hrb As HRBox In _hrBoxes
							If hrb.Master Is Nothing Then
								Continue For
							End If
							If hrb.Master.SetBetweenTube Is Nothing Then
								Continue For
							End If
							If dicLength.ContainsKey(hrb.Master.SetBetweenTube) = False Then
								dicLength.Add(hrb.Master.SetBetweenTube, Me.HRBoxBetweenLength)
							Else
								dicLength(hrb.Master.SetBetweenTube) += Me.HRBoxBetweenLength
							End If
						Next
					End If

					For Each tb As Tube In _tubes
						If tb.Master Is Nothing Then
							Continue For
						End If
						Dim totalLenth As Double = 0
						totalLenth = Math.Round(tb.Length, 1, MidpointRounding.AwayFromZero)
						If dicLength.ContainsKey(tb.Master) = False Then
							dicLength.Add(tb.Master, totalLenth)
						Else
							dicLength(tb.Master) += totalLenth
						End If
						'コネクションから追加必要配管長を取得
						Me.GetConnectedAddCharge(tb, dicLength)
					Next

					' In the default formula, each master group adds its AddCharge entry at the
					' division's index times its length, with no threshold or deduction.
					For Each kvp As KeyValuePair(Of Lorvolin.FixedDataObjects.FixedTube, Double) In dicLength
						Dim val1 As Double = kvp.Key.AddCharge(OutdoorUnitDivision.AddChargeIndex)
						Dim val2 As Double = kvp.Value
						val += kvp.Key.AddCharge(OutdoorUnitDivision.AddChargeIndex) * kvp.Value
						' For the PAC_3WAY_MF3 group, 3-way tube masters also add their
						' discharge-pipe value per length, on top of the normal rate.
						If OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3 AndAlso kvp.Key.TubeType = PpgGlobalModule.TubeTypes._3Way Then
							'2018.3.7  三方弁吐出管追加冷媒加算
							val += kvp.Key.DischargePipeAddValue * kvp.Value
						End If
					Next
				End If
			End If
			Return val
		End Get
	End Property

	''' <summary>
	''' Adds the segments next to a tube into the caller's map under the tube's master. The master
	''' must be non-null because it becomes a dictionary key, and every caller skips tubes without
	''' one. Upstream, a riser counts only when its connected riser has a reducer, and an up/down
	''' only when it has its own reducer.
	''' </summary>
	Private Sub GetConnectedAddCharge(ByVal tb As Tube, ByRef dicLength As Dictionary(Of Lorvolin.FixedDataObjects.FixedTube, Double))
		Dim val As Double = 0
		Dim fixedTube As Lorvolin.FixedDataObjects.FixedTube = tb.Master
		If tb.InItems.Count > 0 Then
			val = Me.GetConnectedTubeLength(tb.InItems(0), TubingSystem.DirectionType.InType)
			Dim objKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(tb.InItems(0))
			Select Case objKey
				Case PpgGlobalModule.ObjectTypeKeys.ライザー
					Dim rs As Riser = CType(tb.InItems(0), Riser)
					If rs.ConnectedRiser IsNot Nothing AndAlso rs.ConnectedRiser.HasReducer = True Then
						'リデューサとの間の長を加算する
						If dicLength.ContainsKey(fixedTube) = False Then
							dicLength.Add(fixedTube, val)
						Else
							dicLength(fixedTube) += val
						End If
					End If
				Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
					Dim ud As UpDown = CType(tb.InItems(0), UpDown)
					If ud.HasReducer = True Then
						'リデューサとの間の長を加算する
						If dicLength.ContainsKey(fixedTube) = False Then
							dicLength.Add(fixedTube, val)
						Else
							dicLength(fixedTube) += val
						End If
					End If
			End Select
		End If

		' A downstream riser or up/down always adds its length, as computed by
		' GetConnectedTubeLength. Other downstream item types add nothing.
		If tb.OutItems.Count > 0 Then
			val = Me.GetConnectedTubeLength(tb.OutItems(0), TubingSystem.DirectionType.OutType)
			Dim objKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(tb.OutItems(0))
			Select Case objKey
				Case PpgGlobalModule.ObjectTypeKeys.ライザー
					Dim rs As Riser = CType(tb.OutItems(0), Riser)
					'常にリデューサとの間の長を加算する
					If dicLength.ContainsKey(fixedTube) = False Then
						dicLength.Add(fixedTube, val)
					Else
						dicLength(fixedTube) += val
					End If
				Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
					Dim ud As UpDown = CType(tb.OutItems(0), UpDown)
					'リデューサとの間の長を加算する
					If dicLength.ContainsKey(fixedTube) = False Then
						dicLength.Add(fixedTube, val)
					Else
						dicLength(fixedTube) += val
					End If
			End Select
		End If
	End Sub

	''' <summary>
	''' Works like the FixedTube overload but keys entries by the renewal liquid-pipe value. The
	''' caller has already checked that this value is numeric, so the Decimal conversion succeeds.
	''' </summary>
	Private Sub GetConnectedAddCharge(ByVal tb As Tube, ByRef dicLength As Dictionary(Of Decimal, Double))
		Dim val As Double = 0
		Dim liquidTypeNumber As Decimal = CDec(tb.RenewalLiquidPipe)
		If tb.InItems.Count > 0 Then
			val = Me.GetConnectedTubeLength(tb.InItems(0), TubingSystem.DirectionType.InType)
			Dim objKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(tb.InItems(0))
			Select Case objKey
				Case PpgGlobalModule.ObjectTypeKeys.ライザー
					Dim rs As Riser = CType(tb.InItems(0), Riser)
					If rs.ConnectedRiser IsNot Nothing AndAlso rs.ConnectedRiser.HasReducer = True Then
						'リデューサとの間の長を加算する
						If dicLength.ContainsKey(liquidTypeNumber) = False Then
							dicLength.Add(liquidTypeNumber, val)
						Else
							dicLength(liquidTypeNumber) += val
						End If
					End If
				Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
					Dim ud As UpDown = CType(tb.InItems(0), UpDown)
					If ud.HasReducer = True Then
						'リデューサとの間の長を加算する
						If dicLength.ContainsKey(liquidTypeNumber) = False Then
							dicLength.Add(liquidTypeNumber, val)
						Else
							dicLength(liquidTypeNumber) += val
						End If
					End If
			End Select
		End If

		If tb.OutItems.Count > 0 Then
			val = Me.GetConnectedTubeLength(tb.OutItems(0), TubingSystem.DirectionType.OutType)
			Dim objKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(tb.OutItems(0))
			Select Case objKey
				Case PpgGlobalModule.ObjectTypeKeys.ライザー
					Dim rs As Riser = CType(tb.OutItems(0), Riser)
					'常にリデューサとの間の長を加算する
					If dicLength.ContainsKey(liquidTypeNumber) = False Then
						dicLength.Add(liquidTypeNumber, val)
					Else
						dicLength(liquidTypeNumber) += val
					End If
				Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
					Dim ud As UpDown = CType(tb.OutItems(0), UpDown)
					'リデューサとの間の長を加算する
					If dicLength.ContainsKey(liquidTypeNumber) = False Then
						dicLength.Add(liquidTypeNumber, val)
					Else
						dicLength(liquidTypeNumber) += val
					End If
			End Select
		End If
	End Sub

	''' <summary>
	''' Returns the length of the segment between a tube and a neighbouring riser or up/down,
	''' rounded to one decimal. Nothing and any other object type give 0. The direction tells
	''' whether obj is upstream (InType) or downstream (OutType) of the tube.
	''' </summary>
	Private Function GetConnectedTubeLength(ByVal obj As Object, ByVal directionType As TubingSystem.DirectionType) As Double
		Dim val As Double = 0
		If obj Is Nothing Then
			Return val
		End If

		If directionType = TubingSystem.DirectionType.InType Then
			'InType
			Dim objKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(obj)
			Select Case objKey
				Case PpgGlobalModule.ObjectTypeKeys.ライザー
					Dim rs As Riser = CType(obj, Riser)
					' Upstream, a riser is judged by its connected riser, and only that partner's
					' downstream length counts. An up/down uses its own reducer and its own
					' downstream length.
					If rs.ConnectedRiser IsNot Nothing AndAlso rs.ConnectedRiser.HasReducer = True Then
						'リデューサとの間の長を加算する
						val += CDbl(Math.Round(rs.ConnectedRiser.DownStreamLength, 1, MidpointRounding.AwayFromZero))
					End If
				Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
					Dim ud As UpDown = CType(obj, UpDown)
					If ud.HasReducer = True Then
						'リデューサとの間の長を加算する
						val += CDbl(Math.Round(ud.DownStreamLength, 1, MidpointRounding.AwayFromZero))
					End If
			End Select
		End If
		If directionType = TubingSystem.DirectionType.OutType Then
			'OutType
			Dim objKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(obj)
			Select Case objKey
				Case PpgGlobalModule.ObjectTypeKeys.ライザー
					Dim rs As Riser = CType(obj, Riser)
					' Downstream, the item's own reducer decides. With a reducer, the upstream
					' length counts; without one, the height between risers or the absolute
					' up/down height counts. Example: UpDownHeight -2.36 without a reducer gives
					' 2.4.
					If rs.HasReducer = True Then
						'リデューサとの間の長を加算する
						val = CDbl(Math.Round(rs.UpStreamLength, 1, MidpointRounding.AwayFromZero))
					Else
						Dim btwRiHt As Double = rs.GetBetweenRiserHeight()
						val = Math.Round(btwRiHt, 1, MidpointRounding.AwayFromZero)
					End If
				Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
					Dim ud As UpDown = CType(obj, UpDown)
					If ud.HasReducer = True Then
						'リデューサとの間の長を加算する
						val = CDbl(Math.Round(ud.UpStreamLength, 1, MidpointRounding.AwayFromZero))
					Else
						val = CDbl(Math.Round(Math.Abs(ud.UpDownHeight), 1, MidpointRounding.AwayFromZero))
					End If
			End Select
		End If
		Return val
	End Function

	''' <summary>
	''' systemNumber 1 or 2 selects the matching 1600 tube set, and any other value selects the
	''' system's full tube list. Unlike AdditionalChargeAmount, this sum adds no riser, up/down or
	''' HR-box segments and applies no threshold.
	''' </summary>
	Public Function Eq1600AdditionalChargeAmount(ByVal systemNumber As Integer) As Double
		Dim val As Double = 0
		Dim targetTubes As Tubes = _tubes
		If systemNumber = 1 Then
			targetTubes = _eq1600Tubes1
		ElseIf systemNumber = 2 Then
			targetTubes = _eq1600Tubes2
		End If
		' In renewal mode each tube with a numeric pipe value is charged separately at
		' GetAddChargeValue for that value, and the products are not rounded. In other modes,
		' rounded lengths are grouped per master and charged at the division-indexed AddCharge.
		If _operationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
			'2016/07/19 ロジック統合
			For Each tb As Tube In targetTubes
				'2015.10.23 リニューアルシステムのケース 2016/07/19 1関数に統合
				If Not IsNumeric(tb.RenewalLiquidPipe) Then
					Continue For
				End If
				Dim totalLenth As Double = 0
				totalLenth = Math.Round(tb.Length, 1, MidpointRounding.AwayFromZero)
				val += Convert.ToDouble(GetAddChargeValue(CDec(tb.RenewalLiquidPipe))) * totalLenth
			Next
		Else
			Dim dicLength As New Dictionary(Of Lorvolin.FixedDataObjects.FixedTube, Double)
			For Each tb As Tube In targetTubes
				If tb.Master Is Nothing Then
					Continue For
				End If
				Dim totalLenth As Double = 0
				totalLenth = Math.Round(tb.Length, 1, MidpointRounding.AwayFromZero)
				If dicLength.ContainsKey(tb.Master) = False Then
					dicLength.Add(tb.Master, totalLenth)
				Else
					dicLength(tb.Master) += totalLenth
				End If
			Next

			For Each kvp As KeyValuePair(Of Lorvolin.FixedDataObjects.FixedTube, Double) In dicLength
				val += kvp.Key.AddCharge(OutdoorUnitDivision.AddChargeIndex) * kvp.Value
			Next
		End If

		Return val
	End Function
#End Region


	''' <summary>系統の追加冷媒量合計</summary>
	Public ReadOnly Property AdditionalRefrigerantAmount() As Double
		Get
			' Both parts are fixed per-unit quantities that are independent of tube length, and
			' both are 0 outside 国内 mode.
			Return AdditionalRefrigerantAmountOfOutdoorUnit + AdditionalRefrigerantAmountOfIceThermalStorageUnit
		End Get
	End Property

	''' <summary>室外機(含む冷媒冷却装置)の追加冷媒量</summary>
	Public ReadOnly Property AdditionalRefrigerantAmountOfOutdoorUnit() As Double
		Get
			Dim val As Double = 0
			' Only 国内 mode with a known division adds anything. Energy types other than PAC and
			' GHP leave the result at 0.
			If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso OutdoorUnitDivision IsNot Nothing Then
				Select Case OutdoorUnitDivision.Type
					Case PpgGlobalModule.EnergyTypes.PAC
						val = 0 'PAC時は0
						'2015.11.04 UX等号1600時追加 GuiědéÆ-072 加算の流用不可の判断はここですること。
						If IsUXEquipment1600 Then
							val = 0 '追加冷媒充填量 × 室外機台数 + 追加冷媒充填量
							For Each ou As OutdoorUnit In _outdoorUnits
								If ou.Master Is Nothing = False Then
									If ou.Master.AdditionalChargeEveryOutdoorUnit > 0 Then
										val += ou.Master.AdditionalChargeEveryOutdoorUnit '追加冷媒充填量 × 室外機台数
									End If
									If ou.Master.AddRefrigerant > 0 Then
										val += ou.Master.AddRefrigerant
									End If
								End If
							Next
						Else
							' Other PAC systems add the same two per-unit values under the same
							' positivity checks.
							For Each ou As OutdoorUnit In _outdoorUnits
								If ou.Master Is Nothing = False Then
									If ou.Master.AdditionalChargeEveryOutdoorUnit > 0 Then
										val += ou.Master.AdditionalChargeEveryOutdoorUnit '追加冷媒充填量 × 室外機台数
									End If
									If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ou.Master.AddRefrigerant > 0 Then
										val += ou.Master.AddRefrigerant
									End If
								End If
							Next
						End If
					' For GHP, the AddRefrigerant of each unit with a master is added without a
					' sign check.
					Case PpgGlobalModule.EnergyTypes.GHP
						For Each ou As OutdoorUnit In _outdoorUnits
							If ou.Master Is Nothing Then
								Continue For
							End If
							val += ou.Master.AddRefrigerant
						Next
				End Select
			End If
			Return val
		End Get
	End Property

	''' <summary>蓄熱槽の追加冷媒量</summary>
	Public ReadOnly Property AdditionalRefrigerantAmountOfIceThermalStorageUnit() As Double
		Get
			' Ice thermal storage units contribute their master's initial refrigerant in 国内 mode
			' only, and units without a master are skipped.
			Dim val As Double = 0
			If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
				For Each itsu As IceThermalStorageUnit In _iceThermalStorageUnits
					If itsu.Master Is Nothing Then
						Continue For
					End If
					val += itsu.Master.InitialRefrigerant
				Next
			End If
			Return val
		End Get
	End Property

End Class
End Namespace

' Draws and maintains the drawing of one refrigerant tubing system on its page, which is reached
' through `_tubingSystem.SdoPage`. It rebuilds branch symbols from where polyline ends meet. It
' merges tubes across removable reducers and picks each tube's size from fixed size tables. It
' creates pressure-adjust valves and cleanless piping kits, and it clears whole families of tubing
' and wiring shapes. It also draws the control-wiring decorations: remote controllers, terminal
' boxes, slash marks, adaptors and group-wire labels. Every method works through the two fields
' set by the constructor. `RemoveReducer` ends by calling the system's drawing to rebuild
' branches, then recomputing connections, then redrawing the information layer, in that order.
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.BaseCollections

Imports Belnedex.DrawingObjects

Namespace DocumentObjects
	''' <summary>
	''' Every method acts on the single tubing system given to the constructor and on that system's
	''' page. Most public members are `Overridable`. Several of them have empty bodies here, so
	''' calling them on an instance of this exact class does nothing.
	''' </summary>
	Public Class TubingSystemDrawing
#Region "Declarations"

		''' <summary>
		''' 配管系統
		''' </summary>
		Protected _tubingSystem As TubingSystem = Nothing
		''' <summary>
		''' 管理コレクション
		''' </summary>
		Protected _root As Root = Nothing

#End Region

#Region "New"

		''' <summary>
		''' コンストラクタ
		''' </summary>
		''' <remarks></remarks>
		Public Sub New(ByVal ts As TubingSystem)

			' `ts` must not be `Nothing`, because the very next step reads `ts.Root`. Both fields
			' are set only here.
			_tubingSystem = ts

			' Cached from the system itself, so `_root` always belongs to the same document as
			' `_tubingSystem`. It supplies the application mode, the image and text managers and
			' the main window used throughout.
			_root = _tubingSystem.Root

		End Sub

#End Region

		''' <summary>
		''' Empty in this class. A call made through this type has no effect.
		''' </summary>
		Public Overridable Sub RefreshModelNumbers()

		End Sub

		''' <summary>
		''' コンプレション吸い上げ、吸い上げ戻し処理
		''' </summary>
		''' <param name="tb"></param>
		''' <param name="isCanSizeUp"></param>
		''' <remarks></remarks>
		Protected Sub ComplsionSizeUp(ByRef tb As Tube, ByVal isCanSizeUp As Boolean)
			Dim beforeGas As Double = Convert.ToDouble(tb.BaseMaster.GasPipeSize)
			' The current size-up index is kept so it can be put back at the end. It is zeroed
			' before `ChangeSizeUpIndex` runs, so that call always sees index 0.
			Dim beforeSizeUpIndex As Integer = tb.SizeUpIndex
			tb.SizeUpIndex = 0
			tb.ChangeSizeUpIndex(False, False)
			' When size-up is allowed, `BaseMaster` becomes the fixed tube that matches the
			' current `Master` gas and liquid sizes, with discharge size 0. Both forced flags are
			' then cleared. When size-up is not allowed, `BaseMaster` is left as it is and both
			' forced flags are set.
			If isCanSizeUp Then
				tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(tb.Master.GasPipeSize), Convert.ToDouble(tb.Master.LiquidPipeSize), 0)
				tb.SizeUpIndex = 0
				tb.IsCompulsionSizeUp = False
				tb.IsCompulsionSizeUp2 = False
			Else
				tb.IsCompulsionSizeUp = True
				tb.IsCompulsionSizeUp2 = True
			End If
			' Restores the saved index unless it was 0. For example, a saved 2 comes back as 2,
			' whichever path ran. A saved 0 keeps the value left above, which is 0 on the allowed
			' path. `IIf` returns `Object`, so the result is converted implicitly to `Integer`.
			tb.SizeUpIndex = IIf(beforeSizeUpIndex = 0, tb.SizeUpIndex, beforeSizeUpIndex)
		End Sub

		''' <summary>
		''' T字分岐菅のイメージを設定する
		''' </summary>
		''' <param name="br"></param>
		''' <remarks></remarks>
		Protected Overridable Sub SetTeesImage(ByVal br As Branch, ByVal orgFlg As Boolean)
			' Bit flags of the directions of every tube leg at the branch are OR-ed into this
			' value. Incoming and outgoing tubes are treated alike, so a T with three legs ends
			' with three bits set.
			Dim lineDirection As PpgGlobalModule.TubeDirectionKeys = PpgGlobalModule.TubeDirectionKeys.None
			Dim relatedShape As SdoPolylineShape = Nothing
			For itb As Integer = 0 To br.InItems.Count - 1
				relatedShape = (CType(br.InItems(itb), Tube)).Shape
				Dim outPoint As SdoPoint
				Dim anotherOutPoint As SdoPoint
				' The end of each tube that touches the branch pin is found. If the pin equals
				' vertex 0, that vertex and vertex 1 are used. Otherwise the last two vertexes are
				' used. Every connected tube shape therefore needs at least two vertexes.
				If br.Shape.Pin.Equals(relatedShape.Vertexes.Item(0)) Then
					outPoint = relatedShape.Vertexes.Item(0)
					anotherOutPoint = relatedShape.Vertexes.Item(1)
				Else
					outPoint = relatedShape.Vertexes.Item(relatedShape.Vertexes.Count - 1)
					anotherOutPoint = relatedShape.Vertexes.Item(relatedShape.Vertexes.Count - 2)
				End If
				lineDirection = lineDirection Or PpgGlobalModule.GetLineDirection(outPoint, outPoint, anotherOutPoint)
			Next
			For otb As Integer = 0 To br.OutItems.Count - 1
				relatedShape = (CType(br.OutItems(otb), Tube)).Shape
				Dim outPoint As SdoPoint
				Dim anotherOutPoint As SdoPoint
				If br.Shape.Pin.Equals(relatedShape.Vertexes.Item(0)) Then
					outPoint = relatedShape.Vertexes.Item(0)
					anotherOutPoint = relatedShape.Vertexes.Item(1)
				Else
					outPoint = relatedShape.Vertexes.Item(relatedShape.Vertexes.Count - 1)
					anotherOutPoint = relatedShape.Vertexes.Item(relatedShape.Vertexes.Count - 2)
				End If
				lineDirection = lineDirection Or PpgGlobalModule.GetLineDirection(outPoint, outPoint, anotherOutPoint)
			Next
			' The image is chosen by the first direction bit that is missing, checked in the order
			' Left, Top, Right. For example, legs Top, Right and Bottom lack Left, giving
			' "tees_right". Legs Left, Right and Bottom lack Top, giving "tees_bottom". Only when
			' Left, Top and Right are all present is "tees_top" used.
			If (lineDirection And PpgGlobalModule.TubeDirectionKeys.Left) = 0 Then
				br.Shape.Image = _root.ImageManager.GetImage("tees_right")
			ElseIf (lineDirection And PpgGlobalModule.TubeDirectionKeys.Top) = 0 Then
				br.Shape.Image = _root.ImageManager.GetImage("tees_bottom")
			ElseIf (lineDirection And PpgGlobalModule.TubeDirectionKeys.Right) = 0 Then
				br.Shape.Image = _root.ImageManager.GetImage("tees_left")
			Else
				br.Shape.Image = _root.ImageManager.GetImage("tees_top")
			End If

		End Sub

		''' <summary>
		''' 分岐菅のイメージを設定する
		''' </summary>
		''' <param name="br"></param>
		''' <remarks></remarks>
		Protected Overridable Sub SetBanchImage(ByVal br As Branch)
			' イメージを設定する
			Dim relatedShape As Tube = Nothing
			' One tube orients the symbol. It is the only outgoing tube when there is exactly one
			' output and that output is a `Tube`; otherwise it is the first incoming tube when
			' that is a `Tube`. With neither, or with a tube that has no shape, the image is left
			' unchanged.
			If (br.OutItems.Count = 1 AndAlso TypeOf br.OutItems(0) Is Tube) Then
				relatedShape = CType(br.OutItems(0), Tube)
			ElseIf (br.InItems.Count > 0 AndAlso TypeOf br.InItems(0) Is Tube) Then
				relatedShape = CType(br.InItems(0), Tube)
			End If
			If (relatedShape IsNot Nothing AndAlso relatedShape.Shape IsNot Nothing) Then
				Dim contactPline As SdoPolylineShape = relatedShape.Shape

				Dim outputPoint As SdoPoint
				Dim second_output As SdoPoint
				' `Identical` picks the tube end lying on the branch pin, as in `SetTeesImage`.
				' Vertex 0 with vertex 1 is used when the tube starts there, otherwise the last
				' two vertexes.
				If br.Shape.Pin.Identical(contactPline.Vertexes.Item(0)) Then
					outputPoint = contactPline.Vertexes.Item(0)
					second_output = contactPline.Vertexes.Item(1)
				Else
					outputPoint = contactPline.Vertexes.Item(contactPline.Vertexes.Count - 1)
					second_output = contactPline.Vertexes.Item(contactPline.Vertexes.Count - 2)
				End If

				' The direction from the pin along the chosen tube selects one of four branch
				' images. Any other direction value, such as a slant, leaves the current image
				' unchanged.
				Select Case PpgGlobalModule.GetLineDirection(br.Shape.Pin, outputPoint, second_output)
					Case PpgGlobalModule.TubeDirectionKeys.Left
						br.Shape.Image = _root.ImageManager.GetImage("branch_left")
					Case PpgGlobalModule.TubeDirectionKeys.Top
						br.Shape.Image = _root.ImageManager.GetImage("branch_top")
					Case PpgGlobalModule.TubeDirectionKeys.Right
						br.Shape.Image = _root.ImageManager.GetImage("branch_right")
					Case PpgGlobalModule.TubeDirectionKeys.Bottom
						br.Shape.Image = _root.ImageManager.GetImage("branch_bottom")
				End Select
			End If
		End Sub

		''' <summary>
		''' 安全しゃ断弁キットのイメージを設定する
		''' </summary>
		''' <param name="ssv"></param>
		''' <remarks></remarks>
		Public Overridable Sub SetSafetyShutoffValveKitImage(ssv As SafetyShutoffValveKit, ByVal isDualFlg As Boolean)
			' イメージを設定する
			Dim relatedShape As Tube = Nothing
			' The tube that orients the valve kit is chosen exactly as in `SetBanchImage`: the
			' single output tube first, else the first input tube.
			If (ssv.OutItems.Count = 1 AndAlso TypeOf ssv.OutItems(0) Is Tube) Then
				relatedShape = CType(ssv.OutItems(0), Tube)
			ElseIf (ssv.InItems.Count > 0 AndAlso TypeOf ssv.InItems(0) Is Tube) Then
				relatedShape = CType(ssv.InItems(0), Tube)
			End If
			If (relatedShape IsNot Nothing AndAlso relatedShape.Shape IsNot Nothing) Then
				Dim contactPline As SdoPolylineShape = relatedShape.Shape

				Dim outputPoint As SdoPoint
				Dim second_output As SdoPoint
				If ssv.Shape.Pin.Identical(contactPline.Vertexes.Item(0)) Then
					outputPoint = contactPline.Vertexes.Item(0)
					second_output = contactPline.Vertexes.Item(1)
				Else
					outputPoint = contactPline.Vertexes.Item(contactPline.Vertexes.Count - 1)
					second_output = contactPline.Vertexes.Item(contactPline.Vertexes.Count - 2)
				End If

				' Left and Right legs select the horizontal images, and Top and Bottom legs select
				' the vertical ones. `isDualFlg` picks the dual variant in either case. The cast
				' requires the kit's shape to be an image shape.
				Select Case PpgGlobalModule.GetLineDirection(ssv.Shape.Pin, outputPoint, second_output)
					Case PpgGlobalModule.TubeDirectionKeys.Left, PpgGlobalModule.TubeDirectionKeys.Right
						If isDualFlg = True Then
							CType(ssv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit_dual_Horizontal")
						Else
							CType(ssv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit_Horizontal")
						End If

					Case PpgGlobalModule.TubeDirectionKeys.Top, PpgGlobalModule.TubeDirectionKeys.Bottom
						If isDualFlg = True Then
							CType(ssv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit_dual")
						Else
							CType(ssv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit")
						End If

				End Select
			End If

		End Sub

		''' <summary>
		''' The result depends on the application mode. In domestic mode it starts as `Nothing`, so
		''' `Nothing` is returned when no row matches. In overseas mode it starts from `hj.Master`,
		''' so that master is returned unchanged when no row qualifies. Any other mode returns
		''' `Nothing`.
		''' </summary>
		Public Overridable Function SetHeaderSize(hj As HeaderJoint) As FixedHeaderJoint
			Dim headerMaster As FixedHeaderJoint = Nothing

			Select Case _root.ApplicationMode
				Case Root.ApplicationModeKeys.国内
					' In domestic mode the header's first incoming tube gives the sizes to match.
					' Without such a tube, or when that tube has no `Master`, nothing is searched.
					If (hj.InItems.Count > 0 AndAlso TypeOf hj.InItems(0) Is Tube) Then
						Dim tb As Tube = CType(hj.InItems(0), Tube)
						If tb.Master IsNot Nothing Then
							For Each hjm As FixedHeaderJoint In FixedDatas.HeaderJoints
								' Rows are scanned in collection order and the first qualifying
								' row wins. A row qualifies when its group is the division's
								' header-branch group, its type filter passes, and both pipe sizes
								' fall inside its ranges.
								If hjm.GroupID = _tubingSystem.OutdoorUnitDivision.HeaderBranchGroupKey Then
									' The tube-type check applies only when the division ID is one
									' of the two listed values. Every other division accepts a row
									' of any tube type.
									If (_tubingSystem.OutdoorUnitDivisionID <> 10038 AndAlso _tubingSystem.OutdoorUnitDivisionID <> 15027) OrElse tb.Type = hjm.TubeTypeBitFlg Then
										' All four bounds are inclusive. For example, a tube of
										' gas 15.88 and liquid 9.52 matches a row spanning gas
										' 12.7 to 19.05 and liquid 6.35 to 9.52.
										If Convert.ToDouble(tb.Master.GasPipeSize) >= hjm.MinGas And Convert.ToDouble(tb.Master.GasPipeSize) <= hjm.MaxGas And Convert.ToDouble(tb.Master.LiquidPipeSize) >= hjm.MinLiquid And Convert.ToDouble(tb.Master.LiquidPipeSize) <= hjm.MaxLiquid Then
											headerMaster = hjm
											Exit For
										End If
									End If
								End If
							Next

						End If
					End If
				Case Root.ApplicationModeKeys.海外版
					' In overseas mode the capacity of the indoor units downstream of the header
					' decides the choice instead of pipe sizes.
					Dim BottomCapa As Double = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(hj, False, Nothing)
					headerMaster = hj.Master

					For Each hjm As FixedHeaderJoint In FixedDatas.HeaderJoints
						' The first row of the division's group whose `Capacity` is at least that
						' sum wins. For example, a sum of 28 with rows of 22, 33 and 45 in that
						' order picks 33. Collection order therefore decides between several
						' qualifying rows.
						If hjm.GroupID = _tubingSystem.OutdoorUnitDivision.HeaderBranchGroupKey AndAlso BottomCapa <= hjm.Capacity Then
							headerMaster = hjm
							Exit For
						End If
					Next
			End Select
			Return headerMaster

		End Function

		''' <summary>
		''' 圧力調整弁の自動作成
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub AutoCreateRAPValve()
			' Valves are placed only when the system has an outdoor division, the typical outdoor
			' unit's division does not turn off automatic placement, and the division is not
			' 3-way. The typical outdoor unit and its `MasterDivision` must exist when a division
			' is set.
			If (_tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnits.Typical.MasterDivision.RAPValveNotAutoFlg = False AndAlso _tubingSystem.OutdoorUnitDivision.Is3way = False) Then

				' 圧力調整弁の自動作成
				For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
					If iu.Master IsNot Nothing Then
						' 継続処理
						Dim rapValveModelKey As Integer = 0
						' モデル設定
						If _tubingSystem.OutdoorUnitDivision.AttachedRAPValveIndex = 0 Then
							rapValveModelKey = iu.Master.RAPValveKey1
						Else
							rapValveModelKey = iu.Master.RAPValveKey2
						End If

						Select Case _root.ApplicationMode
							Case Root.ApplicationModeKeys.国内
								' For the two hybrid outdoor groups in domestic mode, four indoor
								' division keys override the valve key with 7 or 6. Every other
								' indoor division keeps the key chosen above.
								Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
									Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
										If (iu.Master.DivisionKey = 10173 OrElse iu.Master.DivisionKey = 10175) Then
											' AC100V形
											rapValveModelKey = 7
										ElseIf (iu.Master.DivisionKey = 10174 OrElse iu.Master.DivisionKey = 10172) Then
											' AC200V
											rapValveModelKey = 6
										End If
								End Select

						End Select

						' RAPValve設定
						If (rapValveModelKey > 0 AndAlso FixedDatas.RAPValves.Contains(rapValveModelKey) AndAlso iu.InItems.Count = 1 AndAlso TypeOf iu.InItems(0) Is Tube) Then
							' This point is reached only when the key is positive and present in
							' the fixed valve data, and the indoor unit has exactly one input,
							' which is a `Tube`.
							Dim tb As Tube = CType(iu.InItems(0), Tube)
							' The tube must itself have exactly one input, and that input must not
							' be an outdoor unit. A tube running straight from an outdoor unit
							' therefore never gets the valve.
							If (tb.InItems.Count = 1 AndAlso Not (TypeOf tb.InItems(0) Is OutdoorUnit)) Then
								tb.RAPValveConnected = True
								tb.RAPValveMaster = FixedDatas.RAPValves.Item(rapValveModelKey)
								' The position index marks a segment. It is 0 when the tube starts
								' at the indoor unit's pin, otherwise `Count - 2`, the last
								' segment. For example, a four-vertex tube ending at the unit gets
								' 2.
								If tb.Shape.Vertexes.Item(0).Equals(iu.Shape.Pin) Then
									tb.RAPValvePosIndex = 0
								Else
									tb.RAPValvePosIndex = tb.Shape.Vertexes.Count - 2
								End If
							End If
						End If
					End If
				Next

			End If
		End Sub

		''' <summary>
		''' 洗浄レス配管キットの自動作成
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub AutoCreateCleanlessPipingKit()

			' When this flag is true, the system has no outdoor division. Old kits are still
			' removed below, but no new kit is created.
			Dim trj10Flag As Boolean = False

			' 室外機区分が無い場合は作成しない
			If (_tubingSystem.OutdoorUnitDivision Is Nothing) Then
				trj10Flag = True
			End If

			' Delete The Old Parts.
			For Each cpk As CleanlessPipingKit In _tubingSystem.CleanlessPipingKits
				' The parent link is cleared before the shape is removed from the page. Kits whose
				' shape is `Nothing`, or whose shape is no longer on the page, are only dropped
				' from the collection.
				If Not cpk.Shape Is Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(cpk.Shape.Key) Then
					_tubingSystem.SdoPage.Shapes.Item(cpk.Shape.Key).ParentShapeKey = 0
					_tubingSystem.SdoPage.Shapes.Remove(cpk.Shape.Key, False)
				End If
			Next
			' Every call therefore rebuilds the kits from scratch. Running it twice leaves one kit
			' per qualifying outdoor unit, not two.
			_tubingSystem.CleanlessPipingKits.Clear()

			If Not trj10Flag Then
				Dim ni As Integer = 0

				For Each tp As OutdoorUnit In _tubingSystem.OutdoorUnits
					' Create Cleanless Piping Kit.
					Dim model As String = tp.Master.CleanlessPipingKit
					' An outdoor master with an empty kit model gets no kit.
					If (model <> "") Then
						' When `IsNaizo` is true for the model, the kit gets its own 20 by 20
						' image. The image is pinned centre-bottom at the unit's pin X and 5 units
						' past the unit's left-bottom Y. Its size and position are locked, and it
						' is parented to the outdoor unit's shape. Otherwise the kit is kept as an
						' object with no shape.
						If FixedDatas.CleanlessPipingKits.IsNaizo(model) Then
							' In the Shape
							' Create: Shape.
							Dim cpk As CleanlessPipingKit = Nothing
							cpk = _tubingSystem.CleanlessPipingKits.Add

							cpk.OutdoorUnitKey = tp.Key
							' The master is looked up by the same model string that passed the
							' test above.
							cpk.Master = FixedDatas.CleanlessPipingKits.FindModelName(tp.Master.CleanlessPipingKit)

							Dim p As New SdoPoint(tp.Shape.Pin.X, tp.Shape.GetLeftBottomPoint.Y + 5)

							Dim shp As SdoImageShape = _tubingSystem.SdoPage.Shapes.AddImage(p, _root.ImageManager.GetImage("cleanless_pipingkit"), PpgGlobalModule.ReservedLayerKeys.MainHeaderBranch)
							shp.PinType = SdoShapePinTypes.CenterBottom
							shp.Width = 20
							shp.Height = 20
							shp.SizeLocked = True

							cpk.Shape = shp
							shp.Tag = cpk
							shp.MoveLocked = True

							shp.ParentShapeKey = tp.Shape.Key
							shp.ParentAsync = True

							tp.Shape.Refresh()
							shp.Refresh()

						Else
							' Not In the Shape
							' Create: Object.
							Dim cpk As CleanlessPipingKit = _tubingSystem.CleanlessPipingKits.Add

							cpk.ObjectType = PpgGlobalModule.ObjectTypeKeys.洗浄レス配管キット
							cpk.OutdoorUnitKey = tp.Key
							cpk.Master = FixedDatas.CleanlessPipingKits.FindModelName(tp.Master.CleanlessPipingKit)

						End If
					End If

				Next
			End If


		End Sub

		''' <summary>
		''' 合計配管長があるかどうかを返す
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overridable ReadOnly Property IsValidTubingLength() As Boolean
			Get
				' The result is true as soon as one tube has a positive length. An empty tube
				' collection, or tubes whose lengths are all zero or negative, gives `False`.
				Dim retv As Boolean = False
				For Each tb As Tube In _tubingSystem.Tubes
					If tb.Length > 0 Then
						retv = True
						Exit For
					End If
				Next
				Return retv
			End Get
		End Property

		''' <summary>
		''' 引数のチューブに右チューブの情報を適応し、右チューブをコレクションから削除する
		''' </summary>
		''' <param name="fTube"></param>
		''' <param name="rTube"></param>
		''' <remarks></remarks>
		Public Overridable Sub RemoveReducer(ByRef fTube As Tube, ByVal rTube As Tube)
			' The merge happens only when `fTube`'s first output is a reducer and `rTube` is still
			' in the tube collection. Otherwise the call does nothing. `rTube` is the tube merged
			' in, not whatever the reducer's output happens to be.
			If (fTube.OutItems.Count > 0 AndAlso PpgGlobalModule.GetObjectType(fTube.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.レデューサー AndAlso _tubingSystem.Tubes.Contains(rTube.Key)) Then
				If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
					' In domestic mode all of `rTube`'s size labels are removed first, including
					' the gas, liquid and discharge labels.
					ClearPipeSizeTexts(rTube)
				End If
				Dim rd As Reducer = CType(fTube.OutItems(0), Reducer)
				If rd.OutItems.Count > 0 And TypeOf rd.OutItems(0) Is Tube Then
					Dim nextTubeAs As Tube = rTube
					' The merged length is the sum of both tubes. For example, 3.5 plus 2.0 gives
					' 5.5. It is assigned only after the vertex merge and the size-up reset.
					Dim tubeLength As Double = fTube.Length + nextTubeAs.Length

					' nextBranchのcontactPlineのpin point から fBranchのcontactPiglineに頂点コレクションをコピーする。
					' 但し、統合相手のfirst tubeに統合後に使用されない点が無ければ、統合元のポイントは無視する
					Dim fromStartIndex As Integer = 1
					' The copy direction depends on which end of `rTube` sits on the reducer pin.
					' If vertex 0 is there, indexes 1 to `Count - 1` are copied forward, skipping
					' the shared pin. Otherwise `Count - 2` down to 0 are copied. For example, a
					' four-vertex tube ending at the reducer copies 2, 1, 0.
					Dim fromLastIndex As Integer = nextTubeAs.Shape.Vertexes.Count - 1
					Dim fromStep As Integer = 1
					With nextTubeAs.Shape.Vertexes.Item(0)
						If .Identical(rd.Shape.Pin) Then
						Else
							fromStartIndex = nextTubeAs.Shape.Vertexes.Count - 2
							fromLastIndex = 0
							fromStep = -1
						End If
					End With
					For index As Integer = fromStartIndex To fromLastIndex Step fromStep
						' The side that receives each vertex is decided on every pass. It depends
						' on whether `fTube`'s current vertex 0 is identical to the reducer pin:
						' if so the vertex is inserted before vertex 0, otherwise it is appended
						' after the last vertex.
						With fTube.Shape.Vertexes.Item(0)
							If .Identical(rd.Shape.Pin) Then
								fTube.Shape.Vertexes.Insert(0, nextTubeAs.Shape.Vertexes.Item(index))
							Else
								fTube.Shape.Vertexes.Add(nextTubeAs.Shape.Vertexes.Item(index))
							End If
						End With
					Next
					fTube.Shape.Refresh()
					' The size-up index is reset and a new `AutoSizeUp` on the same root clears
					' the tube's special size-up flags. The merged tube then starts unsized-up.
					fTube.SizeUpIndex = 0
					Dim sizeUp As AutoSizeUp = New AutoSizeUp(_root)
					sizeUp.ResetTubeSizeupSpecialFlag(fTube)
					fTube.Length = tubeLength


					' `fTube` is relinked straight to what followed `rTube`, so `rTube` must have
					' at least one output.
					fTube.OutItems.Clear()
					fTube.OutItems.Add(nextTubeAs.OutItems(0))

					' The reducer's shape and object are removed, then `rTube`'s shape, its size
					' label shape and comment, and finally the tube itself. The drawing and the
					' collections then no longer hold either part.
					_tubingSystem.SdoPage.Shapes.Remove(rd.Shape, True)
					_tubingSystem.Reducers.Remove(rd)
					_tubingSystem.SdoPage.Shapes.Remove(nextTubeAs.Shape, True)
					If nextTubeAs.SizeText IsNot Nothing Then
						If _tubingSystem.SdoPage.Shapes.Contains(nextTubeAs.SizeText.Shape) Then
							_tubingSystem.SdoPage.Shapes.Remove(nextTubeAs.SizeText.Shape, True)
						End If
						_tubingSystem.Comments.Remove(nextTubeAs.SizeText)
					End If
					_tubingSystem.Tubes.Remove(nextTubeAs)

					Dim shp As SdoShape = fTube.Shape

					' A cleanup pass drops duplicate consecutive vertexes and middle vertexes of
					' straight runs. A VB `For` reads its upper bound once, so the `index <= Count
					' - 1` test guards against vertexes removed during the loop. Each removal
					' marks the owning tube's size text for reset.
					For index As Integer = 1 To shp.Vertexes.Count - 1
						If (index <= shp.Vertexes.Count - 1) AndAlso (shp.Vertexes.Item(index).Equals(shp.Vertexes.Item(index - 1))) Then
							' 前の頂点と同じ点なら削除
							shp.Vertexes.Remove(index)
							shp.Refresh()
							If TypeOf shp.Tag Is Tube Then
								CType(shp.Tag, Tube).SizeTextResetFlg = True
							End If

						Else
							' A middle vertex needs a vertex after it, so the pass stops when
							' `index` is the last vertex.
							If index + 1 > shp.Vertexes.Count - 1 Then
								Exit For
							End If
							' A vertex is collinear when it shares X with both neighbours or
							' shares Y with both. For example, (0,0), (0,50), (0,100) loses
							' (0,50).
							If (((shp.Vertexes.Item(index - 1).X = shp.Vertexes.Item(index).X And shp.Vertexes.Item(index).X = shp.Vertexes.Item(index + 1).X) Or (shp.Vertexes.Item(index - 1).Y = shp.Vertexes.Item(index).Y And shp.Vertexes.Item(index).Y = shp.Vertexes.Item(index + 1).Y))) Then
								' 一直線上の頂点なら削除
								shp.Vertexes.Remove(index)
								shp.Refresh()
								If TypeOf shp.Tag Is Tube Then
									CType(shp.Tag, Tube).SizeTextResetFlg = True
								End If

							Else
								index += 1
							End If
						End If
					Next index

					' Branches are rebuilt from the new geometry before connections are
					' recomputed, so the connection pass sees the current branch objects. The
					' information layer is redrawn last.
					_tubingSystem.Drawing.RefreshBranch()
					_tubingSystem.Connection.RefreshConnections()
					_tubingSystem.Drawing.RefreshInformationLayer()
				End If
			End If
		End Sub

		''' <summary>
		''' リデューサーの自動設置
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overridable Function ResetReducer() As Boolean
			' `retv` is never changed, so the function always returns `False`.
			Dim retv As Boolean = False
			Dim chgRDFlg As Boolean = False

			' Only the listed outdoor groups, per mode, allow reducer removal.
			' `OutdoorUnitDivision` must be set, because its `GroupKey` is read without a check.
			If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
				Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
					Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱 _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ
						chgRDFlg = True
					Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN形スーパーマルチ _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BS形スーパーWマルチ高効率 _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用 _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用 _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用 _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
						chgRDFlg = True
				End Select
			ElseIf (_root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
				Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
					Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP _
								, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3
						chgRDFlg = True
				End Select
			End If

			If chgRDFlg Then
				If _tubingSystem.MainTube IsNot Nothing Then
					' A reducer directly after the main tube is merged in place, using the same
					' vertex-copy steps as `RemoveReducer`. Unlike that method, this path does not
					' reset the special size-up flags, and it does not refresh branches,
					' connections or the information layer afterwards.
					If _tubingSystem.MainTube.OutItems.Count > 0 AndAlso TypeOf _tubingSystem.MainTube.OutItems(0) Is Reducer Then
						' 1:1のリデューサー
						Dim rd As Reducer = CType(_tubingSystem.MainTube.OutItems(0), Reducer)

						If rd.OutItems.Count > 0 And TypeOf rd.OutItems(0) Is Tube Then
							Dim nextTubeAs As Tube = CType(rd.OutItems(0), Tube)
							' The combined length is the main tube's length plus the next tube's,
							' computed before either is changed.
							Dim tubeLength As Double = _tubingSystem.MainTube.Length + nextTubeAs.Length

							' nextBranchのcontactPlineのpin point から fBranchのcontactPiglineに頂点コレクションをコピーする。
							' 但し、統合相手のfirst tubeに統合後に使用されない点が無ければ、統合元のポイントは無視する
							Dim fromStartIndex As Integer = 1
							' The direction rule is the same as in `RemoveReducer`. The pin vertex
							' of the next tube is skipped, and the copy runs backwards when that
							' tube ends at the reducer.
							Dim fromLastIndex As Integer = nextTubeAs.Shape.Vertexes.Count - 1
							Dim fromStep As Integer = 1
							With nextTubeAs.Shape.Vertexes.Item(0)
								If .Identical(rd.Shape.Pin) Then
								Else
									fromStartIndex = nextTubeAs.Shape.Vertexes.Count - 2
									fromLastIndex = 0
									fromStep = -1
								End If
							End With
							For index As Integer = fromStartIndex To fromLastIndex Step fromStep
								With _tubingSystem.MainTube.Shape.Vertexes.Item(0)
									If .Identical(rd.Shape.Pin) Then
										_tubingSystem.MainTube.Shape.Vertexes.Insert(0, nextTubeAs.Shape.Vertexes.Item(index))
									Else
										_tubingSystem.MainTube.Shape.Vertexes.Add(nextTubeAs.Shape.Vertexes.Item(index))
									End If
								End With
							Next
							_tubingSystem.MainTube.Shape.Refresh()
							_tubingSystem.MainTube.SizeUpIndex = 0
							_tubingSystem.MainTube.Length = tubeLength

							' The main tube now leads straight to what followed the reducer, so
							' the next tube needs at least one output.
							_tubingSystem.MainTube.OutItems.Clear()
							_tubingSystem.MainTube.OutItems.Add(nextTubeAs.OutItems(0))

							_tubingSystem.SdoPage.Shapes.Remove(rd.Shape, True)
							_tubingSystem.Reducers.Remove(rd)
							_tubingSystem.SdoPage.Shapes.Remove(nextTubeAs.Shape, True)
							If nextTubeAs.SizeText IsNot Nothing Then
								' Called only when a size label exists. It also clears the gas,
								' liquid and discharge labels of the removed tube.
								ClearPipeSizeTexts(nextTubeAs)
							End If
							_tubingSystem.Tubes.Remove(nextTubeAs)
						End If

					ElseIf _tubingSystem.MainTube.OutItems.Count > 0 AndAlso TypeOf _tubingSystem.MainTube.OutItems(0) Is Branch Then
						' When the main tube feeds a branch, matching pairs are first collected
						' and only then merged. `RemoveReducer` removes tubes from
						' `_tubingSystem.Tubes`, which cannot change while it is being enumerated.
						Dim reduceTubes As New List(Of Tube())
						For Each tb As Tube In _tubingSystem.Tubes
							' A candidate is any tube other than the main tube that has the same
							' `BaseMaster` as the main tube and exactly one output, which must be
							' a reducer.
							If (tb IsNot _tubingSystem.MainTube AndAlso tb.BaseMaster IsNot Nothing AndAlso tb.BaseMaster.Equals(_tubingSystem.MainTube.BaseMaster) AndAlso tb.OutItems.Count = 1 AndAlso TypeOf tb.OutItems(0) Is Reducer) Then
								Dim rd As Reducer = CType(tb.OutItems(0), Reducer)
								If rd.OutItems.Count > 0 AndAlso TypeOf rd.OutItems(0) Is Tube Then
									''リデューサ重複を避けるため、チェックついでにTubeを複数保存
									reduceTubes.Add(New Tube() {tb, CType(rd.OutItems(0), Tube)})
								End If
							End If
						Next
						''リデューサー除去を共通関数化(メインチューブでないもの)し順次実施
						For Each tbs As Tube() In reduceTubes
							' Each call re-checks its own preconditions. A pair whose second tube
							' was already removed by an earlier merge fails the `Contains` test
							' and is skipped.
							RemoveReducer(tbs(0), tbs(1))
						Next
					End If
				End If
			End If

			Return retv
		End Function

		''' <summary>
		''' 分岐チューブの置き換えをチェック、対象分岐チューブ削除＆strBaseObjに再生成
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub RefreshBranch()
			Dim br As Belnedex.DrawingObjects.SdoImageShape
			' Every new branch starts with the "branch_top" image. No orientation is computed in
			' this method.
			Dim imgBr As Drawing.Image = _root.ImageManager.GetImage("branch_top")

			Dim branchDropedFlg As Boolean = False

			Dim alreadySeted As New List(Of SdoPoint)

			' Flags are recorded by position. They are restored below only if the rebuilt branch
			' count equals the old count, and they are matched by index, not by location.
			Dim useTeesImages As New List(Of Boolean)

			' Comments are keyed by the old branch's pin, so a comment can move to a new branch
			' built at the same point.
			Dim comments As New Dictionary(Of SdoPoint, Comment)
			For Each oldBranch As Branch In _tubingSystem.Branches
				If _root.RenewalSupported Then
					' Tee無しフラグを記録しておく
					useTeesImages.Add(oldBranch.UseTeesImage)
				End If
				' 移動対象コメントを確保
				For Each cmt As Comment In _tubingSystem.Comments
					' Only the first comment owned by each branch is kept. A later branch with an
					' identical pin adds nothing, because the key already exists.
					If cmt.OwnerObject Is oldBranch AndAlso Not comments.ContainsKey(oldBranch.Shape.Pin) Then
						comments.Add(oldBranch.Shape.Pin, cmt)
						Exit For
					End If
				Next

				' 図面から削除
				If (oldBranch.Shape IsNot Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(oldBranch.Shape.Key)) Then
					_tubingSystem.SdoPage.Shapes.Remove(oldBranch.Shape.Key, False)
				End If
			Next
			' After this point no branch objects exist until the scan below creates them again.
			_tubingSystem.Branches.Clear()

			' Each pass adds at most one branch and then restarts the full scan, because shapes
			' cannot be added to `Shapes` while it is being enumerated. The loop stops after a
			' pass that adds none.
			Do
				branchDropedFlg = False
				For Each shp As SdoShape In _tubingSystem.SdoPage.Shapes
					' Only orthogonal polylines on the refrigerant tubing layer that have vertexes
					' take part. Both ends of each one are tested in turn.
					If (shp.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso shp.ShapeType = SdoShapeTypes.直角ポリライン AndAlso shp.Vertexes.Count > 0) Then
						' ポリライン
						For index As Integer = 0 To 1
							' The count starts at 1 for `shp` itself. Every other tubing polyline
							' with an end identical to `v_point` adds one.
							Dim v_count As Integer = 1
							Dim v_point As SdoPoint = IIf(index = 0, shp.Vertexes.Item(0), shp.Vertexes.Item(shp.Vertexes.Count - 1))
							For Each s As SdoShape In _tubingSystem.SdoPage.Shapes
								If (s.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso s.ShapeType = SdoShapeTypes.直角ポリライン AndAlso (Not s Is shp) AndAlso s.Vertexes.Count > 0) Then
									Dim checkPt As SdoPoint() = New SdoPoint(1) {}
									If (v_point.Identical(s.Vertexes.Item(0))) Then
										v_count += 1
										checkPt(0) = s.Vertexes.Item(0)
										checkPt(1) = s.Vertexes.Item(1)
									ElseIf (v_point.Identical(s.Vertexes.Item(s.Vertexes.Count - 1))) Then
										v_count += 1
										checkPt(0) = s.Vertexes.Item(s.Vertexes.Count - 1)
										checkPt(1) = s.Vertexes.Item(s.Vertexes.Count - 2)
									End If

								End If
							Next
							' Exactly three meeting ends form a T. Two ends (a plain joint) or
							' four or more are left alone.
							If v_count = 3 Then
								' それぞれのシェイプの向きにチューブが有り(三本の分岐菅がTの字に配置)、それをTに作り変える
								Dim sh As SdoShape = _tubingSystem.SdoPage.Shapes.Search(v_point)
								While (Not sh Is Nothing)
									If sh.ShapeType = SdoShapeTypes.イメージ Then
										Exit While
									End If
									sh = _tubingSystem.SdoPage.Shapes.Search(v_point, sh)
								End While

								If sh Is Nothing Then
									' Branchを生成する
									If Not alreadySeted.Contains(v_point) Then
										alreadySeted.Add(v_point)
										' The shape is created on layer -1 and then moved to the
										' branch layer. It is a 15 by 15 image with a locked size,
										' pinned at its centre.
										br = _tubingSystem.SdoPage.Shapes.AddImage(v_point, imgBr, -1)
										br.LayerKey = ReservedLayerKeys.Branch
										br.PinType = SdoShapePinTypes.CenterMiddle
										br.Width = 15
										br.Height = 15
										br.SizeLocked = True
										br.Refresh()

										' 分岐菅ｸﾗｽの生成
										Dim newBranch As Branch = _tubingSystem.Branches.Add
										br.Tag = newBranch
										newBranch.Shape = br
										' Setting the flag and leaving the end loop makes the
										' outer loop exit too, so the scan restarts with the new
										' branch on the page.
										branchDropedFlg = True

										' Comment
										If comments.ContainsKey(v_point) Then
											' The old comment is handed to the new branch and
											' removed from the dictionary, so it is not deleted
											' below.
											comments.Item(v_point).OwnerObject = newBranch
											comments.Remove(v_point)
										End If

										Exit For
									End If
								End If
							End If
						Next
						If branchDropedFlg Then
							Exit For
						End If
					End If
				Next
			Loop While branchDropedFlg

			' オーナーが無いコメントは削除
			For Each cmt As Comment In comments.Values
				' Comments still in the dictionary had no branch rebuilt at their point. Their
				' shapes and objects are deleted.
				If _tubingSystem.SdoPage.Shapes.Contains(cmt.Shape.Key) Then
					_tubingSystem.SdoPage.Shapes.Remove(cmt.Shape.Key, False)
				End If
				_tubingSystem.Comments.Remove(cmt)
			Next

			' TeesImage情報設定
			If _root.RenewalSupported AndAlso useTeesImages.Count = _tubingSystem.Branches.Count Then
				Dim i As Integer = 0
				For Each brItem As Branch In _tubingSystem.Branches
					brItem.UseTeesImage = useTeesImages(i)
					i += 1
				Next
			End If

		End Sub

		''' <summary>
		''' Tubing Accessories を生成する
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub GenerateTubingAccessories()

		End Sub

		''' <summary>
		''' 操作配線の補正
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub RefreshControlWire()
			Dim refreshedFlg As Boolean = False
			Dim w8_shp As SdoShape = Nothing
			Dim e8_shp As SdoShape = Nothing
			Dim n8_shp As SdoShape = Nothing
			Dim s8_shp As SdoShape = Nothing
			Dim v_point As SdoPoint

			Do
				refreshedFlg = False

				For Each shp As SdoShape In _tubingSystem.SdoPage.Shapes
					' Only orthogonal control-wire polylines with at least two vertexes are
					' examined. Both of their ends are tested in turn.
					If (shp.LayerKey = ReservedLayerKeys.ControlWire AndAlso shp.ShapeType = SdoShapeTypes.直角ポリライン AndAlso shp.Vertexes.Count >= 2) Then
						Dim i As Integer = 0
						Do
							Dim v_count As Integer = 1
							' `v_point` is the tested end and `v_next_point` is its neighbour.
							' Their relation gives the direction of `shp`'s own leg. The leg is
							' north when the neighbour has smaller Y, south for larger Y, east for
							' larger X and west for smaller X.
							v_point = IIf(i = 0, shp.Vertexes.Item(0), shp.Vertexes.Item(shp.Vertexes.Count - 1))
							Dim v_next_point As SdoPoint = IIf(i = 0, shp.Vertexes.Item(1), shp.Vertexes.Item(shp.Vertexes.Count - 2))
							' The four leg slots are cleared for each end, so only wires touching
							' the current `v_point` fill them.
							w8_shp = Nothing
							n8_shp = Nothing
							e8_shp = Nothing
							s8_shp = Nothing

							' linked_plineの設定
							If v_point.X = v_next_point.X Then
								' 垂直
								If v_point.Y > v_next_point.Y Then
									' 上向きなのでN8_Lp
									n8_shp = shp
								ElseIf v_point.Y < v_next_point.Y Then
									' 下向きなのでS8_lp
									s8_shp = shp
								End If
							Else
								If v_point.X < v_next_point.X Then
									' 右向きなの E8_lp
									e8_shp = shp
								ElseIf v_point.X > v_next_point.X Then
									' 左向きなので W8_lp
									w8_shp = shp
								End If
							End If

							For Each s As SdoShape In _tubingSystem.SdoPage.Shapes
								If (s.LayerKey = ReservedLayerKeys.ControlWire AndAlso s.ShapeType = SdoShapeTypes.直角ポリライン AndAlso (s Is shp = False)) Then
									Dim chkPt(1) As SdoPoint
									If (v_point.Identical(s.Vertexes.Item(0))) Then
										v_count += 1
										chkPt(0) = s.Vertexes.Item(0)
										chkPt(1) = s.Vertexes.Item(1)
									ElseIf (v_point.Identical(s.Vertexes.Item(s.Vertexes.Count - 1))) Then
										v_count += 1
										chkPt(0) = s.Vertexes.Item(s.Vertexes.Count - 1)
										chkPt(1) = s.Vertexes.Item(s.Vertexes.Count - 2)
									End If
									' Only a wire with an end at v_point sets chkPt. For any other both stay (0,0) and set no leg.
									If (v_point.Identical(chkPt(0))) Then
										' Other wires are classified with the same direction rule,
										' using their end at `v_point` and the next vertex along
										' them.
										If chkPt(0).Y = chkPt(1).Y Then
											If (chkPt(1).X > v_point.X) Then
												e8_shp = s
											ElseIf (chkPt(1).X < v_point.X) Then
												w8_shp = s
											End If
										ElseIf (chkPt(0).X = chkPt(1).X) Then
											If (chkPt(1).Y < v_point.Y) Then
												n8_shp = s
											ElseIf (chkPt(1).Y > v_point.Y) Then
												s8_shp = s
											End If
										End If
									End If
								End If
							Next
							If v_count = 3 Then
								' それぞれのシェイプの向きにチューブが有り(三本の分岐菅がTの字に配置)

								If (Not w8_shp Is Nothing And Not e8_shp Is Nothing And Not n8_shp Is Nothing) Then
									' T字
									Dim N8_fp As New SdoPoint
									' `N8_fp` is the far end of the north leg, the end away from
									' the junction.
									If (v_point.Identical(n8_shp.Vertexes.Item(0))) Then
										N8_fp = n8_shp.Vertexes.Item(n8_shp.Vertexes.Count - 1)
									Else
										N8_fp = n8_shp.Vertexes.Item(0)
									End If

									' A unit image at that far end is looked for first. If none is
									' found, a controller image is looked for instead.
									Dim cmu As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, _
											N8_fp, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)

									If cmu Is Nothing Then
										cmu = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, _
												N8_fp, PpgGlobalModule.ReservedLayerKeys.Controllers, SdoShapeTypes.イメージ, Nothing)
									End If

									If Not cmu Is Nothing Then
										' Wires are rearranged only when the unit found lies
										' within 100 of the junction.
										If SdoTools.GetPointDistance(v_point, cmu.Pin) <= 100 Then
											If (v_point.Identical(n8_shp.Vertexes.Item(0))) Then
												N8_fp = n8_shp.Vertexes.Item(n8_shp.Vertexes.Count - 1)
											ElseIf (v_point.Identical(n8_shp.Vertexes.Item(n8_shp.Vertexes.Count - 1))) Then
												N8_fp = n8_shp.Vertexes.Item(0)
											End If

											' The east leg's junction end moves 30 toward larger
											' X, and the far end of the north leg is joined to it.
											' For example, a junction at (100,200) becomes
											' (130,200), with `N8_fp` added beyond it. The west
											' and north legs are then combined into one polyline.
											If (v_point.Identical(e8_shp.Vertexes.Item(0))) Then
												e8_shp.Vertexes.Item(0).X += 30
												e8_shp.Vertexes.Insert(0, N8_fp)
											ElseIf (v_point.Identical(e8_shp.Vertexes.Item(e8_shp.Vertexes.Count - 1))) Then
												e8_shp.Vertexes.Item(e8_shp.Vertexes.Count - 1).X += 30
												e8_shp.Vertexes.Add(N8_fp)
											End If
											e8_shp.Refresh()

											_root.MainWindow.SdoWrapper.CombineSdoPolyline(_tubingSystem.SdoPage.Shapes, w8_shp, n8_shp, _tubingSystem.SdoPage.UndoBuffers.ActiveItem, False)
											' The page's shapes changed, so the whole scan starts
											' again.
											refreshedFlg = True
										End If
									End If
								ElseIf (Not w8_shp Is Nothing And Not e8_shp Is Nothing And Not s8_shp Is Nothing) Then
									' This case mirrors the one above, with the south leg in place
									' of the north leg. The east leg is moved 30 and joined to the
									' far end of the south leg.
									Dim S8_fp As New SdoPoint
									If (v_point.Identical(s8_shp.Vertexes.Item(0))) Then
										S8_fp = s8_shp.Vertexes.Item(s8_shp.Vertexes.Count - 1)
									Else
										S8_fp = s8_shp.Vertexes.Item(0)
									End If

									Dim cmu As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, _
											S8_fp, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)

									If cmu Is Nothing Then
										cmu = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, _
												S8_fp, PpgGlobalModule.ReservedLayerKeys.Controllers, SdoShapeTypes.イメージ, Nothing)
									End If

									If Not cmu Is Nothing Then
										If SdoTools.GetPointDistance(v_point, cmu.Pin) <= 100 Then
											If (v_point.Identical(s8_shp.Vertexes.Item(0))) Then
												S8_fp = s8_shp.Vertexes.Item(s8_shp.Vertexes.Count - 1)
											ElseIf (v_point.Identical(s8_shp.Vertexes.Item(s8_shp.Vertexes.Count - 1))) Then
												S8_fp = s8_shp.Vertexes.Item(0)
											End If

											If (v_point.Identical(e8_shp.Vertexes.Item(0))) Then
												e8_shp.Vertexes.Item(0).X += 30
												e8_shp.Vertexes.Insert(0, S8_fp)
											ElseIf (v_point.Identical(e8_shp.Vertexes.Item(e8_shp.Vertexes.Count - 1))) Then
												e8_shp.Vertexes.Item(e8_shp.Vertexes.Count - 1).X += 30
												e8_shp.Vertexes.Add(S8_fp)
											End If
											e8_shp.Refresh()

											_root.MainWindow.SdoWrapper.CombineSdoPolyline(_tubingSystem.SdoPage.Shapes, w8_shp, s8_shp, _tubingSystem.SdoPage.UndoBuffers.ActiveItem, False)
											refreshedFlg = True
										End If
									End If
								ElseIf (Not w8_shp Is Nothing And Not s8_shp Is Nothing And Not n8_shp Is Nothing) Then
									Dim N8_fp As New SdoPoint
									If (v_point.Identical(n8_shp.Vertexes.Item(0))) Then
										N8_fp = n8_shp.Vertexes.Item(n8_shp.Vertexes.Count - 1)
									Else
										N8_fp = n8_shp.Vertexes.Item(0)
									End If
									Dim cmu As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, _
											N8_fp, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)

									If cmu Is Nothing Then
										cmu = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, _
												N8_fp, PpgGlobalModule.ReservedLayerKeys.Controllers, SdoShapeTypes.イメージ, Nothing)
									End If

									If Not cmu Is Nothing Then
										If SdoTools.GetPointDistance(v_point, cmu.Pin) <= 100 Then
											If (v_point.Identical(n8_shp.Vertexes.Item(0))) Then
												N8_fp = n8_shp.Vertexes.Item(n8_shp.Vertexes.Count - 1)
											ElseIf (v_point.Identical(n8_shp.Vertexes.Item(n8_shp.Vertexes.Count - 1))) Then
												N8_fp = n8_shp.Vertexes.Item(0)
											End If

											' In the west, south and north layout, the west leg is
											' moved 30 toward smaller X and joined to the far end
											' of the north leg. The south and north legs are then
											' combined.
											If (v_point.Identical(w8_shp.Vertexes.Item(0))) Then
												w8_shp.Vertexes.Item(0).X -= 30
												w8_shp.Vertexes.Insert(0, N8_fp)
											ElseIf (v_point.Identical(w8_shp.Vertexes.Item(w8_shp.Vertexes.Count - 1))) Then
												w8_shp.Vertexes.Item(w8_shp.Vertexes.Count - 1).X -= 30
												w8_shp.Vertexes.Add(N8_fp)
											End If
											w8_shp.Refresh()

											_root.MainWindow.SdoWrapper.CombineSdoPolyline(_tubingSystem.SdoPage.Shapes, s8_shp, n8_shp, _tubingSystem.SdoPage.UndoBuffers.ActiveItem, False)
											refreshedFlg = True
										End If
									End If

								End If
							Else
								Exit For
							End If
							i += 1
						Loop While i <= 1

						' Leaves the shape loop after a merge, so the `Do` loop can rescan the
						' page.
						If refreshedFlg Then
							Exit For
						End If
					End If
				Next
			Loop While refreshedFlg

		End Sub

		''' <summary>
		''' ユニット機能表示の更新処理
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub RefreshUnitFunctionPoints(ByVal mode As PpgGlobalModule.InputModeTypes)

		End Sub

		''' <summary>
		''' 図面上の情報レイヤーを再描画する
		''' </summary>
		''' <param name="sdoMode">作図モード</param>
		''' <remarks>Don't Copy.</remarks>
		Public Overridable Sub RefreshInformationLayer(Optional ByVal sdoMode As PPGDSSdoWrapper.SdoWrapperActionModeKeys = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
		End Sub

		''' <summary>
		''' 配管サイズに表示を削除
		''' </summary>
		''' <param name="tb"></param>
		''' <remarks></remarks>
		Protected Overridable Sub ClearPipeSizeTexts(ByVal tb As Tube, Optional ByVal renewalOnly As Boolean = False)
			' With `renewalOnly` set, only the general size label is kept. The gas, liquid and
			' discharge labels are always cleared.
			If Not renewalOnly AndAlso tb.SizeText IsNot Nothing Then
				' Each label goes through the same three steps: its shape is taken off the page if
				' present, its comment is removed if present, and the property is set to
				' `Nothing`. A second call therefore finds nothing to remove.
				If _tubingSystem.SdoPage.Shapes.Contains(tb.SizeText.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(tb.SizeText.Shape, True)
				End If
				If _tubingSystem.Comments.Contains(tb.SizeText.Key) Then
					_tubingSystem.Comments.Remove(tb.SizeText)
				End If
				tb.SizeText = Nothing
			End If

			If tb.GazSizeText IsNot Nothing Then
				If _tubingSystem.SdoPage.Shapes.Contains(tb.GazSizeText.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(tb.GazSizeText.Shape, True)
				End If
				If _tubingSystem.Comments.Contains(tb.GazSizeText.Key) Then
					_tubingSystem.Comments.Remove(tb.GazSizeText)
				End If
				tb.GazSizeText = Nothing
			End If

			If tb.LiquidSizeText IsNot Nothing Then
				If _tubingSystem.SdoPage.Shapes.Contains(tb.LiquidSizeText.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(tb.LiquidSizeText.Shape, True)
				End If
				If _tubingSystem.Comments.Contains(tb.LiquidSizeText.Key) Then
					_tubingSystem.Comments.Remove(tb.LiquidSizeText)
				End If
				tb.LiquidSizeText = Nothing
			End If

			If tb.DischargeText IsNot Nothing Then
				If _tubingSystem.SdoPage.Shapes.Contains(tb.DischargeText.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(tb.DischargeText.Shape, True)
				End If
				If _tubingSystem.Comments.Contains(tb.DischargeText.Key) Then
					_tubingSystem.Comments.Remove(tb.DischargeText)
				End If
				tb.DischargeText = Nothing
			End If

		End Sub

		''' <summary>
		''' 配管関連オブジェクトをクリア
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub ClearTubingObjects()
			' 分岐菅を全て削除
			For Each br As Branch In _tubingSystem.Branches
				' Branch shapes are removed without checking that they are still on the page.
				If br.Shape IsNot Nothing Then
					_tubingSystem.SdoPage.Shapes.Remove(br.Shape, True)
				End If
			Next
			_tubingSystem.Branches.Clear()

			' チューブを全て削除
			For Each tb As Tube In _tubingSystem.Tubes
				' Its size and length labels go with it; the information refresh keeps the labels of tubes it finds.
				ClearPipeSizeTexts(tb)
				If (tb.Shape IsNot Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(tb.Shape)) Then
					_tubingSystem.SdoPage.Shapes.Remove(tb.Shape, True)
				End If
			Next
			_tubingSystem.Tubes.Clear()
			' The main-tube list is cleared only after every tube has left the page and the
			' collection.
			_tubingSystem.MainTubesClear()
			' 電磁弁を削除
			For Each sv As SolenoidValve In _tubingSystem.SolenoidValves
				If sv.Shape IsNot Nothing Then
					_tubingSystem.SdoPage.Shapes.Remove(sv.Shape, True)
				End If
			Next
			_tubingSystem.SolenoidValves.Clear()

			' 安全しゃ断弁キット を削除
			If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
				For Each ssv As SafetyShutoffValveKit In _tubingSystem.SafetyShutoffValveKits
					If ssv.Shape IsNot Nothing Then
						_tubingSystem.SdoPage.Shapes.Remove(ssv.Shape, True)
					End If
				Next
				_tubingSystem.SafetyShutoffValveKits.Clear()
			End If

			' ヘッダーを全て削除
			For Each hj As HeaderJoint In _tubingSystem.HeaderJoints
				If hj.Shape IsNot Nothing Then
					_tubingSystem.SdoPage.Shapes.Remove(hj.Shape, True)
				End If
			Next
			_tubingSystem.HeaderJoints.Clear()

			' 集合電磁弁を全て削除
			For Each be As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
				If be.Shape IsNot Nothing Then
					_tubingSystem.SdoPage.Shapes.Remove(be.Shape, True)
				End If
			Next
			_tubingSystem.CompoundSolenoidValves.Clear()

			' HR boxes are cleared only when the root supports them.
			If _tubingSystem.Root.HRBoxSupported Then
				' hrを全て削除
				For Each hr As HRBox In _tubingSystem.HRBoxes
					If hr.Shape IsNot Nothing Then
						_tubingSystem.SdoPage.Shapes.Remove(hr.Shape, True)
					End If
				Next
				_tubingSystem.HRBoxes.Clear()
			End If

			' Tripleを全て削除
			For Each tp As TripleBranch In _tubingSystem.TripleBranches
				If tp.Shape IsNot Nothing Then
					_tubingSystem.SdoPage.Shapes.Remove(tp.Shape, True)
				End If
			Next
			_tubingSystem.TripleBranches.Clear()

			' ﾘﾃﾞｭｰｻｰを全て削除
			For Each ri As Reducer In _tubingSystem.Reducers
				If ri.Shape IsNot Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(ri.Shape.Key) Then
					_tubingSystem.SdoPage.Shapes.Remove(ri.Shape, True)
				End If
			Next
			_tubingSystem.Reducers.Clear()

			Dim rMoved As Boolean = False
			' After each removal the enumeration restarts, because `Comments` cannot change while
			' a `For Each` runs over it. The loop ends after a pass finds no tubing-length or
			' branch-information comment.
			Do
				rMoved = False
				For Each cm As Comment In _tubingSystem.Comments
					' Only comments on layers 102 and 261 are removed.
					If cm.Shape.LayerKey = ReservedLayerKeys.TubingLength OrElse cm.Shape.LayerKey = ReservedLayerKeys.BranchInfomation Then
						If _tubingSystem.SdoPage.Shapes.Contains(cm.Shape.Key) Then
							_tubingSystem.SdoPage.Shapes.Remove(cm.Shape, True)
						End If
						_tubingSystem.Comments.Remove(cm)
						rMoved = True
						Exit For
					End If
				Next
			Loop While (rMoved)

			' CleanlessPipingKit
			If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
				For Each cpk As CleanlessPipingKit In _tubingSystem.CleanlessPipingKits
					If cpk.Shape IsNot Nothing Then
						_tubingSystem.SdoPage.Shapes.Remove(cpk.Shape, True)
					End If
				Next
				_tubingSystem.CleanlessPipingKits.Clear()
			End If


		End Sub

		''' <summary>
		''' 操作配線オブジェクトをクリア
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub ClearControlWiringObjects()

			For Each cw As ControlWire In _tubingSystem.ControlWires
				' Shapes are removed only when they are still on the page. Both collections are
				' then emptied.
				If cw.Shape IsNot Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(cw.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(cw.Shape, True)
				End If
			Next
			_tubingSystem.ControlWires.Clear()

		End Sub

		''' <summary>
		''' 動力線関連オブジェクトをクリア
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub ClearPowerWiringObjects()

			For Each po As PowerWire In _tubingSystem.PowerWires
				If po.Shape IsNot Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(po.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(po.Shape, True)
				End If
			Next
			_tubingSystem.PowerWires.Clear()

			For Each ps As PowerSwitch In _tubingSystem.PowerSwitches
				If ps.Shape IsNot Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(ps.Shape) Then
					_tubingSystem.SdoPage.Shapes.Remove(ps.Shape, True)
				End If
			Next
			_tubingSystem.PowerSwitches.Clear()

		End Sub

		''' <summary>
		''' 操作配線装飾表示の更新処理
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub RefreshControlWiringDecoration()
			' The whole decoration pass is skipped in plan-view drawing mode.
			If _tubingSystem.DrawingMode <> DrawingModeKeys.平面図 Then
				' The 20 by 20 size is used for relay boards and the link adapter. The 40 by 50
				' size is used for adaptor and RAC power images.
				Dim rmSize As New SdoSize(20, 20)
				Dim normalrmSize As New SdoSize(40, 50)
				Dim rangeVal As Integer = 10
				Dim img As SdoImageShape = Nothing
				Dim pLine As SdoPolylineShape = Nothing
				Dim imageName As String = ""
				Dim pt As SdoPoint
				' The slash count defaults to 2. It is raised to 3 only by the mode checks below.
				Dim _wire As Integer = 2

				' All three decoration layers are emptied first, so every call redraws them from
				' nothing.
				_root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, PpgGlobalModule.ReservedLayerKeys.ControlWiringDecoration)
				_root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, PpgGlobalModule.ReservedLayerKeys.TerminalConnection)
				_root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, PpgGlobalModule.ReservedLayerKeys.PowerInformation)

				' 操作配線
				Select Case _root.ApplicationMode
					' In domestic mode the count is 3 only when power wiring is supported and the
					' system uses 3-wire power supply wiring.
					Case Root.ApplicationModeKeys.国内
						If _root.PowerWiringSupported Then
							If _tubingSystem.PowerSupplyWiringType = PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線3線式 Then
								' 部屋間の結線
								_wire = 3
							Else
								_wire = 2
							End If
						End If
					Case Root.ApplicationModeKeys.海外版
						If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
							' In overseas mode the listed division keys, or any division with the
							' NX series flag, use 3.
							Select Case _tubingSystem.OutdoorUnitDivision.Key
								Case 111, 112, 113, 20001
									_wire = 3
								Case Else
									If _tubingSystem.OutdoorUnitDivision.NXSeriesFlag Then
										_wire = 3
									End If
							End Select
						End If
				End Select

				For Each cw As ControlWire In _tubingSystem.ControlWires
					If cw.Shape IsNot Nothing Then
						Dim direction As PpgGlobalModule.LineDirectionKeys
						Dim halfLength As Double = 0
						' `direction` and `halfLength` are output parameters. `pt` is the
						' polyline's halfway point.
						pt = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(cw.Shape, direction, halfLength)

						' Slanted wires get no slash mark.
						If direction <> LineDirectionKeys.Slant Then
							Dim addWire As Integer = _wire
							' A wire connected to a controller always gets 2 marks. In overseas
							' mode, so does a wire connected to an indoor unit.
							If _tubingSystem.IsConnectedControler(cw) Then
								addWire = 2
							End If

							If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubingSystem.IsConnectedIndoorUnit(cw) Then
								addWire = 2
							End If

							' `Color.Empty` makes `AddSlush` take the control-wire colour from its
							' layer.
							AddSlush(pt, addWire, ReservedLayerKeys.ControlWiringDecoration, Drawing.Color.Empty, direction = LineDirectionKeys.Horizontal)
						End If
					End If
				Next cw

				' リンクシステム
				For Each ls As LinkSystem In _tubingSystem.LinkSystems
					If ls.Shape IsNot Nothing Then
						' The marks sit at vertex 2, so link-system shapes need at least three
						' vertexes.
						Dim controlPt As New SdoPoint(ls.Shape.Vertexes.Item(2).X, ls.Shape.Vertexes.Item(2).Y)

						Dim ctr_line1 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(controlPt.X - 5, controlPt.Y - 10, controlPt.X + 5, controlPt.Y + 10, ReservedLayerKeys.ControlWiringDecoration)
						ctr_line1.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						ctr_line1.LineWidth = 1

						' The second stroke is 5 (10/2) to the left when `Direction` is 0,
						' otherwise 5 to the right.
						controlPt.Offset(IIf(ls.Direction = 0, -1, 1) * 10 / 2, 0)
						Dim ctr_line2 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(controlPt.X - 5, controlPt.Y - 10, controlPt.X + 5, controlPt.Y + 10, ReservedLayerKeys.ControlWiringDecoration)
						ctr_line2.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						ctr_line2.LineWidth = 1

						' 空間名を表示
						controlPt.Offset(25, 0)
						If ls.TubingSystem IsNot Nothing Then
							Dim txt As String = ls.TubingSystem.Text
							Dim TextShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(ls.Shape.Vertexes.Item(1).X, controlPt.Y - 12, txt, ReservedLayerKeys.ControlWiringDecoration)
							If ls.Direction = 0 Then
								TextShape.PinType = SdoShapePinTypes.RightTop
							Else
								TextShape.PinType = SdoShapePinTypes.LeftTop
							End If
							TextShape.TextFontHeight = 10.0!
							TextShape.Refresh()
						End If
					End If
				Next

				' 室内機
				For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
					If (iu.Shape IsNot Nothing) Then

						pt = iu.Shape.Pin
						' `pt` is 60 less in Y than the unit's pin. The controller positions below
						' are taken from it.
						pt.Offset(0, 0 - 60)

						If iu.MainRemoteController IsNot Nothing Then
							' A zone controller draws only its option's set image, placed at the
							' pin Y minus half the unit height minus 30.
							If iu.MainRemoteController.IsZoneController Then
								Dim modifyWidth2 As Double = 0
								Dim ZonepriPt As New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y)
								ZonepriPt.Y = ZonepriPt.Y - iu.Shape.Height / 2 - 30 + modifyWidth2 / 2
								Dim pt2 As New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y - 100 + 2.5#)
								If Not iu.MainRmOption Is Nothing Then
									img = addZoneControllerImageShape(ZonepriPt, _root.ImageManager.GetImage(iu.MainRmOption.ZoneControllerSetImage))
								End If

							Else
								' The main controller goes 40 to the left of the pin and the sub
								' controller 55 to the right. For example, a pin at X 500 gives
								' 460 and 555.
								Dim rmPt1 As New SdoPoint(pt.X - 30 - rangeVal, pt.Y)
								Dim rmPt2 As New SdoPoint(pt.X + 30 + 15 + rangeVal, pt.Y)
								' T10配線あり(第2リモコン)の場合位置を左右反転
								If iu.MainRemoteController IsNot Nothing AndAlso iu.MainRemoteController.IsNeedT10 Then
									Dim tempPt As SdoPoint = rmPt1
									rmPt1 = rmPt2
									rmPt2 = tempPt
								End If

								' Each option sits 40 to the left of its controller. With the
								' positions above, that is X 420 and 515.
								Dim mrmOptPt1 As New SdoPoint(rmPt1.X - 30 - rangeVal, rmPt1.Y)
								Dim smrmOptPt1 As New SdoPoint(rmPt2.X - 30 - rangeVal, rmPt2.Y)

								If Not iu.MainRemoteController Is Nothing Then
									img = AddRmControllerImageShape(rmPt1, _root.ImageManager.GetImage(iu.MainRemoteController.ImageName))
									DrawRmModelNumber(rmPt1, iu.MainRemoteController)
									DrawRemoteControllerTerminal(rmPt1, iu.MainRemoteController)
									DrawRemoteControllerWiring(rmPt1, iu)

									If iu.MainRemoteController.IsNeedT10 Then
										DrawT10Wiring(rmPt1, iu)
									End If
								End If
								If Not iu.MainRmOption Is Nothing Then
									img = AddRmControllerImageShape(mrmOptPt1, _root.ImageManager.GetImage(iu.MainRmOption.ImageName))
									DrawRmModelNumber(mrmOptPt1, iu.MainRmOption, True)
									DrawRemoteControllerTerminal(mrmOptPt1, iu.MainRmOption)
									If iu.MainRmOption.IsWirelessSender Then
										DrawWirelessRmDecoration(mrmOptPt1)
									End If
								End If
								If Not iu.SubRemoteController Is Nothing Then
									img = AddRmControllerImageShape(rmPt2, _root.ImageManager.GetImage(iu.SubRemoteController.ImageName))
									DrawRmModelNumber(rmPt2, iu.SubRemoteController)
									DrawRemoteControllerTerminal(rmPt2, iu.SubRemoteController)
									DrawRemoteControllerWiring(rmPt2, iu)

									If iu.SubRemoteController.IsNeedT10 Then
										DrawT10Wiring(rmPt2, iu)
									End If
								End If
								If Not iu.SubRmOption Is Nothing Then
									img = AddRmControllerImageShape(smrmOptPt1, _root.ImageManager.GetImage(iu.SubRmOption.ImageName))
									DrawRmModelNumber(smrmOptPt1, iu.SubRmOption, True)
									DrawRemoteControllerTerminal(smrmOptPt1, iu.SubRmOption)
									If iu.SubRmOption.IsWirelessSender Then
										DrawWirelessRmDecoration(smrmOptPt1)
									End If
								End If

							End If
						End If

						' The relay-board leader runs from 10 past the pin, 55 left and 40 back,
						' then 30 further left. For a pin (X,Y) that gives X-85, Y-30. The two
						' slash strokes sit at X-85 and X-90, and the image at X-65.
						If iu.RelayBoard Then
							pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
							pLine.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
							pLine.LineWidth = 1

							Dim relayBoardPt As New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y + 10)

							pLine.Vertexes.Add(relayBoardPt.X, relayBoardPt.Y)

							relayBoardPt.Offset(-55, -40)

							pLine.Vertexes.Add(relayBoardPt.X, relayBoardPt.Y)

							relayBoardPt.Offset(-30, 0)

							pLine.Vertexes.Add(relayBoardPt.X, relayBoardPt.Y)

							pLine.Refresh()

							Dim ctr_line1 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(relayBoardPt.X - 5, relayBoardPt.Y - 10, relayBoardPt.X + 5, relayBoardPt.Y + 10, ReservedLayerKeys.ControlWiringDecoration)
							ctr_line1.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
							ctr_line1.LineWidth = 1

							relayBoardPt.Offset(-5, 0)

							Dim ctr_line2 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(relayBoardPt.X - 5, relayBoardPt.Y - 10, relayBoardPt.X + 5, relayBoardPt.Y + 10, ReservedLayerKeys.ControlWiringDecoration)
							ctr_line2.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
							ctr_line2.LineWidth = 1

							relayBoardPt.Offset(25, 0)

							imageName = "relayboard_for_indoor"

							img = _tubingSystem.SdoPage.Shapes.AddImage(relayBoardPt, rmSize, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.ControlWiringDecoration)
							img.PinType = SdoShapePinTypes.CenterMiddle
							img.Pin = relayBoardPt
							img.Refresh()
						End If

						' 安全しゃ断弁キット
						If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso Not iu.TargetSSV Is Nothing AndAlso Not iu.TargetSSV.Master Is Nothing Then
							Dim target As SafetyShutoffValveKit = iu.TargetSSV
							Dim ssvpt As New SdoPoint(iu.Shape.Pin.X + 60, iu.Shape.Pin.Y + 40)
							If target.Master.Count > 1 Then
								imageName = "safety_shutoff_valve_kit_dual_Horizontal"
							Else
								imageName = "safety_shutoff_valve_kit_Horizontal"
							End If
							img = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_tubingSystem.SdoPage.Shapes, ssvpt, imageName, PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット_配線, PpgGlobalModule.ReservedLayerKeys.ControlWiringDecoration)
							img.PinType = SdoShapePinTypes.CenterMiddle
							img.Pin = ssvpt
							img.Refresh()

							Dim TerminalList As New List(Of String)
							TerminalList.Add("1")
							TerminalList.Add("2")
							' Terminals "1" and "2" are drawn as one oblong pair, 6.5 beyond the
							' image's half height on the negative Y side.
							drawTrminal(ssvpt, 0, -img.Height / 2 - 6.5, TerminalList, True)

							' Subtracting a negative half height places the model text at Y plus
							' half the height plus 8. For example, Y 140 and height 20 give 158.
							Dim ptT As New SdoPoint(ssvpt.X, ssvpt.Y - -img.Height / 2 + 8)

							Dim str As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(ptT.X, ptT.Y, target.Master.ModelName, ReservedLayerKeys.ControlWiringDecoration)
							str.TextFontName = _root.RootRunArgs.InformationFontName
							str.TextFontHeight = 8.0!
							str.TextColor = Drawing.Color.Red
							str.PinType = SdoShapePinTypes.CenterMiddle
							str.Refresh()

							pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
							pLine.LineStyle = Drawing2D.DashStyle.Dash
							pLine.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
							pLine.LineWidth = 1

							pLine.LinePrintWidth.Items.Clear()

							Dim sufpt As New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y)
							pLine.Vertexes.Add(sufpt.X, sufpt.Y)
							Dim LeaderPt As SdoPoint = sufpt
							LeaderPt.Offset(30, 0)

							sufpt.Offset(50, 0)
							Dim eLeaderPt As SdoPoint = sufpt
							pLine.Vertexes.Add(sufpt.X, sufpt.Y)
							sufpt.Offset(10, 40 - img.Height / 2 - 13)
							pLine.Vertexes.Add(sufpt.X, sufpt.Y)
							pLine.Refresh()

							AddSlushAngleLine(LeaderPt, eLeaderPt, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)

							' The indoor unit goes behind the shapes just added.
							iu.Shape.ZOrder(SdoShapeZOrderConstants.sdoSendToBack)
						End If

					End If
				Next iu

				For Each otp As OutdoorUnit In _tubingSystem.OutdoorUnits

					' The outdoor leader runs from the pin 40 left and 40 back, then 30 further
					' left, ending at X-70. The strokes sit at X-70 and X-75, and the image at
					' X-50.
					If otp.RelayBoard Then
						pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
						pLine.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						pLine.LineWidth = 1

						Dim relayBoardPt As New SdoPoint(otp.Shape.Pin.X, otp.Shape.Pin.Y)

						pLine.Vertexes.Add(relayBoardPt.X, relayBoardPt.Y)

						relayBoardPt.Offset(-40, -40)

						pLine.Vertexes.Add(relayBoardPt.X, relayBoardPt.Y)

						relayBoardPt.Offset(-30, 0)

						pLine.Vertexes.Add(relayBoardPt.X, relayBoardPt.Y)

						pLine.Refresh()

						Dim ctr_line1 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(relayBoardPt.X - 5, relayBoardPt.Y - 10, relayBoardPt.X + 5, relayBoardPt.Y + 10, ReservedLayerKeys.ControlWiringDecoration)
						ctr_line1.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						ctr_line1.LineWidth = 1

						relayBoardPt.Offset(-5, 0)

						Dim ctr_line2 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(relayBoardPt.X - 5, relayBoardPt.Y - 10, relayBoardPt.X + 5, relayBoardPt.Y + 10, ReservedLayerKeys.ControlWiringDecoration)
						ctr_line2.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						ctr_line2.LineWidth = 1

						relayBoardPt.Offset(25, 0)

						imageName = "relayboard_for_outdoor"

						img = _tubingSystem.SdoPage.Shapes.AddImage(relayBoardPt, rmSize, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.ControlWiringDecoration)
						img.PinType = SdoShapePinTypes.CenterMiddle
						img.Pin = relayBoardPt
						img.Refresh()
					End If


				Next

				' Eスパシオ　リンクアダプター
				If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
					' Only for this one outdoor group in domestic mode. The adapter is drawn when
					' this system has a controller connected, or when another system with the same
					' nonzero link number has one.
					If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形エスパシオ Then
						Dim adpFlg As Boolean = False
						If _tubingSystem.ControllerConnected Then
							adpFlg = True
						Else
							'Linkしてるケースもクリア
							If _tubingSystem.LinkSystemNumber > 0 Then
								For Each ts_p As TubingSystem In _tubingSystem.OwnerCollection.Document.TubingSystems
									If ts_p IsNot Me Then
										If ts_p.LinkSystemNumber = _tubingSystem.LinkSystemNumber Then
											If ts_p.ControllerConnected Then
												adpFlg = True
												Exit For
											End If
										End If
									End If
								Next
							End If
						End If
						If adpFlg Then
							Dim adp_otp As OutdoorUnit = _tubingSystem.OutdoorUnits.Typical
							' The adapter sits 25 in Y from the typical outdoor unit's pin, sent
							' to the back and tagged with its image name.
							Dim adpPt As New SdoPoint(adp_otp.Shape.Pin.X, adp_otp.Shape.Pin.Y)
							adpPt.Offset(0, 25)

							imageName = "s_link_adapter"

							img = _tubingSystem.SdoPage.Shapes.AddImage(adpPt, rmSize, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.ControlWiringDecoration)
							img.PinType = SdoShapePinTypes.CenterMiddle
							img.Pin = adpPt
							img.Tag = "s_link_adapter"
							img.ZOrder(SdoShapeZOrderConstants.sdoSendToBack)
							img.Refresh()
						End If
					End If
				End If

				' 通信制御集中装置
				For Each gw As GateWay In _tubingSystem.OwnerCollection.Document.GateWays
					' Only gateways tied to this system and having a shape are drawn. Their leader
					' runs 50 left, then 30 in Y, to a 30 by 30 terminal image with a text label
					' 30 further.
					If gw.TubingSystem Is _tubingSystem AndAlso gw.Shape IsNot Nothing Then
						pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
						pLine.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						pLine.LineWidth = 1

						Dim scdpt As New SdoPoint(gw.Shape.Pin.X, gw.Shape.Pin.Y)

						pLine.Vertexes.Add(scdpt)

						scdpt.Offset(-50, 0)

						pLine.Vertexes.Add(scdpt)

						scdpt.Offset(0, 30)

						pLine.Vertexes.Add(scdpt)

						pLine.LineStyle = Drawing2D.DashStyle.Solid

						pLine.Refresh()

						img = _tubingSystem.SdoPage.Shapes.AddImage(scdpt, _root.ImageManager.GetImage("amy_terminal"), ReservedLayerKeys.ControlWiringDecoration)
						img.Width = 30
						img.Height = 30
						img.PinType = SdoShapePinTypes.CenterBottom
						img.Refresh()

						Dim txt As String = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, 50)

						Dim TextShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(scdpt.X, scdpt.Y + 30, txt, ReservedLayerKeys.ControlWiringDecoration)
						TextShape.PinType = SdoShapePinTypes.CenterBottom
						TextShape.TextFontHeight = _root.RootRunArgs.InfomationTextBaseHeight
						TextShape.Refresh()
					End If
				Next gw

				If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
					For Each otp As OutdoorUnit In _tubingSystem.OutdoorUnits
						Dim ptList As New List(Of SdoPoint)
						Dim TmnlList As New List(Of String)

						Dim U_t1 As String = "U1"
						Dim U_t2 As String = "U2"
						Dim S_t1 As String = "1"
						Dim S_t2 As String = "2"
						If otp.MasterDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
							U_t1 = "1"
							U_t2 = "2"
							S_t1 = "3"
							S_t2 = "4"
						End If

						' 	端子が設定されていればそれを優先
						If otp.MasterDivision IsNot Nothing Then
							' If any of the four division terminals is set, all four are replaced.
							' The empty ones then draw no box below.
							If otp.MasterDivision.WireTerminal1.Length > 0 OrElse _
										otp.MasterDivision.WireTerminal2.Length > 0 OrElse _
										otp.MasterDivision.WireTerminal3.Length > 0 OrElse _
										otp.MasterDivision.WireTerminal4.Length > 0 Then

								S_t1 = otp.MasterDivision.WireTerminal1
								S_t2 = otp.MasterDivision.WireTerminal2
								U_t1 = otp.MasterDivision.WireTerminal3
								U_t2 = otp.MasterDivision.WireTerminal4
							End If

						End If

						If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
							' For this one outdoor master key, the lower pair is relabelled "U1"
							' and "U2".
							If otp.Master.Key = 10023 Then
								S_t1 = "U1"
								S_t2 = "U2"
							End If
						End If

						' Four 13 by 13 boxes are placed: two inside the unit's top edge and two
						' on its bottom edge. The left box of each pair is 13 left of the pin.
						ptList.Add(New SdoPoint(otp.Shape.Pin.X - 13, otp.Shape.Pin.Y - otp.Shape.Height / 2 + 13))
						TmnlList.Add(U_t1)

						ptList.Add(New SdoPoint(otp.Shape.Pin.X, otp.Shape.Pin.Y - otp.Shape.Height / 2 + 13))
						TmnlList.Add(U_t2)

						ptList.Add(New SdoPoint(otp.Shape.Pin.X - 13, otp.Shape.Pin.Y + otp.Shape.Height / 2))
						TmnlList.Add(S_t1)

						ptList.Add(New SdoPoint(otp.Shape.Pin.X, otp.Shape.Pin.Y + otp.Shape.Height / 2))
						TmnlList.Add(S_t2)

						For i As Integer = 0 To 3
							Dim rectPt1 As New SdoPoint(ptList.Item(i).X, ptList.Item(i).Y)
							Dim rectPt2 As New SdoPoint(ptList.Item(i).X + 13, ptList.Item(i).Y - 13)
							' An empty label draws no box. A left box whose right neighbour is
							' empty is widened to 26, so one label spans both slots.
							If TmnlList(i).Length <> 0 Then
								If i = 0 OrElse i = 2 Then
									If TmnlList(i + 1) IsNot Nothing AndAlso TmnlList(i + 1).Length = 0 Then
										rectPt2.X += 13
									End If
								End If

								Dim rtngl As SdoRectangleShape = AddTerminalRectangleShape(rectPt1, rectPt2)
								AddTerminalTextShape(rtngl.Pin.X, rtngl.Pin.Y, TmnlList(i))
							End If
						Next

						If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
							Dim pwrInfoPt As New SdoPoint(otp.Shape.Pin.X - 100 + 20, otp.Shape.Pin.Y)
							imageName = ""
							' The master's power image name is preferred, then the division's. The
							' name must exist in the image manager.
							If otp.Master IsNot Nothing AndAlso otp.Master.PowerInfoImageName <> "" Then
								imageName = otp.Master.PowerInfoImageName
							ElseIf Not otp.MasterDivision Is Nothing Then
								imageName = otp.MasterDivision.PowerInfoImageName
							End If
							If imageName <> "" AndAlso _root.ImageManager.Contains(imageName) Then
								img = _tubingSystem.SdoPage.Shapes.AddImage(pwrInfoPt, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.PowerInformation)
								If img.Width > img.Height Then
									img.Width = 40
									img.Height = 40 * img.Height / img.Width
								Else
									img.Width = 50 * img.Width / img.Height
									img.Height = 50
								End If
								img.PinType = SdoShapePinTypes.CenterMiddle
								' The image's left edge is placed at the pin's X minus 80, and it
								' is drawn in front of the unit shape.
								img.Pin = New SdoPoint(pwrInfoPt.X + img.Width / 2, pwrInfoPt.Y)
								_tubingSystem.SdoPage.Shapes.SetOrderFront(img, otp.Shape)
								img.Refresh()

								Dim amperInformation As String = otp.Master.AmpereInformation

								' The ampere text is anchored at its left bottom, at the image's
								' lower edge. The volt text follows at the pin's X minus 100, one
								' text height further.
								Dim amperInfoPt As SdoPoint = New SdoPoint(pwrInfoPt.X, img.Pin.Y + img.Height / 2)
								Dim amperTxt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(amperInfoPt, amperInformation, ReservedLayerKeys.PowerInformation)

								amperTxt.TextFontName = _root.RootRunArgs.InformationFontName
								amperTxt.TextFontHeight = 5.0!
								amperTxt.PinType = SdoShapePinTypes.LeftBottom
								amperTxt.Refresh()

								amperInformation = otp.Master.VoltInformation
								amperInfoPt = New SdoPoint(otp.Shape.Pin.X - 100, amperTxt.Pin.Y + amperTxt.Height - 1)
								amperTxt = _tubingSystem.SdoPage.Shapes.AddText(amperInfoPt, amperInformation, ReservedLayerKeys.PowerInformation)
								amperTxt.TextFontName = _root.RootRunArgs.InformationFontName
								amperTxt.TextFontHeight = 5.0!
								amperTxt.PinType = SdoShapePinTypes.LeftBottom
								amperTxt.Refresh()

							End If
						End If

					Next otp
				End If

				If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
					' Ice thermal storage units get only the "U1" and "U2" boxes on their top
					' edge.
					For Each ict As IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
						Dim ptList As New List(Of SdoPoint)
						Dim TmnlList As New List(Of String)

						ptList.Add(New SdoPoint(ict.Shape.Pin.X - 13, ict.Shape.Pin.Y - ict.Shape.Height / 2 + 13))
						TmnlList.Add("U1")

						ptList.Add(New SdoPoint(ict.Shape.Pin.X, ict.Shape.Pin.Y - ict.Shape.Height / 2 + 13))
						TmnlList.Add("U2")

						For i As Integer = 0 To 1
							Dim rectPt1 As New SdoPoint(ptList.Item(i).X, ptList.Item(i).Y)
							Dim rectPt2 As New SdoPoint(ptList.Item(i).X + 13, ptList.Item(i).Y - 13)
							Dim rtngl As SdoRectangleShape = AddTerminalRectangleShape(rectPt1, rectPt2)
							AddTerminalTextShape(rtngl.Pin.X, rtngl.Pin.Y, TmnlList(i))
						Next
					Next
				End If

				' 室内機
				Dim topIU As IndoorUnit = Nothing
				' The chosen unit has the largest pin Y, with ties broken by the smaller X. For
				' example, (100,300), (50,300) and (80,200) give (50,300). The later terminal and
				' controller drawing anchors on this unit.
				For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
					If topIU Is Nothing Then
						topIU = iu
					Else
						If topIU.Shape.Pin.Y < iu.Shape.Pin.Y Then
							topIU = iu
						ElseIf topIU.Shape.Pin.Y = iu.Shape.Pin.Y Then
							If topIU.Shape.Pin.X > iu.Shape.Pin.X Then
								topIU = iu
							End If
						End If
					End If
				Next


				For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
					Dim ptList As New List(Of SdoPoint)
					Dim TmnlList As New List(Of String)

					Dim U_t1 As String = "U1"
					Dim U_t2 As String = "U2"
					Dim R_t1 As String = "R1"
					Dim R_t2 As String = "R2"

					' 	端子が設定されていればそれを優先
					If iu.MasterDivision IsNot Nothing Then
						If iu.MasterDivision.WireTerminal1.Length > 0 OrElse _
									iu.MasterDivision.WireTerminal2.Length > 0 OrElse _
									iu.MasterDivision.WireTerminal3.Length > 0 OrElse _
									iu.MasterDivision.WireTerminal4.Length > 0 Then

							U_t1 = iu.MasterDivision.WireTerminal1
							U_t2 = iu.MasterDivision.WireTerminal2
							R_t1 = iu.MasterDivision.WireTerminal3
							R_t2 = iu.MasterDivision.WireTerminal4
						End If
					End If

					' When both the outdoor division and the indoor master division have the NX
					' flag, the U pair becomes "12" with an empty partner. The chosen unit gets
					' "123".
					If (_tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.NXSeriesFlag AndAlso iu.MasterDivision.NXSeriesFlag) Then
						U_t1 = "12"
						U_t2 = "" '算出するか省略するか未定
						If iu Is topIU Then
							U_t1 = "123"
						End If

					End If

					' Division key 20001 applies the same relabelling regardless of the NX flags.
					If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.Key = 20001 Then
						U_t1 = "12"
						U_t2 = "" '算出するか省略するか未定
						If iu Is topIU Then
							U_t1 = "123"
						End If
					End If


					' R terminals go on the top edge in every mode. U terminals go on the bottom
					' edge only in overseas mode, so domestic units get two boxes.
					ptList.Add(New SdoPoint(iu.Shape.Pin.X - 13, iu.Shape.Pin.Y - iu.Shape.Height / 2 + 13))
					TmnlList.Add(R_t1)

					ptList.Add(New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y - iu.Shape.Height / 2 + 13))
					TmnlList.Add(R_t2)

					If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
						ptList.Add(New SdoPoint(iu.Shape.Pin.X - 13, iu.Shape.Pin.Y + iu.Shape.Height / 2))
						TmnlList.Add(U_t1)

						ptList.Add(New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y + iu.Shape.Height / 2))
						TmnlList.Add(U_t2)
					End If

					For i As Integer = 0 To ptList.Count - 1
						Dim rectPt1 As New SdoPoint(ptList.Item(i).X, ptList.Item(i).Y)
						Dim rectPt2 As New SdoPoint(ptList.Item(i).X + 13, ptList.Item(i).Y - 13)
						If TmnlList(i).Length <> 0 Then
							' The widening rule is the same as for outdoor units. `i + 1` always
							' exists here, because the lists hold two or four entries.
							If i = 0 OrElse i = 2 Then
								If TmnlList(i + 1) IsNot Nothing AndAlso TmnlList(i + 1).Length = 0 Then
									rectPt2.X += 13
								End If
							End If

							Dim rtngl As SdoRectangleShape = AddTerminalRectangleShape(rectPt1, rectPt2)
							AddTerminalTextShape(rtngl.Pin.X, rtngl.Pin.Y, TmnlList(i))
						End If
					Next

					If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
						Dim pwrInfoPt As New SdoPoint(iu.Shape.Pin.X - 100 + 20, iu.Shape.Pin.Y)
						imageName = ""
						If iu.Master IsNot Nothing AndAlso iu.Master.PowerInfoImageName <> "" Then
							imageName = iu.Master.PowerInfoImageName
						ElseIf Not iu.MasterDivision Is Nothing Then
							imageName = iu.MasterDivision.PowerInfoImageName
						End If
						If imageName <> "" AndAlso _root.ImageManager.Contains(imageName) Then
							img = _tubingSystem.SdoPage.Shapes.AddImage(pwrInfoPt, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.PowerInformation)
							If img.Width > img.Height Then
								img.Width = 40
								img.Height = 40 * img.Height / img.Width
							Else
								img.Width = 50 * img.Width / img.Height
								img.Height = 50
							End If
							img.PinType = SdoShapePinTypes.CenterMiddle
							img.Pin = New SdoPoint(pwrInfoPt.X + img.Width / 2, pwrInfoPt.Y)
							_tubingSystem.SdoPage.Shapes.SetOrderFront(img, iu.Shape)
							img.Refresh()

							Dim amperInformation As String = iu.Master.AmpereInformation

							Dim amperInfoPt As SdoPoint = New SdoPoint(pwrInfoPt.X, img.Pin.Y + img.Height / 2)
							Dim amperTxt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(amperInfoPt, amperInformation, ReservedLayerKeys.PowerInformation)

							amperTxt.TextFontName = _root.RootRunArgs.InformationFontName
							amperTxt.TextFontHeight = 5.0!
							amperTxt.PinType = SdoShapePinTypes.LeftBottom
							amperTxt.Refresh()

							amperInformation = iu.Master.VoltInformation
							amperInfoPt = New SdoPoint(iu.Shape.Pin.X - 100, amperTxt.Pin.Y + amperTxt.Height - 1)
							amperTxt = _tubingSystem.SdoPage.Shapes.AddText(amperInfoPt, amperInformation, ReservedLayerKeys.PowerInformation)
							amperTxt.TextFontName = _root.RootRunArgs.InformationFontName
							amperTxt.TextFontHeight = 5.0!
							amperTxt.PinType = SdoShapePinTypes.LeftBottom
							amperTxt.Refresh()

						End If
					End If

				Next iu

				' ControllerAdaptor
				For Each cpt As ControllerAdaptor In _tubingSystem.ControllerAdaptors

					Dim controlTmnlList As New List(Of String)
					If cpt.Master IsNot Nothing Then
						If cpt.Master.ControlTerminal1.Length > 0 Then controlTmnlList.Add(cpt.Master.ControlTerminal1)
						If cpt.Master.ControlTerminal2.Length > 0 Then controlTmnlList.Add(cpt.Master.ControlTerminal2)
						' Terminals 1 and 2 sit half a height along one side of the adaptor, and 3
						' and 4 on the other. Empty names are dropped, and a list with none draws
						' nothing.
						drawTrminal(cpt.Shape.Pin, 0, cpt.Shape.Height / 2, controlTmnlList, True)
						controlTmnlList.Clear()
						If cpt.Master.ControlTerminal3.Length > 0 Then controlTmnlList.Add(cpt.Master.ControlTerminal3)
						If cpt.Master.ControlTerminal4.Length > 0 Then controlTmnlList.Add(cpt.Master.ControlTerminal4)
						drawTrminal(cpt.Shape.Pin, 0, (-cpt.Shape.Height / 2), controlTmnlList, True)

						If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
							Dim pwrInfoPt_left As New SdoPoint(cpt.Shape.Pin.X - cpt.Shape.Width / 2, cpt.Shape.Pin.Y)
							imageName = ""
							If cpt.Master.PowerInfoImageName <> "" Then
								imageName = cpt.Master.PowerInfoImageName
							End If

							If imageName <> "" AndAlso _root.ImageManager.Contains(imageName) Then
								img = _tubingSystem.SdoPage.Shapes.AddImage(pwrInfoPt_left, normalrmSize, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.PowerInformation)
								img.PinType = SdoShapePinTypes.CenterMiddle
								' The 40 by 50 power image is placed so its right edge meets the
								' adaptor's left edge.
								img.Pin = New SdoPoint(pwrInfoPt_left.X - img.Width / 2, pwrInfoPt_left.Y)
								_tubingSystem.SdoPage.Shapes.SetOrderFront(img, cpt.Shape)
								img.Refresh()
							End If
						End If

					End If

					' RAC 対応
					If cpt.Master.IsRacConnection Then
						' The RAC image sits 70 less in Y than the adaptor pin.
						Dim rac_pt As New SdoPoint(cpt.Shape.Pin.X, cpt.Shape.Pin.Y - 70)
						' Racの描画
						Dim racshp As SdoImageShape = Nothing
						Dim img_rac As Drawing.Image = _root.ImageManager.GetImage(cpt.Master.RacImageName)
						Dim racsize As SdoSize
						' The longer side is fitted to 40. For example, a 200 by 100 image becomes
						' 40 by 20.
						If img_rac.Width > img_rac.Height Then
							racsize = New SdoSize(40, 40 * img_rac.Height / img_rac.Width)
						Else
							racsize = New SdoSize(40 * img_rac.Width / img_rac.Height, 40)
						End If
						racshp = _tubingSystem.SdoPage.Shapes.AddImage(rac_pt, racsize, img_rac, ReservedLayerKeys.ControlWiringDecoration)
						racshp.PinType = SdoShapePinTypes.CenterMiddle
						racshp.Refresh()

						' Rac　基板の描画
						controlTmnlList.Clear()
						If cpt.Master.ControlTerminal3.Length > 0 Then controlTmnlList.Add(cpt.Master.ControlTerminal3)
						If cpt.Master.ControlTerminal4.Length > 0 Then controlTmnlList.Add(cpt.Master.ControlTerminal4)
						drawTrminal(rac_pt, 0, racshp.Height / 2, controlTmnlList, True)

						' CPT-compressor Rac との結線
						Dim sPt1 As New SdoPoint(cpt.Shape.Pin.X, cpt.Shape.Pin.Y - cpt.Shape.Height / 2)
						Dim sPt2 As New SdoPoint(racshp.Pin.X, racshp.Pin.Y + racshp.Height / 2)
						' A dashed wire with a slash mark joins the adaptor's edge to the RAC
						' image's edge.
						DrawStraightWiring(sPt1, sPt2)

						If cpt.AdaptorOptionMaster IsNot Nothing Then
							Dim cptOpt As FixedControllerAdaptor = cpt.AdaptorOptionMaster

							' Only option category 2 draws the option image, 60 to the right of
							' the RAC, with its model number 24 less in Y.
							If cptOpt.CategoryKey = 2 Then

								Dim pacOptPt As New SdoPoint(racshp.Pin.X + 60, racshp.Pin.Y)

								Dim img_opt As Drawing.Image = _root.ImageManager.GetImage(cptOpt.ImageName)
								Dim optsize As SdoSize
								If img_opt.Width > img_opt.Height Then
									optsize = New SdoSize(40, 40 * img_opt.Height / img_opt.Width)
								Else
									optsize = New SdoSize(40 * img_opt.Width / img_opt.Height, 40)
								End If

								Dim optShp As SdoImageShape = _tubingSystem.SdoPage.Shapes.AddImage(pacOptPt, optsize, img_opt, ReservedLayerKeys.ControlWiringDecoration)
								optShp.PinType = SdoShapePinTypes.CenterMiddle
								optShp.Refresh()

								Dim optModelPt As New SdoPoint(pacOptPt.X, pacOptPt.Y - 20 - 4)
								Dim Txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(optModelPt.X, optModelPt.Y, cptOpt.ModelNumber, ReservedLayerKeys.ControlWiringDecoration)
								Txt.TextFontName = _root.RootRunArgs.InformationFontName
								Txt.TextFontHeight = 8.0!
								Txt.PinType = SdoShapePinTypes.CenterMiddle
								Txt.Refresh()


								' PACオプション基板との結線
								controlTmnlList.Clear()
								If cptOpt.ControlTerminal1.Length > 0 Then controlTmnlList.Add(cptOpt.ControlTerminal1)
								If cptOpt.ControlTerminal2.Length > 0 Then controlTmnlList.Add(cptOpt.ControlTerminal2)
								drawTrminal(pacOptPt, 0, optShp.Height / 2, controlTmnlList, True)

								' RACからの線

								Dim line_pt1 As SdoPoint
								Dim line_Rng As Double

								' This is 25, the offset of the dashed route's diagonal step.
								line_Rng = rangeVal * 2.5

								line_pt1 = New SdoPoint(optShp.Pin.X, optShp.Pin.Y + optShp.Height / 2)

								pline = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)

								pline.LineStyle = Drawing2D.DashStyle.Dash
								pline.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
								pline.LineWidth = 1

								pline.LinePrintWidth.Items.Clear()

								' The route runs from the RAC edge, diagonally 25 by 25, across to
								' the option's X, and then to the option's edge.
								pline.Vertexes.Add(sPt2)
								pline.Vertexes.Add(New SdoPoint(sPt2.X + line_Rng, sPt2.Y + line_Rng))
								pline.Vertexes.Add(New SdoPoint(line_pt1.X, sPt2.Y + line_Rng))
								pline.Vertexes.Add(line_pt1)
								pline.Refresh()

								AddSlushAngleLine(New SdoPoint(sPt2.X + line_Rng, sPt2.Y + line_Rng), New SdoPoint(line_pt1.X, sPt2.Y + line_Rng), ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)
							End If
						End If

						If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso cpt.Master IsNot Nothing Then
							Dim pwrInfoPt_right As New SdoPoint(racshp.Pin.X - racshp.Width / 2, racshp.Pin.Y)

							imageName = ""
							If cpt.Master.RacPowerInfoImageName <> "" Then
								imageName = cpt.Master.RacPowerInfoImageName
							End If

							' Unlike the adaptor image, this one is drawn whenever the name is not
							' empty. The name is not first checked in the image manager.
							If imageName <> "" Then
								img = _tubingSystem.SdoPage.Shapes.AddImage(pwrInfoPt_right, normalrmSize, _root.ImageManager.GetImage(imageName), ReservedLayerKeys.PowerInformation)
								img.PinType = SdoShapePinTypes.CenterMiddle
								img.Pin = New SdoPoint(pwrInfoPt_right.X - img.Width / 2, pwrInfoPt_right.Y)
								_tubingSystem.SdoPage.Shapes.SetOrderFront(img, racshp)
								img.Refresh()
							End If
						End If
					End If

				Next cpt

				' 中央集中コントローラ
				If _root.ActiveDocument IsNot Nothing AndAlso _tubingSystem IsNot Nothing Then
					If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
						For Each cln As CentralizedControllerNode In _root.ActiveDocument.Controllers
							If cln.Type = CentralControllerNodeTypes.系統 Then
								' Only system-type nodes whose related system has this system's
								' key are drawn.
								If CType(cln.RelatedObject, TubingSystem).Key = _tubingSystem.Key Then

									' CONTION:中央集中コントローラの場合
									Dim CentralizedControllerName As String = ""
									Dim isAllControllerConnection As Boolean = False

									' パターン２:Ｃ１の場合
									If cln.Parent IsNot Nothing AndAlso cln.Parent.Type = CentralControllerNodeTypes.SeriparaIO Then
										isAllControllerConnection = True
										CentralizedControllerName = (CType(cln.Parent.RelatedObject, FixedCentralControllerBase).CategoryName)
									End If


									' Overseas division 20001 draws an adapter chain beside the
									' chosen top unit. It has a small "CN-CNT" box, a 20-high
									' controller image with its model text, and "U1" and "U2"
									' boxes at its bottom edge.
									If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubingSystem.OutdoorUnitDivision.Key = 20001 Then
										If Not topIU Is Nothing Then
											Dim modify As Integer = 8
											Dim terminalFsize As Integer = -2

											Dim po As New SdoPoint(topIU.Shape.Pin.X + 30, topIU.Shape.Pin.Y + 20)

											Dim modTerm01 As New SdoPoint(po.X - modify, po.Y)
											' With `modify` 8, this box runs from 8 left of `po`
											' to 8 right of it and is 8 high.
											Dim modTerm02 As New SdoPoint(modTerm01.X + modify * 2, modTerm01.Y - modify)
											Dim rectTerm0 As SdoRectangleShape = AddTerminalRectangleShape(modTerm01, modTerm02)
											AddTerminalTextShape(rectTerm0.Pin.X, rectTerm0.Pin.Y, "CN-CNT", terminalFsize)

											Dim po_mid As New SdoPoint(po.X + 10, po.Y + 10)
											pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
											SetWireLineStyle(pLine)
											pLine.Vertexes.Add(po)
											pLine.Vertexes.Add(po_mid)
											pLine.Refresh()

											Dim rr As Integer = rangeVal * 2
											Dim img_Ctr1 As Drawing.Image = _root.ImageManager.GetImage("cz-capra1_only")
											Dim sz_Ctrl As New SdoSize(rr * img_Ctr1.Width / img_Ctr1.Height, rr)

											Dim pt_Center As New SdoPoint(po_mid.X, po_mid.Y + rr / 2)
											Dim imgS As SdoImageShape = _tubingSystem.SdoPage.Shapes.AddImage(pt_Center, sz_Ctrl, img_Ctr1, ReservedLayerKeys.ControlWiringDecoration)
											imgS.PinType = SdoShapePinTypes.CenterMiddle
											imgS.Refresh()

											Dim Txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(pt_Center.X + rangeVal, pt_Center.Y, "CZ-CAPRA1", ReservedLayerKeys.ControlWiringDecoration)
											Txt.TextFontName = _root.RootRunArgs.InformationFontName
											Txt.TextFontHeight = 6.0!
											Txt.PinType = SdoShapePinTypes.LeftMiddle
											Txt.Refresh()

											Dim modTerm02_01 As New SdoPoint(po_mid.X - modify, po_mid.Y + modify)
											Dim modTerm02_02 As New SdoPoint(po_mid.X + modify, po_mid.Y)
											Dim rectTerm1 As SdoRectangleShape = AddTerminalRectangleShape(modTerm02_01, modTerm02_02)
											AddTerminalTextShape(rectTerm1.Pin.X, rectTerm1.Pin.Y, "CN-CNT", terminalFsize)

											Dim terminalTextPointList As New List(Of SdoPoint)
											Dim terminalTextList As New List(Of String)
											terminalTextPointList.Add(New SdoPoint(pt_Center.X - modify, pt_Center.Y + rr / 2))
											terminalTextPointList.Add(New SdoPoint(pt_Center.X, pt_Center.Y + rr / 2))

											terminalTextList.Add("U1")
											terminalTextList.Add("U2")

											For i As Integer = 0 To terminalTextPointList.Count - 1
												modTerm01 = New SdoPoint(terminalTextPointList.Item(i).X, terminalTextPointList.Item(i).Y)
												modTerm02 = New SdoPoint(terminalTextPointList.Item(i).X + modify, terminalTextPointList.Item(i).Y - modify)
												rectTerm0 = AddTerminalRectangleShape(modTerm01, modTerm02)
												AddTerminalTextShape(rectTerm0.Pin.X, rectTerm0.Pin.Y, terminalTextList.Item(i), terminalFsize)

											Next

											' Outdoor to CZ-CAPRA1
											Dim pt_uOutdoor As SdoPoint = New SdoPoint(pt_Center.X, pt_Center.Y + rr / 2)
											Dim pt01 As New SdoPoint(pt_uOutdoor.X + 10, pt_uOutdoor.Y + 10)
											Dim pt02 As New SdoPoint(pt01.X + 50, pt01.Y)
											pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
											SetWireLineStyle(pLine)
											pLine.Vertexes.Add(pt_uOutdoor)
											pLine.Vertexes.Add(pt01)
											pLine.Vertexes.Add(pt02)
											pLine.Refresh()

											AddSlushAngleLine(pt01, pt02, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)

											Dim str_Wire As String = _root.TextManager.GetText(TextResourceKeys.モード_操作配線, 1)

											' The default label comes from the text resource. With
											' a SeriparaIO parent, domestic mode appends "へ" to
											' the name, and other modes prefix "To ".
											If isAllControllerConnection Then
												If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
													str_Wire = CentralizedControllerName & "へ"
												Else
													str_Wire = "To " & CentralizedControllerName

												End If
											End If


											Dim Txt2 As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(pt02.X, pt02.Y + 8, str_Wire, ReservedLayerKeys.ControlWiringDecoration)
											Txt2.TextFontName = _root.RootRunArgs.InformationFontName
											Txt2.TextFontHeight = 5.0!
											Txt2.TextColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
											Txt2.PinType = SdoShapePinTypes.RightMiddle
											Txt2.Refresh()

											' Leaves the node loop after the first matching node
											' is drawn.
											Exit For
										End If
									Else


										If (_root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubingSystem.OutdoorUnitDivision.NXSeriesFlag) Then

											If Not topIU Is Nothing Then

												Dim terminalTextPointList As New List(Of SdoPoint)
												Dim terminalTextList As New List(Of String)
												' For NX-series overseas divisions, only "U1" and
												' "U2" boxes are drawn, 27 and 40 to the right of
												' the top unit and 30 in Y from it. They are
												' followed by the wire and its label.
												terminalTextPointList.Add(New SdoPoint(topIU.Shape.Pin.X + 40 - 13, topIU.Shape.Pin.Y + 30))
												terminalTextPointList.Add(New SdoPoint(topIU.Shape.Pin.X + 40, topIU.Shape.Pin.Y + 30))

												terminalTextList.Add("U1")
												terminalTextList.Add("U2")

												For i As Integer = 0 To terminalTextPointList.Count - 1
													Dim modTerm01 As SdoPoint = New SdoPoint(terminalTextPointList.Item(i).X, terminalTextPointList.Item(i).Y)
													Dim modTerm02 As SdoPoint = New SdoPoint(terminalTextPointList.Item(i).X + 13, terminalTextPointList.Item(i).Y - 13)
													If terminalTextList(i).Length <> 0 Then
														If i = 0 OrElse i = 2 Then
															If terminalTextList(i + 1) IsNot Nothing AndAlso terminalTextList(i + 1).Length = 0 Then
																modTerm02.X += 13
															End If
														End If

														Dim rtngl As SdoRectangleShape = AddTerminalRectangleShape(modTerm01, modTerm02)
														AddTerminalTextShape(rtngl.Pin.X, rtngl.Pin.Y, terminalTextList(i))
													End If
												Next

												' Outdoor to CZ-CAPRA1
												Dim pt_uOutdoor As SdoPoint = New SdoPoint(topIU.Shape.Pin.X + 40, topIU.Shape.Pin.Y + 30)
												Dim pt01 As New SdoPoint(pt_uOutdoor.X + 10, pt_uOutdoor.Y + 20)
												Dim pt02 As New SdoPoint(pt01.X + 50, pt01.Y)
												pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
												SetWireLineStyle(pLine)
												pLine.Vertexes.Add(pt_uOutdoor)
												pLine.Vertexes.Add(pt01)
												pLine.Vertexes.Add(pt02)
												pLine.Refresh()

												AddSlushAngleLine(pt01, pt02, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)


												Dim str_Wire As String = _root.TextManager.GetText(TextResourceKeys.モード_操作配線, 1)

												If isAllControllerConnection Then
													If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
														str_Wire = CentralizedControllerName & "へ"
													Else
														str_Wire = "To " & CentralizedControllerName

													End If
												End If


												Dim Txt2 As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(pt02.X, pt02.Y + 8, str_Wire, ReservedLayerKeys.ControlWiringDecoration)
												Txt2.TextFontName = _root.RootRunArgs.InformationFontName
												Txt2.TextFontHeight = 5.0!
												Txt2.TextColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
												Txt2.PinType = SdoShapePinTypes.RightMiddle
												Txt2.Refresh()

												Exit For
											End If

										Else

											If _wire <> 2 AndAlso _wire <> 3 Then Exit For

											Dim otp As OutdoorUnit = Nothing
											' The leftmost outdoor unit, the one with the smallest
											' pin X, anchors the wire.
											For Each otp_p As OutdoorUnit In _tubingSystem.OutdoorUnits
												If otp Is Nothing Then
													otp = otp_p
												Else
													If otp.Shape.Pin.X > otp_p.Shape.Pin.X Then
														otp = otp_p
													End If
												End If
											Next otp_p
											If otp Is Nothing Then Exit For

											' The wire leaves the unit's edge, steps 20 left and
											' 40 back, then runs 70 left. For example, a pin
											' (1000,500) with height 60 gives (1000,470),
											' (980,430), (910,430), with the label at (945,438).
											Dim out_pt0 As New SdoPoint(otp.Shape.Pin.X, otp.Shape.Pin.Y - otp.Shape.Height / 2)
											Dim out_pt1 As New SdoPoint(out_pt0.X - 20, out_pt0.Y - 40)
											Dim out_pt2 As New SdoPoint(out_pt1.X - 70, out_pt1.Y)

											pLine = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
											SetWireLineStyle(pLine)
											pLine.Vertexes.Add(out_pt0)
											pLine.Vertexes.Add(out_pt1)
											pLine.Vertexes.Add(out_pt2)
											pLine.Refresh()

											AddSlushAngleLine(out_pt1, out_pt2, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)
											Dim center_pt As SdoPoint = SdoTools.GetMiddlePoint(out_pt1, out_pt2)

											Dim str_Wire As String = _root.TextManager.GetText(TextResourceKeys.モード_操作配線, 1)

											If isAllControllerConnection Then
												If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
													str_Wire = CentralizedControllerName & "へ"
												Else
													str_Wire = "To " & CentralizedControllerName
												End If

											End If


											Dim Txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(center_pt.X, center_pt.Y + 8, str_Wire, ReservedLayerKeys.ControlWiringDecoration)
											Txt.TextFontName = _root.RootRunArgs.InformationFontName
											Txt.TextFontHeight = 6.0!
											Txt.TextColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
											Txt.PinType = SdoShapePinTypes.CenterMiddle
											Txt.Refresh()

											Exit For
										End If
									End If

								End If
							End If
						Next cln
					End If
				End If

			End If

		End Sub

		Private Sub SetWireLineStyle(ByVal polyShape As SdoPolylineShape)
			' Dashed, in the control-wire colour, at width 1. Clearing the print widths fixes the
			' printed width.
			polyShape.LineStyle = Drawing2D.DashStyle.Dash
			polyShape.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
			polyShape.LineWidth = 1
			polyShape.LinePrintWidth.Items.Clear()
		End Sub


		Private Sub DrawRmModelNumber(ByVal rmPt As SdoPoint, ByVal rm As FixedRemoteController, Optional ByVal offSetFlag As Boolean = False)
			' The model text sits 23 less in Y than the controller. `offSetFlag` moves it 8
			' further, so option texts clear the controller texts. For example, Y 440 gives 417,
			' or 409 with the flag.
			Dim modelPt As New SdoPoint(rmPt.X, rmPt.Y - 15 - 8)
			If offSetFlag Then
				modelPt.Offset(0, -8)
			End If
			Dim Txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(modelPt.X, modelPt.Y, rm.ModelNumber, ReservedLayerKeys.ControlWiringDecoration)
			Txt.TextFontName = _root.RootRunArgs.InformationFontName
			Txt.TextFontHeight = 8.0!
			Txt.PinType = SdoShapePinTypes.CenterMiddle
			Txt.Refresh()
		End Sub

		Private Sub DrawZoneControllerText(ByVal rmPt As SdoPoint, ByVal rm As FixedRemoteController, Optional ByVal offSetFlag As Boolean = False)
			' Placed 38 less in Y, or 46 with the flag. The text drawn is always the literal
			' "ZoneController".
			Dim modelPt As New SdoPoint(rmPt.X, rmPt.Y - 30 - 8)
			If offSetFlag Then
				modelPt.Offset(0, -8)
			End If
			Dim modelNumber As String = rm.ModelNumber
			modelNumber = "ZoneController"
			Dim Txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(modelPt.X, modelPt.Y, modelNumber, ReservedLayerKeys.ControlWiringDecoration)
			Txt.TextFontName = _root.RootRunArgs.InformationFontName
			Txt.TextFontHeight = 8.0!
			Txt.PinType = SdoShapePinTypes.CenterMiddle
			Txt.Refresh()
		End Sub

		Private Sub DrawWirelessRmDecoration(ByVal rmPt As SdoPoint)
			Dim rangVal As Integer = 10
			Dim normalrmSize As Integer = 30

			' RC　無線設置
			Dim radioWave As SdoShape
			radioWave = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
			radioWave.LineColor = PpgGlobalModule.SpgDrawingConfig.WirelessRemoteControllerDecorationColor
			radioWave.LineWidth = 1
			'線幅固定
			radioWave.LinePrintWidth.Items.Clear()
			' Three vertical strokes stand right of the controller, at X+15, X+18 and X+21. They
			' reach 2, 4 and 8 either side of its Y.
			radioWave.Vertexes.Add(rmPt.X + normalrmSize / 2, rmPt.Y + rangVal * 0.2)
			radioWave.Vertexes.Add(rmPt.X + normalrmSize / 2, rmPt.Y - rangVal * 0.2)
			radioWave.Refresh()

			radioWave = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
			radioWave.LineColor = PpgGlobalModule.SpgDrawingConfig.WirelessRemoteControllerDecorationColor
			radioWave.LineWidth = 1
			'線幅固定
			radioWave.LinePrintWidth.Items.Clear()
			radioWave.Vertexes.Add(rmPt.X + normalrmSize / 2 + rangVal * 0.3, rmPt.Y + rangVal * 0.4)
			radioWave.Vertexes.Add(rmPt.X + normalrmSize / 2 + rangVal * 0.3, rmPt.Y - rangVal * 0.4)
			radioWave.Refresh()

			radioWave = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)
			radioWave.LineColor = PpgGlobalModule.SpgDrawingConfig.WirelessRemoteControllerDecorationColor
			radioWave.LineWidth = 1
			'線幅固定
			radioWave.LinePrintWidth.Items.Clear()
			radioWave.Vertexes.Add(rmPt.X + normalrmSize / 2 + rangVal * 0.6, rmPt.Y + rangVal * 0.8)
			radioWave.Vertexes.Add(rmPt.X + normalrmSize / 2 + rangVal * 0.6, rmPt.Y - rangVal * 0.8)
			radioWave.Refresh()
		End Sub

		Private Sub DrawT10Wiring(ByVal rmPt As SdoPoint, ByVal iu As IndoorUnit)

			If Not iu Is Nothing AndAlso iu.Shape IsNot Nothing Then
				' 第2リモコンのT10配線ある場合　室内機から室内機へT10 立上げ&マネキンを作成
				Dim terminalTextList As New List(Of String)
				terminalTextList.Add("T10")
				' A "T10" box is drawn on the unit's right edge.
				drawTrminal(iu.Shape.Pin, iu.Shape.Width / 2, 0, terminalTextList)

				' The route runs from 15 right of the controller, 10 further right, along Y to the
				' unit's level, and on to the unit's edge. For example, controller (460,440) and
				' unit (500,500) 40 wide give (475,440), (485,440), (485,500), (520,500).
				Dim p0 As New SdoPoint(iu.Shape.Pin.X + iu.Shape.Width / 2, iu.Shape.Pin.Y)
				Dim ptLE As New SdoPoint(rmPt.X + 15, rmPt.Y)
				Dim pLine As SdoShape = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)

				pLine.LineStyle = Drawing2D.DashStyle.Dash
				pLine.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
				pLine.LineWidth = 1
				pLine.LinePrintWidth.Items.Clear()

				pLine.Vertexes.Add(ptLE)
				pLine.Vertexes.Add(ptLE.X + 10, ptLE.Y)
				pLine.Vertexes.Add(ptLE.X + 10, p0.Y)
				pLine.Vertexes.Add(p0)
				pLine.Refresh()

				Dim ptSt As New SdoPoint(ptLE.X + 10, ptLE.Y)
				Dim ptEd As New SdoPoint(ptLE.X + 10, p0.Y)
				AddSlushAngleLine(ptSt, ptEd, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)

			End If
		End Sub

		Private Sub DrawRemoteControllerWiring(ByVal rmPt As SdoPoint, ByVal iu As IndoorUnit)
			If Not iu Is Nothing AndAlso iu.Shape IsNot Nothing Then

				' RC-IU 直結の結線
				Dim riPt0 As New SdoPoint((iu.Shape.Pin.X), iu.Shape.Pin.Y - iu.Shape.Height / 2)
				Dim ptRP0 As New SdoPoint(rmPt.X, rmPt.Y + 15 + 6.5)
				Dim ptMP0 As New SdoPoint(rmPt.X, rmPt.Y + 15)
				Dim ptHe0 As Double = (riPt0.Y - ptRP0.Y) / 2


				Dim pL As SdoPolylineShape = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)

				pL.LineStyle = Drawing2D.DashStyle.Dash
				pL.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
				pL.LineWidth = 1

				' 線幅固定
				pL.LinePrintWidth.Items.Clear()

				pL.Vertexes.Add(riPt0)

				Dim topPt1 As SdoPoint = Nothing
				Dim topPt2 As SdoPoint = Nothing
				' The jog of 5 points toward the controller's side. For example, unit (500,500) 40
				' high and controller (460,440) give (495,470.75) and (465,470.75). The slash mark
				' sits on that segment.
				If rmPt.X < iu.Shape.Pin.X Then
					topPt1 = New SdoPoint(riPt0.X - 5, riPt0.Y - ptHe0)
					topPt2 = New SdoPoint(ptRP0.X + 5, riPt0.Y - ptHe0)
					pL.Vertexes.Add(New SdoPoint(riPt0.X - 5, riPt0.Y - ptHe0))
					pL.Vertexes.Add(New SdoPoint(ptRP0.X + 5, riPt0.Y - ptHe0))
				Else
					topPt1 = New SdoPoint(riPt0.X + 5, riPt0.Y - ptHe0)
					topPt2 = New SdoPoint(ptRP0.X - 5, riPt0.Y - ptHe0)
					pL.Vertexes.Add(New SdoPoint(riPt0.X + 5, riPt0.Y - ptHe0))
					pL.Vertexes.Add(New SdoPoint(ptRP0.X - 5, riPt0.Y - ptHe0))
				End If

				pL.Vertexes.Add(ptRP0)
				pL.Vertexes.Add(ptMP0)

				pL.Refresh()

				AddSlushAngleLine(topPt1, topPt2, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)
			End If
		End Sub

		Private Sub DrawStraightWiring(ByVal pt1 As SdoPoint, ByVal pt2 As SdoPoint)

			' 2点間の結線
			Dim pWire As SdoShape
			' The wire is dashed, has a fixed print width, and carries a slash mark at its
			' midpoint.
			pWire = _tubingSystem.SdoPage.Shapes.AddPolyline(ReservedLayerKeys.ControlWiringDecoration)

			pWire.LineStyle = Drawing2D.DashStyle.Dash
			pWire.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
			pWire.LineWidth = 1

			' 線幅固定
			pWire.LinePrintWidth.Items.Clear()

			pWire.Vertexes.Add(pt1)
			pWire.Vertexes.Add(pt2)

			pWire.Refresh()

			AddSlushAngleLine(pt1, pt2, ReservedLayerKeys.ControlWiringDecoration, PpgGlobalModule.SpgDrawingConfig.ControlWire)
		End Sub

		Private Sub DrawRemoteControllerTerminal(ByVal rmPt As SdoPoint, ByVal fixedRm As FixedRemoteController)
			'リモコン端子図を設定
			Dim terminalTextList As New List(Of String)
			' Empty terminal names are skipped. The remaining names form an oblong pair 15 in Y
			' from the controller's centre.
			If fixedRm.ControlTerminal1.Length > 0 Then terminalTextList.Add(fixedRm.ControlTerminal1)
			If fixedRm.ControlTerminal2.Length > 0 Then terminalTextList.Add(fixedRm.ControlTerminal2)
			drawTrminal(rmPt, 0, 15, terminalTextList, True)

			' Controllers that need T10 also get a single "T10" box, 15 right of the centre.
			If fixedRm.IsNeedT10 Then
				terminalTextList.Clear()
				terminalTextList.Add("T10")
				drawTrminal(rmPt, 15, 0, terminalTextList)
			End If

		End Sub

		Private Sub drawTrminal(ByVal basePt As SdoPoint, ByVal offSetX As Double, ByVal offSetY As Double, ByVal textList As List(Of String), Optional ByVal oblongFlag As Boolean = False)
			' The boxes are centred on `basePt` plus the offsets.
			Dim curentPt As New SdoPoint(basePt.X + offSetX, basePt.Y + offSetY)
			Dim textCount As Integer = textList.Count
			Select Case textCount
				' One label draws a 13 by 13 box, or a 26 by 13 oblong with a 6-point font. For
				' example, centre (100,50) gives (93.5,56.5) to (106.5,43.5).
				Case 1
					Dim pt1 As New SdoPoint(curentPt.X - 13 / 2, curentPt.Y + 13 / 2)
					Dim pt2 As New SdoPoint(curentPt.X + 13 / 2, curentPt.Y - 13 / 2)
					If oblongFlag Then
						pt1.X = curentPt.X - 13
						pt2.X = curentPt.X + 13
					End If
					Dim sdorect As SdoRectangleShape = AddTerminalRectangleShape(pt1, pt2)
					Dim sdotext As SdoTextShape = AddTerminalTextShape(sdorect.Pin.X, sdorect.Pin.Y, textList(0))
					If oblongFlag Then
						sdotext.TextFontHeight = 6.0!
						sdotext.Refresh()
					End If
				' Two labels draw two 13-wide boxes that meet at the centre. For example, centre
				' (100,50) gives (87,56.5) to (100,43.5) and (100,56.5) to (113,43.5). Zero, three
				' or more labels draw nothing.
				Case 2
					Dim pt1 As New SdoPoint(curentPt.X - 13, curentPt.Y + 13 / 2)
					Dim pt2 As New SdoPoint(curentPt.X, curentPt.Y - 13 / 2)
					Dim sdorect1 As SdoRectangleShape = AddTerminalRectangleShape(pt1, pt2)
					AddTerminalTextShape(sdorect1.Pin.X, sdorect1.Pin.Y, textList(0))

					Dim pt3 As New SdoPoint(curentPt.X, curentPt.Y + 13 / 2)
					Dim pt4 As New SdoPoint(curentPt.X + 13, curentPt.Y - 13 / 2)
					Dim sdorect2 As SdoRectangleShape = AddTerminalRectangleShape(pt3, pt4)
					AddTerminalTextShape(sdorect2.Pin.X, sdorect2.Pin.Y, textList(1))
				Case 3
				Case 4
			End Select
		End Sub

		Private Function AddRmControllerImageShape(ByVal pt As SdoPoint, ByVal image As Drawing.Image) As SdoImageShape
			Dim sdosize As SdoSize
			' The longer side is fitted to 30. For example, a 60 by 30 image becomes 30 by 15, and
			' a 30 by 60 image becomes 15 by 30.
			If image.Width > image.Height Then
				sdosize = New SdoSize(30, 30 * image.Height / image.Width)
			Else
				sdosize = New SdoSize(30 * image.Width / image.Height, 30)
			End If
			Dim img As SdoImageShape = _tubingSystem.SdoPage.Shapes.AddImage(pt, sdosize, image, ReservedLayerKeys.ControlWiringDecoration)
			img.PinType = SdoShapePinTypes.CenterMiddle
			img.Refresh()
			Return img
		End Function

		Private Function addZoneControllerImageShape(ByVal pt As SdoPoint, ByVal image As Drawing.Image, Optional ByVal adjustY As Double = 0) As SdoImageShape
			' The width is scaled for a height of 60 even when `adjustY` shrinks the height. For
			' example, a 120 by 80 image becomes 90 by 60.
			Dim sdosize As New SdoSize(60 * image.Width / image.Height, 60 - adjustY)
			Dim img As SdoImageShape = _tubingSystem.SdoPage.Shapes.AddImage(pt, sdosize, image, ReservedLayerKeys.ControlWiringDecoration)
			img.PinType = SdoShapePinTypes.CenterMiddle
			img.Refresh()
			Return img
		End Function

		Private Sub DrawZoneControllerModelNumber(ByVal modelPt As SdoPoint, ByVal rm As FixedRemoteController, Optional ByVal offSetFlag As Boolean = False)
			Dim Txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(modelPt.X, modelPt.Y, rm.ModelNumber, ReservedLayerKeys.ControlWiringDecoration)
			Txt.TextFontName = _root.RootRunArgs.InformationFontName
			Txt.TextFontHeight = 5.0!
			Txt.PinType = SdoShapePinTypes.CenterMiddle
			Txt.Refresh()
		End Sub

		Private Function AddTerminalRectangleShape(ByVal pt1 As SdoPoint, ByVal pt2 As SdoPoint) As SdoRectangleShape

			' Terminal boxes go on the terminal layer, so the decoration refresh clears them with
			' the other layers. They have a green outline and a white fill.
			Dim sdorect As SdoRectangleShape = _tubingSystem.SdoPage.Shapes.AddRectangle(pt1, pt2, ReservedLayerKeys.TerminalConnection)

			sdorect.LineColor = Drawing.Color.Green
			sdorect.LinePrintWidth.Items.Clear()
			sdorect.LineWidth = 1
			sdorect.FillDraw = True
			sdorect.FillColor = Drawing.Color.White
			sdorect.PinType = SdoShapePinTypes.CenterMiddle
			sdorect.Refresh()
			Return sdorect
		End Function

		Private Function AddTerminalTextShape(ByVal ptX As Double, ByVal ptY As Double, ByVal tcText As String, Optional ByVal sizeDiff As Integer = 0) As SdoTextShape

			Dim sdoText As SdoTextShape = Nothing

			sdoText = _tubingSystem.SdoPage.Shapes.AddText(ptX, ptY, tcText, ReservedLayerKeys.TerminalConnection)
			sdoText.TextFontName = _root.RootRunArgs.InformationFontName
			' The font is 8 plus `sizeDiff`, or 6 plus it for labels of five or more characters.
			' For example, "CN-CNT" with -2 gets 4, and "U1" gets 8.
			sdoText.TextFontHeight = 8 + sizeDiff
			If tcText.Length >= 5 Then
				sdoText.TextFontHeight = 6 + sizeDiff
			End If
			sdoText.PinType = SdoShapePinTypes.CenterMiddle
			sdoText.Refresh()

			Return sdoText
		End Function

		Protected Sub AddSlushAngleLine(ByVal Pt1 As SdoPoint, ByVal Pt2 As SdoPoint, ByVal layerKey As ReservedLayerKeys, ByVal lineColor As Drawing.Color)

			' Two parallel strokes are drawn centred on the segment's midpoint. Before rotation
			' each spans 5 across and 10 along Y, and they are 5 apart. Both are then rotated by
			' the segment's angle.
			Dim angle As Double = SdoTools.GetLineAngle(Pt1, Pt2)
			Dim centerP As SdoPoint = SdoTools.GetMiddlePoint(Pt1, Pt2)

			Dim _height As Double = 10
			Dim width As Double = 5
			' For example, a horizontal segment (0,0) to (40,0) gives strokes (15,-5) to (20,5)
			' and (20,-5) to (25,5).
			Dim w_Pt1 As New SdoPoint(centerP.X - width, centerP.Y - _height / 2)
			Dim w_Pt2 As New SdoPoint(centerP.X, centerP.Y + _height / 2)
			Dim w_Pt3 As New SdoPoint(centerP.X, centerP.Y - _height / 2)
			Dim w_Pt4 As New SdoPoint(centerP.X + width, centerP.Y + _height / 2)

			w_Pt1 = SdoTools.GetRotationPoint(w_Pt1, centerP, angle)
			w_Pt2 = SdoTools.GetRotationPoint(w_Pt2, centerP, angle)
			w_Pt3 = SdoTools.GetRotationPoint(w_Pt3, centerP, angle)
			w_Pt4 = SdoTools.GetRotationPoint(w_Pt4, centerP, angle)

			Dim w_line1 As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(w_Pt1, w_Pt2, layerKey)
			Dim w_line2 As SdoShape = _tubingSystem.SdoPage.Shapes.AddLine(w_Pt3, w_Pt4, layerKey)

			w_line1.LineColor = lineColor
			w_line1.LineWidth = 1
			w_line1.Refresh()

			w_line2.LineColor = lineColor
			w_line2.LineWidth = 1
			w_line2.Refresh()
		End Sub

		Protected Overridable Sub AddSlush(ByVal pt As SdoPoint, ByVal count As Integer, ByVal layerKey As ReservedLayerKeys, ByVal lineColor As Drawing.Color, Optional ByVal horizontal As Boolean = True)
			Dim x As Double, y As Double, wd As Double, ht As Double, kakudo As Double
			Dim LP_w As SdoLineShape = Nothing

			' The horizontal form uses strokes 5 wide and 10 tall, stepped 5 in X. The vertical
			' form uses strokes 10 wide and 5 tall, stepped 5 in Y.
			If horizontal Then
				x = pt.X - ht / 2 + wd / 2
				y = pt.Y
				kakudo = 10
				wd = 5
				ht = wd * count
			Else
				x = pt.X
				y = pt.Y - ht / 2 + wd / 2
				kakudo = 5
				wd = 10
				ht = kakudo * count
			End If

			For index As Integer = 0 To count - 1
				If horizontal Then
					LP_w = _tubingSystem.SdoPage.Shapes.AddLine(x - wd / 2, y - kakudo / 2, x + wd / 2, y + kakudo / 2, layerKey)
					x = x + wd

				Else
					LP_w = _tubingSystem.SdoPage.Shapes.AddLine(x - wd / 2, y - kakudo / 2, x + wd / 2, y + kakudo / 2, layerKey)
					y = y + kakudo

				End If

				' An empty colour falls back to the layer's colour. Layers other than these two
				' keep the line's default colour.
				If lineColor = Drawing.Color.Empty Then
					Select Case layerKey
						Case ReservedLayerKeys.ControlWiringDecoration
							LP_w.LineColor = PpgGlobalModule.SpgDrawingConfig.ControlWire
						Case ReservedLayerKeys.GroupControlWire
							LP_w.LineColor = PpgGlobalModule.SpgDrawingConfig.GroupingWire
					End Select
				Else
					LP_w.LineColor = lineColor
				End If
				LP_w.LineWidth = 1
				LP_w.Refresh()

			Next

		End Sub

		Public Overridable Sub RefreshGroupControlWires()

			Dim i As Integer
			Dim counter As Integer
			Dim W As Integer, s As Integer, E As Integer, n As Integer
			Dim CBForm(,) As Integer
			Dim j As Integer
			Dim insPt As New SdoPoint
			Dim prvBkPt As New Drawing.Point
			Dim basPt As New SdoPoint(0, 0)

			_root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)

			' In domestic mode the block count grows to cover the largest X or Y block index of
			' any grouped indoor unit. For example, a count of 3 and a unit at block (4,1) make
			' the count 5.
			If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
				' CBS CBを増やす
				Dim n_CBS As Integer = _tubingSystem.CanvasBlockCount - 1
				For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
					If iu.ControlWiringGroupKey > 0 Then
						If n_CBS >= iu.BlockIndex.X AndAlso n_CBS >= iu.BlockIndex.Y Then
						Else
							n_CBS = Math.Max(iu.BlockIndex.X, iu.BlockIndex.Y)
						End If

					End If
				Next
				If n_CBS > _tubingSystem.CanvasBlockCount - 1 Then _tubingSystem.CanvasBlockCount = n_CBS + 1
			End If

			' The canvas is split into 200-unit blocks. `\` is integer division. For example, a
			' border Y2 of 900 gives row 4, clamped to the last block.
			n = CInt(_tubingSystem.BorderRect.Y2 - 100) \ 200
			If n > _tubingSystem.CanvasBlockCount - 1 Then n = _tubingSystem.CanvasBlockCount - 1
			s = CInt(_tubingSystem.BorderRect.Y1 + 100) \ 200
			W = CInt(_tubingSystem.BorderRect.X1) \ 200
			E = CInt(_tubingSystem.BorderRect.X2) \ 200
			If E > _tubingSystem.CanvasBlockCount - 1 Then E = _tubingSystem.CanvasBlockCount - 1

			' The grid holds one group number per block. A unit written later overwrites an
			' earlier unit in the same block.
			ReDim CBForm(_tubingSystem.CanvasBlockCount - 1, _tubingSystem.CanvasBlockCount - 1)
			For i = 0 To _tubingSystem.CanvasBlockCount - 1
				For j = 0 To _tubingSystem.CanvasBlockCount - 1
					CBForm(i, j) = 0
				Next j
			Next

			' CBFormに制御施工グループ番号を設定する
			counter = _tubingSystem.IndoorUnits.GetMaxControlWiringGroupKey

			For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
				If iu.ControlWiringGroupKey > 0 Then
					CBForm(iu.BlockIndex.X, iu.BlockIndex.Y) = iu.ControlWiringGroupKey
				End If
			Next


			' Each group number is handled in turn. Its blocks are scanned from row `n` down to
			' `s` and from column `W` to `E`. The first block found is only remembered. Every
			' later block is linked to the previous one.
			For n1 As Integer = 1 To counter
				Dim firstFlag As Boolean = False
				For j = n To s Step -1
					For i = W To E
						If CBForm(i, j) = n1 Then
							' This is the block's centre. For example, block (2,3) gives
							' (500,700), and dividing by 200 gives back (2,3).
							Dim nowPt As New SdoPoint((i * 200 + 100), j * 200 + 100)
							Dim newBkPt As New Drawing.Point(CInt(nowPt.X) \ 200, CInt(nowPt.Y) \ 200)
							If Not firstFlag Then
								firstFlag = True
								GoTo FirstFg
							End If

							Dim n_line As SdoShape
							' From the previous centre, a diagonal goes 30 each way, then a
							' horizontal leg toward +100. The leg is shortened by 10 when the
							' blocks are not side by side.
							n_line = _tubingSystem.SdoPage.Shapes.AddLine(insPt.X, insPt.Y, insPt.X + 30, insPt.Y - 30, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)
							n_line.LineColor = PpgGlobalModule.SpgDrawingConfig.GroupingWire
							n_line.LineWidth = 1

							Dim prvOfset As New SdoPoint(insPt.X + 100, insPt.Y - 30)
							If newBkPt.X <> prvBkPt.X + 1 Then prvOfset.X -= 10

							Dim p_line As SdoShape
							p_line = _tubingSystem.SdoPage.Shapes.AddLine(prvOfset.X, prvOfset.Y, insPt.X + 30, insPt.Y - 30, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)
							p_line.LineColor = PpgGlobalModule.SpgDrawingConfig.GroupingWire
							p_line.LineWidth = 1
							basPt.X = (insPt.X + 30 + insPt.X + 100) / 2
							basPt.Y = insPt.Y - 30
							' For side-by-side blocks in one row, the label moves 35. The second
							' label is then skipped, since one label serves both.
							If newBkPt.Y = prvBkPt.Y And newBkPt.X = prvBkPt.X + 1 Then
								basPt.X += 35
							End If

							AddSlush(basPt, 2, ReservedLayerKeys.GroupControlWire, Drawing.Color.Empty)
							basPt.Y -= 5

							Dim txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(basPt.X, basPt.Y, "*" + n1.ToString, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)
							txt.TextFontName = _root.RootRunArgs.InformationFontName
							txt.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)
							txt.PinType = SdoShapePinTypes.CenterTop
							txt.Refresh()

							n_line = _tubingSystem.SdoPage.Shapes.AddLine(nowPt.X, nowPt.Y, nowPt.X - 30, nowPt.Y - 30, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)
							n_line.LineColor = PpgGlobalModule.SpgDrawingConfig.GroupingWire
							n_line.LineWidth = 1

							prvOfset = New SdoPoint(nowPt.X - 100, nowPt.Y - 30)
							If newBkPt.X <> prvBkPt.X + 1 Then prvOfset.X += 10
							p_line = _tubingSystem.SdoPage.Shapes.AddLine(prvOfset.X, prvOfset.Y, nowPt.X - 30, nowPt.Y - 30, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)
							p_line.LineColor = PpgGlobalModule.SpgDrawingConfig.GroupingWire
							p_line.LineWidth = 1
							If newBkPt.Y = prvBkPt.Y And newBkPt.X = prvBkPt.X + 1 Then
								' same line
							Else
								basPt.X = (nowPt.X - 30 + nowPt.X - 100) / 2
								basPt.Y = nowPt.Y - 30
								AddSlush(basPt, 2, ReservedLayerKeys.GroupControlWire, Drawing.Color.Empty)
								basPt.Y -= 5

								Dim txt2 As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(basPt.X, basPt.Y, "*" + n1.ToString, PpgGlobalModule.ReservedLayerKeys.GroupControlWire)
								txt2.TextFontName = _root.RootRunArgs.InformationFontName
								txt2.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)
								txt2.PinType = SdoShapePinTypes.CenterTop
								txt2.Refresh()
							End If
FirstFg:
							insPt = nowPt
							prvBkPt = newBkPt
						End If
					Next i
				Next j
			Next n1

		End Sub

		''' <summary>
		''' Empty in this class. A call made through this type has no effect.
		''' </summary>
		Public Overridable Sub RefreshPowerSupplyWiringDecoration()

		End Sub

		''' <summary>
		''' 配管Sizeupロジック
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub SetTubeSize(ByVal tb As Tube)
			Dim frontRelatedKind As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
			Dim endRelatedKind As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
			Dim tubeSizeTable As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
			Dim capacity As Double = 0
			Dim tubeSizitem As FixedTubeSizeTableItem = Nothing
			Dim exceptCheck As Boolean = False

			' 上流大経路はここで除外
			If _tubingSystem.Connection.CheckSSVSplitDownStream(tb) Then

			Else
				' When the SSV split check is true, the method changes nothing, not even
				' `BaseMaster`. Otherwise `BaseMaster` is cleared first, so only this method's
				' lookup sets it.
				tb.BaseMaster = Nothing
				Dim frontRelatedTube As Tube = tb
				Dim backRelatedTube As Tube = tb
				' The output parameters give the object kind at each end, skipping up-down and
				' riser tubes. The upstream object is `frontRelatedTube.InItems(0)` and the
				' downstream object is `backRelatedTube.OutItems(0)`.
				_tubingSystem.Connection.GetTubeConnectObject_exclusionUpdownandRiser(tb, frontRelatedKind, frontRelatedTube, endRelatedKind, backRelatedTube)

				Dim tableKey As Integer
				If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
					If frontRelatedKind = PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット Then
						' With more than one ice unit, the maximum or minimum sizes are chosen by
						' comparing total horsepower with `HPBorder`. For example, 20 against a
						' border of 16 takes the maximum sizes. `Exit Sub` skips the SSV step.
						If _tubingSystem.IceThermalStorageUnits.Count > 1 Then
							Dim ict As IceThermalStorageUnit = CType(frontRelatedTube.InItems(0), IceThermalStorageUnit)
							If ict.Master IsNot Nothing Then

								Dim HPTotal As Double = _tubingSystem.TotalHorsePower
								Dim gas As Decimal = 0
								Dim liq As Decimal = 0

								If HPTotal >= ict.Master.HPBorder Then
									gas = ict.Master.GasPipeSizeMax
									liq = ict.Master.LiquidPipeSizeMax
								Else
									gas = ict.Master.GasPipeSizeMin
									liq = ict.Master.LiquidPipeSizeMin
								End If

								If gas > 0 And liq > 0 Then
									tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(gas), Convert.ToDouble(liq), 0)
									If tb.BaseMaster IsNot Nothing Then
										Exit Sub
									End If
								End If
							End If

						Else
							tubeSizeTable = FixedDatas.TubeSizeTable_MainTube
						End If
					End If

					' Exactly four indoor units with branches at both ends use the division's
					' double-twin sizes. The `GoTo` skips the table lookup and the SSV step.
					If _tubingSystem.IndoorUnits.Count = 4 AndAlso frontRelatedKind = PpgGlobalModule.ObjectTypeKeys.分岐菅 And endRelatedKind = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
						If _tubingSystem.OutdoorUnitDivision.DoubleTwinGasPipeSize > 0 And _tubingSystem.OutdoorUnitDivision.DoubleTwinLiquidPipeSize > 0 Then
							tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(_tubingSystem.OutdoorUnitDivision.DoubleTwinGasPipeSize), Convert.ToDouble(_tubingSystem.OutdoorUnitDivision.DoubleTwinLiquidPipeSize), 0)
							If tb.BaseMaster IsNot Nothing Then
								GoTo EndOfClass
							End If
						End If
					End If
				End If


				If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubingSystem.OutdoorUnits.Count > 1 AndAlso tb.IsMainTube = True Then
					tubeSizeTable = FixedDatas.TubeSizeTable_MainTube
					capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
				End If

				' The key is the division's table key, or 0 without a division. It is replaced by
				' the typical outdoor master's key when that key is positive.
				tableKey = If(_tubingSystem.OutdoorUnitDivision IsNot Nothing, _tubingSystem.OutdoorUnitDivision.TubingTableKey, 0)
				If _tubingSystem.OutdoorUnits.Typical.Master.TubingTableKey > 0 Then
					tableKey = _tubingSystem.OutdoorUnits.Typical.Master.TubingTableKey
				End If

				If tubeSizeTable Is Nothing Then
					Select Case frontRelatedKind
						Case PpgGlobalModule.ObjectTypeKeys.室外機
							' With an outdoor unit upstream, the sizes are taken from that unit's
							' master: the reducer sizes when a reducer is connected, otherwise the
							' 3-way or 2-way sizes.
							Dim otp As OutdoorUnit = CType(frontRelatedTube.InItems(0), OutdoorUnit)
							If otp.Master IsNot Nothing Then
								If otp.ReducerConnected Then
									tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(otp.Master.ReducerGasPipeSize), Convert.ToDouble(otp.Master.ReducerLiquidPipeSize), 0)
								Else
									If otp.Master.Is3Way Then
										If otp.Master.GasPipeSize > 0 And otp.Master.LiquidPipeSize > 0 And otp.Master.DischargePipeSize > 0 Then
											tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(otp.Master.GasPipeSize), Convert.ToDouble(otp.Master.LiquidPipeSize), Convert.ToDouble(otp.Master.DischargePipeSize))
										End If
									Else
										If otp.Master.GasPipeSize > 0 And otp.Master.LiquidPipeSize > 0 Then
											tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(otp.Master.GasPipeSize), Convert.ToDouble(otp.Master.LiquidPipeSize), 0)
										End If
									End If
								End If
							End If

							' When no master resulted, the table is chosen by what lies
							' downstream. An indoor unit downstream uses its own fixed sizes
							' instead of a table.
							If tb.Master Is Nothing Then
								capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)

								Select Case endRelatedKind
									Case PpgGlobalModule.ObjectTypeKeys.分岐菅
										tubeSizeTable = FixedDatas.TubeSizeTable_OutdoorToBranch
									Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
										tubeSizeTable = FixedDatas.TubeSizeTable_OutdoorToHeader
									Case PpgGlobalModule.ObjectTypeKeys.室内機
										With CType(backRelatedTube.OutItems(0), IndoorUnit)
											If .Master IsNot Nothing Then
												If .Master.GasPipeSize > 0 And .Master.LiquidPipeSize > 0 Then
													tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(.Master.GasPipeSize), Convert.ToDouble(.Master.LiquidPipeSize), 0)
												End If
											End If

										End With
								End Select
							End If
						Case PpgGlobalModule.ObjectTypeKeys.分岐菅, PpgGlobalModule.ObjectTypeKeys.トリプル, PpgGlobalModule.ObjectTypeKeys.ヘッダー, PpgGlobalModule.ObjectTypeKeys.電磁弁, PpgGlobalModule.ObjectTypeKeys.集合電磁弁, PpgGlobalModule.ObjectTypeKeys.HRBox, PpgGlobalModule.ObjectTypeKeys.レデューサー

							' 能力算出　(自分のTubeがメインTubeに属しているならば室外機から。それ以外の場合は下流から算出)
							If _tubingSystem.MainTubes.Contains(tb) Then
								If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
									If _root.ActiveDocument IsNot Nothing Then
										capacity = CType(IIf(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz), Double)
									End If
								Else
									capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
								End If
							Else
								capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tb, False, Nothing)
							End If

							Select Case endRelatedKind
								' Ice-unit and triple ends choose no table, so these tubes stay
								' unsized.
								Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
								Case PpgGlobalModule.ObjectTypeKeys.トリプル
								Case PpgGlobalModule.ObjectTypeKeys.分岐菅
									' A main tube uses the main table only if that table holds at
									' least one row with this key.
									If tb.IsMainTube Then
										For Each fti As FixedTubeSizeTableItem In FixedDatas.TubeSizeTable_MainTube.Values
											If fti.TableKey = tableKey Then
												tubeSizeTable = FixedDatas.TubeSizeTable_MainTube
												Exit For
											End If
										Next
									End If

									If tubeSizeTable Is Nothing Then
										Dim br As Branch = CType(backRelatedTube.OutItems(0), Branch)
										If br.IsConnectOutdoorUnit Then
											capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
											tubeSizeTable = FixedDatas.TubeSizeTable_OutdoorToBranch

										Else


											' For these two 3-way groups in domestic mode, `Exit
											' Select` leaves the downstream-kind `Select`. This
											' skips the default table, the HR box rule and the ice
											' rule.
											If frontRelatedKind = PpgGlobalModule.ObjectTypeKeys.電磁弁 AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
												If (_tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse _
											 _tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
													capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(br, False, Nothing)
													tubeSizeTable = FixedDatas.TubeSizeTable_SolenoidToBranch
													Exit Select
												End If
											End If

											If frontRelatedKind = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
												If (_tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse _
											 _tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
													capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(br, False, Nothing)

													If tb.Type = PpgGlobalModule.TubeTypes._2Way Then
														tubeSizeTable = FixedDatas.TubeSizeTable_SolenoidToBranch
													Else

														tubeSizeTable = FixedDatas.TubeSizeTable_BranchToBranch
													End If

													Exit Select
												End If
											End If

											'分岐菅に接続される2WAY分岐菅の容量計算時はマイナスにならないように設定する

											capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(br, False, Nothing)
											tubeSizeTable = FixedDatas.TubeSizeTable_BranchToBranch

											' HRBox　連結時サイズテーブルを制御Box同士用にかえる
											If _root.HRBoxSupported Then
												If (frontRelatedKind = PpgGlobalModule.ObjectTypeKeys.HRBox AndAlso _tubingSystem.Connection.GetBottomConnectedObjectType(br, PpgGlobalModule.ObjectTypeKeys.室内機) = True) Then
													If br.InItems.Count = 2 Then
														Dim btb1 As Tube = CType(br.InItems(0), Tube)
														Dim btb2 As Tube = CType(br.InItems(1), Tube)
														' レデューサーを超えた場合の処理...
														If _tubingSystem.Connection.CheckTubeConnectObject(btb1, False) = PpgGlobalModule.ObjectTypeKeys.HRBox AndAlso _tubingSystem.Connection.CheckTubeConnectObject(btb2, False) = PpgGlobalModule.ObjectTypeKeys.HRBox Then
															If btb1.InItems(0).Equals(btb2.InItems(0)) Then
																If CType(btb1.InItems(0), HRBox).Master.SetFlag Then
																	Dim sizeupFlg As Boolean = True
																	Dim validIndoorUnitFuncType As PpgGlobalModule.HRBoxFunctionPointKeys = CType(btb1.InItems(0), HRBox)(btb1)
																	Dim validIndoorUnitFuncType_2 As PpgGlobalModule.HRBoxFunctionPointKeys = CType(btb2.InItems(0), HRBox)(btb2)

																	' When both function points are above `ControlBox2`,
																	' size-up is refused in two cases: a first point of
																	' 2 to 5 with a second above 5, and a first point of
																	' 6 to 9 with a second below 6. Refusing clears the
																	' table.
																	If validIndoorUnitFuncType > HRBoxFunctionPointKeys.ControlBox2 AndAlso validIndoorUnitFuncType_2 > HRBoxFunctionPointKeys.ControlBox2 Then
																		Select Case validIndoorUnitFuncType
																			Case HRBoxFunctionPointKeys.ControlBox2 To HRBoxFunctionPointKeys.ControlBox5
																				' HR Box 4台以下の場合室内機同士もサイズアップしない
																				If validIndoorUnitFuncType_2 > HRBoxFunctionPointKeys.ControlBox5 Then
																					sizeupFlg = False
																				End If
																			Case HRBoxFunctionPointKeys.ControlBox6 To HRBoxFunctionPointKeys.ControlBox9
																				If validIndoorUnitFuncType_2 < HRBoxFunctionPointKeys.ControlBox6 Then
																					sizeupFlg = False
																				End If

																		End Select
																	End If

																	If Not sizeupFlg Then
																		tubeSizeTable = Nothing
																		Exit Select
																	End If
																Else
																	' A master without the set flag uses half the
																	' downstream capacity. For example, 22.4 becomes
																	' 11.2, looked up in the solenoid-to-indoor table.
																	capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(br, False, Nothing)
																	capacity = capacity / 2
																	tubeSizeTable = FixedDatas.TubeSizeTable_SolenoidToIndoor
																	Exit Select

																End If
															Else
																' Inputs from different HR boxes clear the table, so
																' the tube is left unsized.
																tubeSizeTable = Nothing
																Exit Select

															End If
														End If
													End If
												End If
											End If

										End If

										If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
											' アイシング対応　分岐菅
											If _tubingSystem.IceThermalStorageUnits.Count > 0 Then
												' Runs after the branch logic above and can replace
												' its table. The upstream object must be a Branch,
												' and both of its inputs must be tubes.
												Dim brFirst As Branch = TryCast(frontRelatedTube.InItems(0), Branch)
												If brFirst IsNot Nothing AndAlso brFirst.InItems.Count = 2 AndAlso TypeOf brFirst.InItems(0) Is Tube AndAlso TypeOf brFirst.InItems(1) Is Tube Then
													Dim btb1 As Tube = CType(brFirst.InItems(0), Tube)
													Dim btb2 As Tube = CType(brFirst.InItems(1), Tube)
													If btb1.InItems.Count > 0 AndAlso TypeOf btb1.InItems(0) Is IceThermalStorageUnit AndAlso btb2.InItems.Count > 0 AndAlso TypeOf btb2.InItems(0) Is IceThermalStorageUnit Then
														' メインテーブル参照
														tubeSizeTable = FixedDatas.TubeSizeTable_MainTube
													Else
														If btb1.IsMainTube OrElse btb2.IsMainTube Then
															'※必要
															tubeSizeTable = FixedDatas.TubeSizeTable_MainTube

														End If

													End If
												End If
											End If
										End If
									End If
								Case PpgGlobalModule.ObjectTypeKeys.レデューサー
									If tb.IsMainTube Then
										For Each fti As FixedTubeSizeTableItem In FixedDatas.TubeSizeTable_MainTube.Values
											If fti.TableKey = tableKey Then
												tubeSizeTable = FixedDatas.TubeSizeTable_MainTube
												Exit For
											End If
										Next
									End If
									If tubeSizeTable Is Nothing Then
										tubeSizeTable = FixedDatas.TubeSizeTable_BranchToBranch
									End If
								Case PpgGlobalModule.ObjectTypeKeys.室内機
									' 定格値Ｓｉｚｅ指定の場合は無条件でサイズを指定する
									Dim indr As IndoorUnit = CType(backRelatedTube.OutItems(0), IndoorUnit)
									' An indoor master with both sizes fixed is used directly.
									' Otherwise the table depends on the upstream kind.
									If indr.Master IsNot Nothing Then
										If indr.Master.GasPipeSize > 0 And indr.Master.LiquidPipeSize > 0 Then
											tb.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(indr.Master.GasPipeSize), Convert.ToDouble(indr.Master.LiquidPipeSize), 0)
										End If
									End If

									If tb.Master Is Nothing Then
										Select Case frontRelatedKind
											Case PpgGlobalModule.ObjectTypeKeys.電磁弁, PpgGlobalModule.ObjectTypeKeys.集合電磁弁
												tubeSizeTable = FixedDatas.TubeSizeTable_SolenoidToIndoor
											Case PpgGlobalModule.ObjectTypeKeys.HRBox
												tubeSizeTable = FixedDatas.TubeSizeTable_SolenoidToIndoor
											Case Else
												tubeSizeTable = FixedDatas.TubeSizeTable_BranchToIndoor
										End Select

									End If

								Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
									tubeSizeTable = FixedDatas.TubeSizeTable_BranchToHeader
								Case PpgGlobalModule.ObjectTypeKeys.電磁弁
									If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
										' 電磁弁後段が分岐菅　かつ　上流経路による大径小径切分け条件が合わない場合
										If (_tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse _
											 _tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
											' Past the valve, an indoor unit selects the plain
											' branch-to-solenoid table and a branch selects the
											' main-route table. Anything else leaves the table
											' empty, and `Exit Select` skips the default below.
											Dim sv As SolenoidValve = CType(backRelatedTube.OutItems(0), SolenoidValve)
											If sv.OutItems.Count > 0 AndAlso TypeOf sv.OutItems(0) Is Tube Then
												Dim thistube As Tube = CType(sv.OutItems(0), Tube)
												If thistube.OutItems.Count > 0 AndAlso TypeOf thistube.OutItems(0) Is IndoorUnit Then
													' 2号経路
													tubeSizeTable = FixedDatas.TubeSizeTable_BranchToSolenoid
												ElseIf (thistube.OutItems.Count > 0 AndAlso TypeOf thistube.OutItems(0) Is Branch) Then
													' 3号経路
													tubeSizeTable = FixedDatas.TubeSizeTable_BranchToSolenoid_Main
												End If
											End If
											Exit Select
										End If
									End If

									tubeSizeTable = FixedDatas.TubeSizeTable_BranchToSolenoid
								Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
									tubeSizeTable = FixedDatas.TubeSizeTable_BranchToCompound
								Case PpgGlobalModule.ObjectTypeKeys.HRBox
									tubeSizeTable = FixedDatas.TubeSizeTable_BranchToCompound
									capacity = 0
									' Capacity is the sum of the 50 Hz cooling of distinct
									' downstream indoor units. For example, 5.6 and 7.1, with one
									' unit listed twice, give 12.7.
									Dim backHRBox As HRBox = CType(backRelatedTube.OutItems(0), HRBox)
									Dim cncList As New List(Of IndoorUnit)
									For Each inite As IndoorUnit In _tubingSystem.Connection.GetBottomConnectedIndoorUnits(backHRBox)
										If Not cncList.Contains(inite) Then
											cncList.Add(inite)
											capacity += inite.Master.Cool50Hz
										End If
									Next inite
							End Select
					End Select
				End If

				' サイズ検合
				If tb.Master Is Nothing AndAlso tubeSizeTable IsNot Nothing Then

					If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
						' In domestic mode with ice units and the main table, capacity is
						' recomputed from the outdoor side.
						If _tubingSystem.IceThermalStorageUnits.Count > 0 AndAlso tubeSizeTable Is FixedDatas.TubeSizeTable_MainTube Then
							' メインチューブで氷蓄熱ユニットが有る場合は、外部ロジックでルートマスタから大径小径をセットするので、除外
							If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
								If _root.ActiveDocument IsNot Nothing Then
									capacity = CType(IIf(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz), Double)
								End If

							Else
								capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
							End If
						End If
					End If

					tubeSizitem = Nothing
					exceptCheck = False
					' Rows must have this key and a nonzero gas size for the tube's type. The
					' result is the last such row whose capacity is at most `capacity`, or the
					' first row when `capacity` is below all of them. For example, rows of 10, 20
					' and 30 with capacity 15 give 10, with 20 give 20, and with 5 give 10.
					For Each fti As FixedTubeSizeTableItem In tubeSizeTable.Values
						If fti.TableKey = tableKey Then
							If (tb.Type = PpgGlobalModule.TubeTypes._3Way And fti.GasPipeSize3Way > 0) Or (tb.Type = PpgGlobalModule.TubeTypes._2Way And fti.GasPipeSize > 0) Then
								exceptCheck = True
								If capacity < fti.Capacity Then
									If tubeSizitem Is Nothing Then
										tubeSizitem = fti
										Exit For
									Else
										Exit For
									End If
								Else
									tubeSizitem = fti
								End If
							End If
						Else
							' Once rows with this key have been seen, the first row with a
							' different key ends the scan. Rows sharing a key must therefore be
							' contiguous.
							If exceptCheck Then
								Exit For
							End If
						End If
					Next fti
					If tubeSizitem IsNot Nothing Then
						With tubeSizitem
							' A 2-way tube needs the gas and liquid sizes. Any other type needs
							' all three 3-way sizes to be positive.
							If tb.Type = PpgGlobalModule.TubeTypes._2Way Then
								If .GasPipeSize > 0 And .LiquidPipeSize > 0 Then
									tb.BaseMaster = FixedDatas.Tubes.Find(.GasPipeSize, .LiquidPipeSize, 0)
								End If
							Else
								If .GasPipeSize3Way > 0 And .LiquidPipeSize3Way > 0 And .DischargePipeSize3Way > 0 Then
									tb.BaseMaster = FixedDatas.Tubes.Find(.GasPipeSize3Way, .LiquidPipeSize3Way, .DischargePipeSize3Way)
								End If
							End If
						End With

					End If

				End If


				' This point is reached only when the lookups above produced a master. The `Exit
				' Sub` and `GoTo` paths bypass it.
				If tb.BaseMaster IsNot Nothing Then
					' ■　SSVの大径・小径管サイズの情報を処理開始のチューブまで押し戻す
					SetSSVTubeSize(tb, tb.BaseMaster)
				End If

			End If
EndOfClass:
		End Sub

		''' <summary>
		''' 上下兼用管のベースマスターセット
		''' </summary>
		''' <remarks></remarks>
		Public Overridable Sub SetUpDownTubeBaseMaster(tb As Tube)

		End Sub


		''' <summary>
		''' SSV追加時の径設定を異大径上流連結箇所に波及させる
		''' </summary>
		''' <param name="tb"></param>
		''' <remarks></remarks>
		Friend Sub SetSSVTubeSize(ByVal tb As Tube, ByVal ftb As FixedTube)
			' When `GetSSVTubes` returns true, every tube it lists gets `tb`'s `BaseMaster`.
			Dim ssvTubeList As New List(Of Tube)

			' 孫Tube取得
			If _tubingSystem.Connection.GetSSVTubes(tb, ssvTubeList, False) Then
				For Each ast As Tube In ssvTubeList
					ast.BaseMaster = tb.BaseMaster
				Next
			End If
		End Sub

	End Class

End Namespace

' Rebuilds the power-supply wiring on the drawing from the pin positions of the system's outdoor
' units, indoor units and ice thermal storage units. It first clears every existing power wiring
' object and updates the system border. AutoPowerSupplyWiring then picks one of two layouts. For
' the PAC_E outdoor group with a wiring type other than 2-wire or 0, one wire runs from the
' typical outdoor unit to a switch, and the single-phase indoor units are chained row by row,
' reversing direction at each row. Otherwise each outdoor and storage unit gets its own short wire
' and switch, and the single-phase and three-phase indoor units are each chained from a switch
' near the left border. Every wire is built the same way: add a PowerWire, add a right-angle
' polyline on the PowerSupplyWiring layer, link the two, initialize the polyline through
' SdoWrapper with the wire type, add vertices, then Refresh.
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class TubingSystem
    Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

    ''' <summary>
    ''' XY選択した電源配線をもとに、電源配線を自動で生成する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AutoPowerSupplyWiring()

        ' These locals are overwritten by every wire and switch built below, so at any moment they
        ' hold only the most recently created wire, polyline, switch image and vertex.
        Dim powerWire As PowerWire = Nothing '電源配線
        Dim powerSwitch As PowerSwitch = Nothing '電スイッチ
        Dim polyline As SdoPolylineShape = Nothing '配線形状
        Dim image As SdoImageShape = Nothing 'イメージ
        Dim point As SdoPoint
        ' Offset in drawing units. Wires leave a unit pin 10 to one side, border runs sit 10
        ' inside the frame, and the first wire's horizontal leg uses five times this value.
        Dim spacingX As Integer = 10

        '全配線削除
        Me.Drawing.ClearPowerWiringObjects()

        '枠線整理
        Me.UpdateSystemBorder()

        ' When there is no outdoor division, the only effects are the clearing and the border
        ' update above; no wiring is drawn and the decoration refresh at the end is skipped.
        If Me.OutdoorUnitDivision Is Nothing = False Then
            ' 電源の位置と高さを取得するSortedList(Y,X)
            Dim powerSupplys As New SortedList(Of Double, Double)

            ' 室内機の位置（Y,室内機オブジェクト）
            Dim indoors As SortedList(Of Integer, IndoorUnit) = Nothing
            ' Chained layout: taken only for the PAC_E group with a wiring type that is neither
            ' 2-wire nor 0. Any other combination, including a type of 0, goes to the per-unit
            ' layout in the Else branch.
            If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ _
                                                    And Me.PowerSupplyWiringType <> PowerSupplyWiringTypeKeys.電源配線2線式 _
                                                    And Me.PowerSupplyWiringType <> 0 Then
                '2016/06/15 add 電源配線を3線式で接続 START

                ' 最大Y
                Dim maxPinY As Double = 0.0R
                ' 最小Y
                Dim minPinY As Double = Double.MaxValue

                ' 代表室外機
                Dim RepOutdoorUnit = Me._outdoorUnits.Typical
                ' 電源発配線X方向
                Dim powerSupplyX As Integer = 0
                ' 電源発配線Y方向
                Dim powerSupplyY As Integer = 0

                ' 高さ見極め
                For Each indoorUnit As IndoorUnit In Me._indoorUnits

                    ' Y最大
                    If indoorUnit.Shape.Pin.Y > maxPinY Then
                        maxPinY = indoorUnit.Shape.Pin.Y
                    End If
                    ' Y最小
                    If indoorUnit.Shape.Pin.Y < minPinY Then
                        minPinY = indoorUnit.Shape.Pin.Y
                    End If

                    ' 代表室外機より高い位置にあるか
                    If indoorUnit.Shape.Pin.Y > RepOutdoorUnit.Shape.Pin.Y Then
                        ' Y方向設定
                        powerSupplyY = powerSupplyY Or &H1
                    End If
                    ' powerSupplyY is a bitmask. Bit 1 is set when some indoor unit has a larger
                    ' pin Y than the typical outdoor unit, and bit 2 when some unit has a smaller
                    ' pin Y. Both bits (3) mean units lie on both sides vertically.
                    If indoorUnit.Shape.Pin.Y < RepOutdoorUnit.Shape.Pin.Y Then
                        ' 室内機の位置にあるか
                        powerSupplyY = powerSupplyY Or &H2
                    End If
                    ' Only units at exactly the outdoor unit's Y feed powerSupplyX: bit 1 for a
                    ' smaller X and bit 2 for a larger X. The test is exact Double equality, so a
                    ' pin off by 0.5 counts as above or below, not level.
                    If indoorUnit.Shape.Pin.Y = RepOutdoorUnit.Shape.Pin.Y Then
                        ' X方向（右、左）設定
                        If indoorUnit.Shape.Pin.X < RepOutdoorUnit.Shape.Pin.X Then
                            ' 右にあるか
                            powerSupplyX = powerSupplyX Or &H1
                        ElseIf indoorUnit.Shape.Pin.X > RepOutdoorUnit.Shape.Pin.X Then
                            ' 左にあるか
                            powerSupplyX = powerSupplyX Or &H2
                        End If

                    End If
                Next

                ' 蓄熱槽
                If Me._iceThermalStorageUnits.Count > 0 Then
                    ' Only the first storage unit is used as a second reference. The indoor units
                    ' are compared against it with the same bit rules and OR'ed into the same
                    ' masks, so a conflict against either reference blocks this layout.
                    Dim ctsu As IceThermalStorageUnit = Me._iceThermalStorageUnits.ItemAt(0)
                    ' 高さ見極め
                    For Each indoorUnit As IndoorUnit In Me._indoorUnits

                        ' Y最大
                        If indoorUnit.Shape.Pin.Y > maxPinY Then
                            maxPinY = indoorUnit.Shape.Pin.Y
                        End If
                        ' Y最小
                        If indoorUnit.Shape.Pin.Y < minPinY Then
                            minPinY = indoorUnit.Shape.Pin.Y
                        End If

                        ' 蓄熱槽より高い位置にあるか
                        If indoorUnit.Shape.Pin.Y > ctsu.Shape.Pin.Y Then
                            ' Y方向設定
                            powerSupplyY = powerSupplyY Or &H1
                        End If
                        If indoorUnit.Shape.Pin.Y < ctsu.Shape.Pin.Y Then
                            ' 室内機の位置にあるか
                            powerSupplyY = powerSupplyY Or &H2
                        End If
                        ' As with the outdoor unit, only indoor units level with the storage
                        ' unit's pin set X bits.
                        If indoorUnit.Shape.Pin.Y = ctsu.Shape.Pin.Y Then
                            ' X方向（右、左）設定
                            If indoorUnit.Shape.Pin.X < ctsu.Shape.Pin.X Then
                                ' 右にあるか
                                powerSupplyX = powerSupplyX Or &H1
                            ElseIf indoorUnit.Shape.Pin.X > ctsu.Shape.Pin.X Then
                                ' 左にあるか
                                powerSupplyX = powerSupplyX Or &H2
                            End If

                        End If
                    Next
                End If

                ' 上、下両方にある
                If powerSupplyX = &H3 Or powerSupplyY = &H3 Then

                    ' A mask of 3 means indoor units lie on both sides of a reference, which this
                    ' one-direction chain cannot route. Example: outdoor pin Y 200 with indoor
                    ' pins at 150 and 250 sets bits 2 and 1. The user is warned, and the method
                    ' returns with the wiring already cleared and without the decoration refresh.
                    MessageBox.Show("室内外機の位置関係により電源配線を自動生成できませんでした。" & ControlChars.CrLf _
                                    & "手動で入力してください。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    ' 処理終了
                    Exit Sub
                End If

                ' True when at least one indoor unit shares a reference's exact Y. It decides
                ' whether the first wire is mirrored and whether the border lead-in wire is drawn
                ' further down.
                Dim neverLocationRightLeft As Boolean = powerSupplyX <> &H0
                ' Defaults when nothing constrained a direction: X is treated as 2 (level units at
                ' larger X) and Y as 1 (units at larger Y).
                If powerSupplyX = &H0 Then powerSupplyX = &H2
                If powerSupplyY = &H0 Then powerSupplyY = &H1

                ' 左下置き
                Dim leftLowNormalPlace As Integer = 0
                ' leftLowNormalPlace becomes 1 only when level units exist and all of them are at
                ' larger X; it then flips the first wire's offsets to negative X. Example: an
                ' outdoor pin at X 300 gives vertices at X 290 and 250 instead of 310 and 350.
                If neverLocationRightLeft = True Then
                    If powerSupplyX = &H2 Then
                        leftLowNormalPlace = &H1
                    Else
                        leftLowNormalPlace = 0
                    End If
                Else
                    leftLowNormalPlace = 0
                End If

                ' 配線生成
                powerWire = Me._powerWires.Add

                ' The first wire takes the typical outdoor unit's own supply type: three-phase
                ' only when its master key is three-phase, otherwise single-phase.
                powerWire.Type = If(RepOutdoorUnit.Master.PowerSupplyKey = PowerWireTypeKeys.三相, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                ' 配線形状生成
                polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                ' Tag on the shape and Shape on the wire link model and drawing in both
                ' directions. Every wire and switch below is linked the same way.
                polyline.Tag = powerWire
                powerWire.Shape = polyline


                ' プロパティ初期化
                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape( _
                    polyline, _
                    InputModeTypes.電源配線, _
                    powerWire.Type)

                ' 頂点設定
                point = New SdoPoint(RepOutdoorUnit.Shape.Pin.X + ((If(leftLowNormalPlace = 1, -1, 1) * spacingX)), RepOutdoorUnit.Shape.Pin.Y)
                ' The start vertex sits 10 beside the outdoor pin at the pin's Y. The wire then
                ' goes 60 toward smaller Y and out to 50 from the pin on the same side, and the
                ' switch is placed at that last point.
                polyline.Vertexes.Add(point)

                point = New SdoPoint(point.X, RepOutdoorUnit.Shape.Pin.Y - 60.0R)
                polyline.Vertexes.Add(point)

                point = New SdoPoint(RepOutdoorUnit.Shape.Pin.X + ((If(leftLowNormalPlace = 1, -1, 1) * spacingX) * 5), point.Y)
                polyline.Vertexes.Add(point)

                polyline.Refresh()


                ' 生成
                powerSwitch = Me._powerSwitches.Add
                ' The switch image is 20 by 20 on the power wiring layer, anchored at the end
                ' vertex of the wire just drawn. It is then linked to its PowerSwitch, size-locked
                ' and refreshed.
                image = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._sdoPage.Shapes, point, _
                                                                     New SdoSize(20.0R, 20.0R), _
                                                                     Me._root.ImageManager.GetImage("power_switch"), _
                                                                     ObjectTypeKeys.電源開閉器, ReservedLayerKeys.PowerSupplyWiring, "")

                ' 開閉器とイメージを関連付け
                image.Tag = powerSwitch
                powerSwitch.Shape = image

                ' サイズ固定
                image.SizeLocked = True

                image.Refresh()


                ' powerSupp holds the Y of the row currently being wired. powerSuppMin starts at 0
                ' and ends as the largest single-phase pin Y; powerSuppMax starts at
                ' Double.MaxValue and ends as the smallest.
                Dim powerSupp As Double = 0.0R
                Dim powerSuppMin As Double = 0.0R
                Dim powerSuppMax As Double = Double.MaxValue

                ' 電源の方向
                Dim locationRightLeft As Integer = If(Not powerSupplyX = &H2, 1, 0)
                ' 上、下
                Dim locationUpDown As Integer = If(powerSupplyY = &H2, 1, 0)

                ' 単相の室内制御器を探す
                indoors = New SortedList(Of Integer, IndoorUnit)

                ' Only single-phase indoor units are chained. The SortedList is keyed on the unit
                ' Key, so row scans visit units in key order, and a repeated Key would make Add
                ' throw.
                For Each indoor As IndoorUnit In Me._indoorUnits
                    If indoor.Master.PowerSupplyKey = PowerWireTypeKeys.単相 Then
                        indoors.Add(indoor.Key, indoor)

                        ' 単相のピンの高さ範囲
                        If indoor.Shape.Pin.Y > powerSuppMin Then
                            powerSuppMin = indoor.Shape.Pin.Y
                        End If
                        If indoor.Shape.Pin.Y < powerSuppMax Then
                            powerSuppMax = indoor.Shape.Pin.Y
                        End If
                    End If
                Next

                ' locationRightLeft is 0 when powerSupplyX is 2, otherwise 1; locationUpDown is 1
                ' only when powerSupplyY is 2. They set the scan: rows are visited in rising Y
                ' when locationUpDown is 0 and in falling Y when it is 1.
                Dim powerSuppX As Double = 0.0R
                Dim powerSuppIndoor As IndoorUnit = Nothing

                Dim minY As Double = 0.0R
                Dim maxY As Double = Double.MaxValue
                Dim powerSuppX1 As Double = 0
                ' 電源の上下の配置により高さの設定
                If locationUpDown = 0 Then
                    ' 電源が上側にある
                    ' 一番低い単相より電源側に近い範囲のY
                    powerSupp = powerSuppMax
                Else
                    ' 電源が下側にある
                    ' 一番高い単相より電源側に近い範囲のY
                    powerSupp = powerSuppMin
                End If
                ' Starting X of the chain is 10 beside the outdoor pin, on the negative side when
                ' locationRightLeft is 1. Example: pin X 300 with locationRightLeft 0 gives 310.
                ' The start row is the smallest single-phase Y when locationUpDown is 0, otherwise
                ' the largest.
                powerSuppX1 = RepOutdoorUnit.Shape.Pin.X + ((If(locationRightLeft = 1, -1, 1) * spacingX))

                ' 室内制御器範囲
                minY = 0.0R
                maxY = Double.MaxValue

                ' 電源の高さに一番近い室内機を探す
                For Each indoor As IndoorUnit In indoors.Values
                    ' Puts the first row's Y into maxY (locationUpDown 0) or minY (1), the same
                    ' values as powerSuppMax and powerSuppMin. With no single-phase units maxY
                    ' stays Double.MaxValue and minY stays 0.
                    If locationUpDown = 0 Then
                        If indoor.Shape.Pin.Y < maxY Then
                            maxY = indoor.Shape.Pin.Y
                        End If
                    Else
                        If indoor.Shape.Pin.Y > minY Then
                            minY = indoor.Shape.Pin.Y
                        End If
                    End If
                Next


                ' The group test repeats the outer condition, so this lead-in runs whenever no
                ' indoor unit was level with a reference. In that case powerSupplyX was defaulted
                ' to 2, which makes locationRightLeft 0 and sends the wire to BorderRect.X1.
                If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ And neverLocationRightLeft = False Then
                    '2016/06/15 add 電源配線を3線式で接続 START

                    ' 配線生成
                    powerWire = Me._powerWires.Add

                    ' Chain wires take their type from the wiring type setting, three-phase for
                    ' 3-wire and single-phase for anything else, not from each unit's master.
                    powerWire.Type = If(Me.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.電源配線3線式, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                    ' 配線形状生成
                    polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                    polyline.Tag = powerWire
                    powerWire.Shape = polyline


                    ' プロパティ初期化
                    Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape( _
                        polyline, _
                        InputModeTypes.電源配線, _
                        powerWire.Type)


                    ' 頂点設定
                    point = New SdoPoint(RepOutdoorUnit.Shape.Pin.X - 10, RepOutdoorUnit.Shape.Pin.Y)
                    ' Lead-in path: start 10 at negative X from the outdoor pin, go 40 toward
                    ' smaller Y, out to the border, then along the border to the first row's Y.
                    polyline.Vertexes.Add(point)

                    point = New SdoPoint(point.X, RepOutdoorUnit.Shape.Pin.Y - 40.0R)
                    polyline.Vertexes.Add(point)

                    ' 電源配線の入る枠を適当に選択
                    '20110714 移動
                    Select Case locationRightLeft

                        Case 1

                            ' 電源の位置に近い一番右の単相の高さを越えたらループ（XがPin.XのShapeより右）
                            point = New SdoPoint(Me.BorderRect.X2, point.Y)

                        Case 0, 2

                            ' 電源の位置に近い一番左の単相の高さを越えたらループ（XがPin.XのShapeより左）
                            point = New SdoPoint(Me.BorderRect.X1, point.Y)

                    End Select
                    polyline.Vertexes.Add(point)

                    Select Case locationUpDown
                        Case 1
                            ' 電源の位置に近い単相の高さまで延ばす
                            point = New SdoPoint(point.X, minY)

                        Case 0, 2
                            ' 電源の位置に近い単相の高さまで延ばす
                            point = New SdoPoint(point.X, maxY)
                    End Select
                    polyline.Vertexes.Add(point)

                    polyline.Refresh()
                    ' The chain resumes from the lead-in's end, on the border at the first row's
                    ' height, so the loop's first wire starts there instead of beside the outdoor
                    ' unit.
                    powerSuppX1 = point.X
                    powerSupp = point.Y
                End If
                ' Each pass either wires one unit on the current row and removes it, or moves to
                ' the next row that holds units. The pass after a row move therefore removes a
                ' unit, and the loop ends when the list is empty.
                Do While indoors.Count > 0
                    ' 一番近い室内機のX
                    If locationRightLeft = 0 Then
                        ' Seed for the nearest-unit search. With locationRightLeft 0 the smallest
                        ' X on the row wins, with 1 the largest; on equal X the unit met first in
                        ' key order is kept.
                        powerSuppX = Double.MaxValue
                    Else
                        powerSuppX = 0.0R
                    End If
                    powerSuppIndoor = Nothing

                    ' 電源の位置に一番近い
                    minY = 0.0R
                    ' Reset on each pass so maxY and minY describe only units off the current row:
                    ' the smallest such Y when locationUpDown is 0, the largest when 1, i.e. the
                    ' next row in scan order. Example: rows at Y 100, 180 and 260 with the current
                    ' row 100 give maxY 180.
                    maxY = Double.MaxValue

                    For Each indoor As IndoorUnit In indoors.Values
                        ' A row is defined by exact Double equality of pin Y; units even slightly
                        ' off are treated as another row.
                        If indoor.Shape.Pin.Y = powerSupp Then
                            ' 同じ高さにある場合
                            If locationRightLeft = 0 Then
                                ' 電源が右側にある
                                ' より右にある単相を選択
                                If indoor.Shape.Pin.X < powerSuppX Then
                                    powerSuppX = indoor.Shape.Pin.X
                                    powerSuppIndoor = indoor
                                End If
                            Else
                                ' 電源が左側にある
                                ' より左にある単相を選択
                                If indoor.Shape.Pin.X > powerSuppX Then
                                    powerSuppX = indoor.Shape.Pin.X
                                    powerSuppIndoor = indoor
                                End If
                            End If
                        Else
                            ' 向こう側にある単相を選択
                            If locationUpDown = 0 Then
                                ' 電源が上にあるので一番上にある室内制御器を選択
                                If indoor.Shape.Pin.Y < maxY Then
                                    maxY = indoor.Shape.Pin.Y
                                End If
                            Else
                                ' 電源が下にあるので一番下にある室内制御器を選択
                                If indoor.Shape.Pin.Y > minY Then
                                    minY = indoor.Shape.Pin.Y
                                End If

                            End If
                        End If
                    Next

                    ' No unit is left on this row. The wire goes from the current point 40 toward
                    ' smaller Y, across to 10 inside the opposite border, then along it to the
                    ' next row, and the direction reverses. Example: at X 310 with
                    ' locationRightLeft 0 and X2 900, the wire crosses to 890.
                    If powerSuppIndoor Is Nothing = True Then

                        ' 電源配線生成
                        powerWire = Me._powerWires.Add

                        powerWire.Type = If(Me.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.電源配線3線式, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                        ' 配線形状生成
                        polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                        polyline.Tag = powerWire
                        powerWire.Shape = polyline


                        ' プロパティ初期化
                        Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape( _
                            polyline, _
                            InputModeTypes.電源配線, _
                            powerWire.Type)


                        ' 頂点設定
                        point = New SdoPoint(powerSuppX1, powerSupp)
                        polyline.Vertexes.Add(point)

                        point = New SdoPoint(powerSuppX1, powerSupp - 40.0R)
                        polyline.Vertexes.Add(point)

                        ' 電源配線の入る枠を適当に選択
                        Select Case locationRightLeft '鏡

                            Case 0, 2
                                ' Moving toward larger X (locationRightLeft 0) ends on the X2
                                ' side, otherwise on the X1 side, both inset by spacingX.
                                powerSuppX1 = Me._borderRect.X2 - spacingX

                            Case 1
                                powerSuppX1 = Me._borderRect.X1 + spacingX
                        End Select
                        point = New SdoPoint(powerSuppX1, point.Y)
                        polyline.Vertexes.Add(point)

                        Select Case locationUpDown
                            Case 1
                                ' 向こう側の室内制御器の高さまで延ばす
                                point = New SdoPoint(powerSuppX1, minY)
                            Case 0, 2
                                ' 向こう側の室内制御器の高さまで延ばす
                                point = New SdoPoint(powerSuppX1, maxY)
                        End Select
                        polyline.Vertexes.Add(point)

                        polyline.Refresh()

                        ' Reversing direction makes the next row be scanned starting from the side
                        ' the wire arrived on.
                        locationRightLeft = If(locationRightLeft = 0, 1, 0)

                        ' The next row's Y becomes the start height. It is a pin Y of a remaining
                        ' unit, so the following pass finds a unit there.
                        powerSupp = If(locationUpDown = 0, maxY, minY)

                    Else
                        ' 電源配線生成
                        powerWire = Me._powerWires.Add
                        powerWire.Type = If(Me.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.電源配線3線式, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                        ' 配線形状生成
                        polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                        polyline.Tag = powerWire
                        powerWire.Shape = polyline

                        ' プロパティ初期化
                        Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, _
                                                                                     InputModeTypes.電源配線, powerWire.Type)

                        ' 頂点設定
                        point = New SdoPoint(powerSuppX1, powerSupp)
                        ' Wire to the chosen unit: from the current point go 40 toward smaller Y,
                        ' across to 10 short of the pin on the approach side, then to the pin's Y.
                        ' Example: from X 310 to a unit at X 400 with locationRightLeft 0, the
                        ' drop is at X 390.
                        polyline.Vertexes.Add(point)
                        point = New SdoPoint(powerSuppX1, point.Y - 40.0R)
                        polyline.Vertexes.Add(point)

                        ' 単相の手前まで配線を入れる
                        point = New SdoPoint(powerSuppIndoor.Shape.Pin.X + If(locationRightLeft = 0, -10, 10), point.Y)
                        polyline.Vertexes.Add(point)

                        point = New SdoPoint(point.X, powerSuppIndoor.Shape.Pin.Y)
                        polyline.Vertexes.Add(point)

                        ' The next wire starts 10 past the unit on the far side (410 in the
                        ' example). Removing the unit lets the next scan pick the following unit
                        ' along the same row.
                        polyline.Refresh()

                        ' 次の配線の起点
                        powerSuppX1 = powerSuppIndoor.Shape.Pin.X + If(locationRightLeft = 0, 10, -10)

                        ' 単相登録を削除
                        indoors.Remove(powerSuppIndoor.Key)
                    End If

                Loop

            Else
                ' 室外機が一台ずつ
                For Each outdoor As OutdoorUnit In Me._outdoorUnits

                    ' 配線生成
                    powerWire = Me._powerWires.Add
                    '電源か三相か
                    If outdoor.Master.PowerSupplyKey = PowerWireTypeKeys.単相 Then
                        ' Per-unit layout: every outdoor unit gets its own wire. The type is
                        ' single-phase only when its master key is single-phase, and three-phase
                        ' for every other key.
                        powerWire.Type = PowerWireTypeKeys.単相
                    Else
                        powerWire.Type = PowerWireTypeKeys.三相
                    End If
                    ' 配線形状生成
                    polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                    polyline.Tag = powerWire
                    powerWire.Shape = polyline

                    ' プロパティ初期化
                    Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape( _
                        polyline, _
                        InputModeTypes.電源配線, _
                        powerWire.Type)


                    ' 頂点設定
                    polyline.Vertexes.Add(outdoor.Shape.Pin)

                    ' Vertices: the outdoor pin itself, then 60 toward smaller Y, then 50 toward
                    ' larger X; the switch sits on the end point.
                    point = New SdoPoint(outdoor.Shape.Pin.X, outdoor.Shape.Pin.Y - 60.0R)
                    polyline.Vertexes.Add(point)

                    point = New SdoPoint(outdoor.Shape.Pin.X + 50.0R, point.Y)
                    polyline.Vertexes.Add(point)

                    polyline.Refresh()

                    ' 生成
                    powerSwitch = Me._powerSwitches.Add
                    image = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._sdoPage.Shapes, point, _
                                                                             New SdoSize(20.0R, 20.0R), _
                                                                             Me._root.ImageManager.GetImage("power_switch"), _
                                                                             ObjectTypeKeys.電源開閉器, ReservedLayerKeys.PowerSupplyWiring, "")

                    ' 開閉器とイメージを関連付け
                    image.Tag = powerSwitch
                    powerSwitch.Shape = image

                    ' サイズ固定
                    image.SizeLocked = True

                    image.Refresh()
                Next

                ' 蓄熱槽が一台ずつ
                For Each iceThermalStorage As IceThermalStorageUnit In Me._iceThermalStorageUnits

                    ' 配線生成
                    powerWire = Me._powerWires.Add
                    '電源か三相か
                    If iceThermalStorage.Master.PowerSupplyKey = PowerWireTypeKeys.単相 Then
                        powerWire.Type = PowerWireTypeKeys.単相
                    Else
                        powerWire.Type = PowerWireTypeKeys.三相
                    End If
                    ' 配線形状生成
                    polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                    polyline.Tag = powerWire
                    powerWire.Shape = polyline

                    ' プロパティ初期化
                    Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape( _
                        polyline, _
                        InputModeTypes.電源配線, _
                        powerWire.Type)

                    ' 頂点設定
                    polyline.Vertexes.Add(iceThermalStorage.Shape.Pin)

                    ' Storage units use the same shape, but a single-phase wire rises 40 instead
                    ' of 60, so single-phase and three-phase leads end at different heights.
                    point = New SdoPoint(iceThermalStorage.Shape.Pin.X, iceThermalStorage.Shape.Pin.Y - If(powerWire.Type = PowerWireTypeKeys.単相, 40.0R, 60.0R))
                    polyline.Vertexes.Add(point)

                    point = New SdoPoint(iceThermalStorage.Shape.Pin.X + 50.0R, point.Y)
                    polyline.Vertexes.Add(point)

                    polyline.Refresh()

                    ' 生成
                    powerSwitch = Me._powerSwitches.Add
                    image = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._sdoPage.Shapes, point, _
                                                                             New SdoSize(20.0R, 20.0R), _
                                                                             Me._root.ImageManager.GetImage("power_switch"), _
                                                                             ObjectTypeKeys.電源開閉器, ReservedLayerKeys.PowerSupplyWiring, "")

                    ' 開閉器とイメージを関連付け
                    image.Tag = powerSwitch
                    powerSwitch.Shape = image

                    ' サイズ固定
                    image.SizeLocked = True

                    image.Refresh()
                Next


                ' ival 0 chains single-phase indoor units and ival 1 three-phase ones; units whose
                ' key is neither are not wired in this loop.
                Dim ival As Integer
                ' 下位制御器に出す電源は単相と三相
                ' 単相、三相分ループ（ival）
                For ival = 0 To 1

                    ' 電源の出が無いケースもあるので
                    ' 電源の出の最大、最小を初期化
                    Dim max As Double = 0.0R
                    ' min starts at 0 and ends as the largest pin Y of this phase. The chain
                    ' starts on that row and works toward smaller Y.
                    Dim min As Double = 0.0R
                    Dim min2 As Double = Double.MaxValue
                    ' powerIndex 0 means wires along the current row head toward larger X, 1
                    ' toward smaller X; it flips at each row change.
                    Dim powerIndex As Integer = 0
                    Dim sorted As New SortedList(Of Integer, IndoorUnit)

                    ' 単相なら単相の室内制御器を拾う
                    For Each indoorX As IndoorUnit In Me._indoorUnits
                        If (ival = 0 And indoorX.Master.PowerSupplyKey = PowerWireTypeKeys.単相) _
                            Or (ival = 1 And indoorX.Master.PowerSupplyKey = PowerWireTypeKeys.三相) Then
                            sorted.Add(indoorX.Key, indoorX)

                            ' 電源高さ
                            If indoorX.Shape.Pin.Y > min Then
                                min = indoorX.Shape.Pin.Y
                            End If
                            If indoorX.Shape.Pin.Y < min2 Then
                                min2 = indoorX.Shape.Pin.Y
                            End If

                        End If
                    Next

                    ' The phase's switch goes 60 inside the left border, and 40 (single-phase) or
                    ' 80 (three-phase) toward smaller Y from the largest row. Example: X1 20 and a
                    ' largest Y of 500 give (80, 460) or (80, 420), so the two phases sit at
                    ' different heights.
                    If sorted.Count > 0 Then
                        ' 電源開閉器生成
                        point = New SdoPoint(Me._borderRect.X1 + spacingX + 50.0R, min - If(ival = 0, 40.0R, 80.0R))
                        powerSwitch = Me._powerSwitches.Add
                        image = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._sdoPage.Shapes, point, _
                                                                                 New SdoSize(20.0R, 20.0R), _
                                                                                 Me._root.ImageManager.GetImage("power_switch"), _
                                                                                 ObjectTypeKeys.電源開閉器, ReservedLayerKeys.PowerSupplyWiring, "")

                        ' 開閉器とイメージを関連付け
                        image.Tag = powerSwitch
                        powerSwitch.Shape = image

                        ' サイズ固定
                        image.SizeLocked = True

                        image.Refresh()
                    End If

                    ' 電源の出に一番近い室内制御器
                    Dim min3 As Double = 0.0R
                    Dim indoor3 As IndoorUnit = Nothing
                    Dim max3 As Double = 0.0R
                    Dim maxX As Double = 0.0R
                    Dim frontIndoorPower As Boolean = True

                    ' max is the row being wired, starting at the largest Y; maxX is the chain's
                    ' current X, starting at the switch pin. frontIndoorPower stays True only
                    ' until the first unit is wired.
                    max = min
                    If sorted.Count > 0 Then maxX = image.Pin.X

                    Do While sorted.Count > 0
                        If powerIndex = 0 Then
                            ' Nearest-unit seed as in the chained layout: with powerIndex 0 the
                            ' smallest X on row max wins, with 1 the largest.
                            min3 = Double.MaxValue
                        Else
                            min3 = 0.0R
                        End If
                        indoor3 = Nothing
                        max3 = 0.0R

                        ' 電源の出と同じ高さの単相を拾う
                        For Each indoor2 As IndoorUnit In sorted.Values
                            ' Units on row max compete for nearest. Every other unit updates max3,
                            ' which starts at 0 and ends as the largest Y among them, i.e. the
                            ' next row toward smaller Y.
                            If indoor2.Shape.Pin.Y = max Then
                                If powerIndex = 0 Then
                                    If indoor2.Shape.Pin.X < min3 Then
                                        min3 = indoor2.Shape.Pin.X
                                        indoor3 = indoor2
                                    End If
                                Else
                                    If indoor2.Shape.Pin.X > min3 Then
                                        min3 = indoor2.Shape.Pin.X
                                        indoor3 = indoor2
                                    End If
                                End If
                            ElseIf indoor2.Shape.Pin.Y > max3 Then
                                max3 = indoor2.Shape.Pin.Y
                            End If
                        Next

                        '20110713 配線生成
                        If indoor3 Is Nothing = False Then
                            powerWire = Me._powerWires.Add
                            powerWire.Type = If(ival = 0, PowerWireTypeKeys.単相, PowerWireTypeKeys.三相)
                            ' 配線形状生成
                            polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                            polyline.Tag = powerWire
                            powerWire.Shape = polyline

                            Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, _
                                                                                         InputModeTypes.電源配線, powerWire.Type)

                            ' Single-phase outside building-multi divisions: each unit is reached
                            ' by its own wire, with a drop 10 short of the pin, as in the chained
                            ' layout.
                            If ival = 0 AndAlso Not IsBuildingMulti(Me.OutdoorUnitDivision) Then
                                If frontIndoorPower Then
                                    ' The first wire starts level with the switch. Later wires
                                    ' start at maxX on row max and first go 40 toward smaller Y
                                    ' before crossing.
                                    point = New SdoPoint(maxX, image.Pin.Y)
                                Else
                                    point = New SdoPoint(maxX, max)
                                End If
                                polyline.Vertexes.Add(point)

                                If Not frontIndoorPower Then
                                    point = New SdoPoint(maxX, point.Y - 40)
                                    polyline.Vertexes.Add(point)
                                End If

                                ' The drop is placed 10 before the pin on the approach side.
                                ' Example: a unit at X 400 with powerIndex 0 drops at X 390, and
                                ' the chain continues from 410.
                                point = New SdoPoint(indoor3.Shape.Pin.X + If(powerIndex = 0, -10, 10), point.Y)
                                polyline.Vertexes.Add(point)

                                point = New SdoPoint(point.X, indoor3.Shape.Pin.Y)
                                polyline.Vertexes.Add(point)

                                polyline.Refresh()

                                maxX = indoor3.Shape.Pin.X + If(powerIndex = 0, 10, -10)
                            Else
                                ' Three-phase, or any phase in building-multi divisions: the wire
                                ' runs as a bus 40 (single-phase) or 80 (three-phase) toward
                                ' smaller Y from the row, and the first one starts at the switch's
                                ' pin X and the Y the switch was placed at.
                                If ival = 0 Then
                                    point = New SdoPoint(maxX, max - 40)
                                Else
                                    point = New SdoPoint(maxX, max - 80)
                                End If
                                polyline.Vertexes.Add(point)

                                point = New SdoPoint(indoor3.Shape.Pin.X, point.Y)
                                polyline.Vertexes.Add(point)

                                ' While other units remain, the bus segment stops above the unit,
                                ' and a separate two-vertex stub runs from the pin up to the bus.
                                ' For the last unit, the bus wire itself drops to the pin instead.
                                If sorted.Count > 1 Then
                                    polyline.Refresh()
                                    powerWire = Me._powerWires.Add
                                    powerWire.Type = If(ival = 0, PowerWireTypeKeys.単相, PowerWireTypeKeys.三相)
                                    ' 配線形状生成
                                    polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                                    polyline.Tag = powerWire
                                    powerWire.Shape = polyline

                                    Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, _
                                                                                                 InputModeTypes.電源配線, powerWire.Type)


                                    point = New SdoPoint(indoor3.Shape.Pin.X, indoor3.Shape.Pin.Y)
                                    polyline.Vertexes.Add(point)

                                    If ival = 0 Then
                                        point = New SdoPoint(point.X, point.Y - 40)
                                    Else
                                        point = New SdoPoint(point.X, point.Y - 80)
                                    End If
                                    polyline.Vertexes.Add(point)
                                Else
                                    point = New SdoPoint(indoor3.Shape.Pin.X, indoor3.Shape.Pin.Y)
                                    polyline.Vertexes.Add(point)
                                End If
                                polyline.Refresh()

                                ' The next bus segment starts directly above this unit, so the bus
                                ' runs on from the switch through each unit on the row.
                                maxX = indoor3.Shape.Pin.X
                            End If

                            ' Removing the wired unit lets the next scan of the row pick the next
                            ' nearest one.
                            sorted.Remove(indoor3.Key)

                            ' From now on, single-phase wires start from row height at maxX rather
                            ' than from the switch.
                            frontIndoorPower = False
                        Else
                            ' No unit is left on this row: the wire runs to the opposite border
                            ' and on to the next row (max3), and then powerIndex reverses.
                            If ival = 0 AndAlso Not IsBuildingMulti(Me.OutdoorUnitDivision) Then
                                powerWire = Me._powerWires.Add
                                powerWire.Type = If(ival = 0, PowerWireTypeKeys.単相, PowerWireTypeKeys.三相)
                                ' 配線形状生成
                                polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                                polyline.Tag = powerWire
                                powerWire.Shape = polyline

                                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, _
                                                                                             InputModeTypes.電源配線, powerWire.Type)

                                point = New SdoPoint(maxX, max)
                                polyline.Vertexes.Add(point)

                                point = New SdoPoint(maxX, max - 40)
                                polyline.Vertexes.Add(point)

                                If powerIndex = 0 Then
                                    ' The crossing ends on the X2 side when the chain was heading
                                    ' toward larger X, otherwise on the X1 side, 10 inside the
                                    ' border.
                                    maxX = Me._borderRect.X2 - spacingX
                                Else
                                    maxX = Me._borderRect.X1 + spacingX
                                End If

                                point = New SdoPoint(maxX, point.Y)
                                polyline.Vertexes.Add(point)


                                ' The wire ends at the next row's pin height; the next wire starts
                                ' here and first goes 40 toward smaller Y.
                                point = New SdoPoint(maxX, max3)
                                polyline.Vertexes.Add(point)

                                polyline.Refresh()
                            Else
                                powerWire = Me._powerWires.Add
                                powerWire.Type = If(ival = 0, PowerWireTypeKeys.単相, PowerWireTypeKeys.三相)
                                ' 配線形状生成
                                polyline = Me._sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.PowerSupplyWiring)
                                polyline.Tag = powerWire
                                powerWire.Shape = polyline

                                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, _
                                                                                             InputModeTypes.電源配線, powerWire.Type)

                                If ival = 0 Then
                                    point = New SdoPoint(maxX, max - 40)
                                Else
                                    point = New SdoPoint(maxX, max - 80)
                                End If
                                polyline.Vertexes.Add(point)
                                'FSTモデル電源配線用
                                If powerIndex = 0 Then
                                    ' Three-phase verticals sit 10 further inside the border than
                                    ' single-phase ones (X2 minus 20 against X2 minus 10, X1 plus
                                    ' 20 against X1 plus 10), so the two phases' runs do not share
                                    ' an X.
                                    If ival = 0 Then
                                        maxX = Me._borderRect.X2 - spacingX
                                    Else
                                        maxX = Me._borderRect.X2 - spacingX - 10
                                    End If
                                Else
                                    If ival = 0 Then
                                        maxX = Me._borderRect.X1 + spacingX
                                    Else
                                        maxX = Me._borderRect.X1 + spacingX + 10
                                    End If
                                End If

                                point = New SdoPoint(maxX, point.Y)
                                polyline.Vertexes.Add(point)

                                ' The run ends at bus height for the next row, 40 or 80 short of
                                ' max3, which is where that row's first bus segment starts.
                                If ival = 0 Then
                                    point = New SdoPoint(maxX, max3 - 40)
                                Else
                                    point = New SdoPoint(maxX, max3 - 80)
                                End If
                                polyline.Vertexes.Add(point)

                                polyline.Refresh()
                            End If

                            ' Flip direction; max then becomes max3, so the next pass scans the
                            ' next row toward smaller Y.
                            powerIndex = If(powerIndex = 0, 1, 0)

                            ' 前回の屋外機の高さを保持
                            max = max3
                        End If
                    Loop

                Next

            End If

            ' 配線接続表示制御
            Me.Drawing.RefreshControlWiringDecoration()

        End If
    End Sub
End Class
End Namespace

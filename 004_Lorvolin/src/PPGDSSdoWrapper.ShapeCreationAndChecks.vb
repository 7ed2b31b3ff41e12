' Creates and styles the drawing shapes for refrigerant tubing, control and power wiring and
' equipment images, and checks whether tube connections around HR boxes, solenoid valves and
' safety shut-off valve kits are allowed. Line styling is chosen by input mode, which falls back
' to the wrapper's _inputMode, and SpgAddSdoPolylineShape styles a new right-angle polyline before
' creating the matching tube or wire model object for it. Image shapes are sized by object type
' and image name, then given centre pins and connect points: two side ports first, then the indoor
' ports. RotateHRBox rebuilds the points in that order, and HRBoxConnectingCheck relies on it. The
' checks read the active page and _activeSystem's connection data; HRBoxConnectingCheck returns
' True to reject, while the two valve checks return False to reject.
Imports System.Drawing.Drawing2D
Imports Belnedex.DrawingObjects
Imports Talvato.CalculationObjects
Imports Lorvolin.DocumentObjects

Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase

#Region " Operation "

    ''' <summary>
    ''' SDOシェイプの初期値を設定する
    ''' </summary>
    ''' <param name="shape">設定するシェイプ</param>
    ''' <param name="inputMode">入力モード</param>
    Public Overridable Sub InitializeSpgSdoPolylineShape(shape As SdoShape, Optional inputMode As InputModeTypes = InputModeTypes.None, Optional optionData As Integer = 0)
        ' CType throws if shape is not an SdoPolylineShape, so the caller must pass the polyline
        ' this overload expects.
        Dim line As SdoPolylineShape = CType(shape, SdoPolylineShape)
        ' An enum compared with Nothing tests for its zero value, so a zero mode argument falls
        ' back to the wrapper's current _inputMode.
        If inputMode = Nothing Then
            inputMode = _inputMode
        End If
        ' The print-width list is emptied for every mode. A mode the Select below does not match
        ' keeps its existing layer, style, width and colour.
        line.LinePrintWidth.Items.Clear()
        Select Case inputMode

            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                line.LayerKey = ReservedLayerKeys.TubingPipe
                line.LineStyle = Drawing2D.DashStyle.Solid
                line.LineWidth = 3
                ' optionData 0 picks the 2-way tube colour; any other value, e.g. 1 or 3, picks
                ' the 3-way colour.
                If optionData = 0 Then
                    line.LineColor = SpgDrawingConfig.RefrigerantTube_2way
                Else
                    line.LineColor = SpgDrawingConfig.RefrigerantTube_3way
                End If
            Case InputModeTypes.操作配線
                line.LayerKey = ReservedLayerKeys.ControlWire
                line.LineStyle = Drawing2D.DashStyle.Dash
                line.LineWidth = 1
                line.LineColor = SpgDrawingConfig.ControlWire
            ' When the root does not support power wiring, nothing in this case runs and the shape
            ' keeps its previous style; only its print widths were cleared.
            Case InputModeTypes.電源配線
                REM パワーサプライコントロール
                If _root.PowerWiringSupported Then
                    line.LayerKey = ReservedLayerKeys.PowerSupplyWire
                    line.LineStyle = Drawing2D.DashStyle.Solid
                    line.LineWidth = 3
                    REM 1:単相,2:三相
                    If optionData = 1 Then
                        ' Reached only for optionData 1; every other value, not just 2, falls
                        ' through to the multi-phase colour.
                        line.LineColor = SpgDrawingConfig.PowerSupplyWire_Single
                    Else
                        line.LineColor = SpgDrawingConfig.PowerSupplyWire_Multiple
                    End If
                End If
        End Select
        line.Refresh()
    End Sub

    ''' <summary>
    ''' SDOシェイプの初期値を設定する
    ''' </summary>
    ''' <param name="shape">設定するシェイプ</param>
    ''' <param name="inputMode">入力モード</param>
    Public Overridable Sub InitializeSpgSdoLineShape(shape As SdoShape, Optional inputMode As InputModeTypes = InputModeTypes.None, Optional optionData As Integer = 0)
        ' Applies the same styling rules as InitializeSpgSdoPolylineShape to a straight line
        ' shape; CType throws if shape is another kind.
        Dim line As SdoLineShape = CType(shape, SdoLineShape)
        If inputMode = Nothing Then
            inputMode = _inputMode
        End If
        line.LinePrintWidth.Items.Clear()
        Select Case inputMode

            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                line.LayerKey = ReservedLayerKeys.TubingPipe
                line.LineStyle = Drawing2D.DashStyle.Solid
                line.LineWidth = 3
                If optionData = 0 Then
                    line.LineColor = SpgDrawingConfig.RefrigerantTube_2way
                Else
                    line.LineColor = SpgDrawingConfig.RefrigerantTube_3way
                End If
            Case InputModeTypes.操作配線
                line.LayerKey = ReservedLayerKeys.ControlWire
                line.LineStyle = Drawing2D.DashStyle.Dash
                line.LineWidth = 1
                line.LineColor = SpgDrawingConfig.ControlWire
            Case InputModeTypes.電源配線
                REM パワーサプライコントロール
                If _root.PowerWiringSupported Then
                    line.LayerKey = ReservedLayerKeys.PowerSupplyWire
                    line.LineStyle = Drawing2D.DashStyle.Solid
                    line.LineWidth = 3
                    ' As in the polyline overload, optionData 1 (単相) selects the single-phase colour
                    ' and any other value the multi-phase colour.
                    If optionData = 1 Then
                        line.LineColor = SpgDrawingConfig.PowerSupplyWire_Single
                    Else
                        line.LineColor = SpgDrawingConfig.PowerSupplyWire_Multiple
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' ポリラインシェイプをシェイプコレクションに追加する
    ''' </summary>
    ''' <param name="shapes">シェイプコレクション</param>
    ''' <param name="inputMode">入力モード</param>
    ''' <returns>追加した結果ポリラインシェイプ</returns>
    Public Overridable Function SpgAddSdoPolylineShape(shapes As SdoShapeCollection, Optional inputMode As InputModeTypes = InputModeTypes.None, Optional optionData As Integer = 0) As SdoPolylineShape
        Dim shape As SdoPolylineShape = shapes.AddRightAnglePolylineShape(-1)

        Dim _locInputMode As InputModeTypes = inputMode
        ' The mode is resolved once here, so the styling call and the choice of model object below
        ' use the same value.
        If _locInputMode = Nothing Then
            _locInputMode = _inputMode
        End If

        REM シェイプの初期値設定
        InitializeSpgSdoPolylineShape(shape, _locInputMode, optionData)

        ' Only the plain tubing mode creates a tube object. 冷媒配管_フリー is styled as tubing above but
        ' gets no tube here, and unmatched modes return a styled shape with no model object.
        Select Case _locInputMode
            Case InputModeTypes.冷媒配管
                AddTubeByShape(shape)

            Case InputModeTypes.操作配線
                AddControlWireByShape(shape)

            ' As in the styling step, a power wire object is created only when the root supports
            ' power wiring.
            Case InputModeTypes.電源配線
                REM パワーサプライコントロール
                If _root.PowerWiringSupported Then
                    AddPowerSupplyWireByShape(shape)
                End If

        End Select

        Return shape
    End Function

    ''' <summary>
    ''' 指定のコレクションにシェイプを追加する。追加時にDS2オブジェクトの生成や関連情報を設定するものとする。
    ''' </summary>
    ''' <param name="shapes">SdoShapeを追加するSdoShapeCollection</param>
    ''' <param name="pt">追加任意に指定できるSdoPointオブジェクト</param>
    ''' <param name="imageName">SdoImageShape に元となる画像ファイルを設定する場合、そのファイル名称をプライマリーキー(2010/2/22)</param>
    ''' <param name="shapeType">ObjectTypeKey オブジェクトタイプキー</param>
    Public Overridable Function SpgAddSdoImageShape(shapes As SdoShapeCollection, pt As SdoPoint, imageName As String, shapeType As ObjectTypeKeys, Optional layerKey As ReservedLayerKeys = ReservedLayerKeys.Unit) As SdoImageShape
        ' size keeps its default value when no branch below assigns it. This happens, for example,
        ' with a power switch when power wiring is unsupported, or with an HRBox whose image name
        ' is not one of the four listed.
        Dim size As SdoSize

        REM シェイプの初期値を計算
        Dim img As Image = _root.ImageManager.GetImage(imageName)

        REM シェイプの初期値を設定
        Select Case shapeType
            ' Units keep their image's aspect ratio. A wide image is made 80 across (200x100 gives
            ' 80x40), while a tall or square one is made 60 high (100x200 gives 30x60).
            Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機, ObjectTypeKeys.氷蓄熱ユニット
                If img.Width > img.Height Then
                    size = New SdoSize(80, 80 * img.Height / img.Width)
                Else
                    size = New SdoSize(60 * img.Width / img.Height, 60)
                End If
            Case ObjectTypeKeys.ヘッダー
                ' The single header is 80 wide and every other header image is 160 wide; the
                ' second overload turns these widths into 4 or 8 outlet points.
                If imageName = "header_single" Then
                    size = New SdoSize(80, 20)
                Else
                    size = New SdoSize(160, 20)
                End If

            Case ObjectTypeKeys.集合電磁弁
                size = New SdoSize(60, 20)

            Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.電磁弁, ObjectTypeKeys.ボールバルブ, ObjectTypeKeys.ガス管弁キット, ObjectTypeKeys.EEEバルブ, ObjectTypeKeys.レデューサー, ObjectTypeKeys.洗浄レス配管キット, ObjectTypeKeys.安全しゃ断弁キット, ObjectTypeKeys.安全しゃ断弁キット_配線
                size = New SdoSize(15, 15)

            Case ObjectTypeKeys.トリプル
                size = New SdoSize(40, 40)

            Case ObjectTypeKeys.インテリジェントコントローラ, ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.システムコントローラ, ObjectTypeKeys.スケジュールタイマー, ObjectTypeKeys.ゲートウェイ, ObjectTypeKeys.通信アダプタ, ObjectTypeKeys.ONOFF集中コントローラ
                size = New SdoSize(20, 20)

            Case ObjectTypeKeys.電源開閉器
                REM パワーサプライコントロール
                If _root.PowerWiringSupported Then
                    size = New SdoSize(20, 20)
                End If

            Case ObjectTypeKeys.HRBox
                REM HRBox-SMM
                If _root.HRBoxSupported = True Then
                    ' The four HR box images get widths of 80, 120, 160 and 220 for 4, 6, 8 and
                    ' 4x2 ports. These match the side-port offsets of 40, 60, 80 and 110 that
                    ' RotateHRBox uses.
                    Select Case imageName
                        Case "hrbox_4port"
                            size = New SdoSize(80, 20)
                        Case "hrbox_6port"
                            size = New SdoSize(120, 20)
                        Case "hrbox_8port"
                            size = New SdoSize(160, 20)
                        Case "hrbox_4x2port"
                            size = New SdoSize(220, 20)
                    End Select
                End If

        End Select

        ' Passes the computed size and loaded image to the overload, which also needs imageName to
        ' lay out header, HR box and triple ports.
        Return SpgAddSdoImageShape(shapes, pt, size, img, shapeType, layerKey, imageName)

    End Function

    ''' <summary>
    ''' 指定のサイズとイメージでシェイプを追加する。ピンはシェイプの中心で、pt に置く
    ''' (HRBox の左右ポートはピンから ±幅/2)。モデルオブジェクトとの関連付けは呼出し側が行う。
    ''' </summary>
    Public Overridable Function SpgAddSdoImageShape(shapes As SdoShapeCollection, pt As SdoPoint, size As SdoSize, image As Image, shapeType As ObjectTypeKeys, layerKey As ReservedLayerKeys, imageName As String) As SdoImageShape
        ' The image is placed at pt on the given layer. The CenterMiddle pin set next makes pt the
        ' shape's centre, and the port offsets below assume that.
        Dim shape As SdoImageShape = shapes.AddImage(pt, size, image, layerKey)
        shape.PinType = SdoShapePinTypes.CenterMiddle
        If shapeType = ObjectTypeKeys.HRBox OrElse shapeType = ObjectTypeKeys.ヘッダー Then
            ' A new HR box faces down (AllDown) with the ports RotateHRBox gives it: the two side
            ' ports at ± half its width, then the indoor ports 20 apart, 10 below the pin (a 4x2
            ' box has four at each end). A header joint has the same: inlets in1 and in2 at its
            ' ends, then 4 outlets (80 wide) or 8 (160 wide).
            Dim w As Double = size.Width / 2
            ' Points 0 and 1 are the two side ports; HRBoxConnectingCheck compares a tube end
            ' against exactly these two indices.
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, pt.X - w, pt.Y, 0, False, False, "")
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, pt.X + w, pt.Y, 0, False, False, "")
            ' The outlet count is w/10, except for the 4x2 box, which has 8. A 6-port box (w 60)
            ' gets i 0..5 at pt.X−50, −30, −10, +10, +30 and +50. The 4x2 box (w 110) puts i 0..3
            ' at pt.X−100 to −40 and i 4..7 at pt.X+40 to +100, all on the row pt.Y−10.
            For i As Integer = 0 To If(imageName = "hrbox_4x2port", 7, CInt(w / 10) - 1)
                shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, If(imageName = "hrbox_4x2port" AndAlso i >= 4, pt.X + w - 80 + 10 + (i - 4) * 20, pt.X - w + 10 + i * 20), pt.Y - 10, 0, False, False, "")
            Next
        End If
        ' The shape is refreshed before any triple points are added, and those points are computed
        ' from shape.Pin rather than from pt.
        shape.Refresh()
        ' A triple branch takes its inlet (function point 0) on the side its image names and its
        ' outlets Out1 to Out3 on the other sides, in the order left, bottom, right, top (a top
        ' inlet's outlets run left to right, as the automatic tubing joins its units).
        If shapeType = ObjectTypeKeys.トリプル Then
            ' first is the position of imageName in this list, or −1 for any other name; Math.Max
            ' below turns −1 into 0, so the triple_left layout is used.
            Dim first As Integer = Array.IndexOf({"triple_left", "triple_top", "triple_right", "triple_bottom"}, imageName)
            ' sides holds the four edge midpoints: index 0 is pin.X−w/2, 1 is pin.Y+h/2, 2 is
            ' pin.X+w/2 and 3 is pin.Y−h/2.
            Dim sides As SdoPoint() = {New SdoPoint(shape.Pin.X - size.Width / 2, shape.Pin.Y), New SdoPoint(shape.Pin.X, shape.Pin.Y + size.Height / 2),
                                       New SdoPoint(shape.Pin.X + size.Width / 2, shape.Pin.Y), New SdoPoint(shape.Pin.X, shape.Pin.Y - size.Height / 2)}
            For i As Integer = 0 To 3
                ' Point i takes side (first + 4 − i) Mod 4, which walks the sides backwards from
                ' the inlet. For triple_right (first 2) the order is sides 2, 1, 0, 3, so point 0
                ' is on the right and Out1 to Out3 follow.
                shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, sides((Math.Max(first, 0) + 4 - i) Mod 4).X, sides((Math.Max(first, 0) + 4 - i) Mod 4).Y, 0, False, False, "")
            Next
        End If
        Return shape
    End Function

    ''' <summary>
    ''' This handler for the tooltip's Draw event does nothing in this class; Popup and
    ''' SetToolTipText below are empty here as well, and all three are Overridable.
    ''' </summary>
    Protected Overridable Sub _toolTip_Draw(sender As Object, e As DrawToolTipEventArgs) Handles _toolTip.Draw

    End Sub

    Protected Overridable Sub _toolTip_Popup(sender As Object, e As PopupEventArgs) Handles _toolTip.Popup

    End Sub

    Protected Overridable Sub SetToolTipText(sender As Object, e As SdoMouseEventArgs)

    End Sub

    ''' <summary>
    ''' If an outdoor unit was removed, outdoor unit's number need to re-calculate.
    ''' </summary>
    Protected Sub RefreshOutdoorUnitNumber()
        ' Maps each outdoor unit's Key to its current UnitNumber; SortedList.Add throws if two
        ' units share a Key.
        Dim sl As New SortedList(Of Integer, Integer) ' Key:OutdoorUnit.Key, Nubmer:OutdoorUnit.UnitNumber
        For Each outdoor As OutdoorUnit In _activeSystem.OutdoorUnits
            sl.Add(outdoor.Key, outdoor.UnitNumber)
        Next
        Dim i As Integer = 0
        ' Renumbers the units in the order of their old numbers. Each pass finds the smallest
        ' remaining number, gives that unit the next value counting from 1, and removes it. For
        ' example, old numbers 3, 1, 4 on keys 5, 7, 9 become key 7 → 1, key 5 → 2 and key 9 → 3,
        ' which closes any gap.
        Do Until sl.Count = 0
            i += 1
            Dim idx As Integer = 0
            For n As Integer = 0 To sl.Count - 1
                ' The strict comparison keeps the first of several equal numbers, and SortedList
                ' orders its entries by Key, so a tie goes to the lower Key.
                If sl.Values(n) < sl.Values(idx) Then
                    idx = n
                End If
            Next
            ' The unit is looked up by passing its Key as the index into OutdoorUnits.
            _activeSystem.OutdoorUnits(sl.Keys(idx)).UnitNumber = i
            sl.RemoveAt(idx)
        Loop
    End Sub

    Protected Sub RotateHRBox(ByRef shape As SdoImageShape)
        Dim hr As HRBox = CType(shape.Tag, HRBox)
        ' Rotation cycles the direction. A box whose master has SetFlag goes AllDown → HalfUpLeft
        ' → HalfUp → AllUp → AllDown; any other box toggles between AllDown and AllUp.
        Select Case hr.Direction
            Case HRBoxDirectionKeys.AllDown
                If hr.Master.SetFlag Then
                    hr.Direction = HRBoxDirectionKeys.HalfUpLeft
                Else
                    hr.Direction = HRBoxDirectionKeys.AllUp
                End If
            Case HRBoxDirectionKeys.AllUp
                hr.Direction = HRBoxDirectionKeys.AllDown
            Case HRBoxDirectionKeys.HalfUpLeft
                hr.Direction = HRBoxDirectionKeys.HalfUp
            Case HRBoxDirectionKeys.HalfUp
                hr.Direction = HRBoxDirectionKeys.AllUp
        End Select
        ' Rotating moves the indoor ports, so the outlet links are dropped: each outlet tube's
        ' InItems is cleared and the box's OutItems is emptied. The box's own InItems is left as
        ' it is.
        For Each tb As Tube In hr.OutItems
            tb.InItems.Clear()
        Next
        hr.OutItems.Clear()
        ' All function points are rebuilt below in creation order: the left side port, the right
        ' side port, then the indoor ports from left to right.
        shape.FunctionPoints.Clear()

        Dim myfptype As SdoFunctionPointTypes = SdoFunctionPointTypes.ConnectPoint
        Dim myfpWidth As Double = 0
        Dim pin As SdoPoint = shape.Pin
        Dim myfpX As Double = 0
        ' Indoor ports sit on the row pin.Y−10, as when the box was created facing down, or on
        ' pin.Y+10 for the up-facing directions.
        Dim myfpYa As Double = pin.Y - 10
        Dim myfpYb As Double = pin.Y + 10

        ' Only counts of 4, 6 and 8 indoor units are handled; any other count leaves the shape
        ' with no function points after the Clear above.
        Select Case hr.Master.IndoorUnits
            Case 4
                If hr.Direction = HRBoxDirectionKeys.AllUp Then
                    shape.Image = _root.ImageManager.GetImage("hrbox_4portup")
                Else
                    shape.Image = _root.ImageManager.GetImage("hrbox_4port")
                End If
                myfpWidth = 40
                ' For 4 ports, the side ports are at pin.X±40 and the indoor ports at pin.X−30,
                ' −10, +10 and +30. The 6-port case uses ±60 and −50 to +50 in the same way.
                myfpX = pin.X - myfpWidth
                shape.FunctionPoints.Add((myfptype), (myfpX), pin.Y, 0, False, False, "")
                myfpX = pin.X + myfpWidth
                shape.FunctionPoints.Add((myfptype), (myfpX), pin.Y, 0, False, False, "")
                For i As Integer = 0 To hr.Master.IndoorUnits - 1
                    myfpX = pin.X - myfpWidth + 10 + i * 10 * 2
                    If hr.Direction = HRBoxDirectionKeys.AllUp Then
                        shape.FunctionPoints.Add((myfptype), (myfpX), myfpYb, 0, False, False, "")
                    Else
                        shape.FunctionPoints.Add((myfptype), (myfpX), myfpYa, 0, False, False, "")
                    End If
                Next
            Case 6
                If hr.Direction = HRBoxDirectionKeys.AllUp Then
                    shape.Image = _root.ImageManager.GetImage("hrbox_6portup")
                Else
                    shape.Image = _root.ImageManager.GetImage("hrbox_6port")
                End If
                myfpWidth = 60
                myfpX = pin.X - myfpWidth
                shape.FunctionPoints.Add((myfptype), (myfpX), pin.Y, 0, False, False, "")
                myfpX = pin.X + myfpWidth
                shape.FunctionPoints.Add((myfptype), (myfpX), pin.Y, 0, False, False, "")
                For i As Integer = 0 To hr.Master.IndoorUnits - 1
                    myfpX = pin.X - myfpWidth + 10 + i * 10 * 2
                    If hr.Direction = HRBoxDirectionKeys.AllUp Then
                        shape.FunctionPoints.Add((myfptype), (myfpX), myfpYb, 0, False, False, "")
                    Else
                        shape.FunctionPoints.Add((myfptype), (myfpX), myfpYa, 0, False, False, "")
                    End If
                Next
            Case 8
                If hr.Master.SetFlag Then
                    Select Case hr.Direction
                        Case HRBoxDirectionKeys.AllDown
                            shape.Image = _root.ImageManager.GetImage("hrbox_4x2port")
                        Case HRBoxDirectionKeys.AllUp
                            shape.Image = _root.ImageManager.GetImage("hrbox_4x2portup")
                        Case HRBoxDirectionKeys.HalfUp
                            shape.Image = _root.ImageManager.GetImage("hrbox_4x2porthalfup")
                        Case HRBoxDirectionKeys.HalfUpLeft
                            shape.Image = _root.ImageManager.GetImage("hrbox_4x2porthalfupleft")
                    End Select

                    ' The SetFlag box (220 wide) has side ports at pin.X±110, one group of four
                    ' ports at pin.X−100 to −40 and another at pin.X+40 to +100.
                    myfpWidth = 110
                    shape.FunctionPoints.Add(myfptype, pin.X - myfpWidth, pin.Y, 0, False, False, "")
                    shape.FunctionPoints.Add(myfptype, pin.X + myfpWidth, pin.Y, 0, False, False, "")
                    For i As Integer = 0 To hr.Master.IndoorUnits \ 2 - 1
                        myfpX = pin.X - myfpWidth + 10 + i * 10 * 2
                        ' The left group goes on the pin.Y+10 row for AllUp and HalfUpLeft, and
                        ' the right group goes on pin.Y−10 for AllDown and HalfUpLeft. So AllDown
                        ' puts both groups at −10 and AllUp both at +10, HalfUpLeft puts left at
                        ' +10 and right at −10, and HalfUp puts left at −10 and right at +10.
                        If hr.Direction = HRBoxDirectionKeys.AllUp OrElse hr.Direction = HRBoxDirectionKeys.HalfUpLeft Then
                            shape.FunctionPoints.Add(myfptype, myfpX, myfpYb, 0, False, False, "")
                        Else
                            shape.FunctionPoints.Add(myfptype, myfpX, myfpYa, 0, False, False, "")
                        End If
                    Next
                    For i As Integer = 0 To hr.Master.IndoorUnits \ 2 - 1
                        myfpX = pin.X + myfpWidth - 80 + 10 + i * 10 * 2
                        If hr.Direction = HRBoxDirectionKeys.AllDown OrElse hr.Direction = HRBoxDirectionKeys.HalfUpLeft Then
                            shape.FunctionPoints.Add(myfptype, myfpX, myfpYa, 0, False, False, "")
                        Else
                            shape.FunctionPoints.Add(myfptype, myfpX, myfpYb, 0, False, False, "")
                        End If
                    Next
                Else
                    If hr.Direction = HRBoxDirectionKeys.AllUp Then
                        shape.Image = _root.ImageManager.GetImage("hrbox_8portup")
                    Else
                        shape.Image = _root.ImageManager.GetImage("hrbox_8port")
                    End If

                    myfpWidth = 80
                    shape.FunctionPoints.Add(myfptype, pin.X - myfpWidth, pin.Y, 0, False, False, "")
                    shape.FunctionPoints.Add(myfptype, pin.X + myfpWidth, pin.Y, 0, False, False, "")
                    For i As Integer = 0 To hr.Master.IndoorUnits - 1
                        ' Eight indoor ports at pin.X−70 to +70 in steps of 20, between side ports
                        ' at ±80.
                        Dim x As Double = pin.X - 80 + 10 + i * 10 * 2
                        If hr.Direction = HRBoxDirectionKeys.AllUp Then
                            shape.FunctionPoints.Add(myfptype, x, myfpYb, 0, False, False, "")
                        Else
                            shape.FunctionPoints.Add(myfptype, x, myfpYa, 0, False, False, "")
                        End If
                    Next
                End If
        End Select
        shape.Refresh()
    End Sub

    ''' <summary>
    ''' Returns True when the tube must not be connected: either a direct HR-box connection, after
    ''' showing a message, or an over-capacity connection the user declines. False lets the
    ''' connection proceed.
    ''' </summary>
    Protected Function HRBoxConnectingCheck(tb As Tube) As Boolean
        Dim res As Boolean = False

        ' The tube's first vertex is looked up on the accessories layer before the unit layer, but
        ' the last vertex is looked up on the unit layer first. Where shapes on both layers touch
        ' an end, the layer that wins therefore differs by end.
        Dim shapeA As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, tb.Shape.Vertexes.Item(0), ReservedLayerKeys.Accessories, Nothing, Nothing)
        If shapeA Is Nothing Then
            shapeA = Me.SearchSdoShapeEx(Me._sdoActivePage, tb.Shape.Vertexes.Item(0), ReservedLayerKeys.Unit, Nothing, Nothing)
        End If
        Dim shapeB As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1), ReservedLayerKeys.Unit, Nothing, Nothing)
        If shapeB Is Nothing Then
            shapeB = Me.SearchSdoShapeEx(Me._sdoActivePage, tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1), ReservedLayerKeys.Accessories, Nothing, Nothing)
        End If
        ' An end with no shape, or with an untagged shape, counts as ObjectTypeKeys.None.
        Dim objectTypeA As ObjectTypeKeys = ObjectTypeKeys.None
        Dim objectTypeB As ObjectTypeKeys = ObjectTypeKeys.None
        If shapeA Is Nothing = False AndAlso shapeA.Tag Is Nothing = False Then
            objectTypeA = GetObjectType(shapeA.Tag)
        End If
        If shapeB Is Nothing = False AndAlso shapeB.Tag Is Nothing = False Then
            objectTypeB = GetObjectType(shapeB.Tag)
        End If

        Dim hr As HRBox = Nothing
        Dim ut As Object = Nothing
        Dim directConnect As Boolean = False
        Dim pt As New SdoPoint

        ' Select Case True runs the first case that holds. If both ends are HR boxes, the
        ' connection is rejected outright. Otherwise the HR-box end supplies pt and hr, and the
        ' other end, if typed, supplies ut. If neither end is an HR box, hr stays Nothing, both
        ' checks are skipped and False is returned.
        Select Case True
            Case objectTypeA = ObjectTypeKeys.HRBox AndAlso objectTypeB = ObjectTypeKeys.HRBox
                directConnect = True

            Case objectTypeA = ObjectTypeKeys.HRBox AndAlso objectTypeB <> ObjectTypeKeys.HRBox
                pt = tb.Shape.Vertexes.Item(0)
                hr = CType(shapeA.Tag, HRBox)
                If objectTypeB <> ObjectTypeKeys.None Then
                    ut = shapeB.Tag
                End If

            Case objectTypeA <> ObjectTypeKeys.HRBox AndAlso objectTypeB = ObjectTypeKeys.HRBox
                pt = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1)
                hr = CType(shapeB.Tag, HRBox)
                If objectTypeA <> ObjectTypeKeys.None Then
                    ut = shapeA.Tag
                End If

            Case Else
        End Select

        ' A tube ending on side port 0 or 1 of a box that already has an inlet counts as a direct
        ' connection; pt must equal the port location exactly.
        If hr IsNot Nothing AndAlso hr.InItems.Count > 0 Then
            If hr.Shape.FunctionPoints(0).Location.Equals(pt) OrElse hr.Shape.FunctionPoints(1).Location.Equals(pt) Then
                directConnect = True
            End If
        End If
        If directConnect = True Then
            REM check
            MessageBox.Show("Direct connection of indoor unit just after the HR-BOX is disapproved.",
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return True
        End If
        REM total capacity check
        If hr IsNot Nothing AndAlso hr.Master.SetFlag AndAlso ut IsNot Nothing Then
            ' The capacity check applies only to boxes whose master has SetFlag, and only when the
            ' far end has an object.
            Dim IsOverseaUnit As Boolean = False
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                IsOverseaUnit = True
            End If
            Dim spc As Double = 0.0
            ' Indoor units below the far end and below the box are combined. The key list stops a
            ' unit reached both ways from being counted twice.
            Dim list As List(Of IndoorUnit) = _activeSystem.Connection.GetBottomConnectedIndoorUnits(ut)
            list.AddRange(_activeSystem.Connection.GetBottomConnectedIndoorUnits(hr))
            Dim indoorunitKeys As New List(Of Integer)
            For Each indoorA As IndoorUnit In list
                If indoorunitKeys.Contains(indoorA.Key) = False Then
                    ' Each distinct unit adds its GetBottomConnectedIndoorUnitsCapacity result,
                    ' with the flag True outside overseas mode.
                    spc += _activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity((indoorA), Not IsOverseaUnit, Nothing)
                    indoorunitKeys.Add(indoorA.Key)
                End If
            Next
            ' Overseas mode compares in kW against Capacity; otherwise the comparison uses BTU/h
            ' against CapacityBTU.
            Dim hrc As Double = If(IsOverseaUnit, hr.Master.Capacity, hr.Master.CapacityBTU)
            Dim hru As String = If(IsOverseaUnit, "kW.", "BTU/h.")
            ' A total equal to the limit is allowed; only a strictly larger total warns.
            If spc > hrc Then
                Dim ermes As String = "The Total Capacity of Indoorunits to be connected to the " & hr.Master.ModelName &
                    " exceeds " & hrc.ToString("#,###.#") & hru
                Dim ermes2 As String = "The Total Capacity of Indoorunits to be connected to the " & hr.Master.ModelName &
                    " exceeds " & hrc.ToString("#,###.#") & hru & vbCrLf &
                    "Are you going to connect it?(yes/no)"
                REM check registered error list
                Dim fr As Boolean = False
                ' If an error list item already carries exactly ermes, the prompt is skipped and
                ' res stays False, so the connection goes ahead. The match is on the whole text,
                ' including the model name and the formatted limit.
                For Each ls As ErrorListItem In _activeSystem.ErrorLists
                    If ls.ErrorMessage = ermes Then
                        fr = True
                        Exit For
                    End If
                Next
                REM error list not found
                If fr = False Then
                    ' Any answer other than Yes rejects the connection.
                    If MessageBox.Show(ermes2,
                        Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.Yes Then
                        res = True
                    End If
                End If
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Returns False to reject and True otherwise; only systems whose outdoor unit division is
    ''' 3-way are checked at all.
    ''' </summary>
    Protected Function CheckConnectionSolenoidValve(tb As Tube) As Boolean
        Dim res As Boolean = True
        If _activeSystem.OutdoorUnitDivision.Is3way Then
            ' A 3-way tube may not have a solenoid valve or an HR box connected below it.
            If tb.Type = TubeTypes._3Way AndAlso (_activeSystem.Connection.GetBottomConnectedObjectType(tb, ObjectTypeKeys.電磁弁) OrElse _activeSystem.Connection.GetBottomConnectedObjectType(tb, ObjectTypeKeys.HRBox)) Then
                Return False
            End If
            If tb.Type = TubeTypes._2Way Then
                Dim up_objs As Object = Nothing
                ' A 2-way tube may not have an intelligent or multi controller connected above it;
                ' the objects found are written to up_objs but not used.
                If _activeSystem.Connection.GetTopConnectedObjectType(tb, ObjectTypeKeys.インテリジェントコントローラ, up_objs) OrElse _activeSystem.Connection.GetTopConnectedObjectType(tb, ObjectTypeKeys.マルチコントローラ, up_objs) Then
                    Return False
                End If
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns False to reject. With no obj, it rejects a safety shut-off valve kit below the tube
    ''' or a wired kit above it. With obj, it instead rejects that object if found below or above,
    ''' using the two-argument top lookup.
    ''' </summary>
    Protected Function CheckConnectionSafetyShutOffValveKit(tb As Tube, Optional obj As Object = Nothing) As Boolean
        Dim res As Boolean = True
        If obj Is Nothing Then
            If _activeSystem.Connection.GetBottomConnectedObjectType(tb, ObjectTypeKeys.安全しゃ断弁キット) Then
                REM 接続不可
                Return False
            End If
            Dim up_objs As Object = Nothing
            If _activeSystem.Connection.GetTopConnectedObjectType(tb, ObjectTypeKeys.安全しゃ断弁キット_配線, up_objs) Then
                REM 接続不可
                Return False
            End If
        Else
            If _activeSystem.Connection.GetBottomConnectedObjectType(tb, obj) Then
                REM 接続不可
                Return False
            End If
            If _activeSystem.Connection.GetTopConnectedObjectType(tb, obj) Then
                REM 接続不可
                Return False
            End If
        End If
        Return res
    End Function

    Protected Overridable Sub CheckFraudConnect()
        '間違った結線が存在しているかをチェックする
    End Sub

#End Region

End Class

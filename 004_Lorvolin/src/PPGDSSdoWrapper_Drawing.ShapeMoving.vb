' Handles the drawing page's move events: it checks drags while they happen and refreshes
' dependent state after they finish. The two Moving handlers run during a drag. They test the
' target position against risers, connected units, valves and group members, and set e.Cancel
' after a message when a rule fails; ShapeMoving also drags along shapes that share a group key
' and repositions risers and up-down parts. The two Moved handlers run afterwards. They rebuild
' polygon shapes for the current input mode's layer, set the shared _refresh flags, call
' AfterEditProcedure with _directShapeMoved, reset that field to False and redraw the page.
' MouseMove shows tooltips only while no page operation is in progress.
Option Explicit On

Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

''' <summary>
''' Partial class with the SdoPage event handlers
''' </summary>
Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "SdoPage events"

    ''' <summary>
    ''' Alles für die Bewegung von Elementen soll verarbeitet werden
    ''' </summary>
    ''' <param name="sender">
    ''' Das auslösende Objekt
    ''' </param>
    ''' <param name="e">
    ''' Die Eventargs mit den Positionen
    ''' </param>
    Protected Overrides Sub _sdoActivePage_ShapeEditHandleMoving(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoCancelShapeEditHandleEventArgs) Handles _sdoActivePage.ShapeEditHandleMoving
        ' Only ポリライン or 直角ポリライン tubes on the refrigerant-tubing layer are checked; dragging a
        ' handle of any other shape passes through with no cancellation and no tube refresh.
        If e.Shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso (e.Shape.ShapeType = SdoShapeTypes.直角ポリライン OrElse e.Shape.ShapeType = SdoShapeTypes.ポリライン) Then
            If e.Shape.Tag IsNot Nothing AndAlso TypeOf e.Shape.Tag Is Tube Then
                Dim tubeObj As Tube = CType(e.Shape.Tag, Tube)
                ' newBasePoint is where the handle will end up and newBasePoint2 is where it is
                ' now; e.g. a handle at (100, 200) dragged by (30, -10) gives (130, 190) and (100,
                ' 200).
                Dim newBasePoint As SdoPoint = New Belnedex.DrawingObjects.SdoPoint(e.EditHandle.Point.X + e.OffsetX, e.EditHandle.Point.Y + e.OffsetY)
                Dim newBasePoint2 As SdoPoint = New Belnedex.DrawingObjects.SdoPoint(e.EditHandle.Point.X, e.EditHandle.Point.Y)
                ' Searching at the handle's current position finds a riser group the tube end is
                ' attached to before the drag.
                Dim acssShp = SearchSdoShapeEx(tubeObj.Floor.Page, newBasePoint2, ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                If acssShp IsNot Nothing AndAlso acssShp.TopMost().Tag IsNot Nothing AndAlso TypeOf acssShp.TopMost.Tag Is Riser Then
                    Dim acss As SdoShape = acssShp.TopMost
                    ' When the handle starts on a riser, each shape at the target point is
                    ' checked, except background-layer shapes and that riser itself; landing on a
                    ' 室内機, 分岐, 集合分岐 or ライザー cancels the drag after text 9 is shown.
                    Dim shps As List(Of SdoShape) = SeachShapePin(newBasePoint, tubeObj.Floor.Page, 0)
                    For Each shp As SdoShape In shps
                        ' A hit on a group member is replaced by its top-most group, so the Tag
                        ' lookup and the reference comparison with acss both use the group shape.
                        If shp.ShapeType = SdoShapeTypes.グループ Then shp = shp.TopMost()
                        If shp.Layer.Background = False AndAlso Object.ReferenceEquals(shp, acss) = False Then
                            Dim objType As ObjectTypeKeys = GetObjectType(shp.Tag)
                            Select Case objType
                                Case ObjectTypeKeys.室内機, ObjectTypeKeys.分岐, ObjectTypeKeys.集合分岐, ObjectTypeKeys.ライザー
                                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 9), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    e.Cancel = True
                                    Return
                            End Select
                        End If
                    Next
                    ' The target point is judged against the riser's ConnectedFloor; a False
                    ' result cancels the drag without any message from this handler.
                    Dim pFloor As Floor = CType(acss.Tag, Riser).ConnectedFloor
                    If Not PairRiserShapePositionCheck(newBasePoint, pFloor) Then
                        e.Cancel = True
                        Return
                    End If
                End If
                ' This second search uses the target point, so the handle cannot be dropped onto a
                ' riser whose State is 中間階, whatever it was attached to before.
                Dim riserShp = SearchSdoShapeEx(tubeObj.Floor.Page, newBasePoint, ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                If riserShp IsNot Nothing AndAlso riserShp.TopMost().Tag IsNot Nothing AndAlso TypeOf riserShp.TopMost.Tag Is Riser Then
                    Dim riserobj As Riser = riserShp.TopMost.Tag
                    If riserobj.State = RiserStateKeys.中間階 Then
                        ' A temporary red circle of radius 150 on the UserInterface layer, with a
                        ' translucent fill (alpha 100), marks the blocking riser. It is drawn and
                        ' the page is redrawn before the modal message so it is visible, and it is
                        ' removed as soon as the message closes.
                        Dim cirleShape As Belnedex.DrawingObjects.SdoCircleShape = riserobj.Floor.Page.Shapes.AddCircle(riserobj.Shape.Pin, 150, ReservedLayerKeys.UserInterface)
                        cirleShape.LineColor = Color.Red
                        cirleShape.FillColor = Color.FromArgb(100, Color.Red)
                        cirleShape.FillDraw = True
                        cirleShape.Refresh()
                        riserobj.Floor.Page.Draw()
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 29), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        riserobj.Floor.Page.Shapes.Remove(cirleShape, True)
                        e.Cancel = True
                        Return
                    End If
                End If
                ' Reached only when no check cancelled the drag, so up-down parts and tube length
                ' are refreshed for accepted positions only.
                RefreshTubeConnectedUpDown(tubeObj)
                'ライザーや中間接続部材に対して移動量が相殺されたときに管長をリフレッシュする
                tubeObj.RefreshLength()
            End If
        End If
    End Sub

    ''' <summary>
    ''' ShapeEditHandleMoved event handler of the SdoPage
    ''' </summary>
    ''' <param name="sender">Source of the event.</param>
    ''' <param name="e">Event arguments with Shape, EditHandleIndex, OffsetX and OffsetY.</param>
    Protected Overrides Sub _sdoActivePage_ShapeEditHandleMoved(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapeEditHandleEventArgs) Handles _sdoActivePage.ShapeEditHandleMoved
        ' Records whether the edited shape was a refrigerant tube; this later decides whether
        ' _refreshBranch and _refreshMainTubeSizeUp are set.
        Dim mainItemChangeFlg As Boolean = False
        If e.Shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso (e.Shape.ShapeType = SdoShapeTypes.直角ポリライン OrElse e.Shape.ShapeType = SdoShapeTypes.ポリライン) Then
            mainItemChangeFlg = True
            If e.Shape.Tag IsNot Nothing AndAlso TypeOf e.Shape.Tag Is Tube Then
                Dim tubeObj As Tube = CType(e.Shape.Tag, Tube)
                tubeObj.SizeTextResetFlg = True

                ' 管に 1 個しか付いていないライザーの場合には管1 の描画も更新
                If ((tubeObj.InItems.Count = 1) AndAlso (TypeOf tubeObj.InItems(0) Is Riser)) _
                OrElse ((tubeObj.OutItems.Count = 1) AndAlso (TypeOf tubeObj.OutItems(0) Is Riser)) Then
                    ' InItems(0) is preferred whenever it is a Riser, even if InItems holds more
                    ' than one item; OutItems(0) is used only otherwise.
                    Dim itemRiser As Riser = Nothing
                    If (tubeObj.InItems.Count > 0) AndAlso (TypeOf tubeObj.InItems(0) Is Riser) Then
                        itemRiser = CType(tubeObj.InItems(0), Riser)
                    ElseIf (tubeObj.OutItems.Count > 0) AndAlso (TypeOf tubeObj.OutItems(0) Is Riser) Then
                        itemRiser = CType(tubeObj.OutItems(0), Riser)
                    End If
                    If (itemRiser IsNot Nothing) Then
                        Dim basePt As SdoPoint = itemRiser.Shape.Pin
                        ' The riser follows only when the dragged handle sat exactly on the
                        ' riser's pin and the riser is not 中間階; it moves by the same offset, e.g.
                        ' pin (500, 300) with offset (20, 0) ends at (520, 300).
                        If basePt.Equals(e.EditHandle.Point) AndAlso itemRiser.State <> RiserStateKeys.中間階 Then
                            'ライザーに 1 個の時も接続し直しがインタラクティブに表示されるようにする
                            Dim movedRisers As New List(Of Riser)
                            movedRisers.Add(itemRiser)
                            itemRiser.Shape.MoveOffset(e.OffsetX, e.OffsetY)
                            itemRiser.Shape.Refresh()
                            ' A one-element list and the handle offset are passed so connected
                            ' risers are repositioned with it; the undo buffers are reset after
                            ' this riser move.
                            _activeSystem.RefreshRiserPosition(_activeSystem.ActiveFloor, movedRisers, New SdoPoint(e.OffsetX, e.OffsetY), True)
                            _root.MainWindow.ResetUndoBuffers()
                        End If
                    End If
                End If

            End If
        End If
        ' Polygon shapes are rebuilt only for the layer that belongs to the current input mode; in
        ' any other mode nothing is rebuilt, and in 電源配線 only when PowerWiringSupported is True.
        Select Case Me._inputMode
            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                '現在冷媒配管モードの場合
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
            Case InputModeTypes.操作配線
                'ウレタン表示を更新する
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)
            Case InputModeTypes.電源配線
                'ウレタン表示を更新する
                If _root.PowerWiringSupported = True Then
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                End If
        End Select
        ' Every handle move sets the general refresh flags; branch and main-tube-size-up refreshes
        ' are requested only for tubes. _refreshMainTubeSizeUp is never cleared here, so an
        ' earlier True request is kept.
        If mainItemChangeFlg = True Then _refreshBranch = True
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        _refreshCleanlessPipingKit = True
        If mainItemChangeFlg = True Then _refreshMainTubeSizeUp = True
        ' Control-wiring decoration is refreshed after every handle move except in 操作配線 mode.
        If Me._inputMode <> InputModeTypes.操作配線 Then _activeSystem.Drawing.RefreshControlWiringDecoration()

        ' The page's active undo buffer is passed only when at least one exists; with an empty
        ' collection, Nothing is passed.
        Dim sdoUndoBuff As SdoUndoBuffer = Nothing
        If _sdoActivePage.UndoBuffers.Count > 0 Then sdoUndoBuff = _sdoActivePage.UndoBuffers.ActiveItem()
        AfterEditProcedure(_directShapeMoved, Nothing, sdoUndoBuff)

        ' Selection handling runs again with the same sender and arguments, so it reflects the
        ' shape after the edit.
        OnShapeSelected(sender, e)

        _sdoActivePage.Draw()
        ' Cleared after AfterEditProcedure has read it, so the next move event starts from False.
        _directShapeMoved = False
    End Sub

    ''' <summary>
    ''' Runs after one or more shapes finished moving: one pass over e.ShapeList turns the moved
    ''' shapes into flags, then polygons, up-down parts, refresh flags and the selection are
    ''' refreshed.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ShapeMoved(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs) Handles _sdoActivePage.ShapeMoved
        Dim mainItemChangeFlg As Boolean = False
        Dim continueFlg As Boolean = False
        Dim selectRiser As New List(Of Riser)
        Dim upDownChangeFlg As Boolean = False
        Dim riserChangeFlg As Boolean = False
        Dim solenoidValveChangeFlg As Boolean = False
        For Each shape As SdoShape In e.ShapeList
            ' Each shape is classified by the first matching rule and skipped for the others: a
            ' non-background 長方形 on the OutdoorUnit layer, then a valve Tag, then a refrigerant
            ' tube polyline. So each shape raises at most one flag.
            If shape.Layer.Background = False AndAlso shape.LayerKey = ReservedLayerKeys.OutdoorUnit AndAlso shape.ShapeType = SdoShapeTypes.長方形 Then
                continueFlg = True
                Continue For
            Else
                If shape.Tag IsNot Nothing Then
                    If TypeOf shape.Tag Is SolenoidValve OrElse TypeOf shape.Tag Is SafetyShutoffValveKit Then
                        solenoidValveChangeFlg = True
                        Continue For
                    End If
                End If

                If shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso (shape.ShapeType = SdoShapeTypes.直角ポリライン OrElse shape.ShapeType = SdoShapeTypes.ポリライン) Then
                    mainItemChangeFlg = True
                    Continue For
                End If

                ' UpDown and Riser tags count only on the Accessories layer; moved risers are also
                ' collected into selectRiser.
                If shape.LayerKey = ReservedLayerKeys.Accessories AndAlso shape.Tag IsNot Nothing AndAlso TypeOf shape.Tag Is UpDown Then
                    upDownChangeFlg = True
                ElseIf shape.LayerKey = ReservedLayerKeys.Accessories AndAlso shape.Tag IsNot Nothing AndAlso TypeOf shape.Tag Is Riser Then
                    selectRiser.Add(DirectCast(shape.Tag, Riser))
                    riserChangeFlg = True

                End If

            End If
        Next
        Select Case Me._inputMode
            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                '現在冷媒配管モードの場合
                If mainItemChangeFlg = True OrElse solenoidValveChangeFlg = True Then
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, e.UndoBuffer, Nothing, False)
                End If
            Case InputModeTypes.操作配線
                'ウレタン表示を更新する
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)
            Case InputModeTypes.電源配線
                'ウレタン表示を更新する
                If _root.PowerWiringSupported = True Then
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                End If
        End Select
        ' Any moved UpDown triggers RefreshTubeConnectedUpDown for every tube on the active floor,
        ' not only for tubes touching that part.
        If upDownChangeFlg = True Then
            'インタラクティブなアップダウン漏れがある場合すべての管に対して処理する()
            For Each tubeItem As Tube In _activeSystem.Tubes
                If tubeItem.Floor Is _activeSystem.ActiveFloor Then
                    ' 上下配管の場合、管の長さが変わる。管長に応じるボルトやセムの数が変わる場合に備え。
                    RefreshTubeConnectedUpDown(tubeItem)
                End If
            Next tubeItem
        End If
        If mainItemChangeFlg = True Then _refreshBranch = True
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        _refreshCleanlessPipingKit = True
        ' Forced to False first, then set True when an outdoor-unit rectangle, tube, UpDown or
        ' Riser moved; moving valves alone leaves it False.
        _refreshMainTubeSizeUp = False
        'Mainのselect管が選択されていた場合
        If continueFlg = True OrElse mainItemChangeFlg = True Then
            _refreshMainTubeSizeUp = True
        End If

        ' Control-wiring decoration is refreshed only when an outdoor-unit rectangle moved and the
        ' mode is not 操作配線.
        If continueFlg = True AndAlso _inputMode <> InputModeTypes.操作配線 Then _activeSystem.Drawing.RefreshControlWiringDecoration()

        ' ユニットが移動していたら、金具接続情報クラスを削除
        DeleteMovedUnitComment(e)

        'ライザー同士がくっついている場合は
        If upDownChangeFlg = True OrElse riserChangeFlg = True Then
            _refreshMainTubeSizeUp = True
        End If
        ' Unlike the edit-handle handler, no undo buffer is passed here.
        AfterEditProcedure(_directShapeMoved, Nothing, Nothing)

        ' 各種メニュー機能の使用可能・不能設定
        _root.MainWindow.RefreshEditMenuEnabled()

        '###SDOBug(移動後にすべての群がMovedされるため、選択を外している
        Dim targetShps As New List(Of SdoShape)
        ' Only moved shapes that are still in the page's shape collection are selected again, so
        ' shapes removed by the refresh steps above drop out of the selection.
        For Each s As SdoShape In e.ShapeList
            If Me._sdoActivePage.Shapes.Contains(s) = True Then
                targetShps.Add(s)
            End If
        Next
        _sdoActivePage.Selection.Clear()
        For Each s As SdoShape In targetShps
            _sdoActivePage.Selection.Add(s)
        Next
        '###

        _sdoActivePage.Draw()
        ' Cleared after AfterEditProcedure has read it, as in the edit-handle handler.
        _directShapeMoved = False
    End Sub

    ''' <summary>
    ''' ShapesMoving event handler of the SdoPage
    ''' </summary>
    ''' <param name="sender">Source of the event.</param>
    ''' <param name="e">Event arguments with Shapes, Offset.</param>
    Protected Overrides Sub _sdoActivePage_ShapeMoving(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoOffsetCancelShapesEventArgs) Handles _sdoActivePage.ShapeMoving
        ' Every check and the group drag below run only when UnitShapePositionCheck returns True;
        ' otherwise this handler does nothing.
        If UnitShapePositionCheck(e) = True Then

            ' The valve and reducer rules apply only when exactly one shape is dragged;
            ' multi-shape drags skip them.
            If e.ShapeList.Count = 1 Then
                If TypeOf (e.ShapeList(0).Tag) Is SolenoidValve Then
                    ' A SolenoidValve must land on a refrigerant-tube ポリライン found at its pin; with
                    ' none, text 11 is shown and the drag is cancelled.
                    Dim moveShape = SearchSdoShapeEx(Me._sdoActivePage, e.ShapeList(0).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
                    If moveShape Is Nothing Then
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 11), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Return
                    Else
                        '接続する管と電磁弁の組み合わせで判断
                        Dim moveTube As Tube = CType(moveShape.Tag, Tube)
                        If CheckConnectionSolenoidValve(moveTube) = False Then
                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            e.Cancel = True
                            Return
                        End If
                        ' Once the checks pass, the valve's pin is snapped to the nearest point on
                        ' that polyline so it stays on the tube.
                        e.ShapeList(0).Pin = GetPointNearDistanceLineOnPolyline(e.ShapeList(0).Pin, moveShape)
                    End If
                End If
                If TypeOf (e.ShapeList(0).Tag) Is SafetyShutoffValveKit Then
                    Dim moveShape = SearchSdoShapeEx(Me._sdoActivePage, e.ShapeList(0).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
                    If moveShape Is Nothing Then
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 11), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Return
                    Else
                        '接続する管と電磁弁の組み合わせで判断
                        Dim moveTube As Tube = CType(moveShape.Tag, Tube)
                        If CheckConnectionSafetyShutOffValveKit(moveTube, e.ShapeList(0).Tag) = False Then
                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            e.Cancel = True
                            Return
                        End If
                        e.ShapeList(0).Pin = GetPointNearDistanceLineOnPolyline(e.ShapeList(0).Pin, moveShape)

                        ' With two or more indoor units downstream, the downstream capacity is
                        ' rounded to two decimals away from zero. It must not exceed the largest
                        ' Capacity among kits with the system's group key and Count below 2; e.g.
                        ' 22.456 rounds to 22.46, which against a maximum of 22.4 cancels the
                        ' drag. If no kit matches, the maximum stays 0 and any positive capacity
                        ' cancels.
                        Dim indoorList As New List(Of IndoorUnit)
                        _activeSystem.Connection.EnumBottomConnectedIndoorUnits(moveTube, indoorList, True, False)
                        If indoorList.Count >= 2 Then
                            '下流に接続されている負荷の能力を取得
                            Dim capa As Double = Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(moveTube, False, Nothing), 2, MidpointRounding.AwayFromZero)
                            Dim maxItemCapa As Double = 0
                            Dim shutKey As Integer = _activeSystem.OutdoorUnitDivision.SafetyShutoffValveKitGroupKey
                            For Each s As Lorvolin.FixedDataObjects.FixedSafetyShutoffValveKit In Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits
                                If s.GroupID = shutKey AndAlso s.Count < 2 AndAlso s.Capacity > maxItemCapa Then
                                    maxItemCapa = s.Capacity
                                End If
                            Next
                            '取得できた最大能力と比較
                            If capa > maxItemCapa Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Return
                            End If
                        End If
                    End If

                End If
                ' A single dragged Reducer is always refused with text 11.
                If TypeOf (e.ShapeList(0).Tag) Is Reducer Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 11), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Return
                End If
            End If

            '選択した部材の群とその他の部材を取得
            Dim otherShps As New List(Of SdoShape)
            ' otherGrps holds group keys that were already expanded, so each group's members are
            ' gathered once; otherShps collects the shapes to drag along.
            Dim otherGrps As New List(Of Integer)

            '移動させるライザー群を取得
            Dim riserList As New List(Of Riser)
            Dim upDownRiserList As New List(Of UpDown)

            For Each sdoobj In e.ShapeList
                Dim sdoType As SdoShapeTypes = sdoobj.ShapeType
                If sdoType = SdoShapeTypes.ポリライン Then
                    If sdoobj.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso sdoobj.Tag IsNot Nothing AndAlso TypeOf sdoobj.Tag Is Tube Then
                        Dim tubeX As Tube = DirectCast(sdoobj.Tag, Tube)
                        tubeX.SizeTextResetFlg = True
                    End If
                End If

                If sdoobj.Tag IsNot Nothing Then
                    ' The keys stay -1 for shapes that are not a tube polyline, riser group or
                    ' up-down group, and the refGrpKey > 0 test then skips them; a key of 0 is
                    ' skipped too.
                    Dim refGrpKey As Integer = -1
                    Dim FloorKey As Integer = -1
                    If sdoobj.ShapeType = SdoShapeTypes.ポリライン AndAlso sdoobj.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso TypeOf sdoobj.Tag Is Tube Then
                        Dim ref As Tube = CType(sdoobj.Tag, Tube)
                        refGrpKey = ref.GenerateGroupKey
                        FloorKey = ref.Floor.Key
                    ElseIf sdoobj.ShapeType = SdoShapeTypes.グループ AndAlso sdoobj.LayerKey = ReservedLayerKeys.Accessories AndAlso TypeOf sdoobj.Tag Is Riser Then
                        Dim riserObj As Riser = CType(sdoobj.Tag, Riser)
                        refGrpKey = riserObj.GenerateGroupKey
                        FloorKey = riserObj.Floor.Key
                        riserList.Add(riserObj)
                        ' 移動確定ではなく移動中であるというイベントのため、
                        ' ライザー位置を確定して親子関係を再計算するタイミングを逃がさないため、ここでライザー位置を補正
                        If PairRiserShapePositionCheck(riserObj.Shape.Pin, riserObj.ConnectedFloor) = False Then
                            e.Cancel = True
                            Return
                        End If
                    ElseIf sdoobj.ShapeType = SdoShapeTypes.グループ AndAlso sdoobj.LayerKey = ReservedLayerKeys.Accessories AndAlso TypeOf sdoobj.Tag Is UpDown Then
                        Dim upDownObj As UpDown = CType(sdoobj.Tag, UpDown)
                        refGrpKey = upDownObj.GenerateGroupKey
                        FloorKey = upDownObj.Floor.Key
                        upDownRiserList.Add(upDownObj)
                    End If
                    If refGrpKey > 0 AndAlso otherGrps.Contains(refGrpKey) = False Then
                        ' For each object sharing the group key on that floor, tubes, risers and
                        ' branches contribute their shapes. Risers found this way also join
                        ' riserList so they are repositioned too. The dragged shape itself and
                        ' duplicates are left out.
                        Dim shps = _activeSystem.GetObjectsWidthSameGroupKey(refGrpKey, FloorKey)
                        For Each obj In shps
                            Dim shape As SdoShape = Nothing
                            If TypeOf obj Is Tube Then
                                '管の場合
                                shape = CType(obj, Tube).Shape
                                Dim tubeObj As Tube = CType(obj, Tube)
                                tubeObj.SizeTextResetFlg = True
                            ElseIf TypeOf obj Is Riser Then
                                'ライザーの場合
                                shape = CType(obj, Riser).Shape
                                Dim riser1 As Riser = CType(obj, Riser)
                                riser1.SizeTextResetFlg = True
                                If riserList.Contains(riser1) = False Then riserList.Add(riser1)
                            ElseIf TypeOf obj Is Branch Then
                                '分岐器の場合
                                shape = CType(obj, Branch).Shape
                            End If
                            If Object.ReferenceEquals(shape, sdoobj) = False AndAlso shape IsNot Nothing AndAlso otherShps.Contains(shape) = False Then otherShps.Add(shape)
                        Next
                        otherGrps.Add(refGrpKey)
                    End If
                End If
            Next
            '選択されていない群に属する部材をOffset分移動
            For Each s In otherShps
                If _sdoActivePage.Selection.Contains(s) = False Then
                    s.MoveOffset(e.Offset)
                    s.Refresh()
                End If
            Next

            ' All collected risers, whether dragged directly or reached through a group, are
            ' repositioned with the drag offset; the undo buffers are then reset.
            If riserList.Count > 0 Then
                '移動させた場合
                'ライザーリストにあるライザー同士が移動関連であるか親子関係であるかを再チェック
                _activeSystem.RefreshRiserPosition(_activeSystem.ActiveFloor, riserList, e.Offset, False)
                Me._root.MainWindow.ResetUndoBuffers()
            End If

            ' Up-down parts are repositioned the same way with the drag offset, after which the
            ' undo buffers are reset again.
            If upDownRiserList.Count > 0 Then
                _activeSystem.RefreshUpDownPosition(_activeSystem.ActiveFloor, upDownRiserList, e.Offset, False)
                Me._root.MainWindow.ResetUndoBuffers()
            End If

            ' Redraws the selection and page so the dragged-along shapes show at their new
            ' positions while the drag continues.
            _sdoActivePage.Selection.Refresh()
            _sdoActivePage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' ShapePointSearching event handler of the SdoPage
    ''' </summary>
    ''' <param name="sender">Source of the event.</param>
    ''' <param name="e">Event arguments with KeyDowns, MousePoint and FindPoint.</param>
    Protected Overrides Sub _sdoActivePage_ShapePointSearching(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoPointSearchingEventArgs) _
        Handles _sdoActivePage.ShapePointSearching

        ' 500kPas対策 右クリックが「戻る」になっているため、何もしないように変更
    End Sub

    ''' <summary>
    ''' マウスが移動したらマウスの下にあるパーツに、パーツにバーコードが設定している場合、ツール「ヒント」に、
    ''' パーツのモデルとバーコードをを表示する
    ''' </summary>
    ''' <param name="sender">イベントのソース</param>
    ''' <param name="e">マウスの移動情報</param>
    Protected Overrides Sub _sdoActivePage_MouseMove(ByVal sender As Object, e As Belnedex.DrawingObjects.SdoMouseEventArgs) Handles _sdoActivePage.MouseMove
        ' Tooltips appear only while the page has no operation in progress. When RenewalSupported
        ' is True, they are also suppressed in the 配管径入力 and 分岐管選択 action modes.
        If (Me._sdoActivePage.OperationMode = SdoOperationModes.None) Then
            If _root.RenewalSupported = True Then
                If Not (Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力 OrElse Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.分岐管選択) Then
                    Me.SetToolTipText(sender, e)
                End If
            Else
                Me.SetToolTipText(sender, e)
            End If
        End If
    End Sub

#End Region 'SdoPage events

End Class

' Snaps dragged schematic shapes to a grid, checks valve moves, and turns mouse input into actions
' on the page. When one valve shape is dragged alone, ShapeMoving first checks the tube under it
' and its capacity, and cancels the move if a check fails. It then snaps each shape: units and
' controllers go to the centre of a 200-unit cell, lines and small parts go to the nearest
' multiple of 10. When every unit is in the drag, it also moves all other shapes on enabled layers
' by the same net amount. The mouse handlers branch on the wrapper's action mode, so what a click
' does depends on the mode set beforehand.
Option Strict Off
Imports Belnedex
Imports Belnedex.DrawingObjects
Imports C1.C1Pdf
Imports Lorvolin.DocumentObjects

Partial Public Class PPGDSSdoWrapper_Schematic
    Inherits PPGDSSdoWrapper

#Region "Variables"


#End Region 'Variables

#Region "Properties"

#End Region 'Properties

#Region "Methods"

#Region "Events"

#Region "Drawing"

    Protected Overrides Sub _sdoActivePage_ShapeMoving(sender As Object, e As SdoOffsetCancelShapesEventArgs) Handles _sdoActivePage.ShapeMoving
        ' When the position check fails, the handler returns without setting Cancel, so the drag
        ' itself is not cancelled here.
        If Me.UnitShapePositionCheck(e) = False Then Exit Sub

#Region "移動する図形チェック"
        ' These checks apply only when exactly one shape is dragged; a valve moved together with
        ' other shapes skips them.
        If e.ShapeList.Count = 1 Then
            If TypeOf e.ShapeList(0).Tag Is SolenoidValve = True Then
                '電磁弁
                Dim tubeShape As SdoShape = Me.SearchSdoShapeEx(_sdoActivePage, e.ShapeList(0).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                If tubeShape Is Nothing Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 11), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Exit Sub
                End If

                Dim tube2 As Tube = CType(tubeShape.Tag, Tube)
                If Me.CheckConnectionSolenoidValve(tube2) = False Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Exit Sub
                End If
                '容量チェック
                Dim indoorCapacity As Double = Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tube2, False, Nothing), 2, MidpointRounding.AwayFromZero)
                Dim maxValveCapacity As Double = 0
                Dim GroupKey As Integer = _activeSystem.OutdoorUnitDivision.SolenoidValveGroupKey
                For Each fsv As FixedDataObjects.FixedSolenoidValve In FixedDataObjects.FixedDatas.SolenoidValves
                    ' Only catalogue valves in the division's group with Count below 2 count
                    ' toward the limit. If none match, the maximum stays 0 and any positive indoor
                    ' capacity cancels the move.
                    If fsv.GroupID <> GroupKey OrElse fsv.Count >= 2 Then Continue For
                    If fsv.Capacity > maxValveCapacity Then
                        maxValveCapacity = fsv.Capacity
                    End If
                Next
                If indoorCapacity > maxValveCapacity Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf TypeOf e.ShapeList(0).Tag Is SafetyShutoffValveKit = True Then
                '安全しゃ断弁
                Dim tubeShape As SdoShape = Me.SearchSdoShapeEx(_sdoActivePage, e.ShapeList(0).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                If tubeShape Is Nothing Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 11), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Exit Sub
                End If

                ' The Tag of the found polyline is assumed to be a Tube; another Tag type makes
                ' this cast throw.
                Dim tube2 As Tube = CType(tubeShape.Tag, Tube)
                If Me.CheckConnectionSafetyShutOffValveKit(tube2, e.ShapeList(0).Tag) = False Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 2), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Exit Sub
                End If
                '容量チェック
                Dim unitList As New List(Of IndoorUnit)
                _activeSystem.Connection.EnumBottomConnectedIndoorUnits(tube2, unitList, True, False)
                ' The capacity limit for a safety shutoff kit is checked only when two or more
                ' indoor units are connected below the tube; with one unit the move is allowed
                ' once the connection check passes.
                If unitList.Count >= 2 Then
                    Dim indoorCapacity As Double = Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tube2, False, Nothing), 2, MidpointRounding.AwayFromZero)
                    Dim maxValveCapacity As Double = 0
                    Dim GroupKey As Integer = _activeSystem.OutdoorUnitDivision.SafetyShutoffValveKitGroupKey
                    For Each fsv As FixedDataObjects.FixedSafetyShutoffValveKit In FixedDataObjects.FixedDatas.SafetyShutoffValveKits
                        If fsv.GroupID <> GroupKey OrElse fsv.Count >= 2 Then Continue For
                        If fsv.Capacity > maxValveCapacity Then
                            maxValveCapacity = fsv.Capacity
                        End If
                    Next
                    If indoorCapacity > maxValveCapacity Then
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            ElseIf TypeOf e.ShapeList(0).Tag Is Reducer = True Then
                'インラインレデューサー
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 11), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
                Exit Sub
            End If
        End If
#End Region


        ' When set, every dragged shape is shifted by _dropDelta so the first unit-like image
        ' lands on a 200-grid centre and the rest keep their positions relative to it.
        Dim _drop As Boolean = False
        Dim _dropDelta As SdoPoint = Nothing

        For Each shape As SdoShape In e.ShapeList
            Select Case shape.ShapeType
                Case SdoShapeTypes.イメージ
                    ' Only images whose Tag is not a ShapeTagItem are looked at here; the first
                    ' matching one decides the delta and the loop stops.
                    If TypeOf shape.Tag Is ShapeTagItem = False Then
                        Dim temp As ObjectTypeKeys = PpgGlobalModule.GetObjectType(shape.Tag)
                        If temp = ObjectTypeKeys.室外機 OrElse temp = ObjectTypeKeys.室内機 OrElse temp = ObjectTypeKeys.HRBox OrElse temp = ObjectTypeKeys.インテリジェントコントローラ OrElse temp = ObjectTypeKeys.マルチコントローラ OrElse temp = ObjectTypeKeys.システムコントローラ OrElse temp = ObjectTypeKeys.スケジュールタイマー OrElse temp = ObjectTypeKeys.ゲートウェイ OrElse temp = ObjectTypeKeys.通信アダプタ OrElse temp = ObjectTypeKeys.コントローラアダプタ Then
                            ' The delta is the pin's distance from its 200-cell centre. For
                            ' example, pin X 437 gives 437\200 = 2, so the centre is 500 and the
                            ' delta is -63. Subtracting the delta then moves X to 500.
                            _dropDelta = New SdoPoint(shape.Pin.X - ((CType(shape.Pin.X, Long) \ 200) * 200 + 100), shape.Pin.Y - ((CType(shape.Pin.Y, Long) \ 200) * 200 + 100))
                            _drop = True
                            Exit For
                        End If
                    End If
            End Select
        Next

#Region "屋外機が全体移動するときはビジー全体移動とみなし室内機同士をコネクトする"

        ' Stays True only when every outdoor and indoor unit that has a shape is part of this
        ' drag and at least one unit shape is, so a drag without units moves its own shapes only.
        Dim bBushConnectUnit As Boolean = e.ShapeList.Exists(Function(s) TypeOf s.Tag Is OutdoorUnit OrElse TypeOf s.Tag Is IndoorUnit)

        For Each outUnit As OutdoorUnit In _activeSystem.OutdoorUnits
            ' A single outdoor unit with a shape that is outside the drag turns the whole-system
            ' move off.
            If outUnit.Shape IsNot Nothing AndAlso e.ShapeList.Contains(CType(outUnit.Shape, SdoShape)) = False Then
                bBushConnectUnit = False
                Exit For
            End If
        Next

        If bBushConnectUnit Then
            For Each inUnit As IndoorUnit In _activeSystem.IndoorUnits
                If inUnit.Shape IsNot Nothing AndAlso e.ShapeList.Contains(CType(inUnit.Shape, SdoShape)) = False Then
                    bBushConnectUnit = False
                    Exit For
                End If
            Next
        End If
#End Region

        For Each shape As SdoShape In e.ShapeList
            ' In drop mode every shape gets the same shift, so lines and valves stay attached to
            ' the snapped unit instead of being snapped one by one.
            If _drop Then
                shape.Pin = New SdoPoint(shape.Pin.X - _dropDelta.X, shape.Pin.Y - _dropDelta.Y)
                shape.Refresh()
            Else
                Select Case shape.ShapeType
                    Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン, SdoShapeTypes.円弧
                        ' Framework-layer lines are not snapped. For the others, the whole shape
                        ' is shifted so its first vertex lands on the nearest multiple of 10. For
                        ' example, X 123 gives (128\10)*10 = 120, a delta of 3, and the pin moves
                        ' by -3.
                        If shape.LayerKey <> ReservedLayerKeys.Framework Then
                            Dim pinDelta As SdoPoint = New SdoPoint(shape.Vertexes.Item(0).X - (CType(shape.Vertexes.Item(0).X + 5, Long) \ 10) * 10, shape.Vertexes.Item(0).Y - (CType(shape.Vertexes.Item(0).Y + 5, Long) \ 10) * 10)
                            shape.Pin = New SdoPoint(shape.Pin.X - pinDelta.X, shape.Pin.Y - pinDelta.Y)
                            shape.Refresh()
                            If shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso TypeOf shape.Tag Is Tube Then
                                ' A moved tube is flagged so its size text gets reset.
                                CType(shape.Tag, Tube).SizeTextResetFlg = True
                            End If
                        End If

                    Case SdoShapeTypes.イメージ
                        If TypeOf shape.Tag Is ShapeTagItem Then
                            Select Case CType(shape.Tag, ShapeTagItem).ItemType
                                Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機, ObjectTypeKeys.コントローラアダプタ
                                    ' Units and the controller adapter snap to the centre of their
                                    ' 200-unit cell: X 437 becomes 500.
                                    shape.Pin = New SdoPoint((CType(shape.Pin.X, Long) \ 200) * 200 + 100, (CType(shape.Pin.Y, Long) \ 200) * 200 + 100)
                                ' The cases from here down to the ice storage unit are empty, and
                                ' VB cases do not fall through, so those items keep their dragged
                                ' position unsnapped.
                                Case ObjectTypeKeys.電動弁
                                Case ObjectTypeKeys.EEEバルブ
                                Case ObjectTypeKeys.集合電磁弁
                                Case ObjectTypeKeys.分岐菅
                                Case ObjectTypeKeys.配管
                                Case ObjectTypeKeys.レデューサー
                                Case ObjectTypeKeys.操作配線
                                Case ObjectTypeKeys.氷蓄熱ユニット
                                Case ObjectTypeKeys.ヘッダー
                                    ' Math.Round uses banker's rounding by default, so a
                                    ' coordinate of exactly 25 becomes 20 while 35 becomes 40.
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                Case ObjectTypeKeys.電磁弁
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                Case ObjectTypeKeys.トリプル
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                Case ObjectTypeKeys.インテリジェントコントローラ, ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.システムコントローラ, ObjectTypeKeys.スケジュールタイマー, ObjectTypeKeys.ゲートウェイ, ObjectTypeKeys.通信アダプタ
                                    shape.Pin = New SdoPoint((CType(shape.Pin.X, Long) \ 200) * 200 + 100, (CType(shape.Pin.Y, Long) \ 200) * 200 + 100)
                                Case ObjectTypeKeys.ボールバルブ
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                Case ObjectTypeKeys.ガス管弁キット
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                Case ObjectTypeKeys.安全しゃ断弁キット
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                Case ObjectTypeKeys.HRBox
                                    ' An HR box is snapped to 10 only when HR boxes are supported;
                                    ' otherwise its position is left as dragged.
                                    If _root.HRBoxSupported = False Then
                                    Else
                                        shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                    End If
                            End Select
                        Else
                            ' Tags that are not ShapeTagItem are classified by object type; any
                            ' type not listed falls to the nearest-10 snap below.
                            Dim temp As ObjectTypeKeys = PpgGlobalModule.GetObjectType(shape.Tag)
                            If temp = ObjectTypeKeys.室外機 OrElse temp = ObjectTypeKeys.室内機 OrElse temp = ObjectTypeKeys.HRBox OrElse temp = ObjectTypeKeys.コントローラアダプタ Then
                                shape.Pin = New SdoPoint((CType(shape.Pin.X, Long) \ 200) * 200 + 100, (CType(shape.Pin.Y, Long) \ 200) * 200 + 100)
                            ElseIf temp = ObjectTypeKeys.インテリジェントコントローラ OrElse temp = ObjectTypeKeys.マルチコントローラ OrElse temp = ObjectTypeKeys.システムコントローラ OrElse temp = ObjectTypeKeys.スケジュールタイマー OrElse temp = ObjectTypeKeys.ゲートウェイ OrElse temp = ObjectTypeKeys.通信アダプタ Then
                                shape.Pin = New SdoPoint((CType(shape.Pin.X, Long) \ 200) * 200 + 100, (CType(shape.Pin.Y, Long) \ 200) * 200 + 100)
                            Else
                                ' Adding 5 before the integer division rounds to the nearest 10
                                ' for positive coordinates. For example, X 87 gives 92\10*10 = 90,
                                ' a delta of -3.
                                Dim pinDelta As SdoPoint = New SdoPoint(shape.Pin.X - ((CType(shape.Pin.X + 5, Long) \ 10) * 10), shape.Pin.Y - ((CType(shape.Pin.Y + 5, Long) \ 10) * 10)) ' ずれ計算
                                shape.Pin = New SdoPoint(shape.Pin.X - pinDelta.X, shape.Pin.Y - pinDelta.Y)
                                shape.Refresh()
                            End If
                        End If
                        shape.Refresh()
                End Select
            End If
        Next


        ' In a whole-system move, shapes left out of the drag are moved too, so the whole drawing
        ' shifts together.
        If bBushConnectUnit Then

            'ブッシュコネクト
            _dropDelta.X = e.Offset.X - _dropDelta.X
            _dropDelta.Y = e.Offset.Y - _dropDelta.Y

            For Each shape As SdoShape In _sdoActivePage.Shapes
                ' Only shapes on enabled layers are moved. Each one is registered in the drag's
                ' undo buffer before it moves, so undoing the drag restores it as well.
                If _sdoActivePage.Layers(shape.LayerKey).Enabled AndAlso e.ShapeList.Contains(shape) = False Then
                    e.UndoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, False, False)
                    shape.MoveOffset(_dropDelta.X, _dropDelta.Y)
                    shape.Refresh()
                End If
            Next

            ' Records that shapes outside the dragged list were moved directly by this handler.
            _directShapeMoved = True

        End If

    End Sub

    Protected Overrides Sub _sdoActivePage_ShapePointSearching(sender As Object, e As Belnedex.DrawingObjects.SdoPointSearchingEventArgs) Handles _sdoActivePage.ShapePointSearching
        ' Point search results snap to the 10 grid except while drawing free lines or free arcs,
        ' which keep exact points.
        If _sdoWrapperActionMode <> SdoWrapperActionModeKeys.フリーライン入力 And _sdoWrapperActionMode <> SdoWrapperActionModeKeys.フリー円弧入力 Then
            e.SearchFoundPointDatas.FoundPoint.X = Math.Round(e.SearchFoundPointDatas.FoundPoint.X / 10) * 10
            e.SearchFoundPointDatas.FoundPoint.Y = Math.Round(e.SearchFoundPointDatas.FoundPoint.Y / 10) * 10
        End If
    End Sub

    Protected Overrides Sub _sdoActivePage_MouseMove(sender As Object, e As SdoMouseEventArgs) Handles _sdoActivePage.MouseMove
        ' Hover feedback runs only while no page operation is in progress.
        If _sdoActivePage.OperationMode = SdoOperationModes.None Then
            ' When renewal is supported, tooltips are suppressed in tube diameter and branch
            ' selection modes, but the capacity error check still runs on every idle move.
            If _root.RenewalSupported Then
                If Me.SdoWrapperActionMode <> SdoWrapperActionModeKeys.配管径入力 AndAlso Me.SdoWrapperActionMode <> SdoWrapperActionModeKeys.分岐管選択 Then
                    Me.SetToolTipText(sender, e)
                End If
            Else
                Me.SetToolTipText(sender, e)
            End If
            Me.SetIsCapacityError(sender, e)
        End If
    End Sub

    Protected Overrides Sub _sdoActivePage_MouseDoubleClick(sender As Object, e As SdoMouseEventArgs) Handles _sdoActivePage.MouseDoubleClick
        ' Double-click acts only on a single selection; with none or several selected, nothing
        ' happens.
        If Me._sdoActivePage.Selection.Count = 1 Then
            If Me._sdoActivePage.Selection.Item(0).ShapeType = SdoShapeTypes.直角ポリライン Then
                Me.EditTubingLength(Me._sdoActivePage.Selection.Item(0))
            ElseIf Me._sdoActivePage.Selection.Item(0).ShapeType = SdoShapeTypes.テキスト AndAlso TypeOf CType(Me._sdoActivePage.Selection.Item(0).Tag, Comment).OwnerObject Is Tube Then
                Dim value As SdoShape = CType(CType(Me._sdoActivePage.Selection.Item(0).Tag, Comment).OwnerObject, Tube).Shape
                ' The tube replaces the label in the selection, so the length editor receives the
                ' tube shape.
                Me._sdoActivePage.Selection.Clear()
                Me._sdoActivePage.Selection.Add(value)
                Me.EditTubingLength(Me._sdoActivePage.Selection.Item(0))
            Else
                Me.ShowProperty(Me._sdoActivePage.Selection.Item(0))
            End If
        End If
    End Sub

    Protected Overrides Sub _sdoActivePage_MouseDown(sender As Object, e As MouseEventArgs) Handles _sdoActivePage.MouseDown
        Select Case _sdoWrapperActionMode
            Case SdoWrapperActionModeKeys.Normal
                Select Case e.Button
                    Case MouseButtons.Left
                    Case MouseButtons.Right
                        ' Right-click rotates instead of opening the menu only when HR boxes are
                        ' supported and every selected shape is an HR box image; an empty
                        ' selection opens the menu.
                        Dim only_HRBox As Boolean = False
                        If _root.HRBoxSupported Then
                            If _sdoActivePage.Selection.Count <> 0 Then
                                Dim hrboxCount As Integer = 0
                                For Each shape As SdoShape In _sdoActivePage.Selection
                                    If shape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf shape.Tag Is HRBox Then
                                        hrboxCount += 1
                                    End If
                                Next
                                If hrboxCount = _sdoActivePage.Selection.Count Then
                                    only_HRBox = True
                                End If
                            End If
                        End If
                        If only_HRBox Then
                            For Each sds As SdoShape In _sdoActivePage.Selection
                                If sds.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf sds.Tag Is HRBox Then
                                    Dim newShape As SdoImageShape = DirectCast(sds, SdoImageShape)
                                    Me.RotateHRBox(newShape)
                                End If
                            Next
                            ' After rotation, connections, the information layer and the error
                            ' check are refreshed in that order before redrawing, so rotated ports
                            ' are reconnected before errors are evaluated.
                            _activeSystem.Connection.RefreshConnections()
                            _activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                            _activeSystem.ErrorCheck(ErrorCheckRangeKeys.All)
                            _sdoActivePage.Draw()
                        End If

                        If only_HRBox = False Then
                            If _sdoActivePage.OperationMode = SdoOperationModes.None And _
                                _sdoActivePage.ActionMode = SdoActionModes.None Then

                                ' The context menu opens only when the left button is not also
                                ' held down, so it does not interfere with mouse events during
                                ' data entry.
                                If (Control.MouseButtons And MouseButtons.Left) = 0 Then ' データセット入力中のマウスイベントとの干渉を防ぐ
                                    Me.OnShowContextMenu(sender, e)
                                End If
                            End If
                        End If
                End Select
            Case SdoWrapperActionModeKeys.配管径入力 'ribbonの配管径ボタンがプッシュされていた場合
                ' Tube diameter mode does nothing without renewal support; the refresh at the end
                ' of this case is skipped as well.
                If _root.RenewalSupported = False Then
                    Exit Sub
                End If
                Dim longerOrShorterSearchDirectionShape As SdoShape = Nothing
                ' A shape stored in the picture box's tag has its line colour restored, the
                ' user-interface layer shapes are cleared, and the box is hidden. Otherwise the
                ' first Tube shape on the page is used, only to supply the layer and shape type
                ' for the hit search.
                If _pictBox IsNot Nothing = True AndAlso _pictBox.Tag IsNot Nothing = True Then
                    longerOrShorterSearchDirectionShape = CType(_pictBox.Tag, SdoShape)
                    longerOrShorterSearchDirectionShape.LineColor = _normalLineColor
                    RemoveShapesByLayerKey(_sdoActivePage, ReservedLayerKeys.UserInterface)
                    _pictBox.Hide()
                Else
                    For Each shape As SdoShape In _sdoActivePage.Shapes
                        If TypeOf shape.Tag Is Tube Then
                            longerOrShorterSearchDirectionShape = shape
                            Exit For
                        End If
                    Next
                End If

                If e.Button = MouseButtons.Left AndAlso longerOrShorterSearchDirectionShape IsNot Nothing Then
                    ' The click is converted to world coordinates and matched against shapes of
                    ' that layer and type.
                    Dim hitShape As SdoShape = Me.SearchSdoShapeEx(_sdoActivePage, _sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location), longerOrShorterSearchDirectionShape.LayerKey, longerOrShorterSearchDirectionShape.ShapeType, Nothing)
                    If hitShape IsNot Nothing AndAlso TypeOf hitShape.Tag Is Tube = True Then
                        If _sdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管径入力 Then
                            Me.EditTubingDiameter(hitShape)
                        End If
                    Else
                        ' Clicking anywhere that is not a tube leaves diameter mode.
                        Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                    End If
                Else
                    ' Any button other than left, or a page with no tube, also returns to
                    ' Normal mode.
                    Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End If
                ' Tube judgement, the information layer refresh and the redraw run after every
                ' click in this mode, whether or not a diameter was edited.
                _activeSystem.TubeJudgement()
                _activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                _sdoActivePage.Draw()
            Case SdoWrapperActionModeKeys.分岐管選択
                If _root.RenewalSupported = False Then
                    Exit Sub
                End If
                ' Any click in branch selection mode hides the selection box if it is showing and
                ' returns to Normal mode.
                If _selectBranchBox IsNot Nothing = True Then
                    If _selectBranchBox.Visible = True Then
                        _selectBranchBox.Hide()
                    End If
                End If
                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
            Case SdoWrapperActionModeKeys.フリーライン入力, SdoWrapperActionModeKeys.フリー円弧入力
                Select Case e.Button
                    Case MouseButtons.Left
                    Case MouseButtons.Right
                        ' During free line or arc entry, right-click sets a flag that stops the
                        ' chain of added shapes; left-click does nothing here.
                        _shapeAddChainStopFlg = True
                End Select
        End Select
    End Sub

#End Region 'Drawing

#End Region 'Events

#End Region 'Methods

End Class

' Keeps the drawing page and the active system's model objects in step when shapes are restored,
' keys are pressed, the mouse wheel turns or the zoom changes. The restore handler re-links each
' shape's Tag to a tube or unit in the active system, then raises every refresh flag and calls
' AfterEditProcedure. Pressing Enter while drawing a polyline copies the shape and passes it
' through the same ShapeAdding and ShapeAdded handlers the page raises, together with an undo
' buffer. AddTubeByShape binds a polyline shape to a new tube, and SearchSdoPolylineShapeByVertex
' finds a polyline whose first or last vertex lies on a point.
Option Strict On
Option Explicit On

Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections
Imports Belnedex.Utilities
Imports Talvato.CalculationObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DrawingFunctions
Imports Lorvolin.DrawingObjects
Imports Lorvolin.ImageObjects

Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "SdoPage event procedures"
    ''' <summary>
    ''' Works by the recorded action type: for Delete, polylines get a fresh tube and unit images
    ''' get a new unit in the active system; for Input, outdoor units get a new unit and indoor
    ''' units are matched to an existing one by key; for Change, tube lengths are recomputed. In
    ''' every branch the shape's Tag is used as the data source.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ShapeRestoring(ByVal sender As Object, ByVal e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeRestoring
        Select Case e.ActionType
            Case ShapeEventActionTypes.Delete
                For Each shape In e.ShapeList
                    Select Case shape.ShapeType
                        Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                            ' Passing Nothing as the floor puts the rebuilt tube on the active
                            ' floor, whichever floor it was on before.
                            AddTubeByShape(shape, Nothing)

                        Case SdoShapeTypes.イメージ
                            Dim imgShape As SdoImageShape = DirectCast(shape, SdoImageShape)
                            If TypeOf imgShape.Tag Is OutdoorUnit Then
                                Dim unit As OutdoorUnit = DirectCast(imgShape.Tag, OutdoorUnit)
                                If unit.Master IsNot Nothing Then
                                    ' The master is looked up again by key so the unit refers to
                                    ' the current fixed-data entry; it is tested again below
                                    ' because this lookup can replace it with Nothing.
                                    unit.Master = FixedDatas.OutdoorUnits.Item(unit.Master.Key)
                                End If
                                If unit.Master IsNot Nothing Then
                                    ' The division is taken from the master only when one was
                                    ' found, so a unit whose master is gone keeps its old
                                    ' MasterDivision.
                                    unit.MasterDivision = unit.Master.Division
                                End If
                                'イメージを取得する
                                If unit.Master IsNot Nothing Then
                                    ' The master's image is preferred and the division's image is
                                    ' the fallback; with neither, the shape keeps whatever image
                                    ' it had.
                                    imgShape.Image = _root.ImageManager.GetImage(unit.Master.ImageKey)
                                Else
                                    If unit.MasterDivision IsNot Nothing Then
                                        imgShape.Image = _root.ImageManager.GetImage(unit.MasterDivision.ImageKey)
                                    End If
                                End If

                                ' The tagged unit only supplies data: a new unit is added to the
                                ' active system, filled by Import, and the shape and new unit are
                                ' then linked both ways through Shape and Tag.
                                Dim newUnit As OutdoorUnit = _activeSystem.OutdoorUnits.Add()
                                newUnit.Import(unit, False)
                                newUnit.Shape = imgShape
                                imgShape.Tag = newUnit
                                imgShape.Refresh()

                            ElseIf TypeOf imgShape.Tag Is IndoorUnit Then
                                Dim unit As IndoorUnit = DirectCast(imgShape.Tag, IndoorUnit)
                                If unit.Master IsNot Nothing Then
                                    ' Same master re-resolution as the outdoor branch, but against
                                    ' the indoor fixed data.
                                    unit.Master = FixedDatas.IndoorUnits.Item(unit.Master.Key)
                                End If
                                If unit.Master IsNot Nothing Then
                                    unit.MasterDivision = unit.Master.Division
                                End If
                                'イメージを取得する
                                If unit.Master IsNot Nothing Then
                                    imgShape.Image = _root.ImageManager.GetImage(unit.Master.ImageKey)
                                Else
                                    If unit.MasterDivision IsNot Nothing Then
                                        imgShape.Image = _root.ImageManager.GetImage(unit.MasterDivision.ImageKey)
                                    End If
                                End If

                                ' As with outdoor units, a new indoor unit is created rather than
                                ' reusing the tagged one.
                                Dim newUnit As IndoorUnit = _activeSystem.IndoorUnits.Add()
                                newUnit.Import(unit, False)
                                newUnit.Shape = imgShape
                                imgShape.Tag = newUnit
                                imgShape.Refresh()
                            ElseIf TypeOf imgShape.Tag Is HeaderJoint Then

                            ElseIf TypeOf imgShape.Tag Is SolenoidValve Then

                            ElseIf TypeOf imgShape.Tag Is CompoundSolenoidValve Then

                            End If
                        ' Line segments need no rebuilding here.
                        Case SdoShapeTypes.線分

                    End Select
                Next
            Case ShapeEventActionTypes.Input
                For Each shape In e.ShapeList
                    Select Case shape.ShapeType
                        Case SdoShapeTypes.イメージ
                            Dim imgShape As SdoImageShape = DirectCast(shape, SdoImageShape)
                            If TypeOf imgShape.Tag Is OutdoorUnit Then
                                Dim unit As OutdoorUnit = DirectCast(imgShape.Tag, OutdoorUnit)
                                If unit.Master IsNot Nothing Then
                                    unit.Master = FixedDatas.OutdoorUnits.Item(unit.Master.Key)
                                End If
                                If unit.Master IsNot Nothing Then
                                    unit.MasterDivision = unit.Master.Division
                                End If
                                'イメージを取得する
                                If unit.Master IsNot Nothing Then
                                    imgShape.Image = _root.ImageManager.GetImage(unit.Master.ImageKey)
                                Else
                                    If unit.MasterDivision IsNot Nothing Then
                                        imgShape.Image = _root.ImageManager.GetImage(unit.MasterDivision.ImageKey)
                                    End If
                                End If

                                ' On Input an outdoor unit is always added anew, unlike the indoor
                                ' branch below.
                                Dim newUnit As OutdoorUnit = _activeSystem.OutdoorUnits.Add()
                                newUnit.Import(unit, False)
                                newUnit.Shape = imgShape
                                imgShape.Tag = newUnit
                                imgShape.Refresh()

                            ElseIf TypeOf imgShape.Tag Is IndoorUnit Then
                                Dim unit As IndoorUnit = DirectCast(imgShape.Tag, IndoorUnit)
                                If unit.Master IsNot Nothing Then
                                    unit.Master = FixedDatas.IndoorUnits.Item(unit.Master.Key)
                                End If
                                If unit.Master IsNot Nothing Then
                                    unit.MasterDivision = unit.Master.Division
                                End If
                                'イメージを取得する
                                If unit.Master IsNot Nothing Then
                                    imgShape.Image = _root.ImageManager.GetImage(unit.Master.ImageKey)
                                Else
                                    If unit.MasterDivision IsNot Nothing Then
                                        imgShape.Image = _root.ImageManager.GetImage(unit.MasterDivision.ImageKey)
                                    End If
                                End If

                                ' The indoor unit must already exist in the active system under
                                ' the same key; if it does not, nothing is imported and the shape
                                ' keeps its old Tag.
                                Dim existingUnit As IndoorUnit = _activeSystem.IndoorUnits.Item(unit.Key)
                                If existingUnit IsNot Nothing Then
                                    existingUnit.Import(unit, False)
                                    existingUnit.Shape = imgShape
                                    imgShape.Tag = existingUnit
                                    imgShape.Refresh()
                                End If
                            ElseIf TypeOf imgShape.Tag Is HeaderJoint Then

                            ElseIf TypeOf imgShape.Tag Is SolenoidValve Then

                            Else
                                Dim valve As CompoundSolenoidValve = TryCast(imgShape.Tag, CompoundSolenoidValve)
                            End If
                    End Select
                Next
            Case ShapeEventActionTypes.Change
                For Each shape In e.ShapeList
                    Select Case shape.ShapeType
                        Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                            Dim tube As Tube = TryCast(shape.Tag, Tube)
                            If tube IsNot Nothing Then
                                ' The length before recalculation is kept so the change can be
                                ' detected after RefreshLength.
                                Dim location As Double = tube.Length
                                tube.RefreshLength()
                                ' Any size text is removed from both the page and the Comments
                                ' collection and then dropped from the tube, whether or not the
                                ' length changed.
                                If Not tube.SizeText Is Nothing Then
                                    If _activeSystem.Comments.Contains(tube.SizeText.Key) Then
                                        If tube.SizeText.Shape IsNot Nothing Then
                                            _activeSystem.SdoPage.Shapes.Remove(tube.SizeText.Shape, True)
                                        End If
                                        _activeSystem.Comments.Remove(tube.SizeText)
                                    End If
                                    tube.SizeText = Nothing
                                End If

                                'NOTE:配管延長の変化は長さ文字を更新して結果計算文字をクリア
                                If tube.Length <> location Then
                                    ' The result is refreshed only when the length really changed;
                                    ' a tube that stays at 12.5 after the restore leaves the
                                    ' result alone.
                                    _activeSystem.RefreshResult()
                                End If
                            End If

                        Case SdoShapeTypes.線分
                            Dim com As Comment = TryCast(shape.Tag, Comment)
                            If com IsNot Nothing Then
                            End If
                    End Select
                Next
        End Select
        ' All six refresh flags are raised after every restore, whatever the action type and even
        ' when no shape matched, before AfterEditProcedure runs.
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        _refreshMainTubeSizeUp = True

        AfterEditProcedure(False, Nothing, Nothing)
    End Sub

    Protected Overrides Sub _sdoActivePage_ShapeQueryContinueInput(ByVal sender As Object, ByVal e As SdoShapeQueryContinueInputEventArgs) Handles _sdoActivePage.ShapeQueryContinueInput
        If _sdoActivePage.ActionMode = SdoActionModes.ポリライン Then
            ' While drawing a polyline, input stops as soon as the last clicked point lands on an
            ' existing polyline, so the new line ends where it meets another one.
            Dim connectShape As SdoShape = SearchSdoShapeEx(_sdoActivePage, e.LastLocation, ReservedLayerKeys.None, SdoShapeTypes.ポリライン, Nothing)
            If connectShape IsNot Nothing Then
                e.Continue = False

            End If
        End If
    End Sub

    Protected Overrides Sub _sdoActivePage_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles _sdoActivePage.PreviewKeyDown
        Select Case Me.SdoWrapperActionMode
            Case SdoWrapperActionModeKeys.テキスト入力
                Select Case e.KeyCode
                    Case Keys.Escape
                        ' Escape in text-input mode only clears the status message.
                        OnRefreshStatusMessage("")
                End Select

            Case SdoWrapperActionModeKeys.印刷範囲
                Select Case e.KeyCode
                    Case Keys.Escape
                        For Each layer As SdoLayer In _sdoActivePage.Layers
                            ' Escape in print-range mode resets every layer's status, with each
                            ' layer key cast to ReservedLayerKeys.
                            SetlayerStatus(CType(layer.Key, ReservedLayerKeys), layer)

                        Next
                End Select

            Case Else
                ' Alt+Up and Alt+Down move to the previous or next floor tab; at the first or last
                ' tab nothing happens, e.g. with three tabs and index 2, Alt+Down fails the check
                ' 2 < 2.
                If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
                    If e.Alt Then
                        Dim findKey As Boolean = False
                        If e.KeyCode = Keys.Up AndAlso _activeSystem.FloorTabControl.SelectedIndex > 0 Then
                            findKey = True
                        ElseIf e.KeyCode = Keys.Down AndAlso _activeSystem.FloorTabControl.SelectedIndex < _activeSystem.FloorTabControl.TabCount - 1 Then
                            findKey = True
                        End If

                        If findKey = True Then
                            Dim nextTab As C1.Win.C1Command.C1DockingTabPage = Nothing
                            If e.KeyCode = Keys.Up Then
                                nextTab = _activeSystem.FloorTabControl.TabPages.Item(_activeSystem.FloorTabControl.SelectedIndex - 1)

                            Else
                                nextTab = _activeSystem.FloorTabControl.TabPages.Item(_activeSystem.FloorTabControl.SelectedIndex + 1)
                            End If
                            _activeSystem.FloorTabControl.SelectedTab = nextTab
                            ' Once the tab has been switched, no other key handling runs.
                            Exit Sub
                        End If
                    End If
                ElseIf e.KeyCode = Keys.Enter Then
                    ' Enter while drawing a polyline finishes each in-progress shape instead of
                    ' waiting for the page to end the input.
                    If _sdoActivePage.ActionMode = SdoActionModes.ポリライン Then
                        For Each shape As SdoShape In _sdoActivePage.ActiveActionShapes
                            If shape IsNot Nothing Then
                                ' A shape with fewer than two work points cannot form a line and
                                ' is skipped.
                                If shape.WorkDatas.Count >= 2 Then
                                    If shape.Vertexes.IsClosed() = True Then
                                        ' A shape whose vertexes meet at the ends is marked closed
                                        ' before it is copied.
                                        shape.Closed = True
                                    End If
                                    shape.Refresh()
                                    Dim ubuffer As SdoUndoBuffer = _sdoActivePage.UndoBuffers.Create()
                                    ' A copy of the in-progress shape is placed on the active
                                    ' layer; that copy, not the action shape, is what gets
                                    ' validated and kept.
                                    Dim lastShape As SdoShape = _sdoActivePage.Shapes.AddShapesCopy(New SdoShapeList(shape), _sdoActivePage.ActiveLayer, Nothing).Item(0)
                                    Dim ssceoa As New SdoCancelShapesEventArgs(ShapeEventActionTypes.Input, ubuffer, lastShape, _sdoActivePage.ActiveActionArgument)
                                    _sdoActivePage_ShapeAdding(_sdoActivePage, ssceoa)
                                    ' When ShapeAdding cancels, the copy is removed and the undo
                                    ' buffer is never pushed; otherwise every layer and shape the
                                    ' handler reports is recorded as an Add before the buffer is
                                    ' stored and ShapeAdded runs.
                                    If Not ssceoa.Cancel = True Then
                                        For Each layer As SdoLayer In ssceoa.LayerList
                                            ubuffer.AddLayer(SdoUndoActionTypes.Add, layer)
                                        Next
                                        For Each shapeitem As SdoShape In ssceoa.ShapeList
                                            ubuffer.AddShape(SdoUndoActionTypes.Add, shapeitem.Key, False, False)
                                        Next
                                        _sdoActivePage.UndoBuffers.Add(ubuffer)
                                        _sdoActivePage_ShapeAdded(_sdoActivePage, New SdoShapesEventArgs(ShapeEventActionTypes.Input, ubuffer, lastShape, _sdoActivePage.ActiveActionArgument))
                                    Else
                                        _sdoActivePage.Shapes.Remove(lastShape.Key, True)
                                    End If
                                End If
                            End If
                        Next
                        _sdoActivePage.Draw()
                        ' Switching ActionMode to None and back to polyline restarts the polyline
                        ' action for the next line.
                        _sdoActivePage.ActionMode = SdoActionModes.None
                        _sdoActivePage.ActionMode = SdoActionModes.ポリライン

                    End If
                End If
        End Select

    End Sub

    Protected Overrides Sub _sdoActivePage_ZoomChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _sdoActivePage.ZoomChanged
        ' Zoom changes are passed straight on to OnZoomChanged.
        OnZoomChanged(sender, e)
    End Sub
#End Region

#Region "textblox element"
    ''' <summary>
    ''' Turning the mouse wheel over an in-place input control ends that input: the length text box
    ''' is taken off the page and disposed, and with renewal support the diameter picture box is
    ''' removed as well.
    ''' </summary>
    Protected Overrides Sub tbInputing_mouseWheel(sender As Object, e As MouseEventArgs) Handles _textBox.MouseWheel, _pictBox.MouseWheel, _gazCombo.MouseWheel, _liqCombo.MouseWheel
        If SdoWrapperActionMode = SdoWrapperActionModeKeys.配管長入力 Then
            If _sdoActivePage.WindowClient.Controls.Contains(_textBox) Then
                _sdoActivePage.WindowClient.Controls.Remove(_textBox)
            End If
            If _textBox.Tag IsNot Nothing Then
                _textBox.Tag = Nothing
            End If
            ' The field still refers to the disposed control afterwards, so it cannot be shown
            ' again without a new instance.
            _textBox.Dispose()
        End If

        If _root.RenewalSupported Then
            If SdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力 Then
                If _pictBox.Tag IsNot Nothing Then
                    ' The shape being edited gets its normal line colour back before the picture
                    ' box lets go of it.
                    DirectCast(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                    _pictBox.Tag = Nothing
                End If
                If _sdoActivePage.WindowClient.Controls.Contains(_pictBox) Then
                    _sdoActivePage.WindowClient.Controls.Remove(_pictBox)
                End If

                _pictBox.Dispose()

                ' Shapes on the user-interface layer are removed and the page redrawn so no input
                ' aids stay on screen.
                RemoveShapesByLayerKey(_sdoActivePage, ReservedLayerKeys.UserInterface)
                _sdoActivePage.Draw()

                ' Setting Normal and then diameter input again restarts that mode from a clean
                ' state.
                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力

            End If
        End If
    End Sub
#End Region

    Protected Overrides Sub _sdoActivePage_MouseZoom(ByVal sender As Object, ByVal e As SdoCancelMouseEventArgs) Handles _sdoActivePage.MouseZoom
        ' The branch selection box is hidden on zoom only with renewal support, in branch-select
        ' mode, and while the box exists and is visible.
        If _root.RenewalSupported AndAlso SdoWrapperActionMode = SdoWrapperActionModeKeys.分岐管選択 AndAlso _selectBranchBox IsNot Nothing AndAlso _selectBranchBox.Visible Then
            _selectBranchBox.Hide()
        End If
    End Sub

#Region "Methods"

#Region "Create Tube"
    ''' <summary>
    ''' Adds a tube to the active system on the given floor, or the active floor when none is given,
    ''' links it to the shape both ways and sets its length from the shape; the shape must be a
    ''' SdoPolylineShape for the cast to succeed.
    ''' </summary>
    Public Function AddTubeByShape(shape As SdoShape, Optional fl As Floor = Nothing) As Tube
        Dim tube As Tube = _activeSystem.Tubes.Add

        If fl Is Nothing Then
            tube.Floor = _activeSystem.ActiveFloor
        Else
            tube.Floor = fl
        End If
        shape.Tag = tube
        tube.Shape = DirectCast(shape, SdoPolylineShape)
        tube.RefreshLength()
        Return tube
    End Function
#End Region

#Region "Search Shape"

    ''' <summary>
    ''' Walks the page's search hits at the point until it finds a plain polyline on the requested
    ''' layer (None means any layer) whose first or last vertex is identical to the point and whose
    ''' Tag is not in cancelKeys; a polyline touched only at a middle vertex is passed over, and
    ''' Nothing is returned when no hit qualifies.
    ''' </summary>
    Public Overrides Function SearchSdoPolylineShapeByVertex(page As SdoPage, searchPt As SdoPoint, Optional layerKey As ReservedLayerKeys = ReservedLayerKeys.None, Optional startShape As SdoShape = Nothing, Optional cancelKeys As ArrayList = Nothing) As SdoShape
        Dim connectShape As SdoShape = page.Shapes.Search(searchPt, startShape)
        While (Not connectShape Is Nothing)
            If ((layerKey = ReservedLayerKeys.None Or connectShape.LayerKey = layerKey) AndAlso
                connectShape.ShapeType = SdoShapeTypes.ポリライン AndAlso
                (connectShape.Vertexes.Item(0).Identical(searchPt) Or
                connectShape.Vertexes.Item(connectShape.Vertexes.Count - 1).Identical(searchPt))) Then
                    If cancelKeys Is Nothing OrElse Not cancelKeys.Contains(connectShape.Tag) Then
                        Exit While
                    End If
            End If
            ' The current hit is passed as the start so the next search moves past it.
            connectShape = page.Shapes.Search(searchPt, connectShape)
        End While
        Return connectShape
    End Function

#End Region

#End Region

End Class

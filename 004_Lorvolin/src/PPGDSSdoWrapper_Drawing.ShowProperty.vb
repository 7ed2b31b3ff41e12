' Opens the property dialog that fits the current selection on the active drawing page, then
' writes the user's edits back to the document objects and to their shapes. ShowProperty first
' narrows the selection to a single editable object type and then branches per type into a modal
' dialog. On OK it updates shape images, sizes and angles, sets the _refresh flags that mark which
' derived data must be recomputed, and runs a shared tail of wiring decoration refresh,
' AfterEditProcedure and a redraw. Text-only selections take a separate path that returns before
' that tail. Option Strict Off lets the For Each loops convert each selected shape implicitly to
' SdoImageShape.
Option Strict Off
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports System.Drawing
Imports Belnedex.DrawingObjects



Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper


#Region " コントロール表示"

    ''' <summary>
    ''' Returns True when a dialog is closed with OK; a cancel, a rejected selection or a selection
    ''' with nothing to edit returns False. When editShape is given, its Tag decides the dialog;
    ''' otherwise the selection is filtered in place and must hold objects of one type.
    ''' </summary>
    Public Overrides Function ShowProperty(Optional ByVal editShape As SdoShape = Nothing) As Boolean
        Dim result As Boolean = False
        Dim dgResult As DialogResult = DialogResult.Cancel
        Dim editTargetKey, selectedTargetKey As ObjectTypeKeys
        editTargetKey = ObjectTypeKeys.None
        selectedTargetKey = ObjectTypeKeys.None
        Dim textProperty As Boolean = False

        Dim refreshToolBox As Boolean = False

        ' This check runs before anything else, so even text shapes cannot be edited while the
        ' active system has no outdoor units.
        If _activeSystem.OutdoorUnits.Count = 0 Then
            MessageBox.Show(
                _root.TextManager.GetText(27419),
                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim ended As Boolean = False
        ' The body runs once because ended is never set inside it. textProperty ends True only
        ' when the selection is non-empty and every shape is a text shape. The first non-text
        ' shape forces False and stops the scan, and an empty selection leaves it False.
        Do
            ended = False
        For Each shp As SdoShape In _sdoActivePage.Selection

            If shp.ShapeType = SdoShapeTypes.テキスト Then
                textProperty = True
            Else
                textProperty = False
                Exit For
            End If

        Next
        Loop While ended

        If textProperty Then
            Dim dlg As New Lorvolin.DialogObjects.TextProperty(_root, _sdoActivePage.Selection)

            Dim p As Point

            ' The dialog is placed just below the selection's X1,Y1 corner. The page point is
            ' mapped to screen-device pixels and moved down 10 pixels. It is then converted from
            ' window-client to screen coordinates, which Form.Location expects for a top-level
            ' dialog.
            Dim rgn As SdoRectRegion = _sdoActivePage.Selection.GetRangeRect()
            p = _sdoActivePage.ScreenDevice.GetDevicePoint(New SdoPoint(rgn.X1, rgn.Y1))
            p.Offset(0, 10)
            p = _sdoActivePage.WindowClient.PointToScreen(p)
            dlg.Location = p

            dgResult = dlg.ShowDialog(_root.MainWindow)
            If dgResult = DialogResult.OK Then
                ' The text path writes back through RefrectionData and redraws by itself, then
                ' returns without running the shared OK tail.
                dlg.RefrectionData(_sdoActivePage.Selection)
                _sdoActivePage.Draw()
                Return True
            End If
            Return False
        End If

        ' With no explicit target, the selection is pruned in place. Each removal ends the current
        ' For Each, and ended = True restarts the scan from the beginning, so enumeration never
        ' continues over a changed collection. Scanning stops once a full pass removes nothing.
        If editShape Is Nothing Then
            ended = False
            Do
                ended = False
                For Each shape As SdoShape In _sdoActivePage.Selection
                    If shape.ShapeType = SdoShapeTypes.イメージ OrElse shape.ShapeType = SdoShapeTypes.グループ Then
                        Dim objType As ObjectTypeKeys = GetObjectType(shape.Tag)
                        Select Case objType
                            ' Units, controllers and adapters stay selected with no further
                            ' action.
                            Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機, ObjectTypeKeys.氷蓄熱ユニット

                            Case ObjectTypeKeys.インテリジェントコントローラ,
                                 ObjectTypeKeys.マルチコントローラ,
                                 ObjectTypeKeys.システムコントローラ

                            Case ObjectTypeKeys.通信アダプタ

                            Case ObjectTypeKeys.ライザー,
                                 ObjectTypeKeys.立上り立下がり
                                ' A riser or up/down shape also becomes editShape. If several are
                                ' selected, the last one enumerated wins, and that is the shape
                                ' the riser and up/down branches edit.
                                editShape = shape
                            ' An image or group shape of any other object type is dropped from the
                            ' selection.
                            Case Else
                                _sdoActivePage.Selection.Remove(shape)
                                ended = True
                                Exit For
                        End Select

                    Else
                        _sdoActivePage.Selection.Remove(shape)
                        ended = True
                        Exit For
                    End If
                Next
            Loop While ended

            ' This pass finds the single object type shared by the remaining shapes. The first
            ' shape sets editTargetKey, and a later shape of another type turns it into Merge and
            ' stops the pass. For example, indoor, indoor, outdoor gives Merge, while indoor,
            ' indoor gives the indoor key.
            For Each shape As SdoShape In _sdoActivePage.Selection
                If shape.ShapeType = SdoShapeTypes.イメージ OrElse shape.ShapeType = SdoShapeTypes.グループ Then
                    Dim objType = GetObjectType(shape.Tag)
                    If editTargetKey = ObjectTypeKeys.None Then
                        editTargetKey = objType
                    Else
                        If objType = editTargetKey Then
                        Else
                            editTargetKey = ObjectTypeKeys.Merge
                            Exit For
                        End If
                    End If
                Else
                    _sdoActivePage.Selection.Remove(shape)
                End If
            Next

        Else
            ' For an explicit target, the type comes from its Tag and the selection is not
            ' filtered.
            editTargetKey = GetObjectType(editShape.Tag)
        End If

        ' Mixed types are rejected with a message before any dialog opens.
        If editTargetKey = ObjectTypeKeys.Merge Then
            MessageBox.Show(
                _root.TextManager.GetText(TextResourceKeys.全般, 8),
                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' An empty filtered selection leaves editTargetKey at None. The page is redrawn to show
        ' any removals, and Exit Function returns False, the default of the Boolean result.
        If editTargetKey = ObjectTypeKeys.None And editShape Is Nothing Then
            Me._sdoActivePage.Draw()
            Exit Function
        End If
        Select Case editTargetKey
            Case ObjectTypeKeys.室外機
                ' shp is Nothing when no editShape was given; in that case it is only assigned by
                ' the For Each over the selection below.
                Dim shp As SdoImageShape = DirectCast(editShape, SdoImageShape)
                Dim dlg As DialogObjects.OutdoorUnitProperty = Nothing
                Dim ins As DocumentObjects.OutdoorUnit = Nothing

                ' A single passed shape is edited through its own OutdoorUnit; otherwise the
                ' dialog works on the whole selection at once.
                If Not editShape Is Nothing Then
                    ins = DirectCast(editShape.Tag, DocumentObjects.OutdoorUnit)
                    dlg = New DialogObjects.OutdoorUnitProperty(_root, ins)
                Else
                    dlg = New DialogObjects.OutdoorUnitProperty(_root, _sdoActivePage.Selection)
                End If

                dgResult = dlg.ShowDialog(_root.MainWindow)
                If dgResult = DialogResult.OK Then

                    refreshToolBox = True
                    If Not editShape Is Nothing Then

                        dlg.ReflectionInputData(ins)
                        editShape.Tag = ins

                        ' The image and size are rebuilt from the DXF of the unit's model. Master
                        ' takes precedence over MasterDivision, and when neither is set the old
                        ' image and size stay. The size is the DetailRectRegion of the 平面図
                        ' orientation data, so the shape matches the drawn outline.
                        If ins.Master IsNot Nothing Then
                            shp.Image = ins.GetImageFromDxfFile(ins.Master.CadImageName, shp.Layer)
                            Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.Master.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                            shp.Height = imgSize.Height
                            shp.Width = imgSize.Width
                        ElseIf ins.MasterDivision IsNot Nothing Then
                            shp.Image = ins.GetImageFromDxfFile(ins.MasterDivision.CadImageName, shp.Layer)
                            Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.MasterDivision.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                            shp.Height = imgSize.Height
                            shp.Width = imgSize.Width
                        End If

                        ' The angle from angleUpDown is applied only when AngleVarious is False;
                        ' otherwise each shape keeps its current angle.
                        If Not dlg.AngleVarious Then
                            shp.Angle = CDbl(dlg.angleUpDown.Value)
                            shp.Refresh()
                        End If

                        ' These flags only mark what must be recomputed later. Outdoor-unit edits
                        ' explicitly clear _refreshAutoRAPValve, while indoor-unit edits set it.
                        _refreshModelName = True
                        _refreshErrorList = True
                        _refreshResult = True
                        _refreshGenerateAccessories = True
                        _refreshAutoRAPValve = False
                        _refreshCleanlessPipingKit = True

                        _refreshElevation = True

                    Else
                        ' ReflectionInputData applies the dialog values to the objects of the
                        ' whole selection first; the loop then only refreshes the drawing side.
                        ' The loop reuses shp as its variable. Shapes whose Tag is not an
                        ' OutdoorUnit keep their image but still receive the angle.
                        dlg.ReflectionInputData(_sdoActivePage.Selection)
                        For Each shp In _sdoActivePage.Selection
                            If TypeOf shp.Tag Is DocumentObjects.OutdoorUnit Then
                                ins = DirectCast(shp.Tag, DocumentObjects.OutdoorUnit)
                                If Not ins.Master Is Nothing Then
                                    shp.Image = ins.GetImageFromDxfFile(ins.Master.CadImageName, shp.Layer)
                                    Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.Master.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                                    shp.Height = imgSize.Height
                                    shp.Width = imgSize.Width
                                ElseIf Not ins.MasterDivision Is Nothing Then
                                    shp.Image = ins.GetImageFromDxfFile(ins.MasterDivision.CadImageName, shp.Layer)
                                    Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.MasterDivision.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                                    shp.Height = imgSize.Height
                                    shp.Width = imgSize.Width
                                End If
                            End If

                            If Not dlg.AngleVarious Then
                                shp.Angle = CDbl(dlg.angleUpDown.Value)
                                shp.Refresh()
                            End If
                        Next
                        _refreshModelName = True
                        _refreshErrorList = True
                        _refreshResult = True
                        _refreshGenerateAccessories = True
                        _refreshAutoRAPValve = False
                        _refreshCleanlessPipingKit = True

                        _refreshElevation = True

                    End If
                End If

            Case ObjectTypeKeys.室内機
                Dim shp As SdoImageShape = DirectCast(editShape, SdoImageShape)
                Dim ins As DocumentObjects.IndoorUnit = Nothing
                Dim dlg As DialogObjects.IndoorUnitProperty = Nothing

                If Not editShape Is Nothing Then
                    ins = DirectCast(editShape.Tag, DocumentObjects.IndoorUnit)
                    dlg = New DialogObjects.IndoorUnitProperty(_root, ins)
                Else
                    dlg = New DialogObjects.IndoorUnitProperty(_root, _sdoActivePage.Selection)
                End If

                dgResult = dlg.ShowDialog(_root.MainWindow)
                If dgResult = DialogResult.OK Then
                    refreshToolBox = True

                    If Not editShape Is Nothing Then
                        dlg.ReflectionInputData(ins)
                        editShape.Tag = ins

                        If ins.Master IsNot Nothing Then
                            shp.Image = ins.GetImageFromDxfFile(ins.Master.CadImageName, shp.Layer)
                            Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.Master.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                            shp.Height = imgSize.Height
                            shp.Width = imgSize.Width
                        ElseIf ins.MasterDivision IsNot Nothing Then
                            shp.Image = ins.GetImageFromDxfFile(ins.MasterDivision.CadImageName, shp.Layer)
                            Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.MasterDivision.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                            shp.Height = imgSize.Height
                            shp.Width = imgSize.Width
                        End If

                        ' Re-sorting through SortByOrder is done for a single edited unit here. In
                        ' the multi-selection branch it happens only when exactly one shape is
                        ' selected.
                        _activeSystem.IndoorUnits.SortByOrder(ins)

                        ' Tube connections to HR boxes are flagged for refresh only when the
                        ' application supports HR boxes and the system has at least one.
                        If _root.HRBoxSupported Then
                            If _activeSystem.HRBoxes.Count > 0 Then
                                _refreshHRBoxConnectTube = True
                            End If
                        End If

                        If Not dlg.AngleVarious Then
                            shp.Angle = CDbl(dlg.angleUpDown.Value)
                            shp.Refresh()
                        End If

                        _refreshModelName = True
                        _refreshErrorList = True
                        _refreshResult = True
                        _refreshAutoRAPValve = True
                        _refreshGenerateAccessories = True

                    Else

                        dlg.ReflectionInputData(_sdoActivePage.Selection)
                        For Each shp In _sdoActivePage.Selection
                            If TypeOf shp.Tag Is DocumentObjects.IndoorUnit Then
                                ins = DirectCast(shp.Tag, DocumentObjects.IndoorUnit)

                                If Not ins.Master Is Nothing Then
                                    shp.Image = ins.GetImageFromDxfFile(ins.Master.CadImageName, shp.Layer)
                                    Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.Master.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                                    shp.Height = imgSize.Height
                                    shp.Width = imgSize.Width
                                ElseIf Not ins.MasterDivision Is Nothing Then
                                    shp.Image = ins.GetImageFromDxfFile(ins.MasterDivision.CadImageName, shp.Layer)
                                    Dim imgSize As SdoRectRegion = _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingScreenUnitDxfData(ins.MasterDivision.CadImageName, UnitDxfManager.DataOrientationTypes.平面図).DetailRectRegion
                                    shp.Height = imgSize.Height
                                    shp.Width = imgSize.Width
                                End If

                                ' Unlike the outdoor branch, the angle here reaches only shapes
                                ' whose Tag is an IndoorUnit.
                                If Not dlg.AngleVarious Then
                                    shp.Angle = CDbl(dlg.angleUpDown.Value)
                                    shp.Refresh()
                                End If

                                If _sdoActivePage.Selection.Count = 1 Then
                                    _activeSystem.IndoorUnits.SortByOrder(ins)
                                End If

                                If _root.HRBoxSupported Then
                                    If _activeSystem.HRBoxes.Count > 0 Then
                                        _refreshHRBoxConnectTube = True
                                    End If
                                End If
                            End If
                        Next
                        _refreshModelName = True
                        _refreshErrorList = True
                        _refreshResult = True
                        _refreshAutoRAPValve = True
                        _refreshGenerateAccessories = True
                    End If

                    ' This flag is set for both the single and the multiple indoor case, and the
                    ' shared tail sets it again.
                    _refreshMainTubeSizeUp = True
                End If

            Case ObjectTypeKeys.氷蓄熱ユニット
                Dim shp As SdoImageShape
                Dim ins As DocumentObjects.IceThermalStorageUnit
                Dim dlg As DialogObjects.IceThermalStorageUnitProperty


                ' The ice thermal storage dialog always edits only the first selected shape,
                ' reading its Tag as the unit. With an empty selection nothing opens and dgResult
                ' stays Cancel.
                If _sdoActivePage.Selection.Count > 0 Then

                    Dim selShape As SdoShape = _sdoActivePage.Selection.ItemAt(0)
                    shp = CType(selShape, SdoImageShape)

                    ins = CType(selShape.Tag, DocumentObjects.IceThermalStorageUnit)

                    dlg = New DialogObjects.IceThermalStorageUnitProperty(_root, ins)
                    dgResult = dlg.ShowDialog(_root.MainWindow)
                    If dgResult = DialogResult.OK Then
                        dlg.ReflectionInputData(ins)
                        selShape.Tag = ins
                        Dim isg As SdoImageShape = DirectCast(selShape, SdoImageShape)
                        ' The image is refreshed from the master's ImageKey rather than from a DXF
                        ' size, and connections are flagged for refresh.
                        RefreshImageShapeImage(isg, ins.Master.ImageKey)
                        _refreshResult = True
                        _refreshErrorList = True
                        _refreshModelName = True
                        _refreshConnection = True
                        _refreshAutoRAPValve = False

                        refreshToolBox = True
                    End If
                End If

            Case ObjectTypeKeys.ライザー
                Dim riser As DocumentObjects.Riser
                Dim dlg As DialogObjects.RiserPropertyDialog
                ' editShape is either the shape passed in or the riser picked during selection
                ' filtering. Its Tag must be a Riser, otherwise no dialog opens and dgResult stays
                ' Cancel.
                If Not editShape.Tag Is Nothing Then
                    If TypeOf editShape.Tag Is DocumentObjects.Riser Then
                        riser = CType(editShape.Tag, DocumentObjects.Riser)
                        dlg = New DialogObjects.RiserPropertyDialog(_root, riser, Nothing)
                        dlg.floorListView.Enabled = False
                        dgResult = dlg.ShowDialog()
                        If dgResult = DialogResult.OK Then
                            '立ち上がりの高さを変更する場合、その直下にも立ち上がりがある可能性があるので
                            '立ち上がり自体がアクティブフロアーに存在しなくても追従処理を行う
                            riser.Floor = _activeSystem.ActiveFloor
                            riser.HeightAboveFloorDirectInput = dlg.AboveHeightDirectInput
                            ' A height is stored only in direct-input mode; otherwise
                            ' HeightAboveFloor is reset to 0. Riser states and then the system's
                            ' heights above floor are recomputed from the new values.
                            If dlg.AboveHeightDirectInput Then
                                riser.HeightAboveFloor = dlg.AbobeFloor
                            Else
                                riser.HeightAboveFloor = 0
                            End If
                            _activeSystem.Risers.RefreshRiserStates()
                            _activeSystem.RefreshHeightAboveFloor()

                            _refreshResult = True
                            _refreshErrorList = True
                            _refreshModelName = True
                            _refreshConnection = True
                            _refreshAutoRAPValve = False

                            refreshToolBox = True
                        End If
                    End If
                End If

            Case ObjectTypeKeys.立上り立下がり
                Dim updown As DocumentObjects.UpDown
                Dim dlg As DialogObjects.UpDownPropertyDialog
                Dim bfr As PpgGlobalModule.UpDownTypeKeys
                If Not editShape.Tag Is Nothing Then
                    If TypeOf editShape.Tag Is DocumentObjects.UpDown Then
                        updown = CType(editShape.Tag, DocumentObjects.UpDown)
                        dlg = New DialogObjects.UpDownPropertyDialog(_root)
                        dlg.UpDownStreamStartingPoint = updown.UpDownStreamStartingPoint
                        dlg.UpDownHeight = updown.UpDownHeight
                        dgResult = dlg.ShowDialog()
                        If dgResult = DialogResult.OK Then

                            ' bfr keeps the type from before the dialog values are written,
                            ' because the comparison below expects the new starting point or
                            ' height to possibly change UpDownType.
                            bfr = updown.UpDownType
                            updown.UpDownStreamStartingPoint = dlg.UpDownStreamStartingPoint
                            updown.UpDownHeight = dlg.UpDownHeight
                            updown.Floor = _activeSystem.ActiveFloor

                            ' 立ち上がり・立ち下がりの切り替え処理を行う
                            If updown.UpDownType <> bfr Then
                                ' When the type flips, the old symbol is removed and one of the
                                ' new type is created at the same pin on the Accessories layer. It
                                ' is then tied back to the UpDown through Tag, so later edits find
                                ' it again.
                                Dim pin As SdoPoint = updown.Shape.Pin
                                _sdoActivePage.Shapes.Remove(updown.Shape, True)
                                updown.Shape = CreateSimbolShapes(_sdoActivePage, PpgGlobalModule.ObjectTypeKeys.立上り立下がり, pin, updown.UpDownType, PpgGlobalModule.ReservedLayerKeys.Accessories)
                                updown.Shape.Tag = updown
                                updown.Shape.Refresh()
                            End If

                            _refreshResult = True
                            _refreshErrorList = True
                            _refreshModelName = True
                            _refreshConnection = True
                            _refreshAutoRAPValve = False

                            ' Clearing the selection drops any reference to a symbol that may just
                            ' have been replaced.
                            _sdoActivePage.Selection.Clear()
                            AfterEditProcedure(False, Nothing, Nothing)
                        End If
                    End If
                End If

            Case ObjectTypeKeys.リンク配線
                Dim shape As SdoShape
                Dim link As DocumentObjects.LinkSystem
                Dim dlg As DialogObjects.LinkSettingDialog

                If _sdoActivePage.Selection.Count > 0 Then

                    ' The first selected shape is used, and its Tag must be a LinkSystem.
                    shape = _sdoActivePage.Selection.ItemAt(0)
                    link = CType(shape.Tag, DocumentObjects.LinkSystem)
                    dlg = New DialogObjects.LinkSettingDialog(_root)

                    dlg.systemComboBox.SelectedItem = link.TubingSystem
                    ' With exactly two link systems, the direction cannot be switched in the
                    ' dialog. The radio button for the other direction is disabled, so only the
                    ' current one stays selectable.
                    If link.Direction = DocumentObjects.LinkSystem.DirectionKeys.Left Then
                        dlg.dirLeftRadioButton.Checked = True
                        If _activeSystem.LinkSystems.Count = 2 Then
                            dlg.dirRightRadioButton.Enabled = False
                        End If
                    Else
                        dlg.dirRightRadioButton.Checked = True
                        If _activeSystem.LinkSystems.Count = 2 Then
                            dlg.dirLeftRadioButton.Enabled = False
                        End If
                    End If

                    dgResult = dlg.ShowDialog()
                    If dgResult = DialogResult.OK Then
                        ' Link data and its shape change only when a tubing system is chosen. Link
                        ' numbers are refreshed on every OK, and system addresses too in 海外版 mode.
                        If dlg.systemComboBox.SelectedItem IsNot Nothing Then
                            link.TubingSystem = DirectCast(dlg.systemComboBox.SelectedItem, DocumentObjects.TubingSystem)
                            link.Direction = If(dlg.dirLeftRadioButton.Checked, DocumentObjects.LinkSystem.DirectionKeys.Left, DocumentObjects.LinkSystem.DirectionKeys.Right)
                            ' The link shape is rebuilt with its first vertex as the anchor.
                            RefreshLinkSystemShape(link, shape, shape.Vertexes.Item(0))
                        End If

                        _root.ActiveDocument.RefreshLinkSystemNumbers()
                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            _root.ActiveDocument.RefreshSystemAddress()
                        End If
                    End If
                End If

            Case ObjectTypeKeys.インテリジェントコントローラ,
                 ObjectTypeKeys.マルチコントローラ,
                 ObjectTypeKeys.システムコントローラ,
                 ObjectTypeKeys.通信アダプタ

                ' Controllers and adapters open ControllerProperty on the first selected shape's
                ' Tag. Nothing is written back here, so an OK only triggers the shared tail below.
                Dim ctrl As SdoShape = _sdoActivePage.Selection.ItemAt(0)
                Dim dlg As New DialogObjects.ControllerProperty(_root, ctrl.Tag)
                dgResult = dlg.ShowDialog(_root.MainWindow)

        End Select

        ' This shared tail runs for every non-text dialog closed with OK. It refreshes the control
        ' wiring decoration, sets the main tube size-up flag, calls AfterEditProcedure with no
        ' target and redraws the page.
        If dgResult = DialogResult.OK Then
            result = True

            '制御配線装飾の更新
            _activeSystem.Drawing.RefreshControlWiringDecoration()

            _refreshMainTubeSizeUp = True

            AfterEditProcedure(False, Nothing, Nothing)

            _sdoActivePage.Draw()
        End If

        ' refreshToolBox is set only on OK in the outdoor, indoor, ice thermal storage and riser
        ' branches.
        If refreshToolBox Then
            OnRefreshToolBox()
        End If

        Return result

    End Function

#End Region


#Region " Shape生成 "


#Region " 多点線のイベントの位置の点を求める "
    '''<summary> 多点線のイベントの位置の点を求める </summary>
    ''' <param name="basePoint">基点</param>
    ''' <param name="shape">多点線</param>
    Public Shared Function GetPointNearDistanceLineOnPolyline(ByVal basePoint As SdoPoint, ByVal shape As SdoShape) As SdoPoint
        ' Each segment between consecutive vertices is checked. The nearest point SdoTools gives
        ' for that segment is measured against basePoint, and the closest one is kept. Fewer than
        ' two vertices means no segment, so Nothing is returned. Because the test is strict, a tie
        ' keeps the earlier segment: segment distances 4, 2, 2 return the point from the second
        ' segment.
        Dim minDistance As Double = Double.MaxValue
        Dim nearPoint As SdoPoint = Nothing

        ' Count - 2 is the last start index, so n vertices give n - 1 segments; 4 vertices give
        ' segments 0-1, 1-2 and 2-3.
        For ptIndex As Integer = 0 To shape.Vertexes.Count - 2
            Dim p1 As SdoPoint = shape.Vertexes.Item(ptIndex)
            Dim p2 As SdoPoint = shape.Vertexes.Item(ptIndex + 1)

            Dim np As SdoPoint = SdoTools.GetPointNearDistanceLine(basePoint.X, basePoint.Y, p1, p2)
            Dim d As Double = SdoTools.GetPointDistance(basePoint, np)

            If d < minDistance Then
                nearPoint = np
                minDistance = d
            End If
        Next

        Return nearPoint
    End Function
#End Region

#End Region

End Class

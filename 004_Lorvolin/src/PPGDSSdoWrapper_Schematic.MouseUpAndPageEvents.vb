' Handles mouse-up and page events for the schematic drawing page. The mouse-up handler branches
' on the wrapper's action mode: it toggles a valve on a clicked tube, adds or selects a link
' system from an outdoor unit, starts a tube length or elevation edit, or returns to Normal mode.
' The restoring handler runs after undo or redo and re-attaches the restored shapes to model
' objects in _activeSystem. The Enter key commits the in-progress polylines by calling the
' shape-adding and shape-added handlers, as normal input does. Most edit paths set the _refresh
' flags first and then call AfterEditProcedure.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Partial Public Class PPGDSSdoWrapper_Schematic
    Inherits PPGDSSdoWrapper

#Region "イベントハンドラ"
#Region "_sdoActivePage_MouseUp"
    ''' <summary>
    ''' A click is interpreted by the current action mode. Modes not listed below do nothing here,
    ''' so ordinary selection and drawing are left to other handlers.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _sdoActivePage.MouseUp
        Select Case _sdoWrapperActionMode
            ' Both valve modes share this branch. The EEE valve case in the inner Select is not
            ' among the modes admitted here.
            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.ボールバルブ入力, PPGDSSdoWrapper.SdoWrapperActionModeKeys.ガス管弁キット入力
                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    Dim worldPoint As SdoPoint = _sdoActivePage.ScreenDevice.GetWorldPoint(e.Location)
                    ' The world point is snapped to a 10-unit grid before the hit test. For
                    ' example, X=123.4 gives Round(12.34)=12, so X becomes 120. Math.Round rounds
                    ' halves to even by default, so X=125 gives Round(12.5)=12, which is 120,
                    ' while X=135 gives 140.
                    Dim tf As New SdoPoint(Math.Round(worldPoint.X / 10) * 10, Math.Round(worldPoint.Y / 10) * 10)
                    Dim onTube As Boolean = False
                    ' Only right-angle polylines on the refrigerant tubing layer are hit-tested,
                    ' so clicks on wiring or other lines count as misses.
                    Dim tubeShape As SdoShape = SearchSdoShapeEx(_sdoActivePage, tf, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                    Dim targetTube As Tube = Nothing
                    ' targetTube is set whenever a tube is hit, even if the mode rejects it. The
                    ' miss branch below uses this to clear a stale gas valve kit flag.
                    If tubeShape IsNot Nothing AndAlso TypeOf tubeShape.Tag Is Tube Then
                        targetTube = CType(tubeShape.Tag, Tube)
                        ' A ball valve may go on any tube. A gas valve kit is accepted only on a
                        ' tube whose first OutItems entry is an IndoorUnit, and the Count check
                        ' guards that Item(0) access.
                        If _sdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.ボールバルブ入力 Then
                            onTube = True
                        ElseIf targetTube.OutItems.Count > 0 AndAlso TypeOf targetTube.OutItems.Item(0) Is IndoorUnit Then
                            onTube = True
                        End If
                    End If
                    If onTube Then
                        ' t is the position on the tube polyline where the snapped point lies. It
                        ' is stored as the valve's PosIndex when the valve is switched on.
                        Dim t As Integer = PointOnSdoPolyline(tf, tubeShape, False)
                        targetTube = CType(tubeShape.Tag, Tube)
                        Select Case _sdoWrapperActionMode
                            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.ボールバルブ入力
                                ' Each click toggles the valve. Switching it off resets the index
                                ' to 0 and clears the master. Switching it on sets only the flag
                                ' and the index, and leaves the master as it is.
                                If targetTube.BallValveConnected Then
                                    targetTube.BallValveConnected = False
                                    targetTube.BallValvePosIndex = 0
                                    targetTube.BallValveMaster = Nothing
                                Else
                                    targetTube.BallValveConnected = True
                                    targetTube.BallValvePosIndex = t
                                End If
                            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.ガス管弁キット入力
                                If targetTube.RAPValveConnected Then
                                    targetTube.RAPValveConnected = False
                                    targetTube.RAPValvePosIndex = 0
                                    targetTube.RAPValveMaster = Nothing
                                Else
                                    targetTube.RAPValveConnected = True
                                    targetTube.RAPValvePosIndex = t
                                End If
                            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.EEEバルブ入力
                                If targetTube.EEEValveConnected Then
                                    targetTube.EEEValveConnected = False
                                    targetTube.EEEValvePosIndex = 0
                                    targetTube.EEEValveMaster = Nothing
                                Else
                                    targetTube.EEEValveConnected = True
                                    targetTube.EEEValvePosIndex = t
                                End If
                        End Select
                        ' The accessories are regenerated right after the flag changes, so the
                        ' valve drawing follows the new state before the page is redrawn.
                        _activeSystem.Drawing.GenerateTubingAccessories()
                        ' The tube is taken out of the selection so that the final Selection.Clear
                        ' and Draw do not leave it highlighted.
                        If targetTube.Shape IsNot Nothing Then
                            If _sdoActivePage.Selection.Contains(targetTube.Shape) Then
                                _sdoActivePage.Selection.Remove(targetTube.Shape)
                            End If
                        End If
                        ' These flags are set before AfterEditProcedure is called. The valve
                        ' change affects model names, the error list and the accessory generation.
                        _refreshModelName = True
                        _refreshErrorList = True
                        _refreshGenerateAccessories = True
                        AfterEditProcedure(False, Nothing, Nothing)
                        ' The joint list in the main window is refreshed here directly, in
                        ' addition to the post-edit procedure.
                        _root.MainWindow.UpdateJointList()
                        _sdoActivePage.Draw()
                    Else
                        ' On a miss, the message names the object type of the current mode. That
                        ' name is then put into formatted text resource 5012 at the line below.
                        Dim msgTxt As String = ""
                        Select Case _sdoWrapperActionMode
                            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.ガス管弁キット入力
                                msgTxt = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)
                            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.ボールバルブ入力
                                msgTxt = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)
                            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.EEEバルブ入力
                                msgTxt = _root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ)
                        End Select
                        ' A tube was hit but rejected, which in the gas valve kit mode means it
                        ' does not feed an indoor unit. A kit flag left set on such a tube is
                        ' cleared, and the accessories are regenerated.
                        If targetTube IsNot Nothing Then
                            If _sdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.ガス管弁キット入力 AndAlso targetTube.RAPValveConnected Then
                                targetTube.RAPValveConnected = False
                                _activeSystem.Drawing.GenerateTubingAccessories()
                            End If
                        End If
                        msgTxt = _root.TextManager.GetFormattedText(5012, msgTxt)
                        System.Windows.Forms.MessageBox.Show(msgTxt, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    End If
                Else
                    ' Any button other than the left one leaves valve mode. The setter is used
                    ' instead of the field so that any work the property does on mode change is
                    ' run.
                    SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End If
                ' Selection is cleared and the page redrawn after every button, hit or miss.
                _sdoActivePage.Selection.Clear()
                _sdoActivePage.Draw()

            ' In link input mode a left click either adds a link system from an outdoor unit,
            ' warns, or selects an existing link line. A right click leaves the mode.
            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.リンク入力
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        Dim ap As SdoPoint = _sdoActivePage.ScreenDevice.GetWorldPoint(e.Location)
                        Dim tf As New SdoPoint(System.Math.Round(ap.X / 10) * 10, System.Math.Round(ap.Y / 10) * 10)
                        ' e1 chooses the outcome. 0 means nothing was hit. 1 means an outdoor unit
                        ' was hit with at most one link system. 2 means an outdoor unit was hit
                        ' that already has two or more. 3 means a link wiring line was hit.
                        Dim e1 As Integer = 0
                        Dim sgn As SdoShape = Nothing
                        Dim ou As SdoShape = SearchSdoShapeEx(_sdoActivePage, tf, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                        If ou IsNot Nothing Then
                            If TypeOf ou.Tag Is OutdoorUnit Then
                                ' Example: with 0 or 1 existing link systems a new one may be
                                ' added (e1=1). With 2, adding is refused (e1=2).
                                If _activeSystem.LinkSystems.Count <= 1 Then
                                    e1 = 1
                                Else
                                    e1 = 2
                                End If
                            End If
                        End If
                        ' The wiring search also runs when the unit is full. A link line under the
                        ' click then overrides the warning with selection, because e1 becomes 3.
                        If e1 = 0 Or e1 = 2 Then
                            sgn = SearchSdoShapeEx(_sdoActivePage, tf, ReservedLayerKeys.ControlWiring, SdoShapeTypes.直角ポリライン, Nothing)
                            If sgn IsNot Nothing Then
                                If TypeOf sgn.Tag Is LinkSystem Then
                                    e1 = 3
                                End If
                            End If
                        End If
                        Select Case e1
                            Case 0
                                Exit Select
                            Case 1
                                Dim dio As New Lorvolin.DialogObjects.LinkSettingDialog(_root)
                                If _activeSystem.LinkSystems.Count > 0 Then
                                    If _activeSystem.LinkSystems.ItemAt(0).Direction = 0 Then
                                        dio.dirLeftRadioButton.Enabled = False
                                    Else
                                        dio.dirRightRadioButton.Enabled = False
                                    End If
                                End If
                                ' Nothing is created unless the dialog returns OK and a tubing
                                ' system is chosen in the combo box.
                                If dio.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                    If dio.systemComboBox.SelectedItem IsNot Nothing Then
                                        Dim lsys As LinkSystem = _activeSystem.LinkSystems.Add()
                                        lsys.Direction = If(dio.dirLeftRadioButton.Checked, 0, 1)
                                        lsys.TubingSystem = CType(dio.systemComboBox.SelectedItem, TubingSystem)
                                        ' A new right-angle polyline is added to the page.
                                        ' RefreshLinkSystemShape then fits it to the new link
                                        ' system, starting from the pin of the clicked outdoor
                                        ' unit.
                                        Dim sdopl As SdoPolylineShape = _sdoActivePage.Shapes.AddRightAnglePolylineShape(2)
                                        RefreshLinkSystemShape(lsys, sdopl, ou.Pin)
                                        ' Link system numbers are renumbered for the whole
                                        ' document after each addition. System addresses are also
                                        ' refreshed in the overseas application mode.
                                        _root.ActiveDocument.RefreshLinkSystemNumbers()
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                            _root.ActiveDocument.RefreshSystemAddress()
                                        End If
                                        AfterEditProcedure(False, Nothing, Nothing)
                                        _sdoActivePage.Draw()
                                    End If
                                End If
                            Case 2
                                ' Shown when the clicked outdoor unit already has two or more link
                                ' systems.
                                System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 13), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                            Case 3
                                ' The link line becomes the only selected shape, and its
                                ' properties are shown.
                                _sdoActivePage.Selection.Clear()
                                _sdoActivePage.Selection.Add(sgn)
                                ShowProperty(sgn)
                        End Select
                    Case System.Windows.Forms.MouseButtons.Right
                        SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管長入力
                ' The shape to match against comes from the text box's Tag when an edit text box
                ' holds one. Otherwise it is the first shape on the page whose Tag is a Tube, and
                ' if there is none, left clicks do nothing.
                Dim baseShape As SdoShape = Nothing
                If _textBox IsNot Nothing AndAlso _textBox.Tag IsNot Nothing Then
                    baseShape = CType(_textBox.Tag, SdoShape)
                Else
                    For Each sh As SdoShape In _sdoActivePage.Shapes
                        If TypeOf sh.Tag Is Tube Then
                            baseShape = sh
                            Exit For
                        End If
                    Next
                End If
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        If baseShape IsNot Nothing Then
                            ' The click point is not snapped here. Any shape with the same layer
                            ' and shape type as the base shape can be picked.
                            Dim sh2 As SdoShape = SearchSdoShapeEx(_sdoActivePage, _sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location), baseShape.LayerKey, baseShape.ShapeType, Nothing)
                            If sh2 IsNot Nothing Then
                                ' Inside this case the mode is always tubing length, so
                                ' EditTubingLength runs on the hit shape.
                                If _sdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管長入力 Then
                                    EditTubingLength(sh2)
                                Else
                                    EditIndoorUnitElevation(sh2)
                                End If
                            Else
                                ' On a miss, a click on the base tube's size text also opens the
                                ' length edit. sh3 supplies only the layer and shape type to
                                ' search for.
                                Dim sh3 As SdoShape = Nothing
                                If CType(baseShape.Tag, Tube).SizeText IsNot Nothing Then
                                    sh3 = CType(baseShape.Tag, Tube).SizeText.Shape
                                End If
                                Dim sh4 As SdoShape = Nothing
                                If sh3 IsNot Nothing Then
                                    sh4 = SearchSdoShapeEx(_sdoActivePage, _sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location), sh3.LayerKey, sh3.ShapeType, Nothing)
                                End If
                                ' A click that hits neither a tube nor a size text hides the edit
                                ' box and ends length input.
                                If sh4 Is Nothing Then
                                    If _textBox IsNot Nothing Then
                                        _textBox.Hide()
                                    End If
                                    SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                                Else
                                    EditTubingLength(sh4)
                                End If
                            End If
                        End If
                    ' A right click cancels length input in the same way as a miss does.
                    Case System.Windows.Forms.MouseButtons.Right
                        If _textBox IsNot Nothing Then
                            _textBox.Hide()
                        End If
                        SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
                ' Information layer and redraw run after every click in this mode, so the labels
                ' match the mode that is now in effect.
                _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
                _sdoActivePage.Draw()
            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.高低差入力
                ' Elevation input finds its base shape the same way as length input.
                Dim baseShape As SdoShape = Nothing
                If _textBox IsNot Nothing AndAlso _textBox.Tag IsNot Nothing Then
                    baseShape = CType(_textBox.Tag, SdoShape)
                Else
                    For Each sh As SdoShape In _sdoActivePage.Shapes
                        If TypeOf sh.Tag Is Tube Then
                            baseShape = sh
                            Exit For
                        End If
                    Next
                End If
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        If baseShape IsNot Nothing Then
                            Dim sh2 As SdoShape = SearchSdoShapeEx(_sdoActivePage, _sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location), baseShape.LayerKey, baseShape.ShapeType, Nothing)
                            ' In this case the mode is elevation difference, so
                            ' EditIndoorUnitElevation runs on the hit shape.
                            If sh2 IsNot Nothing Then
                                If _sdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管長入力 Then
                                    EditTubingLength(sh2)
                                Else
                                    EditIndoorUnitElevation(sh2)
                                End If
                            Else
                                ' Unlike length input, there is no size text fallback: any miss
                                ' hides the edit box and returns to Normal.
                                If _textBox IsNot Nothing Then
                                    _textBox.Hide()
                                End If
                                SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                            End If
                        End If
                    Case System.Windows.Forms.MouseButtons.Right
                        If _textBox IsNot Nothing Then
                            _textBox.Hide()
                        End If
                        SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
                _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
                _sdoActivePage.Draw()
            ' In text input mode only a right click changes state, returning to Normal. The page
            ' is redrawn for either button.
            Case PPGDSSdoWrapper.SdoWrapperActionModeKeys.テキスト入力
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        If SearchSdoShapeEx(_sdoActivePage, _sdoActivePage.ScreenDevice.GetWorldPoint(e.Location), ReservedLayerKeys.FreeText, SdoShapeTypes.グループ, Nothing) IsNot Nothing Then
                        End If
                    Case System.Windows.Forms.MouseButtons.Right
                        SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
                _sdoActivePage.Draw()
        End Select
    End Sub
#End Region
#Region "_sdoActivePage_ShapeSelected"
    ''' <summary>
    ''' Selection handling is delegated to OnShapeSelected.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ShapeSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sdoActivePage.ShapeSelected
        OnShapeSelected(sender, e)
    End Sub
#End Region
#Region "_sdoActivePage_ShapeRestoring"
    ''' <summary>
    ''' Runs when the page restores shapes through undo or redo, and re-attaches the restored shapes
    ''' to the active system by the action type being restored.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ShapeRestoring(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs) Handles _sdoActivePage.ShapeRestoring
        ' Restored right-angle polylines are rebuilt as tubes by AddTubeByShape. Restored outdoor
        ' and indoor unit images get fresh model objects. Header joints and solenoid valves keep
        ' their tags as they are.
        If e.ActionType = ShapeEventActionTypes.Delete Then
            For Each sh As SdoShape In e.ShapeList
                Select Case sh.ShapeType
                    Case SdoShapeTypes.直角ポリライン
                        AddTubeByShape(sh)
                    Case SdoShapeTypes.イメージ
                        Dim imgsh As SdoImageShape = CType(sh, SdoImageShape)
                        If TypeOf imgsh.Tag Is OutdoorUnit Then
                            Dim o1 As OutdoorUnit = CType(imgsh.Tag, OutdoorUnit)
                            ' The master is looked up again in FixedDatas by its key, so the unit
                            ' points at the current fixed data entry. The division is copied only
                            ' when that lookup finds a master.
                            o1.Master = FixedDatas.OutdoorUnits(o1.Master.Key)
                            If o1.Master IsNot Nothing Then
                                o1.MasterDivision = o1.Master.Division
                            End If
                            ' The image is taken from the master if there is one, otherwise from
                            ' the division. If neither exists, the shape keeps its current image.
                            If o1.Master IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(o1.Master.ImageKey)
                            ElseIf o1.MasterDivision IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(o1.MasterDivision.ImageKey)
                            End If
                            ' A new unit is added to the active system and filled from the
                            ' restored copy. The shape and the unit are then linked both ways
                            ' through Shape and Tag.
                            Dim od As OutdoorUnit = _activeSystem.OutdoorUnits.Add()
                            od.Import(o1, False)
                            od.Shape = imgsh
                            imgsh.Tag = od
                            imgsh.Refresh()
                        ElseIf TypeOf imgsh.Tag Is IndoorUnit Then
                            Dim i1 As IndoorUnit = CType(imgsh.Tag, IndoorUnit)
                            i1.Master = FixedDatas.IndoorUnits(i1.Master.Key)
                            If i1.Master IsNot Nothing Then
                                i1.MasterDivision = i1.Master.Division
                            End If
                            If i1.Master IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(i1.Master.ImageKey)
                            ElseIf i1.MasterDivision IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(i1.MasterDivision.ImageKey)
                            End If
                            Dim id As IndoorUnit = _activeSystem.IndoorUnits.Add()
                            id.Import(i1, False)
                            id.Shape = imgsh
                            imgsh.Tag = id
                            imgsh.Refresh()
                        ElseIf TypeOf imgsh.Tag Is HeaderJoint Then
                            'Do nothing
                        ElseIf TypeOf imgsh.Tag Is SolenoidValve Then
                            'Do nothing
                        ElseIf TypeOf imgsh.Tag Is CompoundSolenoidValve Then
                            'Do nothing
                        End If
                End Select
            Next
        ElseIf e.ActionType = ShapeEventActionTypes.Input Then
            ' For a restored input, units are refreshed from fixed data as above. Outdoor units
            ' are added as new objects, but indoor units reuse the active system's entry with the
            ' same key.
            For Each sh As SdoShape In e.ShapeList
                Select Case sh.ShapeType
                    Case SdoShapeTypes.イメージ
                        Dim imgsh As SdoImageShape = CType(sh, SdoImageShape)
                        If TypeOf imgsh.Tag Is OutdoorUnit Then
                            Dim o1 As OutdoorUnit = CType(imgsh.Tag, OutdoorUnit)
                            o1.Master = FixedDatas.OutdoorUnits(o1.Master.Key)
                            If o1.Master IsNot Nothing Then
                                o1.MasterDivision = o1.Master.Division
                            End If
                            If o1.Master IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(o1.Master.ImageKey)
                            ElseIf o1.MasterDivision IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(o1.MasterDivision.ImageKey)
                            End If
                            Dim od As OutdoorUnit = _activeSystem.OutdoorUnits.Add()
                            od.Import(o1, False)
                            od.Shape = imgsh
                            imgsh.Tag = od
                            imgsh.Refresh()
                        ElseIf TypeOf imgsh.Tag Is IndoorUnit Then
                            Dim i1 As IndoorUnit = CType(imgsh.Tag, IndoorUnit)
                            i1.Master = FixedDatas.IndoorUnits(i1.Master.Key)
                            If i1.Master IsNot Nothing Then
                                i1.MasterDivision = i1.Master.Division
                            End If
                            If i1.Master IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(i1.Master.ImageKey)
                            ElseIf i1.MasterDivision IsNot Nothing Then
                                imgsh.Image = _root.ImageManager.GetImage(i1.MasterDivision.ImageKey)
                            End If
                            ' If no indoor unit with that key is in the active system, the shape
                            ' keeps its old tag and is not refreshed.
                            Dim id As IndoorUnit = _activeSystem.IndoorUnits(i1.Key)
                            If id IsNot Nothing Then
                                id.Import(i1, False)
                                id.Shape = imgsh
                                imgsh.Tag = id
                                imgsh.Refresh()
                            End If
                        ElseIf TypeOf imgsh.Tag Is HeaderJoint Then
                            'Do nothing
                        ElseIf TypeOf imgsh.Tag Is SolenoidValve Then
                            'Do nothing
                        ElseIf TypeOf imgsh.Tag Is CompoundSolenoidValve Then
                            'Do nothing
                        End If
                End Select
            Next
        ElseIf e.ActionType = ShapeEventActionTypes.Change Then
            ' For a restored change, a tube loses its size text. Its comment and shape are removed
            ' only if the comment is still in the system's Comments, but the link is cleared in
            ' every case.
            For Each sh As SdoShape In e.ShapeList
                Select Case sh.ShapeType
                    Case SdoShapeTypes.直角ポリライン
                        If TypeOf sh.Tag Is Tube Then
                            Dim tb As Tube = CType(sh.Tag, Tube)
                            If tb.SizeText IsNot Nothing Then
                                If _activeSystem.Comments.Contains(tb.SizeText.Key) Then
                                    If tb.SizeText.Shape IsNot Nothing Then
                                        _activeSystem.SdoPage.Shapes.Remove(tb.SizeText.Shape, True)
                                    End If
                                    _activeSystem.Comments.Remove(tb.SizeText)
                                End If
                                tb.SizeText = Nothing
                            End If
                        End If
                    Case SdoShapeTypes.グループ
                        If TypeOf sh.Tag Is Comment Then
                        End If
                End Select
            Next
        End If
        ' A unit put back by undo or redo loses its labels, as a moved one does, so they are
        ' drawn anew at its restored place below.
        DeleteMovedUnitComment(e)
        ' Every restore marks connections, model names, errors, results and accessories for
        ' refresh. AfterEditProcedure is then called.
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        AfterEditProcedure(False, Nothing, Nothing)
    End Sub
#End Region
#Region "_sdoActivePage_ShapeQueryContinueInput"
    ''' <summary>
    ''' Lets the page ask whether polyline input should go on after a point is placed.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ShapeQueryContinueInput(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapeQueryContinueInputEventArgs) Handles _sdoActivePage.ShapeQueryContinueInput

        If _sdoActivePage.ActionMode = SdoActionModes.直角ポリライン Then
            ' Right-angle polyline drawing ends when its last point lands on an existing
            ' right-angle polyline, so a new line stops where it meets one.
            Dim sh As SdoShape = SearchSdoShapeEx(_sdoActivePage, e.LastLocation, ReservedLayerKeys.None, SdoShapeTypes.直角ポリライン, Nothing)
            If sh IsNot Nothing Then
                e.Continue = False
            End If
        End If
    End Sub
#End Region
#Region "_sdoActivePage_PreviewKeyDown"
    ''' <summary>
    ''' Enter commits the polylines being drawn without waiting for the usual end of input.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _sdoActivePage.PreviewKeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If _sdoActivePage.ActionMode = SdoActionModes.直角ポリライン OrElse _sdoActivePage.ActionMode = SdoActionModes.ポリライン Then
                ' The mode is saved because it is switched to None and back at the end of this
                ' method.
                Dim at As SdoActionModes = _sdoActivePage.ActionMode
                For Each sh As SdoShape In _sdoActivePage.ActiveActionShapes
                    ' A shape with fewer than two work points is skipped and not committed.
                    If sh IsNot Nothing AndAlso sh.WorkDatas.Count >= 2 Then
                        ' A path whose vertices close on themselves is marked Closed before it is
                        ' copied.
                        If sh.Vertexes.IsClosed() Then
                            sh.Closed = True
                        End If
                        sh.Refresh()
                        ' A copy of the action shape is put on the active layer, with its own undo
                        ' buffer, and goes through ShapeAdding and ShapeAdded as an Input action
                        ' would.
                        Dim ub As SdoUndoBuffer = _sdoActivePage.UndoBuffers.Create()
                        Dim newSh As SdoShape = _sdoActivePage.Shapes.AddShapesCopy(New SdoShapeList(sh), _sdoActivePage.ActiveLayer, Nothing)(0)
                        Dim tempArgs As New Belnedex.DrawingObjects.SdoCancelShapesEventArgs(ShapeEventActionTypes.Input, ub, newSh, _sdoActivePage.ActiveActionArgument)
                        _sdoActivePage_ShapeAdding(_sdoActivePage, tempArgs)
                        ' If ShapeAdding did not cancel, every layer and shape it listed is
                        ' recorded as an Add in the undo buffer. The buffer is pushed before
                        ' ShapeAdded runs.
                        If Not tempArgs.Cancel Then
                            For Each args As SdoLayer In tempArgs.LayerList
                                ub.AddLayer(SdoUndoActionTypes.Add, args)
                            Next
                            For Each args As SdoShape In tempArgs.ShapeList
                                ub.AddShape(SdoUndoActionTypes.Add, args.Key, False, False)
                            Next
                            _sdoActivePage.UndoBuffers.Add(ub)
                            _sdoActivePage_ShapeAdded(_sdoActivePage, New SdoShapesEventArgs(ShapeEventActionTypes.Input, ub, newSh, _sdoActivePage.ActiveActionArgument))
                        Else
                            ' A cancelled add removes the copy, and its undo buffer is dropped
                            ' without being added.
                            _sdoActivePage.Shapes.Remove(newSh.Key, True)
                        End If
                    End If
                Next
                _sdoActivePage.Draw()
                ' The mode is set to None and then back to the saved mode, so the page ends up in
                ' the same drawing mode after Enter.
                _sdoActivePage.ActionMode = SdoActionModes.None
                _sdoActivePage.ActionMode = at
            End If
        End If
    End Sub
#End Region
#Region "_sdoActivePage_ZoomChanged"
    ''' <summary>
    ''' Zoom changes are delegated to OnZoomChanged.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sdoActivePage.ZoomChanged
        OnZoomChanged(sender, e)
    End Sub
#End Region
#End Region

End Class

' Keeps the active system's data in step with shapes deleted from the active drawing page. Before
' deletion, the ShapeDeleting handler may cancel the whole deletion: when only part of a hybrid
' outdoor unit set is selected, or when a tube size comment would be deleted while its tube stays.
' If nothing cancels, it removes each shape's tagged object from the system or document
' collections, along with dependent data such as controller addresses, riser groups and UpDown
' fittings on deleted tubes. After deletion, ShapeDeleted clears the outdoor unit set, carries
' valve and renewal settings across a removed UpDown, collects polygon shapes again, raises
' refresh flags and calls AfterEditProcedure. All cancel checks run before any removal, so a
' cancelled deletion leaves the data unchanged.
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports Belnedex.DrawingObjects
Imports Belnedex.WindowsControls
Imports Belnedex.Utilities

Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "イベントハンドラー"

#Region "オブジェクト削除前　イベント"

    ''' <summary>
    ''' オブジェクト削除前
    ''' </summary>
    ''' <param name="sender">
    ''' イベントを発生させたオブジェクト
    ''' </param>
    ''' <param name="e">
    ''' イベントデータ
    ''' </param>
    Protected Overrides Sub _sdoActivePage_ShapeDeleting(sender As Object, e As SdoCancelShapesEventArgs) Handles _sdoActivePage.ShapeDeleting

        ' The hybrid combination check depends on the application mode. Modes other than 国内 and
        ' 海外版 skip it.
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                    If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                        If _activeSystem.SetOutdoorUnit IsNot Nothing Then
                            ' Counts the outdoor unit images in this deletion that belong to the
                            ' active system's outdoor unit set. Shapes of any other type are
                            ' ignored.
                            Dim hybridCnt As Integer = 0
                            For Each _shape As SdoShape In e.ShapeList
                                If _shape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf _shape.Tag Is DocumentObjects.OutdoorUnit AndAlso _activeSystem.SetOutdoorUnit.SetOutdoorUnits.Contains(CType(_shape.Tag, DocumentObjects.OutdoorUnit).Key) Then
                                    hybridCnt += 1
                                End If
                            Next
                            ' A set may only be deleted whole or left alone. Example: if the set
                            ' holds 3 units and 2 are selected, hybridCnt is 2, which is not 3, so
                            ' the deletion is cancelled. If 3 or 0 are selected, it goes ahead.
                            If hybridCnt > 0 AndAlso _activeSystem.SetOutdoorUnit.SetOutdoorUnits.Count <> hybridCnt Then
                                MessageBox.Show("ハイブリッド空調システムは、組合せを変更できません。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True
                                ' Returning here stops the removal loop below from running, so no
                                ' data is touched for a cancelled deletion.
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            ' In the 海外版 mode, only one group key is checked, and the test for a set is combined
            ' into the same If.
            Case Root.ApplicationModeKeys.海外版
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                    If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_ハイブリッド AndAlso _activeSystem.SetOutdoorUnit IsNot Nothing Then
                        Dim hybridCnt As Integer = 0
                        For Each _shape As SdoShape In e.ShapeList
                            ' In this mode, every outdoor unit image in the deletion is counted,
                            ' whether or not it is in the set. Example: with a 2-unit set,
                            ' deleting one outdoor unit gives hybridCnt 1, which is not 2, so the
                            ' deletion is cancelled.
                            If _shape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf _shape.Tag Is DocumentObjects.OutdoorUnit Then
                                hybridCnt += 1
                            End If
                        Next
                        If hybridCnt > 0 AndAlso _activeSystem.SetOutdoorUnit.SetOutdoorUnits.Count <> hybridCnt Then
                            MessageBox.Show("Hybrid air conditioning system cannot change the combination.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                End If
        End Select

        ' Runs over the whole list before anything is removed. If this check were only in the
        ' removal loop, a cancel partway through would leave the objects of earlier shapes already
        ' removed from their collections.
        For Each _shape As SdoShape In e.ShapeList
            If _shape.ShapeType = SdoShapeTypes.テキスト AndAlso TypeOf _shape.Tag Is DocumentObjects.Comment Then
                Dim _comment As DocumentObjects.Comment = DirectCast(_shape.Tag, DocumentObjects.Comment)
                ' Only Normal comments on the tubing comment layer are checked. Example: deleting
                ' a size comment alone, while its tube is still in Tubes, cancels the deletion.
                ' Deleting the tube's shape and the comment together passes, because the tube
                ' shape is then in ShapeList.
                If _comment.Status = DocumentObjects.CommentStatusKeys.Normal AndAlso _shape.LayerKey = ReservedLayerKeys.RefrigerantTubingComment AndAlso _comment.OwnerObject IsNot Nothing AndAlso TypeOf _comment.OwnerObject Is DocumentObjects.Tube AndAlso _activeSystem.Tubes.Contains(CType(_comment.OwnerObject, DocumentObjects.Tube).Key) AndAlso Not e.ShapeList.Contains(CType(CType(_comment.OwnerObject, DocumentObjects.Tube).Shape, SdoShape)) Then
                    'for undo redo 
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        Next

        ' Removal pass. It dispatches first on the shape type and then on the Tag type. Each
        ' removal is guarded by Contains, so an object already removed from its collection is
        ' skipped rather than removed twice.
        For Each _shape As SdoShape In e.ShapeList
            Select Case _shape.ShapeType
                Case SdoShapeTypes.イメージ
                    If TypeOf _shape.Tag Is DocumentObjects.OutdoorUnit Then
                        Dim _outdoor As DocumentObjects.OutdoorUnit = TryCast(_shape.Tag, DocumentObjects.OutdoorUnit)
                        If _activeSystem.OutdoorUnits.Contains(_outdoor.Key) Then
                            _activeSystem.OutdoorUnits.Remove(_outdoor.Key)
                        End If
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.IndoorUnit Then
                        ' Before the indoor unit itself is removed, its address is taken out of
                        ' every controller of the four kinds in the document. The address is
                        ' looked up by system key plus unit key, so no controller keeps pointing
                        ' at a deleted unit.
                        Dim INDOOR As DocumentObjects.IndoorUnit = TryCast(_shape.Tag, DocumentObjects.IndoorUnit)

                        For Each _intelligent As DocumentObjects.IntelligentController In _activeSystem.Document.IntelligentControllers
                            ' Search is given both keys. A unit with the same key in another
                            ' system therefore keeps its address.
                            Dim _address As DocumentObjects.ControllerAddress = _intelligent.Addresses.Search(_activeSystem.Key, INDOOR.Key)
                            If _address IsNot Nothing Then _intelligent.Addresses.Remove(_address)
                        Next

                        For Each _multi As DocumentObjects.MultiController In _activeSystem.Document.MultiControllers
                            Dim _address As DocumentObjects.ControllerAddress = _multi.Addresses.Search(_activeSystem.Key, INDOOR.Key)
                            If _address IsNot Nothing Then _multi.Addresses.Remove(_address)
                        Next

                        For Each _system As DocumentObjects.SystemController In _activeSystem.Document.SystemControllers
                            Dim _address As DocumentObjects.ControllerAddress = _system.Addresses.Search(_activeSystem.Key, INDOOR.Key)
                            If _address IsNot Nothing Then _system.Addresses.Remove(_address)
                        Next

                        For Each _comunicationadapter As DocumentObjects.ComunicationAdapter In _activeSystem.Document.ComunicationAdapters
                            Dim _address As DocumentObjects.ControllerAddress = _comunicationadapter.Addresses.Search(_activeSystem.Key, INDOOR.Key)
                            If _address IsNot Nothing Then _comunicationadapter.Addresses.Remove(_address)
                        Next
                        ' The unit is removed last, after all controllers have dropped their
                        ' addresses to it.
                        If _activeSystem.IndoorUnits.Contains(INDOOR.Key) Then _activeSystem.IndoorUnits.Remove(INDOOR.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.IceThermalStorageUnit Then
                        Dim ITS As DocumentObjects.IceThermalStorageUnit = TryCast(_shape.Tag, DocumentObjects.IceThermalStorageUnit)
                        If _activeSystem.IceThermalStorageUnits.Contains(ITS.Key) Then _activeSystem.IceThermalStorageUnits.Remove(ITS.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.HeaderJoint Then
                        Dim _header As DocumentObjects.HeaderJoint = TryCast(_shape.Tag, DocumentObjects.HeaderJoint)
                        If _activeSystem.HeaderJoints.Contains(_header.Key) Then _activeSystem.HeaderJoints.Remove(_header.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.SolenoidValve Then
                        Dim _solenoid As DocumentObjects.SolenoidValve = TryCast(_shape.Tag, DocumentObjects.SolenoidValve)
                        If _activeSystem.SolenoidValves.Contains(_solenoid.Key) Then _activeSystem.SolenoidValves.Remove(_solenoid.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.CompoundSolenoidValve Then
                        Dim _solenoid As DocumentObjects.CompoundSolenoidValve = TryCast(_shape.Tag, DocumentObjects.CompoundSolenoidValve)
                        If _activeSystem.CompoundSolenoidValves.Contains(_solenoid.Key) Then _activeSystem.CompoundSolenoidValves.Remove(_solenoid.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.SafetyShutoffValveKit Then
                        Dim _solenoid As DocumentObjects.SafetyShutoffValveKit = TryCast(_shape.Tag, DocumentObjects.SafetyShutoffValveKit)
                        If _activeSystem.SafetyShutoffValveKits.Contains(_solenoid.Key) Then _activeSystem.SafetyShutoffValveKits.Remove(_solenoid.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.HRBox Then
                        ' When HR boxes are not supported, the HRBox object is left in its
                        ' collection even though its shape is deleted.
                        If _root.HRBoxSupported Then
                            Dim _solenoid As DocumentObjects.HRBox = TryCast(_shape.Tag, DocumentObjects.HRBox)
                            If _activeSystem.HRBoxes.Contains(_solenoid.Key) Then _activeSystem.HRBoxes.Remove(_solenoid.Key)
                        End If
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.TripleBranch Then
                        Dim _branch As DocumentObjects.TripleBranch = TryCast(_shape.Tag, DocumentObjects.TripleBranch)
                        If _activeSystem.TripleBranches.Contains(_branch.Key) Then _activeSystem.TripleBranches.Remove(_branch.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.Reducer Then
                        Dim _recuder As DocumentObjects.Reducer = TryCast(_shape.Tag, DocumentObjects.Reducer)
                        If _activeSystem.Reducers.Contains(_recuder.Key) Then _activeSystem.Reducers.Remove(_recuder.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.IntelligentController Then
                        Dim _intelligent As DocumentObjects.IntelligentController = TryCast(_shape.Tag, DocumentObjects.IntelligentController)
                        ' Controllers, gateways, timers and adapters are held by the active
                        ' document rather than by the system, so they are removed from the
                        ' document-level collections.
                        If _root.ActiveDocument.IntelligentControllers.Contains(_intelligent.Key) Then _root.ActiveDocument.IntelligentControllers.Remove(_intelligent.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.MultiController Then
                        Dim _multi As DocumentObjects.MultiController = TryCast(_shape.Tag, DocumentObjects.MultiController)
                        If _root.ActiveDocument.MultiControllers.Contains(_multi.Key) Then _root.ActiveDocument.MultiControllers.Remove(_multi.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.SystemController Then
                        Dim _systemController As DocumentObjects.SystemController = TryCast(_shape.Tag, DocumentObjects.SystemController)
                        If _root.ActiveDocument.SystemControllers.Contains(_systemController.Key) Then _root.ActiveDocument.SystemControllers.Remove(_systemController.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.GateWay Then
                        Dim _gateway As DocumentObjects.GateWay = TryCast(_shape.Tag, DocumentObjects.GateWay)
                        If _root.ActiveDocument.GateWays.Contains(_gateway.Key) Then _root.ActiveDocument.GateWays.Remove(_gateway.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.ScheduleTimer Then
                        Dim _timer As DocumentObjects.ScheduleTimer = TryCast(_shape.Tag, DocumentObjects.ScheduleTimer)
                        If _root.ActiveDocument.ScheduleTimers.Contains(_timer.Key) Then _root.ActiveDocument.ScheduleTimers.Remove(_timer.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.ComunicationAdapter Then
                        Dim _comunicationadapter As DocumentObjects.ComunicationAdapter = TryCast(_shape.Tag, DocumentObjects.ComunicationAdapter)
                        If _root.ActiveDocument.ComunicationAdapters.Contains(_comunicationadapter.Key) Then _root.ActiveDocument.ComunicationAdapters.Remove(_comunicationadapter.Key)
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.PowerSwitch Then
                        ' As with HR boxes, a PowerSwitch is removed from data only when power
                        ' wiring is supported.
                        If _root.PowerWiringSupported Then
                            Dim powerSwitch As DocumentObjects.PowerSwitch = TryCast(_shape.Tag, DocumentObjects.PowerSwitch)
                            If _activeSystem.PowerSwitches.Contains(powerSwitch.Key) Then _activeSystem.PowerSwitches.Remove(powerSwitch.Key)
                        End If
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.CleanlessPipingKit Then
                        Dim _kit As DocumentObjects.CleanlessPipingKit = TryCast(_shape.Tag, DocumentObjects.CleanlessPipingKit)
                        If _activeSystem.CleanlessPipingKits.Contains(_kit.Key) Then _activeSystem.CleanlessPipingKits.Remove(_kit.Key)
                    End If
                Case SdoShapeTypes.グループ
                    ' Risers that share a GroupNumber are deleted together. Deleting one riser's
                    ' shape removes all risers of its group, across every floor page.
                    If TypeOf _shape.Tag Is DocumentObjects.Riser Then
                        Dim _riser As DocumentObjects.Riser = TryCast(_shape.Tag, DocumentObjects.Riser)
                        ' Keys are gathered first and removed in a second loop, because removing
                        ' from Risers while enumerating it would break the For Each. Example:
                        ' risers 4 and 7 share group 2. Deleting the shape of 4 removes 7's shape
                        ' from its page, then removes both from Risers.
                        Dim _keyList As New List(Of Integer)
                        For Each _entryRiser As DocumentObjects.Riser In _activeSystem.Risers
                            If _entryRiser.GroupNumber = _riser.GroupNumber Then _keyList.Add(_entryRiser.Key)
                        Next
                        For Each _key As Integer In _keyList
                            Dim _entryRiser As DocumentObjects.Riser = _activeSystem.Risers(_key)
                            ' The shape being deleted is skipped, since the page is already
                            ' deleting it. A riser without a shape is still removed from Risers.
                            If _entryRiser.Shape IsNot Nothing AndAlso _entryRiser.Shape IsNot _shape Then
                                _entryRiser.Floor.Page.Shapes.Remove(CType(_entryRiser.Shape, SdoShape), True)
                            End If
                            _activeSystem.Risers.Remove(_key)
                        Next
                    ElseIf TypeOf _shape.Tag Is DocumentObjects.UpDown Then
                        Dim _updown As DocumentObjects.UpDown = TryCast(_shape.Tag, DocumentObjects.UpDown)
                        If _activeSystem.UpDowns.Contains(_updown.Key) Then _activeSystem.UpDowns.Remove(_updown.Key)
                    End If
                Case SdoShapeTypes.テキスト
                    If TypeOf _shape.Tag Is DocumentObjects.Comment Then
                        Dim _comment As DocumentObjects.Comment = TryCast(_shape.Tag, DocumentObjects.Comment)
                        ' Each comment status needs different extra work before the comment is
                        ' removed at the end of this block.
                        Select Case _comment.Status
                            Case DocumentObjects.CommentStatusKeys.TS_Name
                                ' Only the system's reference to its name comment is cleared here.
                                _activeSystem.NameComment = Nothing
                                '配管サイズコメントの設定が初期状態のときに配管が削除されていたら配管サイズコメントも削除する
                            Case DocumentObjects.CommentStatusKeys.Normal
                                ' A size comment on layer 102 can be deleted only together with
                                ' its tube. If its tube is still in the system and not in this
                                ' deletion, the whole deletion is cancelled before any data
                                ' is removed.
                                If _shape.LayerKey = ReservedLayerKeys.RefrigerantTubingComment AndAlso _comment.OwnerObject IsNot Nothing AndAlso TypeOf _comment.OwnerObject Is DocumentObjects.Tube AndAlso _activeSystem.Tubes.Contains(CType(_comment.OwnerObject, DocumentObjects.Tube).Key) AndAlso Not e.ShapeList.Contains(CType(CType(_comment.OwnerObject, DocumentObjects.Tube).Shape, SdoShape)) Then
                                    'for undo redo 
                                    e.Cancel = True
                                    ' Returning here cancels the deletion before any further data
                                    ' is changed.
                                    Exit Sub
                                End If
                                '配管サイズコメント作成状態によって配管サイズコメント再作成フラグ設定
                            Case DocumentObjects.CommentStatusKeys.Tube_RenewalGaz To DocumentObjects.CommentStatusKeys.Tube_RenewalDischarge
                                ' This range covers every status value from Tube_RenewalGaz to
                                ' Tube_RenewalDischarge, inclusive. The flag is set only when the
                                ' owner is a Tube on the tubing comment layer.
                                If _shape.LayerKey = ReservedLayerKeys.RefrigerantTubingComment AndAlso _comment.OwnerObject IsNot Nothing AndAlso TypeOf _comment.OwnerObject Is DocumentObjects.Tube Then
                                    CType(_comment.OwnerObject, DocumentObjects.Tube).SizeTextResetFlg = True
                                End If
                        End Select
                        ' Runs for every comment status that did not cancel above, including
                        ' statuses not listed in the Select.
                        If _activeSystem.Comments.Contains(_comment.Key) Then _activeSystem.Comments.Remove(_comment.Key)
                    End If
                Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                    ' Called for every polyline, whatever its Tag holds, before the tube-specific
                    ' UpDown cleanup below.
                    RemoveLineWithConnectedObjects(_shape)

                    If _shape.Tag IsNot Nothing AndAlso TypeOf _shape.Tag Is DocumentObjects.Tube Then

                        Dim _tube As DocumentObjects.Tube = TryCast(_shape.Tag, DocumentObjects.Tube)

                        ' An UpDown at the tube's start joins it to a tube on the other side. That
                        ' tube's OutItems(0) is cleared so it no longer points through the UpDown
                        ' being removed.
                        If _tube.InItems.Count > 0 AndAlso TypeOf _tube.InItems(0) Is DocumentObjects.UpDown Then
                            Dim _up As DocumentObjects.UpDown = DirectCast(_tube.InItems(0), DocumentObjects.UpDown)
                            If _up.InItems.Count > 0 AndAlso TypeOf _up.InItems(0) Is DocumentObjects.Tube Then
                                CType(_up.InItems(0), DocumentObjects.Tube).OutItems(0) = Nothing
                            End If

                            ' The UpDown's shape is removed from the page of this tube's floor.
                            ' This removal only happens while the UpDown is still in the system.
                            If _activeSystem.UpDowns.Contains(_up.Key) Then
                                'パネル削除ウィザード発生により、すでに削除していることがある
                                If _tube.Floor.Page.Shapes.Contains(CType(_up.Shape, SdoShape).Key) Then _tube.Floor.Page.Shapes.Remove(CType(_up.Shape, SdoShape).Key, True)
                                _activeSystem.UpDowns.Remove(_up.Key)
                            End If
                        End If

                        ' Mirror of the start-side case. An UpDown at the tube's end has its far
                        ' tube's InItems(0) cleared, and the UpDown is then removed.
                        If _tube.OutItems.Count > 0 AndAlso TypeOf _tube.OutItems(0) Is DocumentObjects.UpDown Then
                            Dim _up As DocumentObjects.UpDown = DirectCast(_tube.OutItems(0), DocumentObjects.UpDown)
                            If _up.OutItems.Count > 0 AndAlso TypeOf _up.OutItems(0) Is DocumentObjects.Tube Then
                                CType(_up.OutItems(0), DocumentObjects.Tube).InItems(0) = Nothing
                            End If

                            If _activeSystem.UpDowns.Contains(_up.Key) Then
                                'パネル削除ウィザード発生により、すでに削除していることがある
                                If _tube.Floor.Page.Shapes.Contains(CType(_up.Shape, SdoShape).Key) Then _tube.Floor.Page.Shapes.Remove(CType(_up.Shape, SdoShape).Key, True)
                                _activeSystem.UpDowns.Remove(_up.Key)
                            End If
                        End If
                    End If
            End Select
        Next
    End Sub

#End Region

#Region "オブジェクト削除　イベント"

    ''' <summary>
    ''' オブジェクト削除後
    ''' </summary>
    ''' <param name="sender">
    ''' イベントを発生させたオブジェクト
    ''' </param>
    ''' <param name="e">
    ''' イベントデータ
    ''' </param>
    ''' <remarks></remarks>
    Protected Overrides Sub _sdoActivePage_ShapeDeleted(sender As Object, e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeDeleted
        ' These flags collect work during the loop so each follow-up runs once, however many
        ' shapes were deleted.
        Dim refreshToolbox As Boolean = False
        Dim refreshBranch As Boolean = False
        Dim refreshReducerTube As Boolean = False
        Dim refIndUnit As Boolean = False

        For Each _shape As SdoShape In e.ShapeList
            ' The ElseIf chain is ordered: a shape that matches an earlier branch never reaches a
            ' later one.
            If _shape.LayerKey = ReservedLayerKeys.Unit AndAlso _shape.ShapeType = SdoShapeTypes.イメージ Then
                refreshToolbox = True
                If TypeOf _shape.Tag Is DocumentObjects.OutdoorUnit Then
                    ' Deleting any outdoor unit image drops the whole outdoor unit set reference,
                    ' not only the deleted unit's membership.
                    If _activeSystem.SetOutdoorUnit IsNot Nothing Then _activeSystem.SetOutdoorUnit = Nothing
                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        ' Outdoor unit numbers are refreshed only in the 海外版 mode.
                        RefreshOutdoorUnitNumber()
                    End If
                    _refreshElevation = True
                ElseIf TypeOf _shape.Tag Is DocumentObjects.IndoorUnit Then
                    refIndUnit = True
                End If
            ElseIf _shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso (_shape.ShapeType = SdoShapeTypes.ポリライン OrElse _shape.ShapeType = SdoShapeTypes.直角ポリライン) Then
                ' Only deleted polylines on the refrigerant tubing layer request a branch refresh.
                ' Lines on other layers do not.
                refreshBranch = True
            ElseIf TypeOf _shape.Tag Is DocumentObjects.Reducer Then
                'REDUCER接続配管削除後
                Dim _reducer As DocumentObjects.Reducer = DirectCast(_shape.Tag, DocumentObjects.Reducer)
                ' Looks at the tube feeding the deleted reducer. If neither size-up flag on that
                ' tube is set, the undo buffers are cleared after the loop.
                If _reducer.InItems.Count > 0 AndAlso TypeOf _reducer.InItems(0) Is DocumentObjects.Tube Then
                    Dim _tube As DocumentObjects.Tube = DirectCast(_reducer.InItems(0), DocumentObjects.Tube)
                    If _tube.SizeUpedByMain50 = False AndAlso _tube.SizeUpedByDeltaL = False Then
                        refreshReducerTube = True
                    End If
                End If
            ElseIf _shape.LayerKey = ReservedLayerKeys.Accessories AndAlso _shape.ShapeType = SdoShapeTypes.グループ AndAlso _shape.Tag IsNot Nothing AndAlso TypeOf _shape.Tag Is DocumentObjects.UpDown Then

                ' When an UpDown is deleted on its own, the tube at its input (downTube) passes
                ' its settings to the tube at its output (upTube). Both links must exist and both
                ' must be tubes.
                Dim up As DocumentObjects.UpDown = DirectCast(_shape.Tag, DocumentObjects.UpDown)
                If up.InItems.Count > 0 AndAlso TypeOf up.InItems(0) Is DocumentObjects.Tube _
                AndAlso up.OutItems.Count > 0 AndAlso TypeOf up.OutItems(0) Is DocumentObjects.Tube Then
                    Dim downTube As DocumentObjects.Tube = DirectCast(up.InItems(0), DocumentObjects.Tube)
                    Dim upTube As DocumentObjects.Tube = DirectCast(up.OutItems(0), DocumentObjects.Tube)
                    ' Each valve kind is copied only when downTube has it connected. Example:
                    ' downTube has BallValveConnected True and upTube False, so upTube takes True
                    ' along with the master and position index. If downTube has False, upTube
                    ' keeps its own ball valve values.
                    If downTube.BallValveConnected Then
                        upTube.BallValveConnected = downTube.BallValveConnected
                        upTube.BallValveMaster = downTube.BallValveMaster
                        upTube.BallValvePosIndex = downTube.BallValvePosIndex
                    End If
                    If downTube.EEEValveConnected Then
                        upTube.EEEValveConnected = downTube.EEEValveConnected
                        upTube.EEEValveMaster = downTube.EEEValveMaster
                        upTube.EEEValvePosIndex = downTube.EEEValvePosIndex
                    End If
                    If downTube.RAPValveConnected Then
                        upTube.RAPValveConnected = downTube.RAPValveConnected
                        upTube.RAPValveMaster = downTube.RAPValveMaster
                        upTube.RAPValvePosIndex = downTube.RAPValvePosIndex
                    End If
                    ' The cleanless piping kit settings are carried over only in the 国内 mode.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso downTube.CleanlessPipingKitConnected Then
                        upTube.CleanlessPipingKitConnected = downTube.CleanlessPipingKitConnected
                        upTube.CleanlessPipingKitPosIndex = downTube.CleanlessPipingKitPosIndex
                        upTube.CleanlessPipingKitMaster = downTube.CleanlessPipingKitMaster
                    End If
                    ' Unlike the valves, the three renewal pipe settings are always copied, so
                    ' upTube ends with downTube's values even when they are False.
                    upTube.RenewalGazPipe = downTube.RenewalGazPipe
                    upTube.RenewalDischargePipe = downTube.RenewalDischargePipe
                    upTube.RenewalLiquidPipe = downTube.RenewalLiquidPipe
                End If
            End If
        Next

        ' A paste also raises this event, but polygon shapes are collected again only for real
        ' deletions; not for undo or redo either, as in the schematic view (collecting would add an
        ' undo buffer in place of the redo history).
        If e.ActionType <> ShapeEventActionTypes.Paste AndAlso e.ActionType <> ShapeEventActionTypes.UndoRedo Then  '「貼り付け」の時以外
            ' Polygon shapes are collected again only for the layer that matches the current input
            ' mode. Other modes collect nothing.
            Select Case _inputMode
                Case PpgGlobalModule.InputModeTypes.冷媒配管_フリー, PpgGlobalModule.InputModeTypes.冷媒配管 'refrigerant tubing
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
                Case PpgGlobalModule.InputModeTypes.操作配線 'control wiring
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)
                    ' The wiring decoration is refreshed after collection, so it is drawn from the
                    ' newly collected shapes.
                    _activeSystem.Drawing.RefreshControlWiringDecoration()
                Case PpgGlobalModule.InputModeTypes.電源配線 'power wiring
                    ' Power wiring is handled only when it is supported. Otherwise this input mode
                    ' does nothing here.
                    If _root.PowerWiringSupported Then
                        CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                        _activeSystem.Drawing.RefreshPowerSupplyWiringDecoration()
                    End If
            End Select
        End If

        ' Set only by the reducer branch above. It discards the whole undo history of the active
        ' page.
        If refreshReducerTube Then _sdoActivePage.UndoBuffers.Clear()

        ' The branch flag is raised only for deleted tubing lines. The other refresh flags are
        ' raised on every deletion, and all of them are set before AfterEditProcedure runs.
        If refreshBranch Then _refreshBranch = True
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' The cleanless piping kit refresh is requested only in the 国内 mode.
            _refreshCleanlessPipingKit = True
        End If
        _refreshMainTubeSizeUp = True

        AfterEditProcedure(False, Nothing, Nothing)

        ' The toolbox refresh and the indoor unit re-sort run after AfterEditProcedure.
        If refreshToolbox Then OnRefreshToolBox()
        ' Reorders the remaining indoor units only when an indoor unit was deleted.
        If refIndUnit Then _activeSystem.IndoorUnits.SortByOrder(Nothing)
    End Sub

#End Region

#End Region

End Class

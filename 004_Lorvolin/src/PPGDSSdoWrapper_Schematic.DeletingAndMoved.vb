' Handles the schematic page's delete and move events, keeping the active system's model
' collections and refresh state in step with shapes the user removes or drags. The deleting
' handler runs before shapes leave the page: it can cancel the whole operation through e.Cancel,
' and otherwise removes the model object carried in each shape's Tag. The deleted and moved
' handlers then classify the affected shapes, re-run CollectPolygonShapes for the current input
' mode, and set the shared _refresh* flags. They then call AfterEditProcedure, so the flags are
' always set before that call. The move handlers pass _directShapeMoved to AfterEditProcedure and
' reset it to False afterwards, so each value applies to a single event.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Sanyo.CalculationObjects
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports System.Drawing

Partial Public Class PPGDSSdoWrapper_Schematic

    Inherits PPGDSSdoWrapper


#Region "メンバー変数"

#End Region

#Region "プロパティ"

#End Region

#Region "イベントハンドラー"

    ''' <summary>
    ''' 図が削除されたときに発生するイベントを処理するメソッド
    ''' </summary>
    ''' <param name="sender">イベントを発生させたオブジェクトに関する情報</param>
    ''' <param name="e">イベント情報</param>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Sub _sdoActivePage_ShapeDeleted(ByVal sender As Object, ByVal e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeDeleted
        ' Set when any deleted shape is a unit image on the indoor/outdoor unit layer; it triggers
        ' the toolbox refresh, which runs only after AfterEditProcedure.
        Dim fKCUtube As Boolean = False
        Dim fRefreshMainTubeSizeUp As Boolean = False
        Dim fRemoveMainTubeSizeUp As Boolean = False
        Dim fRemoveIndoorUnit As Boolean = False
        ' One pass classifies the deleted shapes. The branches are exclusive, so a unit image is
        ' never also checked as a tube or a reducer.
        For Each shape As SdoShape In e.ShapeList
            If shape.LayerKey = ReservedLayerKeys.IndoorOutdoorUnit AndAlso shape.ShapeType = SdoShapeTypes.イメージ Then
                fKCUtube = True
                If TypeOf shape.Tag Is OutdoorUnit Then
                    '室外機シンボルの場合
                    If _activeSystem.SetOutdoorUnit IsNot Nothing Then
                        ' Deleting any outdoor unit symbol drops the system's set-unit reference,
                        ' even if other outdoor units of that set remain on the page.
                        _activeSystem.SetOutdoorUnit = Nothing
                    End If
                    ' Outdoor unit numbers are renumbered only in overseas mode, once for each
                    ' deleted outdoor unit symbol.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        RefreshOutdoorUnitNumber()
                    End If
                ElseIf TypeOf shape.Tag Is IndoorUnit Then
                    ' Sorting is deferred to the end of the handler, after AfterEditProcedure has
                    ' run, and happens once however many indoor units were deleted.
                    fRemoveIndoorUnit = True
                End If

            ElseIf shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso shape.ShapeType = SdoShapeTypes.直角ポリライン Then
                '配管の場合
                fRefreshMainTubeSizeUp = True
            ElseIf TypeOf shape.Tag Is Reducer Then
                ' A reducer raises the undo-clearing flag only when its first incoming item is a
                ' Tube whose size-up came from neither the Main50 rule nor the DeltaL rule.
                Dim reducerItem As Reducer = DirectCast(shape.Tag, Reducer)
                '縮小管で前に配管と接続している場合
                If reducerItem.InItems.Count > 0 AndAlso TypeOf reducerItem.InItems(0) Is Tube Then
                    Dim prevTube As Tube = DirectCast(reducerItem.InItems(0), Tube)
                    If Not prevTube.SizeUpedByMain50 AndAlso Not prevTube.SizeUpedByDeltaL Then
                        ' A single qualifying reducer is enough to clear the whole undo history
                        ' below.
                        fRemoveMainTubeSizeUp = True
                    End If
                End If
            End If
        Next
        ' On undo/redo the polygon shapes are not re-collected and wiring decoration is not reset;
        ' this happens only for deletions made directly by the user.
        If e.ActionType <> ShapeEventActionTypes.UndoRedo Then
            Select Case _inputMode
                Case InputModeTypes.冷媒配管
                    ' Only the layer of the current input mode is re-collected. The undo buffer
                    ' argument is Nothing here, whereas the refrigerant branch of ShapeMoved
                    ' passes e.UndoBuffer.
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
                Case InputModeTypes.操作配線
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)
                    ' 操作配線の装飾再設定
                    _activeSystem.Drawing.RefreshControlWiringDecoration()
                Case InputModeTypes.電源配線
                    If _root.PowerWiringSupported Then
                        ' Power supply wiring is processed only when the root reports power wiring
                        ' support; otherwise power wiring mode does nothing here.
                        CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                        ' 電源配線の装飾再設定
                        _activeSystem.Drawing.RefreshPowerSupplyWiringDecoration()
                    End If
            End Select
        End If

        '縮小管で前に配管と接続している場合は履歴バッファをクリア
        If fRemoveMainTubeSizeUp Then
            ' After this, no earlier step on the page can be undone, including this deletion
            ' itself.
            _sdoActivePage.UndoBuffers.Clear()
        End If

        ' The branch refresh is requested only when a right-angle polyline on the refrigerant
        ' tubing layer was deleted. The other flags below are set for every deletion.
        If fRefreshMainTubeSizeUp Then
            _refreshBranch = True
        End If
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        ' Unlike the move handlers, which always set this flag, deletion requests the cleanless
        ' piping kit refresh only in domestic mode.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            _refreshCleanlessPipingKit = True
        End If
        _refreshMainTubeSizeUp = True

        ' False is passed because a deletion is never a direct shape move; the move handlers pass
        ' _directShapeMoved instead.
        AfterEditProcedure(False, Nothing, Nothing)

        ' ユニットシンボル削除後にツールボックスを更新
        If fKCUtube Then
            ' Runs at most once per event, however many unit symbols were deleted.
            OnRefreshToolBox()
        End If
        ' 室内機削除後に室内機の並び順を更新
        If fRemoveIndoorUnit Then
            ' Runs only when at least one indoor unit symbol was in the deleted list.
            _activeSystem.IndoorUnits.SortByOrder(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' 図が削除される直前に発生するイベントを処理するメソッド
    ''' </summary>
    ''' <param name="sender">イベントを発生させたオブジェクトに関する情報</param>
    ''' <param name="e">イベント情報</param>
    Protected Overrides Sub _sdoActivePage_ShapeDeleting(ByVal sender As Object, ByVal e As SdoCancelShapesEventArgs) Handles _sdoActivePage.ShapeDeleting
        ' The mode-specific guards below run before any model object is removed, so cancelling
        ' here leaves both the drawing and the model untouched.
        Select Case _root.ApplicationMode
            '' 2017/4/25 GHPの切替分岐接続部を修正 (*8) ----------begin
            Case Root.ApplicationModeKeys.国内
                ' Domestic hybrid rule: count the deleted outdoor unit images whose Key belongs to
                ' the set unit. For example, with a 3-unit set, deleting 2 gives 2 ≠ 3 and the
                ' deletion is cancelled, deleting all 3 is allowed, and deleting none skips the
                ' check.
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                    If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then '' GHPセットにEP追加
                        'ハイブリッド空調システムは、組合せを変更できない
                        If _activeSystem.SetOutdoorUnit Is Nothing Then
                            ' Exit Select leaves the whole mode Select, including the PAC block
                            ' below, and continues with the comment check loop.
                            Exit Select
                        End If
                        Dim setOutdoorUnitCount As Integer = 0
                        For Each shape As SdoShape In e.ShapeList
                            If shape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf shape.Tag Is OutdoorUnit Then
                                Dim setUnit As OutdoorUnit = DirectCast(shape.Tag, OutdoorUnit)
                                ' Outdoor units that are not members of the set are not counted,
                                ' so deleting them never triggers this rule.
                                If _activeSystem.SetOutdoorUnit.SetOutdoorUnits.Contains(setUnit.Key) Then
                                    setOutdoorUnitCount += 1
                                End If
                            End If
                        Next
                        If setOutdoorUnitCount > 0 Then
                            'すべての室外機の場合(全削除)以外は、エラーにする
                            If _activeSystem.SetOutdoorUnit.SetOutdoorUnits.Count <> setOutdoorUnitCount Then
                                MessageBox.Show("ハイブリッド空調システムは、組合せを変更できません。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True '操作のキャンセル
                                ' Exit Sub after cancelling ensures that no later loop removes
                                ' model objects for a deletion that will not happen.
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                '' 2017/4/25 GHPの切替分岐接続部を修正 (*8) ----------end

                '' 2018/5/31 PAC分岐のDケースについて(*3) ----------begin
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                    If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then ' PACのUXE3_3WAY_リニューアル追加
                        ' Looks up the refrigerant tubing polyline at the pin of the first shape
                        ' in the list, so this block relies on the list holding at least one
                        ' shape. Its Tag is then cast to Tube.
                        Dim tempSdoShape As Belnedex.DrawingObjects.SdoShape = SearchSdoShapeEx(_sdoActivePage, e.ShapeList.Item(0).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                        If tempSdoShape IsNot Nothing Then
                            Dim branchTube As Tube = DirectCast(tempSdoShape.Tag, Tube)
                            ' Rounded to 2 decimals away from zero before comparing; for example,
                            ' a capacity of 7.125 becomes 7.13.
                            Dim totalCapacity As Double = Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(branchTube, False, Nothing), 2, MidpointRounding.AwayFromZero)
                            Dim maxCapacity As Double = 0.0
                            Dim solenoidValveGroupKey As Integer = _activeSystem.OutdoorUnitDivision.SolenoidValveGroupKey
                            ' Finds the largest capacity among fixed solenoid valves in this
                            ' division's valve group with a connection count below 2. For example,
                            ' capacities 10 and 14 at count 1 and 20 at count 2 give a maximum of
                            ' 14.
                            For Each fixedSolenoidValve As FixedSolenoidValve In Lorvolin.FixedDataObjects.FixedDatas.SolenoidValves
                                '電磁弁グループキーが一致している物と接続台数が１台以下のモノ >> 高圧用
                                If fixedSolenoidValve.GroupID = solenoidValveGroupKey AndAlso fixedSolenoidValve.Count < 2 Then
                                    If fixedSolenoidValve.Capacity > maxCapacity Then
                                        maxCapacity = fixedSolenoidValve.Capacity
                                    End If
                                End If
                            Next
                            ' When the connected capacity exceeds that maximum (for example 16 >
                            ' 14), the valve error count is lowered by one, never below zero, and
                            ' a full error check is re-run.
                            If totalCapacity > maxCapacity Then
                                If _activeSystem.SolenoidValvesErrorCount > 0 Then
                                    _activeSystem.SolenoidValvesErrorCount -= 1
                                    _activeSystem.ErrorCheck(ErrorCheckRangeKeys.All)
                                End If
                            End If
                        End If
                    End If
                End If
                '' 2018/5/31 PAC分岐のDケースについて(*3) ----------end
            Case Root.ApplicationModeKeys.海外版
                'ハイブリッド空調システムは、組合せを変更できない
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_ハイブリッド AndAlso _activeSystem.SetOutdoorUnit IsNot Nothing Then
                    ' Unlike the domestic rule, every deleted outdoor unit image is counted here,
                    ' whether or not it belongs to the set.
                    Dim setOutdoorUnitCount As Integer = 0
                    For Each shape As SdoShape In e.ShapeList
                        If shape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf shape.Tag Is OutdoorUnit Then
                            setOutdoorUnitCount += 1
                        End If
                    Next
                    If setOutdoorUnitCount > 0 Then
                        'すべての室外機の場合(全削除)以外は、エラーにする
                        If _activeSystem.SetOutdoorUnit.SetOutdoorUnits.Count <> setOutdoorUnitCount Then
                            ' For example, with a 2-unit set, deleting one outdoor unit cancels
                            ' the deletion; deleting both is allowed.
                            MessageBox.Show("Hybrid air conditioning system cannot change the combination.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            e.Cancel = True '操作のキャンセル
                            Exit Sub
                        End If
                    End If
                End If
        End Select

        ' A tube comment whose tube stays on the drawing cancels the whole deletion before any
        ' model object is removed.
        For Each shape As SdoShape In e.ShapeList
            If shape.ShapeType = SdoShapeTypes.テキスト AndAlso TypeOf shape.Tag Is Comment Then
                Dim tempComment As Comment = DirectCast(shape.Tag, Comment)
                Select Case tempComment.Status
                    ' The range test depends on the enum's ordering: every status whose value lies
                    ' between Tube_LengthText and Tube_RenewalDischarge, inclusive, is included,
                    ' along with Normal.
                    Case CommentStatusKeys.Normal, CommentStatusKeys.Tube_LengthText To CommentStatusKeys.Tube_RenewalDischarge
                        ' The deletion is blocked only when the owning tube is still in the system
                        ' and its own shape is not in this deletion. Deleting a tube together with
                        ' its comment therefore passes.
                        If shape.LayerKey = ReservedLayerKeys.RefrigerantTubingComment _
                            AndAlso tempComment.OwnerObject IsNot Nothing AndAlso TypeOf tempComment.OwnerObject Is Tube _
                            AndAlso _activeSystem.Tubes.Contains(DirectCast(tempComment.OwnerObject, Tube).Key) AndAlso Not e.ShapeList.Contains(DirectCast(DirectCast(tempComment.OwnerObject, Tube).Shape, SdoShape)) Then
                            e.Cancel = True '操作のキャンセル
                            Exit Sub
                        End If
                End Select
            End If
        Next

        ' Second pass, reached only if no guard cancelled. It removes the model object behind each
        ' shape. Each removal is guarded by Contains, so a Tag already absent from its collection
        ' is skipped rather than removed twice.
        For Each shape As SdoShape In e.ShapeList
            Select Case shape.ShapeType
                Case SdoShapeTypes.直角ポリライン, SdoShapeTypes.ポリライン
                    ' 線の場合
                    ' 接続オブジェクトと一緒に線分オブジェクトは削除
                    RemoveLineWithConnectedObjects(shape)

                    'ユニットシンボルの場合
                Case SdoShapeTypes.イメージ
                    If TypeOf shape.Tag Is OutdoorUnit Then
                        '室外機シンボルの場合
                        Dim deletedOutdoorUnit As OutdoorUnit = DirectCast(shape.Tag, OutdoorUnit)
                        ' Outdoor units are removed by Key from the active system's collection.
                        If _activeSystem.OutdoorUnits.Contains(deletedOutdoorUnit.Key) Then
                            _activeSystem.OutdoorUnits.Remove(deletedOutdoorUnit.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is IndoorUnit Then
                        '室内機シンボルの場合
                        Dim deletedIndoorUnit As IndoorUnit = DirectCast(shape.Tag, IndoorUnit)
                        ' 管理が所属している集中コントローラのアドレスを削除
                        For Each controller As IntelligentController In _activeSystem.Document.IntelligentControllers
                            ' Every controller kind in the document holds addresses keyed by
                            ' system Key and unit Key. The indoor unit's address is removed from
                            ' each controller where Search finds one, before the unit itself
                            ' leaves the system.
                            Dim address As ControllerAddress = controller.Addresses.Search(_activeSystem.Key, deletedIndoorUnit.Key)
                            If address IsNot Nothing Then
                                'アドレスリストから削除
                                controller.Addresses.Remove(address)
                            End If
                        Next
                        ' 2014/7/30
                        For Each controller As MultiController In _activeSystem.Document.MultiControllers
                            ' Same address cleanup for multi controllers.
                            Dim address As ControllerAddress = controller.Addresses.Search(_activeSystem.Key, deletedIndoorUnit.Key)
                            If address IsNot Nothing Then
                                'アドレスリストから削除
                                controller.Addresses.Remove(address)
                            End If
                        Next
                        ' 2014/7/30
                        For Each controller As SystemController In _activeSystem.Document.SystemControllers
                            ' Same address cleanup for system controllers.
                            Dim address As ControllerAddress = controller.Addresses.Search(_activeSystem.Key, deletedIndoorUnit.Key)
                            If address IsNot Nothing Then
                                'アドレスリストから削除
                                controller.Addresses.Remove(address)
                            End If
                        Next
                        ' 2014/7/30
                        For Each adapter As ComunicationAdapter In _activeSystem.Document.ComunicationAdapters
                            ' Same address cleanup for communication adapters.
                            Dim address As ControllerAddress = adapter.Addresses.Search(_activeSystem.Key, deletedIndoorUnit.Key)
                            If address IsNot Nothing Then
                                'アドレスリストから削除
                                adapter.Addresses.Remove(address)
                            End If
                        Next
                        If _activeSystem.IndoorUnits.Contains(deletedIndoorUnit.Key) Then
                            ' The indoor unit is removed only after every controller's address
                            ' list has been cleaned.
                            _activeSystem.IndoorUnits.Remove(deletedIndoorUnit.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is IceThermalStorageUnit Then
                        Dim itsUnit As IceThermalStorageUnit = DirectCast(shape.Tag, IceThermalStorageUnit)
                        ' Ice thermal storage units are removed from the system's collection by
                        ' Key.
                        If _activeSystem.IceThermalStorageUnits.Contains(itsUnit.Key) Then
                            _activeSystem.IceThermalStorageUnits.Remove(itsUnit.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is HeaderJoint Then
                        Dim joint As HeaderJoint = DirectCast(shape.Tag, HeaderJoint)
                        ' Header joints are removed by Key in the same way.
                        If _activeSystem.HeaderJoints.Contains(joint.Key) Then
                            _activeSystem.HeaderJoints.Remove(joint.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is SolenoidValve Then
                        Dim valve As SolenoidValve = DirectCast(shape.Tag, SolenoidValve)
                        ' Single solenoid valves and compound valves live in separate collections
                        ' and are removed from their own one.
                        If _activeSystem.SolenoidValves.Contains(valve.Key) Then
                            _activeSystem.SolenoidValves.Remove(valve.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is CompoundSolenoidValve Then
                        Dim compoundValve As CompoundSolenoidValve = DirectCast(shape.Tag, CompoundSolenoidValve)
                        If _activeSystem.CompoundSolenoidValves.Contains(compoundValve.Key) Then
                            _activeSystem.CompoundSolenoidValves.Remove(compoundValve.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is SafetyShutoffValveKit Then
                        Dim shutoffValveKit As SafetyShutoffValveKit = DirectCast(shape.Tag, SafetyShutoffValveKit)
                        If _activeSystem.SafetyShutoffValveKits.Contains(shutoffValveKit.Key) Then
                            ' The kit leaves the system's collection first; in domestic mode, a
                            ' power wire attached to its symbol is then removed as well.
                            _activeSystem.SafetyShutoffValveKits.Remove(shutoffValveKit.Key)
                        End If
                        ' 電源スイッチ見本 2014/12/02
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            ' Scans the page for the symbol carrying the same kit Key. For the
                            ' first such symbol, finds the first power wire whose first or last
                            ' vertex coincides with the symbol's pin, then removes that wire's
                            ' shape from the page and the wire from PowerWires.
                            For Each pageShape As SdoShape In _activeSystem.SdoPage.Shapes
                                ' 安全シャットオフバルブキットシンボルの場合
                                If pageShape.LayerKey = 5 AndAlso pageShape.Tag IsNot Nothing AndAlso
                        TypeOf pageShape.Tag Is SafetyShutoffValveKit AndAlso shutoffValveKit.Key = DirectCast(pageShape.Tag, SafetyShutoffValveKit).Key Then
                                    Dim sendFlg As Boolean = False
                                    ' シンボルに接続している電源配線を削除する
                                    For Each wire As PowerWire In _activeSystem.PowerWires
                                        If pageShape.Pin.Identical(DirectCast(wire.Shape, SdoShape).Vertexes.Item(0)) OrElse pageShape.Pin.Identical(DirectCast(wire.Shape, SdoShape).Vertexes.Item(DirectCast(wire.Shape, SdoShape).Vertexes.Count - 1)) Then
                                            _activeSystem.SdoPage.Shapes.Remove(DirectCast(wire.Shape, SdoShape), True)
                                            _activeSystem.PowerWires.Remove(wire)
                                            sendFlg = True
                                            ' Leaving the loop right after removing the wire from
                                            ' PowerWires stops enumerating that collection once it
                                            ' has changed. It also means at most one wire is
                                            ' removed.
                                            Exit For
                                        End If
                                    Next
                                    ' Once a wire has been removed, the page scan also stops, so
                                    ' only one matching symbol is processed.
                                    If sendFlg Then
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                    ElseIf TypeOf shape.Tag Is HRBox Then
                        ' When HR boxes are not supported, the shape is deleted but the system's
                        ' HRBoxes collection is left as is.
                        If _root.HRBoxSupported Then
                            Dim box As HRBox = DirectCast(shape.Tag, HRBox)
                            If _activeSystem.HRBoxes.Contains(box.Key) Then
                                _activeSystem.HRBoxes.Remove(box.Key)
                            End If
                        End If

                    ElseIf TypeOf shape.Tag Is TripleBranch Then
                        ' 三分岐管シンボルの場合
                        Dim branch As TripleBranch = DirectCast(shape.Tag, TripleBranch)
                        ' Triple branches are removed by Key from the system.
                        If _activeSystem.TripleBranches.Contains(branch.Key) Then
                            _activeSystem.TripleBranches.Remove(branch.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is Reducer Then
                        ' 縮小管シンボルの場合
                        Dim deletedReducer As Reducer = DirectCast(shape.Tag, Reducer)
                        ' Reducers are removed here; the undo-clearing decision for reducers is
                        ' made later, in ShapeDeleted.
                        If _activeSystem.Reducers.Contains(deletedReducer.Key) Then
                            _activeSystem.Reducers.Remove(deletedReducer.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is IntelligentController Then
                        ' 集中コントローラーシンボルの場合
                        Dim controller As IntelligentController = DirectCast(shape.Tag, IntelligentController)
                        ' Controllers, gateways, timers and adapters are held by the active
                        ' document rather than by the system, so they are removed from
                        ' _root.ActiveDocument.
                        If _root.ActiveDocument.IntelligentControllers.Contains(controller.Key) Then
                            _root.ActiveDocument.IntelligentControllers.Remove(controller.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is MultiController Then
                        ' マルチコントローラーシンボルの場合
                        Dim controller As MultiController = DirectCast(shape.Tag, MultiController)
                        If _root.ActiveDocument.MultiControllers.Contains(controller.Key) Then
                            _root.ActiveDocument.MultiControllers.Remove(controller.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is SystemController Then
                        ' システムコントローラーシンボルの場合
                        Dim controller As SystemController = DirectCast(shape.Tag, SystemController)
                        If _root.ActiveDocument.SystemControllers.Contains(controller.Key) Then
                            _root.ActiveDocument.SystemControllers.Remove(controller.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is GateWay Then
                        ' ゲートウェイシンボルの場合
                        Dim gateWayItem As GateWay = DirectCast(shape.Tag, GateWay)
                        If _root.ActiveDocument.GateWays.Contains(gateWayItem.Key) Then
                            ' Gateways are removed from the document's collection by Key.
                            _root.ActiveDocument.GateWays.Remove(gateWayItem.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is ScheduleTimer Then
                        ' スケジュールタイマーシンボルの場合
                        Dim scheduleTimerItem As ScheduleTimer = DirectCast(shape.Tag, ScheduleTimer)
                        If _root.ActiveDocument.ScheduleTimers.Contains(scheduleTimerItem.Key) Then
                            ' Schedule timers are removed from the document's collection by Key.
                            _root.ActiveDocument.ScheduleTimers.Remove(scheduleTimerItem.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is ComunicationAdapter Then
                        ' 通信アダプターシンボルの場合
                        Dim adapter As ComunicationAdapter = DirectCast(shape.Tag, ComunicationAdapter)
                        If _root.ActiveDocument.ComunicationAdapters.Contains(adapter.Key) Then
                            ' Adapters are removed after any indoor unit addresses above have been
                            ' cleaned, since units and adapters can be deleted together in one
                            ' pass.
                            _root.ActiveDocument.ComunicationAdapters.Remove(adapter.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is PowerSwitch Then
                        ' 電源スイッチシンボルの場合
                        If _root.PowerWiringSupported Then
                            ' Power switches are removed only when power wiring is supported, like
                            ' the power wiring re-collection in ShapeDeleted.
                            Dim swt As PowerSwitch = DirectCast(shape.Tag, PowerSwitch)
                            If _activeSystem.PowerSwitches.Contains(swt.Key) Then
                                _activeSystem.PowerSwitches.Remove(swt.Key)
                            End If
                        End If

                    ElseIf TypeOf shape.Tag Is CleanlessPipingKit Then
                        ' キレイな配管キットの場合2015/3/24
                        Dim kit As CleanlessPipingKit = DirectCast(shape.Tag, CleanlessPipingKit)
                        ' Cleanless piping kits are removed from the system by Key.
                        If _activeSystem.CleanlessPipingKits.Contains(kit.Key) Then
                            _activeSystem.CleanlessPipingKits.Remove(kit.Key)
                        End If

                    ElseIf TypeOf shape.Tag Is ControllerAdaptor Then
                        ' コントローラーアダプタシンボルの場合
                        Dim ca As ControllerAdaptor = DirectCast(shape.Tag, ControllerAdaptor)
                        ' Controller adaptors are removed from the system by Key.
                        If _activeSystem.ControllerAdaptors.Contains(ca.Key) Then
                            _activeSystem.ControllerAdaptors.Remove(ca.Key)
                        End If

                    End If

                    ' コメント図形の場合
                Case SdoShapeTypes.テキスト

                    ' Text shapes without a Comment tag are deleted from the page with no model
                    ' change.
                    If TypeOf shape.Tag Is Comment Then
                        Dim tempComment As Comment = DirectCast(shape.Tag, Comment)
                        Select Case tempComment.Status
                            ' The system-name comment is removed both by clearing the system's
                            ' NameComment reference and by the Comments removal below.
                            Case CommentStatusKeys.TS_Name
                                ' システム名称コメントの場合
                                _activeSystem.NameComment = Nothing
                            Case CommentStatusKeys.Normal, CommentStatusKeys.Tube_LengthText To CommentStatusKeys.Tube_RenewalDischarge
                                ' 配管に付随し得るコメントの場合
                                If shape.LayerKey = ReservedLayerKeys.RefrigerantTubingComment _
                                    AndAlso tempComment.OwnerObject IsNot Nothing AndAlso TypeOf tempComment.OwnerObject Is Tube _
                                    AndAlso _activeSystem.Tubes.Contains(DirectCast(tempComment.OwnerObject, Tube).Key) AndAlso Not e.ShapeList.Contains(DirectCast(DirectCast(tempComment.OwnerObject, Tube).Shape, SdoShape)) Then
                                    '管のコメントがはみ出た場合の縮小管アドオン図面で管を削除したときのコメント処理 2019/10/16
                                    e.Cancel = True '操作のキャンセル
                                    ' Such a deletion is already cancelled by the check before
                                    ' this loop, before any shape is handled.
                                    Exit Sub
                                End If
                        End Select

                        ' コメントをシステムから削除
                        If _activeSystem.Comments.Contains(tempComment.Key) Then
                            ' Every comment that reaches this point, whatever its status, is
                            ' removed from the system's Comments collection.
                            _activeSystem.Comments.Remove(tempComment.Key)
                        End If
                    End If

                    ' 何もしない場合(図形削除ではない場合)
                Case Else
                    ' Other shape types have no model object to remove, so they are skipped.
                    Continue For
            End Select
        Next
    End Sub

    ''' <summary>
    ''' 端点,変曲点が移動したときに発生するイベントを処理するメソッド
    ''' </summary>
    ''' <param name="sender">イベントを発生させたオブジェクトに関する情報</param>
    ''' <param name="e">イベント情報</param>
    Protected Overrides Sub _sdoActivePage_ShapeEditHandleMoved(ByVal sender As Object, ByVal e As SdoShapeEditHandleEventArgs) Handles _sdoActivePage.ShapeEditHandleMoved
        ' Only a dragged handle of a right-angle polyline on the refrigerant tubing layer counts
        ' as a branch move; handles of other shapes leave this False.
        Dim fBranchShapeMoved As Boolean = False
        ' 室内機接続台数の更新(分岐線が移動された時に更新する)
        If e.Shape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso e.Shape.ShapeType = SdoShapeTypes.直角ポリライン Then
            fBranchShapeMoved = True
        End If

        '接続ロジック・・・他ポリゴン内と隣接する現ポリゴン内のShapeを検索し、それらの管理間を接続する。
        Select Case _inputMode
            ' Re-collects the polygon shapes on the layer for the current input mode. The undo
            ' buffer is Nothing here, whereas ShapeMoved passes e.UndoBuffer in refrigerant mode.
            Case InputModeTypes.冷媒配管
                ' 冷媒配管図面の場合
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
            Case InputModeTypes.操作配線
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)
            Case InputModeTypes.電源配線
                ' In power wiring mode without power wiring support, nothing is re-collected.
                If _root.PowerWiringSupported Then
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                End If
        End Select

        ' 2007/11/30 更新関連のフラグセットをAfterEditProcedure()内からこちらへ移動
        If fBranchShapeMoved Then
            ' Set before AfterEditProcedure runs, alongside the unconditional flags below.
            _refreshBranch = True
        End If
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        ' 2015/3/26 キレイな配管キットコメント
        _refreshCleanlessPipingKit = True

        ' 国内版=分岐管ラインが移動されたとき,のみ,“縮小管アドオン”の再描画指示を"True"とする 
        ' 海外版=常に,“併設管”の再描画指示を"True"とする
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' Domestic mode requests the main tube size-up refresh only for branch line edits;
            ' overseas mode requests it for every handle move.
            If fBranchShapeMoved Then
                ' 2005/01/23 ポリゴンシェイプが移動された場合は再計算
                _refreshMainTubeSizeUp = True
            End If
        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            _refreshMainTubeSizeUp = True
        End If
        ' 操作配線の装飾再設定
        If _inputMode <> InputModeTypes.操作配線 Then
            ' The control wiring decoration is reset after every handle move except in control
            ' wiring mode itself.
            _activeSystem.Drawing.RefreshControlWiringDecoration()
        End If

        ' _directShapeMoved is passed through as it stands and reset at the end, so the value
        ' applies only to this event.
        AfterEditProcedure(_directShapeMoved, Nothing, Nothing)

        ' シンボル移動後の操作継続
        OnShapeSelected(sender, e)

        ' 図面を再描画
        _sdoActivePage.Draw()
        ' Reset after the redraw, so the next edit starts from False unless something sets the
        ' flag again.
        _directShapeMoved = False
    End Sub

    ''' <summary>
    ''' 図が移動したときに発生するイベントを処理するメソッド
    ''' </summary>
    ''' <param name="sender">イベントを発生させたオブジェクトに関する情報</param>
    ''' <param name="e">イベント情報</param>
    Protected Overrides Sub _sdoActivePage_ShapeMoved(ByVal sender As Object, ByVal e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeMoved
        ' Moving a controller adaptor on the decoration layer sets the same flag as moving a unit
        ' image, so it triggers the same size-up and decoration updates.
        Dim fIndoorOutdoorUnitMoved As Boolean = False
        Dim fBranchShapeMoved As Boolean = False
        For Each movedShape As SdoShape In e.ShapeList
            ' 屋内機、屋外機移動したのかを判定
            If movedShape.LayerKey = ReservedLayerKeys.IndoorOutdoorUnit AndAlso movedShape.ShapeType = SdoShapeTypes.イメージ Then
                fIndoorOutdoorUnitMoved = True
            ElseIf movedShape.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso movedShape.ShapeType = SdoShapeTypes.直角ポリライン Then
                fBranchShapeMoved = True
            ElseIf movedShape.LayerKey = ReservedLayerKeys.Decoration AndAlso TypeOf movedShape.Tag Is ControllerAdaptor Then
                'コントローラーアダプタシンボルの場合
                fIndoorOutdoorUnitMoved = True
            End If
        Next

        '接続ロジック・・・他ポリゴン内と隣接する現ポリゴン内のShapeを検索し、それらの管理間を接続する。
        Select Case _inputMode
            Case InputModeTypes.冷媒配管
                ' 冷媒配管図面の場合
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, e.UndoBuffer, Nothing, False)
            Case InputModeTypes.操作配線
                ' 操作配線図面の場合
                CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)
            Case InputModeTypes.電源配線
                If _root.PowerWiringSupported Then
                    ' 電源配線図面の場合
                    CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                End If
        End Select

        ' 2007/11/30 更新関連のフラグセットをAfterEditProcedure()内からこちらへ移動
        If fBranchShapeMoved Then
            _refreshBranch = True
        End If
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        ' 2015/3/26 キレイな配管キットコメント
        _refreshCleanlessPipingKit = True

        ' 国内版=分岐管ラインか,屋内機,屋外機が移動されたとき,のみ,“縮小管アドオン”の再描画指示を"True"とする 
        ' 海外版=常に,“併設管”の再描画指示を"True"とする
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' In domestic mode, a unit or adaptor move also triggers the size-up refresh, unlike
            ' the edit-handle handler, which reacts only to branch lines.
            If fIndoorOutdoorUnitMoved OrElse fBranchShapeMoved Then
                ' 2005/01/23 ポリゴンシェイプが移動された場合は再計算
                _refreshMainTubeSizeUp = True
            End If
        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            _refreshMainTubeSizeUp = True
        End If
        '室内機、屋外機を移動した時に選択されていたデータの色が正しくないため 2014/7/24
        ' 操作配線の装飾再設定 2015/3/25
        If fIndoorOutdoorUnitMoved And _inputMode <> InputModeTypes.操作配線 Then
            _activeSystem.Drawing.RefreshControlWiringDecoration()
        End If

        ' 移動された屋内機を管理している集中コントローラのコメントがはみ出す場合、削除する
        DeleteMovedUnitComment(e)
        ' Runs after DeleteMovedUnitComment, so comments removed there are gone before the
        ' post-edit processing.
        AfterEditProcedure(_directShapeMoved, Nothing, Nothing)

        ' 屋内機、屋外機シンボルの移動後の操作継続
        OnShapeSelected(sender, e)

        ' 2016/5/17 追加 シンボルを入れ込んで移動(重ねた単位ユニットから選択して動かした場合に一緒に重なる)
        Dim copyList As New List(Of SdoShape)
        ' Rebuilds the selection from the moved shapes, keeping only those still on the page after
        ' the processing above. Shapes removed meanwhile are therefore not reselected.
        For Each shape As SdoShape In e.ShapeList
            If (_sdoActivePage.Shapes.Contains(shape)) Then
                copyList.Add(shape)
            End If
        Next
        '事前に全選択
        _sdoActivePage.Selection.Clear()
        For Each shape As SdoShape In copyList
            _sdoActivePage.Selection.Add(shape)
        Next
        ' 2016/5/17 追加 ここまで

        ' 図面を再描画
        _sdoActivePage.Draw()
        ' Reset last, after the redraw, as in the edit-handle handler.
        _directShapeMoved = False
    End Sub

#End Region

End Class

' Checks and commits the shapes that the drawing page is about to add, and builds the matching
' document objects in the active system. The handler works in two passes over e.ShapeList. The
' first pass only validates: read-only state, tube/riser connection, outdoor-unit floor,
' model-division compatibility, and the domestic GHP rules. Any failure sets e.Cancel before
' anything is created. The second pass creates or imports units, valves, branches, reducers,
' comments, tubes, up-downs and risers. It links each one to its shape in both directions through
' Shape and Tag. It sets _shapeAddChainStopFlg to end the placement sequence, and may still cancel
' part way through.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DialogObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports Lorvolin.BaseCollections
Imports PpgGlobalModule

Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "Module Members Declarations"

#End Region

#Region "Functions for Module Members"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' アクティブページの ShapeAdding イベント処理です。
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Sub _sdoActivePage_ShapeAdding(ByVal sender As Object, ByVal e As SdoCancelShapesEventArgs) Handles _sdoActivePage.ShapeAdding
        ' When the position check fails, the handler returns at once. e.Cancel is not touched
        ' here, so any cancelling is up to UnitShapePositionCheck itself.
        If Not UnitShapePositionCheck(e) Then
            Exit Sub
        End If

        ' A read-only system refuses the whole batch. When there is no active system, this gate is
        ' skipped and the checks below run.
        If Not _activeSystem Is Nothing Then
            If _activeSystem.IsReadOnly Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' This is the text key shown when flg_msg ends up False in the compatibility loop below.
        Const NG_MESSAGE_INDEX_27433 As Integer = 27433

        ' flg_msg stays True while the current shape's model division can coexist with the system.
        ' False triggers the warning and cancels after that shape.
        Dim flg_msg As Boolean

        ' Only refrigerant-tubing polylines trigger the tube/riser connection check.
        For Each shp As SdoShape In e.ShapeList
            If shp.ShapeType = SdoShapeTypes.ポリライン AndAlso shp.LayerKey = PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing Then
                ' The check is run on the first shape in the list. True ends the scan, so at most
                ' one check runs per event. False cancels before any object is created.
                Select Case CheckTubeAndRiserConnectionCheck(e.ShapeList.Item(0))
                    Case True
                        Exit For
                    Case False
                        e.Cancel = True
                        Exit Sub
                End Select
            End If
        Next

        '室外機を配置する時、このシステムの室外機が別の階に配置されていれば、警告してキャンセル
        For Each shp As SdoShape In e.ShapeList
            ' An outdoor unit arrives either as a document OutdoorUnit tag, when an existing unit
            ' is placed again, or as a ShapeTagItem whose ItemType is the outdoor-unit key, when a
            ' new item is placed. Both are caught here.
            If shp.ShapeType = SdoShapeTypes.イメージ AndAlso shp.Tag IsNot Nothing Then
                Dim isOutdoor As Boolean = False
                If TypeOf shp.Tag Is OutdoorUnit Then
                    isOutdoor = True
                ElseIf TypeOf shp.Tag Is ShapeTagItem AndAlso DirectCast(shp.Tag, ShapeTagItem).ItemType = ObjectTypeKeys.室外機 Then
                    isOutdoor = True
                End If
                If isOutdoor Then
                    ' Every outdoor unit already in the system must sit on the active floor. For
                    ' example, a unit on floor 1 blocks placing another while floor 2 is active.
                    ' With no existing units, nothing is checked.
                    For Each ou As OutdoorUnit In _activeSystem.OutdoorUnits
                        If Not ou.Floor Is _activeSystem.ActiveFloor Then
                            'この操作によって、本来の室外機と別の階の室外機が重複してしまいます。
                            'このシステムの室外機は、すでに別の階に配置されています。
                            MessageBox.Show(_root.TextManager.GetText(27489) & vbLf & _root.TextManager.GetText(27490), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            e.Cancel = True
                            Exit Sub
                        End If
                    Next
                End If
            End If
        Next

        ' The flag is reset before the compatibility pass. Each shape can only clear it, apart
        ' from the indoor-unit search that sets it back to True on a match.
        flg_msg = True
        For Each shape As SdoShape In e.ShapeList
            Select Case shape.ShapeType

                Case SdoShapeTypes.イメージ
                    Dim img_shape As SdoImageShape = DirectCast(shape, SdoImageShape)

                    ' For an outdoor unit tag, Master, or failing that MasterDivision, is looked
                    ' up again by key in FixedDatas. This makes the usability test below run
                    ' against the fixed data tables.
                    If TypeOf img_shape.Tag Is OutdoorUnit Then
                        Dim ou As OutdoorUnit = DirectCast(img_shape.Tag, OutdoorUnit)
                        If Not ou.Master Is Nothing Then
                            ou.Master = FixedDatas.OutdoorUnits(ou.Master.Key)
                            ou.MasterDivision = ou.Master.Division
                        ElseIf Not ou.MasterDivision Is Nothing Then
                            ou.MasterDivision = FixedDatas.OutdoorUnitDivisions(ou.MasterDivision.Key)
                        End If
                        ' This runs when the unit's division is not usable for this system. If the
                        ' system has a fixed division ID, any other division is refused. Without
                        ' one, every current indoor unit must have a replacement model for the new
                        ' division; the first unit without one refuses the shape.
                        If Not ou.MasterDivision.Usable(_activeSystem) Then
                            If _activeSystem.OutdoorUnitDivisionID > 0 Then
                                If ou.MasterDivision.Key <> _activeSystem.OutdoorUnitDivisionID Then
                                    flg_msg = False
                                End If
                            Else
                                Dim fiu As FixedIndoorUnit
                                For Each iu As IndoorUnit In _activeSystem.IndoorUnits
                                    fiu = IndoorUnitChangeCheck(ou.MasterDivision.Key, iu.Master.ModelName)
                                    If fiu Is Nothing Then
                                        flg_msg = False
                                        Exit For '警告メッセージを表示して何もしない
                                    End If
                                Next
                            End If
                        End If

                    ElseIf TypeOf img_shape.Tag Is IndoorUnit Then
                        ' Master is re-resolved here without a Nothing test, because iu.Master.Key
                        ' is read directly. An IndoorUnit tag must therefore carry a Master.
                        Dim iu As IndoorUnit = DirectCast(img_shape.Tag, IndoorUnit)
                        iu.Master = FixedDatas.IndoorUnits(iu.Master.Key)
                        If Not iu.Master Is Nothing Then
                            iu.MasterDivision = iu.Master.Division
                        End If
                        ' This handles an unusable indoor division. With a fixed system division,
                        ' the model needs a replacement in that division. Otherwise the outdoor
                        ' divisions allowed by the first existing indoor unit are tried in turn;
                        ' the first match sets the flag back to True. If the system has no indoor
                        ' units and no division ID, nothing is checked.
                        If Not iu.MasterDivision.Usable(_activeSystem) Then
                            If _activeSystem.OutdoorUnitDivisionID > 0 Then
                                Dim fiu As FixedIndoorUnit = IndoorUnitChangeCheck(_activeSystem.OutdoorUnitDivisionID, iu.Master.ModelName)
                                If fiu Is Nothing Then
                                    flg_msg = False
                                End If
                            ElseIf _activeSystem.IndoorUnits.Count > 0 Then
                                Dim current_iu As IndoorUnit = _activeSystem.IndoorUnits.ItemAt(0)
                                For Each odu_key As Integer In current_iu.MasterDivision.OutdoorUnitDivisions.Keys
                                    Dim fiu As FixedIndoorUnit = IndoorUnitChangeCheck(odu_key, iu.Master.ModelName)
                                    If fiu Is Nothing Then
                                        flg_msg = False
                                    Else
                                        flg_msg = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
            End Select


            ' The flag is tested after each shape, so the first incompatible shape stops the loop
            ' and later shapes are not examined. ActionMode None ends the current page input mode
            ' along with the cancel.
            If Not flg_msg Then
                MessageBox.Show(_root.TextManager.GetText(NG_MESSAGE_INDEX_27433), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
                _shapeAddChainStopFlg = True
                _sdoActivePage.ActionMode = SdoActionModes.None
                Exit Sub
            End If
        Next shape

        ' The extra rules below apply only in domestic mode, and only when a system and its
        ' outdoor division exist.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing Then
            '2003.02.17 追加 AM4
            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                ' The listed GHP multi groups share one indoor-unit conflict check. It runs only
                ' when the system already holds indoor units, and it is handed the whole proposed
                ' shape list.
                Case OutdoorUnitGroupKeys.GHP_T1マルチ,
                     OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ,
                     OutdoorUnitGroupKeys.GHP_S3_エクセルプラス,
                     OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル,
                     OutdoorUnitGroupKeys.GHP_T2マルチ,
                     OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル,
                     OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル,
                     OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル,
                     OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                     OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル,
                    OutdoorUnitGroupKeys.GHP_U1マルチ,
                    OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ,
                    OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                    OutdoorUnitGroupKeys.GHP_A1マルチ,
                    OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                    OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                    OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル,
                    OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル,
                    OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                    If _activeSystem.IndoorUnits.Count > 0 AndAlso Not _activeSystem.Check_T1Multi_IndoorUnitConflicts(e.ShapeList) Then
                        e.Cancel = True
                        _shapeAddChainStopFlg = True
                        _sdoActivePage.ActionMode = SdoActionModes.None
                        Exit Sub
                    End If
            End Select

            ' The high-fresh check sees the proposed shapes. A failure cancels, stops the chain
            ' and clears the action mode, like the other system checks.
            If Not _activeSystem.ErrorCheckClass.Check_HighFresh(False, e.ShapeList) Then
                e.Cancel = True
                _shapeAddChainStopFlg = True
                _sdoActivePage.ActionMode = SdoActionModes.None
                Exit Sub
            End If

            ' For GHP divisions, the floor-mix check runs before the direct-expansion-coil check.
            ' The first failure ends the handler, so the second check is not reached.
            If _activeSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                If Not _activeSystem.ErrorCheckClass.Check_GHP_FloorMultiMix(False, e.ShapeList) Then
                    e.Cancel = True
                    _shapeAddChainStopFlg = True
                    _sdoActivePage.ActionMode = SdoActionModes.None
                    Exit Sub
                End If

                If Not _activeSystem.ErrorCheckClass.Check_GHP_DirectExpansionCoil(False, e.ShapeList) Then
                    e.Cancel = True
                    _shapeAddChainStopFlg = True
                    _sdoActivePage.ActionMode = SdoActionModes.None
                    Exit Sub
                End If
            End If
        End If

        ' Every validation has passed at this point, so the chain stop flag is cleared. The
        ' creation code below sets it again for items placed one per action, or when a unit limit
        ' is reached.
        _shapeAddChainStopFlg = False

        ' This second pass creates document objects. Cancels from here on can follow objects
        ' already added for earlier shapes in the same list.
        For Each shape As SdoShape In e.ShapeList
            Select Case shape.ShapeType

                Case SdoShapeTypes.イメージ
                    Dim img_shape As SdoShape = shape
                    ' A ShapeTagItem tag describes a new item to create. Any other tag is an
                    ' existing document object that is imported into the active system under the
                    ' Else branch.
                    If TypeOf shape.Tag Is ShapeTagItem Then
                        Dim tag As ShapeTagItem = DirectCast(img_shape.Tag, PpgGlobalModule.ShapeTagItem)

                        Select Case tag.ItemType

                            ' Indoor, outdoor and ice-storage keys share this case. The inner
                            ' Select only builds indoor and outdoor units; ice storage reaches
                            ' Case Else and gets no object here.
                            Case PpgGlobalModule.ObjectTypeKeys.室内機,
                                PpgGlobalModule.ObjectTypeKeys.室外機,
                                PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット '室内機
                                Select Case tag.ItemType
                                    Case PpgGlobalModule.ObjectTypeKeys.室外機
                                        ' The new unit is added to the collection first and then
                                        ' filled in. Its floor is always the active floor.
                                        Dim ou As OutdoorUnit = _activeSystem.OutdoorUnits.Add
                                        ou.Floor = _activeSystem.ActiveFloor
                                        ' In overseas mode the unit number is the collection count
                                        ' after adding. For example, the third outdoor unit gets
                                        ' 3.
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                            ou.UnitNumber = _activeSystem.OutdoorUnits.Count
                                        End If
                                        ' A division item means no specific model, so Master is
                                        ' cleared. A model item supplies Master, and its Division
                                        ' becomes MasterDivision.
                                        If TypeOf tag.Item Is FixedOutdoorUnitDivision Then
                                            ou.Master = Nothing
                                            ou.MasterDivision = DirectCast(tag.Item, Global.Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
                                        Else
                                            ou.Master = DirectCast(tag.Item, Global.Lorvolin.FixedDataObjects.FixedOutdoorUnit)
                                            ou.MasterDivision = ou.Master.Division
                                            ' A SubItem model becomes the system's SetOutdoorUnit,
                                            ' and the chain stops after this unit. Indoor
                                            ' placement later takes its MaxIndoorUnits as the
                                            ' limit.
                                            If tag.SubItem IsNot Nothing Then
                                                _activeSystem.SetOutdoorUnit = DirectCast(tag.SubItem, Global.Lorvolin.FixedDataObjects.FixedOutdoorUnit)
                                                _shapeAddChainStopFlg = True
                                            End If
                                        End If
                                        ' The shape's tag is swapped from the ShapeTagItem to the
                                        ' unit, and the unit keeps the shape. Later code reading
                                        ' shape.Tag finds the document object.
                                        img_shape.Tag = ou
                                        ou.Shape = DirectCast(img_shape, SdoImageShape)

                                        ' Water-source 2-way and 3-way multi groups get their
                                        ' initial water flow from the model. When only a division
                                        ' was chosen, WaterFlow is left alone.
                                        If ou.MasterDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ _
                                            Or ou.MasterDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ Then
                                            With ou
                                                If Not .Master Is Nothing Then
                                                    '2020/06/10 足りない機種の流量設定を追加(初期値設定)
                                                    .WaterFlow = .Master.InitialWaterFlow
                                                End If
                                            End With
                                        End If

                                        '上限セット数に達したら配置を終了する
                                        If _activeSystem.OutdoorUnits.Count >= _activeSystem.MaxOutdoorUnits Then
                                            ' When the collection count reaches MaxOutdoorUnits,
                                            ' placement ends. For example, with a maximum of 2,
                                            ' the flag is set as the second unit is added.
                                            _shapeAddChainStopFlg = True
                                        End If
                                    Case PpgGlobalModule.ObjectTypeKeys.室内機
                                        ' Master and MasterDivision are chosen the same way as for
                                        ' outdoor units. A division item leaves Master as Nothing.
                                        Dim iu As IndoorUnit = _activeSystem.IndoorUnits.Add
                                        iu.Floor = _activeSystem.ActiveFloor
                                        If TypeOf tag.Item Is FixedIndoorUnitDivision Then
                                            iu.Master = Nothing
                                            iu.MasterDivision = DirectCast(tag.Item, Global.Lorvolin.FixedDataObjects.FixedIndoorUnitDivision)
                                        Else
                                            iu.Master = DirectCast(tag.Item, Global.Lorvolin.FixedDataObjects.FixedIndoorUnit)
                                            iu.MasterDivision = iu.Master.Division
                                        End If
                                        ' The remote controller key comes from the division
                                        ' default. If a main remote controller is present after
                                        ' that, the count is set to 1.
                                        iu.RemoteControllerKey = iu.MasterDivision.DefaultRemoteControllerKey
                                        '2012/04/20 接続可能RCがすべて同じ（メインのみ）の場合
                                        If iu.MainRemoteController IsNot Nothing Then
                                            iu.RemoteControllerCount = 1
                                        End If

                                        ' In domestic mode, a DefaultMainRemoconKey of 0 picks
                                        ' remote controller 24, when it exists and this division
                                        ' is not in its not-combined list. A key of -1 leaves the
                                        ' main controller unset. Any other key is read directly
                                        ' from RemoteControllers, so it must exist there, and the
                                        ' same exclusion test applies.
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            If iu.MasterDivision.DefaultMainRemoconKey = 0 Then
                                                If FixedDatas.RemoteControllers.Contains(24) Then
                                                    If FixedDatas.RemoteControllers(24).NotCombinedIndoorUnitDivisions.Contains(iu.MasterDivision.Key) = False Then
                                                        iu.MainRemoteController = FixedDatas.RemoteControllers(24)
                                                    End If
                                                End If
                                            ElseIf iu.MasterDivision.DefaultMainRemoconKey <> -1 Then
                                                Dim frc As FixedRemoteController = FixedDatas.RemoteControllers(iu.MasterDivision.DefaultMainRemoconKey)
                                                If Not frc.NotCombinedIndoorUnitDivisions.Contains(iu.MasterDivision.Key) Then
                                                    iu.MainRemoteController = frc
                                                End If
                                            End If
                                        End If


                                        ' EcoNaviKey defaults to blank and takes the model's value
                                        ' only when a specific model was chosen.
                                        iu.EcoNaviKey = EcoNaviSensorKeys.空白
                                        If iu.Master IsNot Nothing Then
                                            iu.EcoNaviKey = iu.Master.EcoNaviSendor
                                        End If

                                        '-----------------------------------------
                                        '制御配線系統グループ
                                        '-----------------------------------------
                                        If _activeSystem.OutdoorUnitDivision.RefrigerantType = RefrigerantTypeKeys.R32 OrElse _
                                            _activeSystem.OutdoorUnitDivision.AutoGrouping Then

                                            ' For R32 or auto-grouping divisions, the group number
                                            ' starts at 1 and ends as the last positive
                                            ' ControlWiringGroupKey in collection order. The new
                                            ' unit is already in the collection, so it takes part
                                            ' in the scan as the last entry.
                                            Dim switch_grid_newsign_number As Integer = 1 '2007.08.20 V5.4.0.0 切替グリッド用打ち直し番号
                                            Dim switch_grid_remocon_decision = False '2007.08.20 V5.4.0.0 切替グリッド用リモコン判別済みフラグ

                                            For Each i As IndoorUnit In _activeSystem.IndoorUnits
                                                If i.ControlWiringGroupKey > 0 Then
                                                    switch_grid_newsign_number = i.ControlWiringGroupKey
                                                End If
                                                ' Once a unit with a main remote controller has been
                                                ' seen, each later iteration clears the new unit's
                                                ' remote key and count. For example, with A, then B
                                                ' holding a main controller, then the new C, C loses
                                                ' its remote. If only the new unit, the last entry,
                                                ' has one, nothing is cleared.
                                                If switch_grid_remocon_decision Then
                                                    iu.RemoteControllerKey = RemoteControllerKeys.None
                                                    iu.RemoteControllerCount = 0
                                                Else
                                                    If Not i.MainRemoteController Is Nothing Then
                                                        switch_grid_remocon_decision = True
                                                    End If
                                                End If
                                            Next
                                            ' The collected group number is applied only with
                                            ' AutoGrouping. An R32 division without it only gets
                                            ' the remote-clearing effect.
                                            If _activeSystem.OutdoorUnitDivision.AutoGrouping Then
                                                iu.ControlWiringGroupKey = switch_grid_newsign_number
                                            End If
                                        End If
                                        '2007.08.20 V5.4.0.0 リモコン持ち中心に自動グループ設定を行う
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            ' Large-space GHP groups with AutoGrouping rebuild the
                                            ' grouping in blocks of six units, taken in collection
                                            ' order.
                                            If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_S1_大空間 _
                                            OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T1大空間 _
                                            OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T2大空間 _
                                            OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル Then
                                                If _activeSystem.OutdoorUnitDivision.AutoGrouping Then
                                                    ' cnt_grid is the unit's index. first_push is True
                                                    ' at indices 0, 6, 12 and so on. The group number
                                                    ' rises at a block start whose unit already has a
                                                    ' positive group key. For example, eight such units
                                                    ' give increments at index 0 and index 6, so the new
                                                    ' unit gets 2.
                                                    Dim switch_grid_newsign_number As Integer = 0
                                                    Dim cnt_grid As Integer = 0
                                                    Dim flg_rc_decision As Boolean = False '2007.08.20 V5.4.0.0 RC判別済みか否か
                                                    Dim switch_grid_remocon_key As RemoteControllerKeys = RemoteControllerKeys.None '2007.08.20 V5.4.0.0 制御区分
                                                    For Each i As IndoorUnit In _activeSystem.IndoorUnits
                                                        Dim first_push As Boolean '2007.08.20 V5.4.0.0 ６台ごと判定用
                                                        If (cnt_grid Mod 6) = 0 Then
                                                            first_push = True '2007.08.20 V5.4.0.0 先頭配置である
                                                        Else
                                                            first_push = False '2007.08.20 V5.4.0.0 先頭配置ではない
                                                        End If
                                                        If i.ControlWiringGroupKey > 0 Then
                                                            If first_push Then
                                                                switch_grid_newsign_number += 1
                                                            End If
                                                        End If
                                                        '2013.02.27 リモコン持ち中心(改)
                                                        If first_push Then
                                                            ' The remote decision resets at every block start.
                                                            ' Within a block, once a unit with a main controller
                                                            ' is found, each later iteration clears the new
                                                            ' unit's remote key and count.
                                                            flg_rc_decision = False '2007.08.20 V5.4.0.0 6台おきに判定しなおす
                                                        End If
                                                        If flg_rc_decision = True Then
                                                            '2007.08.20 V5.4.0.0 グループ内でメインを持つ室内機があった場合
                                                            '2007.08.20 V5.4.0.0 自律機は制御欄は作成しない
                                                            iu.RemoteControllerKey = RemoteControllerKeys.None
                                                            iu.RemoteControllerCount = 0
                                                        Else
                                                            If Not i.MainRemoteController Is Nothing Then
                                                                '2013.02.27 変更(改)
                                                                'RCの場合納まっている制御グループを取得
                                                                switch_grid_remocon_key = i.RemoteControllerKey
                                                                flg_rc_decision = True
                                                            Else
                                                                ' A block head without a main controller, other than
                                                                ' the very first block, gives the new unit the
                                                                ' remote key remembered from the last
                                                                ' controller-holding unit. That key stays None if no
                                                                ' such unit has been met yet.
                                                                If cnt_grid > 0 And first_push Then
                                                                    '自律機で先頭であれば
                                                                    iu.RemoteControllerKey = switch_grid_remocon_key
                                                                    flg_rc_decision = True
                                                                End If
                                                            End If
                                                        End If
                                                        cnt_grid += 1
                                                    Next i
                                                    iu.ControlWiringGroupKey = switch_grid_newsign_number
                                                End If
                                            End If
                                        End If
                                        ' The order is the count after adding, so a fourth indoor
                                        ' unit gets Order 4.
                                        Dim max_indoor As Integer
                                        iu.Order = _activeSystem.IndoorUnits.Count
                                        img_shape.Tag = iu
                                        iu.Shape = DirectCast(img_shape, SdoImageShape)

                                        ' The indoor limit is the typical outdoor unit's
                                        ' MaxIndoorUnits, or Integer.MaxValue when that unit has
                                        ' no model. A SetOutdoorUnit overrides both. For example,
                                        ' with a limit of 16, adding the sixteenth unit stops the
                                        ' chain.
                                        If _activeSystem.OutdoorUnits.Typical.Master IsNot Nothing Then
                                            max_indoor = _activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnits
                                        Else
                                            max_indoor = Integer.MaxValue
                                        End If
                                        If _activeSystem.SetOutdoorUnit IsNot Nothing Then
                                            max_indoor = _activeSystem.SetOutdoorUnit.MaxIndoorUnits
                                        End If
                                        If _activeSystem.IndoorUnits.Count >= max_indoor Then
                                            '2006.03.22 室内機上限セットに達したら配置を終了する
                                            _shapeAddChainStopFlg = True
                                        End If
                                        ' This runs after the shape and unit are linked, so the
                                        ' refresh sees the final tag and shape.
                                        RefreshIndoorUnitFunctionPoints(iu) '2007.04.12 add

                                    Case Else
                                End Select

                            ' tag.Item must itself be a ShapeTagItem; its Item becomes the master
                            ' only when it is a FixedHeaderJoint. The chain stops after each
                            ' header, so one header is placed per action.
                            Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                                Dim hj As HeaderJoint = _activeSystem.HeaderJoints.Add
                                hj.Floor = _activeSystem.ActiveFloor
                                Dim sub_tag As ShapeTagItem = DirectCast(tag.Item, PpgGlobalModule.ShapeTagItem)
                                If TypeOf sub_tag.Item Is FixedHeaderJoint Then
                                    hj.Master = DirectCast(sub_tag.Item, Global.Lorvolin.FixedDataObjects.FixedHeaderJoint)
                                End If

                                hj.Shape = shape
                                shape.Tag = hj

                                shape.Refresh()
                                _shapeAddChainStopFlg = True

                            ' The valve must land on a refrigerant polyline found at its pin. If
                            ' none is found, the shape is refused after a message, without Exit
                            ' Sub, so later shapes in the list are still processed.
                            Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                                Dim pnt As New Belnedex.DrawingObjects.SdoPoint(shape.Pin.X, shape.Pin.Y)
                                Dim conect_siran_line As Belnedex.DrawingObjects.SdoShape = SearchSdoShapeEx(_sdoActivePage, pnt, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Belnedex.DrawingObjects.SdoShapeTypes.ポリライン, Nothing)
                                If Not conect_siran_line Is Nothing Then
                                    If conect_siran_line.Tag IsNot Nothing AndAlso TypeOf conect_siran_line.Tag Is Tube Then
                                        Dim tube As Tube = DirectCast(conect_siran_line.Tag, Tube)
                                        ' On a Tube, the connection rule runs first. The pin is
                                        ' then moved to the nearest point on the polyline. If the
                                        ' tag is not a Tube, the valve is still created at its
                                        ' original pin.
                                        If CheckConnectionSolenoidValve(tube) = False Then
                                            '電磁弁NG！
                                            'この配管には電磁弁は配置できません。
                                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            e.Cancel = True
                                            Exit Sub
                                        End If
                                        pnt = GetPointNearDistanceLineOnPolyline(pnt, conect_siran_line)
                                        Dim lst As New List(Of IndoorUnit)
                                        _activeSystem.Connection.EnumBottomConnectedIndoorUnits(tube, lst, False, False)
                                        ' The capacity limit only applies when two or more indoor
                                        ' units are connected below the tube.
                                        If lst.Count >= 2 Then
                                            '電磁弁OKの場合でも対向能力と一致しない場合がある
                                            'チェック追加　上記で取得した値と電磁弁群の空き能力を比較、空き能力オーバーの場合は設置不可
                                            Dim bottom_capacity As Double = Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tube, False, Nothing), 2, MidpointRounding.AwayFromZero)
                                            'まず、同じグループ番号の既設の数をピックアップ
                                            Dim capacity As Double = 0
                                            ' Downstream capacity is rounded to two decimals, away
                                            ' from zero. The limit is the largest Capacity among
                                            ' fixed valves in the division's group with Count
                                            ' below 2, or 0 if there are none. For example, group
                                            ' capacities 5.6 and 9.0 give 9.0, so a downstream
                                            ' 10.25 is refused.
                                            Dim sv_groupid As Integer = _activeSystem.OutdoorUnitDivision.SolenoidValveGroupKey
                                            For Each fsv As FixedSolenoidValve In FixedDatas.SolenoidValves
                                                If fsv.GroupID = sv_groupid Then
                                                    If fsv.Count < 2 Then
                                                        If fsv.Capacity > capacity Then
                                                            capacity = fsv.Capacity
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            If bottom_capacity > capacity Then
                                                '警告メッセージ
                                                '電磁弁合計能力オーバーですので、この配管には電磁弁は配置できません。
                                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                e.Cancel = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                    ' The valve object is created only after the checks pass. The
                                    ' shape gets the snapped pin and the object as its tag, so
                                    ' connections can be resolved from the shape.
                                    Dim sv As SolenoidValve = _activeSystem.SolenoidValves.Add
                                    sv.Floor = _activeSystem.ActiveFloor
                                    sv.Shape = shape
                                    shape.Tag = sv '接続情報を設定するためにTagを設定する
                                    shape.Pin = pnt
                                    shape.Refresh()
                                Else
                                    'この配管には電磁弁は配置できません。
                                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    e.Cancel = True
                                End If

                            ' This follows the same steps as the solenoid valve, but uses the
                            ' safety-shutoff kit's connection rule, group key and fixed kit list.
                            ' A missing tube uses message 0, and a failed rule uses message 2.
                            Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット

                                Dim pnt As New Belnedex.DrawingObjects.SdoPoint(shape.Pin.X, shape.Pin.Y)
                                Dim conect_siran_line As Belnedex.DrawingObjects.SdoShape = SearchSdoShapeEx(_sdoActivePage, pnt, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Belnedex.DrawingObjects.SdoShapeTypes.ポリライン, Nothing)

                                If Not conect_siran_line Is Nothing Then
                                    If conect_siran_line.Tag IsNot Nothing AndAlso TypeOf conect_siran_line.Tag Is Tube Then
                                        Dim tube As Tube = DirectCast(conect_siran_line.Tag, Tube)
                                        '2014/1/20 高圧ガス弁キットの配置は高中低圧配管について設計するときに限る
                                        If CheckConnectionSafetyShutOffValveKit(tube, Nothing) = False Then
                                            '安全しゃ断弁キットNG！
                                            'この配管には、安全しゃ断弁キットは配置できません。
                                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 2), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            e.Cancel = True
                                            Exit Sub
                                        End If

                                        ' Both the pin snapping and the capacity test only run
                                        ' when the found polyline carries a Tube.
                                        pnt = GetPointNearDistanceLineOnPolyline(pnt, conect_siran_line)
                                        Dim lst As New List(Of IndoorUnit)
                                        _activeSystem.Connection.EnumBottomConnectedIndoorUnits(tube, lst, False, False)
                                        If lst.Count >= 2 Then
                                            'セットOKの場合でも対向能力と一致しない場合がある
                                            'チェック追加　上記で取得した値と安全弁群の空き能力を比較、空き能力オーバーの場合は設置不可
                                            Dim bottom_capacity As Double = Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tube, False, Nothing), 2, MidpointRounding.AwayFromZero)
                                            '同じグループ番号の既設の数をピックアップ
                                            Dim capacity As Double = 0
                                            ' The limit is the largest kit Capacity in the
                                            ' division's group with Count below 2. For example, a
                                            ' downstream 7.125 rounds to 7.13 and is refused
                                            ' against a limit of 7.1.
                                            Dim ssvk_groupid As Integer = _activeSystem.OutdoorUnitDivision.SafetyShutoffValveKitGroupKey
                                            For Each fssvk As FixedSafetyShutoffValveKit In FixedDatas.SafetyShutoffValveKits
                                                If fssvk.GroupID = ssvk_groupid Then
                                                    If fssvk.Count < 2 Then
                                                        If fssvk.Capacity > capacity Then
                                                            capacity = fssvk.Capacity
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            If bottom_capacity > capacity Then
                                                '警告メッセージ
                                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                e.Cancel = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If

                                    ' The kit is added only after the checks pass, and takes the
                                    ' active floor.
                                    Dim ssvk As SafetyShutoffValveKit = _activeSystem.SafetyShutoffValveKits.Add
                                    ssvk.Floor = _activeSystem.ActiveFloor
                                    ssvk.Shape = shape
                                    shape.Tag = ssvk '接続情報を設定するためにTagを設定する

                                    shape.Pin = pnt
                                    shape.Refresh()
                                Else
                                    '安全しゃ断弁キットNG！
                                    'この配管には、安全しゃ断弁キットは配置できません。
                                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 0), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    e.Cancel = True
                                End If

                            ' Compound valves need no tube under them. The chain stops after one,
                            ' so one is placed per action.
                            Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                                Dim csv As CompoundSolenoidValve = _activeSystem.CompoundSolenoidValves.Add
                                csv.Floor = _activeSystem.ActiveFloor
                                csv.Shape = shape
                                shape.Tag = csv

                                shape.Refresh()
                                _shapeAddChainStopFlg = True

                            ' Without HRBox support, no object is created. The shape keeps its
                            ' ShapeTagItem tag, and e.Cancel is not set.
                            Case PpgGlobalModule.ObjectTypeKeys.HRBox
                                If _root.HRBoxSupported Then
                                    Dim box As HRBox = _activeSystem.HRBoxes.Add
                                    box.Floor = _activeSystem.ActiveFloor
                                    ' The master is set only when tag.Item is a ShapeTagItem
                                    ' holding a FixedHRBox. Otherwise the box is added without
                                    ' one.
                                    If tag.Item IsNot Nothing Then
                                        If TypeOf tag.Item Is ShapeTagItem Then
                                            Dim tag_for_subitem As ShapeTagItem = DirectCast(tag.Item, ShapeTagItem)
                                            If TypeOf tag_for_subitem.Item Is FixedHRBox Then
                                                box.Master = DirectCast(tag_for_subitem.Item, FixedHRBox)
                                            End If
                                        End If

                                    End If

                                    box.Shape = shape
                                    shape.Tag = box

                                    shape.Refresh()
                                    _shapeAddChainStopFlg = True
                                End If

                            ' The master comes from the nested ShapeTagItem. Direction follows the
                            ' image key, and an unlisted key leaves Direction unchanged.
                            Case PpgGlobalModule.ObjectTypeKeys.トリプル
                                Dim brunch As TripleBranch = _activeSystem.TripleBranches.Add
                                brunch.Floor = _activeSystem.ActiveFloor
                                Dim t_tag As ShapeTagItem = DirectCast(tag.Item, PpgGlobalModule.ShapeTagItem)

                                If TypeOf t_tag.Item Is FixedBranch Then
                                    brunch.Master = DirectCast(t_tag.Item, Global.Lorvolin.FixedDataObjects.FixedBranch)
                                End If

                                Select Case tag.ImageKey
                                    Case "triple_left"
                                        brunch.Direction = BranchDirectionKeys.Left
                                    Case "triple_top"
                                        brunch.Direction = BranchDirectionKeys.Top
                                    Case "triple_right"
                                        brunch.Direction = BranchDirectionKeys.Right
                                    Case "triple_bottom"
                                        brunch.Direction = BranchDirectionKeys.Bottom
                                End Select
                                brunch.Shape = shape
                                shape.Tag = brunch

                                shape.Refresh()
                                _shapeAddChainStopFlg = True

                            ' A reducer needs a refrigerant polyline under its pin, or the shape
                            ' is refused after a message. Unlike valves, the pin is not moved onto
                            ' the line.
                            Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                                Dim pnt As SdoPoint = shape.Pin
                                Dim conect_siran_line As Belnedex.DrawingObjects.SdoShape = SearchSdoShapeEx(_sdoActivePage, pnt, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Belnedex.DrawingObjects.SdoShapeTypes.ポリライン, Nothing)
                                If Not conect_siran_line Is Nothing Then
                                    Dim br As Reducer = _activeSystem.Reducers.Add
                                    br.Floor = _activeSystem.ActiveFloor
                                    br.Shape = shape
                                    shape.Tag = br
                                    shape.Pin = pnt
                                    shape.Refresh()
                                    _shapeAddChainStopFlg = True
                                Else
                                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_レデューサー, TestResourceOffsetKeys.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    e.Cancel = True
                                End If

                            Case Else
                        End Select
                    Else

                        ' This imports an existing outdoor unit. A source object with no floor is
                        ' refused, which also stops the chain and clears the action mode.
                        If TypeOf shape.Tag Is OutdoorUnit Then
                            Dim tmp_ou As OutdoorUnit = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.OutdoorUnit)
                            If tmp_ou.Floor Is Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 84), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True
                                _shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If

                            ' If the source key is already used in this system, the unit gets a
                            ' fresh key. Otherwise the source key is kept.
                            Dim ou As OutdoorUnit = Nothing
                            If _activeSystem.OutdoorUnits.Contains(tmp_ou.Key) Then
                                ou = _activeSystem.OutdoorUnits.Add()
                            Else
                                ou = _activeSystem.OutdoorUnits.Add(tmp_ou.Key)
                            End If
                            ' The master data is re-resolved from FixedDatas by key before the
                            ' usability test, the same way as in the validation pass.
                            If Not tmp_ou.Master Is Nothing Then
                                tmp_ou.Master = FixedDatas.OutdoorUnits(tmp_ou.Master.Key)
                                tmp_ou.MasterDivision = tmp_ou.Master.Division
                            ElseIf Not tmp_ou.MasterDivision Is Nothing Then
                                tmp_ou.MasterDivision = FixedDatas.OutdoorUnitDivisions(tmp_ou.MasterDivision.Key)
                            End If
                            ' The count includes the unit just added, so 1 means no other outdoor
                            ' unit existed. Only then are indoor units swapped to replacement
                            ' models for the new division. Units with no replacement keep their
                            ' model.
                            If Not tmp_ou.MasterDivision.Usable(_activeSystem) Then
                                If _activeSystem.OutdoorUnits.Count = 1 Then
                                    For Each current_iu As IndoorUnit In _activeSystem.IndoorUnits
                                        Dim fiu As FixedIndoorUnit = IndoorUnitChangeCheck(tmp_ou.MasterDivision.Key, current_iu.Master.ModelName)
                                        If Not fiu Is Nothing Then
                                            current_iu.Master = Global.Lorvolin.FixedDataObjects.FixedDatas.IndoorUnits(fiu.Key)
                                            current_iu.MasterDivision = Lorvolin.FixedDataObjects.FixedDatas.IndoorUnitDivisons.Item(fiu.DivisionKey)
                                        End If
                                    Next
                                End If
                            End If

                            ' The shape is assigned before Import copies the source data.
                            ou.Shape = DirectCast(shape, Belnedex.DrawingObjects.SdoImageShape)
                            ou.Import(tmp_ou, False)
                            ' On paste with a non-empty number, the number is incremented until no
                            ' outdoor unit in the system has it. Each increment restarts the scan.
                            ' For example, if the first two candidates are taken, the third is
                            ' used. The result is written back to the source object too.
                            If e.ActionType = ShapeEventActionTypes.Paste AndAlso ou.DrawingNumber <> "" Then
                                Dim new_num As String = Lorvolin.Utilitys.TextTools.NumberIncrement(ou.DrawingNumber)
                                Dim duplicate As Boolean = False
                                Do
                                    duplicate = False
                                    For Each i As OutdoorUnit In _activeSystem.OutdoorUnits
                                        If i.DrawingNumber = new_num Then
                                            new_num = Lorvolin.Utilitys.TextTools.NumberIncrement(new_num)
                                            duplicate = True
                                            Exit For
                                        End If
                                    Next
                                Loop While duplicate
                                ou.DrawingNumber = new_num
                                tmp_ou.DrawingNumber = ou.DrawingNumber
                            End If

                            ' The floor is set after Import, so the active floor is what the unit
                            ' ends with.
                            ou.Floor = _activeSystem.ActiveFloor
                            ' In overseas mode the imported unit is renumbered by the collection
                            ' count, in the same way as a newly placed unit.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                ou.UnitNumber = _activeSystem.OutdoorUnits.Count
                            End If
                            shape.Tag = ou

                        ElseIf TypeOf shape.Tag Is IndoorUnit Then
                            ' This imports an existing indoor unit. It follows the same no-floor
                            ' refusal and key reuse as outdoor units.
                            Dim tmp_iu As IndoorUnit = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.IndoorUnit)
                            If tmp_iu.Floor Is Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 84), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True
                                _shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If

                            Dim iu As IndoorUnit = Nothing
                            If _activeSystem.IndoorUnits.Contains(tmp_iu.Key) Then
                                iu = _activeSystem.IndoorUnits.Add()
                            Else
                                iu = _activeSystem.IndoorUnits.Add(tmp_iu.Key)
                            End If

                            ' Master and Division are re-resolved. The image is reloaded from a
                            ' DXF file, by the model's CAD image name or, with no model, by the
                            ' division image key, on the shape's layer.
                            If Not tmp_iu.Master Is Nothing Then
                                tmp_iu.Master = FixedDatas.IndoorUnits(tmp_iu.Master.Key)
                            End If
                            If tmp_iu.Master IsNot Nothing Then
                                tmp_iu.MasterDivision = tmp_iu.Master.Division
                            End If

                            If Not tmp_iu.Master Is Nothing Then
                                DirectCast(shape, SdoImageShape).Image = iu.GetImageFromDxfFile(tmp_iu.Master.CadImageName, shape.Layer)
                            ElseIf Not tmp_iu.MasterDivision Is Nothing Then
                                DirectCast(shape, SdoImageShape).Image = tmp_iu.GetImageFromDxfFile(tmp_iu.MasterDivision.ImageKey, shape.Layer)
                            End If

                            iu.Shape = DirectCast(shape, SdoImageShape)
                            iu.Import(tmp_iu, False)
                            ' The drawing number follows the same paste renumbering as outdoor
                            ' units, checked against indoor units only.
                            If e.ActionType = ShapeEventActionTypes.Paste AndAlso iu.DrawingNumber <> "" Then
                                Dim new_num As String = Lorvolin.Utilitys.TextTools.NumberIncrement(iu.DrawingNumber)
                                Dim duplicate As Boolean = False
                                Do
                                    duplicate = False
                                    For Each i As IndoorUnit In _activeSystem.IndoorUnits
                                        If i.DrawingNumber = new_num Then
                                            new_num = Lorvolin.Utilitys.TextTools.NumberIncrement(new_num)
                                            duplicate = True
                                            Exit For
                                        End If
                                    Next
                                Loop While duplicate
                                iu.DrawingNumber = new_num
                                tmp_iu.DrawingNumber = iu.DrawingNumber
                            End If
                            iu.Floor = _activeSystem.ActiveFloor

                            ' The swap uses the system's fixed division, or else the first outdoor
                            ' division that the first indoor unit allows with a replacement. The
                            ' new unit is already in the collection, so when it is the only one,
                            ' ItemAt(0) is the unit itself.
                            If Not tmp_iu.MasterDivision.Usable(_activeSystem) Then
                                If _activeSystem.OutdoorUnitDivisionID > 0 Then
                                    Dim fiu As FixedIndoorUnit = IndoorUnitChangeCheck(_activeSystem.OutdoorUnitDivisionID, iu.Master.ModelName)
                                    If Not fiu Is Nothing Then
                                        iu.Master = FixedDatas.IndoorUnits(fiu.Key)
                                        iu.MasterDivision = FixedDatas.IndoorUnitDivisons.Item(fiu.DivisionKey)
                                    End If
                                ElseIf _activeSystem.IndoorUnits.Count > 0 Then
                                    Dim current_iu As IndoorUnit = _activeSystem.IndoorUnits.ItemAt(0)
                                    For Each odu_key As Integer In current_iu.MasterDivision.OutdoorUnitDivisions.Keys
                                        Dim fiu As FixedIndoorUnit = IndoorUnitChangeCheck(odu_key, iu.Master.ModelName)
                                        If Not fiu Is Nothing Then
                                            iu.Master = FixedDatas.IndoorUnits(fiu.Key)
                                            iu.MasterDivision = FixedDatas.IndoorUnitDivisons.Item(fiu.DivisionKey)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            ' Order is reassigned only on paste, to the count after adding. Other
                            ' actions keep the imported order.
                            If e.ActionType = ShapeEventActionTypes.Paste Then
                                iu.Order = _activeSystem.IndoorUnits.Count
                            End If
                            shape.Tag = iu

                        ElseIf TypeOf shape.Tag Is IceThermalStorageUnit Then
                            ' Ice storage units also need a source floor. Their Master is read by
                            ' key without a Nothing test, so it must be set. The image comes from
                            ' the master's image key.
                            Dim tmp_itsu As IceThermalStorageUnit = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.IceThermalStorageUnit)
                            If tmp_itsu.Floor Is Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 84), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True

                                _shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If

                            tmp_itsu.Master = FixedDatas.IceThermalStorageUnits(tmp_itsu.Master.Key)
                            If Not tmp_itsu.Master Is Nothing Then
                                DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage(tmp_itsu.Master.ImageKey)
                            End If
                            Dim itsu As IceThermalStorageUnit = _activeSystem.IceThermalStorageUnits.Add
                            itsu.Shape = shape
                            itsu.Import(tmp_itsu, False)
                            itsu.Floor = _activeSystem.ActiveFloor
                            shape.Tag = itsu

                        ElseIf TypeOf shape.Tag Is HeaderJoint Then
                            ' The header image is fixed. The master is looked up by key, so the
                            ' source must carry a Master.
                            DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("header_single")
                            Dim tmp_hj As HeaderJoint = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.HeaderJoint)
                            tmp_hj.Master = FixedDatas.HeaderJoints(tmp_hj.Master.Key)
                            Dim hj As HeaderJoint = _activeSystem.HeaderJoints.Add
                            hj.Shape = shape
                            hj.Import(tmp_hj)
                            hj.Floor = _activeSystem.ActiveFloor
                            shape.Tag = hj

                        ElseIf TypeOf shape.Tag Is HRBox Then
                            ' The HRBox image follows the port count. Counts other than 4, 6 or 8
                            ' keep the shape's current image.
                            Dim tmp_box As HRBox = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.HRBox)
                            tmp_box.Master = FixedDatas.HRBoxes(tmp_box.Master.Key)
                            Select Case tmp_box.Master.IndoorUnits
                                Case 4
                                    DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("hrbox_4port")
                                Case 6
                                    DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("hrbox_6port")
                                Case 8
                                    DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("hrbox_8port")
                            End Select

                            Dim pnt As SdoPoint = shape.Pin '2005/12/19 Pin を調整する
                            ' The pin is rounded to the nearest multiple of 10, with Math.Round's
                            ' default half-to-even rule. For example, 123.4 becomes 120, 125
                            ' becomes 120, and 135 becomes 140.
                            pnt = New SdoPoint(Math.Round((pnt.X) / 10) * 10, Math.Round((pnt.Y) / 10) * 10)
                            shape.Pin = pnt

                            Dim box As HRBox = _activeSystem.HRBoxes.Add
                            box.Shape = shape
                            box.Import(tmp_box)
                            box.Floor = _activeSystem.ActiveFloor
                            shape.Tag = box

                        ElseIf TypeOf shape.Tag Is SolenoidValve Then
                            ' The pin is snapped before the floor check, so a refused valve has
                            ' already had its pin moved.
                            DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("solenoid_valve")

                            Dim pnt As SdoPoint = shape.Pin '2005/12/19 Pin を調整する
                            pnt = New SdoPoint(Math.Round((pnt.X) / 10) * 10, Math.Round((pnt.Y) / 10) * 10)
                            shape.Pin = pnt

                            Dim tmp_sv As SolenoidValve = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.SolenoidValve)
                            If tmp_sv.Floor Is Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 84), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True
                                _shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If
                            ' The master is re-resolved only when present. A valve without one is
                            ' imported without a master.
                            If Not tmp_sv.Master Is Nothing Then
                                tmp_sv.Master = FixedDatas.SolenoidValves(tmp_sv.Master.Key)
                            End If
                            Dim sv As SolenoidValve = _activeSystem.SolenoidValves.Add
                            sv.Shape = shape
                            sv.Import(tmp_sv)
                            sv.Floor = _activeSystem.ActiveFloor
                            shape.Tag = sv  '接続情報を設定するためにTagを設定する

                        ElseIf TypeOf shape.Tag Is CompoundSolenoidValve Then
                            ' Compound valves have no floor check; the source floor is replaced by
                            ' the active floor after import.
                            DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("compound_solenoid_valve")

                            Dim pnt As SdoPoint = shape.Pin   '2005/12/19 Pin を調整する
                            pnt = New SdoPoint(Math.Round((pnt.X) / 10) * 10, Math.Round((pnt.Y) / 10) * 10)
                            shape.Pin = pnt

                            Dim tmp_csv As CompoundSolenoidValve = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.CompoundSolenoidValve)
                            If Not tmp_csv.Master Is Nothing Then
                                tmp_csv.Master = FixedDatas.CompoundSolenoidValves(tmp_csv.Master.Key)
                            End If
                            Dim csv As CompoundSolenoidValve = _activeSystem.CompoundSolenoidValves.Add
                            csv.Shape = shape
                            csv.Import(tmp_csv)
                            csv.Floor = _activeSystem.ActiveFloor
                            shape.Tag = csv

                        ElseIf TypeOf shape.Tag Is SafetyShutoffValveKit Then '2012/04/23 追加

                            ' This follows the same steps as the solenoid valve: image, pin snap,
                            ' floor check, master re-resolve, then import.
                            DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit")

                            Dim pnt As SdoPoint = shape.Pin   '2005/12/19 Pin を調整する
                            pnt = New SdoPoint(Math.Round((pnt.X) / 10) * 10, Math.Round((pnt.Y) / 10) * 10)
                            shape.Pin = pnt

                            Dim tmp_sssvk As SafetyShutoffValveKit = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.SafetyShutoffValveKit)
                            If tmp_sssvk.Floor Is Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 84), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True
                                _shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If

                            If Not tmp_sssvk.Master Is Nothing Then
                                tmp_sssvk.Master = FixedDatas.SafetyShutoffValveKits(tmp_sssvk.Master.Key)
                            End If
                            Dim sssvk As SafetyShutoffValveKit = _activeSystem.SafetyShutoffValveKits.Add
                            sssvk.Shape = shape
                            sssvk.Import(tmp_sssvk)
                            sssvk.Floor = _activeSystem.ActiveFloor
                            shape.Tag = sssvk

                        ElseIf TypeOf shape.Tag Is TripleBranch Then
                            ' The image key comes from the source branch, so the direction it
                            ' holds is kept.
                            Dim tmp_triple As TripleBranch = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.TripleBranch)
                            DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage(tmp_triple.GetImageKey)

                            Dim pnt As SdoPoint = shape.Pin   '2005/12/19 Pin を調整する
                            pnt = New SdoPoint(Math.Round((pnt.X) / 10) * 10, Math.Round((pnt.Y) / 10) * 10)
                            shape.Pin = pnt


                            If Not tmp_triple.Master Is Nothing Then
                                tmp_triple.Master = Global.Lorvolin.FixedDataObjects.FixedDatas.Branches(tmp_triple.Master.Key)
                            End If
                            Dim triple As TripleBranch = _activeSystem.TripleBranches.Add
                            triple.Shape = shape
                            triple.Import(tmp_triple)
                            triple.Floor = _activeSystem.ActiveFloor
                            shape.Tag = triple

                        ElseIf TypeOf shape.Tag Is Reducer Then
                            ' The source reducer's size-up data is carried through Import. The
                            ' floor is then set to the active floor.
                            Dim tmp_br As Reducer = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.Reducer)
                            DirectCast(shape, SdoImageShape).Image = _root.ImageManager.GetImage(tmp_br.GetImageKey)

                            Dim pnt As SdoPoint = shape.Pin   '2005/12/19 Pin を調整する
                            pnt = New SdoPoint(Math.Round((pnt.X) / 10) * 10, Math.Round((pnt.Y) / 10) * 10)
                            shape.Pin = pnt


                            Dim br As Reducer = _activeSystem.Reducers.Add
                            br.Floor = _activeSystem.ActiveFloor
                            br.Shape = shape
                            br.Import(tmp_br)  '2020/07/22 ポイントサイズアップ情報を反映させるためImport関数を呼び出す
                            br.Floor = _activeSystem.ActiveFloor
                            shape.Tag = br

                            ' When the first inlet is a Tube sized up by delta-L or main-50, the
                            ' reducer records that state and the inlet length. If the outlet is a
                            ' tube, it records the outlet length and is stored in the matching
                            ' undo field. The page undo buffers are then cleared.
                            If tmp_br.InItems.Count > 0 Then
                                If TypeOf tmp_br.InItems(0) Is Tube Then
                                    Dim tmptube As Tube = tmp_br.InItems(0)
                                    '2020/02/19 ΔLによるサイズアップ時情報の残留
                                    If tmptube.SizeUpedByDeltaL Then
                                        br.IsDeltaLSizeUpped = True
                                        br.UndoBufLength_IN = tmptube.Length
                                        If tmp_br.OutItems.Count > 0 Then
                                            If TypeOf tmp_br.OutItems(0) Is Tube Then
                                                br.UndoBufLength_OUT = DirectCast(tmp_br.OutItems(0), Tube).Length
                                                _forDeltaLUndoReducer = br
                                            End If
                                        End If
                                        _sdoActivePage.UndoBuffers.Clear()
                                    End If
                                    '2020/07/22
                                    If tmptube.SizeUpedByMain50 Then
                                        br.IsMain50SizeUpped = True
                                        br.UndoBufLength_IN = tmptube.Length
                                        If tmp_br.OutItems.Count > 0 Then
                                            If TypeOf tmp_br.OutItems(0) Is Tube Then
                                                br.UndoBufLength_OUT = DirectCast(tmp_br.OutItems(0), Tube).Length
                                                _forMainUndoReducer = br
                                            End If
                                        End If
                                        _sdoActivePage.UndoBuffers.Clear()
                                    End If
                                End If
                            End If


                        End If
                    End If
                    ' The image shape is redrawn after both the create and the import branches.
                    img_shape.Refresh()

                    '__________________________________________________________________________________________

                Case SdoShapeTypes.テキスト
                    ' When a user edits a Normal comment owned by a tube, the text shape is
                    ' removed from the page and no comment object is made.
                    Dim del_flg As Boolean = False
                    '--------------------------------------------------
                    'アクションタイプがUserが修正した場合
                    '--------------------------------------------------
                    If e.ActionType = ShapeEventActionTypes.Change _
                    AndAlso TypeOf shape.Tag Is Comment Then
                        Dim tanka_comment As Comment = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.Comment)
                        If tanka_comment.Status = CommentStatusKeys.Normal Then
                            If TypeOf tanka_comment.OwnerObject Is Tube Then
                                _sdoActivePage.Shapes.Remove(shape, True)
                                del_flg = True
                            End If
                        End If
                    End If

                    If del_flg = False Then
                        ' A new comment is always added. Its status and owner are copied from a
                        ' previous comment tag; otherwise it is Normal with no owner. The font
                        ' height comes from the run arguments.
                        Dim tmp_cmt As Comment = _activeSystem.Comments.Add
                        tmp_cmt.Floor = _activeSystem.ActiveFloor

                        Dim old_cmt As Comment
                        If TypeOf shape.Tag Is Comment Then
                            old_cmt = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.Comment)
                            tmp_cmt.Status = old_cmt.Status
                            If Not old_cmt.OwnerObject Is Nothing Then
                                tmp_cmt.OwnerObject = old_cmt.OwnerObject
                            Else
                                tmp_cmt.OwnerObject = Nothing
                            End If
                        Else
                            tmp_cmt.Status = CommentStatusKeys.[Normal]
                            tmp_cmt.OwnerObject = Nothing
                        End If
                        tmp_cmt.Shape = DirectCast(shape, Belnedex.DrawingObjects.SdoTextShape)
                        tmp_cmt.Shape.TextFontHeight = CShort(_root.RootRunArgs.Drawing_InformationTextBaseHeight)
                        shape.Tag = tmp_cmt
                        'コメント種類毎の配置レイヤ調整

                        Select Case _inputMode
                            ' The layer follows the input mode. Other modes keep the shape's
                            ' current layer.
                            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                                shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.FreeText_RefrigerantTubing
                            Case InputModeTypes.操作配線
                                shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.FreeText_ControlWiring
                            Case InputModeTypes.電源配線
                                shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.FreeText_PowerSupplyWiring
                        End Select

                        ' Typed input opens the free-text editor. If the editor is declined or the
                        ' text is left empty, the shape is cancelled. Otherwise the shape is
                        ' brought to the front, as it is for every non-input action.
                        If e.ActionType = ShapeEventActionTypes.Input Then
                            If EditFreeText(shape.Pin, DirectCast(shape, SdoTextShape)) = True Then
                                If DirectCast(shape, SdoTextShape).Text.Length = 0 Then
                                    e.Cancel = True
                                Else
                                    shape.ZOrder(0)
                                End If
                            Else
                                e.Cancel = True
                            End If
                        Else
                            shape.ZOrder(0)
                        End If
                    End If
                ' Only open polylines are handled. A closed one passes through without a tube.
                Case SdoShapeTypes.直角ポリライン, SdoShapeTypes.ポリライン
                    If shape.Closed = False Then
                        InitializeSpgSdoPolylineShape(shape, InputModeTypes.None, 0)
                        Select Case _inputMode
                            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                                ' With HRBox support, the tube is built without a floor. If
                                ' HRBoxConnectingCheck returns True, the tube is removed from the
                                ' system and the shape is cancelled. Without support, the tube
                                ' goes on the active floor and up-down links are refreshed.
                                If _root.HRBoxSupported Then
                                    Dim t As Tube = AddTubeByShape(shape, Nothing)
                                    If HRBoxConnectingCheck(t) Then
                                        If _activeSystem.Tubes.Contains(t.Key) Then
                                            _activeSystem.Tubes.Remove(t)
                                        End If
                                        e.Cancel = True
                                    End If
                                Else
                                    AddTubeByShape(shape, _activeSystem.ActiveFloor()) '2006.03.04 shapeに格納するフロアは移動先のフロアで
                                    _activeSystem.RefreshConnectedUpDown()
                                    _sdoActivePage.Draw()
                                End If
                        End Select

                        ' On paste or change, the tag must already be a Tube, which holds in the
                        ' refrigerant modes above. All size texts are cleared and the reset flag
                        ' is raised.
                        If e.ActionType = ShapeEventActionTypes.Paste OrElse e.ActionType = ShapeEventActionTypes.Change Then
                            Dim tube As Tube = DirectCast(shape.Tag, Global.Lorvolin.DocumentObjects.Tube)

                            tube.SizeText = Nothing
                            tube.GazSizeText = Nothing
                            tube.LiquidSizeText = Nothing
                            tube.DischargeText = Nothing
                            tube.SizeTextResetFlg = True

                        End If
                    End If

                ' Group shapes cover two cases. A start from the command palette, with an
                ' ObjectTypeKeys tag, places a riser or an up-down. A paste or change handles an
                ' existing up-down or riser.
                Case SdoShapeTypes.グループ
                    Dim shp As SdoShape = shape '2006.01.13LineからGroupへ

                    '__________________________________________________________________________________________
                    Dim shape_key As PpgGlobalModule.ObjectTypeKeys
                    '2012/02/06 コマンドパレットからの呼び出し対応
                    If e.Argument IsNot Nothing AndAlso e.Argument.ToString = "StartUserShapeMode" Then
                        If TypeOf shape.Tag Is ObjectTypeKeys Then
                            shape_key = DirectCast(shape.Tag, ObjectTypeKeys)
                            Dim mpnt As SdoPoint = shape.Pin
                            Select Case shape_key
                                Case ObjectTypeKeys.ライザー
                                    ' A riser pair needs at least two floors. The base name is
                                    ' filled from the owner collection the first time, then
                                    ' offered in the dialog.
                                    Dim msg As String = _root.TextManager.GetText(TextResourceKeys.全般, 26)
                                    'ライザーを追加する場合、２フロア以上なければならない
                                    If _activeSystem.FloorList.Count <= 1 Then
                                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        e.Cancel = True
                                        Exit Sub
                                    Else
                                        _sdoActivePage.Draw()
                                        Dim risers_dlg As New RiserPropertyDialog(_root, Nothing, Nothing)
                                        If _activeSystem.RiserBaseName = "" Then
                                            _activeSystem.RiserBaseName = _activeSystem.OwnerCollection.GetBaseRiserName(_activeSystem)
                                        End If
                                        risers_dlg.RiserName = _activeSystem.RiserBaseName
                                        If risers_dlg.ShowDialog() = DialogResult.OK Then
                                            If risers_dlg.CheckedFloor IsNot Nothing Then
                                                ' If the pair position check fails, nothing is
                                                ' created. Otherwise one riser goes on the active
                                                ' floor, with the dialog height only when it was
                                                ' entered directly, and one on the chosen floor at
                                                ' height 0. Each refers to the other.
                                                If Not PairRiserShapePositionCheck(mpnt, risers_dlg.CheckedFloor) Then
                                                    e.Cancel = True
                                                    Exit Sub
                                                End If
                                                Dim tmprisers As Riser = _activeSystem.Risers.Add
                                                tmprisers.RiserName = risers_dlg.RiserName
                                                tmprisers.Floor = _activeSystem.ActiveFloor
                                                If risers_dlg.AboveHeightDirectInput Then
                                                    tmprisers.HeightAboveFloor = risers_dlg.AbobeFloor
                                                Else
                                                    tmprisers.HeightAboveFloor = 0
                                                End If

                                                Dim flng As Lorvolin.DocumentObjects.Floor = risers_dlg.CheckedFloor
                                                Dim riser1 As Riser = _activeSystem.Risers.Add
                                                riser1.RiserName = risers_dlg.RiserName
                                                riser1.Floor = flng
                                                riser1.HeightAboveFloor = 0
                                                riser1.Shape = CreateSimbolShapes(riser1.Floor.Page, ObjectTypeKeys.ライザー, mpnt, 0, PpgGlobalModule.ReservedLayerKeys.Accessories)
                                                riser1.Shape.Tag = riser1
                                                riser1.ConnectedRiser = tmprisers
                                                tmprisers.Shape = CreateSimbolShapes(_sdoActivePage, ObjectTypeKeys.ライザー, mpnt, 0, PpgGlobalModule.ReservedLayerKeys.Accessories)
                                                tmprisers.Shape.Tag = tmprisers
                                                tmprisers.ConnectedRiser = riser1

                                                '2階以上離れていれば、間の階にもライザーを置く
                                                Dim idxfrom As Integer, idxto As Integer
                                                ' Floors strictly between the two are found by their
                                                ' enumeration position in FloorList.Values, so that
                                                ' order must match the assigned-floor index. For
                                                ' example, indices 1 and 4 give risers on positions
                                                ' 2 and 3, linked to the active-floor riser.
                                                idxfrom = _activeSystem.GetFloorIndexFromAsignedFloors(tmprisers.Floor)
                                                idxto = _activeSystem.GetFloorIndexFromAsignedFloors(riser1.Floor)
                                                If Math.Abs(idxfrom - idxto) > 1 Then
                                                    Dim floor_index As Integer = 0
                                                    For Each flr As Lorvolin.DocumentObjects.Floor In _activeSystem.FloorList.Values
                                                        If floor_index > Math.Min(idxfrom, idxto) AndAlso floor_index < Math.Max(idxfrom, idxto) Then
                                                            Dim risers As Riser = _activeSystem.Risers.Add
                                                            risers.RiserName = risers_dlg.RiserName
                                                            risers.Floor = flr
                                                            risers.Shape = CreateSimbolShapes(risers.Floor.Page, ObjectTypeKeys.ライザー, mpnt, 2, PpgGlobalModule.ReservedLayerKeys.Accessories)
                                                            risers.Shape.Tag = risers
                                                            risers.ConnectedRiser = tmprisers
                                                        End If
                                                        floor_index += 1
                                                    Next
                                                End If
                                                ' After creation, riser states, heights and the
                                                ' information layer are refreshed, and the undo
                                                ' buffer is reset.
                                                _activeSystem.Risers.RefreshRiserStates()
                                                _activeSystem.RefreshHeightAboveFloor()
                                                _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
                                                _activeSystem.ResetUndoBuffer()
                                            End If
                                        End If

                                        ' The palette shape is cancelled whatever the dialog
                                        ' result, because the real riser symbols are created
                                        ' separately through CreateSimbolShapes.
                                        e.Cancel = True
                                        _sdoActivePage.Draw()
                                        SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                                    End If

                                ' An up-down is refused if one already sits at the point. The
                                ' search skips the shape being placed.
                                Case ObjectTypeKeys.立上り立下がり
                                    '冷媒配管くくりの場合、shape はユーザシェイプの左上Pin点であることに注意
                                    '既に立上り立下がりが配置されていないか検索する
                                    Dim shp_org As SdoShape = SearchSdoShapeEx(_sdoActivePage, mpnt, PpgGlobalModule.ReservedLayerKeys.Accessories, CType(12, SdoShapeTypes), shape)
                                    If Not shp_org Is Nothing Then
                                        If TypeOf shp_org.TopMost.Tag Is UpDown Then
                                            Dim msg As String = _root.TextManager.GetText(TextResourceKeys.全般, 24)
                                            MessageBox.Show(DirectCast(_root.MainWindow, IWin32Window), msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            e.Cancel = True
                                            Exit Sub
                                        End If
                                    End If

                                    ' A red circle of radius 150 on the interface layer marks the
                                    ' spot while the dialog is open. It is removed again further
                                    ' down.
                                    Dim cc As SdoCircleShape = _sdoActivePage.Shapes.AddCircle(mpnt, 150.0#, PpgGlobalModule.ReservedLayerKeys.UserInterface)
                                    cc.LineColor = Color.Red
                                    cc.LineWidth *= 2
                                    cc.Refresh()
                                    _sdoActivePage.Draw()

                                    shp_org = SearchSdoShapeEx(_sdoActivePage, mpnt, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
                                    If Not shp_org Is Nothing Then
                                        Dim org_org As SdoPolylineShape = DirectCast(shp_org, SdoPolylineShape)
                                        ' The point must lie on a tube and not at either end
                                        ' vertex. An end point only shows a message.
                                        If Not org_org.Vertexes.Item(0).Identical(mpnt) AndAlso Not org_org.Vertexes.Item(org_org.Vertexes.Count - 1).Identical(mpnt) Then

                                            Dim dlg As New UpDownPropertyDialog(_root)
                                            dlg.UpDownHeight = 0
                                            ' The up-down is added before RefreshUpDown runs at
                                            ' the snapped point. On success, its symbol is
                                            ' created, using style 1 when it has a type and 0
                                            ' otherwise, and an undo entry is recorded. On failure
                                            ' the object is removed again.
                                            If dlg.ShowDialog = DialogResult.OK Then
                                                Dim tmp_ud As UpDown
                                                tmp_ud = _activeSystem.UpDowns.Add '一度追加すること！
                                                tmp_ud.Floor = _activeSystem.ActiveFloor
                                                tmp_ud.UpDownStreamStartingPoint = dlg.UpDownStreamStartingPoint
                                                tmp_ud.UpDownHeight = dlg.UpDownHeight
                                                Dim tmp_pnt As SdoPoint = GetPointNearDistanceLineOnPolyline(mpnt, org_org)
                                                If RefreshUpDown(DirectCast(org_org.Tag, Tube), tmp_pnt) Then
                                                    tmp_ud.Shape = CreateSimbolShapes(_sdoActivePage, ObjectTypeKeys.立上り立下がり, tmp_pnt, If(tmp_ud.UpDownType <> UpDownTypeKeys.None, 1, 0), PpgGlobalModule.ReservedLayerKeys.Accessories)
                                                    tmp_ud.Shape.Tag = tmp_ud

                                                    _sdoActivePage.UndoBuffers.Add.AddShape(SdoUndoActionTypes.Add, tmp_ud.Shape.Key, True, False)

                                                    RefreshTubeConnectedUpDown(CType(org_org.Tag, Tube))
                                                    tmp_ud.Shape.ZOrder(0)
                                                Else
                                                    _activeSystem.UpDowns.Remove(tmp_ud)
                                                End If
                                            End If

                                        Else
                                            Dim msg As String
                                            msg = _root.TextManager.GetText(TextResourceKeys.全般, 37)
                                            MessageBox.Show(DirectCast(_root.MainWindow, IWin32Window), msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        End If

                                    Else
                                        Dim msg As String
                                        msg = _root.TextManager.GetText(TextResourceKeys.全般, 25)
                                        MessageBox.Show(DirectCast(_root.MainWindow, IWin32Window), msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End If

                                    '一時だった円を消す
                                    If Not cc Is Nothing Then
                                        ' Cleanup runs on every path through this case. The marker
                                        ' is removed, everything is refreshed and redrawn,
                                        ' selection is re-raised, and the temporary palette shape
                                        ' is cancelled.
                                        _sdoActivePage.Shapes.Remove(cc, True)
                                    End If
                                    SetRefreshFlg_All(True)
                                    AfterEditProcedure(False, Nothing, Nothing)
                                    _sdoActivePage.Draw()
                                    OnShapeSelected(_sdoActivePage.OwnerContainer, New EventArgs)
                                    e.Cancel = True '一時的に貼りたかったシンボルは消しとく
                            End Select
                        End If
                    ElseIf e.ActionType = ShapeEventActionTypes.Paste OrElse e.ActionType = ShapeEventActionTypes.Change Then
                        ' A pasted or changed up-down needs a tube under its pin, or it is refused
                        ' with a message.
                        If TypeOf shp.Tag Is UpDown Then
                            Dim shp2 As SdoShape = SearchSdoShapeEx(_sdoActivePage, shp.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Belnedex.DrawingObjects.SdoShapeTypes.ポリライン, Nothing)
                            If shp2 Is Nothing Then
                                Dim msg As String = _root.TextManager.GetText(TextResourceKeys.全般, 27)
                                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                e.Cancel = True
                                Exit Sub
                            End If

                            Dim ud As UpDown = DirectCast(shp.Tag, Global.Lorvolin.DocumentObjects.UpDown)
                            Dim tmp_ud As UpDown = Nothing
                            ' If the key already exists, a new up-down is snapped onto the tube
                            ' and must pass RefreshUpDown, or it is removed and cancelled. A key
                            ' not yet in the system is imported as it is, with no snap or refresh.
                            If _activeSystem.UpDowns.Contains(ud.Key) Then
                                tmp_ud = _activeSystem.UpDowns.Add
                                Dim man_pol As SdoPolylineShape = DirectCast(shp2, SdoPolylineShape)
                                Dim pnt As SdoPoint = GetPointNearDistanceLineOnPolyline(shp.Pin, man_pol)
                                tmp_ud.Shape = DirectCast(shp, SdoGroupShape)
                                tmp_ud.Shape.Pin = pnt
                                tmp_ud.Import(ud, True)
                                If RefreshUpDown(DirectCast(man_pol.Tag, Tube), pnt) Then
                                    tmp_ud.Shape.Tag = tmp_ud
                                    _sdoActivePage.UndoBuffers.Add.AddShape(SdoUndoActionTypes.Add, tmp_ud.Shape.Key, True, False)
                                    RefreshTubeConnectedUpDown(DirectCast(man_pol.Tag, Tube))
                                    tmp_ud.Shape.ZOrder(0)
                                Else
                                    _activeSystem.UpDowns.Remove(tmp_ud)
                                    e.Cancel = True
                                End If

                            Else
                                tmp_ud = _activeSystem.UpDowns.Add(ud.Key)
                                tmp_ud.Shape = DirectCast(shp, SdoGroupShape)
                                tmp_ud.Import(ud)
                                tmp_ud.Shape.Tag = tmp_ud
                            End If
                        ElseIf TypeOf shp.Tag Is Riser Then
                            ' Risers cannot be pasted or changed this way, and any other group
                            ' shape is cancelled without a message.
                            Dim msg As String = _root.TextManager.GetText(TextResourceKeys.全般, 28)
                            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            e.Cancel = True
                        Else
                            e.Cancel = True
                        End If
                    End If
            End Select
        Next shape
    End Sub

#End Region

End Class

' Binds the shapes that the schematic page is about to add to objects of the active tubing system,
' or rejects them. A first pass over e.ShapeList checks each image shape that already carries an
' OutdoorUnit or IndoorUnit against the system's outdoor division and indoor units. In domestic
' mode, group-specific and GHP-specific checks then run on the whole list; a failure in either
' stage cancels the batch, raises _shapeAddChainStopFlg and sets the page's ActionMode to None. A
' second pass clears that flag and handles each shape by type: it snaps the pin to a grid, creates
' or imports a domain object into a collection of _activeSystem or of the active document, and
' links shape.Tag and the object's Shape both ways. Text shapes become Comments, and polylines
' become tubes or wires according to _inputMode. Pasted reducers may also fill
' _forDeltaLUndoReducer or _forMainUndoReducer and clear the page's undo buffers.
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing.SdoToPrinterShapeExporter
Imports Lorvolin.Utilitys
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports PpgGlobalModule.Symbols
Imports Belnedex.VisualBasic.CollectionTools

Partial Public Class PPGDSSdoWrapper_Schematic
    Inherits PPGDSSdoWrapper

#Region "Events"

#Region "Tubing"

#Region "SdoInputMode_Tubing"

#End Region

#End Region

#End Region


#Region "Methods"

#Region "Tubing"

#Region "SdoInputMode_Tubing"


#Region "_sdoActivePage"

    ''' <summary>
    ''' シェイプの追加イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Overrides Sub _sdoActivePage_ShapeAdding(ByVal sender As Object, _
        ByVal e As SdoCancelShapesEventArgs) Handles _sdoActivePage.ShapeAdding

        '配置可能タイミングの場合
        If Me.UnitShapePositionCheck(e) = True Then

            'アクティブシステムが読み取り専用なら追加はできない
            If _activeSystem IsNot Nothing AndAlso _activeSystem.IsReadOnly Then
                ' Cancelling here happens before any shape's Tag or image is changed, so a
                ' read-only system gets nothing from this batch.
                e.Cancel = True
                Exit Sub
            End If

            '機器追加時のエラートリガ
            Dim trigger As Boolean = True
            ' First pass, validation only. It sets no tag and adds nothing to the system; it only
            ' rebinds master data on copied units and decides whether the whole batch may proceed.
            ' Shapes from the palette carry a ShapeTagItem, so this pass skips them.
            For Each shape As SdoShape In e.ShapeList
                Select Case shape.ShapeType
                    Case SdoShapeTypes.イメージ
                        Dim shape_image As SdoImageShape = shape
                        ' Only units that already exist as domain objects are checked here, such
                        ' as pasted or dropped copies. Their master data may belong to another
                        ' system or to an older load of the fixed data.
                        If TypeOf shape_image.Tag Is OutdoorUnit Then
                            Dim outdoor_unit As OutdoorUnit = shape_image.Tag
                            If outdoor_unit.Master IsNot Nothing Then
                                ' The master is looked up again by key in FixedDatas, so the copy
                                ' points at the currently loaded fixed record. The division is
                                ' then taken from that record and the image is reloaded through
                                ' its ImageKey.
                                outdoor_unit.Master = FixedDatas.OutdoorUnits.Item(outdoor_unit.Master.Key)
                                outdoor_unit.MasterDivision = outdoor_unit.Master.Division
                                shape_image.Image = _root.ImageManager.GetImage(outdoor_unit.Master.ImageKey)
                            ElseIf outdoor_unit.MasterDivision IsNot Nothing Then
                                ' A unit placed only by division, with no specific model, has just
                                ' its division re-resolved and its division image reloaded.
                                outdoor_unit.MasterDivision = FixedDatas.OutdoorUnitDivisions.Item(outdoor_unit.MasterDivision.Key)
                                shape_image.Image = _root.ImageManager.GetImage(outdoor_unit.MasterDivision.ImageKey)
                            End If
                            ' When the unit's division is not directly usable in the active
                            ' system, compatibility is decided by what the system already
                            ' contains, not by rejecting the unit outright.
                            If outdoor_unit.MasterDivision.Usable(_activeSystem) = False Then
                                ' If the system already has a fixed outdoor division (ID above 0),
                                ' a pasted outdoor unit of any other division is rejected. A zero
                                ' or negative ID falls through to the indoor-unit test.
                                If _activeSystem.OutdoorUnitDivisionID > 0 Then
                                    If outdoor_unit.MasterDivision.Key <> _activeSystem.OutdoorUnitDivisionID Then
                                        trigger = False
                                    End If
                                Else
                                    ' Every existing indoor unit needs a replacement model under
                                    ' the pasted outdoor division. For example, with three indoor
                                    ' units, if IndoorUnitChangeCheck returns Nothing for the
                                    ' second one, trigger becomes False and the loop stops. A
                                    ' system with no indoor units passes this test.
                                    For Each indoor_unit As IndoorUnit In _activeSystem.IndoorUnits
                                        If Me.IndoorUnitChangeCheck(outdoor_unit.MasterDivision.Key, indoor_unit.Master.ModelName) Is Nothing Then
                                            trigger = False
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        ElseIf TypeOf shape_image.Tag Is IndoorUnit Then
                            Dim indoor_unit As IndoorUnit = shape_image.Tag
                            ' The indoor master is re-resolved by key without a null test on the
                            ' lookup result. The two checks that follow handle a lookup that
                            ' yields Nothing by falling back to the division.
                            indoor_unit.Master = FixedDatas.IndoorUnits.Item(indoor_unit.Master.Key)

                            If indoor_unit.Master IsNot Nothing Then
                                indoor_unit.MasterDivision = indoor_unit.Master.Division
                            End If
                            ' The image comes from the specific model when there is one, and
                            ' otherwise from the division.
                            If indoor_unit.Master IsNot Nothing Then
                                shape_image.Image = _root.ImageManager.GetImage(indoor_unit.Master.ImageKey)
                            ElseIf indoor_unit.MasterDivision IsNot Nothing Then
                                shape_image.Image = _root.ImageManager.GetImage(indoor_unit.MasterDivision.ImageKey)
                            End If

                            ' This mirrors the outdoor-unit rule: an unusable indoor division is
                            ' acceptable only if some compatible model exists for the system's
                            ' outdoor side.
                            If indoor_unit.MasterDivision.Usable(_activeSystem) = False Then
                                If _activeSystem.OutdoorUnitDivisionID > 0 Then
                                    ' With a fixed outdoor division in the system, the indoor
                                    ' model must have a replacement under that division, or the
                                    ' batch is rejected.
                                    If Me.IndoorUnitChangeCheck(_activeSystem.OutdoorUnitDivisionID, indoor_unit.Master.ModelName) Is Nothing Then
                                        trigger = False
                                    End If
                                ElseIf _activeSystem.IndoorUnits.Count > 0 Then
                                    '室内機が設置されている場合
                                    Dim temp_indoorunit As IndoorUnit = _activeSystem.IndoorUnits.ItemAt(0)
                                    ' Without a fixed outdoor division, the first indoor unit's
                                    ' division supplies the candidate outdoor divisions, and one
                                    ' accepting candidate is enough. For example, with candidates
                                    ' 5 and 7: a failure for 5 sets trigger False, a success for 7
                                    ' sets it True and exits. If neither accepts, trigger stays
                                    ' False. If the system has no indoor units, nothing is
                                    ' checked.
                                    For Each out_div_key As Integer In temp_indoorunit.MasterDivision.OutdoorUnitDivisions.Keys
                                        If Me.IndoorUnitChangeCheck(out_div_key, indoor_unit.Master.ModelName) Is Nothing Then
                                            trigger = False
                                        Else
                                            trigger = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                        End If
                End Select
                ' trigger is tested after every shape, so the first failing shape ends the pass.
                ' Shapes that passed before it are cancelled with the rest of the batch.
                If trigger = False Then
                    ' The warning text comes from the text manager by numeric resource key. The
                    ' product name is used as the caption.
                    MessageBox.Show(_root.TextManager.GetText(27433), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    ' Raising the chain-stop flag together with cancelling keeps the page from
                    ' continuing a chained placement after a rejection. Every rejection in this
                    ' pass and in the domestic checks does the same.
                    Me._shapeAddChainStopFlg = True
                    ' Setting ActionMode to None takes the page out of its placing tool, so the
                    ' user must pick the item again.
                    _sdoActivePage.ActionMode = SdoActionModes.None
                    Exit Sub
                End If

            Next

            ' The following checks apply only in domestic mode and only when the system already
            ' has an outdoor division, because each one reads that division.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing Then

                    ' The conflict check applies only to the outdoor groups listed here. Other
                    ' groups go straight to the general checks below.
                    Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_T1マルチ, _
                            OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ, _
                            OutdoorUnitGroupKeys.GHP_S3_エクセルプラス, _
                            OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル, _
                            OutdoorUnitGroupKeys.GHP_T2マルチ, _
                            OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル, OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル, _
                            OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_A1マルチ, OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル

                            ' With no indoor units in the system, nothing can conflict yet, so the
                            ' check is skipped.
                            If _activeSystem.IndoorUnits.Count > 0 Then
                                ' The whole incoming shape list is passed in, so conflicts among
                                ' new shapes and with existing units are judged together before
                                ' any of them is bound.
                                If _activeSystem.Check_T1Multi_IndoorUnitConflicts(e.ShapeList) = False Then
                                    e.Cancel = True
                                    Me._shapeAddChainStopFlg = True
                                    _sdoActivePage.ActionMode = SdoActionModes.None
                                    Exit Sub
                                End If
                            End If
                    End Select

                    ' This check runs for every domestic system that has a division, whatever its
                    ' group, and before the GHP-only checks. It receives the incoming list so it
                    ' can judge shapes that are not yet bound.
                    If _activeSystem.ErrorCheckClass.Check_HighFresh(False, e.ShapeList) = False Then
                        e.Cancel = True
                        Me._shapeAddChainStopFlg = True
                        _sdoActivePage.ActionMode = SdoActionModes.None
                        Exit Sub
                    End If

                    ' The floor-multi mix check and the direct-expansion-coil check run only for
                    ' GHP divisions, in that order. The first failure cancels and returns, so
                    ' later checks are not run.
                    If _activeSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                        If _activeSystem.ErrorCheckClass.Check_GHP_FloorMultiMix(False, e.ShapeList) = False Then
                            e.Cancel = True
                            Me._shapeAddChainStopFlg = True
                            _sdoActivePage.ActionMode = SdoActionModes.None
                            Exit Sub
                        End If

                        If _activeSystem.ErrorCheckClass.Check_GHP_DirectExpansionCoil(False, e.ShapeList) = False Then
                            e.Cancel = True
                            Me._shapeAddChainStopFlg = True
                            _sdoActivePage.ActionMode = SdoActionModes.None
                            Exit Sub
                        End If
                    End If
                End If
            End If

            'チェインモード中断フラグを降ろす
            Me._shapeAddChainStopFlg = False

            ' Second pass, binding. The chain-stop flag was cleared just above, so only branches
            ' taken for this batch can raise it again. Several branches return early, which leaves
            ' later shapes in the list unprocessed.
            For Each child_shape As SdoShape In e.ShapeList
                Select Case child_shape.ShapeType
                    ' Plain rectangles and ellipses get no domain object and keep whatever Tag
                    ' they have.
                    Case SdoShapeTypes.長方形, _
                            SdoShapeTypes.楕円, _
                            SdoShapeTypes.長方形
                        '図形を置くモード
                        'そのまま

                    Case SdoShapeTypes.イメージ

                        ' The type of Tag picks the path. A ShapeTagItem means a new item from the
                        ' palette, which is created from master data. A domain object means a
                        ' copy, which is imported into a fresh object of the active system.
                        Dim shape_Image As SdoImageShape = child_shape
                        'イメージが図形化されている場合
                        If TypeOf shape_Image.Tag Is ShapeTagItem Then

                            ' ItemType selects the kind of object to create. tag.Item holds either
                            ' a fixed master record or, for some kinds, another ShapeTagItem.
                            Dim tag As ShapeTagItem = shape_Image.Tag
                            Select Case tag.ItemType
                                ' Units are centred in a 200-unit grid cell by integer division.
                                ' For example, X = 530 gives (530 \ 200) * 200 + 100 = 500, and X
                                ' = 399 gives 300.
                                Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機, ObjectTypeKeys.氷蓄熱ユニット
                                    '200mm格子に位置合わせ
                                    shape_Image.Pin = New SdoPoint((shape_Image.Pin.X \ 200) * 200 + 100, (shape_Image.Pin.Y \ 200) * 200 + 100)

                                    Select Case tag.ItemType
                                        Case ObjectTypeKeys.室外機
                                            ' Add puts the new unit into the collection before it
                                            ' is configured, so Count already includes it. In
                                            ' overseas mode the first unit therefore gets
                                            ' UnitNumber 1.
                                            Dim outdoor_unit As OutdoorUnit = _activeSystem.OutdoorUnits.Add()
                                            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                                outdoor_unit.UnitNumber = _activeSystem.OutdoorUnits.Count
                                            End If
                                            ' A palette entry is either a whole division with no
                                            ' specific model, which leaves Master as Nothing, or a
                                            ' specific model whose division is taken from the
                                            ' model.
                                            If TypeOf tag.Item Is FixedOutdoorUnitDivision Then
                                                outdoor_unit.Master = Nothing
                                                outdoor_unit.MasterDivision = tag.Item
                                            Else
                                                outdoor_unit.Master = tag.Item()
                                                outdoor_unit.MasterDivision = outdoor_unit.Master.Division

                                                ' A SubItem replaces the system's SetOutdoorUnit,
                                                ' which the indoor-unit limit below reads. Placing
                                                ' such a unit also ends chained input.
                                                If tag.SubItem IsNot Nothing Then
                                                    'ディフォルトマスタをオーバーライトするタイプ
                                                    _activeSystem.SetOutdoorUnit = tag.SubItem
                                                    _shapeAddChainStopFlg = True
                                                End If
                                            End If
                                            ' The link is set in both directions: later code finds
                                            ' the unit from the shape through Tag, and the shape
                                            ' from the unit through Shape.
                                            shape_Image.Tag = outdoor_unit
                                            outdoor_unit.Shape = shape_Image
                                            '2009/12/16再ベース作成
                                            If outdoor_unit.MasterDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ _
                                                Or outdoor_unit.MasterDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ Then
                                                ' Water-source groups start with the model's initial
                                                ' water flow. A unit placed by division only has no
                                                ' model to read it from, so it is left unset.
                                                If outdoor_unit.Master IsNot Nothing Then
                                                    outdoor_unit.WaterFlow = outdoor_unit.Master.InitialWaterFlow
                                                End If
                                            End If
                                            ' Chained input stops once the system holds the
                                            ' allowed number of outdoor units. For example, with
                                            ' MaxOutdoorUnits = 1 the first placement already
                                            ' stops it.
                                            If _activeSystem.OutdoorUnits.Count >= _activeSystem.MaxOutdoorUnits Then
                                                Me._shapeAddChainStopFlg = True
                                            End If
                                        Case ObjectTypeKeys.室内機
                                            ' The new indoor unit is in IndoorUnits from here on,
                                            ' so the loops below that walk the collection also
                                            ' visit it.
                                            Dim indoor_unit As IndoorUnit = _activeSystem.IndoorUnits.Add()
                                            ' As with outdoor units, a palette entry is either a
                                            ' division with no model or a model that supplies its
                                            ' own division.
                                            If TypeOf tag.Item Is FixedIndoorUnitDivision Then
                                                indoor_unit.Master = Nothing
                                                indoor_unit.MasterDivision = tag.Item
                                            Else
                                                indoor_unit.Master = tag.Item()
                                                indoor_unit.MasterDivision = indoor_unit.Master.Division
                                            End If
                                            'ディフォルトリモコンの設定
                                            indoor_unit.RemoteControllerKey = indoor_unit.MasterDivision.DefaultRemoteControllerKey
                                            ' The remote count is set to 1 only when a main remote
                                            ' controller is present after the default key has been
                                            ' set.
                                            If indoor_unit.MainRemoteController IsNot Nothing Then
                                                indoor_unit.RemoteControllerCount = 1
                                            End If
                                            ' Domestic defaults for the main remote controller. A
                                            ' DefaultMainRemoconKey of 0 falls back to the
                                            ' controller keyed 24 if the fixed data holds it, -1
                                            ' assigns none, and any other value looks up that
                                            ' controller.
                                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                                If indoor_unit.MasterDivision.DefaultMainRemoconKey <> 0 Then
                                                    If indoor_unit.MasterDivision.DefaultMainRemoconKey <> -1 Then
                                                        Dim remoteCont As FixedRemoteController
                                                        remoteCont = FixedDatas.RemoteControllers.Item(indoor_unit.MasterDivision.DefaultMainRemoconKey)
                                                        ' A controller that lists this indoor division under
                                                        ' NotCombinedIndoorUnitDivisions is not assigned,
                                                        ' and the unit keeps whatever main controller it
                                                        ' had.
                                                        If Not remoteCont.NotCombinedIndoorUnitDivisions.Contains(indoor_unit.MasterDivision.Key) Then
                                                            indoor_unit.MainRemoteController = remoteCont
                                                        End If
                                                    End If
                                                Else
                                                    'ディフォルトリモコンの設定(インテリジェント)　ver.5.0.0.0以降サブ表示を追加
                                                    If FixedDatas.RemoteControllers.Contains(24) Then
                                                        ' The fallback controller is subject to the same
                                                        ' exclusion list as a default read from the
                                                        ' division.
                                                        If Not FixedDatas.RemoteControllers.Item(24).NotCombinedIndoorUnitDivisions.Contains(indoor_unit.MasterDivision.Key) Then
                                                            indoor_unit.MainRemoteController = FixedDatas.RemoteControllers.Item(24)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            'ecoナビの設定
                                            indoor_unit.EcoNaviKey = EcoNaviSensorKeys.空白
                                            ' EcoNaviKey is cleared first, so a unit placed by
                                            ' division only ends with 空白, while a model unit takes
                                            ' its model's sensor.
                                            If indoor_unit.Master IsNot Nothing Then
                                                indoor_unit.EcoNaviKey = indoor_unit.Master.EcoNaviSendor
                                            End If

                                            'グループリモートコンのデフォルト設定をインテリジェントコントローラを見て
                                            If _activeSystem.OutdoorUnitDivision.RefrigerantType = RefrigerantTypeKeys.R32 _
                                                OrElse _activeSystem.OutdoorUnitDivision.AutoGrouping Then

                                                '追加するシェイプの制御番号を求める
                                                Dim num As Integer = 1
                                                Dim TrueOrFalse As Boolean = False
                                                ' R32 systems and auto-grouping divisions inspect
                                                ' every indoor unit, including the one just added.
                                                ' Once a unit with a main remote controller is
                                                ' followed by any later unit, the new unit's remote
                                                ' key is cleared and its count set to 0. For
                                                ' example, with A (main controller), B and the new
                                                ' C, the flag is set at A, and B and C both clear
                                                ' C's key.
                                                For Each other_unit As IndoorUnit In _activeSystem.IndoorUnits
                                                    'シェイプの制御番号を順次加算
                                                    If other_unit.ControlWiringGroupKey > 0 Then
                                                        ' num ends as the last positive
                                                        ' ControlWiringGroupKey in enumeration order, or
                                                        ' stays 1. For example, keys 2, 3 and 0 give num =
                                                        ' 3.
                                                        num = other_unit.ControlWiringGroupKey
                                                    End If
                                                    'リモコン
                                                    If TrueOrFalse = True Then
                                                        indoor_unit.RemoteControllerKey = RemoteControllerKeys.None
                                                        indoor_unit.RemoteControllerCount = 0
                                                    Else
                                                        If other_unit.MainRemoteController IsNot Nothing Then
                                                            TrueOrFalse = True
                                                        End If
                                                    End If
                                                Next
                                                ' The group number is only assigned when
                                                ' AutoGrouping is on. For an R32 division without
                                                ' it, only the remote-controller adjustment above
                                                ' takes effect.
                                                If _activeSystem.OutdoorUnitDivision.AutoGrouping = True Then
                                                    indoor_unit.ControlWiringGroupKey = num
                                                End If
                                            End If
                                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                                ' Domestic large-space GHP groups with auto-grouping
                                                ' recompute both the group number and the remote
                                                ' controller in blocks of six units. The result
                                                ' overwrites the value set just above.
                                                If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_S1_大空間 _
                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T1大空間 _
                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T2大空間 _
                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル Then
                                                    If _activeSystem.OutdoorUnitDivision.AutoGrouping = True Then
                                                        Dim num As Integer = 0
                                                        Dim cnt As Integer = 0
                                                        Dim MainRemotecon As RemoteControllerKeys = RemoteControllerKeys.None
                                                        Dim TrueOrFalse As Boolean
                                                        ' cnt counts the units visited. F_FLG is True at cnt
                                                        ' 0, 6, 12 and so on, marking the first unit of each
                                                        ' block of six.
                                                        For Each other_unit As IndoorUnit In _activeSystem.IndoorUnits
                                                            Dim F_FLG As Boolean = Nothing
                                                            'フォーカス機能のフラグ用
                                                            If cnt Mod 6 = 0 Then
                                                                F_FLG = True
                                                            Else
                                                                F_FLG = False
                                                            End If
                                                            If other_unit.ControlWiringGroupKey > 0 Then
                                                                If F_FLG = True Then
                                                                    ' num counts block-start units that already have a
                                                                    ' positive group key. For example, with seven units
                                                                    ' where units 0 and 6 both have keys, num = 2.
                                                                    num += 1
                                                                End If
                                                            End If
                                                            If F_FLG = True Then
                                                                ' The "main controller seen" flag resets at each
                                                                ' block start, so the remote-clearing rule below
                                                                ' applies within one block at a time.
                                                                TrueOrFalse = False
                                                            End If
                                                            If TrueOrFalse = True Then
                                                                indoor_unit.RemoteControllerKey = RemoteControllerKeys.None
                                                                indoor_unit.RemoteControllerCount = 0
                                                            Else
                                                                If other_unit.MainRemoteController IsNot Nothing Then
                                                                    ' The key of the block's main controller is
                                                                    ' remembered, so it can be carried to the new unit
                                                                    ' at the start of a later block.
                                                                    MainRemotecon = other_unit.RemoteControllerKey
                                                                    TrueOrFalse = True
                                                                Else
                                                                    If cnt > 0 And F_FLG = True Then
                                                                        ' At a later block start with no main controller of
                                                                        ' its own, the new unit receives the remembered
                                                                        ' controller key. Stopping at the first block's
                                                                        ' start (cnt = 0) keeps the initial None from being
                                                                        ' copied.
                                                                        indoor_unit.RemoteControllerKey = MainRemotecon
                                                                        TrueOrFalse = True
                                                                    End If
                                                                End If
                                                            End If
                                                            'フォーカス機能のフラグ用
                                                            cnt += 1
                                                        Next
                                                        ' The block count becomes the new unit's group key.
                                                        ' It replaces the value that the R32/auto-grouping
                                                        ' loop may have assigned.
                                                        indoor_unit.ControlWiringGroupKey = num
                                                    End If
                                                End If
                                            End If
                                            '室内機に順番を設定
                                            indoor_unit.Order = _activeSystem.IndoorUnits.Count

                                            ' The order was set from Count after Add, so the new
                                            ' unit is numbered last. For example, it gets 4 in a
                                            ' system that had three units.
                                            shape_Image.Tag = indoor_unit
                                            indoor_unit.Shape = shape_Image
                                            ' The limit comes from the typical outdoor unit's
                                            ' model, or Integer.MaxValue when that unit has no
                                            ' model, which never stops the chain. A
                                            ' SetOutdoorUnit, when present, takes precedence.
                                            Dim max As Integer = If(_activeSystem.OutdoorUnits.Typical.Master Is Nothing, Integer.MaxValue, _activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnits)
                                            If _activeSystem.SetOutdoorUnit IsNot Nothing Then
                                                max = _activeSystem.SetOutdoorUnit.MaxIndoorUnits
                                            End If
                                            ' For example, with a limit of 8, adding the eighth
                                            ' indoor unit makes Count 8 and ends chained input.
                                            If _activeSystem.IndoorUnits.Count >= max Then
                                                Me._shapeAddChainStopFlg = True
                                            End If

                                        Case ObjectTypeKeys.氷蓄熱ユニット
                                            ' Ice thermal storage units always take a specific
                                            ' model from the palette item. There is no
                                            ' division-only form here.
                                            Dim ice_thermal_storage As IceThermalStorageUnit = _activeSystem.IceThermalStorageUnits.Add()
                                            ice_thermal_storage.Master = tag.Item()
                                            shape_Image.Tag = ice_thermal_storage
                                            ice_thermal_storage.Shape = shape_Image
                                            ' Chained input ends once the count reaches what the
                                            ' typical outdoor model needs. This reads
                                            ' Typical.Master without a null test.
                                            If _activeSystem.IceThermalStorageUnits.Count >= _activeSystem.OutdoorUnits.Typical.Master.NeedIceThermalUnits Then
                                                Me._shapeAddChainStopFlg = True
                                            End If


                                    End Select

                                ' For headers, tag.Item is itself a ShapeTagItem, and its Item is
                                ' used as the master only when it is a FixedHeaderJoint. Otherwise
                                ' the header has no master.
                                Case ObjectTypeKeys.ヘッダー
                                    Dim header As HeaderJoint = _activeSystem.HeaderJoints.Add()

                                    Dim tagitem As ShapeTagItem = tag.Item
                                    If TypeOf tagitem.Item Is FixedHeaderJoint Then
                                        header.Master = tagitem.Item

                                    End If
                                    header.Shape = shape_Image
                                    shape_Image.Tag = header

                                    ' Headers snap to a 10-unit grid. Math.Round rounds halves to
                                    ' even by default, so 123 becomes 120, 125 becomes 120 (12.5
                                    ' rounds to 12) and 135 becomes 140.
                                    shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                                    shape_Image.Refresh()
                                    ' Each header ends chained input after one placement.
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.電磁弁
                                    ' The valve is placed on the right-angle polyline of the
                                    ' refrigerant-tubing layer found at the snapped point. That
                                    ' same point becomes the valve's pin, so the valve sits
                                    ' exactly where the search was made.
                                    Dim pin As New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                                    Dim shape As SdoShape = SearchSdoShapeEx(_sdoActivePage, pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                                    If shape IsNot Nothing Then
                                        ' If the shape found is not bound to a Tube, the checks
                                        ' are skipped and the valve is still added.
                                        If TypeOf shape.Tag Is Tube Then
                                            Dim target_tube As Tube = shape.Tag

                                            '２台乗せチェック
                                            If Me.CheckConnectionSolenoidValve(target_tube) = False Then
                                                ' CheckConnectionSolenoidValve decides whether this
                                                ' tube may carry another valve. When it refuses, the
                                                ' warning is shown and the batch is cancelled.
                                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), _
                                                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                e.Cancel = True
                                                ' Returning here ends the handler, so no shape after
                                                ' this one in e.ShapeList is bound.
                                                Exit Sub
                                            End If

                                            '容量チェック
                                            Dim indoor_unit_list As New List(Of IndoorUnit)
                                            ' Collects the indoor units below the tube into the
                                            ' list. The capacity test applies only when at least
                                            ' two units are fed through it.
                                            _activeSystem.Connection.EnumBottomConnectedIndoorUnits(target_tube, indoor_unit_list, False, False)
                                            If indoor_unit_list.Count >= 2 Then
                                                ' The downstream capacity is rounded to two decimals
                                                ' with halves away from zero, so 7.125 becomes 7.13
                                                ' before the comparison.
                                                Dim indoor_unit_cap As Double = _
                                                        Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(target_tube, False, Nothing), 2, MidpointRounding.AwayFromZero)
                                                Dim solenoid_valve_cap As Double = 0
                                                Dim group_key As Integer = _activeSystem.OutdoorUnitDivision.SolenoidValveGroupKey
                                                ' The limit is the largest capacity among fixed
                                                ' valves in the outdoor division's valve group with
                                                ' Count below 2. For example, entries of 5.6 (Count
                                                ' 1) and 11.2 (Count 2) give a limit of 5.6. When no
                                                ' valve matches, the limit stays 0 and any positive
                                                ' load is rejected.
                                                For Each fixed_valve As FixedSolenoidValve In FixedDatas.SolenoidValves
                                                    If fixed_valve.GroupID = group_key Then
                                                        '2台乗せの仕様を探す
                                                        If fixed_valve.Count < 2 Then
                                                            If fixed_valve.Capacity > solenoid_valve_cap Then
                                                                solenoid_valve_cap = fixed_valve.Capacity
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                                '電磁弁（1台）の容量以上なら警告
                                                If indoor_unit_cap > solenoid_valve_cap Then
                                                    ' A load above the single-valve limit is refused
                                                    ' with a warning and the batch is cancelled. For
                                                    ' example, 7.1 against 5.6 is refused.
                                                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 1), _
                                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                    e.Cancel = True
                                                    Exit Sub
                                                End If
                                            End If

                                        End If

                                        ' The valve is added only after both checks pass. This
                                        ' branch leaves the chain-stop flag as it was cleared, so
                                        ' chained input can continue.
                                        Dim solenoid_valve As SolenoidValve = _activeSystem.SolenoidValves.Add()
                                        solenoid_valve.Shape = shape_Image
                                        shape_Image.Tag = solenoid_valve
                                        shape_Image.Pin = pin
                                        shape_Image.Refresh()
                                    Else
                                        ' Dropping a valve away from any refrigerant tube cancels
                                        ' the batch with the same warning as a failed connection
                                        ' check.
                                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_電磁弁, TestResourceOffsetKeys.Message, 3), _
                                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        e.Cancel = True
                                    End If
                                Case ObjectTypeKeys.集合電磁弁

                                    ' Compound valves need no tube underneath. They are placed at
                                    ' the rounded point and end chained input.
                                    Dim solenoid_valve As CompoundSolenoidValve = _activeSystem.CompoundSolenoidValves.Add()
                                    solenoid_valve.Shape = shape_Image
                                    shape_Image.Tag = solenoid_valve

                                    shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                                    shape_Image.Refresh()
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.安全しゃ断弁キット
                                    ' The safety shut-off valve kit follows the same placement,
                                    ' connection and capacity scheme as the solenoid valve, with
                                    ' its own check, fixed-data table and messages.
                                    Dim pin As New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                                    Dim shape As SdoShape = SearchSdoShapeEx(_sdoActivePage, pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                                    If shape IsNot Nothing Then
                                        If TypeOf shape.Tag Is Tube Then
                                            Dim target_tube As Tube = shape.Tag
                                            '2台乗せチェック
                                            If Me.CheckConnectionSafetyShutOffValveKit(target_tube, Nothing) = False Then
                                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 2), _
                                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                e.Cancel = True
                                                Exit Sub
                                            End If

                                            '容量チェック
                                            Dim indoor_unit_list As New List(Of IndoorUnit)
                                            ' Unlike the solenoid-valve case, the third argument
                                            ' here is True, so the list of downstream indoor units
                                            ' may be collected differently.
                                            _activeSystem.Connection.EnumBottomConnectedIndoorUnits(target_tube, indoor_unit_list, True, False)
                                            If indoor_unit_list.Count >= 2 Then
                                                Dim indoor_unit_cap As Double = _
                                                        Math.Round(_activeSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(target_tube, False, Nothing), 2, MidpointRounding.AwayFromZero)
                                                ' The limit is the largest Count-below-2 capacity
                                                ' among kits in the division's kit group, or 0 when
                                                ' none matches.
                                                Dim safety_shutoff_valve_kit_cap As Double = 0
                                                Dim group_key As Integer = _activeSystem.OutdoorUnitDivision.SafetyShutoffValveKitGroupKey
                                                For Each fixed_kit As FixedSafetyShutoffValveKit In FixedDatas.SafetyShutoffValveKits
                                                    If fixed_kit.GroupID = group_key Then
                                                        '2台乗せの仕様を探す
                                                        If fixed_kit.Count < 2 Then
                                                            If fixed_kit.Capacity > safety_shutoff_valve_kit_cap Then
                                                                safety_shutoff_valve_kit_cap = fixed_kit.Capacity
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                                '安全しゃ断弁キット（1台）の容量以上なら警告
                                                If indoor_unit_cap > safety_shutoff_valve_kit_cap Then
                                                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 1), _
                                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                    e.Cancel = True
                                                    Exit Sub
                                                End If
                                            End If

                                        End If

                                        ' Like the valve, the kit is added only after the checks
                                        ' pass and does not raise the chain-stop flag.
                                        Dim safety_shutoff_valve_kit As SafetyShutoffValveKit = _activeSystem.SafetyShutoffValveKits.Add()
                                        safety_shutoff_valve_kit.Shape = shape_Image
                                        shape_Image.Tag = safety_shutoff_valve_kit

                                        shape_Image.Pin = pin
                                        shape_Image.Refresh()
                                    Else
                                        ' The no-tube case uses message 0 of the triple-tubing
                                        ' texts. Failed checks use messages 2 and 1.
                                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 0), _
                                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        e.Cancel = True
                                    End If
                                Case ObjectTypeKeys.HRBox
                                    ' When HR boxes are not supported, no HRBox is created and the
                                    ' shape keeps its ShapeTagItem tag.
                                    If _root.HRBoxSupported Then

                                        Dim new_hrbox As HRBox = _activeSystem.HRBoxes.Add()

                                        ' tag.Item must be a ShapeTagItem whose Item is a
                                        ' FixedHRBox for a master to be set. Otherwise the box is
                                        ' added without a master.
                                        If tag.Item IsNot Nothing AndAlso TypeOf tag.Item Is ShapeTagItem Then
                                            Dim tagitem As ShapeTagItem = tag.Item
                                            If TypeOf tagitem.Item Is FixedHRBox Then
                                                new_hrbox.Master = tagitem.Item
                                            End If
                                        End If
                                        new_hrbox.Shape = shape_Image
                                        shape_Image.Tag = new_hrbox

                                        shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                                        shape_Image.Refresh()
                                        Me._shapeAddChainStopFlg = True
                                    End If
                                Case ObjectTypeKeys.トリプル

                                    ' The nested ShapeTagItem supplies the branch master when it
                                    ' holds a FixedBranch.
                                    Dim new_triple As TripleBranch = _activeSystem.TripleBranches.Add()

                                    Dim tritag As ShapeTagItem = tag.Item
                                    If TypeOf tritag.Item Is FixedBranch Then
                                        new_triple.Master = tritag.Item
                                    End If

                                    '角度と座標とレイヤーを同時に設定していく
                                    Select Case tag.ImageKey
                                        ' The palette image key sets the branch direction. A key
                                        ' not listed here leaves Direction at its initial value.
                                        Case "triple_left"
                                            new_triple.Direction = BranchDirectionKeys.Left
                                        Case "triple_top"
                                            new_triple.Direction = BranchDirectionKeys.Top
                                        Case "triple_right"
                                            new_triple.Direction = BranchDirectionKeys.Right
                                        Case "triple_bottom"
                                            new_triple.Direction = BranchDirectionKeys.Bottom
                                    End Select

                                    new_triple.Shape = shape_Image
                                    shape_Image.Tag = new_triple
                                    shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                                    shape_Image.Refresh()
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.レデューサー
                                    ' A reducer must land on a refrigerant-tubing polyline. Unlike
                                    ' valves, the Tag of the polyline is not inspected.
                                    Dim pin As New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                                    Dim shape As SdoShape = SearchSdoShapeEx(_sdoActivePage, pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                                    If shape IsNot Nothing Then
                                        ' A reducer ends chained input. When no tube is found, the
                                        ' batch is cancelled with the reducer-mode message.
                                        Dim new_reducer As Reducer = _activeSystem.Reducers.Add()
                                        new_reducer.Shape = shape_Image
                                        shape_Image.Tag = new_reducer
                                        shape_Image.Pin = pin
                                        shape_Image.Refresh()
                                        Me._shapeAddChainStopFlg = True
                                    Else
                                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_レデューサー, TestResourceOffsetKeys.Message), _
                                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        e.Cancel = True
                                    End If
                                Case ObjectTypeKeys.インテリジェントコントローラ
                                    ' Controllers are centred with GetBlockCenter and kept in the
                                    ' active document's collections rather than in the system.
                                    ' TubingSystem records which system they belong to.
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    Dim target As IntelligentController = _root.ActiveDocument.IntelligentControllers.Add()
                                    shape_Image.Tag = target
                                    target.Shape = shape_Image
                                    target.TubingSystem = _activeSystem

                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.ONOFF集中コントローラ
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    Dim target As MultiController = _root.ActiveDocument.MultiControllers.Add()
                                    shape_Image.Tag = target
                                    target.Shape = shape_Image
                                    target.TubingSystem = _activeSystem

                                    ' Both palette kinds create a MultiController, and the item
                                    ' type only selects its Type.
                                    If tag.ItemType = ObjectTypeKeys.マルチコントローラ Then
                                        target.Type = MultiControllerKeys.MultiController
                                    Else
                                        target.Type = MultiControllerKeys.ONOFFController
                                    End If
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.システムコントローラ
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    Dim target As SystemController = _root.ActiveDocument.SystemControllers.Add()
                                    shape_Image.Tag = target
                                    target.Shape = shape_Image
                                    target.TubingSystem = _activeSystem
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.ゲートウェイ
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    Dim target As GateWay = _root.ActiveDocument.GateWays.Add()
                                    shape_Image.Tag = target
                                    target.Shape = shape_Image
                                    target.TubingSystem = _activeSystem
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.スケジュールタイマー
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    Dim target As ScheduleTimer = _root.ActiveDocument.ScheduleTimers.Add()
                                    shape_Image.Tag = target
                                    target.Shape = shape_Image
                                    target.TubingSystem = _activeSystem
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.通信アダプタ
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    Dim target As ComunicationAdapter = _root.ActiveDocument.ComunicationAdapters.Add()
                                    shape_Image.Tag = target
                                    target.Shape = shape_Image
                                    target.TubingSystem = _activeSystem
                                    Me._shapeAddChainStopFlg = True
                                Case ObjectTypeKeys.電源開閉器
                                    ' Power switches are created only when power wiring is
                                    ' supported. They snap to the 10-unit grid and leave chained
                                    ' input running.
                                    If _root.PowerWiringSupported Then
                                        Dim switche As PowerSwitch = _activeSystem.PowerSwitches.Add()
                                        shape_Image.Tag = switche
                                        switche.Shape = shape_Image
                                        shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                                        shape_Image.Refresh()
                                    End If

                                Case ObjectTypeKeys.コントローラアダプタ
                                    shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                                    ' Controller adaptors belong to the system, take a
                                    ' FixedControllerAdaptor as master when given one, and do not
                                    ' raise the chain-stop flag.
                                    Dim controllerAdapter As ControllerAdaptor = _activeSystem.ControllerAdaptors.Add()

                                    If TypeOf tag.Item Is FixedControllerAdaptor Then
                                        controllerAdapter.Master = tag.Item
                                    End If
                                    shape_Image.Tag = controllerAdapter
                                    controllerAdapter.Shape = shape_Image
                                ' Item types not listed keep the ShapeTagItem tag and get no
                                ' domain object. They still reach the Refresh below.
                                Case Else

                            End Select
                        ElseIf TypeOf shape_Image.Tag Is OutdoorUnit Then
                            '200mm格子に位置合わせ
                            shape_Image.Pin = New SdoPoint((shape_Image.Pin.X \ 200) * 200 + 100, (shape_Image.Pin.Y \ 200) * 200 + 100)
                            Dim tag As OutdoorUnit = shape_Image.Tag
                            ' A copied unit that carries a Floor is refused with the error-check
                            ' message, and the whole batch is cancelled as in the first pass.
                            If tag.Floor IsNot Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 85), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Me._shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If

                            ' The master is re-resolved in the same way as in the first pass, so
                            ' the imported copy refers to the current fixed records.
                            If tag.Master IsNot Nothing Then
                                tag.Master = FixedDatas.OutdoorUnits.Item(tag.Master.Key)
                                tag.MasterDivision = tag.Master.Division
                                shape_Image.Image = _root.ImageManager.GetImage(tag.Master.ImageKey)
                            ElseIf tag.MasterDivision IsNot Nothing Then
                                tag.MasterDivision = FixedDatas.OutdoorUnitDivisions.Item(tag.MasterDivision.Key)
                                shape_Image.Image = _root.ImageManager.GetImage(tag.MasterDivision.ImageKey)
                            End If
                            ' When the division is unusable and the system has no outdoor unit
                            ' yet, the existing indoor units are converted to models of this
                            ' division. Where IndoorUnitChangeCheck finds no replacement, the unit
                            ' keeps its model.
                            If tag.MasterDivision.Usable(_activeSystem) = False AndAlso _activeSystem.OutdoorUnits.Count = 0 Then
                                For Each indoor_unit As IndoorUnit In _activeSystem.IndoorUnits
                                    Dim f_result As FixedIndoorUnit = Me.IndoorUnitChangeCheck(tag.MasterDivision.Key, indoor_unit.Master.ModelName)
                                    If f_result IsNot Nothing Then
                                        indoor_unit.Master = FixedDatas.IndoorUnits.Item(f_result.Key)
                                        indoor_unit.MasterDivision = FixedDatas.IndoorUnitDivisons.Item(f_result.DivisionKey)
                                    End If
                                Next
                            End If

                            ' The shape's object is not inserted itself. A new unit is added and
                            ' Import copies the tag into it, so the copy belongs to this system's
                            ' collection.
                            Dim outdoor_unit As OutdoorUnit = _activeSystem.OutdoorUnits.Add()
                            outdoor_unit.Shape = shape_Image
                            outdoor_unit.Import(tag, False)
                            ' On paste, the drawing number is incremented until no outdoor unit in
                            ' the system uses it. The new unit is already in the collection with
                            ' the original number, so the search starts from the incremented
                            ' value, and a clash such as an existing unit already holding it
                            ' triggers another increment.
                            If e.ActionType = ShapeEventActionTypes.Paste AndAlso outdoor_unit.DrawingNumber <> "" Then
                                Dim dn As String = TextTools.NumberIncrement(outdoor_unit.DrawingNumber)
                                Dim f As Boolean = False
                                Do
                                    f = False
                                    For Each o_unit As OutdoorUnit In _activeSystem.OutdoorUnits
                                        If o_unit.DrawingNumber = dn Then
                                            dn = TextTools.NumberIncrement(dn)
                                            f = True
                                            Exit For
                                        End If
                                    Next
                                Loop While f = True

                                outdoor_unit.DrawingNumber = dn
                                ' The source object also receives the new number.
                                tag.DrawingNumber = outdoor_unit.DrawingNumber
                            End If
                            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                ' In overseas mode the unit number is the count after Add, as for
                                ' palette units.
                                outdoor_unit.UnitNumber = _activeSystem.OutdoorUnits.Count
                            End If
                            shape_Image.Tag = outdoor_unit
                        ElseIf TypeOf shape_Image.Tag Is IndoorUnit Then
                            shape_Image.Pin = New SdoPoint((shape_Image.Pin.X \ 200) * 200 + 100, (shape_Image.Pin.Y \ 200) * 200 + 100)
                            Dim tag As IndoorUnit = shape_Image.Tag
                            ' Indoor copies with a Floor are refused with the same message and
                            ' cancel the batch.
                            If tag.Floor IsNot Nothing Then
                                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 85), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Me._shapeAddChainStopFlg = True
                                _sdoActivePage.ActionMode = SdoActionModes.None
                                Exit Sub
                            End If
                            ' The master lookup has no null test on its result. Division and image
                            ' then fall back as in the first pass.
                            tag.Master = FixedDatas.IndoorUnits.Item(tag.Master.Key)

                            If tag.Master IsNot Nothing Then
                                tag.MasterDivision = tag.Master.Division
                            End If
                            If tag.Master IsNot Nothing Then
                                shape_Image.Image = _root.ImageManager.GetImage(tag.Master.ImageKey)
                            ElseIf tag.MasterDivision IsNot Nothing Then
                                shape_Image.Image = _root.ImageManager.GetImage(tag.MasterDivision.ImageKey)
                            End If

                            ' Each attached controller reference (panel, main, main option, sub
                            ' and sub option) is swapped for the fixed record with the same key,
                            ' so the imported copy points at current data.
                            If tag.Panel IsNot Nothing Then
                                tag.Panel = FixedDatas.RemoteControllers.Item(tag.Panel.Key)
                            End If
                            If tag.MainRemoteController IsNot Nothing Then
                                tag.MainRemoteController = FixedDatas.RemoteControllers.Item(tag.MainRemoteController.Key)
                            End If
                            If tag.MainRmOption IsNot Nothing Then
                                tag.MainRmOption = FixedDatas.RemoteControllers.Item(tag.MainRmOption.Key)
                            End If
                            If tag.SubRemoteController IsNot Nothing Then
                                tag.SubRemoteController = FixedDatas.RemoteControllers.Item(tag.SubRemoteController.Key)
                            End If
                            If tag.SubRmOption IsNot Nothing Then
                                tag.SubRmOption = FixedDatas.RemoteControllers.Item(tag.SubRmOption.Key)
                            End If

                            Dim indoor_unit As IndoorUnit = _activeSystem.IndoorUnits.Add()
                            indoor_unit.Shape = shape_Image
                            ' Import copies the re-resolved tag into a fresh unit, after the
                            ' controller records were refreshed, so the unit gets the current
                            ' records.
                            indoor_unit.Import(tag, False)
                            If e.ActionType = ShapeEventActionTypes.Paste AndAlso indoor_unit.DrawingNumber <> "" Then
                                Dim dn As String = TextTools.NumberIncrement(indoor_unit.DrawingNumber)
                                Dim f As Boolean = False
                                Do
                                    f = False
                                    For Each i_unit As IndoorUnit In _activeSystem.IndoorUnits
                                        If i_unit.DrawingNumber = dn Then
                                            dn = TextTools.NumberIncrement(dn)
                                            f = True
                                            Exit For
                                        End If
                                    Next
                                Loop While f = True

                                indoor_unit.DrawingNumber = dn
                                tag.DrawingNumber = indoor_unit.DrawingNumber
                            End If
                            ' Instead of rejecting, as the first pass does for the same
                            ' conditions, an unusable division here swaps in the replacement model
                            ' that IndoorUnitChangeCheck finds.
                            If tag.MasterDivision.Usable(_activeSystem) = False Then
                                If _activeSystem.OutdoorUnitDivisionID > 0 Then
                                    Dim f_result As FixedIndoorUnit = Me.IndoorUnitChangeCheck(_activeSystem.OutdoorUnitDivisionID, indoor_unit.Master.ModelName)
                                    If f_result IsNot Nothing Then
                                        indoor_unit.Master = FixedDatas.IndoorUnits.Item(f_result.Key)
                                        indoor_unit.MasterDivision = FixedDatas.IndoorUnitDivisons.Item(f_result.DivisionKey)
                                    End If
                                ElseIf _activeSystem.IndoorUnits.Count > 0 Then
                                    '室内機が設置されている場合
                                    Dim temp_indoorunit As IndoorUnit = _activeSystem.IndoorUnits.ItemAt(0)
                                    ' The new unit is already in IndoorUnits, so this branch runs
                                    ' whenever the system has no fixed outdoor division. ItemAt(0)
                                    ' may be the new unit itself. The first candidate division
                                    ' with a replacement wins.
                                    For Each out_div_key As Integer In temp_indoorunit.MasterDivision.OutdoorUnitDivisions.Keys
                                        Dim f_result As FixedIndoorUnit = Me.IndoorUnitChangeCheck(out_div_key, indoor_unit.Master.ModelName)
                                        If f_result IsNot Nothing Then
                                            indoor_unit.Master = FixedDatas.IndoorUnits.Item(f_result.Key)
                                            indoor_unit.MasterDivision = FixedDatas.IndoorUnitDivisons.Item(f_result.DivisionKey)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            ' Only pasted units are renumbered to the end. Other action types keep
                            ' the Order that Import copied.
                            If e.ActionType = ShapeEventActionTypes.Paste Then
                                indoor_unit.Order = _activeSystem.IndoorUnits.Count
                            End If

                            shape_Image.Tag = indoor_unit
                        ElseIf TypeOf shape_Image.Tag Is IceThermalStorageUnit Then
                            shape_Image.Pin = New SdoPoint((shape_Image.Pin.X \ 200) * 200 + 100, (shape_Image.Pin.Y \ 200) * 200 + 100)
                            Dim tag As IceThermalStorageUnit = shape_Image.Tag
                            ' The storage unit's master is re-resolved by key before the image is
                            ' reloaded and the tag is imported into a fresh system object.
                            tag.Master = FixedDatas.IceThermalStorageUnits.Item(tag.Master.Key)
                            If tag.Master IsNot Nothing Then
                                shape_Image.Image = _root.ImageManager.GetImage(tag.Master.ImageKey)
                            End If

                            Dim indoor_unit As IceThermalStorageUnit = _activeSystem.IceThermalStorageUnits.Add()
                            indoor_unit.Shape = shape_Image
                            indoor_unit.Import(tag, False)

                            shape_Image.Tag = indoor_unit
                        ElseIf TypeOf shape_Image.Tag Is HeaderJoint Then
                            ' Copied headers, valves and power switches take fixed image names and
                            ' snap to the 10-unit grid with halves rounded to even.
                            shape_Image.Image = _root.ImageManager.GetImage("header_single")

                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                            Dim tag As HeaderJoint = shape_Image.Tag
                            If tag.Master IsNot Nothing Then
                                tag.Master = FixedDatas.HeaderJoints.Item(tag.Master.Key)
                            End If
                            Dim new_tag As HeaderJoint = _activeSystem.HeaderJoints.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(tag, False)
                            shape_Image.Tag = new_tag
                        ElseIf TypeOf shape_Image.Tag Is HRBox Then
                            Dim tag As HRBox = shape_Image.Tag
                            tag.Master = FixedDatas.HRBoxes.Item(tag.Master.Key)
                            ' The HR box image follows its port count: 4, 6 or 8. Any other count
                            ' keeps the existing image.
                            Select Case tag.Master.IndoorUnits
                                Case 4
                                    shape_Image.Image = _root.ImageManager.GetImage("hrbox_4port")
                                Case 6
                                    shape_Image.Image = _root.ImageManager.GetImage("hrbox_6port")
                                Case 8
                                    shape_Image.Image = _root.ImageManager.GetImage("hrbox_8port")
                            End Select
                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                            Dim new_hr As HRBox = _activeSystem.HRBoxes.Add()
                            new_hr.Shape = shape_Image
                            new_hr.Import(tag)
                            shape_Image.Tag = new_hr
                        ElseIf TypeOf shape_Image.Tag Is SolenoidValve Then
                            ' Pasted valves and kits are imported without the tube and capacity
                            ' checks that palette placement performs.
                            shape_Image.Image = _root.ImageManager.GetImage("solenoid_valve")
                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                            Dim tag As SolenoidValve = shape_Image.Tag
                            If tag.Master IsNot Nothing Then
                                tag.Master = FixedDatas.SolenoidValves.Item(tag.Master.Key)
                            End If
                            Dim new_tag As SolenoidValve = _activeSystem.SolenoidValves.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(tag)
                            shape_Image.Tag = new_tag
                        ElseIf TypeOf shape_Image.Tag Is CompoundSolenoidValve Then
                            shape_Image.Image = _root.ImageManager.GetImage("compound_solenoid_valve")
                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                            Dim tag As CompoundSolenoidValve = shape_Image.Tag
                            If tag.Master IsNot Nothing Then
                                tag.Master = FixedDatas.CompoundSolenoidValves.Item(tag.Master.Key)
                            End If
                            Dim new_tag As CompoundSolenoidValve = _activeSystem.CompoundSolenoidValves.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(tag)
                            shape_Image.Tag = new_tag
                        ElseIf TypeOf shape_Image.Tag Is SafetyShutoffValveKit Then
                            shape_Image.Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit")
                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                            Dim tag As SafetyShutoffValveKit = shape_Image.Tag
                            If tag.Master IsNot Nothing Then
                                tag.Master = FixedDatas.SafetyShutoffValveKits.Item(tag.Master.Key)
                            End If
                            Dim new_tag As SafetyShutoffValveKit = _activeSystem.SafetyShutoffValveKits.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(tag)
                            shape_Image.Tag = new_tag
                        ElseIf TypeOf shape_Image.Tag Is TripleBranch Then
                            Dim org_tag As TripleBranch = shape_Image.Tag
                            ' The image key comes from the copied branch itself, so its direction
                            ' is kept.
                            shape_Image.Image = _root.ImageManager.GetImage(org_tag.GetImageKey)
                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                            If org_tag.Master IsNot Nothing Then
                                org_tag.Master = FixedDatas.Branches.Item(org_tag.Master.Key)
                            End If
                            Dim new_tag As TripleBranch = _activeSystem.TripleBranches.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org_tag)
                            shape_Image.Tag = new_tag
                        ElseIf TypeOf shape_Image.Tag Is Reducer Then
                            Dim org_tag As Reducer = shape_Image.Tag

                            ' A copied reducer is re-imaged from its own image key, snapped, and
                            ' imported into a new reducer.
                            shape_Image.Image = _root.ImageManager.GetImage(org_tag.GetImageKey)
                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)

                            Dim new_tag As Reducer = _activeSystem.Reducers.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org_tag)
                            shape_Image.Tag = new_tag

                            ' Undo bookkeeping applies only when the reducer's first incoming item
                            ' is a Tube.
                            If org_tag.InItems.Count > 0 AndAlso TypeOf org_tag.InItems.Item(0) Is Tube Then

                                '2012/10/28 追加
                                'レデューサーがΔＬ、メイン50による配管サイズアップによるものならばUndoバッファユニットを作成する
                                Dim tempTube As Tube = org_tag.InItems.Item(0)
                                ' For a reducer whose incoming tube was sized up by ΔL, the new
                                ' reducer records both tube lengths so the size-up can be undone.
                                If tempTube.SizeUpedByDeltaL = True Then
                                    'ΔＬによるサイズアップの場合

                                    '2012/11/7　上流でデルタL上昇、下流でメイン削除時などに備え、フラグを上げておく
                                    '「１」のXMLロードに合わせ、ΔＬ時のIN_OUTいずれのUndoバッファも持たせるようする。

                                    new_tag.IsDeltaLSizeUpped = True
                                    ' The incoming length is recorded even when there is no
                                    ' outgoing tube.
                                    new_tag.UndoBufLength_IN = tempTube.Length

                                    If org_tag.OutItems.Count > 0 Then
                                        If TypeOf org_tag.OutItems.Item(0) Is Tube Then
                                            '下流配管も存在していれば
                                            new_tag.UndoBufLength_OUT = CType(org_tag.OutItems.Item(0), Tube).Length
                                            ' The reducer is remembered for undo only when an
                                            ' outgoing tube exists. The page's undo buffers are
                                            ' cleared in either case.
                                            _forDeltaLUndoReducer = new_tag
                                        End If
                                    End If
                                    '追加したレデューサー以外のバッファーを削除
                                    _sdoActivePage.UndoBuffers.Clear()
                                End If
                                ' The main-size-up case uses its own flag and field. Both cases
                                ' can apply to the same reducer, and then both write the same
                                ' incoming length.
                                If tempTube.SizeUpedByMain50 = True Then
                                    'メイン336までの配管サイズアップによるものならば
                                    new_tag.IsMain50SizeUpped = True
                                    new_tag.UndoBufLength_IN = tempTube.Length

                                    If org_tag.OutItems.Count > 0 Then
                                        If TypeOf org_tag.OutItems.Item(0) Is Tube Then
                                            '下流配管も存在していれば
                                            new_tag.UndoBufLength_OUT = CType(org_tag.OutItems.Item(0), Tube).Length
                                            ' _forMainUndoReducer is set under the same
                                            ' outgoing-tube condition as the ΔL field.
                                            _forMainUndoReducer = new_tag
                                        End If
                                    End If
                                    '追加したレデューサー以外のバッファーを削除
                                    _sdoActivePage.UndoBuffers.Clear()
                                End If
                            End If
                        ElseIf TypeOf shape_Image.Tag Is IntelligentController Then
                            ' Copied controllers keep document-level ownership: each is re-imaged,
                            ' centred with GetBlockCenter and imported into a new document entry.
                            Dim org As IntelligentController = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("intelligent_controller")
                            shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                            Dim new_tag As IntelligentController = _root.ActiveDocument.IntelligentControllers.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                            ' TubingSystem is assigned after Import, so the copy belongs to the
                            ' active system whatever Import carried over. The same order is used
                            ' for each controller kind below.
                            new_tag.TubingSystem = _activeSystem
                        ElseIf TypeOf shape_Image.Tag Is MultiController Then
                            Dim org As MultiController = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("multi_controller")
                            shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                            Dim new_tag As MultiController = _root.ActiveDocument.MultiControllers.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                            new_tag.TubingSystem = _activeSystem
                        ElseIf TypeOf shape_Image.Tag Is SystemController Then
                            Dim org As SystemController = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("system_controller")
                            shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                            Dim new_tag As SystemController = _root.ActiveDocument.SystemControllers.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                            new_tag.TubingSystem = _activeSystem
                        ElseIf TypeOf shape_Image.Tag Is GateWay Then
                            Dim org As GateWay = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("ammy_adapter")
                            shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                            Dim new_tag As GateWay = _root.ActiveDocument.GateWays.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                            new_tag.TubingSystem = _activeSystem
                        ElseIf TypeOf shape_Image.Tag Is ScheduleTimer Then
                            Dim org As ScheduleTimer = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("schedule_timer")
                            shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                            Dim new_tag As ScheduleTimer = _root.ActiveDocument.ScheduleTimers.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                            new_tag.TubingSystem = _activeSystem
                        ElseIf TypeOf shape_Image.Tag Is ComunicationAdapter Then
                            Dim org As ComunicationAdapter = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("communication_adapter")
                            shape_Image.Pin = GetBlockCenter(shape_Image.Pin)
                            Dim new_tag As ComunicationAdapter = _root.ActiveDocument.ComunicationAdapters.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                            new_tag.TubingSystem = _activeSystem
                        ElseIf TypeOf shape_Image.Tag Is PowerSwitch Then
                            ' Unlike palette placement, a pasted power switch is bound without
                            ' checking PowerWiringSupported.
                            Dim org As PowerSwitch = shape_Image.Tag
                            shape_Image.Image = _root.ImageManager.GetImage("power_switch")

                            shape_Image.Pin = New SdoPoint(Math.Round(shape_Image.Pin.X / 10) * 10, Math.Round(shape_Image.Pin.Y / 10) * 10)
                            Dim new_tag As PowerSwitch = _activeSystem.PowerSwitches.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org)
                            shape_Image.Tag = new_tag
                        ElseIf TypeOf shape_Image.Tag Is ControllerAdaptor Then
                            Dim org_tag As ControllerAdaptor = shape_Image.Tag

                            ' Controller adaptors snap to the 200-unit cell centre, like units.
                            shape_Image.Pin = New SdoPoint((shape_Image.Pin.X \ 200) * 200 + 100, (shape_Image.Pin.Y \ 200) * 200 + 100)
                            ' The master is re-resolved without a null test, while the option
                            ' master is re-resolved only when present.
                            org_tag.Master = FixedDatas.ControllerAdaptors.Item(org_tag.Master.Key)
                            If org_tag.Master IsNot Nothing Then
                                shape_Image.Image = _root.ImageManager.GetImage(org_tag.Master.ImageName)
                            End If
                            If org_tag.AdaptorOptionMaster IsNot Nothing Then
                                org_tag.AdaptorOptionMaster = FixedDatas.ControllerAdaptors.Item(org_tag.AdaptorOptionMaster.Key)
                            End If
                            Dim new_tag As ControllerAdaptor = _activeSystem.ControllerAdaptors.Add()
                            new_tag.Shape = shape_Image
                            new_tag.Import(org_tag, False)
                            shape_Image.Tag = new_tag

                        End If
                        ' Every image shape is refreshed, including those left unbound, so the new
                        ' pin and image are drawn.
                        shape_Image.Refresh()

                    Case SdoShapeTypes.テキスト
                        Dim trSkip As Boolean = False

                        ' When shapes are grouped, a length label owned by a Tube is taken off the
                        ' page instead of becoming a free comment.
                        If (e.ActionType = ShapeEventActionTypes.Group AndAlso TypeOf child_shape.Tag Is Comment) Then
                            Dim tempComment As Comment = CType(child_shape.Tag, Comment)

                            If tempComment.Status = CommentStatusKeys.Tube_LengthText Then
                                '接続表示だったら
                                If TypeOf tempComment.OwnerObject Is Tube Then
                                    '線にくっ付いている接続表示なので、コメントとして追加しない
                                    _sdoActivePage.Shapes.Remove(child_shape, True)
                                    trSkip = True
                                End If
                            End If
                        End If

                        If trSkip = False Then
                            ' Every other text shape becomes a Comment of the system. Status and
                            ' owner are copied from an existing Comment tag, and a plain text
                            ' defaults to Normal with no owner.
                            Dim new_comment As Comment = _activeSystem.Comments.Add
                            If TypeOf child_shape.Tag Is Comment Then
                                Dim tempComment As Comment = CType(child_shape.Tag, Comment)
                                new_comment.Status = tempComment.Status
                                If Not tempComment.OwnerObject Is Nothing Then
                                    new_comment.OwnerObject = tempComment.OwnerObject
                                Else
                                    new_comment.OwnerObject = Nothing
                                End If
                            Else
                                new_comment.Status = CommentStatusKeys.Normal
                                new_comment.OwnerObject = Nothing

                            End If
                            new_comment.Shape = CType(child_shape, SdoTextShape)
                            child_shape.Tag = new_comment

                            ' The layer follows the current input mode, so free text is shown and
                            ' hidden with that mode's drawing. Other modes leave the layer
                            ' unchanged.
                            Select Case _inputMode
                                Case InputModeTypes.冷媒配管
                                    child_shape.LayerKey = ReservedLayerKeys.FreeText_RefrigerantTubing
                                Case InputModeTypes.操作配線
                                    child_shape.LayerKey = ReservedLayerKeys.FreeText_ControlWiring
                                Case InputModeTypes.電源配線
                                    child_shape.LayerKey = ReservedLayerKeys.FreeText_PowerSupplyWiring
                            End Select

                            ' Typed-in text opens the editor. A dismissed editor or an empty text
                            ' cancels the batch, and only non-empty text is moved in Z order.
                            If e.ActionType = ShapeEventActionTypes.Input Then
                                If Me.EditFreeText(child_shape.Pin, CType(child_shape, SdoTextShape)) = True Then
                                    If CType(child_shape, SdoTextShape).Text.Length = 0 Then
                                        e.Cancel = True
                                    Else
                                        child_shape.ZOrder(1) 'zオーダーの設定
                                    End If
                                Else
                                    e.Cancel = True
                                End If
                            Else
                                ' Pasted or grouped text skips the editor and only gets its Z
                                ' order set.
                                child_shape.ZOrder(1)
                            End If
                        End If

                    Case SdoShapeTypes.直角ポリライン
                        ' The polyline is initialised before the mode is examined, so it is
                        ' initialised in every input mode.
                        InitializeSpgSdoPolylineShape(child_shape, InputModeTypes.None, 0)

                        Select Case _inputMode
                            Case InputModeTypes.冷媒配管

                                If _root.HRBoxSupported Then
                                    Dim new_tube As Tube = Me.AddTubeByShape(child_shape)
                                    ' HRBoxConnectingCheck returning True means the tube cannot be
                                    ' kept. The tube is removed from the system if AddTubeByShape
                                    ' added it, and the batch is cancelled.
                                    If Me.HRBoxConnectingCheck(new_tube) = True Then
                                        If _activeSystem.Tubes.Contains(new_tube.Key) Then
                                            _activeSystem.Tubes.Remove(new_tube)
                                        End If
                                        e.Cancel = True

                                    End If
                                Else
                                    ' Without HR box support, the tube is added with no connection
                                    ' check.
                                    Me.AddTubeByShape(child_shape)
                                End If
                        End Select

                        ' The Z order is set for every right-angle polyline, whether or not it
                        ' became a tube.
                        child_shape.ZOrder(1)

                    Case SdoShapeTypes.ポリライン
                        ' Free polylines become control wires or power wires only in those input
                        ' modes. In any other mode they are neither initialised nor bound.
                        Select Case _inputMode
                            Case InputModeTypes.操作配線
                                InitializeSpgSdoPolylineShape(child_shape, InputModeTypes.None, 0)
                                Me.AddControlWireByShape(child_shape)
                            Case InputModeTypes.電源配線
                                InitializeSpgSdoPolylineShape(child_shape, InputModeTypes.None, 0)
                                Me.AddPowerSupplyWireByShape(child_shape)
                        End Select
                End Select
            Next
        End If

    End Sub

#End Region


#End Region
#End Region
#End Region

#Region "Functions"


#Region "Tubing"

#Region "SdoInputMode_Tubing"

#Region "_sdoActivePage"

#End Region

#End Region

#End Region
#End Region

End Class

' Builds the main window's equipment selection tree, then keeps the tree's expanded state across
' rebuilds. RefreshComponentTreeView_OS first records the full paths of expanded nodes in a
' Collection through SaveExpandListViewItemPath. It then clears the tree and refills it from the
' fixed data tables, filtered by the active system's outdoor unit division, drawing mode, document
' region and frequency cycle. At the end, RestoreExpandListViewItemPath re-expands any rebuilt
' node whose path text matches a saved one. Node Tags carry the fixed data item, ShapeTagItem or
' InputModeTypes value that selection code reads. MenuClickPreRoutine hides an open text editor
' and repaints before a menu command runs.
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Aspose.Pdf
Imports Aspose.Pdf.Kit
Imports System.Drawing.Imaging
Imports C1.Win.C1Pdf
Imports C1.C1Excel
Imports System.Drawing.Printing
Imports System.Environment
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Drawing
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.Drawing.MiscTools

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    '-----------------------------------------------------------------------
    ' 機器選択ツリービューへ機種データをセットする
    '-----------------------------------------------------------------------
    Protected Sub RefreshComponentTreeView_OS()

        ' These four variables are reused for several roles. tubingNode holds each top-level group
        ' in turn: tubing tools, the PAC/GHP group, the connection pipe group, the controller
        ' group, the comment node and the print range node. unitNode holds a category node,
        ' modelNode a division node, and modelItemNode a leaf.
        Dim tubingNode As TreeNode = Nothing
        Dim unitNode As TreeNode = Nothing
        Dim modelNode As TreeNode = Nothing
        Dim modelItemNode As TreeNode = Nothing
        Dim shapeTag As ShapeTagItem

        ' Holds the full paths of expanded nodes, with each path also used as its key, so that the
        ' state can be replayed after the rebuild.
        Dim col As Collection = New Collection


        ' This flag is never reassigned in this method, so each test of it below takes its True
        ' branch.
        Dim bVisible As Boolean = True

        ' The cancel flag applies to one refresh only. When it is set, nothing is saved and the
        ' flag is cleared, so col stays empty and the restore step adds no expansions beyond the
        ' defaults set while building.
        If _treeViewRestoreCancel = False Then
            SaveExpandListViewItemPath(equipmentTreeView.Nodes, col)
        Else
            _treeViewRestoreCancel = False
        End If


        ' SuspendLayout and BeginUpdate must always be matched by EndUpdate and ResumeLayout. The
        ' two early exits below do this themselves.
        Me.SuspendLayout()


        equipmentTreeView.BeginUpdate()

        ' The tree is rebuilt from scratch on every call, so any node state not kept in col is
        ' lost.
        equipmentTreeView.Nodes.Clear()

        ' With no document or system, the tree is left empty and the saved paths are discarded.
        If _root.ActiveDocument Is Nothing Then
            equipmentTreeView.EndUpdate()
            Me.ResumeLayout()
            Exit Sub
        End If
        If _root.ActiveDocument.ActiveSystem Is Nothing Then
            equipmentTreeView.EndUpdate()
            Me.ResumeLayout()
            Exit Sub
        End If

        ' Tubing tools appear only once a division is chosen. In 系統図 mode the child tags are
        ' InputModeTypes values. Otherwise free pipe is an input mode while the up/down and riser
        ' items are ShapeTagItems, so tag readers must handle both kinds.
        If _activeSystem.OutdoorUnitDivisionID > 0 Then

            '冷媒配管
            '--------------------------------------
            If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                tubingNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 1))
                tubingNode.ImageKey = "toolbox_drawline"
                tubingNode.SelectedImageKey = tubingNode.ImageKey
                modelItemNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_配管))
                modelItemNode.ImageKey = "input_tube"
                modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                modelItemNode.Tag = InputModeTypes.冷媒配管

                modelItemNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_操作配線))
                modelItemNode.ImageKey = "input_controlwire"
                modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                modelItemNode.Tag = InputModeTypes.操作配線
            Else
                tubingNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 2))
                tubingNode.ImageKey = "toolbox_drawline"
                tubingNode.SelectedImageKey = tubingNode.ImageKey
                modelItemNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_配管))
                modelItemNode.ImageKey = "input_tube_free"
                modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                modelItemNode.Tag = InputModeTypes.冷媒配管_フリー

                modelItemNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 3))
                modelItemNode.ImageKey = "toolbox_updown"
                modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                shapeTag = New ShapeTagItem(ObjectTypeKeys.立上り立下がり, Nothing)
                modelItemNode.Tag = shapeTag
                modelItemNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 4))
                modelItemNode.ImageKey = "toolbox_riser"
                modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                shapeTag = New ShapeTagItem(ObjectTypeKeys.ライザー, Nothing)
                modelItemNode.Tag = shapeTag
            End If

            tubingNode.Expand()

        End If

        ' Divisions already placed in the tree. The list is shared by both usage passes and by the
        ' folder grouping below, so a division gathered early with its folder is skipped when the
        ' outer loop reaches it later.
        Dim existItems As New List(Of FixedOutdoorUnitDivision)

        Dim firstItem As TreeNode = Nothing
        ' Pass 1 builds the PAC outdoor units, ice storage units and indoor units. Pass 2 builds
        ' the same sections for GHP, except ice storage.
        For usageIndex As Integer = 1 To 2

            ' Cleared so that neither the tubing tool node nor the previous pass's PAC group
            ' becomes the parent of this pass's nodes.
            tubingNode = Nothing

            unitNode = Nothing

            firstItem = Nothing

            For Each fixedOUD As FixedOutdoorUnitDivision In Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnitDivisions

                'すでに追加した外機区分は無視
                If existItems.Contains(fixedOUD) Then
                    Continue For
                End If

                'PAC or GHPの種別でフィルタ
                If fixedOUD.Type <> If(usageIndex = 1, EnergyTypes.PAC, EnergyTypes.GHP) Then
                    Continue For
                End If

                Dim [structure] As TreeNode = Nothing

                Dim folderDivisions As New List(Of FixedOutdoorUnitDivision)

                '地域コード名を含みいている場合
                If fixedOUD.FolderName.Length > 0 Then

                    ' The four listed region folders match no case action, so they are kept
                    ' without a region check. Any other folder name must equal the document's
                    ' region key with underscores turned into spaces (a key A_B compares as "A
                    ' B"); otherwise the division is skipped.
                    Select Case fixedOUD.FolderName
                        Case Lorvolin.DocumentObjects.RegionKeys.Europe.ToString, Lorvolin.DocumentObjects.RegionKeys.General_area_50Hz.ToString.Replace("_", " "), Lorvolin.DocumentObjects.RegionKeys.Oceania.ToString, Lorvolin.DocumentObjects.RegionKeys.General_area_60Hz.ToString.Replace("_", " ")

                        Case Else
                            If _root.ActiveDocument.Properties.RegionKey.ToString.Replace("_", " ") <> fixedOUD.FolderName Then
                                Continue For
                            End If
                    End Select

                    ' Collects every not-yet-placed division with the same folder and energy type.
                    ' This emits a folder's divisions together, in fixed-data order, at the point
                    ' where the first one is met.
                    For Each eachFixedOUD As FixedOutdoorUnitDivision In Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnitDivisions

                        If existItems.Contains(eachFixedOUD) Then
                            Continue For
                        End If

                        If (eachFixedOUD.FolderName = fixedOUD.FolderName) AndAlso (eachFixedOUD.Type = fixedOUD.Type) Then

                            folderDivisions.Add(eachFixedOUD)

                        End If
                    Next
                Else
                    folderDivisions.Add(fixedOUD)
                End If

                [structure] = Nothing


                For Each oud As FixedOutdoorUnitDivision In folderDivisions

                    ' Marked as placed before the visibility checks, so hidden members of a folder
                    ' are not reconsidered by the outer loop.
                    existItems.Add(oud)

                    Dim showDivision As Boolean = False

                    ' With no division chosen, only divisions that are not hidden and have
                    ' MainUnitKey 0 are offered. With a division chosen, e.g. ID 12, the division
                    ' with Key 12 and any division whose MainUnitKey is 12 are shown, and HideFlg
                    ' is not consulted.
                    If _activeSystem.OutdoorUnitDivisionID = 0 Then
                        If oud.HideFlg = False And oud.MainUnitKey = 0 Then
                            showDivision = True
                        End If
                    Else
                        If oud.Key = _activeSystem.OutdoorUnitDivisionID Then
                            showDivision = True
                        ElseIf oud.MainUnitKey = _activeSystem.OutdoorUnitDivisionID Then
                            showDivision = True
                        End If
                    End If

                    ' Password-managed divisions are hidden unless the active document is in
                    ' manager mode. This overrides the result above.
                    If oud.PasswordManegement AndAlso _documents.ActiveItem.Properties.ManagerMode = False Then
                        showDivision = False
                    End If

                    If showDivision Then

                        modelNode = Nothing

                        If oud.Usable(_activeSystem) Then
                            For Each ud As FixedOutdoorUnit In Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnits

                                ' A unit qualifies when its FrequencyKey is 0 (any cycle) or
                                ' equals the document cycle, it belongs to this division, it is
                                ' not marked Unselect, and it is either allowed standalone or the
                                ' system already has outdoor units.
                                If (ud.FrequencyKey = 0 Or ud.FrequencyKey = _root.ActiveDocument.Properties.Cycle) AndAlso
                                    ud.DivisionKey = oud.Key AndAlso Not ud.Unselect AndAlso
                                    (Not ud.ForbidStandAlone Or _activeSystem.OutdoorUnits.Count > 0) Then

                                    ' The division node is created only when its first qualifying
                                    ' unit is found, so a division with no matching units adds no
                                    ' node at all.
                                    If modelNode Is Nothing Then

                                        If bVisible Then
                                            ' With no division chosen, a top-level PAC or GHP
                                            ' group node is created once per pass and expanded.
                                            ' With a division chosen, no group is made here.
                                            If _activeSystem.OutdoorUnitDivisionID = 0 Then
                                                If tubingNode Is Nothing Then
                                                    If usageIndex = 1 Then
                                                        tubingNode = equipmentTreeView.Nodes.Add("PAC")

                                                        tubingNode.ImageKey = "toolbox_outdoorunit_pac"
                                                    Else
                                                        tubingNode = equipmentTreeView.Nodes.Add("GHP")
                                                        tubingNode.ImageKey = "toolbox_outdoorunit_ghp"
                                                    End If
                                                    tubingNode.SelectedImageKey = tubingNode.ImageKey
                                                End If
                                                tubingNode.Expand()
                                            End If
                                        Else
                                            tubingNode = Nothing
                                        End If

                                        ' The outdoor unit category node is created once per pass.
                                        ' It nests under the PAC/GHP group when one exists;
                                        ' otherwise it goes at the top level with the energy
                                        ' type's icon.
                                        If unitNode Is Nothing Then
                                            If tubingNode IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivisionID = 0 Then
                                                unitNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機))
                                                unitNode.ImageKey = tubingNode.ImageKey
                                            Else
                                                unitNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機))
                                                If usageIndex = 1 Then
                                                    unitNode.ImageKey = "toolbox_outdoorunit_pac"
                                                Else
                                                    unitNode.ImageKey = "toolbox_outdoorunit_ghp"
                                                End If
                                            End If
                                            unitNode.SelectedImageKey = unitNode.ImageKey
                                            unitNode.Expand()

                                            ' The first outdoor category created in a pass is
                                            ' expanded after the division loop.
                                            If firstItem Is Nothing Then
                                                firstItem = unitNode
                                            End If

                                        End If
                                        ''機種項目選択ノードの追加(ex:ガイア/マルチ)
                                        modelNode = unitNode.Nodes.Add(oud.Text)
                                        modelNode.Tag = oud
                                        modelNode.ImageKey = oud.ImageKey
                                        modelNode.SelectedImageKey = modelNode.ImageKey
                                    End If

                                    ' Leaf nodes carry the FixedOutdoorUnit itself as Tag. Parent
                                    ' division nodes carry the FixedOutdoorUnitDivision.
                                    modelItemNode = modelNode.Nodes.Add(ud.Text)
                                    modelItemNode.Tag = ud
                                    modelItemNode.ImageKey = ud.ImageKey
                                    modelItemNode.SelectedImageKey = modelItemNode.ImageKey

                                    If [structure] IsNot Nothing Then
                                        If [structure].ImageKey.Length = 0 Then
                                            [structure].ImageKey = modelItemNode.ImageKey
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                Next oud

                If [structure] IsNot Nothing Then
                    [structure].Expand()
                End If
            Next

            If firstItem IsNot Nothing Then
                firstItem.Expand()
            End If


            ' Ice thermal storage units are listed only in the PAC pass and only when a division
            ' is chosen.
            If usageIndex = 1 Then

                ' Reset so the storage units get their own category node instead of joining the
                ' outdoor unit node.
                unitNode = Nothing

                If _activeSystem.OutdoorUnitDivisionID > 0 Then

                    '現在の外機区分の室外機と適合する蓄熱槽を検索
                    If _activeSystem.OutdoorUnitDivision.IceThermalStorageUnitBitFlg > 0 Then

                        For Each iceCapacity As FixedIceThermalStorageUnit In FixedDatas.IceThermalStorageUnits
                            '蓄熱槽フラグが含まれている場合に表示
                            If (_activeSystem.OutdoorUnitDivision.IceThermalStorageUnitBitFlg And iceCapacity.Key) > 0 Then

                                If bVisible Then

                                    ' A division is always chosen inside this branch, so this test
                                    ' fails and the storage category node goes at the top level.
                                    If tubingNode Is Nothing And _activeSystem.OutdoorUnitDivisionID = 0 Then
                                        If usageIndex = 1 Then
                                            tubingNode = equipmentTreeView.Nodes.Add("PAC")
                                        Else
                                            tubingNode = equipmentTreeView.Nodes.Add("GHP")
                                        End If
                                    End If
                                Else
                                    tubingNode = Nothing
                                End If

                                If unitNode Is Nothing Then
                                    If tubingNode Is Nothing Then
                                        unitNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽))
                                    Else
                                        unitNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽))
                                    End If
                                    unitNode.ImageKey = "toolbox_iceunit"
                                End If

                                modelItemNode = unitNode.Nodes.Add(iceCapacity.ModelName)
                                modelItemNode.Tag = iceCapacity
                                modelItemNode.ImageKey = iceCapacity.ImageKey
                                modelItemNode.SelectedImageKey = modelItemNode.ImageKey

                            End If
                        Next
                    End If

                End If

                If unitNode IsNot Nothing Then
                    unitNode.Expand()
                End If

            End If

            ' Reset so the indoor units get their own category node.
            unitNode = Nothing

            Dim limitedCapacity As Integer = 0
            Dim maxIndoorUnitCap As Integer = 0

            ' The limits come from the typical master outdoor unit. A value of 0 means no limit,
            ' which is the case while the system has no outdoor units.
            If _activeSystem.OutdoorUnits.Count > 0 Then

                limitedCapacity = _activeSystem.OutdoorUnits.Typical.Master.LimitedCapacity

                maxIndoorUnitCap = _activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnitCapacity

            End If

            '室内機
            '----------------------------------------------------
            For Each indoorDivision As FixedIndoorUnitDivision In Lorvolin.FixedDataObjects.FixedDatas.IndoorUnitDivisons

                If indoorDivision.Type = If(usageIndex = 1, EnergyTypes.PAC, EnergyTypes.GHP) AndAlso indoorDivision.Usable(_activeSystem) Then

                    ' modelItemNode also marks that this indoor division has no node yet. It is
                    ' set to a leaf after the first unit is added, so later units reuse the same
                    ' modelNode.
                    modelItemNode = Nothing

                    For Each indoor As FixedIndoorUnit In Lorvolin.FixedDataObjects.FixedDatas.IndoorUnits

                        ' Size filter example: with limitedCapacity 0 and maxIndoorUnitCap 56,
                        ' units of size 28 and 56 pass and 71 does not. With limitedCapacity 45,
                        ' only size 45 passes, and it must also be within the maximum when one is
                        ' set.
                        If (indoor.FrequencyKey = 0 Or indoor.FrequencyKey = _root.ActiveDocument.Properties.Cycle) AndAlso
                            (indoor.DivisionKey = indoorDivision.Key And Not indoor.HideFlg) AndAlso
                            ((limitedCapacity = 0 Or indoor.UnitSize = limitedCapacity) And
                            (maxIndoorUnitCap = 0 Or indoor.UnitSize <= maxIndoorUnitCap)) Then


                            Dim addMe As Boolean = True

                            ' Once the system has outdoor units, indoor units that list the
                            ' current division as unselectable are left out.
                            If _activeSystem.OutdoorUnits.Count > 0 Then

                                If indoor.UnSelectableOutdoorUnitDivisions IsNot Nothing Then

                                    If indoor.UnSelectableOutdoorUnitDivisions.ContainsKey(_activeSystem.OutdoorUnitDivisionID) Then

                                        addMe = False

                                    End If
                                End If

                            End If

                            If addMe Then
                                If modelItemNode Is Nothing Then


                                    If bVisible Then
                                        If tubingNode Is Nothing And _activeSystem.OutdoorUnitDivisionID = 0 Then
                                            If usageIndex = 1 Then
                                                tubingNode = equipmentTreeView.Nodes.Add("PAC")
                                            Else
                                                tubingNode = equipmentTreeView.Nodes.Add("GHP")
                                            End If
                                        End If
                                    Else
                                        tubingNode = Nothing
                                    End If

                                    ' Like the outdoor category, the indoor category node is
                                    ' created once per pass, under the PAC/GHP group when that
                                    ' exists.
                                    If unitNode Is Nothing Then
                                        If tubingNode Is Nothing Then
                                            unitNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機))
                                        Else
                                            unitNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機))
                                        End If
                                        unitNode.ImageKey = "toolbox_indoorunit"
                                        unitNode.SelectedImageKey = unitNode.ImageKey
                                    End If

                                    modelNode = unitNode.Nodes.Add(indoorDivision.Text)
                                    modelNode.Tag = indoorDivision
                                    modelNode.ImageKey = indoorDivision.ImageKey
                                    modelNode.SelectedImageKey = modelNode.ImageKey
                                End If
                                ' Indoor leaves carry the FixedIndoorUnit; their division node
                                ' carries the FixedIndoorUnitDivision.
                                modelItemNode = modelNode.Nodes.Add(indoor.Text)
                                modelItemNode.Tag = indoor
                                modelItemNode.ImageKey = indoor.ImageKey
                                modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                            End If
                        End If
                    Next

                End If
            Next

            If unitNode IsNot Nothing Then
                unitNode.Expand()
            End If

        Next

        '連結管
        '連結管選択ノードの追加(OUD 0,VIRTUALモード時は非表示)
        If _activeSystem.OutdoorUnitDivisionID <> 0 Then
            ' Connection pipe fittings are offered only when a division is chosen, because every
            ' item below reads the division's group keys and flags.
            tubingNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 460))
            tubingNode.ImageKey = "toolbox_branch"
            tubingNode.SelectedImageKey = tubingNode.ImageKey

            'ヘッダー
            If _activeSystem.DrawingMode = DrawingModeKeys.系統図 AndAlso _activeSystem.OutdoorUnitDivision.HeaderBranchGroupKey > 0 Then

                ' Only the first header joint in the division's header group is used, because of
                ' the Exit For.
                For Each headerJoint As FixedHeaderJoint In Lorvolin.FixedDataObjects.FixedDatas.HeaderJoints

                    If headerJoint.GroupID = _activeSystem.OutdoorUnitDivision.HeaderBranchGroupKey Then

                        modelNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー))
                        modelNode.ImageKey = "toolbox_header"
                        modelNode.SelectedImageKey = modelNode.ImageKey
                        modelNode.Tag = FixedDatas.HeaderJoints.ItemAt(0)
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.ヘッダー, headerJoint)
                        modelNode.Tag = shapeTag

                        ' The first child shares the parent's ShapeTagItem. The "x2" child gets
                        ' its own tag with Count 2, so changing one tag does not affect the other.
                        modelItemNode = modelNode.Nodes.Add(modelNode.Text)
                        modelItemNode.ImageKey = modelNode.ImageKey
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        modelItemNode.Tag = shapeTag

                        modelItemNode = modelNode.Nodes.Add(modelNode.Text & "x2")
                        modelItemNode.ImageKey = modelNode.ImageKey
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.ヘッダー, headerJoint)
                        shapeTag.Count = 2
                        modelItemNode.Tag = shapeTag
                        modelNode.Expand()
                        Exit For
                    End If
                Next

            End If

            '電磁弁キット
            If _activeSystem.OutdoorUnitDivision.Is3way Then

                modelNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁))
                modelNode.ImageKey = "toolbox_svkit"
                modelNode.SelectedImageKey = modelNode.ImageKey
                ' The solenoid valve node carries the first solenoid valve in the fixed data, not
                ' one chosen by division.
                modelNode.Tag = FixedDatas.SolenoidValves.ItemAt(0)

                If _activeSystem.OutdoorUnitDivision.CompoundSolenoidValveGroupKey > 0 Then
                    '集合弁
                    modelNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁))
                    modelNode.ImageKey = "toolbox_csvkit"
                    modelNode.SelectedImageKey = modelNode.ImageKey
                    ' Likewise, this node takes the first compound solenoid valve entry.
                    modelNode.Tag = FixedDatas.CompoundSolenoidValves.ItemAt(0)
                End If

                'HRBOX
                If FixedDatas.HRBoxSupported AndAlso _activeSystem.DrawingMode = DrawingModeKeys.系統図 AndAlso _activeSystem.OutdoorUnitDivision.HRBoxGroupKey > 0 Then
                    ' The HR Box parent has no Tag and only groups the boxes. Each child's tag
                    ' Count is set to that box's IndoorUnits value.
                    modelNode = tubingNode.Nodes.Add("HR Box")
                    modelNode.ImageKey = "toolbox_hrbox"
                    modelNode.SelectedImageKey = modelNode.ImageKey
                    modelNode.Tag = Nothing
                    For Each hrbox As FixedHRBox In FixedDatas.HRBoxes
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.HRBox, hrbox)
                        shapeTag.Count = hrbox.IndoorUnits

                        ' Boxes with SetFlag get a fixed "4x2 port type" label and the "_w" icon.
                        ' Others show their own indoor unit count as the port count.
                        If hrbox.SetFlag Then
                            modelItemNode = modelNode.Nodes.Add(hrbox.ModelName & " ( 4x2 port type)")
                        Else
                            modelItemNode = modelNode.Nodes.Add(hrbox.ModelName & " (" & hrbox.IndoorUnits.ToString & " port type)")
                        End If
                        modelItemNode.ImageKey = If(hrbox.SetFlag, "toolbox_hrbox_w", "toolbox_hrbox")
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        modelItemNode.Tag = shapeTag
                    Next
                End If
            End If

            'Tジョイント
            If _activeSystem.OutdoorUnitDivision.AllowTriple Then

                ' Only the first triple branch in the division's branch group is used. Its tag
                ' goes on the parent, and each of the four children has its own tag.
                For Each bf As FixedBranch In FixedDatas.Branches
                    If bf.GroupKey = _activeSystem.OutdoorUnitDivision.BranchGroupKey And bf.IsTriple Then
                        modelNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 464))
                        modelNode.ImageKey = "toolbox_triple_left"
                        modelNode.SelectedImageKey = modelNode.ImageKey
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.トリプル, bf)
                        modelNode.Tag = shapeTag

                        'triple left
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.トリプル, bf)
                        ' Count distinguishes the orientations: 1 left, 2 top, 3 right and 4
                        ' bottom, matching the child labels and icons.
                        shapeTag.Count = 1
                        modelItemNode = modelNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 465))
                        modelItemNode.ImageKey = "toolbox_triple_left"
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        modelItemNode.Tag = shapeTag

                        'triple top
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.トリプル, bf)
                        shapeTag.Count = 2
                        modelItemNode = modelNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 466))
                        modelItemNode.ImageKey = "toolbox_triple_top"
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        modelItemNode.Tag = shapeTag

                        'triple right
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.トリプル, bf)
                        shapeTag.Count = 3
                        modelItemNode = modelNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 467))
                        modelItemNode.ImageKey = "toolbox_triple_right"
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        modelItemNode.Tag = shapeTag

                        'triple bottom
                        shapeTag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.トリプル, bf)
                        shapeTag.Count = 4
                        modelItemNode = modelNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 468))
                        modelItemNode.ImageKey = "toolbox_triple_bottom"
                        modelItemNode.SelectedImageKey = modelItemNode.ImageKey
                        modelItemNode.Tag = shapeTag
                        Exit For
                    End If
                Next

            End If

            ' The ball valve is always offered in this section. Its tag has no fixed data item.
            modelNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ))
            modelNode.ImageKey = "toolbox_ballvalve"
            modelNode.SelectedImageKey = modelNode.ImageKey
            modelNode.Tag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.ボールバルブ, Nothing)

            ' Is3way picks the valve kit offered: 3-way divisions get the solenoid kit above, and
            ' all others get the gas pipe valve kit here.
            If Not _activeSystem.OutdoorUnitDivision.Is3way Then

                'RAP弁キット
                modelNode = tubingNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット))
                modelNode.ImageKey = "rap_valve"
                modelNode.SelectedImageKey = modelNode.ImageKey
                modelNode.Tag = New ShapeTagItem(PpgGlobalModule.ObjectTypeKeys.ガス管弁キット, Nothing)

            End If

            tubingNode.Expand()

            If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                'コントローラ
                tubingNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 504))
                tubingNode.ImageKey = "seripara_io"
                tubingNode.SelectedImageKey = tubingNode.ImageKey

                ' Adapters that are hidden or marked as RAC options are not listed.
                For Each fca As FixedControllerAdaptor In FixedDatas.ControllerAdaptors
                    If fca.HideFlag = False AndAlso fca.IsRacOption = False Then
                        modelNode = tubingNode.Nodes.Add(fca.Text)
                        modelNode.Tag = fca
                        modelNode.ImageKey = fca.ImageName
                        modelNode.SelectedImageKey = fca.ImageName
                    End If
                Next
                ' Called with the controller group node, before that node is expanded.
                AddControllerNodes(tubingNode)

                tubingNode.Expand()

            End If

            ' The comment tool node is top-level, and its Tag is an input mode rather than a
            ' shape.
            tubingNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_コメント))
            tubingNode.Tag = InputModeTypes.テキスト
            tubingNode.ImageKey = "toolbox_text"
            tubingNode.SelectedImageKey = tubingNode.ImageKey


        End If



        ' The print range tool depends only on the drawing mode, so it also appears when no
        ' division is chosen.
        If _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then
            'Print Area Set
            tubingNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_印刷範囲設定))
            tubingNode.Tag = InputModeTypes.印刷範囲
            tubingNode.ImageKey = "toolbox_PrintRange"
            tubingNode.SelectedImageKey = tubingNode.ImageKey
        End If

        ' Runs after every node exists, because matching is done by full path text. Restoring only
        ' expands nodes and never collapses those expanded by default while building.
        RestoreExpandListViewItemPath(equipmentTreeView.Nodes, col)

        equipmentTreeView.EndUpdate()

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Walks the whole tree depth first and records the FullPath of each expanded node. It visits
    ''' children even under collapsed nodes, so their expanded state is also kept.
    ''' </summary>
    Private Sub SaveExpandListViewItemPath(ByVal nodes As TreeNodeCollection, ByVal pathCollection As Collection)

        For Each node As TreeNode In nodes

            If node.IsExpanded Then
                Dim fullPath As String = node.FullPath

                ' Collection.Add throws on a duplicate key. Sibling nodes with the same text share
                ' a full path, so the path is checked first.
                If pathCollection.Contains(fullPath) = False Then
                    pathCollection.Add(fullPath, node.FullPath, Nothing, Nothing)
                End If
            End If

            If node.Nodes.Count > 0 Then
                SaveExpandListViewItemPath(node.Nodes, pathCollection)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Depth-first counterpart of the save step. Only nodes that have children are checked, since a
    ''' leaf's expansion has no visible effect.
    ''' </summary>
    Private Sub RestoreExpandListViewItemPath(ByVal nodes As TreeNodeCollection, ByVal pathCollection As Collection)

        For Each node As TreeNode In nodes

            If node.Nodes.Count > 0 Then
                Dim fullPath As String = node.FullPath
                If pathCollection.Contains(fullPath) Then
                    node.Expand()
                End If

                RestoreExpandListViewItemPath(node.Nodes, pathCollection)
            End If
        Next

    End Sub

    '------------------------------------------------------------------------------
    'ツールバーのセットアップ
    '------------------------------------------------------------------------------
    Protected Sub InitializeToolButtons()

    End Sub

    ''' <summary>
    ''' Hides the text editor of _sdoWrapper when it is showing, so an unfinished text entry does
    ''' not stay on screen while a menu command runs.
    ''' </summary>
    Protected Sub MenuClickPreRoutine()
        'Textが描画されている状態でメニューをクリックした場合、Textを非表示
        If _sdoWrapper IsNot Nothing Then
            If _sdoWrapper.TextBox IsNot Nothing Then
                If _sdoWrapper.TextBox.Visible = True Then
                    _sdoWrapper.TextBox.Hide()
                End If
            End If
        End If
        ' The form is repainted whether or not the text box was hidden.
        Refresh()
    End Sub

End Class

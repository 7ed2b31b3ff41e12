' Rebuilds the main window's equipment toolbox tree from the active system and the fixed catalogue
' data, and adds the controller nodes that the tree uses. RefreshComponentTreeView_JP first saves
' which nodes are expanded and clears the tree. It then adds, in order: drawing tools, outdoor
' units grouped by energy type and product group, ice thermal storage and indoor units, fittings,
' controllers, the comment tool and the print range. Finally it restores the saved expansion. What
' appears depends on whether an outdoor-unit division is chosen, on plan view versus schematic,
' and on the domestic or overseas application mode. Each node's Tag carries what selecting it
' offers: an InputModeTypes value, a ShapeTagItem or a fixed catalogue object.
Imports PpgGlobalModule
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "ComponentTree"

    ''' <summary>
    ''' Builds the whole tree in one call, with two exits: the early exit when there is no active
    ''' document or system, and the normal end. Both exits undo the SuspendLayout and BeginUpdate
    ''' calls made below, so the tree is never left with repainting suspended.
    ''' </summary>
    Protected Sub RefreshComponentTreeView_JP()
        ' These node variables are reused across sections. categoryNode and itemNode each hold
        ' whichever node the current block added last, so their value before a block starts
        ' carries no meaning.
        Dim groundParentNode As TreeNode = Nothing
        Dim groundSubGroupNode As TreeNode = Nothing
        Dim categoryNode As TreeNode = Nothing
        Dim itemNode As TreeNode = Nothing
        Dim itemNode2 As TreeNode = Nothing
        Dim indoorUnitNode As TreeNode = Nothing
        Dim groundStartNode As TreeNode = Nothing
        ' Reused for each ShapeTagItem built here. A node keeps the instance that was assigned to
        ' it, so pointing this variable at a new instance later does not change tags that were
        ' already set.
        Dim item2ViewModeKey As ShapeTagItem

        '履歴のコレクション
        Dim expandListViewItemPath As New Collection

        ' Set True below and not changed in this method, so each test of it takes its True branch.
        ' That branch is what lets the PAC or GHP root nodes be created when no division is
        ' chosen.
        Dim bFirstIndoorNodeFlg As Boolean

        bFirstIndoorNodeFlg = True

        ' Expansion must be captured before Nodes.Clear below, because the saved paths are read
        ' from the current nodes. When _treeViewRestoreCancel is set, nothing is saved and the
        ' collection handed to the restore at the end stays empty. The flag is then reset, so only
        ' this one refresh skips saving.
        If _treeViewRestoreCancel = False Then
            '履歴を保存する
            SaveExpandListViewItemPath(equipmentTreeView.Nodes, expandListViewItemPath)
        Else
            _treeViewRestoreCancel = False
        End If

        'ドローイングしている最中か
        Me.SuspendLayout()

        '描画を停止する。
        equipmentTreeView.BeginUpdate()
        ' Clearing drops every node, so each refresh rebuilds the whole tree, and all Tags set
        ' below are newly assigned.
        equipmentTreeView.Nodes.Clear()

        'ドキュメントのアクティブシステムがない場合
        If _root.ActiveDocument Is Nothing OrElse
            (Not _root.ActiveDocument Is Nothing AndAlso
            _root.ActiveDocument.ActiveSystem Is Nothing) Then

            ' On this exit the tree stays empty, but EndUpdate and ResumeLayout must still run to
            ' balance the calls above.
            equipmentTreeView.EndUpdate()
            Me.ResumeLayout()
            Exit Sub
        End If

        '室外機の機器が指定されている場合
        If _activeSystem.OutdoorUnitDivisionID > 0 Then
            ' Plan view offers free piping, rise/fall and riser tools (as in the overseas edition). The
            ' schematic offers piping, control wiring and, when supported, power wiring.
            If _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then
                ' The numeric argument selects which text under TextResourceKeys.モード_冷媒配管 is
                ' shown. It is 2 for this plan-view group and 3 and 4 for its rise/fall and riser
                ' children. The schematic group uses 1.
                groundStartNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 2))
                groundStartNode.ImageKey = "toolbox_drawline"
                groundStartNode.SelectedImageKey = groundStartNode.ImageKey

                '地中のオブジェクト（立面図）
                categoryNode = groundStartNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_配管))
                categoryNode.ImageKey = "input_tube_free"
                categoryNode.SelectedImageKey = categoryNode.ImageKey
                ' The free-piping node is tagged with an InputModeTypes value. The rise/fall and
                ' riser nodes below carry a ShapeTagItem with a Nothing data object instead, so
                ' code reading the Tag must tell the two kinds apart by type.
                categoryNode.Tag = InputModeTypes.冷媒配管_フリー

                categoryNode = groundStartNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 3))
                categoryNode.ImageKey = "toolbox_updown"
                categoryNode.SelectedImageKey = categoryNode.ImageKey
                item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.立上り立下がり, Nothing)
                categoryNode.Tag = item2ViewModeKey

                categoryNode = groundStartNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 4))
                categoryNode.ImageKey = "toolbox_riser"
                categoryNode.SelectedImageKey = categoryNode.ImageKey
                item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.ライザー, Nothing)
                categoryNode.Tag = item2ViewModeKey
            Else
                '地上のオブジェクト
                groundParentNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.モード_冷媒配管, TestResourceOffsetKeys.Base, 1))
                groundParentNode.ImageKey = "toolbox_drawline"
                groundParentNode.SelectedImageKey = groundParentNode.ImageKey
                ' groundStartNode points at whichever group was built, so the single Expand after
                ' this If opens it in both drawing modes.
                groundStartNode = groundParentNode


                '冷媒配管
                categoryNode = groundParentNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_配管))
                categoryNode.ImageKey = "input_tube"
                categoryNode.SelectedImageKey = categoryNode.ImageKey
                ' In the schematic each wiring tool is tagged with its own InputModeTypes value
                ' rather than a ShapeTagItem.
                categoryNode.Tag = InputModeTypes.冷媒配管
                '操作配線
                categoryNode = groundParentNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_操作配線))
                categoryNode.ImageKey = "input_controlwire"
                categoryNode.SelectedImageKey = categoryNode.ImageKey
                categoryNode.Tag = InputModeTypes.操作配線
                '電源配線
                If _root.PowerWiringSupported Then
                    ' Power wiring is listed only when PowerWiringSupported is set. The same flag
                    ' gates the power switch node that is added later in the schematic.
                    categoryNode = groundParentNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_電源配線))
                    categoryNode.ImageKey = "input_powersupplywire"
                    categoryNode.SelectedImageKey = categoryNode.ImageKey
                    categoryNode.Tag = InputModeTypes.電源配線
                End If

            End If

            '室外機の対象ノードを開く
            groundStartNode.Expand()


        End If

        '空調のツリー構築
        Dim groundPAcNode As TreeNode = Nothing
        ' ViewMode 1 lists PAC and ViewMode 2 lists GHP; each pass compares the Type of every
        ' fixed division with the matching EnergyTypes value. ParentNode and groundSubGroupNode
        ' are reset at the start of each pass, so PAC and GHP get separate group nodes.
        For ViewMode As Integer = 1 To 2
            Dim ParentNode As TreeNode = Nothing

            groundSubGroupNode = Nothing

            ' idx is the number of product groups: 2 in plan view and 3 in the schematic. Only
            ' group 3 accepts divisions flagged IsOldProducts, so in plan view old outdoor
            ' divisions are never listed. Storage and indoor units are added once per pass, when
            ' iGroup reaches idx.
            Dim idx As Integer = If(_activeSystem.DrawingMode = DrawingModeKeys.平面図, 2, 3)

            ' Every division of the pass's type is scanned once per group. bCategoryVisible admits
            ' each division to exactly one group, so the repeated scans add no duplicates.
            For iGroup As Integer = 1 To idx
                ' groundPAcNode is the container for the current group. It is reset here and
                ' created only when the group's first unit passes, so a group with nothing to list
                ' gets no node.
                groundPAcNode = Nothing
                For Each outdoorUnitDivision As FixedOutdoorUnitDivision In FixedDatas.OutdoorUnitDivisions

                    Dim sPass As Boolean = outdoorUnitDivision.PasswordManegement
                    Dim ikey As Integer = outdoorUnitDivision.Key

                    If outdoorUnitDivision.Type = If(ViewMode = 1, EnergyTypes.PAC, EnergyTypes.GHP) Then
                        Dim bDisplayFlag As Boolean = False

                        ' With no division chosen (ID 0), every division with HideFlg False and
                        ' MainUnitKey 0 is a candidate. Once a division is chosen, the candidates
                        ' are that division and any division whose MainUnitKey equals it. In the
                        ' domestic edition the partner in each listed key pair is added as well:
                        ' choosing 10026 also shows 10018, and choosing 10018 also shows 10026.
                        If _activeSystem.OutdoorUnitDivisionID = 0 Then
                            If (outdoorUnitDivision.HideFlg = False) And (outdoorUnitDivision.MainUnitKey = 0) Then bDisplayFlag = True
                        ElseIf outdoorUnitDivision.Key = _activeSystem.OutdoorUnitDivisionID Then            '室外機が選択されている場合は、一致するxml名は表示
                            bDisplayFlag = True
                        ElseIf outdoorUnitDivision.MainUnitKey = _activeSystem.OutdoorUnitDivisionID Then
                            bDisplayFlag = True
                        Else

                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                Select Case _activeSystem.OutdoorUnitDivisionID
                                    Case 10018, 10026
                                        '  シリーズ5  ビルマルチの場合は、シリーズ5 ビルマルチとシリーズ6 ビルマルチ（寒冷地仕様）が表示
                                        If outdoorUnitDivision.Key = 10018 OrElse outdoorUnitDivision.Key = 10026 Then
                                            bDisplayFlag = True
                                        End If
                                    Case 15008, 15015
                                        '  シリーズ5G  ビルマルチの場合は、シリーズ5G  ビルマルチとシリーズ6G ビルマルチ（寒冷地仕様）が表示
                                        If outdoorUnitDivision.Key = 15008 OrElse outdoorUnitDivision.Key = 15015 Then
                                            bDisplayFlag = True
                                        End If
                                    Case 10031, 10032
                                        '  シリーズ5  ビルマルチ　（ハイパワータイプ）の場合は、シリーズ5  ビルマルチ　（ハイパワータイプ）とシリーズ6  ビルマルチ　（ハイパワータイプ　寒冷地仕様）が表示
                                        If outdoorUnitDivision.Key = 10031 OrElse outdoorUnitDivision.Key = 10032 Then
                                            bDisplayFlag = True
                                        End If
                                    Case 15020, 15021
                                        '  シリーズ5G   ビルマルチ　（ハイパワータイプ）の場合は、シリーズ5G  ビルマルチ　（ハイパワータイプ）とシリーズ6G  ビルマルチ　（ハイパワータイプ　寒冷地仕様）が表示
                                        If outdoorUnitDivision.Key = 15020 OrElse outdoorUnitDivision.Key = 15021 Then
                                            bDisplayFlag = True
                                        End If
                                End Select
                            End If
                        End If

                        ' Runs after all the tests above. A password-managed division is dropped
                        ' unless the active document item is in ManagerMode, even when it is the
                        ' chosen division itself.
                        If outdoorUnitDivision.PasswordManegement AndAlso Not _documents.ActiveItem.Properties.ManagerMode Then bDisplayFlag = False

                        If bDisplayFlag = True Then
                            itemNode = Nothing

                            ' A division whose Usable check fails for the active system gets no
                            ' node in any group.
                            If outdoorUnitDivision.Usable(_activeSystem) Then
                                Dim bCategoryVisible As Boolean = False

                                ' Places each division in one product group. Domestic PAC: old
                                ' products go to group 3, other IsMulti divisions to group 2, the
                                ' rest to group 1. Domestic GHP: old products go to group 3, the
                                ' rest to group 1. Overseas: everything goes to group 1. For
                                ' example, a domestic non-old PAC division with IsMulti True is
                                ' listed only while iGroup is 2.
                                Select Case _root.ApplicationMode

                                    Case Root.ApplicationModeKeys.国内
                                        If ViewMode = 2 Then            'GHPの場合
                                            If outdoorUnitDivision.IsOldProducts Then    '旧機種の場合
                                                bCategoryVisible = (iGroup = 3)
                                            Else
                                                bCategoryVisible = (iGroup = 1)
                                            End If
                                        Else                                '全機種と旧機種
                                            If outdoorUnitDivision.IsOldProducts Then    '旧機種の場合
                                                bCategoryVisible = (iGroup = 3)
                                            Else
                                                Select Case iGroup
                                                    Case 1
                                                        bCategoryVisible = Not outdoorUnitDivision.IsMulti
                                                    Case 2
                                                        bCategoryVisible = outdoorUnitDivision.IsMulti
                                                End Select
                                            End If

                                        End If
                                    Case Root.ApplicationModeKeys.海外版
                                        bCategoryVisible = (iGroup = 1)

                                End Select
                                If bCategoryVisible Then
                                    ' A unit is listed under the division only if four conditions
                                    ' hold. Its FrequencyKey is 0 or equals the document's Cycle.
                                    ' It is not flagged Unselect. Its DivisionKey matches the
                                    ' division. If ForbidStandAlone is set, the system already
                                    ' holds at least one outdoor unit. A division with no such
                                    ' unit gets no node at all.
                                    For Each outdoorUnit As FixedOutdoorUnit In FixedDatas.OutdoorUnits

                                        If (outdoorUnit.FrequencyKey = 0 Or outdoorUnit.FrequencyKey = _root.ActiveDocument.Properties.Cycle) AndAlso
                                            Not outdoorUnit.Unselect AndAlso outdoorUnit.DivisionKey = outdoorUnitDivision.Key AndAlso
                                            (Not outdoorUnit.ForbidStandAlone Or _activeSystem.OutdoorUnits.Count > 0) Then

                                            ' The division node, and any container above it that
                                            ' is still missing, is built only for the division's
                                            ' first passing unit. Later units reuse itemNode and
                                            ' only add their own node.
                                            If itemNode Is Nothing Then
                                                If bFirstIndoorNodeFlg = True Then
                                                    ' The PAC or GHP root is built only when no division
                                                    ' is chosen. With a division chosen, ParentNode
                                                    ' stays Nothing for the whole method, so every group
                                                    ' built below becomes a top-level node.
                                                    If _activeSystem.OutdoorUnitDivisionID = 0 Then
                                                        If ParentNode Is Nothing Then
                                                            '軸系の作成
                                                            If ViewMode = 1 Then
                                                                ParentNode = equipmentTreeView.Nodes.Add("PAC")
                                                                ParentNode.ImageKey = "toolbox_outdoorunit_pac"
                                                            Else
                                                                ParentNode = equipmentTreeView.Nodes.Add("GHP")
                                                                ParentNode.ImageKey = "toolbox_outdoorunit_ghp"
                                                            End If
                                                            ParentNode.SelectedImageKey = ParentNode.ImageKey
                                                        End If
                                                        ' Expand is called each time a division is first
                                                        ' added under the root, which keeps the root open
                                                        ' whichever group reached it first.
                                                        ParentNode.Expand()
                                                    End If
                                                Else
                                                    ParentNode = Nothing
                                                End If

                                                If groundPAcNode Is Nothing Then
                                                    If groundSubGroupNode Is Nothing Then

                                                        ' The outdoor-unit subgroup hangs under the root
                                                        ' when a root exists. Otherwise it is a top-level
                                                        ' node with the PAC or GHP icon. It is built once
                                                        ' per pass and shared by all groups of that pass.
                                                        If Not ParentNode Is Nothing And _activeSystem.OutdoorUnitDivisionID = 0 Then
                                                            groundSubGroupNode = ParentNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機))
                                                            groundSubGroupNode.ImageKey = ParentNode.ImageKey
                                                        Else
                                                            groundSubGroupNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機))
                                                            groundSubGroupNode.ImageKey = If(ViewMode = 1, "toolbox_outdoorunit_pac", "toolbox_outdoorunit_ghp")
                                                        End If
                                                        groundSubGroupNode.SelectedImageKey = groundSubGroupNode.ImageKey

                                                    End If

                                                    ' For GHP, group 1 uses the subgroup itself as the
                                                    ' container, so current divisions sit directly under
                                                    ' it; group 3 adds an old-models child. Group 2 sets
                                                    ' nothing. This works only because bCategoryVisible
                                                    ' never admits a GHP division to group 2; if that
                                                    ' test changed, groundPAcNode would be Nothing when
                                                    ' the division node is added.
                                                    If ViewMode = 2 Then            'GHPの場合

                                                        If groundPAcNode Is Nothing Then
                                                            If iGroup = 1 Then
                                                                groundPAcNode = groundSubGroupNode
                                                            ElseIf iGroup = 3 Then
                                                                Dim oldProducts As String = ""
                                                                Select Case _root.ApplicationMode
                                                                    Case Root.ApplicationModeKeys.国内
                                                                        oldProducts = "旧機種"
                                                                    Case Else
                                                                        oldProducts = "Old Models"
                                                                End Select
                                                                ' The old-models label is Japanese in the domestic
                                                                ' mode and English otherwise, and the node always
                                                                ' uses the GHP outdoor-unit icon.
                                                                groundPAcNode = groundSubGroupNode.Nodes.Add(oldProducts)
                                                                groundPAcNode.ImageKey = "toolbox_outdoorunit_ghp"
                                                                groundPAcNode.SelectedImageKey = groundPAcNode.ImageKey
                                                            End If
                                                        End If

                                                    ElseIf ViewMode = 1 AndAlso groundPAcNode Is Nothing Then
                                                        ' PAC groups always get a labelled child of the
                                                        ' subgroup. The label is a fixed string chosen by
                                                        ' application mode and group number, and group 1
                                                        ' uses the same text in both modes. The child takes
                                                        ' the icon of the first division listed in it.
                                                        Dim modelName As String = ""
                                                        Select Case _root.ApplicationMode
                                                            Case Root.ApplicationModeKeys.国内
                                                                Select Case iGroup
                                                                    Case 1
                                                                        modelName = "オフィス・店舗用"
                                                                    Case 2
                                                                        modelName = "ビル用マルチ"
                                                                    Case 3
                                                                        modelName = "旧機種"
                                                                End Select
                                                            Case Else
                                                                Select Case iGroup
                                                                    Case 1
                                                                        modelName = "オフィス・店舗用"
                                                                    Case 2
                                                                        modelName = "VRF"
                                                                    Case 3
                                                                        modelName = "Old Models"
                                                                End Select
                                                        End Select
                                                        groundPAcNode = groundSubGroupNode.Nodes.Add(modelName)
                                                        groundPAcNode.ImageKey = outdoorUnitDivision.ImageKey
                                                        groundPAcNode.SelectedImageKey = groundPAcNode.ImageKey
                                                    End If
                                                End If

                                                '本体の追加
                                                itemNode = groundPAcNode.Nodes.Add(outdoorUnitDivision.Text)
                                                ' The division node is tagged with the fixed
                                                ' division and its children with fixed outdoor
                                                ' units, so the Tag's type distinguishes a division
                                                ' heading from a selectable unit.
                                                itemNode.Tag = outdoorUnitDivision
                                                itemNode.ImageKey = outdoorUnitDivision.ImageKey
                                                itemNode.SelectedImageKey = itemNode.ImageKey
                                            End If

                                            Dim addItemNode As TreeNode = itemNode.Nodes.Add(outdoorUnit.Text)
                                            addItemNode.Tag = outdoorUnit    '定数の追加
                                            addItemNode.ImageKey = outdoorUnit.ImageKey
                                            addItemNode.SelectedImageKey = addItemNode.ImageKey

                                        End If

                                    Next
                                End If
                            End If
                        End If
                    End If
                Next

                '室外機グループ
                If Not groundSubGroupNode Is Nothing Then groundSubGroupNode.Expand()

                ' Groups are expanded except for the last one when no division is chosen. For
                ' example, a schematic with ID 0 opens groups 1 and 2 and leaves group 3 (old
                ' products) closed, while with a division chosen every group is opened. For GHP
                ' group 1 this node is the subgroup, which was already expanded on the line above.
                If Not groundPAcNode Is Nothing AndAlso (iGroup < idx Or _activeSystem.OutdoorUnitDivisionID <> 0) Then groundPAcNode.Expand()

                ' The blocks below run once per pass, after its last group, so storage and indoor
                ' units follow the outdoor units of the same energy type.
                If iGroup = idx Then
                    If ViewMode = 1 Then

                        indoorUnitNode = Nothing
                        ' Ice thermal storage is listed only in the PAC pass, and only when the
                        ' chosen division has a non-zero IceThermalStorageUnitBitFlg. A storage
                        ' unit is listed when its Key shares a bit with that flag. With flag 5, a
                        ' unit with Key 4 passes because 5 And 4 is 4; a unit with Key 2 fails
                        ' because 5 And 2 is 0.
                        If _activeSystem.OutdoorUnitDivisionID > 0 AndAlso
                            _activeSystem.OutdoorUnitDivision.IceThermalStorageUnitBitFlg > 0 Then

                            For Each fixIceThermalStorageUnit As FixedIceThermalStorageUnit In FixedDatas.IceThermalStorageUnits
                                If (_activeSystem.OutdoorUnitDivision.IceThermalStorageUnitBitFlg And fixIceThermalStorageUnit.Key) > 0 Then
                                    If bFirstIndoorNodeFlg = True Then
                                        ' This block already requires a chosen division, so the ID
                                        ' 0 test fails and ParentNode stays Nothing. The storage
                                        ' group is therefore created as a top-level node.
                                        If ParentNode Is Nothing And _activeSystem.OutdoorUnitDivisionID = 0 Then
                                            '軸系の作成
                                            If ViewMode = 1 Then
                                                ParentNode = equipmentTreeView.Nodes.Add("PAC")
                                            Else
                                                ParentNode = equipmentTreeView.Nodes.Add("GHP")
                                            End If
                                        End If
                                    Else
                                        ParentNode = Nothing
                                    End If

                                    If indoorUnitNode Is Nothing Then
                                        If ParentNode Is Nothing Then
                                            indoorUnitNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽))
                                        Else
                                            indoorUnitNode = ParentNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽))
                                        End If
                                        indoorUnitNode.ImageKey = "toolbox_iceunit"
                                    End If
                                    ' Storage unit nodes show the ModelName and are tagged with
                                    ' the fixed storage unit.
                                    itemNode = indoorUnitNode.Nodes.Add(fixIceThermalStorageUnit.ModelName)
                                    itemNode.Tag = fixIceThermalStorageUnit
                                    itemNode.ImageKey = fixIceThermalStorageUnit.ImageKey
                                    itemNode.SelectedImageKey = itemNode.ImageKey
                                End If
                            Next
                        End If

                        '蓄熱槽グループを開く
                        If Not indoorUnitNode Is Nothing Then indoorUnitNode.Expand()
                    End If

                    '室内機モード（動作モード別＋室内機別にしてみましょう）
                    indoorUnitNode = Nothing
                    '対象の室外機所有モードで使用可能な室内機が存在するを選択
                    Dim objOutdoorUnitCapacity As Integer = 0
                    ' Capacity limits come from the master of the system's typical outdoor unit
                    ' when the system has units. Any limit that is still 0 falls back to
                    ' SetOutdoorUnit when that is set. A limit of 0 means no restriction in the
                    ' indoor filter below.
                    Dim objOutdoorUnitMaxCapacity As Integer = 0
                    If _activeSystem.OutdoorUnits.Count > 0 Then
                        objOutdoorUnitCapacity = _activeSystem.OutdoorUnits.Typical.Master.LimitedCapacity
                        objOutdoorUnitMaxCapacity = _activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnitCapacity
                    End If
                    If objOutdoorUnitCapacity = 0 Then
                        If _activeSystem.SetOutdoorUnit IsNot Nothing Then objOutdoorUnitCapacity = _activeSystem.SetOutdoorUnit.LimitedCapacity
                    End If
                    If objOutdoorUnitMaxCapacity = 0 Then
                        If _activeSystem.SetOutdoorUnit IsNot Nothing Then objOutdoorUnitMaxCapacity = _activeSystem.SetOutdoorUnit.MaxIndoorUnitCapacity
                    End If

                    '旧機種の室内機を区分ごとに保持
                    Dim dictOldModels As Dictionary(Of FixedIndoorUnitDivision, List(Of FixedIndoorUnit)) = New Dictionary(Of FixedIndoorUnitDivision, List(Of FixedIndoorUnit))
                    Dim oldModelParentNode As TreeNode = Nothing    '古い室内機の親ノード（区分ごとにノードを作成するもの）

                    ' Indoor divisions are filtered by the pass's energy type and by Usable for
                    ' the active system. itemNode is reset per division, so each division gets its
                    ' own heading.
                    For Each indoorUnitDivision As FixedIndoorUnitDivision In FixedDatas.IndoorUnitDivisons
                        If indoorUnitDivision.Type = If(ViewMode = 1, EnergyTypes.PAC, EnergyTypes.GHP) AndAlso
                            indoorUnitDivision.Usable(_activeSystem) Then
                            '指定容量以下のものを表示()
                            itemNode = Nothing
                            For Each indoorUnit As FixedIndoorUnit In FixedDatas.IndoorUnits

                                ' An indoor unit passes when all of these hold: its frequency
                                ' matches (as for outdoor units), it belongs to the division, it
                                ' is not hidden, its UnitSize equals LimitedCapacity when that is
                                ' non-zero, and its UnitSize does not exceed MaxIndoorUnitCapacity
                                ' when that is non-zero. With limits 0 and 280, a size-224 unit
                                ' passes and a size-335 unit does not. With LimitedCapacity 56,
                                ' only size-56 units pass.
                                If (indoorUnit.FrequencyKey = 0 Or indoorUnit.FrequencyKey = _root.ActiveDocument.Properties.Cycle) AndAlso
                                    indoorUnit.DivisionKey = indoorUnitDivision.Key And
                                    Not indoorUnit.HideFlg AndAlso
                                    (objOutdoorUnitCapacity = 0 Or indoorUnit.UnitSize = objOutdoorUnitCapacity) And
                                    (objOutdoorUnitMaxCapacity = 0 Or indoorUnit.UnitSize <= objOutdoorUnitMaxCapacity) Then

                                    If itemNode Is Nothing Then
                                        '室内機にロジックがあるため数が合わない対策
                                        If bFirstIndoorNodeFlg = True Then
                                            If ParentNode Is Nothing And _activeSystem.OutdoorUnitDivisionID = 0 Then
                                                '軸系の作成
                                                If ViewMode = 1 Then
                                                    ParentNode = equipmentTreeView.Nodes.Add("PAC")
                                                Else
                                                    ParentNode = equipmentTreeView.Nodes.Add("GHP")
                                                End If
                                            End If
                                        Else
                                            ParentNode = Nothing
                                        End If

                                        ' The indoor group node is created for the first passing
                                        ' unit of the pass and is shared by every indoor division
                                        ' of that energy type.
                                        If indoorUnitNode Is Nothing Then
                                            '室内機の親ノード
                                            If ParentNode Is Nothing Then
                                                indoorUnitNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機))
                                            Else
                                                indoorUnitNode = ParentNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機))
                                            End If

                                            indoorUnitNode.ImageKey = "toolbox_indoorunit"
                                            indoorUnitNode.SelectedImageKey = indoorUnitNode.ImageKey
                                        End If

                                        '古い室内機かチェック
                                        Dim bIsOld As Boolean = False
                                        ' A GHP indoor division counts as old when IsOldGHP is set
                                        ' and the chosen outdoor division is not itself flagged
                                        ' IsOldProducts. Old divisions are collected in
                                        ' dictOldModels instead of getting a node here.
                                        If indoorUnitDivision.Type = EnergyTypes.GHP Then

                                            If _activeSystem.OutdoorUnitDivision.IsOldProducts = False Then

                                                Select Case indoorUnitDivision.IsOldGHP
                                                    Case True
                                                        bIsOld = True
                                                End Select
                                            End If
                                        End If

                                        ' For an old division itemNode stays Nothing. Each later
                                        ' passing unit of the same division therefore comes back
                                        ' through this branch and is appended to that division's
                                        ' list.
                                        If bIsOld Then
                                            '古い機器の場合
                                            If dictOldModels.ContainsKey(indoorUnitDivision) Then
                                                'あれば機器を追加
                                                dictOldModels(indoorUnitDivision).Add(indoorUnit)
                                            Else
                                                'なければリストを追加してから機器をいれる
                                                Dim indoorUnitList As List(Of FixedIndoorUnit) = New List(Of FixedIndoorUnit)
                                                dictOldModels.Add(indoorUnitDivision, indoorUnitList)
                                                dictOldModels(indoorUnitDivision).Add(indoorUnit)
                                            End If

                                            ' Records the indoor group that will receive the
                                            ' old-models node after the division loop.
                                            If oldModelParentNode Is Nothing Then
                                                'GHPで旧型の場合

                                                oldModelParentNode = indoorUnitNode

                                            End If
                                        Else
                                            ' A current division gets its heading and first unit
                                            ' here. Its later units go through the Else branch
                                            ' below, which reuses itemNode.
                                            itemNode = indoorUnitNode.Nodes.Add(indoorUnitDivision.Text)
                                            itemNode.Tag = indoorUnitDivision
                                            itemNode.ImageKey = indoorUnitDivision.ImageKey
                                            itemNode.SelectedImageKey = itemNode.ImageKey

                                            Dim addItemNode As TreeNode = itemNode.Nodes.Add(indoorUnit.Text)
                                            addItemNode.Tag = indoorUnit    '定数の追加
                                            addItemNode.ImageKey = indoorUnit.ImageKey
                                            addItemNode.SelectedImageKey = addItemNode.ImageKey
                                        End If
                                    Else
                                        Dim addItemNode As TreeNode = itemNode.Nodes.Add(indoorUnit.Text)
                                        addItemNode.Tag = indoorUnit    '定数の追加
                                        addItemNode.ImageKey = indoorUnit.ImageKey
                                        addItemNode.SelectedImageKey = addItemNode.ImageKey
                                    End If
                                End If
                            Next
                        End If
                    Next

                    ' Collected old indoor units are shown only in plan view, under one old-model
                    ' node inside the indoor group, with one child per division and that
                    ' division's units beneath it. In the schematic they are collected but never
                    ' added to the tree.
                    If _activeSystem.DrawingMode = DrawingModeKeys.平面図 AndAlso dictOldModels.Count > 0 AndAlso
                        oldModelParentNode IsNot Nothing Then
                        '旧型のノードがあった場合

                        Dim oldItemNode As TreeNode = oldModelParentNode.Nodes.Add(If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "旧機種", "Old Model"))
                        oldItemNode.ImageKey = oldModelParentNode.ImageKey
                        oldItemNode.SelectedImageKey = oldModelParentNode.ImageKey

                        For Each oldModels As KeyValuePair(Of FixedIndoorUnitDivision, List(Of FixedIndoorUnit)) In dictOldModels
                            Dim divisionNode As TreeNode = oldItemNode.Nodes.Add(oldModels.Key.Text)
                            divisionNode.ImageKey = oldModels.Key.ImageKey
                            divisionNode.SelectedImageKey = oldModels.Key.ImageKey
                            For Each model As FixedIndoorUnit In oldModels.Value
                                Dim grandChild As TreeNode = divisionNode.Nodes.Add(model.Text)
                                grandChild.Tag = model
                                grandChild.ImageKey = model.ImageKey
                                grandChild.SelectedImageKey = model.ImageKey
                            Next
                        Next
                    End If

                    ' The indoor group is opened only when a division is chosen.
                    If _activeSystem.OutdoorUnitDivisionID <> 0 AndAlso indoorUnitNode IsNot Nothing Then indoorUnitNode.Expand()

                End If
            Next

        Next

        ' The fittings, controllers and comment tool are built only once a division is chosen,
        ' because they read properties of _activeSystem.OutdoorUnitDivision.
        If _activeSystem.OutdoorUnitDivisionID <> 0 Then
            categoryNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 460))
            categoryNode.ImageKey = "toolbox_branch"
            categoryNode.SelectedImageKey = categoryNode.ImageKey

            If _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then
                If _activeSystem.OutdoorUnitDivision.HeaderBranchGroupKey > 0 Then
                    ' Headers are offered only in plan view, and only for a division with a
                    ' positive HeaderBranchGroupKey. The first header joint whose GroupID matches
                    ' that key is used, and the loop stops there.
                    For Each section As FixedHeaderJoint In FixedDatas.HeaderJoints

                        If section.GroupID = _activeSystem.OutdoorUnitDivision.HeaderBranchGroupKey Then

                            'ヘッダー
                            itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー))
                            itemNode.ImageKey = "toolbox_header"
                            itemNode.SelectedImageKey = itemNode.ImageKey
                            itemNode.Tag = FixedDatas.HeaderJoints.ItemAt(0)

                            ' The header node and its first child share one ShapeTagItem instance.
                            ' The x2 child gets its own instance with Count 2, so setting that
                            ' Count does not touch the other two tags.
                            item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.ヘッダー, section)
                            itemNode.Tag = item2ViewModeKey

                            itemNode2 = itemNode.Nodes.Add(itemNode.Text)
                            itemNode2.ImageKey = itemNode.ImageKey
                            itemNode2.SelectedImageKey = itemNode2.ImageKey
                            itemNode2.Tag = item2ViewModeKey

                            'ヘッダーの選択できるのは1つだけにする。
                            itemNode2 = itemNode.Nodes.Add(itemNode.Text & "x2")
                            itemNode2.ImageKey = itemNode.ImageKey
                            itemNode2.SelectedImageKey = itemNode2.ImageKey
                            item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.ヘッダー, section)
                            item2ViewModeKey.Count = 2

                            itemNode2.Tag = item2ViewModeKey
                            itemNode.Expand()
                            Exit For
                        End If
                    Next
                End If
            End If

            '電磁弁
            If _activeSystem.OutdoorUnitDivision.Is3way Then
                ' Only Is3way divisions get the solenoid valve node, which is tagged with the
                ' first fixed solenoid valve. In the overseas edition a compound valve node
                ' follows when the division has a positive CompoundSolenoidValveGroupKey; the
                ' domestic edition adds none.
                itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁))
                itemNode.ImageKey = "toolbox_svkit"
                itemNode.SelectedImageKey = itemNode.ImageKey
                itemNode.Tag = FixedDatas.SolenoidValves.ItemAt(0)

                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        '国内の場合は表示しない
                    Case Root.ApplicationModeKeys.海外版
                        If _activeSystem.OutdoorUnitDivision.CompoundSolenoidValveGroupKey > 0 Then

                            itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁))
                            itemNode.ImageKey = "toolbox_csvkit"
                            itemNode.SelectedImageKey = itemNode.ImageKey
                            itemNode.Tag = FixedDatas.CompoundSolenoidValves.ItemAt(0)

                        End If
                End Select

            End If

            '3分岐
            If _activeSystem.OutdoorUnitDivision.AllowTriple Then
                For Each objFixBranch As FixedBranch In FixedDatas.Branches
                    ' The first IsTriple branch in the division's BranchGroupKey supplies all five
                    ' nodes. The parent keeps the default Count, and four children get Count 1 to
                    ' 4, paired with the left, top, right and bottom icons. Only one triple group
                    ' is offered, because of the Exit For.
                    If objFixBranch.GroupKey = _activeSystem.OutdoorUnitDivision.BranchGroupKey And objFixBranch.IsTriple Then

                        itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 464))
                        itemNode.ImageKey = "toolbox_triple_left"
                        itemNode.SelectedImageKey = itemNode.ImageKey
                        item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.トリプル, objFixBranch)
                        itemNode.Tag = item2ViewModeKey

                        '20081201現在は室外機で選択されている機器は何でもよい
                        item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.トリプル, objFixBranch)
                        item2ViewModeKey.Count = 1
                        itemNode2 = itemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 465))
                        itemNode2.ImageKey = "toolbox_triple_left"
                        itemNode2.SelectedImageKey = itemNode2.ImageKey
                        itemNode2.Tag = item2ViewModeKey

                        item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.トリプル, objFixBranch)
                        item2ViewModeKey.Count = 2
                        itemNode2 = itemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 466))
                        itemNode2.ImageKey = "toolbox_triple_top"
                        itemNode2.SelectedImageKey = itemNode2.ImageKey
                        itemNode2.Tag = item2ViewModeKey

                        item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.トリプル, objFixBranch)
                        item2ViewModeKey.Count = 3
                        itemNode2 = itemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 467))
                        itemNode2.ImageKey = "toolbox_triple_right"
                        itemNode2.SelectedImageKey = itemNode2.ImageKey
                        itemNode2.Tag = item2ViewModeKey

                        item2ViewModeKey = New ShapeTagItem(ObjectTypeKeys.トリプル, objFixBranch)
                        item2ViewModeKey.Count = 4
                        itemNode2 = itemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 468))
                        itemNode2.ImageKey = "toolbox_triple_bottom"
                        itemNode2.SelectedImageKey = itemNode2.ImageKey
                        itemNode2.Tag = item2ViewModeKey

                        Exit For
                    End If
                Next
            End If

            ' The ball valve is always offered. The gas valve kit is offered only for divisions
            ' that are not Is3way, the opposite of the solenoid valve case above.
            itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ))
            itemNode.ImageKey = "toolbox_ballvalve"
            itemNode.SelectedImageKey = itemNode.ImageKey
            itemNode.Tag = New ShapeTagItem(ObjectTypeKeys.ボールバルブ, Nothing)

            If Not _activeSystem.OutdoorUnitDivision.Is3way Then
                itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット))
                itemNode.ImageKey = "rap_valve"
                itemNode.SelectedImageKey = itemNode.ImageKey
                itemNode.Tag = New ShapeTagItem(ObjectTypeKeys.ガス管弁キット, Nothing)
            End If
            ' A safety shutoff kit node is added for a non-zero SafetyShutoffValveKitGroupKey and
            ' is tagged with the first item of SafetyShutoffValveKits.
            If _activeSystem.OutdoorUnitDivision.SafetyShutoffValveKitGroupKey <> 0 Then
                '安全しゃ断弁キット

                itemNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_安全しゃ遮断弁キット))
                itemNode.ImageKey = "toolbox_ssvkit"
                itemNode.SelectedImageKey = itemNode.ImageKey
                itemNode.Tag = FixedDatas.SafetyShutoffValveKits.ItemAt(0)

            End If
            categoryNode.Expand()

            ' Controllers and the power switch are offered only in the schematic, where the wrapper
            ' makes their objects (as in the overseas edition). Hidden adapters and RAC-option
            ' adapters are left out.
            If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                '制御機器
                categoryNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 504))
                categoryNode.ImageKey = "seripara_io"
                categoryNode.SelectedImageKey = categoryNode.ImageKey

                ' Each adapter that is neither hidden nor a RAC option gets a node tagged with the
                ' fixed adapter, using its ImageName as the icon. AddControllerNodes then appends
                ' the fixed controllers and the link tool after them.
                For Each adapter As FixedControllerAdaptor In FixedDatas.ControllerAdaptors
                    If Not adapter.HideFlag AndAlso Not adapter.IsRacOption Then
                        itemNode = categoryNode.Nodes.Add(adapter.Text)
                        itemNode.Tag = adapter
                        itemNode.ImageKey = adapter.ImageName
                        itemNode.SelectedImageKey = adapter.ImageName
                    End If
                Next
                AddControllerNodes(categoryNode)

                categoryNode.Expand()

                '電源開閉器
                If _root.PowerWiringSupported Then
                    ' The power switch node uses a fixed string instead of a text resource, so its
                    ' label is the same in both application modes. Its Tag is a ShapeTagItem with
                    ' no data object.
                    categoryNode = equipmentTreeView.Nodes.Add("電源開閉器・ELB")
                    categoryNode.Tag = New ShapeTagItem(ObjectTypeKeys.電源開閉器, Nothing)
                    categoryNode.ImageKey = "toolbox_elb"
                    categoryNode.SelectedImageKey = categoryNode.ImageKey
                End If
            End If

            'コメントの追加
            categoryNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_コメント))
            ' The comment tool is added in both drawing modes, but only when a division is chosen,
            ' and is tagged with an input mode.
            categoryNode.Tag = InputModeTypes.テキスト
            categoryNode.ImageKey = "toolbox_text"
            categoryNode.SelectedImageKey = categoryNode.ImageKey

        End If

        '印刷範囲
        If _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then

            ' The print-range tool is added in plan view whether or not a division is chosen, and
            ' is always the last top-level node.
            categoryNode = equipmentTreeView.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_印刷範囲設定))
            categoryNode.Tag = InputModeTypes.印刷範囲
            categoryNode.ImageKey = "toolbox_PrintRange"
            categoryNode.SelectedImageKey = categoryNode.ImageKey

        End If

        '****************************************************************************************************
        '履歴の復元
        '****************************************************************************************************
        Call RestoreExpandListViewItemPath(equipmentTreeView.Nodes, expandListViewItemPath)
        ' The restore runs before EndUpdate, so the rebuilt tree and its reapplied expansion are
        ' painted together.
        equipmentTreeView.EndUpdate()
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Adds to a toolbox category the central-control devices and the link tool whose icons
    ''' LoadUnitImageList registers (the ON/OFF controller only in the domestic edition). A device
    ''' node starts placing it through StartUserShapeMode; the link node starts link input.
    ''' </summary>
    Protected Sub AddControllerNodes(ByVal categoryNode As TreeNode)
        ' Each tuple holds the object type for the node's ShapeTagItem, the display text and the
        ' icon key; nodes are added in list order.
        Dim devices As New List(Of Tuple(Of ObjectTypeKeys, String, String)) From {
            Tuple.Create(ObjectTypeKeys.インテリジェントコントローラ, _root.TextManager.GetText(TextResourceKeys.オブジェクト_インテリジェントコントローラ), "toolbox_ic"),
            Tuple.Create(ObjectTypeKeys.マルチコントローラ, _root.TextManager.GetText(TextResourceKeys.オブジェクト_マルチコントローラ), "toolbox_mc"),
            Tuple.Create(ObjectTypeKeys.システムコントローラ, _root.TextManager.GetText(TextResourceKeys.オブジェクト_システムコントローラ), "toolbox_sc"),
            Tuple.Create(ObjectTypeKeys.ゲートウェイ, _root.TextManager.GetText(TextResourceKeys.オブジェクト_ゲートウェイ), "toolbox_gw"),
            Tuple.Create(ObjectTypeKeys.通信アダプタ, _root.TextManager.GetText(TextResourceKeys.オブジェクト_通信アダプタ), "toolbox_ca"),
            Tuple.Create(ObjectTypeKeys.スケジュールタイマー, _root.TextManager.GetText(TextResourceKeys.オブジェクト_スケジュールタイマー), "toolbox_st")}
        ' The ON/OFF controller is appended last and only in domestic mode, with a fixed display
        ' text instead of a text resource.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            devices.Add(Tuple.Create(ObjectTypeKeys.ONOFF集中コントローラ, "ON/OFF集中コントローラー", "toolbox_oc"))
        End If
        For Each device As Tuple(Of ObjectTypeKeys, String, String) In devices
            Dim itemNode As TreeNode = categoryNode.Nodes.Add(device.Item2)
            ' Each device node gets its own ShapeTagItem with a Nothing data object.
            itemNode.Tag = New ShapeTagItem(device.Item1, Nothing)
            itemNode.ImageKey = device.Item3
            itemNode.SelectedImageKey = device.Item3
        Next
        ' The link node comes after all devices and is tagged with an InputModeTypes value rather
        ' than a ShapeTagItem.
        Dim linkNode As TreeNode = categoryNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.オブジェクト_リンク))
        linkNode.Tag = InputModeTypes.リンク
        linkNode.ImageKey = "toolbox_link"
        linkNode.SelectedImageKey = linkNode.ImageKey
    End Sub

#End Region
End Class

' Chooses and assigns the size master (BaseMaster) of one tube in the tubing system drawing, based
' on the objects connected at each end of it. It first reads the upstream and downstream object
' types, crossing a connected riser pair when one sits at either end. Several special cases can
' then set BaseMaster directly from equipment masters or from fixed double-twin and ice-storage
' sizes, and return early. Otherwise it picks a fixed tube size table and a capacity figure from
' the upstream/downstream type pair and the application mode, and the matching table row supplies
' the pipe sizes. It reads shared state from _root and _tubingSystem and only writes BaseMaster on
' tubes.
#Region "インポート"

Imports System.Collections.Generic
Imports System.Math

Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing

#End Region

Namespace DocumentObjects

    Partial Public Class TubingSystemDrawing_Drawing
        Inherits Lorvolin.DocumentObjects.TubingSystemDrawing

#Region "内部メソッド"


        ''' <summary>
        ''' 指定されたチューブにチューブマスタをセットします
        ''' </summary>
        ''' <param name="tb">対象となるチューブオブジェクト</param>
        ''' <remarks>必要であれば配管想定をサポートします</remarks>
        Public Sub SetTubeSize_Backup(tb As Tube)

            ' Type key of the object at the tube's first in-item. It stays None when the tube has
            ' nothing upstream, and then the type-based Select below matches no case.
            Dim preConObjectTypeKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
            ' Type key of the object at the first out-item. When it stays None, the inner Select
            ' over the downstream type matches no case.
            Dim nextConObjectTypeKey As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None

            ' チューブサイズテーブル
            Dim sizeTable As SortedDictionary(Of Integer, FixedDataObjects.FixedTubeSizeTableItem) = Nothing

            ' Table row chosen by the capacity search near the end. It stays Nothing when no row
            ' has the active table key and a usable gas size.
            Dim hitTbl As FixedDataObjects.FixedTubeSizeTableItem = Nothing

            ' Becomes True once the search has reached the block of rows with the active table
            ' key, so that the first row with another key after that block ends the loop.
            Dim hitFg As Boolean = False

            ' 能力
            Dim capacity As Double = 0.0

            ' The With target is evaluated once, so the dot-prefixed members below still refer to
            ' the tube passed in even after tb is reassigned to a tube across a riser.
            With tb

                ' These hold the tube actually being sized when a riser hop has replaced tb.
                ' Nothing means there was no hop on that side.
                Dim preRisertb As Tube = Nothing
                Dim nextRisertb As Tube = Nothing

                ' Clears the passed-in tube's size first, so any path that finds no size leaves
                ' the tube unsized rather than keeping an old master.
                tb.BaseMaster = Nothing

                ' Upstream side: when the first in-item is a ライザー, the code follows its
                ' ConnectedRiser to the tube on the far side and uses that tube's own upstream
                ' object as the type key.
                If .InItems.Count > 0 Then
                    preConObjectTypeKey = GetObjectType(.InItems(0))
                    If preConObjectTypeKey = ObjectTypeKeys.ライザー Then
                        Dim pR As Riser = .InItems(0)
                        ' The far side must be a Tube that has its own upstream item. Otherwise
                        ' the key stays ライザー and tb is not swapped.
                        If pR.ConnectedRiser.InItems.Count > 0 AndAlso TypeOf pR.ConnectedRiser.InItems(0) Is Tube Then
                            Dim pRT As Tube = pR.ConnectedRiser.InItems(0)
                            If pRT.InItems.Count > 0 Then
                                preConObjectTypeKey = GetObjectType(pRT.InItems(0))
                                ' preRisertb keeps the tube being sized, and tb now stands for the
                                ' far tube whose connections drive the table choice. Most later
                                ' size assignments therefore go to preRisertb when it is set.
                                preRisertb = tb
                                tb = pRT
                            End If
                        End If
                    End If
                End If

                ' The downstream side mirrors the upstream hop. A ライザー out-item is followed
                ' through its ConnectedRiser to the tube beyond, and that tube's first out-item
                ' gives nextConObjectTypeKey. .OutItems here still reads the original tube.
                If .OutItems.Count > 0 Then
                    nextConObjectTypeKey = GetObjectType(.OutItems(0))
                    If nextConObjectTypeKey = ObjectTypeKeys.ライザー Then
                        Dim pR As Riser = .OutItems(0)
                        If pR.ConnectedRiser.OutItems.Count > 0 AndAlso TypeOf pR.ConnectedRiser.OutItems(0) Is Tube Then
                            Dim pRT As Tube = pR.ConnectedRiser.OutItems(0)
                            If pRT.OutItems.Count > 0 Then
                                nextConObjectTypeKey = GetObjectType(pRT.OutItems(0))
                                ' nextRisertb takes the current tb, which is the passed-in tube
                                ' unless the upstream hop has already replaced it. tb then moves
                                ' to the downstream far tube.
                                nextRisertb = tb
                                tb = pRT
                            End If
                        End If

                    End If

                End If

                ' In 国内 mode, two shortcuts can size the tube outright and return, which skips all
                ' table lookups.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                    ' For a tube fed by a 氷蓄熱ユニット: when the system has more than one such unit,
                    ' the unit master's fixed sizes are used. With one unit or none, the MainTube
                    ' table is chosen for the capacity search instead.
                    If preConObjectTypeKey = ObjectTypeKeys.氷蓄熱ユニット Then
                        If _tubingSystem.IceThermalStorageUnits.Count > 1 Then
                            Dim itsu As IceThermalStorageUnit = CType(tb.InItems(0), IceThermalStorageUnit)
                            If itsu.Master IsNot Nothing Then
                                Dim hp As Double = _tubingSystem.TotalHorsePower
                                Dim gps As Decimal = 0
                                Dim lps As Decimal = 0
                                ' HPBorder splits the master's sizes by system total. For example,
                                ' with HPBorder 20, a 24 HP system takes the Max gas and liquid
                                ' sizes and a 16 HP system takes the Min sizes. A total equal to
                                ' the border counts as Max.
                                If hp >= Convert.ToDouble(itsu.Master.HPBorder) Then
                                    gps = itsu.Master.GasPipeSizeMax
                                    lps = itsu.Master.LiquidPipeSizeMax
                                Else
                                    gps = itsu.Master.GasPipeSizeMin
                                    lps = itsu.Master.LiquidPipeSizeMin
                                End If
                                ' Both sizes must be positive. When Tubes.Find returns no tube,
                                ' execution continues with sizeTable still Nothing.
                                If gps > 0 And lps > 0 Then
                                    tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(gps, lps)
                                    If tb.BaseMaster IsNot Nothing Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Else
                            sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                        End If
                    End If

                    ' With exactly four indoor units and a tube between two 分岐菅, the division's
                    ' double-twin gas and liquid sizes apply. This needs both sizes positive and
                    ' Tubes.Find to return a tube; otherwise the normal path continues.
                    If _tubingSystem.IndoorUnits.Count = 4 Then
                        If preConObjectTypeKey = ObjectTypeKeys.分岐菅 And nextConObjectTypeKey = ObjectTypeKeys.分岐菅 Then
                            If _tubingSystem.OutdoorUnitDivision.DoubleTwinGasPipeSize > 0 And _tubingSystem.OutdoorUnitDivision.DoubleTwinLiquidPipeSize > 0 Then
                                tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(_tubingSystem.OutdoorUnitDivision.DoubleTwinGasPipeSize, _tubingSystem.OutdoorUnitDivision.DoubleTwinLiquidPipeSize)
                                If tb.BaseMaster IsNot Nothing Then
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                End If

                ' In 海外版 mode, a main tube in a system with more than one outdoor unit uses the
                ' MainTube table with the capacity of the outdoor units above it. Setting
                ' sizeTable here bypasses the type-based Select below.
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                    If _tubingSystem.OutdoorUnits.Count > 1 AndAlso tb.IsMainTube Then
                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                        capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                    End If

                End If

                ' Table key that filters rows in every size table. It is the division's
                ' TubingTableKey (0 without a division), overridden by the typical outdoor unit
                ' master's key when that is positive. For example, division 3 with master 0 gives
                ' 3, and master 5 gives 5.
                Dim tableKey As Integer = If(_tubingSystem.OutdoorUnitDivision IsNot Nothing, _tubingSystem.OutdoorUnitDivision.TubingTableKey, 0)
                If _tubingSystem.OutdoorUnits.Typical.Master.TubingTableKey > 0 Then
                    tableKey = _tubingSystem.OutdoorUnits.Typical.Master.TubingTableKey
                End If

                ' The type-based selection runs only when no earlier branch has chosen a table. It
                ' either assigns BaseMaster directly from an equipment master or leaves a table
                ' and capacity for the search below.
                If sizeTable Is Nothing Then

                    Select Case preConObjectTypeKey

                        ' For a tube leaving an outdoor unit, the outdoor master's own pipe sizes
                        ' take priority: reducer sizes when a reducer is connected, three sizes
                        ' for a 3-way master, otherwise gas and liquid.
                        Case ObjectTypeKeys.室外機

                            Dim outdoor As OutdoorUnit = CType(tb.InItems(0), OutdoorUnit)
                            If outdoor.Master IsNot Nothing Then
                                If outdoor.ReducerConnected Then
                                    tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(outdoor.Master.ReducerGasPipeSize, outdoor.Master.ReducerLiquidPipeSize)
                                Else
                                    If outdoor.Master.Is3Way Then
                                        If outdoor.Master.GasPipeSize > 0 And outdoor.Master.LiquidPipeSize > 0 And outdoor.Master.DischargePipeSize > 0 Then
                                            tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(outdoor.Master.GasPipeSize, outdoor.Master.LiquidPipeSize, outdoor.Master.DischargePipeSize)
                                        End If
                                    Else
                                        If outdoor.Master.GasPipeSize > 0 And outdoor.Master.LiquidPipeSize > 0 Then
                                            ' In the 2-way case the result goes to the
                                            ' upstream-hop tube first, then the downstream-hop
                                            ' tube, and otherwise to tb itself.
                                            If preRisertb IsNot Nothing Then
                                                preRisertb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(outdoor.Master.GasPipeSize, outdoor.Master.LiquidPipeSize)
                                            ElseIf nextRisertb IsNot Nothing Then
                                                nextRisertb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(outdoor.Master.GasPipeSize, outdoor.Master.LiquidPipeSize)
                                            Else
                                                tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(outdoor.Master.GasPipeSize, outdoor.Master.LiquidPipeSize)
                                            End If
                                        End If
                                    End If

                                End If
                            End If

                            ' When the master gave no size, the code falls back to a table chosen
                            ' by the downstream type, using the capacity of the outdoor units
                            ' above. A direct link to an indoor unit uses that unit's master sizes
                            ' instead of a table.
                            If tb.Master Is Nothing Then

                                capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)

                                Select Case nextConObjectTypeKey

                                    Case ObjectTypeKeys.分岐菅
                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_OutdoorToBranch

                                    Case ObjectTypeKeys.ヘッダー
                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_OutdoorToHeader

                                    Case ObjectTypeKeys.室内機
                                        ' The indoor unit is taken from the out-items of the
                                        ' upstream-hop tube when there was one, otherwise from
                                        ' tb's out-items.
                                        Dim indoor As IndoorUnit = CType(If(preRisertb Is Nothing, tb.OutItems(0), preRisertb.OutItems(0)), IndoorUnit)
                                        If indoor.Master IsNot Nothing _
                                    AndAlso (indoor.Master.GasPipeSize > 0 And indoor.Master.LiquidPipeSize > 0) Then
                                            tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(indoor.Master.GasPipeSize, indoor.Master.LiquidPipeSize)
                                        End If

                                End Select

                            End If

                        ' For a tube fed by a branching or control device, a capacity is fixed
                        ' first and then the downstream type picks the table. Several of the cases
                        ' below override that capacity.
                        Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.トリプル, ObjectTypeKeys.ヘッダー _
                            , ObjectTypeKeys.電磁弁, ObjectTypeKeys.集合電磁弁, ObjectTypeKeys.HRBox, ObjectTypeKeys.レデューサー

                            ' 能力
                            If _tubingSystem.MainTubes.Contains(tb) Then
                                ' A tube in MainTubes takes the set outdoor unit's cooling figure
                                ' for the document's 50 Hz or 60 Hz cycle when a set unit exists.
                                ' With no active document, the capacity stays 0.0, which makes the
                                ' search below take the first matching row. Other tubes take the
                                ' indoor capacity below them.
                                If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                    If _root.ActiveDocument IsNot Nothing Then
                                        capacity = If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz)
                                    End If
                                Else
                                    capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                                End If
                            Else
                                capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tb)
                            End If

                            Select Case nextConObjectTypeKey

                                ' A downstream 氷蓄熱ユニット or トリプル chooses no table, so the tube keeps
                                ' the empty master set at the start.
                                Case ObjectTypeKeys.氷蓄熱ユニット

                                Case ObjectTypeKeys.トリプル

                                Case ObjectTypeKeys.分岐菅

                                    ' A main tube uses the MainTube table only if that table holds
                                    ' at least one row for the current tableKey. Otherwise the
                                    ' branch-specific rules below are tried.
                                    If tb.IsMainTube Then
                                        For Each item In Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube.Values
                                            If item.TableKey = tableKey Then
                                                sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If sizeTable Is Nothing Then
                                        ' targetBranch is the downstream 分岐菅, seen from the
                                        ' upstream-hop tube when there was one. The cast relies on
                                        ' nextConObjectTypeKey having matched 分岐菅.
                                        Dim targetBranch As Branch = CType(If(preRisertb Is Nothing, tb.OutItems(0), preRisertb.OutItems(0)), Branch)

                                        ' A branch that connects to an outdoor unit sizes the tube
                                        ' with the OutdoorToBranch table and the outdoor capacity
                                        ' above. The code then jumps past the remaining branch
                                        ' rules to the ice-storage check.
                                        If targetBranch.IsConnectOutdoorUnit Then

                                            capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                                            sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_OutdoorToBranch
                                            GoTo NextNoOutdoor

                                        Else

                                            ' In 国内 mode with one of the two listed 3-way groups,
                                            ' a tube running from a 電磁弁 into a branch uses the
                                            ' SolenoidToBranch table with the indoor capacity
                                            ' below that branch.
                                            If preConObjectTypeKey = ObjectTypeKeys.電磁弁 AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                                                If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY _
                                            OrElse _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then

                                                    capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(targetBranch)
                                                    sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToBranch

                                                    GoTo NextNoOutdoor

                                                End If

                                            End If

                                        End If

                                        ' For branch-to-branch in the same groups, the table
                                        ' depends on whether the first tube leaving targetBranch
                                        ' leads to a SolenoidValve: BranchToBranch if it does,
                                        ' SolenoidToBranch if not. When that first out-item is not
                                        ' a Tube, no table is set.
                                        If preConObjectTypeKey = ObjectTypeKeys.分岐菅 AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY _
                                            OrElse _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then

                                                capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(targetBranch)

                                                ' branch2 is resolved with the same expression as
                                                ' targetBranch, so both refer to the same branch.
                                                Dim branch2 As Branch = CType(If(preRisertb Is Nothing, tb.OutItems(0), preRisertb.OutItems(0)), Branch)
                                                If branch2.OutItems.Count > 0 AndAlso TypeOf branch2.OutItems(0) Is Tube Then
                                                    Dim hit As Boolean = False
                                                    Dim tb2 As Tube = CType(branch2.OutItems(0), Tube)
                                                    If tb2.OutItems.Count > 0 Then
                                                        For Each item In tb2.OutItems
                                                            If TypeOf item Is SolenoidValve Then
                                                                hit = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                    If hit Then
                                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToBranch
                                                    Else
                                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToBranch
                                                    End If
                                                End If
                                                GoTo NextNoOutdoor
                                            End If
                                        End If

                                        ' The default for a downstream branch is the
                                        ' BranchToBranch table with the indoor capacity below
                                        ' targetBranch.
                                        capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(targetBranch)

                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToBranch

                                        ' HR box case: this needs HR box support, an HRBox
                                        ' upstream, indoor units below, and exactly two tubes
                                        ' feeding targetBranch that come from the same HRBox. The
                                        ' tube is then sized from the SolenoidToIndoor table at
                                        ' half the indoor capacity below the branch; for example,
                                        ' 28.0 below gives 14.0 per feed tube.
                                        If _root.HRBoxSupported AndAlso preConObjectTypeKey = ObjectTypeKeys.HRBox _
                                        AndAlso _tubingSystem.Connection.GetBottomConnectedObjectType(targetBranch, ObjectTypeKeys.室内機) _
                                        AndAlso targetBranch.InItems.Count = 2 Then
                                            Dim pTube As Tube = CType(targetBranch.InItems(0), Tube)
                                            Dim pTube2 As Tube = CType(targetBranch.InItems(1), Tube)
                                            ' When either feed tube is not reported as connected
                                            ' to an HRBox, the BranchToBranch choice above stands.
                                            ' Two different HR boxes clear the table instead.
                                            If _tubingSystem.Connection.CheckTubeConnectObject(pTube, False) = ObjectTypeKeys.HRBox _
                                            AndAlso _tubingSystem.Connection.CheckTubeConnectObject(pTube2, False) = ObjectTypeKeys.HRBox Then
                                                If pTube.InItems(0).Equals(pTube2.InItems(0)) Then
                                                    ' When the box master's SetFlag is set, the function
                                                    ' points the box holds for the two feed tubes must
                                                    ' be compatible. Without SetFlag, the half-capacity
                                                    ' sizing applies unconditionally.
                                                    If (CType(pTube.InItems(0), HRBox).Master.SetFlag) Then

                                                        Dim SetFlg As Boolean = True
                                                        Dim firstPt As PpgGlobalModule.HRBoxFunctionPointKeys = CType(CType(pTube.InItems(0), HRBox)(pTube), PpgGlobalModule.HRBoxFunctionPointKeys)
                                                        Dim secondPt As PpgGlobalModule.HRBoxFunctionPointKeys = CType(CType(pTube2.InItems(0), HRBox)(pTube2), PpgGlobalModule.HRBoxFunctionPointKeys)

                                                        ' The two points are compared only when both lie
                                                        ' above RSelected. A first point in the RH group
                                                        ' rejects a second point above LH_Now_Select, and a
                                                        ' first point in the LH group rejects a second point
                                                        ' below LH_ON. Any other combination keeps SetFlg
                                                        ' True.
                                                        If firstPt > PpgGlobalModule.HRBoxFunctionPointKeys.RSelected AndAlso secondPt > PpgGlobalModule.HRBoxFunctionPointKeys.RSelected Then
                                                            Select Case firstPt
                                                                Case PpgGlobalModule.HRBoxFunctionPointKeys.RH_ON, PpgGlobalModule.HRBoxFunctionPointKeys.RH_STOP, PpgGlobalModule.HRBoxFunctionPointKeys.RH_Select
                                                                    If secondPt > PpgGlobalModule.HRBoxFunctionPointKeys.LH_Now_Select Then
                                                                        SetFlg = False
                                                                    End If
                                                                Case PpgGlobalModule.HRBoxFunctionPointKeys.LH_ON, PpgGlobalModule.HRBoxFunctionPointKeys.LH_STOP, PpgGlobalModule.HRBoxFunctionPointKeys.LH_Now_Select
                                                                    If secondPt < PpgGlobalModule.HRBoxFunctionPointKeys.LH_ON Then
                                                                        SetFlg = False
                                                                    End If
                                                            End Select
                                                        End If

                                                        ' An incompatible pair clears sizeTable, so the
                                                        ' search is skipped unless the ice-storage check
                                                        ' below sets the MainTube table.
                                                        If SetFlg Then
                                                            capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(targetBranch) / 2.0
                                                            sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                                        Else
                                                            sizeTable = Nothing
                                                        End If
                                                    Else
                                                        capacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(targetBranch) / 2.0
                                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                                    End If

                                                Else
                                                    sizeTable = Nothing
                                                End If
                                            End If
                                        End If

                                    End If
' This point is reached both by falling through the 分岐菅 rules and by the GoTo jumps. In 国内 mode
' with ice storage units present, it can replace the chosen table with the MainTube table.
NextNoOutdoor:
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _tubingSystem.IceThermalStorageUnits.Count > 0 Then

                                        ' The upstream object is cast to Branch, and the check
                                        ' needs exactly two tubes feeding it. When both come from
                                        ' ice storage units, or either one is a main tube, the
                                        ' MainTube table is used.
                                        Dim inBranch As Branch = CType(tb.InItems(0), Branch)
                                        If inBranch.InItems.Count = 2 AndAlso TypeOf inBranch.InItems(0) Is Tube AndAlso TypeOf inBranch.InItems(1) Is Tube Then
                                            Dim tube1 As Tube = CType(inBranch.InItems(0), Tube)
                                            Dim tube2 As Tube = CType(inBranch.InItems(1), Tube)
                                            If tube1.InItems.Count > 0 AndAlso TypeOf tube1.InItems(0) Is IceThermalStorageUnit _
                                                AndAlso tube2.InItems.Count > 0 AndAlso TypeOf tube2.InItems(0) Is IceThermalStorageUnit Then
                                                sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                            Else
                                                If tube1.IsMainTube OrElse tube2.IsMainTube Then
                                                    sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                                End If
                                            End If
                                        End If

                                    End If

                                ' For a downstream reducer, the MainTube table is used under the
                                ' same tableKey test as for a branch; otherwise BranchToBranch.
                                Case ObjectTypeKeys.レデューサー


                                    If tb.IsMainTube Then
                                        For Each item In Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube.Values
                                            If item.TableKey = tableKey Then
                                                sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If sizeTable Is Nothing Then
                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToBranch

                                    End If

                                ' For a downstream indoor unit, its master's gas and liquid sizes
                                ' are used when both are positive. Otherwise the table depends on
                                ' what feeds the tube: SolenoidToIndoor after a solenoid or HR
                                ' box, BranchToIndoor after anything else.
                                Case ObjectTypeKeys.室内機

                                    Dim indoor As IndoorUnit = CType(If(preRisertb Is Nothing, tb.OutItems(0), preRisertb.OutItems(0)), IndoorUnit)

                                    If indoor.Master IsNot Nothing _
                            AndAlso (indoor.Master.GasPipeSize > 0 And indoor.Master.LiquidPipeSize > 0) Then
                                        If preRisertb IsNot Nothing Then
                                            preRisertb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(indoor.Master.GasPipeSize, indoor.Master.LiquidPipeSize)
                                        Else
                                            tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(indoor.Master.GasPipeSize, indoor.Master.LiquidPipeSize)
                                        End If
                                    End If

                                    If tb.Master Is Nothing Then
                                        Select Case preConObjectTypeKey
                                            Case ObjectTypeKeys.電磁弁, ObjectTypeKeys.集合電磁弁
                                                sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                            Case ObjectTypeKeys.HRBox
                                                sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                            Case Else
                                                sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToIndoor
                                        End Select
                                    End If

                                Case ObjectTypeKeys.ヘッダー
                                    sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToHeader

                                ' For a downstream 電磁弁 in 国内 mode with the two 3-way groups, the
                                ' table depends on what lies past the valve. It is
                                ' BranchToSolenoid when the outgoing tube ends at an indoor unit,
                                ' BranchToSolenoid_Main when it ends at a branch, and no table
                                ' otherwise. Every other group or mode uses BranchToSolenoid.
                                Case ObjectTypeKeys.電磁弁

                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                                        If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY _
                                            OrElse _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then

                                            Dim valve As SolenoidValve = CType(If(preRisertb Is Nothing, tb.OutItems(0), preRisertb.OutItems(0)), SolenoidValve)
                                            If valve.OutItems.Count > 0 AndAlso TypeOf valve.OutItems(0) Is Tube Then
                                                Dim tb2 As Tube = CType(valve.OutItems(0), Tube)
                                                If tb2.OutItems.Count > 0 AndAlso TypeOf tb2.OutItems(0) Is IndoorUnit Then
                                                    sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid
                                                Else
                                                    If tb2.OutItems.Count > 0 AndAlso TypeOf tb2.OutItems(0) Is Branch Then
                                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid_Main
                                                    End If
                                                End If
                                            End If
                                        Else
                                            sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid
                                        End If

                                    Else

                                        sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid

                                    End If

                                ' A downstream compound valve or HR box uses the BranchToCompound
                                ' table. For an HRBox, the capacity is replaced by the Cool50Hz
                                ' total of the indoor units below the box.
                                Case ObjectTypeKeys.集合電磁弁, ObjectTypeKeys.HRBox
                                    sizeTable = Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_BranchToCompound

                                    If nextConObjectTypeKey = ObjectTypeKeys.HRBox Then
                                        capacity = 0.0
                                        Dim box As HRBox = CType(If(preRisertb Is Nothing, tb.OutItems(0), preRisertb.OutItems(0)), HRBox)
                                        ' The list counts each indoor unit once even if the
                                        ' connection query returns it more than once. For example,
                                        ' units of 2.8, 3.6 and the same 2.8 unit again give 6.4.
                                        Dim indoorUnits As New List(Of IndoorUnit)
                                        For Each unit As IndoorUnit In _tubingSystem.Connection.GetBottomConnectedIndoorUnits(box)
                                            If Not indoorUnits.Contains(unit) Then
                                                indoorUnits.Add(unit)
                                                capacity += CDbl(unit.Master.Cool50Hz)
                                            End If
                                        Next
                                    End If

                            End Select

                    End Select

                End If

                ' The search runs only when a table was chosen and the tube being sized (the
                ' upstream-hop tube, if any) still has no master.
                If If(preRisertb Is Nothing, tb, preRisertb).Master Is Nothing AndAlso sizeTable IsNot Nothing Then

                    ' With ice storage in 国内 mode, the MainTube table is searched with the whole
                    ' outdoor capacity, recomputed the same way as for main tubes above.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _tubingSystem.IceThermalStorageUnits.Count > 0 _
                        AndAlso sizeTable Is Lorvolin.FixedDataObjects.FixedDatas.TubeSizeTable_MainTube Then

                        If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                            If _root.ActiveDocument IsNot Nothing Then
                                capacity = If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz)
                            End If
                        Else
                            capacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                        End If
                    End If

                    ' Rows are visited in ascending key order. Within the block for tableKey that
                    ' has a size for the tube type, the last row whose Capacity is not above
                    ' capacity wins, or the first row if capacity is below all of them. With rows
                    ' 5.6, 11.2 and 22.4, a capacity of 14.0 gives 11.2, 3.0 gives 5.6, and 30.0
                    ' gives 22.4.
                    hitTbl = Nothing
                    hitFg = False

                    For Each item In sizeTable.Values

                        If item.TableKey = tableKey Then
                            ' And binds tighter than Or, so a row qualifies when it has a 3-way
                            ' gas size for a 3-way tube or a 2-way gas size for a 2-way tube.
                            If tb.Type = TubeTypes._3Way And item.GasPipeSize3Way > 0 Or tb.Type = TubeTypes._2Way And item.GasPipeSize > 0 Then
                                hitFg = True
                                If capacity < item.Capacity Then
                                    If hitTbl IsNot Nothing Then
                                        Exit For
                                    End If
                                    hitTbl = item
                                    Exit For
                                Else
                                    hitTbl = item
                                End If
                            End If
                        Else
                            ' The search assumes rows for one table key are contiguous: after a
                            ' hit, the first row with a different key ends the loop.
                            If hitFg Then
                                Exit For
                            End If
                        End If

                    Next

                    ' The chosen row's sizes are applied only when all the needed sizes are
                    ' positive, going to the upstream-hop tube when there was one and otherwise to
                    ' tb. A 2-way tube uses the gas and liquid pair, and any other type uses the
                    ' 3-way triple.
                    If hitTbl IsNot Nothing Then
                        With hitTbl
                            If tb.Type = TubeTypes._2Way Then
                                If .GasPipeSize > 0 And .LiquidPipeSize > 0 Then
                                    If preRisertb IsNot Nothing Then
                                        preRisertb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize, .LiquidPipeSize)
                                    Else
                                        tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize, .LiquidPipeSize)
                                    End If

                                End If
                            Else
                                If hitTbl.GasPipeSize3Way > 0 And hitTbl.LiquidPipeSize3Way > 0 And hitTbl.DischargePipeSize3Way > 0 Then
                                    If preRisertb IsNot Nothing Then
                                        preRisertb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize3Way, .LiquidPipeSize3Way, .DischargePipeSize3Way)
                                    Else
                                        tb.BaseMaster = Lorvolin.FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize3Way, .LiquidPipeSize3Way, .DischargePipeSize3Way)
                                    End If

                                End If
                            End If

                        End With
                    End If

                End If

            End With

        End Sub

#End Region

    End Class

End Namespace

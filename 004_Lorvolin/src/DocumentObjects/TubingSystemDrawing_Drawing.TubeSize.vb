' Chooses the pipe size record (gas, liquid and, for 3-way, discharge) for one tube of a tubing
' system drawing, then copies that choice along the riser and up/down runs attached to the tube.
' SetTubeSize finds the object types upstream and downstream of the tube and first tries sizes
' taken straight from a unit's master data. Otherwise it picks one of the FixedDatas size tables
' together with a capacity figure, and the size is looked up in that table. A size that is found
' is written to the tube's BaseMaster and passed to SetSSVTubeSize, and SetUpDownTubeBaseMaster
' then spreads it. Which branch runs depends on the application mode, the outdoor unit group, and
' whether ice storage units, HRBoxes or parallel outdoor units are present.
Option Strict On

Namespace DocumentObjects

    Partial Public Class TubingSystemDrawing_Drawing
        Inherits TubingSystemDrawing

        ''' <summary>
        ''' Sizing happens in three stages: domestic and overseas special cases, then a choice keyed
        ''' on the upstream type bt and downstream type ft, then a capacity scan of the chosen
        ''' table. tb, btb, ftb and tb1 all start as the same tube object, so writing tb1.BaseMaster
        ''' changes tb itself. Any Exit Sub before the end skips both SetSSVTubeSize and
        ''' SetUpDownTubeBaseMaster.
        ''' </summary>
        Public Overrides Sub SetTubeSize(ByVal tb As DocumentObjects.Tube)

            ' bt and ft hold the types of the nearest objects upstream and downstream of the tube;
            ' they stay None unless the connection lookup fills them.
            Dim bt As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
            Dim ft As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
            ' tbFixed is the row picked by the capacity scan; tubeSizeTable is the table that scan
            ' reads, and if it stays Nothing no table lookup is done.
            Dim tbFixed As Lorvolin.FixedDataObjects.FixedTubeSizeTableItem = Nothing
            Dim tubeSizeTable As SortedDictionary(Of Integer, Lorvolin.FixedDataObjects.FixedTubeSizeTableItem) = Nothing
            ' capa is compared with each row's Capacity; the branches below set it from the
            ' outdoor units above or the indoor units below, depending on which side drives the
            ' size.
            Dim capa As Double = 0

            ' After the connection lookup, btb and ftb are the tubes touching the upstream and
            ' downstream objects, so btb.InItems(0) is the upstream object and ftb.OutItems(0) the
            ' downstream one throughout.
            Dim btb As Tube = tb
            Dim ftb As Tube = tb
            Dim tb1 As Tube = tb
            'SSVの場合は配管サイズを設定しない
            'ssvの孫側(下流側)に配管がない時(SSVの下流側が室外機or室内機に繋がっている時)抜け配管サイズが設定されない問題対応
            If _tubingSystem.Connection.CheckSSVSplitDownStream(tb) Then Return

            ' Clearing the size first means every later BaseMaster check reflects only this call's
            ' choice, and a tube that finds no size ends with none rather than a stale one.
            tb1.BaseMaster = Nothing
            ' This call fills bt, btb, ft and ftb; every type test after it reads them, so it must
            ' come first.
            _tubingSystem.Connection.GetTubeConnectObject_exclusionUpdownandRiser(tb, bt, btb, ft, ftb)

            '国内版対応（上から2番目に空いているコードを追加 PpgGlobalModule.ApplicationModeKeys.国内）
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                '2017/10/20 国内版 氷蓄熱ユニットの配管を設定するコードを追加（配管サイズは外部により設定）
                '配下に配管固定がされていた場合外部から配管径を更新しないため、内部で配管設定
                If bt = PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット Then

                    ' With more than one ice storage unit, the size comes from the unit master's
                    ' min or max pipe pair. With one unit, the main-tube table is set instead, and
                    ' because tubeSizeTable is then not Nothing, the type-based selection further
                    ' down is skipped.
                    If _tubingSystem.IceThermalStorageUnits.Count > 1 Then
                        ' The upstream object is cast to IceThermalStorageUnit; without a master,
                        ' no size is fixed here and the later logic runs.
                        Dim iceThermal As DocumentObjects.IceThermalStorageUnit = CType(btb.InItems(0), DocumentObjects.IceThermalStorageUnit)
                        If Not iceThermal.Master Is Nothing Then
                            Dim hp As Double = _tubingSystem.TotalHorsePower
                            Dim gasPipe As Decimal = 0
                            Dim liquidPipe As Decimal = 0
                            ' Horsepower at or above HPBorder takes the Max pair: with HPBorder
                            ' 20, a 24 HP system uses GasPipeSizeMax and LiquidPipeSizeMax, while
                            ' a 16 HP system uses the Min pair.
                            If hp >= Convert.ToDouble(iceThermal.Master.HPBorder) Then
                                'パワフル or ハイパワーの配管径
                                gasPipe = iceThermal.Master.GasPipeSizeMax
                                liquidPipe = iceThermal.Master.LiquidPipeSizeMax
                            Else
                                'ノーマルの配管径
                                gasPipe = iceThermal.Master.GasPipeSizeMin
                                liquidPipe = iceThermal.Master.LiquidPipeSizeMin
                            End If
                            ' A zero in either size, or no matching tube record, falls through to
                            ' the later logic instead of returning.
                            If gasPipe > 0 And liquidPipe > 0 Then
                                tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(gasPipe, liquidPipe, 0)
                                If Not tb1.BaseMaster Is Nothing Then
                                    ' Returning here leaves the SSV tube and the linked up/down
                                    ' tubes untouched by this size.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        '１台だけ設置されている場合
                        tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                    End If

                End If

                '2017/10/11 国内版 左右対称のとき直結の室内機・室外機の配管を外部から更新せず、内部で更新するコード追加
                If _tubingSystem.IndoorUnits.Count = 4 AndAlso bt = PpgGlobalModule.ObjectTypeKeys.分岐菅 And ft = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                    ' Applies only with exactly four indoor units and branches at both ends. The
                    ' division's double-twin sizes are used directly when both are positive and a
                    ' tube record exists for them.
                    If _tubingSystem.OutdoorUnitDivision.DoubleTwinGasPipeSize > 0 And _tubingSystem.OutdoorUnitDivision.DoubleTwinLiquidPipeSize > 0 Then
                        tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(_tubingSystem.OutdoorUnitDivision.DoubleTwinGasPipeSize, _tubingSystem.OutdoorUnitDivision.DoubleTwinLiquidPipeSize, 0)
                        If Not tb1.BaseMaster Is Nothing Then
                            Exit Sub
                        End If
                    End If
                End If

            End If

            '2021/3/3 コード校正
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                '2016/08/24 海外版 並列室外機（複数台）の場合メイン部のみ外部で更新しない
                If _tubingSystem.OutdoorUnits.Count > 1 AndAlso tb1.IsMainTube Then
                    '海外版　並列室外機（複数台）の場合は配管の選定のみ内部で行う
                    tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                    ' Overseas parallel outdoor units: a main tube is sized from the main-tube
                    ' table against the combined capacity of the outdoor units above it.
                    capa = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                End If

            End If

            ' tt selects which table rows apply. It is the division's TubingTableKey, replaced by
            ' the typical outdoor unit master's key when that is positive; for example, division 3
            ' with master 0 gives 3, and master 5 gives 5.
            Dim tt As Integer = 0
            If Not _tubingSystem.OutdoorUnitDivision Is Nothing Then
                tt = _tubingSystem.OutdoorUnitDivision.TubingTableKey
            End If
            If _tubingSystem.OutdoorUnits.Typical.Master.TubingTableKey > 0 Then
                tt = _tubingSystem.OutdoorUnits.Typical.Master.TubingTableKey
            End If

            ' Runs only when no earlier case set a table; the earlier cases that found a size have
            ' already returned.
            If tubeSizeTable Is Nothing Then
                Select Case bt
                    Case PpgGlobalModule.ObjectTypeKeys.室外機
                        ' Upstream outdoor unit: its master's connection sizes are tried first. A
                        ' connected reducer takes precedence and uses the reducer sizes without
                        ' the positive-size check.
                        Dim bo As OutdoorUnit = CType(btb.InItems(0), OutdoorUnit)
                        If Not bo.Master Is Nothing Then
                            If bo.ReducerConnected Then
                                tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(bo.Master.ReducerGasPipeSize, bo.Master.ReducerLiquidPipeSize, 0)
                            Else
                                ' A 3-way unit needs gas, liquid and discharge sizes all positive;
                                ' a 2-way unit uses gas and liquid with discharge 0.
                                If bo.Master.Is3Way Then
                                    If bo.Master.GasPipeSize > 0 And bo.Master.LiquidPipeSize > 0 And bo.Master.DischargePipeSize > 0 Then
                                        tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(bo.Master.GasPipeSize, bo.Master.LiquidPipeSize, bo.Master.DischargePipeSize)
                                    End If
                                Else
                                    If bo.Master.GasPipeSize > 0 And bo.Master.LiquidPipeSize > 0 Then
                                        tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(bo.Master.GasPipeSize, bo.Master.LiquidPipeSize, 0)
                                    End If
                                End If
                            End If
                        End If
                        ' Without a fixed size, capacity comes from the outdoor units above and
                        ' the table depends on what the tube feeds. A downstream indoor unit
                        ' instead supplies its own master sizes, and any other downstream type
                        ' leaves the table Nothing.
                        If tb1.Master Is Nothing Then
                            capa = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                            Select Case ft
                                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                                    tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_OutdoorToBranch
                                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                                    tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_OutdoorToHeader
                                Case PpgGlobalModule.ObjectTypeKeys.室内機
                                    Dim fi As IndoorUnit = CType(ftb.OutItems(0), IndoorUnit)
                                    If Not fi.Master Is Nothing Then
                                        If fi.Master.GasPipeSize > 0 And fi.Master.LiquidPipeSize > 0 Then
                                            tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(fi.Master.GasPipeSize, fi.Master.LiquidPipeSize, 0)
                                        End If
                                    End If
                            End Select
                        End If
                    ' Upstream branch-like objects: capacity is first set by whether the tube is a
                    ' main tube, then the downstream type picks the table and may replace that
                    ' capacity.
                    Case PpgGlobalModule.ObjectTypeKeys.ヘッダー, PpgGlobalModule.ObjectTypeKeys.分岐菅, PpgGlobalModule.ObjectTypeKeys.電磁弁, PpgGlobalModule.ObjectTypeKeys.集合電磁弁, PpgGlobalModule.ObjectTypeKeys.HRBox, PpgGlobalModule.ObjectTypeKeys.レデューサー, PpgGlobalModule.ObjectTypeKeys.トリプル
                        ' A main tube takes the set outdoor unit's cooling capacity for the
                        ' document's cycle (Cool50Hz for Hz50, otherwise Cool60Hz), or the outdoor
                        ' units above when no unit is set; other tubes take the indoor units
                        ' below. With no active document, capa keeps its earlier value.
                        If _tubingSystem.MainTubes.Contains(tb) Then
                            If Not _tubingSystem.SetOutdoorUnit Is Nothing Then
                                If (Not _root.ActiveDocument Is Nothing) Then
                                    capa = Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz))
                                End If
                            Else
                                capa = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                            End If
                        Else
                            capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(tb, False, Nothing)
                        End If
                        Select Case ft
                            Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                                ' A main tube uses the main-tube table only if that table has at
                                ' least one row whose TableKey is tt; otherwise it falls through
                                ' to the branch tables like any other tube.
                                If tb1.IsMainTube Then
                                    '2016/12/08 室外機の型式が変わったら（バージョンアップにより）配管選定のロジックが間違うことがあるので再選定
                                    For Each f As FixedDataObjects.FixedTubeSizeTableItem In FixedDataObjects.FixedDatas.TubeSizeTable_MainTube.Values

                                        If f.TableKey = tt Then

                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                            Exit For

                                        End If

                                    Next

                                End If
                                If tubeSizeTable Is Nothing Then
                                    ' The downstream branch fb drives the choice. If fb connects
                                    ' to an outdoor unit, the upstream outdoor capacity and the
                                    ' outdoor-to-branch table apply. The domestic PAC_BN1形W3WAY
                                    ' and PAC_UXE3_3WAY_リニューアル groups get solenoid-specific
                                    ' tables, and every other case uses branch-to-branch against
                                    ' the indoor capacity below fb.
                                    Dim fb As Branch = CType(ftb.OutItems(0), Branch)
                                    If fb.IsConnectOutdoorUnit Then
                                        capa = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                                        tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_OutdoorToBranch
                                    ElseIf (bt = PpgGlobalModule.ObjectTypeKeys.電磁弁) AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                                        (_tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse
                                        _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
                                        capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(fb, False, Nothing)
                                        tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToBranch
                                    ElseIf (bt = PpgGlobalModule.ObjectTypeKeys.分岐菅) AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                                        (_tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse
                                        _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
                                        ' For those two groups, a 2-way tube between branches uses
                                        ' the solenoid-to-branch table and a 3-way tube the
                                        ' branch-to-branch table.
                                        capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(fb, False, Nothing)
                                        If tb.Type = TubeTypes._2Way Then
                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToBranch
                                        Else
                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToBranch
                                        End If
                                    Else
                                        capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(fb, False, Nothing)
                                        tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToBranch
                                        'PAC-HRBox対応
                                        'Hrboxのブランチから室内機３台接続したとき、室外機からみて上流側の配管でサイズアップしてしまう不具合対策
                                        'ブランチに接続している配管１２が分又菅から分岐していることが前提（HRBoxは分又菅に必ず直結する）
                                        If _root.HRBoxSupported AndAlso bt = PpgGlobalModule.ObjectTypeKeys.HRBox AndAlso
                                            _tubingSystem.Connection.GetBottomConnectedObjectType(fb, PpgGlobalModule.ObjectTypeKeys.室内機) AndAlso
                                            fb.InItems.Count = 2 Then
                                            ' fb must be fed by exactly two tubes. When both come
                                            ' from the same HRBox, this tube is sized for half the
                                            ' indoor capacity below fb against the
                                            ' solenoid-to-indoor table; for example, 5.6 below
                                            ' gives capa 2.8. Two different HRBoxes, or a
                                            ' cooling/heating pair, clear the table so the tube
                                            ' gets no size here. If either feed does not come from
                                            ' an HRBox, the branch-to-branch choice stays.
                                            Dim t1 As Tube = CType(fb.InItems(0), Tube)
                                            Dim t2 As Tube = CType(fb.InItems(1), Tube)
                                            'HRｂoxのBrを流れる容量が１台あたりの容量と同じか、１台あたりは1/2、または1/3か判別するためのコード 
                                            If _tubingSystem.Connection.CheckTubeConnectObject(t1, False) = ObjectTypeKeys.HRBox AndAlso
                                                _tubingSystem.Connection.CheckTubeConnectObject(t2, False) = ObjectTypeKeys.HRBox Then
                                                If t1.InItems(0).Equals(t2.InItems(0)) Then

                                                    '特定機種のみに適用 特定機種のみ電磁弁の個数が取得できる
                                                    If CType(t1.InItems(0), DocumentObjects.HRBox).Master.SetFlag Then
                                                        '冷房モードか暖房モードを判定
                                                        't1の上流側とt2の上流側が同じHRBoxから分岐しているとき
                                                        Dim set_flag As Boolean = True
                                                        Dim hrbox1 As DocumentObjects.HRBox = CType(t1.InItems(0), DocumentObjects.HRBox)
                                                        ' The HRBox default property maps each tube to its
                                                        ' function point; the points are read only when the
                                                        ' master's SetFlag is set, and without it the
                                                        ' halving always applies.
                                                        Dim hrboxpoint1 As PpgGlobalModule.HRBoxFunctionPointKeys = hrbox1(t1)
                                                        Dim hrbox2 As DocumentObjects.HRBox = CType(t2.InItems(0), DocumentObjects.HRBox)
                                                        Dim hrboxpoint2 As PpgGlobalModule.HRBoxFunctionPointKeys = hrbox2(t2)
                                                        ' Both points must be above 電磁弁なし to be compared.
                                                        ' The tests use the enum's numeric order: for a
                                                        ' cooling point1, a point2 above 冷房_未使用台数4 clears
                                                        ' set_flag, and for a heating point1, a point2 below
                                                        ' 暖房_未使用台数1 clears it.
                                                        If hrboxpoint1 > PpgGlobalModule.HRBoxFunctionPointKeys.電磁弁なし = True AndAlso hrboxpoint2 > PpgGlobalModule.HRBoxFunctionPointKeys.電磁弁なし Then
                                                            Select Case hrboxpoint1
                                                                Case PpgGlobalModule.HRBoxFunctionPointKeys.冷房_未使用台数1, PpgGlobalModule.HRBoxFunctionPointKeys.冷房_未使用台数2, PpgGlobalModule.HRBoxFunctionPointKeys.冷房_未使用台数3, PpgGlobalModule.HRBoxFunctionPointKeys.冷房_未使用台数4
                                                                    '冷房時
                                                                    'hrboxpoint2が暖房時
                                                                    If hrboxpoint2 > PpgGlobalModule.HRBoxFunctionPointKeys.冷房_未使用台数4 = True Then
                                                                        set_flag = False
                                                                    End If
                                                                Case PpgGlobalModule.HRBoxFunctionPointKeys.暖房_未使用台数1, PpgGlobalModule.HRBoxFunctionPointKeys.暖房_未使用台数2, PpgGlobalModule.HRBoxFunctionPointKeys.暖房_未使用台数3, PpgGlobalModule.HRBoxFunctionPointKeys.暖房_未使用台数4
                                                                    '暖房時
                                                                    'hrboxpoint2が冷房時
                                                                    If hrboxpoint2 < PpgGlobalModule.HRBoxFunctionPointKeys.暖房_未使用台数1 = True Then
                                                                        set_flag = False
                                                                    End If
                                                            End Select
                                                        End If
                                                        ' set_flag stays True when either point is at or
                                                        ' below 電磁弁なし, so such pairs are halved too.
                                                        If set_flag = True Then
                                                            capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(fb, False, Nothing) / 2
                                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                                        Else
                                                            tubeSizeTable = Nothing
                                                        End If
                                                    Else
                                                        capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(fb, False, Nothing) / 2
                                                        tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                                    End If
                                                Else
                                                    tubeSizeTable = Nothing
                                                End If
                                            End If
                                        End If
                                    End If

                                    '氷蓄熱対応(Icy Source)
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 _
                                        AndAlso _tubingSystem.IceThermalStorageUnits.Count > 0 Then
                                        ' Domestic ice storage: if the object above is a branch fed
                                        ' by two tubes that both come from ice storage units, or either
                                        ' feed is a main tube, the main-tube table overrides the
                                        ' table chosen above.
                                        Dim ftbBranch = TryCast(btb.InItems(0), DocumentObjects.Branch)
                                        ' btb.InItems(0) is the upstream object here. The override
                                        ' needs it to be a branch with exactly two tube inputs,
                                        ' and it can replace a Nothing left by the HRBox case.
                                        If ftbBranch IsNot Nothing AndAlso ftbBranch.InItems.Count = 2 AndAlso TypeOf ftbBranch.InItems(0) Is DocumentObjects.Tube AndAlso TypeOf ftbBranch.InItems(1) Is DocumentObjects.Tube Then
                                            Dim InTube1 = CType(ftbBranch.InItems(0), DocumentObjects.Tube)
                                            Dim InTube2 = CType(ftbBranch.InItems(1), DocumentObjects.Tube)
                                            If InTube1.InItems.Count > 0 AndAlso TypeOf InTube1.InItems(0) Is DocumentObjects.IceThermalStorageUnit AndAlso _
                                                InTube2.InItems.Count > 0 AndAlso TypeOf InTube2.InItems(0) Is DocumentObjects.IceThermalStorageUnit Then
                                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                            Else
                                                If InTube1.IsMainTube OrElse InTube2.IsMainTube Then
                                                    tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                                ' Same main-tube test as the branch case; otherwise a downstream
                                ' reducer uses the branch-to-branch table.
                                If tb1.IsMainTube Then
                                    For Each f As FixedDataObjects.FixedTubeSizeTableItem In FixedDataObjects.FixedDatas.TubeSizeTable_MainTube.Values
                                        If f.TableKey = tt Then
                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_MainTube
                                            Exit For
                                        End If
                                    Next
                                End If
                                If tubeSizeTable Is Nothing Then
                                    tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToBranch
                                End If
                            Case PpgGlobalModule.ObjectTypeKeys.室内機
                                ' A downstream indoor unit's own master sizes win. Only without
                                ' them is a table chosen: solenoid-to-indoor after solenoids,
                                ' compound solenoids or HRBoxes, and branch-to-indoor otherwise.
                                Dim fi As IndoorUnit = CType(ftb.OutItems(0), IndoorUnit)
                                If Not fi.Master Is Nothing Then
                                    If fi.Master.GasPipeSize > 0 And fi.Master.LiquidPipeSize > 0 Then
                                        tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(fi.Master.GasPipeSize, fi.Master.LiquidPipeSize, 0)
                                    End If
                                End If
                                If tb1.Master Is Nothing Then
                                    Select Case bt
                                        Case PpgGlobalModule.ObjectTypeKeys.電磁弁, PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                        Case PpgGlobalModule.ObjectTypeKeys.HRBox
                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_SolenoidToIndoor
                                        Case Else
                                            tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToIndoor
                                    End Select
                                End If
                            Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToHeader
                            Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse
                                        _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                                        ' For the two domestic groups, the table depends on where
                                        ' the tube after the solenoid leads: an indoor unit gives
                                        ' BranchToSolenoid, a branch gives BranchToSolenoid_Main,
                                        ' and anything else leaves no table.
                                        Dim fd As SolenoidValve = CType(ftb.OutItems(0), SolenoidValve)
                                        If fd.OutItems.Count > 0 AndAlso TypeOf fd.OutItems(0) Is Tube Then
                                            Dim td As Tube = CType(fd.OutItems(0), Tube)
                                            If _tubingSystem.Connection.CheckTubeConnectObject_exclusionUpdownandRiser(td, True) = ObjectTypeKeys.室内機 Then
                                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid
                                            ElseIf _tubingSystem.Connection.CheckTubeConnectObject_exclusionUpdownandRiser(td, True) = ObjectTypeKeys.分岐菅 Then
                                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid_Main
                                            End If
                                        End If
                                        ' Exit Select skips the default assignment below, so these
                                        ' groups never fall back to BranchToSolenoid when neither
                                        ' test matched.
                                        Exit Select
                                    End If
                                End If
                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToSolenoid
                            Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToCompound
                            Case PpgGlobalModule.ObjectTypeKeys.HRBox
                                tubeSizeTable = FixedDataObjects.FixedDatas.TubeSizeTable_BranchToCompound
                                ' capa is rebuilt as the Cool50Hz sum of the distinct indoor units
                                ' below the HRBox; uc stops a unit listed twice from counting
                                ' twice. For example, A 2.8, B 3.6 and A again sum to 6.4.
                                capa = 0
                                Dim hr As HRBox = CType(ftb.OutItems(0), HRBox)
                                Dim uc As New List(Of DocumentObjects.IndoorUnit)
                                For Each iu As DocumentObjects.IndoorUnit In _tubingSystem.Connection.GetBottomConnectedIndoorUnits(hr)
                                    If uc.Contains(iu) = False Then
                                        uc.Add(iu)
                                        capa += iu.Master.Cool50Hz
                                    End If
                                Next

                        End Select

                End Select

            End If
            'バージョンアップ対応（プロジェクト早期ダウングレードのため、新規コード選定ロジック入れる）
            If tb1.Master Is Nothing AndAlso tubeSizeTable IsNot Nothing Then
                ' With domestic ice storage, a tube sized from the main-tube table is treated as
                ' an outdoor-side tube, so any capa set by the branches above is overwritten by
                ' the whole system's outdoor capacity.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _tubingSystem.IceThermalStorageUnits.Count > 0 AndAlso tubeSizeTable Is FixedDataObjects.FixedDatas.TubeSizeTable_MainTube Then
                    '氷蓄熱ユニット設置時、外から更新していないので内部で選定させるため室外機側配管とみなすため繋がっている全台数容量計算
                    If Not _tubingSystem.SetOutdoorUnit Is Nothing Then
                        If (Not _root.ActiveDocument Is Nothing) Then
                            capa = Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz))
                        End If
                    Else
                        capa = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                    End If
                End If
                tbFixed = Nothing
                Dim IsTubeSizeConnMatchFlg As Boolean = False
                ' Rows are read in the dictionary's ascending key order. Candidates are rows with
                ' TableKey tt; the last candidate whose Capacity is at or below capa wins, or the
                ' first candidate if capa is below them all. The first non-tt row after a
                ' candidate ends the scan, so one tt group is read as a contiguous run.
                For Each t In tubeSizeTable.Values

                    '2016/06/21 配管選定
                    '室内・室外機結合台数を室内機の容量の合計に６月５日現在応じていない
                    '対策：結合台数別の配管径を選定
                    If tt = t.TableKey Then
                        ' A tt row counts only if it has a gas size for this tube's type; a row
                        ' lacking it is passed over without ending the scan.
                        If (tb1.Type = TubeTypes._3Way And t.GasPipeSize3Way > 0) Or (tb1.Type = TubeTypes._2Way And t.GasPipeSize > 0) Then
                            IsTubeSizeConnMatchFlg = True
                            ' Example with candidate capacities 10, 20 and 30: capa 25 keeps 20
                            ' and stops at 30, capa 20 also keeps 20, capa 5 takes 10, and capa 40
                            ' ends with 30.
                            If capa < t.Capacity Then
                                If tbFixed Is Nothing Then
                                    tbFixed = t
                                    Exit For
                                Else
                                    Exit For
                                End If
                            Else
                                tbFixed = t
                            End If

                        End If
                    ElseIf IsTubeSizeConnMatchFlg = True Then
                        Exit For
                    End If

                Next
                ' No candidate, or no rows for tt, leaves the tube without a size.
                If tbFixed IsNot Nothing Then
                    With tbFixed

                        ' 2-way tubes use the plain gas and liquid sizes with discharge 0; other
                        ' types need all three 3-way sizes positive.
                        If tb1.Type = TubeTypes._2Way Then
                            If .GasPipeSize > 0 And .LiquidPipeSize > 0 Then
                                tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize, .LiquidPipeSize, 0)

                            End If

                        Else

                            If .GasPipeSize3Way > 0 And .LiquidPipeSize3Way > 0 And .DischargePipeSize3Way > 0 Then
                                tb1.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize3Way, .LiquidPipeSize3Way, .DischargePipeSize3Way)

                            End If

                        End If

                    End With
                End If

            End If

            ' The SSV tubes get this size only when one was found.
            If tb1.BaseMaster IsNot Nothing Then
                Me.SetSSVTubeSize(tb, tb1.BaseMaster)
            End If
            ' Runs even when no size was found, so the linked riser and up/down tubes are then
            ' given BaseMaster Nothing as well.
            Me.SetUpDownTubeBaseMaster(tb1)
        End Sub

        ''' <summary>
        ''' Copies a tube's size and size-up settings to the tubes beyond each riser or up/down
        ''' piece. It walks upstream through InItems and downstream through OutItems until it meets
        ''' another kind of object, a piece with a reducer, or a piece with no tube beyond it.
        ''' Example upstream: tb, an UpDown, tube X, riser R whose ConnectedRiser is R2, tube Y,
        ''' then a branch; X and Y are updated and the walk stops at the branch.
        ''' </summary>
        Public Overrides Sub SetUpDownTubeBaseMaster(ByVal tb As DocumentObjects.Tube)

            ' bt and ft are the last tube reached in each direction; they start at tb so the first
            ' step reads tb's own neighbours.
            Dim bt As Tube = tb
            Dim ft As Tube = tb

            If tb.InItems.Count > 0 Then
                Dim objType As ObjectTypeKeys = GetObjectType(tb.InItems(0))
                ' The loop continues while the current object is a riser or up/down piece. objType
                ' is set to None before each step, so a missing or non-tube neighbour ends the
                ' loop.
                Do Until objType <> PpgGlobalModule.ObjectTypeKeys.ライザー AndAlso objType <> PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    If objType = PpgGlobalModule.ObjectTypeKeys.ライザー Then
                        ' Upstream, the walk continues from the inputs of the paired
                        ' ConnectedRiser, not from the riser reached directly.
                        Dim r As Riser = CType(bt.InItems(0), Riser).ConnectedRiser
                        ' A piece with a reducer stops the walk, so the tube beyond it keeps
                        ' whatever size it is given on its own.
                        If r.HasReducer Then
                            Exit Do
                        Else
                            objType = PpgGlobalModule.ObjectTypeKeys.None
                            If r.InItems.Count > 0 Then
                                If GetObjectType(r.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                    bt = CType(r.InItems(0), DocumentObjects.Tube)
                                    ' All five fields are copied from tb, not from the previous
                                    ' hop, so every tube in the run matches the starting tube.
                                    bt.BaseMaster = tb.BaseMaster
                                    bt.SizeUpIndex = tb.SizeUpIndex
                                    bt.IsCompulsionSizeUp = tb.IsCompulsionSizeUp
                                    bt.IsCompulsionSizeUp2 = tb.IsCompulsionSizeUp2
                                    bt.ManualSizeUpIndex = tb.ManualSizeUpIndex
                                    If bt.InItems.Count > 0 Then
                                        objType = GetObjectType(bt.InItems(0))
                                    Else
                                        objType = PpgGlobalModule.ObjectTypeKeys.None
                                    End If
                                End If
                            End If
                        End If
                    ElseIf objType = PpgGlobalModule.ObjectTypeKeys.立上り立下がり Then
                        Dim ud As UpDown = CType(bt.InItems(0), UpDown)
                        If ud.HasReducer Then
                            Exit Do
                        Else
                            objType = PpgGlobalModule.ObjectTypeKeys.None
                            If ud.InItems.Count > 0 Then
                                If GetObjectType(ud.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                    bt = CType(ud.InItems(0), DocumentObjects.Tube)
                                    bt.BaseMaster = tb.BaseMaster
                                    bt.SizeUpIndex = tb.SizeUpIndex
                                    bt.IsCompulsionSizeUp = tb.IsCompulsionSizeUp
                                    bt.IsCompulsionSizeUp2 = tb.IsCompulsionSizeUp2
                                    bt.ManualSizeUpIndex = tb.ManualSizeUpIndex
                                    If bt.InItems.Count > 0 Then
                                        objType = GetObjectType(bt.InItems(0))
                                    Else
                                        objType = PpgGlobalModule.ObjectTypeKeys.None
                                    End If
                                End If
                            End If
                        End If
                    End If
                Loop
            End If

            ' The downstream walk mirrors the upstream one, following OutItems and the same stop
            ' rules.
            If tb.OutItems.Count > 0 Then
                Dim objType As ObjectTypeKeys = GetObjectType(tb.OutItems(0))
                Do Until objType <> PpgGlobalModule.ObjectTypeKeys.ライザー AndAlso objType <> PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    If objType = PpgGlobalModule.ObjectTypeKeys.ライザー Then
                        ' Downstream, the riser reached through OutItems is read directly rather
                        ' than through ConnectedRiser.
                        Dim r As Riser = CType(ft.OutItems(0), Riser)
                        If r.HasReducer Then
                            Exit Do
                        Else
                            objType = PpgGlobalModule.ObjectTypeKeys.None
                            If r.OutItems.Count > 0 Then
                                If GetObjectType(r.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                    ft = CType(r.OutItems(0), DocumentObjects.Tube)
                                    ft.BaseMaster = tb.BaseMaster
                                    ft.SizeUpIndex = tb.SizeUpIndex
                                    ft.IsCompulsionSizeUp = tb.IsCompulsionSizeUp
                                    ft.IsCompulsionSizeUp2 = tb.IsCompulsionSizeUp2
                                    ft.ManualSizeUpIndex = tb.ManualSizeUpIndex
                                    If ft.OutItems.Count > 0 Then
                                        objType = GetObjectType(ft.OutItems(0))
                                    Else
                                        objType = PpgGlobalModule.ObjectTypeKeys.None
                                    End If
                                End If
                            End If
                        End If
                    ElseIf objType = PpgGlobalModule.ObjectTypeKeys.立上り立下がり Then
                        Dim ud As UpDown = CType(ft.OutItems(0), UpDown)
                        If ud.HasReducer Then
                            Exit Do
                        Else
                            objType = PpgGlobalModule.ObjectTypeKeys.None
                            If ud.OutItems.Count > 0 Then
                                If GetObjectType(ud.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                    ft = CType(ud.OutItems(0), DocumentObjects.Tube)
                                    ft.BaseMaster = tb.BaseMaster
                                    ft.SizeUpIndex = tb.SizeUpIndex
                                    ft.IsCompulsionSizeUp = tb.IsCompulsionSizeUp
                                    ft.IsCompulsionSizeUp2 = tb.IsCompulsionSizeUp2
                                    ft.ManualSizeUpIndex = tb.ManualSizeUpIndex
                                    If ft.OutItems.Count > 0 Then
                                        objType = GetObjectType(ft.OutItems(0))
                                    Else
                                        objType = PpgGlobalModule.ObjectTypeKeys.None
                                    End If
                                End If
                            End If
                        End If
                    End If
                Loop
            End If

        End Sub

    End Class

End Namespace

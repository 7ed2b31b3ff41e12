' Keeps the floor selected in the floor tab control in step with the active floor and with the
' page that the main window draws, and holds rule checks and lookups over this system's units and
' tubes. SetActiveFloorTab only selects a tab. The tab control's SelectedIndexChanged handler then
' sets ActiveFloor, which raises ActiveFloorChanged, and switches the main window to that floor's
' page. The other instance methods read the outdoor division, the outdoor and indoor unit lists,
' the main tube and Connection, and return a rate, a charge value or a pass/fail result.
' RefreshEq1600TubesAndBranches fills the _eq1600 collections instead. The shared methods prepare
' an SdoPage with fixed paper settings and the reserved layers.
Imports Belnedex.DrawingObjects
Imports System.Windows.Forms

Imports Belnedex
Imports PpgGlobalModule
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.MessageResourceManager

Namespace DocumentObjects
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

        ''' <summary>
        ''' The setter raises ActiveFloorChanged on every assignment, including Nothing or the floor
        ''' that is already active, so listeners must tolerate repeated notifications.
        ''' </summary>
        Public Property ActiveFloor() As Floor
            Get
                Return _activeFloor
            End Get
            Set(ByVal value As Floor)
                _activeFloor = value
                RaiseEvent ActiveFloorChanged()
            End Set
        End Property

        ''' <summary>
        ''' Selecting the matching tab is all this does directly. The SelectedIndexChanged handler
        ''' below then updates ActiveFloor and the drawn page, so callers get the full switch
        ''' through the tab control's event.
        ''' </summary>
        Public Sub SetActiveFloorTab(ByVal newFloor As Floor)
            Dim tp As C1.Win.C1Command.C1DockingTabPage
            ' Tags are compared by reference with Is. When the selected tab already carries this
            ' floor nothing is reselected, which avoids raising ActiveFloorChanged and redrawing
            ' again.
            If FloorTabControl.SelectedTab.Tag Is Nothing OrElse Not FloorTabControl.SelectedTab.Tag Is newFloor Then
                'アクティブタブを変更する。
                For Each tp In FloorTabControl.TabPages
                    ' The first tab whose Tag is this same Floor instance wins. If no tab carries
                    ' the floor, the selection and ActiveFloor are left unchanged.
                    If tp.Tag Is newFloor Then
                        FloorTabControl.SelectedTab = tp
                        Exit Sub
                    End If
                Next
            End If
        End Sub

        Private Sub _floorTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _floorTabControl.SelectedIndexChanged
            ' Tabs whose Tag is not a Floor are ignored, so switching to them keeps the previous
            ' ActiveFloor and page.
            If _floorTabControl.SelectedTab IsNot Nothing Then
                If TypeOf _floorTabControl.SelectedTab.Tag Is Floor Then
                    ' Going through the property raises ActiveFloorChanged here, before the page
                    ' fields below change. Handlers of that event still see the main window's
                    ' previous active page.
                    Me.ActiveFloor = CType(_floorTabControl.SelectedTab.Tag, Floor)
                    Me._sdoPage = Me.ActiveFloor.Page
                    ' The wrapper, _sdoPage and the main window's active page all point at the
                    ' floor's page before Activate and Draw run, so the drawing happens on the
                    ' newly chosen page.
                    _root.MainWindow.SdoWrapper.ActivePage = Me.ActiveFloor.Page

                    _root.MainWindow.SdoActivePage = ActiveFloor.Page
                    _root.MainWindow.SdoActivePage.Activate()
                    _root.MainWindow.SdoActivePage.Draw()
                End If
            End If
        End Sub

        '######################################################################################################################
        ''' <summary>
        ''' [in]normalRate:  仕様に基づき算出した最小能力比率
        ''' GHP_Wマルチ（60HP）2-Wayの場合の台数制御最小能力比率(%)計算
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetGHP_WmultiMinimunCapacityRate(ByVal normalRate As Double) As Double
            ' Unless the special two-unit case below applies, the result is normalRate itself,
            ' only rounded at the end.
            Dim rate As Double = normalRate
            ' The special case needs an outdoor division of EnergyTypes.GHP that allows at most
            ' two outdoor units, and exactly two units actually placed.
            If Me.OutdoorUnitDivision IsNot Nothing AndAlso _
             Me.OutdoorUnitDivision.Type = EnergyTypes.GHP AndAlso _
             Me.OutdoorUnitDivision.MaxOutdoorUnits = 2 AndAlso _
             _outdoorUnits.Count = 2 Then

                Dim ouDifMode As Boolean = False
                ' A single unit whose master has a SpecialActionKey other than None is enough to
                ' switch to the capacity-based rate. Otherwise normalRate is kept.
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master.SpecialActionKey <> OutdoorUnitSpecialActionKeys.None Then
                        '台数制御時特別機能設定有
                        ouDifMode = True : Exit For
                    End If
                Next
                If ouDifMode Then
                    Dim minCapability As Double = 0
                    Dim sumCapability As Double = 0
                    Dim minRatio As Double = 0
                    ' Finds the unit with the smallest cooling capacity and takes its
                    ' MinCapacityRatio as a fraction, summing both capacities along the way. On
                    ' equal capacities the smaller ratio is kept. Zero marks "nothing chosen yet",
                    ' so a unit with zero capacity never stays the minimum once a nonzero one
                    ' follows.
                    For Each ou As OutdoorUnit In _outdoorUnits
                        Dim ouCap As Double = ou.GetCapacity(CoolHeatKeys.冷房)
                        sumCapability += ouCap
                        If minCapability = 0 Then
                            minCapability = ouCap
                            minRatio = ou.Master.MinCapacityRatio / 100
                        ElseIf ouCap < minCapability Then
                            minCapability = ouCap
                            minRatio = ou.Master.MinCapacityRatio / 100
                        ElseIf ouCap = minCapability Then
                            If (ou.Master.MinCapacityRatio / 100) < minRatio Then
                                minRatio = ou.Master.MinCapacityRatio / 100
                            End If
                        End If
                    Next
                    If minCapability <> 0 AndAlso _
                     sumCapability <> 0 Then
                        ' This is the smallest unit's minimum output as a percentage of the
                        ' combined capacity. For example, units of 20 and 30 with ratios of 50 and
                        ' 40 give minCapability 20, minRatio 0.5 and sum 50, so 20 * 0.5 / 50 *
                        ' 100 = 20.
                        rate = minCapability * minRatio / sumCapability * 100
                    End If
                End If
            End If

            ' Both paths are rounded to two decimals with midpoint values rounded away from zero.
            rate = Math.Round(rate, 2, MidpointRounding.AwayFromZero)
            Return rate
        End Function

        '''---------------------------------------------------------------------------------------''
        ''' <summary>
        ''' バレル配管　1600リファレンスチェック
        ''' </summary>
        ''' <remarks></remarks>
        '''---------------------------------------------------------------------------------------''
        Public Sub RefreshEq1600TubesAndBranches()
            'System1600pxチェック
            _eq1600Tubes1.Clear()
            _eq1600Tubes2.Clear()
            _eq1600branches1.Clear()
            _eq1600branches2.Clear()
            _eq1600Ous1.Clear()
            Dim ouws As New List(Of OutdoorUnit)
            ' All five collections are emptied just above. If the system has no outdoor division,
            ' is not IsUXEquipment1600 or has no indoor units, they are left empty rather than
            ' holding results from an earlier call.
            If Me.OutdoorUnitDivision IsNot Nothing AndAlso _
                Me.IsUXEquipment1600 AndAlso _
                Me.IndoorUnits.Count > 0 AndAlso _
                Me.IndoorUnits.Count > 0 Then

                For Each iu As IndoorUnit In Me.IndoorUnits
                    ' Only indoor units with exactly two inlet items take part. Their two inlets
                    ' are traced separately into set 1 and set 2.
                    If iu.InItems.Count = 2 Then
                        ouws.Clear()
                        ' The first inlet is traced provisionally into set 1. The outdoor units it
                        ' reaches are gathered in ouws so the branch below can decide which set it
                        ' belongs to.
                        Me.Connection.GetTopConnectedTubesAndBranches(iu.InItems(0), _eq1600Tubes1, _eq1600branches1, ouws)
                        ' When the Typical outdoor unit is reachable from the first inlet, that
                        ' inlet stays in set 1 and the second inlet goes to set 2. Otherwise the
                        ' roles are swapped so that set 1 always holds the side leading to
                        ' Typical.
                        If ouws.Contains(Me.OutdoorUnits.Typical) Then
                            _eq1600Ous1.AddRange(ouws)
                            Me.Connection.GetTopConnectedTubesAndBranches(iu.InItems(1), _eq1600Tubes2, _eq1600branches2, ouws)
                        Else
                            ' Clearing here removes everything in set 1, including tubes and
                            ' branches gathered for earlier indoor units, before the swapped
                            ' tracing refills it.
                            _eq1600Tubes1.Clear()
                            _eq1600branches1.Clear()
                            Me.Connection.GetTopConnectedTubesAndBranches(iu.InItems(0), _eq1600Tubes2, _eq1600branches2, ouws)
                            ' In the swapped case the outdoor units reached from the second inlet
                            ' are written straight into _eq1600Ous1.
                            Me.Connection.GetTopConnectedTubesAndBranches(iu.InItems(1), _eq1600Tubes1, _eq1600branches1, _eq1600Ous1)
                        End If
                    End If
                Next
            End If
        End Sub
        '''---------------------------------------------------------------------------------------''
        ''' <summary>
        ''' T1マルチ接続台数,屋内機混在確認
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        '''---------------------------------------------------------------------------------------''
        Public Function Check_T1Multi_IndoorUnitConflicts(ByVal eShapes As SdoShapeList) As Boolean
            ' An empty message means no conflict. The first conflict found fills it and ends both
            ' loops.
            Dim strMessage As String = String.Empty
            For Each shape As SdoShape In eShapes
                If TypeOf shape.Tag Is ShapeTagItem Then
                    Dim tagItem As ShapeTagItem = CType(shape.Tag, ShapeTagItem)
                    ' The category comes from a placed unit's division or from a division itself.
                    ' Any other tag leaves it at None, and that shape is skipped.
                    Dim catekey As IndoorUnitCategoryKeys = IndoorUnitCategoryKeys.None
                    If TypeOf tagItem.Item Is FixedIndoorUnit Then
                        catekey = CType(tagItem.Item, FixedIndoorUnit).Division.CategoryKey
                    ElseIf TypeOf tagItem.Item Is FixedIndoorUnitDivision Then
                        catekey = CType(tagItem.Item, FixedIndoorUnitDivision).CategoryKey
                    End If

                    If catekey <> IndoorUnitCategoryKeys.None Then

                        For Each iu As IndoorUnit In Me.IndoorUnits
                            ' Compares the incoming category with each existing indoor unit's
                            ' master division category. The rules are symmetric: 直膨コイル付外気処理ユニット
                            ' and both ハイフレッシュ kinds each conflict with both クリーンＰＡＣ kinds, in
                            ' either direction. All other pairs pass.
                            Select Case catekey
                                Case IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット
                                    Select Case iu.MasterDivision.CategoryKey
                                        Case IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形, _
                                            IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形
                                            strMessage = "直膨コイル付外気処理ユニットは、クリーンエアコンとは組み合わせできません。"
                                    End Select
                                Case IndoorUnitCategoryKeys.天井埋込形ハイフレッシュ, _
                                    IndoorUnitCategoryKeys.床置形ハイフレッシュ
                                    Select Case iu.MasterDivision.CategoryKey
                                        Case IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形, _
                                            IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形
                                            strMessage = "ハイフレッシュタイプは、クリーンエアコンとは組み合わせできません。"
                                    End Select
                                Case IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形, _
                                    IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形
                                    Select Case iu.MasterDivision.CategoryKey
                                        Case IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット
                                            strMessage = "クリーンエアコンは、直膨コイル付外気処理ユニットとは組み合わせできません。"
                                        Case IndoorUnitCategoryKeys.床置形ハイフレッシュ, _
                                            IndoorUnitCategoryKeys.天井埋込形ハイフレッシュ
                                            strMessage = "クリーンエアコンは、ハイフレッシュタイプとは組み合わせできません。"
                                    End Select
                            End Select
                            ' Only the first conflict is reported, so the user sees one message
                            ' even if several shapes or units clash.
                            If strMessage <> "" Then Exit For
                        Next
                    End If
                End If
                If strMessage <> "" Then Exit For
            Next

            If strMessage <> "" Then
                ' The warning is shown modally with the application's product name as caption, and
                ' False tells the caller to reject the shapes.
                MessageBox.Show(strMessage, _
                             Application.ProductName, _
                             MessageBoxButtons.OK, _
                             MessageBoxIcon.Exclamation)
                Return False
            End If

            ' True also when eShapes is empty or none of the shapes carries an indoor unit
            ' category.
            Return True
        End Function
        ''' <summary>
        ''' The base implementation always reports TseriesGHPType.none. A derived class may override
        ''' it to report a type.
        ''' </summary>
        Public Overridable Function GetTseriesMultitType() As TseriesGHPType
            Return TseriesGHPType.none
        End Function
        '**************************************************
        ' 機能　3分岐ビル用マルチ用の追加冷媒量を取得する
        ' 戻り値 kg
        '入力 液配管径
        '*************************************************
        Public Function GetAddChargeValue(ByVal liquidPipeSize As Decimal) As Decimal
            Dim AddCharge As Decimal
            ' The first table applies only in domestic mode to the three listed group keys, and
            ' returns at once. Another mode, a missing division or another group falls through to
            ' the general table below.
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    If Me.OutdoorUnitDivision Is Nothing Then Exit Select
                    Select Case Me.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.PAC_UX3_3WAY, _
                             OutdoorUnitGroupKeys.PAC_UXE3_3WAY, _
                             OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル
                            ' Decimal Case values must match exactly, so a size such as 9.5 gets
                            ' 0. For example, 12.7 gives 0.09 here but 0.128 from the general
                            ' table.
                            Select Case liquidPipeSize
                                Case 6.35D
                                    AddCharge = 0.023D
                                Case 9.52D
                                    AddCharge = 0.05D
                                Case 12.7D
                                    AddCharge = 0.09D
                                Case 15.88D
                                    AddCharge = 0.135D
                                Case 19.05D
                                    AddCharge = 0.195D
                                Case 22.22D
                                    AddCharge = 0.28D
                                Case 25.4D
                                    AddCharge = 0.355D
                                Case Else
                                    AddCharge = 0
                            End Select
                            Return AddCharge
                    End Select
            End Select
            Select Case liquidPipeSize
                Case 6.35D
                    AddCharge = 0.026D
                Case 9.52D
                    AddCharge = 0.056D
                Case 12.7D
                    AddCharge = 0.128D
                Case 15.88D
                    AddCharge = 0.185D
                Case 19.05D
                    AddCharge = 0.259D
                Case 22.22D
                    AddCharge = 0.366D
                Case 25.4D
                    ' Only the 25.4 size depends on the energy type: 0.49 for a PAC division,
                    ' otherwise 0.456, which also covers a missing division.
                    If Not Me.OutdoorUnitDivision Is Nothing AndAlso _
                Me.OutdoorUnitDivision.Type = EnergyTypes.PAC Then
                        AddCharge = 0.49D
                    Else
                        AddCharge = 0.456D
                    End If
                Case Else
                    AddCharge = 0
            End Select

            Return AddCharge
        End Function
        Public Function Check_MainLength50mOver() As Boolean
            ' Without an outdoor division, a main tube or an eligible group, mainLength stays 0
            ' and the method returns False.
            Dim maxMainLength As Double = 50 'メイン配管最大長
            Dim mainLength As Double = 0
            If Not OutdoorUnitDivision Is Nothing Then
                If Not _mainTube Is Nothing Then
                    Dim bMain_Length As Boolean = False
                    ' Only the listed group keys of the current application mode are measured.
                    ' Every other group skips the measurement.
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        Select Case OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱, _
                                 OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ, _
                                 OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ, _
                                OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ, _
                                OutdoorUnitGroupKeys.PAC_BS形スーパーWマルチ高効率, _
                                OutdoorUnitGroupKeys.PAC_BN1形W3WAY, _
                                OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, _
                                OutdoorUnitGroupKeys.PAC_UX4_2WAY, _
                                OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, _
                                OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UX5_2WAY, _
                                OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, _
                                OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_ULR5_2WAY, _
                                OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, _
                                OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル, _
                                OutdoorUnitGroupKeys.PAC_UX4_設備用, _
                                OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                                bMain_Length = True
                        End Select
                    ElseIf Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        Select Case OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way, _
                                OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way, _
                                OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, _
                                OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way, _
                                OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, _
                                OutdoorUnitGroupKeys.PAC_mini_8_10HP, _
                                OutdoorUnitGroupKeys.PAC_2WAY_MS3
                                bMain_Length = True
                        End Select
                    End If

                    If bMain_Length Then
                        ' The main run starts with _mainTube. If a reducer follows directly and a
                        ' tube follows it, that tube's length is added and the tube becomes the
                        ' segment whose branch is examined next.
                        Dim mainTemp As Tube = _mainTube
                        mainLength = _mainTube.Length
                        If _mainTube.OutItems.Count > 0 AndAlso _
                            GetObjectType(_mainTube.OutItems(0)) = ObjectTypeKeys.レデューサー Then
                            Dim redu As Reducer = CType(_mainTube.OutItems(0), Reducer)
                            If redu.OutItems.Count > 0 AndAlso _
                            GetObjectType(redu.OutItems(0)) = ObjectTypeKeys.配管 Then
                                mainLength += CType(redu.OutItems(0), Tube).Length
                                mainTemp = CType(redu.OutItems(0), Tube)
                            End If
                        End If
                        ' When the main run ends at a branch, the path from each indoor unit back
                        ' to that branch is measured. Only tubes sharing the main segment's
                        ' BaseMaster count, and tubes whose first out item is a 室内機 or 電磁弁 are
                        ' left out, so the run is not extended into unit connections.
                        If mainTemp.OutItems.Count > 0 AndAlso _
                            GetObjectType(mainTemp.OutItems(0)) = ObjectTypeKeys.分岐菅 Then
                            Dim bran As Branch = CType(mainTemp.OutItems(0), Branch)

                            '2011.5.4 関連するインド機からのメイン配管が複数ある場合は、最長配管で計算する
                            Dim maxTubeLength As Double = 0
                            For Each id As IndoorUnit In Me._indoorUnits
                                Dim temp As Double = 0
                                bran = CType(mainTemp.OutItems(0), Branch)
                                For Each main_temp As Tube In Me.Connection.GetTopConnectedTubes(id, bran)
                                    If Not main_temp.BaseMaster Is Nothing AndAlso _
                                       main_temp.BaseMaster.Equals(mainTemp.BaseMaster) Then
                                        If main_temp.OutItems.Count > 0 Then
                                            Select Case GetObjectType(main_temp.OutItems(0))
                                                Case ObjectTypeKeys.室内機, _
                                                    ObjectTypeKeys.電磁弁
                                                    ' Continue For here continues the inner tube loop,
                                                    ' so only this tube is left uncounted.
                                                    Continue For
                                            End Select
                                            temp += main_temp.Length
                                        End If
                                    End If
                                Next


                                ' Returns as soon as one indoor unit's path makes the total exceed
                                ' the limit. For example, a main run of 30 plus a reducer tube of
                                ' 5 gives 35, so a path of 10 passes (45) and a path of 18 returns
                                ' True (53).
                                If mainLength + temp > maxMainLength Then
                                    Return True
                                Else
                                    maxTubeLength = Math.Max(maxTubeLength, temp)
                                End If
                            Next
                            ' Every path already passed the check above, so when a branch exists
                            ' the final comparison cannot exceed the limit. Without a branch only
                            ' the main run is compared.
                            mainLength += maxTubeLength
                        End If
                    End If
                End If
            End If

            Return mainLength > maxMainLength
        End Function

        ''' <summary>
        ''' Shared, so it can prepare any page, also one not yet assigned to a floor. It sets A3
        ''' paper at scale 1, anchors it to all four sides, and then adds the reserved layers.
        ''' </summary>
        Public Shared Sub InitializeSdoPage(ByVal sdoPage As SdoPage, _
                                            Optional ByVal initializeBackground As Boolean = True)
            sdoPage.PaperKey = SdoPaperKeys.A3
            sdoPage.PaperScale = 1
            sdoPage.PaperAnchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom

            TubingSystem.InitializeLayers(sdoPage)
        End Sub

        '''---------------------------------------------------------------------------------------''
        ''' <summary>
        ''' レイヤをシートに挿入する
        ''' </summary>
        ''' <param name="page"></param>
        ''' <remarks></remarks>
        '''---------------------------------------------------------------------------------------''
        Public Shared Sub InitializeLayers(ByVal page As SdoPage)
            ' Maps each reserved layer key to the layer name given to the page when the layer is
            ' created.
            Dim decFixLayer As New Dictionary(Of ReservedLayerKeys, String)
            decFixLayer.Add(ReservedLayerKeys.Grid, "Grid")
            decFixLayer.Add(ReservedLayerKeys.RefrigerantTubing, "RefrigerantTubing")
            decFixLayer.Add(ReservedLayerKeys.ControlWiring, "ControlWiring")
            decFixLayer.Add(ReservedLayerKeys.ControlWiringDecoration, "ControlWiringOption")
            decFixLayer.Add(ReservedLayerKeys.PowerSupplyWiring, "PowerSupplyWiring")
            decFixLayer.Add(ReservedLayerKeys.PowerSupplyWiringDecoration, "PowerSupplyWiringDecoration")
            decFixLayer.Add(ReservedLayerKeys.Unit, "Unit")
            decFixLayer.Add(ReservedLayerKeys.Information, "Information")
            decFixLayer.Add(ReservedLayerKeys.Accessories, "Accesories")
            decFixLayer.Add(ReservedLayerKeys.Branch, "Branch")
            decFixLayer.Add(ReservedLayerKeys.RefrigerantInformation, "RefrigerantInformation")
            decFixLayer.Add(ReservedLayerKeys.TubingSize, "TubingSize")
            decFixLayer.Add(ReservedLayerKeys.TubingLength, "TubingLength")
            decFixLayer.Add(ReservedLayerKeys.Elevation, "Elevation")
            decFixLayer.Add(ReservedLayerKeys.Controllers, "Controllers")
            decFixLayer.Add(ReservedLayerKeys.GroupControlWire, "GroupControlWire")
            decFixLayer.Add(ReservedLayerKeys.Debug, "Debug")
            decFixLayer.Add(ReservedLayerKeys.SystemBorder, "System Border")
            decFixLayer.Add(ReservedLayerKeys.FreeText, "Free Text")
            decFixLayer.Add(ReservedLayerKeys.FreeText_RefrigerantTubing, "Free Text Refrigerant Tubing")
            decFixLayer.Add(ReservedLayerKeys.FreeText_ControlWiring, "Free Text Control Wiring")
            decFixLayer.Add(ReservedLayerKeys.FreeText_PowerSupplyWiring, "Free Text Power Supply Wiring")
            decFixLayer.Add(ReservedLayerKeys.FreeLine, "Free Line")
            decFixLayer.Add(ReservedLayerKeys.TubeAccessories, "TubeAccessories")
            decFixLayer.Add(ReservedLayerKeys.DrawingSchematicBalanceTube, "DrawingSchematicBalanceTube")
            decFixLayer.Add(ReservedLayerKeys.UnitComment, "UnitComment")
            decFixLayer.Add(ReservedLayerKeys.TubingSystemName, "TubingSystemName")
            decFixLayer.Add(ReservedLayerKeys.UserInterface, "UserInterface")
            decFixLayer.Add(ReservedLayerKeys.DrawingCaptureBalanceTube, "DrawingCaptureBalanceTube")
            decFixLayer.Add(ReservedLayerKeys.BranchInfomation, "BranchInfomation")

            For Each kvp As KeyValuePair(Of ReservedLayerKeys, String) In decFixLayer
                Dim layerKey As ReservedLayerKeys = kvp.Key
                Dim layerName As String = kvp.Value


                ' Layers already on the page are left untouched, so running this again on an
                ' existing page adds only missing layers and keeps current Enabled, PointSearch
                ' and Visible settings.
                If Not page.Layers.Contains(layerKey) Then
                    Dim addLayer As SdoLayer = page.Layers.Add(layerKey, layerName)

                    ' The first Select decides whether a new layer is enabled and
                    ' point-searchable. TubingSize, Elevation and Debug are also hidden. Any layer
                    ' not listed is enabled and searchable.
                    Select Case layerKey
                        Case ReservedLayerKeys.ControlWiringDecoration, _
                             ReservedLayerKeys.PowerSupplyWiringDecoration, _
                             ReservedLayerKeys.RefrigerantInformation, _
                             ReservedLayerKeys.Information, _
                             ReservedLayerKeys.GroupControlWire, _
                             ReservedLayerKeys.SystemBorder, _
                             ReservedLayerKeys.Grid, _
                             ReservedLayerKeys.DrawingCaptureBalanceTube
                            addLayer.Enabled = False
                            addLayer.PointSearch = False

                        Case ReservedLayerKeys.Branch, _
                             ReservedLayerKeys.TubeAccessories, _
                             ReservedLayerKeys.DrawingSchematicBalanceTube
                            addLayer.Enabled = False
                            addLayer.PointSearch = True

                        Case ReservedLayerKeys.TubingSize, _
                             ReservedLayerKeys.Elevation, _
                             ReservedLayerKeys.Debug
                            addLayer.Enabled = False
                            addLayer.PointSearch = False
                            addLayer.Visible = False

                        Case Else
                            addLayer.Enabled = True
                            addLayer.PointSearch = True

                    End Select
                    ' Visibility is decided separately from the first Select, so a layer can end
                    ' up enabled but hidden, for example ControlWiring. ControlWiringDecoration is
                    ' both disabled and hidden.
                    Select Case layerKey
                        Case ReservedLayerKeys.ControlWiring, _
                             ReservedLayerKeys.ControlWiringDecoration, _
                             ReservedLayerKeys.PowerSupplyWiring, _
                             ReservedLayerKeys.PowerSupplyWiringDecoration, _
                             ReservedLayerKeys.GroupControlWire, _
                             ReservedLayerKeys.UserInterface, _
                             ReservedLayerKeys.BranchInfomation
                            addLayer.Visible = False
                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Result Changeイベントの定義　TVに反映一部でも良い或いは全てでも可能。
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RaiseResultChanged()
            ' A Visual Basic event can only be raised inside its declaring class, so this lets
            ' other code trigger ResultChanged for this system.
            RaiseEvent ResultChanged()
        End Sub

    End Class
End Namespace

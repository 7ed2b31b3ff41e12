' Exposes a tubing system's state: the page it draws on, its drawing mode and docking tab, the
' collections of equipment, tubes, wiring and comments it owns, and scalar settings such as
' elevation, water values and minimum room dimensions. Most members are plain accessors over
' backing fields; Elevation and MeasureCoefficient also clear _saved when their value changes.
' Derived values are read from the outdoor-unit collection, the first unit's division and
' SetOutdoorUnit: GroupKey, MaxOutdoorUnits and MaxIndoorUnits scan unit masters with fallbacks,
' CapacityRatio divides indoor by outdoor capacity for the document's cycle, and SpecialSystemType
' maps the group key and unit count to a system type. GetActivePage and the SdoPage getter both
' depend on DrawingMode and ActiveFloor, and GetActivePage can set ActiveFloor as a side effect.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Command
Imports Belnedex.DrawingObjects
Imports C1.Win.C1FlexGrid

Namespace DocumentObjects
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "変数"
        ' "ルート


        '## グローブバルブ対応

        '## コメント追加
        '## エラー配管対応

        '## 配管長さ制限対応
        '## 2020/11/16 ファイル連結対応 S
        '## 2020/11/16 E

        '## 2021/02/02 S
        '## 2021/02/02 E
        '## 2021/06/15 洗浄レス配管
        '## 2021/06/17 EQ1600のSVラインの短縮対応


#End Region

#Region "プロパティ"


#Region "page関連"
        ''' <summary>
        ''' Picks the page for the current mode. In 系統図 mode it returns the SdoPage property, which
        ''' in that mode is _sdoPage. Otherwise it returns the active floor's page. With no active
        ''' floor it adopts the first floor in FloorList, makes it ActiveFloor and returns its page,
        ''' so later reads of SdoPage see that floor too. With an empty FloorList and no active
        ''' floor it returns Nothing and leaves ActiveFloor unset.
        ''' </summary>
        Public Function GetActivePage() As SdoPage
            Dim ret As SdoPage = Nothing

            If DrawingMode = DrawingModeKeys.系統図 Then
                ret = SdoPage
            ElseIf ActiveFloor IsNot Nothing Then
                ret = ActiveFloor.Page
            Else
                ' The loop exits after its first pass, so only the first floor in the dictionary's
                ' enumeration order is ever taken.
                For Each floorItem As Floor In FloorList.Values
                    ActiveFloor = floorItem
                    ret = floorItem.Page
                    Exit For
                Next
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Integer-keyed floors; their enumeration order is what GetActivePage and
        ''' GetFloorIndexFromAsignedFloors treat as floor order.
        ''' </summary>
        Public ReadOnly Property FloorList As Dictionary(Of Integer, Floor)
            Get
                Return _floorList
            End Get
        End Property

        Public Property DrawingMode As DrawingModeKeys
            Get
                Return _drawingMode
            End Get
            Set(ByVal value As DrawingModeKeys)
                _drawingMode = value
                ' The setter also recolours the tab: 平面図 gets the capture-mode colour and every
                ' other mode the schematic colour, so _tabPage has to exist before DrawingMode is
                ' first assigned.
                _tabPage.ForeColor = If(_drawingMode = DrawingModeKeys.平面図, PpgConstants.CaptureMode_ImageColor, PpgConstants.SchematicMode_ImageColor)
            End Set
        End Property

        Public ReadOnly Property Connection As TubingSystemConnection
            Get
                Return _connection
            End Get
        End Property
        Public ReadOnly Property Drawing As TubingSystemDrawing
            Get
                Return _drawing
            End Get
        End Property
        Public ReadOnly Property ErrorCheckClass As TubingSystemErrorCheck
            Get
                Return _errorCheck
            End Get
        End Property


        ''' <summary>
        ''' Division key of the first outdoor unit only, or 0 when the collection is empty; later
        ''' units are not consulted.
        ''' </summary>
        Public ReadOnly Property OutdoorUnitDivisionID As Integer
            Get
                Dim ret As Integer = 0
                If _outdoorUnits.Count > 0 Then ret = _outdoorUnits.ItemAt(0).MasterDivision.Key
                Return ret
            End Get
        End Property

        ''' <summary>
        ''' Division object of the first outdoor unit, or Nothing when there are no outdoor units.
        ''' GroupKey, MaxOutdoorUnits, CapacityRatio, SpecialSystemType and the capacity flags below
        ''' all branch on or fall back to this.
        ''' </summary>
        Public ReadOnly Property OutdoorUnitDivision As FixedDataObjects.FixedOutdoorUnitDivision
            Get
                Dim ret As FixedDataObjects.FixedOutdoorUnitDivision = Nothing
                If _outdoorUnits.Count > 0 Then ret = _outdoorUnits.ItemAt(0).MasterDivision
                Return ret
            End Get
        End Property

        '## 2020/11/24 印刷時に名前を表示する S
        Public Property NameComment As Comment
            Get
                Return _nameComment
            End Get
            Set(ByVal value As Comment)
                _nameComment = value
            End Set
        End Property
        '## 2020/11/24 E

        '## 2020/11/16 ファイル連結対応 S
        Public ReadOnly Property SystemLinks As List(Of SystemLink)
            Get
                Return _systemLinks
            End Get
        End Property
        '## 2020/11/16 E

        Public ReadOnly Property ErrorLists As ErrorListItems
            Get
                Return _errorLists
            End Get
        End Property


        Public Property SdoPage As SdoPage
            Get
                ' The getter and setter are not symmetric. The setter always stores _sdoPage, but
                ' outside 系統図 mode the getter ignores that field and returns the active floor's
                ' page, or Nothing with no active floor. Unlike GetActivePage, it never chooses a
                ' floor.
                Return If(DrawingMode = DrawingModeKeys.系統図,
                          _sdoPage,
                          If(ActiveFloor IsNot Nothing,
                             ActiveFloor.Page,
                             Nothing))
            End Get
            Set(ByVal value As SdoPage)
                _sdoPage = value
            End Set
        End Property


        Public ReadOnly Property BorderRect As SdoRectRegion
            Get
                Return _borderRect
            End Get
        End Property

        ''' <summary>
        ''' Docking tab for this system; its caption follows Text and its fore colour follows
        ''' DrawingMode.
        ''' </summary>
        Public ReadOnly Property TabPage As C1DockingTabPage
            Get
                Return _tabPage
            End Get
        End Property

#End Region

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                ' The base text is stored first, then the tab caption is refreshed from
                ' SystemName, whose getter reads _text.
                MyBase.Text = value
                TabPage.Text = SystemName
            End Set
        End Property

        Public Overridable Property SystemName As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                ' Routing through Text keeps the tab caption in step with the name.
                Text = value
            End Set
        End Property

        Public Property Order As Integer
            Get
                Return _order
            End Get
            Set(ByVal value As Integer)
                _order = value
            End Set
        End Property

        Public Property Elevation As Double
            Get
                Return _elevation
            End Get
            Set(ByVal value As Double)
                ' Only an actual change marks the system unsaved; assigning the current value
                ' leaves _saved as it was.
                If _elevation <> value Then
                    _elevation = value
                    _saved = False
                End If
            End Set
        End Property

        '## 実測係数
        Public Property MeasureCoefficient As Double
            Get
                Return _measureCoefficient
            End Get
            Set(ByVal value As Double)
                ' Same rule as Elevation: _saved is cleared only when the coefficient really
                ' changes.
                If _measureCoefficient <> value Then
                    _measureCoefficient = value
                    _saved = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' This setter, and the plain setters after it down to RiserBaseName, store the value
        ''' without touching _saved.
        ''' </summary>
        Public Property Temperature As Temperature
            Get
                Return _temperature
            End Get
            Set(ByVal value As Temperature)
                _temperature = value
            End Set
        End Property

        Public Property WaterTemp As PpgGlobalModule.TemperaturePair
            Get
                Return _waterTemp
            End Get
            Set(ByVal value As PpgGlobalModule.TemperaturePair)
                _waterTemp = value
            End Set
        End Property

        Public Property WaterFlow As Double
            Get
                Return _waterFlow
            End Get
            Set(ByVal value As Double)
                _waterFlow = value
            End Set
        End Property

        Public Property AntiFreezeSolution As Double
            Get
                Return _antiFreezeSolution
            End Get
            Set(ByVal value As Double)
                _antiFreezeSolution = value
            End Set
        End Property

        Public Property MinRoomDimensionWidth As Double
            Get
                Return _minRoomDimensionWidth
            End Get
            Set(ByVal value As Double)
                _minRoomDimensionWidth = value
            End Set
        End Property

        Public Property MinRoomDimensionLength As Double
            Get
                Return _minRoomDimensionLength
            End Get
            Set(ByVal value As Double)
                _minRoomDimensionLength = value
            End Set
        End Property

        Public Property MinRoomDimensionHeight As Double
            Get
                Return _minRoomDimensionHeight
            End Get
            Set(ByVal value As Double)
                _minRoomDimensionHeight = value
            End Set
        End Property

        Public Property MinBottomFloorRoomDimensionWidth As Double
            Get
                Return _minBottomFloorRoomDimensionWidth
            End Get
            Set(ByVal value As Double)
                _minBottomFloorRoomDimensionWidth = value
            End Set
        End Property

        Public Property MinBottomFloorRoomDimensionLength As Double
            Get
                Return _minBottomFloorRoomDimensionLength
            End Get
            Set(ByVal value As Double)
                _minBottomFloorRoomDimensionLength = value
            End Set
        End Property

        Public Property MinBottomFloorRoomDimensionHeight As Double
            Get
                Return _minBottomFloorRoomDimensionHeight
            End Get
            Set(ByVal value As Double)
                _minBottomFloorRoomDimensionHeight = value
            End Set
        End Property

        Public Property CanvasBlockCount As Integer
            Get
                Return _canvasBlockCount
            End Get
            Set(ByVal value As Integer)
                _canvasBlockCount = value
            End Set
        End Property

        Public Property RiserBaseName As String
            Get
                Return _riserBaseName
            End Get
            Set(ByVal value As String)
                _riserBaseName = value
            End Set
        End Property

        Public Sub Activate()
            ' Registers this system as the owner collection's active system.
            _ownerCollection.ActiveSystem = Me
            Dim mode As DrawingModeKeys = DrawingMode
        End Sub

        Public ReadOnly Property OutdoorUnits As OutdoorUnits
            Get
                Return _outdoorUnits
            End Get
        End Property
        Public ReadOnly Property IndoorUnits As IndoorUnits
            Get
                Return _indoorUnits
            End Get
        End Property
        Public ReadOnly Property IceThermalStorageUnits As IceThermalStorageUnits
            Get
                Return _iceThermalStorageUnits
            End Get
        End Property
        Public ReadOnly Property Branches As Branches
            Get
                Return _branches
            End Get
        End Property
        Public ReadOnly Property HeaderJoints As HeaderJoints
            Get
                Return _headerJoints
            End Get
        End Property
        Public ReadOnly Property Tubes As Tubes
            Get
                Return _tubes
            End Get
        End Property
        Public ReadOnly Property Risers As Risers
            Get
                Return _risers
            End Get
        End Property
        Public ReadOnly Property UpDowns As UpDowns
            Get
                Return _upDowns
            End Get
        End Property
        Public ReadOnly Property SolenoidValves As SolenoidValves
            Get
                Return _solenoidValves
            End Get
        End Property
        Public ReadOnly Property CompoundSolenoidValves As CompoundSolenoidValves
            Get
                Return _compoundSolenoidValves
            End Get
        End Property
        '## グローブバルブ対応
        Public ReadOnly Property SafetyShutoffValveKits As SafetyShutoffValveKits
            Get
                Return _safetyShutoffValveKits
            End Get
        End Property
        '## 2021/06/17 EQ1600のSVラインの短縮対応 S
        Public ReadOnly Property Eq1600Tubes1 As Tubes
            Get
                Return _eq1600Tubes1
            End Get
        End Property
        Public ReadOnly Property Eq1600Tubes2 As Tubes
            Get
                Return _eq1600Tubes2
            End Get
        End Property
        Public ReadOnly Property Eq1600Branches1 As Branches
            Get
                Return _eq1600branches1
            End Get
        End Property
        Public ReadOnly Property Eq1600Branches2 As Branches
            Get
                Return _eq1600branches2
            End Get
        End Property

        Public ReadOnly Property Eq1600Ous1 As List(Of OutdoorUnit)
            Get
                Return _eq1600Ous1
            End Get
        End Property
        Public ReadOnly Property HRBoxes As HRBoxes
            Get
                Return _hrBoxes
            End Get
        End Property

        ''' <summary>
        ''' Held as Decimal, unlike the Double dimension and water settings above.
        ''' </summary>
        Public Property HRBoxBetweenLength As Decimal
            Get
                Return _hrboxBetweenLength
            End Get
            Set(ByVal value As Decimal)
                _hrboxBetweenLength = value
            End Set
        End Property
        '## 2021/06/17 EQ1600のSVラインの短縮対応 E
        Public ReadOnly Property TripleBranches As TripleBranches
            Get
                Return _tripleBranches
            End Get
        End Property
        Public ReadOnly Property Reducers As Reducers
            Get
                Return _reducers
            End Get
        End Property
        Public ReadOnly Property ControlWires As ControlWires
            Get
                Return _controlWires
            End Get
        End Property
        Public ReadOnly Property LinkSystems As LinkSystems
            Get
                Return _linkSystems
            End Get
        End Property
        Public ReadOnly Property ControllerAdaptors As ControllerAdaptors
            Get
                Return _controllerAdaptors
            End Get
        End Property
        '## 2021/06/15 洗浄レス配管 S
        Public ReadOnly Property CleanlessPipingKits As CleanlessPipingKits
            Get
                Return _cleanlessPipingKits
            End Get
        End Property
        '## 2021/06/15 E

        Public ReadOnly Property PowerWires As PowerWires
            Get
                Return _powerWires
            End Get
        End Property
        Public ReadOnly Property PowerSwitches As PowerSwitches
            Get
                Return _powerSwitches
            End Get
        End Property

        Public Property PowerSupplyWiringType As PpgGlobalModule.PowerSupplyWiringTypeKeys
            Get
                Return _powerSupplyWiringTypeKey
            End Get
            Set(ByVal value As PpgGlobalModule.PowerSupplyWiringTypeKeys)
                _powerSupplyWiringTypeKey = value
            End Set
        End Property

        '## コメント追加
        Public ReadOnly Property Comments As Comments
            Get
                Return _comments
            End Get
        End Property

        ''' <summary>
        ''' Returns the zero-based position of targetFloor in FloorList's enumeration order, or -1
        ''' if none matches. Floors are matched by Key, not by reference, and targetFloor must not
        ''' be Nothing. For example, with floors keyed 3, 5 and 8 in that order, a target with key 8
        ''' gives 2.
        ''' </summary>
        Public Function GetFloorIndexFromAsignedFloors(ByVal targetFloor As Floor) As Integer
            Dim ret As Integer = -1
            Dim counter As Integer = 0
            For Each floorItem As Floor In FloorList.Values
                If floorItem.Key = targetFloor.Key Then
                    ret = counter
                    Exit For
                End If
                counter += 1
            Next
            Return ret

        End Function

        ''' <summary>
        ''' The first outdoor unit whose master has a non-zero GroupKey decides the result, and
        ''' later units are ignored even if they differ. If no master supplies one, the division's
        ''' GroupKey is used, and with no division the result stays 0.
        ''' </summary>
        Public ReadOnly Property GroupKey As PpgGlobalModule.OutdoorUnitGroupKeys
            Get
                Dim ret As PpgGlobalModule.OutdoorUnitGroupKeys = 0
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master IsNot Nothing AndAlso ou.Master.GroupKey <> 0 Then
                        ret = ou.Master.GroupKey
                        Exit For
                    End If
                Next
                If ret = 0 AndAlso OutdoorUnitDivision IsNot Nothing Then ret = OutdoorUnitDivision.GroupKey
                Return ret
            End Get
        End Property

        ''' <summary>
        ''' Falls back through three sources, treating 0 as "not set" at each step. The first is the
        ''' first unit master with a non-zero limit, then SetOutdoorUnit's Division, then
        ''' OutdoorUnitDivision. A source that genuinely holds 0 therefore always falls through to
        ''' the next one.
        ''' </summary>
        Public ReadOnly Property MaxOutdoorUnits As Integer
            Get
                Dim ret As Integer = 0
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master IsNot Nothing AndAlso ou.Master.MaxOutdoorUnits <> 0 Then
                        ret = ou.Master.MaxOutdoorUnits
                        Exit For
                    End If
                Next
                If ret = 0 AndAlso SetOutdoorUnit IsNot Nothing AndAlso SetOutdoorUnit.Division IsNot Nothing Then ret = SetOutdoorUnit.Division.MaxOutdoorUnits
                '再度取れない場合は室外機部門データから取得
                If ret = 0 AndAlso OutdoorUnitDivision IsNot Nothing Then ret = OutdoorUnitDivision.MaxOutdoorUnits
                Return ret
            End Get
        End Property
        ''' <summary>
        ''' Starts from the unit masters and then lets two special cases override the result.
        ''' Masters without a limit are skipped. For a GHP division the non-zero limits are summed
        ''' over all units. For any other type the first non-zero limit is taken and the scan stops.
        ''' </summary>
        Public ReadOnly Property MaxIndoorUnits As Integer
            Get
                Dim ret As Integer = 0
                Dim hfInFlg As Boolean = False
                Dim t1wInFlg As Boolean = False
                Dim t1wMaxSize As Integer = 0
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master IsNot Nothing Then
                        ' 40馬力ハイフレッシュ180
                        If ou.Master.SpecialActionKey = FixedDataObjects.OutdoorUnitSpecialActionKeys.GHP_SGWH850orSGWZ850 Then hfInFlg = True

                        '## 2021/01/04 GHP T1大空間 TGWH800 S-----
                        If ou.Master.SpecialActionKey = FixedDataObjects.OutdoorUnitSpecialActionKeys.GHP_T1_WMulti OrElse ou.Master.SpecialActionKey = FixedDataObjects.OutdoorUnitSpecialActionKeys.GHP_TGWH850orTGWZ850 Then
                            '## 2021/01/04 -----E
                            t1wInFlg = True
                            ' t1wMaxSize is the combined UnitSize of every unit carrying either of
                            ' the two special-action keys tested above; the Select below uses it
                            ' as the pair's capacity.
                            t1wMaxSize += ou.Master.UnitSize
                        End If
                        ' Under GHP, two masters with limits 24 and 24 give 48; otherwise the
                        ' first gives 24. Exit For also stops the flag checks, so units after that
                        ' point cannot set hfInFlg or t1wInFlg.
                        If ou.Master.MaxIndoorUnits <> 0 Then
                            '20201021 GHP Type　対応 mod start
                            If OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
                                ret += ou.Master.MaxIndoorUnits
                            Else
                                ret = ou.Master.MaxIndoorUnits
                                Exit For
                            End If
                            '20201021 GHP Type　対応 mod end
                        End If
                    End If
                Next

                ' With the flag set and two or more outdoor units, the loop's result is replaced
                ' by the fixed value 48.
                If hfInFlg AndAlso _outdoorUnits.Count >= 2 Then ret = 48
                ' Applies only to exactly two outdoor units and replaces both the loop result and
                ' the 48 above. Sums of 450+450=900 and 530+480=1010 pick their own limits.
                ' 560+560=1120 is in the listed set. 530+560=1090 is not listed but is at least
                ' 1065, so it also takes the 1120-and-above limit. 500+500=1000 matches nothing
                ' and keeps the earlier value.
                If t1wInFlg AndAlso _outdoorUnits.Count = 2 Then
                    Dim calcCapa As Integer = t1wMaxSize
                    Select Case calcCapa
                        Case 900
                            ' The limits are read from the fixed LimitValues table by key rather
                            ' than written here.
                            ret = FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.最大室内機数_GHP_T1Wマルチ900形)
                        Case 1010
                            ret = FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.最大室内機数_GHP_T1Wマルチ1010形)
                        Case 1120, 1160, 1270, 1420, 1560, 1700
                            ret = FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.最大室内機数_GHP_T1Wマルチ1120形以上)
                        Case Else
                            If calcCapa >= 1065 Then
                                ret = FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.最大室内機数_GHP_T1Wマルチ1120形以上)
                            End If
                    End Select
                End If

                Return ret
            End Get
        End Property

        '## 配管長さ制限対応
        Public ReadOnly Property LengthCheckItems As Dictionary(Of TubingLengthCheckItemKeys, PpgGlobalModule.TubingLengthCheckItem)
            Get
                Return _lengthCheckItems
            End Get
        End Property
        '## 2021/06/15 EQ1600横展開 S
        Public ReadOnly Property EqLengthCheckItems2 As Dictionary(Of TubingLengthCheckItemKeys, PpgGlobalModule.TubingLengthCheckItem)
            Get
                Return _eqLengthCheckItems2
            End Get
        End Property
        '## 2021/06/15 EQ1600横展開 E
        '## エラー配管対応
        Public Property TubingError As Boolean
            Get
                Return _tubingError
            End Get
            Set(ByVal value As Boolean)
                _tubingError = value
            End Set
        End Property

        ''' <summary>
        ''' Selected outdoor unit model. It is read by MaxOutdoorUnits, IsUXEquipment1600,
        ''' CapacityRatio and SpecialSystemType; the setter does not clear _saved.
        ''' </summary>
        Public Property SetOutdoorUnit As FixedDataObjects.FixedOutdoorUnit
            Get
                Return _setOutdoorUnit
            End Get
            Set(ByVal value As FixedDataObjects.FixedOutdoorUnit)
                _setOutdoorUnit = value
            End Set
        End Property

        '## 2021/06/14 アズール１６００対応
        Public ReadOnly Property IsUXEquipment1600 As Boolean
            Get
                ' ret starts as False and becomes True only when the division's group key is one
                ' of the two listed keys and the selected model's UnitSize is exactly 1600. A
                ' missing division or missing selected model also yields False.
                Dim ret As Boolean
                If OutdoorUnitDivision IsNot Nothing AndAlso _setOutdoorUnit IsNot Nothing Then
                    Select Case OutdoorUnitDivision.GroupKey
                        ' ５５形かつ選択機1600だったら１６００のチェック関数を適用する
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                            If _setOutdoorUnit.UnitSize = 1600 Then
                                ret = True
                            End If
                    End Select
                End If
                Return ret
            End Get
        End Property

        ''' <summary>
        ''' Default indexed property, so callers can read it as system(coolHeatKey). It returns a
        ''' percentage: 分子, the summed indoor capacity, over 分母, the outdoor capacity, both read for
        ''' the active document's cycle (the 50 Hz column when Cycle is Hz50, otherwise 60 Hz). A
        ''' key other than 冷房 selects the heating columns.
        ''' </summary>
        Default Public ReadOnly Property CapacityRatio(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Double
            Get
                Dim 分母 As Double = 0
                Dim 分子 As Double = 0

                ' Without an active document both sums stay 0. The result is then 0, unless the
                ' unit-count check further down returns 100.
                If _root.ActiveDocument IsNot Nothing Then

                    If OutdoorUnitDivision IsNot Nothing AndAlso _setOutdoorUnit IsNot Nothing Then

                        ' The hybrid flag depends on ApplicationMode. In 国内 mode either of two
                        ' group keys sets it, and in 海外版 mode one other key does. When the flag is
                        ' set, the selected model's capacity is not used for 分母.
                        Dim ehpHybridFlg As Boolean = False
                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                                    ehpHybridFlg = True
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                If OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_ハイブリッド Then
                                    ehpHybridFlg = True
                                End If
                        End Select

                        If ehpHybridFlg = False Then
                            If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                分母 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _setOutdoorUnit.Cool50Hz, _setOutdoorUnit.Cool60Hz))
                            Else
                                分母 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _setOutdoorUnit.Hot50Hz, _setOutdoorUnit.Hot60Hz))
                            End If
                        End If

                    End If

                    ' Fallback when 分母 is still 0, which covers hybrid groups, no selected model,
                    ' or a selected model with zero capacity. For the ice-storage group key with a
                    ' selected model, that model's capacity is read. Otherwise the capacities of
                    ' all outdoor units with a master are summed.
                    If 分母 = 0 AndAlso OutdoorUnitDivision IsNot Nothing Then
                        If OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱 And _setOutdoorUnit IsNot Nothing Then
                            If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                分母 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _setOutdoorUnit.Cool50Hz, _setOutdoorUnit.Cool60Hz))
                            Else
                                分母 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, _setOutdoorUnit.Hot50Hz, _setOutdoorUnit.Hot60Hz))
                            End If
                        Else
                            For Each ou As OutdoorUnit In _outdoorUnits
                                If ou.Master IsNot Nothing Then
                                    If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                        分母 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, ou.Master.Cool50Hz, ou.Master.Cool60Hz))
                                    Else
                                        分母 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, ou.Master.Hot50Hz, ou.Master.Hot60Hz))
                                    End If
                                End If
                            Next
                        End If
                    End If

                    分子 = 0
                    ' Indoor units without a master add nothing to 分子.
                    For Each iu As IndoorUnit In _indoorUnits
                        If iu.Master IsNot Nothing Then
                            If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
                                分子 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, iu.Master.Cool50Hz, iu.Master.Cool60Hz))
                            Else
                                分子 += Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, iu.Master.Hot50Hz, iu.Master.Hot60Hz))
                            End If
                        End If
                    Next

                End If

                '########## 2018/05/22 蓄熱ビル用マルチが直交配管でない場合、ビル用マルチベース室内機全台選択で「100％」を表示 S

                If OutdoorUnitDivision IsNot Nothing Then

                    ' ----- 20231002 GHPスマートビルマルチ 追加
                    Dim capaChkFlg As Boolean = False
                    ' Sets capaChkFlg only for the group keys listed for the current application
                    ' mode. Other modes and other keys skip the shortcut below.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        Select Case OutdoorUnitDivision.GroupKey
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S1_大空間,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大空間,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1AH43_大空間,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_AH45
                                capaChkFlg = True
                        End Select
                    ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        Select Case OutdoorUnitDivision.GroupKey
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S1_大空間,
                                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大空間
                                capaChkFlg = True
                        End Select
                    End If

                    If capaChkFlg Then
                        ' Six indoor units per outdoor unit: with 2 outdoor units, exactly 12
                        ' indoor units returns 100 at once, whatever 分母 and 分子 hold.
                        Dim limVal As Integer = _outdoorUnits.Count * 6

                        If IndoorUnits.Count = limVal Then Return 100
                    End If
                End If
                '########## 2018/05/22 蓄熱ビル用マルチが直交配管でない場合、ビル用マルチベース室内機全台選択で「100％」を表示 E

                If 分母 > 0 Then
                    ' Rounded to four decimals before scaling. With 分子 = 50.0 and 分母 = 56.0 the
                    ' quotient 0.892857… becomes 0.8929, so the result is 89.29.
                    Return Math.Round(分子 / 分母, 4) * 100
                Else
                    ' A non-positive 分母 returns 0 instead of dividing.
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Checked only in 海外版 mode; every other mode returns False. An indoor unit counts if
        ''' either its master or its division carries HighFreshFlg, and the scan stops at the first
        ''' match.
        ''' </summary>
        Public ReadOnly Property IsHighFreshSelected As Boolean
            Get
                Dim t1 = False
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                    For Each iu As IndoorUnit In IndoorUnits
                        If iu.Master IsNot Nothing AndAlso iu.Master.HighFreshFlg Then
                            t1 = True
                            Exit For
                        End If
                        If iu.MasterDivision IsNot Nothing AndAlso iu.MasterDivision.HighFreshFlg Then
                            t1 = True
                            Exit For
                        End If
                    Next

                End If

                Return t1
            End Get
        End Property

        Public ReadOnly Property IsActualCapacityNewLayout As Boolean
            Get
                If OutdoorUnitDivision IsNot Nothing Then
                    ' True when the division's layout key is 新レイアウト. With no division the getter
                    ' ends without a Return, so Visual Basic yields False.
                    Return OutdoorUnitDivision.ActualCapacityLayoutKey = PpgGlobalModule.LayoutKeys.新レイアウト
                End If
            End Get
        End Property

        Public ReadOnly Property GetActualCapacityLayoutKey As Integer
            Get
                ' The division's layout key as an Integer, or 0 with no division.
                Dim ret As Integer = 0
                If OutdoorUnitDivision IsNot Nothing Then
                    ret = OutdoorUnitDivision.ActualCapacityLayoutKey
                End If

                Return ret
            End Get
        End Property

        Public ReadOnly Property IsCancelActualCapacity As Boolean
            Get
                Dim ret As Boolean = False

                ' With no division the result is False, even if indoor units carry the cancel
                ' flag. Otherwise the division's own flag wins, and failing that any indoor unit
                ' whose division sets ActualCapacityCancelFlg makes the result True.
                If OutdoorUnitDivision IsNot Nothing Then

                    If OutdoorUnitDivision.ActualCapacityCancel = True Then
                        ret = True
                    Else
                        'AHUキットが選択されている場合
                        For Each iu As IndoorUnit In IndoorUnits
                            If iu.MasterDivision IsNot Nothing AndAlso iu.MasterDivision.ActualCapacityCancelFlg Then
                                ret = True
                                Exit For
                            End If
                        Next
                    End If

                End If

                Return ret
            End Get

        End Property
        Public ReadOnly Property IsActualAHUKitCapacity As Boolean
            Get
                Dim ret As Boolean = True

                ' 国内 mode always answers False before any unit is examined.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    Return False
                End If

                ' Otherwise ret starts True. It becomes False if the division cancels actual
                ' capacity, or if any indoor unit with a division has AHUkitFlg False. With no
                ' division, no indoor units, or only indoor units lacking a division, it stays
                ' True.
                If OutdoorUnitDivision IsNot Nothing Then
                    If OutdoorUnitDivision.ActualCapacityCancel = True Then
                        ret = False
                    Else
                        'AHUキットが選択されている場合、AHUkitFlg=False
                        For Each iu As IndoorUnit In IndoorUnits
                            If iu.MasterDivision IsNot Nothing AndAlso iu.MasterDivision.AHUkitFlg = False Then
                                ret = False
                                Exit For
                            End If
                        Next

                    End If
                End If

                Return ret

            End Get
        End Property

        Public ReadOnly Property LimitDensity As Double
            Get
                ' Recomputed by CalcLimitDensity on every read rather than cached.
                Return CalcLimitDensity()
            End Get
        End Property

        Public ReadOnly Property RoomCapacity As Double
            Get
                ' Product of the three minimum room dimensions, rounded to one decimal: 5.0 × 2.5
                ' × 4.2 gives 52.5. If any dimension is left at 0, the capacity is 0.
                Return Math.Round(_minRoomDimensionWidth * _minRoomDimensionHeight * _minRoomDimensionLength, 1)
            End Get
        End Property

        Public ReadOnly Property BottomRoomCapacity As Double
            Get
                ' Same calculation over the bottom-floor minimum dimensions.
                Return Math.Round(_minBottomFloorRoomDimensionWidth * _minBottomFloorRoomDimensionHeight * _minBottomFloorRoomDimensionLength, 1)
            End Get
        End Property

        Public ReadOnly Property SpecialSystemType As PpgGlobalModule.SpecialSystemTypes
            Get
                ' Starts at Basic and stays there for any group key or unit count not matched
                ' below. The key comes from GroupKey, so it reflects the first master with a key
                ' before the division.
                Dim ret As PpgGlobalModule.SpecialSystemTypes = PpgGlobalModule.SpecialSystemTypes.Basic
                Select Case GroupKey
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト32_40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
                        ' These groups become GHPTwin only with exactly two outdoor units; any
                        ' other count stays Basic.
                        If _outdoorUnits.Count = 2 Then
                            ret = PpgGlobalModule.SpecialSystemTypes.GHPTwin
                        End If

                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_Wマルチ60馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP
                        ' These groups become GHPDualTwin only with exactly four outdoor units.
                        If _outdoorUnits.Count = 4 Then
                            ret = PpgGlobalModule.SpecialSystemTypes.GHPDualTwin
                        End If

                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形氷蓄熱エコアイス別置
                        ' Both ice-storage groups map to their type regardless of unit count.
                        ret = PpgGlobalModule.SpecialSystemTypes.EcoIce

                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱
                        ret = PpgGlobalModule.SpecialSystemTypes.SuperWMultiIce
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル
                        ' Two units give GHPTwin, four give GHPDualTwin, and any other count stays
                        ' Basic.
                        If _outdoorUnits.Count = 2 Then
                            ret = PpgGlobalModule.SpecialSystemTypes.GHPTwin
                        ElseIf _outdoorUnits.Count = 4 Then
                            ret = PpgGlobalModule.SpecialSystemTypes.GHPDualTwin
                        End If

                    ' Same two-or-four rule, but applied only in 国内 mode; in 海外版 mode these keys
                    ' stay Basic.
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                        '## 2020/03/16 大空間マルチに限定 S
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            '## 2020/03/16 大空間マルチに限定 E
                            If _outdoorUnits.Count = 2 Then
                                ret = PpgGlobalModule.SpecialSystemTypes.GHPTwin
                            ElseIf _outdoorUnits.Count = 4 Then
                                ret = PpgGlobalModule.SpecialSystemTypes.GHPDualTwin
                            End If
                        End If
                    '## 2021/04/27 ヘッダー途中接続対応
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                        ' The type depends on the selected model's UnitSize. Sizes 850, 1120 and
                        ' 1400 give the one-line type and 1600 gives the two-line type. Any other
                        ' size, or no selected model, leaves Basic.
                        If Me.SetOutdoorUnit IsNot Nothing Then
                            Select Case Me.SetOutdoorUnit.UnitSize
                                Case 850, 1120, 1400
                                    ret = PpgGlobalModule.SpecialSystemTypes.PACFloorDuct_1Line
                                Case 1600
                                    ret = PpgGlobalModule.SpecialSystemTypes.PACFloorDuct_2Line
                            End Select
                        End If


                End Select
                Return ret
            End Get
        End Property

#Region "初期封入量"
        Public ReadOnly Property InitialChargeAmount As Double
            Get
                ' Sums AddChargePerUnit over outdoor units that have a master, so units without
                ' one add nothing. Two units with 3.5 and 4.0 give 7.5, and an empty collection
                ' gives 0.
                Dim ret As Double = 0
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master IsNot Nothing Then ret += ou.Master.AddChargePerUnit
                Next
                Return ret
            End Get
        End Property
#End Region

#End Region

    End Class

End Namespace

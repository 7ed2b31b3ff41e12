' Holds one tubing system of a document: its own tab page, the floor tab control placed inside it,
' the drawing, connection and error-check helpers, and one collection per kind of equipment,
' wiring or annotation in the system. The constructor builds all of this up front. It picks
' plan-drawing or schematic helpers from the initial drawing mode, and it creates some collections
' only when the root's application mode or feature flags ask for them. RefreshFloorTabPages
' rebuilds the floor tabs from FloorList, keeps the earlier selection where it can, and sets
' ActiveFloor. GetFloorTab then finds pages by floor key, but only after RefreshFloorTabPages has
' created the tab control.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.Drawing
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
    ''' <summary>
    '''  チューブ配管システム
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

        Public Event ErrorListChanged As ErrorListChangedEventHandler
        Public Event ResultChanged As ResultChangedEventHandler
        Public Event ActiveFloorChanged As ActiveFloorChangedEventHandler

        ''' <summary>
        ''' _root comes from the owning collection in the constructor, and every mode or feature
        ''' check there reads it, so it must be set before anything else.
        ''' </summary>
        Protected _root As Root = Nothing
        Protected _sdoPage As SdoPage = Nothing
        Protected _sdoPageInitialized As Boolean = False
        ''' <summary>
        ''' _tabPage is this system's own tab, and its Tag points back to the system.
        ''' RefreshFloorTabPages clears whatever it holds and puts the floor tab control inside it.
        ''' </summary>
        Protected WithEvents _tabPage As C1DockingTabPage = Nothing
        Protected _drawingMode As DrawingModeKeys = DrawingModeKeys.None
        Protected _connection As TubingSystemConnection = Nothing
        Protected _drawing As TubingSystemDrawing = Nothing
        Protected _errorCheck As TubingSystemErrorCheck = Nothing
        Protected WithEvents _errorLists As ErrorListItems = Nothing
        Protected _orm As ObjectRelationManager = Nothing
        ''' <summary>
        ''' Starts empty in the constructor; the floor tab pages are built from the values of
        ''' FloorList.
        ''' </summary>
        Protected _floorList As Dictionary(Of Integer, Floor) = Nothing
        Protected _order As Integer = 0
        Protected _elevation As Double = 0
        Protected _measureCoefficient As Double = 1.2
        Protected _temperature As Temperature = Nothing
        Protected _waterTemp As PpgGlobalModule.TemperaturePair = Nothing
        Protected _antiFreezeSolution As Double = 0
        Protected _waterFlow As Double = 0
        Protected _minRoomDimensionWidth As Double = 0 '幅[m]
        Protected _minRoomDimensionLength As Double = 0 '長さ[m]
        Protected _minRoomDimensionHeight As Double = 0 '高さ[m]

        Protected _linkSystemNumber As Integer = 1
        Protected _canvasBlockCount As Integer = 0 'キャンバスブロック数

        Protected _setOutdoorUnit As Lorvolin.FixedDataObjects.FixedOutdoorUnit
        Protected _outdoorUnits As OutdoorUnits = Nothing 'TubingSystem内の室外機コレクション
        Protected _indoorUnits As IndoorUnits = Nothing 'TubingSystem内の室内機コレクション
        Protected _iceThermalStorageUnits As IceThermalStorageUnits = Nothing 'TubingSystem内の蓄熱槽コレクション
        Protected _tubes As Tubes = Nothing 'TubingSystem内のチューブコレクション
        Protected _branches As Branches = Nothing 'TubingSystem内の分岐管コレクション
        Protected _headerJoints As HeaderJoints = Nothing 'TubingSystem内のヘッダージョイントコレクション
        Protected _solenoidValves As SolenoidValves = Nothing 'TubingSystem内の電磁弁コレクション
        Protected _compoundSolenoidValves As CompoundSolenoidValves = Nothing 'TubingSystem内の組合せ電磁弁コレクション
        Protected _safetyShutoffValveKits As SafetyShutoffValveKits = Nothing 'TubingSystem内の安全弁キットコレクション
        Protected _tripleBranches As TripleBranches = Nothing 'TubingSystem内のＴ管コレクション
        Protected _reducers As Reducers = Nothing 'TubingSystem内の大小変換コレクション
        Protected _risers As Risers = Nothing 'TubingSystem内の立ち上り管コレクション
        Protected _upDowns As UpDowns = Nothing 'TubingSystem内の上下管コレクション
        Protected _controlWires As ControlWires = Nothing 'TubingSystem内の制御線コレクション
        Protected _linkSystems As LinkSystems = Nothing
        Protected _controllerAdaptors As ControllerAdaptors = Nothing
        Protected _powerWires As PowerWires = Nothing ' 動力線
        Protected _powerSwitches As PowerSwitches = Nothing 'パワースイッチ
        Protected _powerSupplyWiringTypeKey As PpgGlobalModule.PowerSupplyWiringTypeKeys = PpgGlobalModule.PowerSupplyWiringTypeKeys.None
        Protected _comments As Comments = Nothing 'コメントコレクション
        Protected _mainTube As Tube = Nothing
        Protected _tubingError As Boolean = False 'SetCheckTubingSizeと、CheckTubingSizeの値を書き換え用に入れた。Tubingのラベルに反映される
        Protected _lengthCheckItems As Dictionary(Of TubingLengthCheckItemKeys, PpgGlobalModule.TubingLengthCheckItem) = Nothing '配管長チェック
        Protected _borderRect As SdoRectRegion = Nothing 'それぞれのシステムに枠を書く為の座標を格納
        Public LastGridShape As SdoShape = Nothing '最後に見えてるグリッドのシェイプ
        Public WorkValue As Double '作業用の変数

        Protected _systemLinks As List(Of SystemLink) = Nothing
        Protected _ranks As Dictionary(Of PpgGlobalModule.IndoorUnitCategoryKeys, Integer) = Nothing
        Protected _nameComment As Comment = Nothing

        Protected _afterEditEventCancel As Boolean = False

        Protected _operationMode As PpgGlobalModule.OperationModeKeys = PpgGlobalModule.OperationModeKeys.None '運転時モード

        Protected WithEvents _floorTabControl As C1DockingTab = Nothing 'タブコントロール
        Protected _activeFloor As Floor = Nothing
        Protected _riserBaseName As String = ""
        Protected _mainTubes As List(Of Tube) = Nothing

        Public Property ShowFloorSettingTab As Boolean = False
        Protected WithEvents _floorSelectMenu As System.Windows.Forms.ContextMenuStrip = Nothing
        Protected _remoteControllers As Dictionary(Of Integer, Integer) = Nothing
        Protected _minBottomFloorRoomDimensionWidth As Double = 0 '幅[m]
        Protected _minBottomFloorRoomDimensionLength As Double = 0 '長さ[m]
        Protected _minBottomFloorRoomDimensionHeight As Double = 0 '高さ[m]

        '国内EQ1600用
        Protected _cleanlessPipingKits As CleanlessPipingKits = Nothing
        ''' <summary>
        ''' These EQ1600 fields, _cleanlessPipingKits, _safetyShutoffValveKits and
        ''' _eqLengthCheckItems2 are created only in 国内 application mode and stay Nothing in any
        ''' other mode, so code that reaches them must allow for Nothing.
        ''' </summary>
        Protected _eq1600Tubes1 As Tubes = Nothing
        Protected _eq1600Tubes2 As Tubes = Nothing
        Protected _eq1600branches1 As Branches = Nothing
        Protected _eq1600branches2 As Branches = Nothing
        Protected _eq1600Ous1 As List(Of OutdoorUnit)
        Protected _eqLengthCheckItems2 As Dictionary(Of TubingLengthCheckItemKeys, PpgGlobalModule.TubingLengthCheckItem) = Nothing '国内EQ1600単独　配管長チェック

        Protected _tubingSizeErrorCount As Integer = 0                  'ツリービューのStaticETextの個数
        Protected _tubingSizeCheckCount As Integer = 0                  '処理ループ回数の設定
        ''' <summary>
        ''' Created at declaration, as is the solenoid valve list below, while most other
        ''' collections are created in the constructor.
        ''' </summary>
        Protected _IndexOfIndoorUnitList As List(Of Integer) = New List(Of Integer)()   '異径管対象室内ユニットリスト

        Protected _solenoidValvesErrorCount As Integer = 0                      '電磁弁選定ツリービューのStaticETextの個数
        Protected _IndexOfSolenoidValveList As New List(Of Integer)() '電磁弁選定リスト

        Protected _eq1600TubingSizeErrorCount1 As Integer = 0         '国内EQ1600系統１警戒値
        Protected _eq1600TubingSizeErrorCount2 As Integer = 0         '国内EQ1600系統２警戒値

        Protected _layerEnabledList As Dictionary(Of PpgGlobalModule.ReservedLayerKeys, Boolean) '使用レイヤーリスト
        Protected _useNewBranchFlag As Boolean = False  '「空き分岐管を使用する」フラグ *[bool]
        Protected _useBranchType As UseBranchTypes = UseBranchTypes.NewBranch   '「新規分岐管を使用する」時、どちらかの一方を使用する *[enum]

        Protected _loadSystemFlag As Boolean = False        'システムが読み込み中か判定する *[bool]

        ''' <summary>
        ''' Created only when the root reports HRBox support; _powerWires and _powerSwitches
        ''' likewise exist only when power wiring is supported, and stay Nothing otherwise.
        ''' </summary>
        Protected _hrBoxes As HRBoxes = Nothing

        Protected _hrboxBetweenLength As Decimal = 0.2D

        ''' <summary>
        ''' Builds a complete, empty system, and systemName becomes both the tab caption and _text.
        ''' The order of steps matters: _root must be set before the factory calls and mode checks,
        ''' and the drawing mode must be set before the helper variants are chosen.
        ''' </summary>
        Public Sub New(ownerCollection As TubingSystems, key As Integer, initialDrawingMode As DrawingModeKeys, Optional systemName As String = "")
            MyBase.New(ownerCollection, key)
            _root = ownerCollection.Root
            _tabPage = New C1DockingTabPage()
            _tabPage.Text = systemName
            _tabPage.Tag = Me
            _tabPage.Size = New Size(255, 255)
            DrawingMode = initialDrawingMode
            _floorList = New Dictionary(Of Integer, Floor)()
            _mainTubes = New List(Of Tube)()
            ' 平面図 selects the _Drawing factory methods and any other mode the _Schematic ones,
            ' each handed this system. The test reads _drawingMode right after the DrawingMode
            ' property assignment above.
            If _drawingMode = DrawingModeKeys.平面図 Then
                _connection = _root.ObjectCreator.CreateTubingSystemConnection_Drawing(Me)
                _drawing = _root.ObjectCreator.CreateTubingSystemDrawing_Drawing(Me)
                _errorCheck = _root.ObjectCreator.CreateTubingSystemErrorCheck_Drawing(Me)
            Else
                _connection = _root.ObjectCreator.CreateTubingSystemConnection_Schematic(Me)
                _drawing = _root.ObjectCreator.CreateTubingSystemDrawing_Schematic(Me)
                _errorCheck = _root.ObjectCreator.CreateTubingSystemErrorCheck_Schematic(Me)
            End If
            _errorLists = New ErrorListItems(_ownerCollection.Document, Me)
            _orm = New ObjectRelationManager(_ownerCollection.Root, Me)
            _text = systemName
            ' _order is the owner's Count at this moment; for example, it is 2 when the owner
            ' holds two systems as this line runs.
            _order = ownerCollection.Count
            ' The canvas block count starts from the document's default, not from the field
            ' initialiser.
            _canvasBlockCount = _ownerCollection.Document.Properties.DefaultBlockCount
            _setOutdoorUnit = Nothing
            _outdoorUnits = New OutdoorUnits(ownerCollection.Document, Me)
            _indoorUnits = New IndoorUnits(ownerCollection.Document, Me)
            _iceThermalStorageUnits = New IceThermalStorageUnits(ownerCollection.Document, Me)
            _tubes = New Tubes(ownerCollection.Document, Me)
            _branches = New Branches(ownerCollection.Document, Me)
            _headerJoints = New HeaderJoints(ownerCollection.Document, Me)
            _solenoidValves = New SolenoidValves(ownerCollection.Document, Me)
            _compoundSolenoidValves = New CompoundSolenoidValves(ownerCollection.Document, Me)
            _tripleBranches = New TripleBranches(ownerCollection.Document, Me)
            _reducers = New Reducers(ownerCollection.Document, Me)
            _risers = New Risers(ownerCollection.Document, Me)
            _upDowns = New UpDowns(ownerCollection.Document, Me)
            ' Domestic mode adds two EQ1600 tube collections, two branch collections, an
            ' outdoor-unit list, the cleanless piping kits and the safety shutoff valve kits.
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                _cleanlessPipingKits = New CleanlessPipingKits(ownerCollection.Document, Me)
                _eq1600Tubes1 = New Tubes(ownerCollection.Document, Me)
                _eq1600Tubes2 = New Tubes(ownerCollection.Document, Me)
                _eq1600branches1 = New Branches(ownerCollection.Document, Me)
                _eq1600branches2 = New Branches(ownerCollection.Document, Me)
                _eq1600Ous1 = New List(Of OutdoorUnit)()
                _safetyShutoffValveKits = New SafetyShutoffValveKits(ownerCollection.Document, Me)
            End If
            If _root.HRBoxSupported Then
                _hrBoxes = New HRBoxes(ownerCollection.Document, Me)
            End If
            _controlWires = New ControlWires(ownerCollection.Document, Me)
            _linkSystems = New LinkSystems(ownerCollection.Document, Me)
            _controllerAdaptors = New ControllerAdaptors(ownerCollection.Document, Me)
            If _root.PowerWiringSupported Then
                _powerWires = New PowerWires(ownerCollection.Document, Me)
                _powerSwitches = New PowerSwitches(ownerCollection.Document, Me)
            End If
            _comments = New Comments(ownerCollection.Document, Me)
            _systemLinks = New List(Of SystemLink)()
            _lengthCheckItems = New Dictionary(Of TubingLengthCheckItemKeys, PpgGlobalModule.TubingLengthCheckItem)()
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                _eqLengthCheckItems2 = New Dictionary(Of TubingLengthCheckItemKeys, PpgGlobalModule.TubingLengthCheckItem)()
            End If
            ' Maps each listed indoor unit category to a value from 1 to 5. Dictionary.Add throws
            ' on a repeated key, so each category may appear only once. A category that is not
            ' listed has no entry, and an indexer lookup on it would throw KeyNotFoundException.
            _ranks = New Dictionary(Of PpgGlobalModule.IndoorUnitCategoryKeys, Integer)()
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井カセット形４方向, 1)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井カセット形２方向, 1)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井カセット形１方向, 1)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.高天井用１方向カセット形, 1)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井ビルトインカセット形, 2)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.ビルトインオールダクト形, 2)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井埋込形, 2)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井吊形, 2)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.天井吊形厨房用, 2)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.壁掛形_マルチ, 5)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.床置形, 3)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.床置形ダクト形_マルチ, 4)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.床置形ダクト形_エスパシオ, 4)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.換気moぐっぴー, 5)
            _ranks.Add(PpgGlobalModule.IndoorUnitCategoryKeys.床置形プレナム形_マルチ, 5)
            ' If SetDefaultValues throws, the exception is swallowed. Only _temperature and
            ' _waterTemp are then sure to be non-Nothing, the latter as a 0/0 pair, while the
            ' other fields keep whatever values they had reached.
            Try
                SetDefaultValues()
            Catch ex As Exception
                If _temperature Is Nothing Then
                    _temperature = New Temperature()
                End If
                If _waterTemp Is Nothing Then
                    _waterTemp = New PpgGlobalModule.TemperaturePair(0, 0)
                End If
            End Try
            ' _useNewBranchFlag ends True although its field initialiser is False, and
            ' _loadSystemFlag is left False when construction finishes.
            _useNewBranchFlag = True
            _loadSystemFlag = False
        End Sub

        ''' <summary>
        ''' Rebuilds the floor tabs and makes a floor active. It creates the floor tab control on
        ''' the first call, remembers the selected floor, empties the control, and adds one page per
        ''' FloorList value in enumeration order. It then restores the selection and finally zooms
        ''' and redraws every floor page.
        ''' </summary>
        Public Sub RefreshFloorTabPages()
            ' Runs on the first call only, so the MouseDown handler is attached once; later calls
            ' find the control already built and only rebuild its pages.
            If _floorTabControl Is Nothing Then
                _floorTabControl = New C1DockingTab()
                _floorTabControl.Name = "FloorTab"
                AddHandler _floorTabControl.MouseDown, AddressOf _floorTabControl_MouseDown
                _tabPage.Controls.Clear()
                _tabPage.Controls.Add(_floorTabControl)
                _floorTabControl.Alignment = TabAlignment.Left
                _floorTabControl.Dock = DockStyle.Fill
                _floorTabControl.TextDirection = TabTextDirectionEnum.Horizontal
                _floorTabControl.VisualStyle = C1.Win.C1Command.VisualStyle.Office2007Silver
                _floorTabControl.ShowToolTips = True
                _floorTabControl.Visible = True
            End If
            ' The selection is captured before the pages are disposed, so the same Floor object
            ' can be found again and reselected on its new page.
            Dim selectedFloor As Floor = Nothing
            Dim selectedPage As C1DockingTabPage = Nothing
            If _floorTabControl.SelectedTab IsNot Nothing AndAlso TypeOf _floorTabControl.SelectedTab.Tag Is Floor Then
                selectedFloor = CType(_floorTabControl.SelectedTab.Tag, Floor)
            End If
            _floorTabControl.SuspendLayout()
            Dim oldPage As C1DockingTabPage
            ' Each pass disposes the current last page, and the loop ends only once TabPages.Count
            ' has fallen to 0.
            Do While _floorTabControl.TabPages.Count > 0
                oldPage = _floorTabControl.TabPages(_floorTabControl.TabPages.Count - 1)
                ' The floor is detached from the page before the page is disposed; a floor no
                ' longer in FloorList is disposed as well. Pages without a
                ' Floor tag, such as the placeholder, are only disposed.
                If oldPage.Tag IsNot Nothing AndAlso TypeOf oldPage.Tag Is Floor Then
                    Dim oldFloor As Floor = CType(oldPage.Tag, Floor)
                    oldFloor.Page.OwnerContainer = Nothing
                    If Not FloorList.ContainsValue(oldFloor) Then
                        oldFloor.Dispose()
                    End If
                End If
                oldPage.Dispose()
            Loop
            Dim floorPage As C1DockingTabPage
            For Each fl As Floor In FloorList.Values
                floorPage = New C1DockingTabPage()
                floorPage.Dock = DockStyle.Fill
                floorPage.Text = fl.Text
                floorPage.Tag = fl
                floorPage.Visible = True
                fl.Page.OwnerContainer = floorPage
                fl.Page.OnPaperInfoChanged(EventArgs.Empty)
                ' The tooltip text follows the application mode, Japanese in 国内 mode and English
                ' otherwise; the placeholder caption further down does the same.
                If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                    floorPage.ToolTipText = "Alt+Up : 上階へ移動, Alt+Down : 下階へ移動"
                Else
                    floorPage.ToolTipText = "Alt+Up : Move upstairs, Alt+Down : Move downstairs"
                End If
                _floorTabControl.TabPages.Add(floorPage)
                ' With a remembered floor, only that floor's new page is chosen; with none, the
                ' first page added is chosen. Example: for floors 1, 2 and 3 with 2 selected
                ' before the call, the new page for 2 is chosen. If floor 2 has left FloorList,
                ' selectedPage stays Nothing, and neither the selected tab nor ActiveFloor
                ' changes.
                If selectedFloor IsNot Nothing Then
                    If fl Is selectedFloor Then
                        selectedPage = floorPage
                    End If
                ElseIf selectedPage Is Nothing Then
                    selectedPage = floorPage
                End If
            Next
            ' floorKey defaults to 0 and is then read from the selected tab's Floor. If FloorList
            ' has no entry under that key, the floor from GetFirstFloor becomes active instead.
            Dim floorKey As Integer
            If selectedPage IsNot Nothing Then
                _floorTabControl.SelectedTab = selectedPage
                floorKey = 0
                If _floorTabControl.SelectedTab.Tag IsNot Nothing AndAlso TypeOf _floorTabControl.SelectedTab.Tag Is Floor Then
                    floorKey = CType(_floorTabControl.SelectedTab.Tag, Floor).Key
                End If
                If FloorList.ContainsKey(floorKey) Then
                    ActiveFloor = FloorList(floorKey)
                Else
                    ActiveFloor = GetFirstFloor()
                End If
            End If
            Dim emptyPage As C1DockingTabPage
            ' When there are no floors, a placeholder page without a Floor tag keeps the control
            ' from being empty. The next call disposes it without touching any floor.
            If _floorTabControl.TabPages.Count = 0 Then
                emptyPage = New C1DockingTabPage()
                emptyPage.Text = If(_root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内, "フロア未選択", "No Floor")
                _floorTabControl.TabPages.Add(emptyPage)
            End If
            _floorTabControl.ResumeLayout()
            ' Zoom and draw run after ResumeLayout, and they run for every floor in FloorList, not
            ' only the active one.
            For Each fl As Floor In FloorList.Values
                fl.Page.ZoomAll(False)
                fl.Page.Draw()
            Next
        End Sub

        ''' <summary>
        ''' Returns the tab page whose Floor has the given Key, and the first match wins. It returns
        ''' Nothing when the mode is not 平面図, when RefreshFloorTabPages has not yet created the tab
        ''' control, or when no page matches. The placeholder page never matches, because it has no
        ''' Floor tag.
        ''' </summary>
        Public Function GetFloorTab(floorKey As Integer) As C1DockingTabPage
            Dim result As C1DockingTabPage = Nothing
            If DrawingMode = DrawingModeKeys.平面図 AndAlso _floorTabControl IsNot Nothing Then
                For Each page As C1DockingTabPage In FloorTabControl.TabPages
                    If page.Tag IsNot Nothing AndAlso TypeOf page.Tag Is Floor AndAlso CType(page.Tag, Floor).Key = floorKey Then
                        result = page
                        Exit For
                    End If
                Next
            End If
            Return result
        End Function
    End Class
End Namespace

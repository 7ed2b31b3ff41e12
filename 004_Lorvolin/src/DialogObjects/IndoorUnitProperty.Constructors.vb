' Builds the indoor unit settings dialog from either a selection of drawing shapes or a single
' indoor unit. Both constructors follow the same order: set the wait cursor, attach form and text
' box handlers, build the form, fill the combo boxes with the Init calls, then run the Refresh
' calls, and finally load values through SetIndoorUnitSetting. The selection constructor imports
' the first indoor unit it finds into a newly created unit. It compares each later unit with that
' baseline and raises a "Various" flag for every field that differs. The dialog then works on that
' baseline unit rather than on the selected units.
Namespace DialogObjects
Partial Friend Class IndoorUnitProperty
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the selection constructor sets these flags, and it sets one to True as soon as any
    ''' later indoor unit differs from the first in that field. The single-unit constructor leaves
    ''' all of them at False.
    ''' </summary>
    Private _divisionVarious As Boolean = False
    Private _modelNameVarious As Boolean = False
    Private _drawingVarious As Boolean = False
    Private _roomNameVarious As Boolean = False
    Private _elevationVarious As Boolean = False
    Private _remoconVarious As Boolean = False
    Private _remoconCountVarious As Boolean = False
    Private _sDBVarious As Boolean = False
    Private _wDBVarious As Boolean = False
    Private _sWBVarious As Boolean = False
    Private _wWBVarious As Boolean = False
    Private _sRHVarious As Boolean = False
    Private _wRHVarious As Boolean = False
    Private _timerVarious As Boolean = False
    Private _relayBoardVarious As Boolean = False
    Private _extensionVarious As Boolean = False
    Private _econaviVarious As Boolean = False
    Private _angleVarious As Boolean = False
    Private _mainRmVarious As Boolean = False
    Private _mainRmOptionVarious As Boolean = False
    Private _subRmVarious As Boolean = False
    Private _subRmOptionVarious As Boolean = False

    Private item_None As String = "None"
    Private rmModelWidth As Integer = 190
    Private rmDescriptionWidth As Integer = 300

    ''' <summary>
    ''' Angle of the first selected indoor unit shape. It is 0 with the single-unit constructor.
    ''' </summary>
    Private _angleWork As Double = 0

    ''' <summary>
    ''' Reports whether the selected shapes have different angles, measured against the angle of the
    ''' first indoor unit found. It is always False after the single-unit constructor.
    ''' </summary>
    Public ReadOnly Property AngleVarious As Boolean
        Get
            Return _angleVarious
        End Get
    End Property

    ''' <summary>
    ''' The selection can mix shapes of any kind. Only shapes whose Tag is an IndoorUnit are read,
    ''' but every shape counts toward sdoShapeSelection.Count.
    ''' </summary>
    Public Sub New(ByVal root As Root, _
             ByVal sdoShapeSelection As Belnedex.DrawingObjects.SdoShapeSelection)

        ' The wait cursor is set on the main window before the rest of the constructor runs its
        ' long setup.
        root.MainWindow.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' This call is required by the Windows Form Designer.
        Me._root = root
        ' _root and _document are assigned before InitializeComponent, so they are already set
        ' when the designer code and the handlers attached below run.
        Me._document = root.ActiveDocument

        ' Load and FormClosed are attached before the controls exist, and they fire only once the
        ' form is shown and later closed.
        AddHandler Load, AddressOf this_Load
        AddHandler FormClosed, AddressOf this_FormClosed

        InitializeComponent()

        ' InitializeForm has to follow InitializeComponent because it works on controls that
        ' InitializeComponent creates.
        InitializeForm()


        ' Add any initialization after the InitializeComponent() call.

        AddHandler Me.orderTextBox.KeyPress, AddressOf textBox_KeyPress
        ' All ten text boxes share one KeyPress handler. orderTextBox, rhSummerTextBox and
        ' rhWinterTextBox get this handler but no Validating handler.
        AddHandler Me.dbSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.wbSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.rhSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.dbWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.wbWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.rhWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.elevationTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveGroundTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveFloorTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.differenceOUTextBox.KeyPress, AddressOf textBox_KeyPress

        ' Eight boxes share this Validating handler. The two relative humidity boxes and the order
        ' box are left out.
        AddHandler Me.dbSummerTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.wbSummerTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.dbWinterTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.wbWinterTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.elevationTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveGroundTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveFloorTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.differenceOUTextBox.Validating, AddressOf textBox_Validating

        root.TextManager.InitializeWindow(Me)

        'UI項目の初期化
        Me._activeSystem = Me._root.ActiveDocument.ActiveSystem
        ' From here on, both constructors make the same sequence of Init calls and then the same
        ' Refresh calls. In this constructor, however, _indoorUnit is not assigned until after all
        ' of them have run.
        root.SetHelpTopic(Me, HelpPageKeys.室内機の設定_室内機設定)

        InitializeConboLists()

        InitializeDivisionComboBox()               'UIの初期化(コンボボックス)

        InitializeRemoteControllerComboBox()       'UIの初期化(コンボボックス)

        InitializeEcoNaviSensorComboBox()          'UIの初期化(XNA系)

        InitializeAngleUpDown()                    'UIの初期化

        InitializeElevention()                      'UI初期化

        Me.InitializeRoomNameComboBox()             'UI初期化

        'メインリモコンコンボボックス
        Me.InitMainRmCombo()
        Me.InitSubRmCombo()
        Me.InitMainRmOptionCombo()
        Me.InitSubRmOptionCombo()

        Me.InitRelayBoardCheckBox()

        'パネルコンボボックス
        Me.InitPanelCombo()


        ' The Refresh calls come after every Init call, so each combo box they update has already
        ' been built.
        Me.RefreshPanelCombo()
        Me.RefreshMainRemoteCombo()
        Me.RefreshMainRemoteOptionCombo()
        Me.RefreshSubRemoteCombo()
        Me.RefreshSubRemoteOptionCombo()

        '値の取得
        Dim iuForjudge As DocumentObjects.IndoorUnit
        ' This new unit holds the baseline values. If the selection contains no indoor unit, it
        ' stays as ObjectCreator made it, with no Import. It is still used as _indoorUnit, and
        ' every flag stays False.
        iuForjudge = Me._root.ObjectCreator.CreateIndoorUnit
        Dim baselineSet As Boolean = False

        For iLoop As Integer = 0 To sdoShapeSelection.Count - 1

            Dim _sdoShape As Belnedex.DrawingObjects.SdoShape = sdoShapeSelection.ItemAt(iLoop)

            ' Shapes whose Tag is not an IndoorUnit are skipped but still count in
            ' sdoShapeSelection.Count. The first indoor unit found is imported as the baseline.
            If TypeOf (_sdoShape.Tag) Is DocumentObjects.IndoorUnit Then

                Dim indoorUnit As DocumentObjects.IndoorUnit = CType(_sdoShape.Tag, DocumentObjects.IndoorUnit)


                ' The first indoor unit in the selection is the baseline that every later unit is
                ' compared against.
                If Not baselineSet Then
                    'オリジナル値を設定
                    iuForjudge.Import(indoorUnit, False)
                    baselineSet = True


                    ' The angle comes from the shape, not from the unit, so angle differences are
                    ' measured between drawing shapes.
                    _angleWork = _sdoShape.Angle

                Else
                    ' "a Is b = False" is evaluated as (a Is b) = False, so the flag is raised
                    ' when the two Master references point to different objects. Two separate
                    ' objects that hold equal values also count as different.
                    If indoorUnit.Master Is iuForjudge.Master = False Then
                        _modelNameVarious = True                            'リモコン形式
                    End If
                    If indoorUnit.MasterDivision Is iuForjudge.MasterDivision = False Then
                        _divisionVarious = True                                        '区分
                    End If
                    ' Each field is compared exactly with <>, with no tolerance. A difference in
                    ' just one unit is enough to mark the field as various.
                    If indoorUnit.DrawingNumber <> iuForjudge.DrawingNumber Then      '図面記号
                        _drawingVarious = True
                    End If
                    If indoorUnit.RoomName <> iuForjudge.RoomName Then
                        _roomNameVarious = True
                    End If

                    If indoorUnit.Elevation <> iuForjudge.Elevation Then
                        _elevationVarious = True
                    End If

                    ' Temperatures are compared field by field. For example, summer DB readings of
                    ' 27, 27 and 26 across three units set _sDBVarious, while the matching winter
                    ' fields can still stay False.
                    If indoorUnit.Temperature.DB.Summer <> iuForjudge.Temperature.DB.Summer Then
                        _sDBVarious = True
                    End If

                    If indoorUnit.Temperature.DB.Winter <> iuForjudge.Temperature.DB.Winter Then
                        _wDBVarious = True
                    End If

                    If indoorUnit.Temperature.WB.Summer <> iuForjudge.Temperature.WB.Summer Then
                        _sWBVarious = True
                    End If

                    If indoorUnit.Temperature.WB.Winter <> iuForjudge.Temperature.WB.Winter Then
                        _wWBVarious = True
                    End If

                    If indoorUnit.Temperature.RH.Summer <> iuForjudge.Temperature.RH.Summer Then
                        _sRHVarious = True
                    End If
                    If indoorUnit.Temperature.RH.Winter <> iuForjudge.Temperature.RH.Winter Then
                        _wRHVarious = True
                    End If
                    If indoorUnit.Timer <> iuForjudge.Timer Then
                        _timerVarious = True
                    End If
                    If indoorUnit.RelayBoard <> iuForjudge.RelayBoard Then
                        _relayBoardVarious = True
                    End If
                    ' The main remote controller is compared by reference, the same way Master and
                    ' MasterDivision are.
                    If indoorUnit.MainRemoteController IsNot iuForjudge.MainRemoteController Then
                        _remoconVarious = True
                    End If

                    If indoorUnit.RemoteControllerCount <> iuForjudge.RemoteControllerCount Then
                        _remoconCountVarious = True
                    End If

                    If indoorUnit.Extension <> iuForjudge.Extension Then
                        _extensionVarious = True
                    End If

                    If indoorUnit.EcoNaviKey <> iuForjudge.EcoNaviKey Then
                        _econaviVarious = True
                    End If

                    ' Every angle is compared with the first shape's angle only. For shapes at 0,
                    ' 90 and 0 degrees, _angleWork is 0, the second shape sets _angleVarious, and
                    ' the third changes nothing.
                    If _sdoShape.Angle <> _angleWork Then
                        _angleVarious = True
                    End If

                End If
            End If
        Next

        ' The dialog edits this baseline copy. The selected indoor units themselves are not
        ' referenced after the loop.
        Me._indoorUnit = iuForjudge

        ' This tests the raw shape count, not the number of indoor units. A selection of one
        ' indoor unit plus one other shape gives a Count of 2, which clears and disables the order
        ' box even though no Various flag is set.
        If sdoShapeSelection.Count > 1 Then
            Me.orderTextBox.Text = ""
            Me.orderTextBox.Enabled = False
        End If

        'iuの各データを入れる
        SetIndoorUnitSetting()

    End Sub

    ''' <summary>
    ''' Opens the dialog for one given unit. This constructor has no baseline Import and no
    ''' comparison loop, so AngleVarious and every Various flag stay False, and _angleWork stays 0.
    ''' </summary>
    Public Sub New(ByVal root As Root, _
                    ByVal iu As DocumentObjects.IndoorUnit)

        root.MainWindow.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' This call is required by the Windows Form Designer.
        Me._root = root
        Me._document = root.ActiveDocument

        AddHandler Load, AddressOf this_Load
        AddHandler FormClosed, AddressOf this_FormClosed

        InitializeComponent()

        InitializeForm()


        ' Add any initialization after the InitializeComponent() call.

        AddHandler Me.orderTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.dbSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.wbSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.rhSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.dbWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.wbWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.rhWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.elevationTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveGroundTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveFloorTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.differenceOUTextBox.KeyPress, AddressOf textBox_KeyPress

        AddHandler Me.dbSummerTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.wbSummerTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.dbWinterTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.wbWinterTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.elevationTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveGroundTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveFloorTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.differenceOUTextBox.Validating, AddressOf textBox_Validating

        ' Only this constructor restores the saved window position after the text setup.
        root.TextManager.InitializeWindow(Me)
        'ウィンドウ位置をXMLより復帰
        _root.AppConfig.SetFormPosInScreen(Me)
        'UI項目の初期化
        Me._activeSystem = Me._root.ActiveDocument.ActiveSystem
        ' In this constructor, _indoorUnit is assigned before the Init and Refresh calls. The
        ' selection constructor assigns it only after those calls have finished.
        Me._indoorUnit = iu
        root.SetHelpTopic(Me, HelpPageKeys.室内機の設定_室内機設定)

        InitializeConboLists()

        InitializeDivisionComboBox()               'UIの初期化(コンボボックス)

        InitializeRemoteControllerComboBox()       'UIの初期化(コンボボックス)

        InitializeEcoNaviSensorComboBox()          'UIの初期化(XNA系)

        InitializeAngleUpDown()                    'UIの初期化

        InitializeElevention()                      'UI初期化

        Me.InitializeRoomNameComboBox()             'UI初期化

        'メインリモコンコンボボックス
        Me.InitMainRmCombo()
        Me.InitSubRmCombo()
        Me.InitMainRmOptionCombo()
        Me.InitSubRmOptionCombo()

        Me.InitRelayBoardCheckBox()

        'パネルコンボボックス
        Me.InitPanelCombo()

        ' This runs the same Refresh sequence as the selection constructor, after all the combo
        ' boxes have been built.
        Me.RefreshPanelCombo()
        Me.RefreshMainRemoteCombo()
        Me.RefreshMainRemoteOptionCombo()
        Me.RefreshSubRemoteCombo()
        Me.RefreshSubRemoteOptionCombo()

        'iuの各データを入れる
        SetIndoorUnitSetting()

    End Sub

End Class
End Namespace

' Runs a property dialog for outdoor units, built either from a drawing selection of several
' shapes or from one unit object. The selection constructor fills a working copy from the first
' outdoor unit and compares every later one with it, setting the Various flags so mixed fields
' start empty, indeterminate or disabled. The single-unit constructor edits the given unit itself
' and fills every control from it. The two ReflectionInputData overloads write the controls back
' to units; the selection overload writes a field only when it was uniform or the user supplied a
' value. Selecting a division refills the model combo, whose own change handler updates the
' capacity labels and the picture, while the 国内 and 海外版 modes change the layout, unit numbering
' and relay-board visibility.
Namespace DialogObjects
Friend Class OutdoorUnitProperty

    'フィールド
    Protected _root As Root = Nothing
    ''' <summary>
    ''' Holds the active document at construction and may be replaced by InitializeOfDialog; the
    ''' height conversions and the ManagerMode checks read it.
    ''' </summary>
    Protected _document As Lorvolin.DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Size recorded by InitializeOfDialog and applied as MinimumSize in this_Load.
    ''' </summary>
    Private _saveSize As Size
    Private _activeSystem As DocumentObjects.TubingSystem = Nothing '挿入対象の配管系統（後でDocument.ActiveSystemに変更しているが）
    Private _outdoorUnit As DocumentObjects.OutdoorUnit = Nothing '配置中の室外機
    ''' <summary>
    ''' The Various flags are set only by the selection constructor and stay False for a single
    ''' unit; they decide which fields ReflectionInputData(selection) writes and whether
    ''' okButton_Click demands a model.
    ''' </summary>
    Private _divisionVarious As Boolean = False '室外機区分が複数選択されているか
    Private _modelNameVarious As Boolean = False '型名が複数選択されているか
    Private _drawingVarious As Boolean = False '事番が複数選択されているか
    Private _unitNumberVarious As Boolean = False '番号が複数選択されているか
    Private _waterFlowVarious As Boolean = False '水流が複数選択されているか
    Private _ballValveVarious As Boolean = False 'ボールバルブ設置が複数選択されているか
    Private _relayBoardVarious As Boolean = False '中継基板設置が複数選択されているか
    Private _angleVarious As Boolean = False '角度が複数選択されているか
    ''' <summary>
    ''' Starts as the first selected shape's angle; okButton_Click overwrites it with the dialog's
    ''' angle unless the angles were mixed.
    ''' </summary>
    Private _angleWork As Double = 0.0   'OutdoorUnitの角度が複数選択されている時の値

    ''' <summary>
    ''' Lets code using the dialog tell whether the angle control was disabled because the selected
    ''' shapes had different angles.
    ''' </summary>
    Public ReadOnly Property AngleVarious() As Boolean
        Get
            Return Me._angleVarious
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ（複数選択した対象を処理）
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Public Sub New(root As Root, sdoShapeSelection As Belnedex.DrawingObjects.SdoShapeSelection)

        ' The wait cursor set here is reset to the default in this_Load once the form loads.
        root.MainWindow.Cursor = Cursors.WaitCursor

        Me._root = root
        Me._document = root.ActiveDocument

        AddHandler MyBase.Load, AddressOf Me.this_Load
        AddHandler MyBase.FormClosed, AddressOf Me.this_FormClosed
        Call InitializeComponent()

        ' In 国内 mode the form loses 26 pixels of height before InitializeForm centers it, and the
        ' controls listed near the end of this constructor move up by the same 26.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' このコントロールのみ別処理に変更
            Me.Height -= 26
        End If

        Call InitializeForm()
        ' The three numeric boxes share textBox_KeyPress, which filters keys, and
        ' textBox_Validating, which resets unparsable text to "0"; ReflectionInputData converts
        ' their text assuming that reset has happened.
        AddHandler Me.waterFlowTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveGroundTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveFloorTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.waterFlowTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveGroundTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveFloorTextBox.Validating, AddressOf textBox_Validating

        root.TextManager.InitializeWindow(Me)

        '（以降、画面項目の初期設定）
        Me._activeSystem = Me._root.ActiveDocument.ActiveSystem

        '区分コンボボックスの初期化
        Call InitializeDivisionCombobox()

        '角度アップダウンの初期化
        Call Me.InitializeAngleUpDown()

        ' Unit numbers exist only in 海外版 mode; the combo must hold its values before a number can
        ' be selected into it further down.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            'ユニット番号コンボボックスの初期化
            Call Me.InitializeUnitNumberComboBox()
        End If

        '作業用コピーを作成
        Dim outdoorUnit As DocumentObjects.OutdoorUnit = Me._root.ObjectCreator.CreateOutdoorUnit

        ' The first outdoor-unit shape becomes the reference; each later shape is compared with
        ' the working copy, not with its neighbour, so any difference from the first marks the
        ' field as mixed.
        Dim isFirst As Boolean = True
        '選択されている要素を処理
        For index As Integer = 0 To sdoShapeSelection.Count - 1
            Dim sdoShape As Belnedex.DrawingObjects.SdoShape = sdoShapeSelection.ItemAt(index)
            ' Shapes whose Tag is not an OutdoorUnit are skipped, so a selection with no outdoor
            ' unit leaves the copy as CreateOutdoorUnit made it and every flag False.
            If TypeOf sdoShape.Tag Is DocumentObjects.OutdoorUnit Then
                Dim sdoShapeTag As DocumentObjects.OutdoorUnit = DirectCast(sdoShape.Tag, DocumentObjects.OutdoorUnit)

                If isFirst Then   '最初の一個だけはコピーを作る
                    isFirst = False
                    ' Import fills the working copy from the first unit; the dialog reads only
                    ' that copy, and the shape objects are written only in
                    ' ReflectionInputData(selection).
                    Call outdoorUnit.Import(sdoShapeTag, False)
                    '角度は最初に格納しておく
                    _angleWork = sdoShape.Angle
                Else
                    ' Master and MasterDivision are compared by reference, the other fields by
                    ' value. Example: drawing numbers A1, A1 and B2 set _drawingVarious, while
                    ' equal water flows leave _waterFlowVarious False.
                    If sdoShapeTag.Master IsNot outdoorUnit.Master Then _modelNameVarious = True
                    If sdoShapeTag.MasterDivision IsNot outdoorUnit.MasterDivision Then _divisionVarious = True
                    If sdoShapeTag.DrawingNumber <> outdoorUnit.DrawingNumber Then _drawingVarious = True
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso sdoShapeTag.UnitNumber <> outdoorUnit.UnitNumber Then _unitNumberVarious = True
                    If sdoShapeTag.WaterFlow <> outdoorUnit.WaterFlow Then _waterFlowVarious = True
                    If sdoShapeTag.Ballvalve <> outdoorUnit.Ballvalve Then _ballValveVarious = True
                    If sdoShapeTag.RelayBoard <> outdoorUnit.RelayBoard Then _relayBoardVarious = True
                    ' The angle comes from the drawing shape, not from the unit. Example: shapes
                    ' at 0, 0 and 90 degrees set _angleVarious, and _angleWork keeps 0 from the
                    ' first shape.
                    If sdoShape.Angle <> _angleWork Then _angleVarious = True
                End If

            End If
        Next
        ' Must be set before the division combo is selected below, because that selection fires
        ' divisionComboBox_SelectedIndexChanged, whose refill reads _outdoorUnit.Master.
        Me._outdoorUnit = outdoorUnit   '作業用格納

        ' With mixed divisions nothing is selected, and each unit keeps its own division unless
        ' the user picks one before OK.
        If _divisionVarious Then
            Me.divisionComboBox.SelectedItem = Nothing
        Else
            For Each items As Object In Me.divisionComboBox.Items
                If TypeOf items Is FixedDataObjects.FixedOutdoorUnitDivision Then
                    Dim item As FixedDataObjects.FixedOutdoorUnitDivision = DirectCast(items, FixedDataObjects.FixedOutdoorUnitDivision)
                    ' Matched by Key, and only among the entries InitializeDivisionCombobox
                    ' admitted; if none matches, nothing is selected.
                    If item.Key = outdoorUnit.MasterDivision.Key Then
                        Me.divisionComboBox.SelectedItem = items
                        Exit For
                    End If
                End If
            Next
        End If

        If _modelNameVarious Then
            Me.outdoorUnitComboBox.SelectedItem = Nothing
        Else
            For Each items As Object In Me.outdoorUnitComboBox.Items
                If TypeOf items Is FixedDataObjects.FixedOutdoorUnit Then
                    Dim item As FixedDataObjects.FixedOutdoorUnit = DirectCast(items, FixedDataObjects.FixedOutdoorUnit)
                    ' Master may be Nothing on the copy, hence the guard; the division selection
                    ' above may already have selected this model through
                    ' InitializeoutdoorUnitComboBox.
                    If Not outdoorUnit.Master Is Nothing AndAlso item.Key = outdoorUnit.Master.Key Then
                        Me.outdoorUnitComboBox.SelectedItem = items
                        Exit For
                    End If
                End If
            Next
        End If

        ' Mixed text fields start empty, and ReflectionInputData(selection) treats an empty box as
        ' keeping each unit's own value.
        If _drawingVarious Then
            Me.drawingNumberTextBox.Text = ""
        Else
            Me.drawingNumberTextBox.Text = Me._outdoorUnit.DrawingNumber
        End If
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            If _unitNumberVarious Then
                Me.unitNumberComboBox.SelectedItem = Nothing
                ' A mixed unit number disables the combo, and ReflectionInputData(selection) then
                ' writes no unit number at all.
                Me.unitNumberComboBox.Enabled = False
            Else
                Me.unitNumberComboBox.SelectedItem = Me._outdoorUnit.UnitNumber
            End If
        End If
        If _waterFlowVarious Then
            Me.waterFlowTextBox.Text = ""
        Else
            Me.waterFlowTextBox.Text = Me._outdoorUnit.WaterFlow.ToString("0.0")
        End If
        ' Mixed booleans show the indeterminate state; a click replaces it with a definite state,
        ' which is then written to every selected unit.
        If _ballValveVarious Then
            Me.ballvalveCheckBox.CheckState = CheckState.Indeterminate
        Else
            Me.ballvalveCheckBox.Checked = Me._outdoorUnit.Ballvalve
        End If
        If _relayBoardVarious Then
            Me.relayBoardCheckBox.CheckState = CheckState.Indeterminate
        Else
            Me.relayBoardCheckBox.Checked = Me._outdoorUnit.RelayBoard
        End If

        ' With mixed angles the control is disabled and shows 0, and okButton_Click leaves
        ' _angleWork unchanged.
        If _angleVarious Then
            '角度が複数選択されている場合
            Me.angleUpDown.Enabled = False
            Me.angleUpDown.Value = 0.0
        Else
            ' The value passes through a one-decimal string, so an angle of 30.04 is shown as
            ' 30.0.
            Me.angleUpDown.Value = Me._angleWork.ToString("0.0")
        End If

        '室外機の高さの初期化
        Call InitializeElevention()

        ' ブランチタイプ
        Call InitializeUseBranch()

        root.SetHelpTopic(Me, HelpPageKeys.室外機の設定_室外機のプロパティ)

        ' Pairs with the 26 taken from the form height at the start: the listed controls move up
        ' 26 pixels and the unit-number label and combo are hidden.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            '国内時レイヤコントロール後の項目を上詰めする
            ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location = New System.Drawing.Point(ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location.X, ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location.Y - 26)
            outdoorUnitGroupBox.Height -= 26
            capacityLabel.Location = New System.Drawing.Point(capacityLabel.Location.X, capacityLabel.Location.Y - 26)
            capacityValueLabel.Location = New System.Drawing.Point(capacityValueLabel.Location.X, capacityValueLabel.Location.Y - 26)
            capacityUnitLabel.Location = New System.Drawing.Point(capacityUnitLabel.Location.X, capacityUnitLabel.Location.Y - 26)
            horsePowerValueLabel.Location = New System.Drawing.Point(horsePowerValueLabel.Location.X, horsePowerValueLabel.Location.Y - 26)
            horsePowerLabel.Location = New System.Drawing.Point(horsePowerLabel.Location.X, horsePowerLabel.Location.Y - 26)
            angleGroupBox.Location = New System.Drawing.Point(angleGroupBox.Location.X, angleGroupBox.Location.Y - 26)
            elevationGroupBox.Location = New System.Drawing.Point(elevationGroupBox.Location.X, elevationGroupBox.Location.Y - 26)
            UseBranchGroupBox.Location = New System.Drawing.Point(UseBranchGroupBox.Location.X, UseBranchGroupBox.Location.Y - 26)

            unitNumberLabel.Visible = False
            unitNumberComboBox.Visible = False
        End If

        'GHP_EP(ハイブリッド、リニューアル)の場合は、区分、型名コンボは無効にする
        If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
            ' For the two GHP_EP group keys the division and model cannot be changed; the values
            ' selected above stay in the combos and are still written back.
            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
                    Me.divisionComboBox.Enabled = False
                    Me.outdoorUnitComboBox.Enabled = False
            End Select
        End If

        ' リレー基板の初期化
        InitRelayBoardCheckBox()
    End Sub


    ''' <summary>
    ''' Edits one given unit directly: _outdoorUnit is the caller's object, no Various flag is ever
    ''' set, and every control is filled without conditions.
    ''' </summary>
    Public Sub New(root As Root, ou As Lorvolin.DocumentObjects.OutdoorUnit)

        root.MainWindow.Cursor = Cursors.WaitCursor

        Me._root = root
        Me._document = root.ActiveDocument

        AddHandler MyBase.Load, AddressOf Me.this_Load
        AddHandler MyBase.FormClosed, AddressOf Me.this_FormClosed
        Call InitializeComponent()
        Call InitializeForm()
        AddHandler Me.waterFlowTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveGroundTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.aboveFloorTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler Me.waterFlowTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveGroundTextBox.Validating, AddressOf textBox_Validating
        AddHandler Me.aboveFloorTextBox.Validating, AddressOf textBox_Validating

        root.TextManager.InitializeWindow(Me)

        '（以降、画面項目の初期設定）
        Me._activeSystem = Me._root.ActiveDocument.ActiveSystem

        ' Must be assigned before the division is selected below, because the model refill
        ' triggered by that selection reads _outdoorUnit.Master; InitializeElevention later reads
        ' its height.
        Me._outdoorUnit = ou

        '区分コンボボックスの初期化
        Call InitializeDivisionCombobox()

        '角度アップダウンの初期化
        Call Me.InitializeAngleUpDown()

        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            'ユニット番号コンボボックスの初期化
            Call Me.InitializeUnitNumberComboBox()
        End If

        'アクティブシステム内に室外機が分散設置されている場合を考慮する
        If Me._outdoorUnit.MasterDivision IsNot Nothing Then Me.divisionComboBox.SelectedItem = Me._outdoorUnit.MasterDivision
        ' Selection is by the objects themselves, unlike the Key matching of the selection
        ' constructor; the division selection has already refilled the model combo, and this picks
        ' the unit's model in it.
        If Me._outdoorUnit.Master IsNot Nothing Then Me.outdoorUnitComboBox.SelectedItem = Me._outdoorUnit.Master
        Me.drawingNumberTextBox.Text = Me._outdoorUnit.DrawingNumber
        ' The combo holds boxed Integers 1 to N, so a stored number outside that range leaves
        ' nothing selected.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then Me.unitNumberComboBox.SelectedItem = Me._outdoorUnit.UnitNumber
        Me.waterFlowTextBox.Text = Me._outdoorUnit.WaterFlow.ToString("0.0")
        Me.ballvalveCheckBox.Checked = Me._outdoorUnit.Ballvalve
        Me.relayBoardCheckBox.Checked = Me._outdoorUnit.RelayBoard

        ' Here the 26 pixels are removed after InitializeForm has centered the form, whereas the
        ' selection constructor removes them before centering.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            '国内時レイヤコントロール後の項目を上詰めする
            Me.Height -= 26
            ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location = New System.Drawing.Point(ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location.X, ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location.Y - 26)
            outdoorUnitGroupBox.Height -= 26
            capacityLabel.Location = New System.Drawing.Point(capacityLabel.Location.X, capacityLabel.Location.Y - 26)
            capacityValueLabel.Location = New System.Drawing.Point(capacityValueLabel.Location.X, capacityValueLabel.Location.Y - 26)
            capacityUnitLabel.Location = New System.Drawing.Point(capacityUnitLabel.Location.X, capacityUnitLabel.Location.Y - 26)
            horsePowerValueLabel.Location = New System.Drawing.Point(horsePowerValueLabel.Location.X, horsePowerValueLabel.Location.Y - 26)
            horsePowerLabel.Location = New System.Drawing.Point(horsePowerLabel.Location.X, horsePowerLabel.Location.Y - 26)
            angleGroupBox.Location = New System.Drawing.Point(angleGroupBox.Location.X, angleGroupBox.Location.Y - 26)
            elevationGroupBox.Location = New System.Drawing.Point(elevationGroupBox.Location.X, elevationGroupBox.Location.Y - 26)
            UseBranchGroupBox.Location = New System.Drawing.Point(UseBranchGroupBox.Location.X, UseBranchGroupBox.Location.Y - 26)

            unitNumberLabel.Visible = False
            unitNumberComboBox.Visible = False
        End If

        'GHP_EP(ハイブリッド、リニューアル)の場合は、区分、型名コンボは無効にする
        If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
                    Me.divisionComboBox.Enabled = False
                    Me.outdoorUnitComboBox.Enabled = False
            End Select
        End If

        '室外機の高さの初期化
        Call InitializeElevention()

        ' ブランチタイプ
        Call InitializeUseBranch()

        ' リレー基板の初期化
        InitRelayBoardCheckBox()
    End Sub

    ''' <summary>
    ''' 入力データの取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReflectionInputData(ou As Lorvolin.DocumentObjects.OutdoorUnit)
        ' Master comes straight from the model combo and, when set, decides MasterDivision; the
        ' division combo is used only when no model is chosen.
        ou.Master = DirectCast(Me.outdoorUnitComboBox.SelectedItem, Lorvolin.FixedDataObjects.FixedOutdoorUnit)
        If ou.Master IsNot Nothing Then
            ou.MasterDivision = ou.Master.Division
        Else
            ou.MasterDivision = DirectCast(Me.divisionComboBox.SelectedItem, Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
        End If
        ou.DrawingNumber = Me.drawingNumberTextBox.Text
        ' In 海外版 mode a missing unit number is stored as 0; in 国内 mode UnitNumber is left as it
        ' was.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            If Me.unitNumberComboBox.SelectedItem IsNot Nothing Then
                ou.UnitNumber = CInt(Me.unitNumberComboBox.SelectedItem)
            Else
                ou.UnitNumber = 0
            End If
        End If
        ' CDbl expects textBox_Validating to have replaced unparsable text with "0"; the value is
        ' written even when unchanged.
        ou.WaterFlow = CDbl(Me.waterFlowTextBox.Text)
        ou.Ballvalve = Me.ballvalveCheckBox.Checked
        ou.RelayBoard = Me.relayBoardCheckBox.Checked

        '' 高さ
        If ou.OwnerCollection IsNot Nothing Then
            ' Height is written only for a unit in a collection on a 平面図 system, and the same
            ' above-floor value also goes to the collection's ElevationAboveFloor.
            If ou.OwnerCollection.TubingSystem.DrawingMode = Lorvolin.DocumentObjects.DrawingModeKeys.平面図 Then
                ou.HeightAboveFloor = CDbl(Me.aboveFloorTextBox.Text)
                ou.OwnerCollection.ElevationAboveFloor = CDbl(Me.aboveFloorTextBox.Text)
            End If
        End If

        'UseBranch
        If ou.MasterDivision.isUseChangeBranchFlg = True Then
            ' The branch type is stored on the active system, not on the unit, and only when the
            ' unit's division allows changing it; InitializeUseBranch decided visibility from the
            ' system's division instead.
            If newBranchRadioButton.Checked Then
                'new
                Me._activeSystem.UseBranchType = Lorvolin.DocumentObjects.UseBranchTypes.NewBranch
            Else
                Me._activeSystem.UseBranchType = Lorvolin.DocumentObjects.UseBranchTypes.OldBranch
            End If
        End If


    End Sub

    ''' <summary>
    ''' 入力データの取得（複数選択の場合）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReflectionInputData(selection As Belnedex.DrawingObjects.SdoShapeSelection)

        '選択されている要素を処理
        For index As Integer = 0 To selection.Count - 1
            ' Each field follows one rule: write it when it was uniform at load, or when the user
            ' supplied a value such as non-empty text, a combo selection or a definite check
            ' state. Example: drawing numbers A1 and B2 load as an empty box; left empty, both
            ' keep theirs, and typed C3, both become C3.
            Dim sdoShape As Belnedex.DrawingObjects.SdoShape = selection.ItemAt(index)
            ' The same type filter as the constructor, so other shapes in the selection stay
            ' untouched.
            If TypeOf sdoShape.Tag Is Lorvolin.DocumentObjects.OutdoorUnit Then
                Dim sdoShapeTag As Lorvolin.DocumentObjects.OutdoorUnit = DirectCast(sdoShape.Tag, Lorvolin.DocumentObjects.OutdoorUnit)
                ' Written only when a division is selected in the combo. An empty combo keeps
                ' each unit's own division.
                If Not Me.divisionComboBox.SelectedItem Is Nothing Then
                    sdoShapeTag.MasterDivision = DirectCast(Me.divisionComboBox.SelectedItem, Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
                End If
                ' When models were uniform the combo's item is written even if Nothing;
                ' okButton_Click refuses OK in that case, so a model is always chosen by then.
                If Not _modelNameVarious Or Not Me.outdoorUnitComboBox.SelectedItem Is Nothing Then
                    sdoShapeTag.Master = DirectCast(Me.outdoorUnitComboBox.SelectedItem, Lorvolin.FixedDataObjects.FixedOutdoorUnit)
                End If
                If Not _drawingVarious Or Me.drawingNumberTextBox.Text.Length > 0 Then
                    sdoShapeTag.DrawingNumber = Me.drawingNumberTextBox.Text
                End If
                ' Unit numbers are never written when they were mixed, and a non-numeric selection
                ' is stored as 0.
                If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso Not _unitNumberVarious Then
                    If Me.unitNumberComboBox.SelectedItem IsNot Nothing Then
                        Dim unitNumber As Integer = 0
                        If IsNumeric(Me.unitNumberComboBox.SelectedItem) Then
                            unitNumber = CInt(Me.unitNumberComboBox.SelectedItem)
                        End If
                        sdoShapeTag.UnitNumber = unitNumber
                    End If
                End If
                If Not _waterFlowVarious Or Me.waterFlowTextBox.Text.Length > 0 Then
                    sdoShapeTag.WaterFlow = Lorvolin.Utilitys.ConvertValue.ToDouble(Me.waterFlowTextBox.Text)
                End If
                ' Indeterminate means mixed values the user left alone; any other state is
                ' written, including the Unchecked state InitRelayBoardCheckBox forces in 海外版
                ' mode.
                If Not _ballValveVarious Or Me.ballvalveCheckBox.CheckState <> CheckState.Indeterminate Then
                    sdoShapeTag.Ballvalve = Me.ballvalveCheckBox.Checked
                End If
                If Not _relayBoardVarious Or Me.relayBoardCheckBox.CheckState <> CheckState.Indeterminate Then
                    sdoShapeTag.RelayBoard = Me.relayBoardCheckBox.Checked
                End If
                '更新時、海外版の場合はpipe、multiheader等は2サイズアップする
                If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _
                    sdoShapeTag.OutItems.Count = 1 AndAlso TypeOf sdoShapeTag.OutItems(0) Is Lorvolin.DocumentObjects.Tube Then
                    ' In 海外版 mode a unit whose only outgoing item is a Tube has that tube sized up
                    ' each time this overload runs, whether or not any field changed.
                    DirectCast(sdoShapeTag.OutItems(0), Lorvolin.DocumentObjects.Tube).SizeUpBySinglePE2()
                End If

                ' 高さの初期化
                If sdoShapeTag.OwnerCollection IsNot Nothing Then
                    ' Every selected unit on a 平面図 system gets the same above-floor height, and
                    ' its collection's ElevationAboveFloor too; no Various flag guards this.
                    If sdoShapeTag.OwnerCollection.TubingSystem.DrawingMode = Lorvolin.DocumentObjects.DrawingModeKeys.平面図 Then
                        sdoShapeTag.HeightAboveFloor = CDbl(Me.aboveFloorTextBox.Text)
                        sdoShapeTag.OwnerCollection.ElevationAboveFloor = CDbl(Me.aboveFloorTextBox.Text)
                    End If
                End If

                'UseBranch
                If sdoShapeTag.MasterDivision.isUseChangeBranchFlg = True Then
                    ' UseBranchType is a system setting, so with several qualifying units it is
                    ' set once per unit, always to the same value.
                    If newBranchRadioButton.Checked Then
                        'new
                        Me._activeSystem.UseBranchType = Lorvolin.DocumentObjects.UseBranchTypes.NewBranch
                    Else
                        Me._activeSystem.UseBranchType = Lorvolin.DocumentObjects.UseBranchTypes.OldBranch
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' 室外機区分コンボボックスの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeDivisionCombobox()
        ' If the active system has no division yet (ID 0) all divisions are candidates; otherwise
        ' only the one whose Key equals the system's ID. Example: with ID 5 only the entry with
        ' Key 5 can appear, even a password-managed one.
        Me.divisionComboBox.Items.Clear()
        For Each items As Object In Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnitDivisions
            Dim item As Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision = DirectCast(items, Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
            If Me._activeSystem.OutdoorUnitDivisionID = 0 Or item.Key = Me._activeSystem.OutdoorUnitDivisionID Then
                Dim isUsable As Boolean = True
                ' Password-managed divisions are hidden outside ManagerMode only while the system
                ' has no division, so a system already using one keeps it in the list.
                If Me._activeSystem.OutdoorUnitDivisionID = 0 AndAlso item.PasswordManegement AndAlso Not Me._document.Properties.ManagerMode Then
                    '管理者モードではない場合、管理用室外機区分以降を無効にする
                    isUsable = False
                End If
                ' Usable(activeSystem) has the final say on each remaining candidate.
                If isUsable AndAlso item.Usable(Me._activeSystem) = True Then Me.divisionComboBox.Items.Add(items)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 室外機型名の初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeoutdoorUnitComboBox()
        Me.outdoorUnitComboBox.Items.Clear()
        ' Runs on each division change; with no division selected the model combo is left empty.
        If Me.divisionComboBox.SelectedItem IsNot Nothing Then
            Dim division As Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision = DirectCast(Me.divisionComboBox.SelectedItem, Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
            For Each items As Object In Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnits
                Dim item As Lorvolin.FixedDataObjects.FixedOutdoorUnit = DirectCast(items, Lorvolin.FixedDataObjects.FixedOutdoorUnit)
                If item.DivisionKey = division.Key Then
                    Dim isUsable As Boolean = True
                    ' For a password-managed division outside ManagerMode only the unit's current
                    ' model is listed, so an existing managed model can be kept but not newly
                    ' chosen.
                    If division.PasswordManegement AndAlso Not Me._document.Properties.ManagerMode AndAlso item IsNot Me._outdoorUnit.Master Then
                        '管理者モードではない場合、パスワード設定されている室外機が設置されていなければ無効にする
                        isUsable = False
                    End If
                    If isUsable Then
                        Me.outdoorUnitComboBox.Items.Add(items)
                    End If
                    ' Selecting the current model fires outdoorUnitComboBox_SelectedIndexChanged,
                    ' which fills the capacity labels and repaints the picture.
                    If item Is Me._outdoorUnit.Master Then
                        Me.outdoorUnitComboBox.SelectedItem = items
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' ユニット番号コンボボックスの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeUnitNumberComboBox()
        Me.unitNumberComboBox.Items.Clear()
        ' Numbers run from 1 to the count of outdoor units in the active system, e.g. 3 units give
        ' 1, 2 and 3; an empty system leaves the combo empty. RefreshOutdoorUnitNumber unboxes
        ' these Integers with DirectCast.
        For count As Integer = 1 To Me._activeSystem.OutdoorUnits.Count
            Me.unitNumberComboBox.Items.Add(count)
        Next
    End Sub

    ''' <summary>
    ''' 角度アップダウンの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeAngleUpDown()
        ' The angle is offered in every drawing mode except 系統図.
        If Me._activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.系統図 Then
            Me.angleGroupBox.Visible = False
        Else
            Me.angleGroupBox.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' 室内・ 外機の高さの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeElevention()
        ' Heights are shown only outside 系統図, and ReflectionInputData writes them only on 平面図.
        If Me._activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.系統図 Then
            Me.elevationGroupBox.Visible = False
        Else
            Me.elevationGroupBox.Visible = True

            ' 高さの初期化
            Me.aboveFloorTextBox.Text = Me._outdoorUnit.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.0"))
            ' Called directly to fill the above-ground box from the above-floor value just set;
            ' the handler ignores its sender and argument.
            aboveFloorTextBox_Validating(Nothing, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' UseBranchの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeUseBranch()
        ' The branch choice is offered only when the active system's division has
        ' isUseChangeBranchFlg set.
        If Me._activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso Me._activeSystem.OutdoorUnitDivision.isUseChangeBranchFlg = True Then
            UseBranchGroupBox.Visible = True

            If Me._activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                ' On 平面図 the elevation box is visible, so the branch box moves below it with an
                ' 8-pixel gap and the form grows to fit. Example: elevation box 60 high and branch
                ' box 50 high move the box down 68 and grow the form by 66.
                Dim topGap As Integer = 8
                UseBranchGroupBox.Top += (elevationGroupBox.Height + topGap)
                Me.Height += (UseBranchGroupBox.Height + (topGap * 2))
            End If
            ' Any other UseBranchType leaves both radio buttons as designed; ReflectionInputData
            ' then stores OldBranch unless newBranchRadioButton is checked.
            Select Case Me._activeSystem.UseBranchType
                Case DocumentObjects.UseBranchTypes.NewBranch
                    newBranchRadioButton.Checked = True
                Case DocumentObjects.UseBranchTypes.OldBranch
                    oldBranchRadioButton.Checked = True
            End Select
        Else
            UseBranchGroupBox.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' 室外機区分コンボボックスの選択結果が変更された時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub divisionComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles divisionComboBox.SelectedIndexChanged
        '室外機型名コンボボックスの初期化
        Call InitializeoutdoorUnitComboBox()
    End Sub

    ''' <summary>
    ''' 室外機型名コンボボックスの選択結果が変更された時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub outdoorUnitComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles outdoorUnitComboBox.SelectedIndexChanged
        ' With no model the horsepower and capacity labels are blanked.
        If Me.outdoorUnitComboBox.SelectedItem Is Nothing Then
            Me.horsePowerValueLabel.Text = ""
            Me.capacityValueLabel.Text = ""
        Else
            Dim outdoorUnit As FixedDataObjects.FixedOutdoorUnit = DirectCast(Me.outdoorUnitComboBox.SelectedItem, FixedDataObjects.FixedOutdoorUnit)
            Me.horsePowerValueLabel.Text = outdoorUnit.HorsePower.ToString("0.0")
            ' Capacity follows the document's cycle: Hz50 shows the 50 Hz cooling value, any other
            ' cycle the 60 Hz one.
            If Me._root.ActiveDocument.Properties.Cycle = DocumentObjects.CycleKeys.Hz50 Then
                Me.capacityValueLabel.Text = outdoorUnit.Cool50Hz.ToString("0.0")
            Else
                Me.capacityValueLabel.Text = outdoorUnit.Cool60Hz.ToString("0.0")
            End If
            ' The unit label moves to the right edge of the value label, so it follows the width
            ' of the number shown.
            Me.capacityUnitLabel.Location = New Point(Me.capacityValueLabel.Right, Me.capacityValueLabel.Top)
        End If
        ' Refresh makes outdoorUnitPictureBox_Paint redraw the picture for the new model.
        Me.outdoorUnitPictureBox.Refresh()
    End Sub

    ''' <summary>
    ''' 事番入力ボックスにキーが入力された時（国内時は２バイト指定）
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub drawingNoText_input(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles drawingNumberTextBox.KeyPress
        ' Only in 国内 mode is the drawing number limited to 16 bytes in Shift_JIS, where full-width
        ' characters count 2 bytes and ASCII 1; backspace always passes.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            If e.KeyChar <> ChrW(Keys.Back) Then
                Dim Temp As String = Me.drawingNumberTextBox.Text & e.KeyChar

                ' The check assumes the new character lands at the end of the text, whatever the
                ' caret position.
                If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(Temp) > 16 Then
                    '入力文字列の半角カナチェックを行い、Trueの場合、以降のステップはスキップする
                    e.Handled = True

                    ' The key is refused and the text cut to the longest leading part that fits.
                    ' Example: 15 ASCII characters plus a full-width key make 17 bytes, so the key
                    ' is refused and the 15 characters remain; text already too long is trimmed on
                    ' the next key.
                    Dim workString As String = ""
                    Dim length As Integer = Temp.Length
                    For index As Integer = length To 1 Step -1
                        workString = Temp.Substring(0, index)
                        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(workString) <= 16 Then
                            Me.drawingNumberTextBox.Text = workString
                            Exit For
                        End If
                    Next index
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' 室外機のイメージを作成する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub outdoorUnitPictureBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles outdoorUnitPictureBox.Paint
        ' Scales the model's image to fit the picture box without distortion and centers it; with
        ' no model the box is only cleared.
        Dim clipRect As Rectangle = Me.outdoorUnitPictureBox.DisplayRectangle
        '描画されていた要素の上に白塗りの矩形を描画する
        e.Graphics.Clear(Me.outdoorUnitPictureBox.BackColor)
        If Me.outdoorUnitComboBox.SelectedItem IsNot Nothing Then
            Dim outdoorUnit As Lorvolin.FixedDataObjects.FixedOutdoorUnit = DirectCast(Me.outdoorUnitComboBox.SelectedItem, Lorvolin.FixedDataObjects.FixedOutdoorUnit)
            Dim image As Image = Me._root.ImageManager.GetImage(outdoorUnit.ImageKey)
            Dim imageRect As Rectangle = New Rectangle
            Dim clipRectAspectRatio As Double = clipRect.Width / clipRect.Height
            ' If the image scaled to full height would be too wide, width is the limit; otherwise
            ' height. Example: box 200x100 and image 400x100 give 100 * 4 = 400 > 200, so the
            ' image is drawn 200x50.
            If clipRect.Height * (image.Width / image.Height) > clipRect.Width Then
                imageRect.Width = clipRect.Width
                imageRect.Height = clipRect.Width * (image.Height / image.Width)
            Else
                imageRect.Height = clipRect.Height
                imageRect.Width = imageRect.Height * (image.Width / image.Height)
            End If
            ' Integer division centers the image; in the example X = 0 and Y = (100 - 50) \ 2 =
            ' 25.
            imageRect.X = (clipRect.Width - imageRect.Width) \ 2
            imageRect.Y = (clipRect.Height - imageRect.Height) \ 2
            e.Graphics.DrawImage(image, imageRect.X, imageRect.Y, imageRect.Width, imageRect.Height)
        End If
    End Sub

    ''' <summary>
    ''' ウィンドウが閉じらrた時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OutdoorUnitProperty_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Saves the dialog's bounds on every close, whether by OK or otherwise.
        Me._root.AppConfig.SetFormBounds(Me)

    End Sub

    ''' <summary>
    ''' Okボタンが押された時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click

        ' OK is refused when models were uniform, or a single unit is edited, and no model is
        ' selected; with mixed models an empty combo means keeping each unit's model.
        If Not _modelNameVarious And Me.outdoorUnitComboBox.SelectedItem Is Nothing Then
            MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_室外機設定, TestResourceOffsetKeys.Message, 0), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Renumbering runs only in 海外版 mode with a uniform, selected unit number, and it changes
        ' the other units of the active system right away, independently of ReflectionInputData.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso Not _unitNumberVarious And Not Me.unitNumberComboBox.SelectedItem Is Nothing Then
            '複数選択されていない場合のみ実行
            Call RefreshOutdoorUnitNumber()
        End If
        ' _angleWork then holds the angle chosen in the dialog; with mixed angles it keeps the
        ' first shape's angle.
        If _angleVarious = False Then
            _angleWork = Convert.ToDouble(Me.angleUpDown.Value)
        End If

        ' DialogResult is set before Close so that a ShowDialog caller receives OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' OutdoorUnitPropertyがロードされた時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OutdoorUnitProperty_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' 室外機の系統内でアクティブシステム内の室外機の番号重複を解消する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshOutdoorUnitNumber()
        ' Renumbers the active system's other outdoor units 1, 2, 3 and so on in their previous
        ' order, skipping the selected number. Example: A = 1, edited B = 2, C = 3 and 1 selected:
        ' A and C are collected, A becomes 2 and C becomes 3.
        Dim unitNumber As Integer = DirectCast(Me.unitNumberComboBox.SelectedItem, Integer)
        ' Keyed by unit Key, so the list is sorted by key, not by number; the loop below finds the
        ' smallest number by scanning.
        Dim sourceOutdoorUnit As New SortedList(Of Integer, Integer)
        For Each outdoorUnit As Lorvolin.DocumentObjects.OutdoorUnit In Me._activeSystem.OutdoorUnits
            ' Units whose number equals the edited unit's current one are left out and keep that
            ' number.
            If outdoorUnit.UnitNumber <> Me._outdoorUnit.UnitNumber Then
                sourceOutdoorUnit.Add(outdoorUnit.Key, outdoorUnit.UnitNumber)
            End If
        Next
        Dim beforeUnitNo As Integer = 0
        While sourceOutdoorUnit.Count > 0
            beforeUnitNo += 1
            ' The counter only grows, so a single skip is enough to keep the selected number free.
            If beforeUnitNo = unitNumber Then   '内機設定によって選択した番号であればスキップする
                beforeUnitNo += 1
            End If
            Dim targetIndex As Integer = 0
            ' Strict < keeps the first, lowest-key entry when two units share a number.
            For i As Integer = 0 To sourceOutdoorUnit.Count - 1
                If sourceOutdoorUnit.Values(i) < sourceOutdoorUnit.Values(targetIndex) Then
                    targetIndex = i
                End If
            Next
            ' The unit is looked up again by its Key and given the next number, then dropped from
            ' the list until none remain.
            Me._activeSystem.OutdoorUnits.Item(sourceOutdoorUnit.Keys().Item(targetIndex)).UnitNumber = beforeUnitNo
            sourceOutdoorUnit.RemoveAt(targetIndex)
        End While


    End Sub

#Region "標準処理"
    ''' <summary>
    ''' フォームを初期化する
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub InitializeForm()
        ' The DesignMode guard keeps the designer from reading _root.
        If Me.DesignMode Then Exit Sub

        '通常使用するコンストラクタにより生成された場合
        Me.Location = New System.Drawing.Point(_root.MainWindow.Location.X + (_root.MainWindow.Width - Me.Size.Width) \ 2, _root.MainWindow.Location.Y + (_root.MainWindow.Height - Me.Size.Height) \ 2)
        _root.AppConfig.SetFormPosInScreen(Me)

    End Sub

    ''' <summary>
    ''' Thisフォームがロードされた時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' _saveSize is set by InitializeOfDialog; without that call it stays an empty Size and no
        ' minimum applies. Restoring the cursor ends the wait cursor both constructors set.
        If Me.DesignMode Then Exit Sub

        '最後に読み込まれた時のダイアログのサイズを保存しておく
        Me.MinimumSize = Me._saveSize
        '通常ではアプリケーションのカーソルを表示する
        Me._root.MainWindow.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Thisフォームが閉じられた時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

    End Sub

    ''' <summary>
    ''' Thisフォームがダイアログとして他のフォームから呼び出される前に初期化処理をする（アクティブドキュメントを対象とする）
    ''' </summary>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog() As Boolean
        ' Works on the active document by passing Nothing to the overload below.
        If Me.DesignMode Then Return False
        Return Me.InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' Thisフォームがダイアログとして表示される前に初期化処理を行う
    ''' </summary>
    ''' <param name="document">初期化対象のドキュメント</param>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(document As Lorvolin.DocumentObjects.Document) As Boolean
        If Me.DesignMode Then Return False
        Dim result As Boolean = False  'ダイアログを表示できる状態であればTrue


        ' Returns False and changes nothing when there is no main window.
        If Me._root.MainWindow IsNot Nothing Then
            Call Me._root.BeginWaitCursor()

            ' A Nothing document falls back to the active one.
            Me._document = document
            If Me._document Is Nothing Then Me._document = Me._root.ActiveDocument

            'ダイアログサイズを保存しておく
            Me._saveSize = Me.Size
            ' The current size becomes the minimum now and is applied again by this_Load.
            Me.MinimumSize = Me.Size
            result = True

        End If

        Return result
    End Function

#End Region

    ''' <summary>
    ''' 入力確定時の地上高さの検証を行い、床面からの高さへ反映
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub aboveGroundTextBox_Validating(sender As Object, e As System.EventArgs) Handles aboveGroundTextBox.Validating
        ' Turns a height above ground into a height above the unit's floor by subtracting that
        ' floor's level. Example: level 3.5 and 5.0 above ground give 1.5; empty text or a non-平面図
        ' system leaves the other box unchanged.
        If Me.aboveGroundTextBox.Text <> "" Then
            Dim curValue As Double = Lorvolin.Utilitys.ConvertValue.ToDouble(Me.aboveGroundTextBox.Text)

            If _outdoorUnit IsNot Nothing AndAlso _document IsNot Nothing Then
                If _document.ActiveSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                    '床面からの高さをセット
                    Dim aboveFloorVal As Double = curValue - _document.Floors.Item(_outdoorUnit.Floor.Key).GetFloorLevel
                    aboveFloorTextBox.Text = aboveFloorVal.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 入力確定時の床面からの高さの検証を行い、地上高さへ反映
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub aboveFloorTextBox_Validating(sender As Object, e As System.EventArgs) Handles aboveFloorTextBox.Validating
        ' The reverse of aboveGroundTextBox_Validating: floor level plus height above floor, e.g.
        ' 3.5 + 1.5 = 5.0. ReflectionInputData stores only the above-floor value.
        If Me.aboveFloorTextBox.Text <> "" Then
            Dim aboveFloorVal As Double = Lorvolin.Utilitys.ConvertValue.ToDouble(Me.aboveFloorTextBox.Text)

            If _outdoorUnit IsNot Nothing AndAlso _document IsNot Nothing Then
                If _document.ActiveSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                    '地上高さに変換
                    Dim aboveGroundVal As Double = _document.Floors.Item(_outdoorUnit.Floor.Key).GetFloorLevel + aboveFloorVal
                    aboveGroundTextBox.Text = aboveGroundVal.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                End If
            End If
        End If
    End Sub

    '*****************************************************************
    ''' <summary>
    ''' テキストボックスへのキーが押されるタイミング　数字 バックスペース のみ許可
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    '*****************************************************************
    Private Sub textBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        '入力キーが数字、BackSpace以外の場合 入力を受け付けない
        If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And (e.KeyChar <> vbBack) And (e.KeyChar <> ".") And (e.KeyChar <> "-") Then
            ' Digits, backspace, '.' and '-' pass in any position and any number of times; text
            ' such as 1.2.3 gets through here and is reset to "0" by textBox_Validating.
            e.Handled = True
        End If

    End Sub

    '*****************************************************************
    ''' <summary>
    ''' テキストボックスの内容チェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    '*****************************************************************
    Private Sub textBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' Parses with Double.TryParse under the current culture; any text it rejects, empty text
        ' included, becomes "0", and validation is never cancelled.
        Dim strValue As String
        Dim value As Double = 0

        strValue = DirectCast(sender, System.Windows.Forms.TextBox).Text

        '文字列が０時 
        If Not Double.TryParse(strValue, value) Then
            DirectCast(sender, System.Windows.Forms.TextBox).Text = "0"
        End If

    End Sub


    ''' <summary>
    ''' リレー基板の初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitRelayBoardCheckBox()
        ' Runs last in both constructors, so in 海外版 mode it overrides the loaded value: the box is
        ' hidden and forced unchecked, which also clears an indeterminate state, and both
        ' ReflectionInputData overloads then write False.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            relayBoardCheckBox.Checked = False
            relayBoardCheckBox.Visible = False
        Else
            relayBoardCheckBox.Visible = True
        End If
    End Sub

End Class
End Namespace

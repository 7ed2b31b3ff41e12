' Builds or edits one indoor unit row (floor, room, unit type, model or capacity requirements, and
' temperature conditions) as an EquipmentSelectionIndoorUnit. The add constructor fills the
' controls with defaults, and each OK click creates a new row, hands it to the indoor units page
' and leaves the dialog open for the next entry. The edit constructor loads an existing row, and
' OK builds a replacement row, exposes it through RowData and closes with DialogResult.OK. Floor,
' room, type and model lists come from the parent wizard, and choosing another type rebuilds the
' model list.
Imports System.ComponentModel

Namespace DialogObjects
Public Class CreateIndoorUnitDialog
#Region "Declarations"
    Public Enum EditModeType
        Add
        Edit
    End Enum
#End Region
#Region "Private Members"
    Private _parentForm As WizardMainDialog
    ''' <summary>
    ''' Models for the currently selected unit type, replaced whenever the type changes and attached
    ''' to the row built on OK.
    ''' </summary>
    Private _indoorUnitModelList As SortedList
    ''' <summary>
    ''' Set only by the add constructor, and used only when _mode is Add.
    ''' </summary>
    Private _wizardIndoorUnitsPage As WizardIndoorUnitsPage
    ''' <summary>
    ''' Decides what OK does: Add keeps the dialog open, Edit closes it.
    ''' </summary>
    Private _mode As EditModeType
    Private _rowData As EquipmentSelectionIndoorUnit
#End Region
#Region "Public Property"
    ''' <summary>
    ''' In edit mode this holds the row built by the last OK click, not the one passed in, so
    ''' callers should read it after DialogResult.OK.
    ''' </summary>
    Public ReadOnly Property RowData As EquipmentSelectionIndoorUnit
        Get
            Return _rowData
        End Get
    End Property
#End Region
#Region "Constructore"
    ''' <summary>
    ''' 新規作成モード用コンストラクタ
    ''' </summary>
    ''' <param name="parentForm"></param>
    ''' <param name="defaultUnitName"></param>
    ''' <param name="wizardIndoorUnitsPage"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentForm As WizardMainDialog, ByVal defaultUnitName As String, ByVal wizardIndoorUnitsPage As WizardIndoorUnitsPage)
        'デザイナ初期化
        InitializeComponent()
        _parentForm = parentForm
        _wizardIndoorUnitsPage = wizardIndoorUnitsPage
        ' Calling only one initializer per constructor means the KeyPress and Validating handlers
        ' are attached exactly once.
        InitializeControl(defaultUnitName)
    End Sub
    ''' <summary>
    ''' 一覧から編集起動用コンストラクタ
    ''' </summary>
    ''' <param name="parentForm"></param>
    ''' <param name="rowData"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentForm As WizardMainDialog, ByVal rowData As EquipmentSelectionIndoorUnit)
        InitializeComponent()
        _parentForm = parentForm
        _rowData = rowData
        InitializeControl(rowData)
    End Sub
#End Region
#Region "Initialize"
    ''' <summary>
    ''' コントロールの初期化（新規作成）
    ''' </summary>
    ''' <param name="defaultUnitName"></param>
    ''' <remarks></remarks>
    Private Sub InitializeControl(ByVal defaultUnitName As String)
        _mode = EditModeType.Add
        UnitNameTextBox.Text = defaultUnitName
        If (_parentForm.FloorMode = FloorModeType.Multiple) Then
            ' 複数階の場合は、フロア名称の選択可
            For Each _floor As DocumentObjects.Floor In _parentForm.Document.Floors
                FloorComboBox.Items.Add(_floor.FloorName)
            Next
            ' Requires at least one floor in the document, otherwise setting index 0 throws.
            FloorComboBox.SelectedIndex = 0
        Else
            FloorComboBox.Enabled = False
        End If
        ' 部屋名コンボボックス初期化
        For Each roomName As String In _parentForm.RoomNameList.Values
            RoomNameComboBox.Items.Add(roomName)
        Next
        ' Requires at least one room name in the parent's list, for the same reason.
        RoomNameComboBox.SelectedIndex = 0
        ' Starts in manual mode, so only the model list is editable and the capacity group is
        ' disabled below.
        ManualSelectionCheckBox.Checked = True
        IndoorUnitTypeComboBox.Enabled = True
        ModelComboBox.Enabled = True
        ' Selecting index 0 of the type list raises SelectedIndexChanged, which already fills the
        ' model list; the explicit call after it rebuilds it for the same type.
        InitializeIndoorUnitTypeComboBox()
        InitializeModelComboBox()
        ' Default conditions and capacities are formatted with one decimal and passed through
        ' ConvertFormat before display.
        CoolingDBTextBox.Text = PpgGlobalModule.ConvertFormat(27.0.ToString("0.0"))
        HeatingDBTextBox.Text = PpgGlobalModule.ConvertFormat(20.0.ToString("0.0"))
        WBTextBox.Text = PpgGlobalModule.ConvertFormat(19.0.ToString("0.0"))
        RequirementsOfCapacityGroupBox.Enabled = False
        RatedCapacityTextBox.Text = PpgGlobalModule.ConvertFormat(2.2.ToString("0.0"))
        SensibleCapacityTextBox.Text = PpgGlobalModule.ConvertFormat(2.2.ToString("0.0"))
        HeatingCapacityTextBox.Text = PpgGlobalModule.ConvertFormat(2.5.ToString("0.0"))

        ' 入力チェックを設定
        AddHandler CoolingDBTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler HeatingDBTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler WBTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler RatedCapacityTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler SensibleCapacityTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler HeatingCapacityTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler CoolingDBTextBox.Validating, AddressOf textBox_Validating
        AddHandler HeatingDBTextBox.Validating, AddressOf textBox_Validating
        AddHandler WBTextBox.Validating, AddressOf textBox_Validating
        AddHandler RatedCapacityTextBox.Validating, AddressOf textBox_Validating
        AddHandler SensibleCapacityTextBox.Validating, AddressOf textBox_Validating
        AddHandler HeatingCapacityTextBox.Validating, AddressOf textBox_Validating

        '言語表示
        Me.Text = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_室内機作成, 1)                       'title
        OKButton.Text = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_室内機作成, 20)                'ok
        CloseButton.Text = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_室内機作成, 21)             'cancel
    End Sub
    ''' <summary>
    ''' コントロールの初期化（一覧から編集起動）
    ''' </summary>
    ''' <param name="rowData"></param>
    ''' <remarks></remarks>
    Private Sub InitializeControl(ByVal rowData As EquipmentSelectionIndoorUnit)
        _mode = EditModeType.Edit
        UnitNameTextBox.Text = rowData.UnitName
        If (_parentForm.FloorMode = FloorModeType.Multiple) Then
            ' 複数階の場合は、フロア名称の選択可
            For Each _floor As DocumentObjects.Floor In _parentForm.Document.Floors
                FloorComboBox.Items.Add(_floor.FloorName)
            Next
            ' Restores the stored floor position, which only lines up if the document's floors are
            ' still in the same order.
            FloorComboBox.SelectedIndex = rowData.FloorSelectedIndex
        Else
            FloorComboBox.Enabled = False
        End If
        ' 部屋名コンボボックス初期化
        For Each roomName As String In _parentForm.RoomNameList.Values
            RoomNameComboBox.Items.Add(roomName)
            ' Selects the position of the matching name; if several match, the last wins, and if
            ' none match the room box keeps no selection.
            If roomName = rowData.RoomName Then
                RoomNameComboBox.SelectedIndex = RoomNameComboBox.Items.Count - 1
            End If
        Next
        IndoorUnitTypeComboBox.Enabled = True
        ' The enable states are set directly rather than left to CheckedChanged, because assigning
        ' Checked only raises that event when the value actually changes.
        If rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード Then
            ManualSelectionCheckBox.Checked = True
            ModelComboBox.Enabled = True
            RequirementsOfCapacityGroupBox.Enabled = False
        Else
            ManualSelectionCheckBox.Checked = False
            ModelComboBox.Enabled = False
            RequirementsOfCapacityGroupBox.Enabled = True
        End If
        InitializeIndoorUnitTypeComboBox()
        ' The stored type index must be set before the model list is built, since
        ' InitializeModelComboBox reads the models for the selected type.
        IndoorUnitTypeComboBox.SelectedIndex = rowData.typeindex
        InitializeModelComboBox()
        ' ModelIndex is stored one-based, so a stored 3 selects the third entry (index 2); an
        ' auto-selected row stores 0, giving -1 and no model selected.
        ModelComboBox.SelectedIndex = rowData.ModelIndex - 1
        CoolingDBTextBox.Text = rowData.CoolingDB.ToString("0.0")
        HeatingDBTextBox.Text = rowData.HeatingDB.ToString("0.0")
        WBTextBox.Text = rowData.CoolingWB.ToString("0.0")
        RatedCapacityTextBox.Text = rowData.Rated.ToString("0.0")
        SensibleCapacityTextBox.Text = rowData.Sencible.ToString("0.0")
        HeatingCapacityTextBox.Text = rowData.Heating.ToString("0.0")

        ' 入力チェックを設定
        AddHandler CoolingDBTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler HeatingDBTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler WBTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler RatedCapacityTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler SensibleCapacityTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler HeatingCapacityTextBox.KeyPress, AddressOf textBox_KeyPress
        AddHandler CoolingDBTextBox.Validating, AddressOf textBox_Validating
        AddHandler HeatingDBTextBox.Validating, AddressOf textBox_Validating
        AddHandler WBTextBox.Validating, AddressOf textBox_Validating
        AddHandler RatedCapacityTextBox.Validating, AddressOf textBox_Validating
        AddHandler SensibleCapacityTextBox.Validating, AddressOf textBox_Validating
        AddHandler HeatingCapacityTextBox.Validating, AddressOf textBox_Validating

        '言語表示
        Me.Text = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_室内機作成, 2)                       'title
        OKButton.Text = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_室内機作成, 22)                'ok
        CloseButton.Text = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_室内機作成, 23)             'cancel
    End Sub
#End Region
#Region "Private Members"
    ''' <summary>
    ''' 機種区分コンボボックス初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeIndoorUnitTypeComboBox()
        For Each indoorUnitDivision As FixedDataObjects.FixedIndoorUnitDivision In _parentForm.IndoorUnitDivisionList.Values
            IndoorUnitTypeComboBox.Items.Add(indoorUnitDivision)
        Next
        IndoorUnitTypeComboBox.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' 機種一覧の更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeModelComboBox()

        ModelComboBox.Items.Clear()

        ' Items hold FixedIndoorUnitDivision objects, so the combo shows each one through its own
        ' text while the object itself is passed to GetIndoorUnitModel.
        If TypeOf IndoorUnitTypeComboBox.Items(IndoorUnitTypeComboBox.SelectedIndex) Is FixedDataObjects.FixedIndoorUnitDivision Then
            Dim fixedIndoorUnitDivision As FixedDataObjects.FixedIndoorUnitDivision = DirectCast(IndoorUnitTypeComboBox.Items(IndoorUnitTypeComboBox.SelectedIndex), FixedDataObjects.FixedIndoorUnitDivision)
            ' 機種区分から該当機種一覧を取得
            _indoorUnitModelList = New SortedList
            _indoorUnitModelList = _parentForm.GetIndoorUnitModel(fixedIndoorUnitDivision)
            For Each iu As Object In _indoorUnitModelList.Values
                ' Entries that are not FixedIndoorUnit are skipped, so combo positions can differ
                ' from positions in _indoorUnitModelList when such entries exist.
                If TypeOf iu Is FixedDataObjects.FixedIndoorUnit Then '念のため
                    Dim fixedIndoorUnit As FixedDataObjects.FixedIndoorUnit = DirectCast(iu, FixedDataObjects.FixedIndoorUnit)
                    ModelComboBox.Items.Add(fixedIndoorUnit)
                End If
            Next
            ' 機種一覧の選択
            If ModelComboBox.Items.Count > 0 Then
                ModelComboBox.SelectedIndex = 0
            End If
        End If
    End Sub
#End Region
#Region "Control Access"
    ''' <summary>
    ''' 数値入力チェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub textBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Allows digits, backspace, '.' and '-' anywhere in the text, so strings like "1.2.3" or
        ' "--" can still be typed; the Validating handler catches those.
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack And
        e.KeyChar <> "." And e.KeyChar <> "-" Then
            ' Marking the key handled stops the character from reaching the text box.
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' 数値入力チェック（数値でない場合は0を設定）
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub textBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim dummy As Double = 0
        ' e.Cancel is never set, so focus always moves on; text that does not parse as a Double,
        ' such as "-" or "1.2.3", is replaced with "0".
        If Double.TryParse(CType(sender, TextBox).Text, dummy) Then
        Else
            CType(sender, TextBox).Text = "0"
        End If
    End Sub
#End Region
#Region "Events"
    ''' <summary>
    ''' 機器区分変更イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub IndoorUnitTypeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IndoorUnitTypeComboBox.SelectedIndexChanged
        ' 機器名一覧更新
        InitializeModelComboBox()
    End Sub
    ''' <summary>
    ''' チェックボックス変更イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ManualSelectionCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ManualSelectionCheckBox.CheckedChanged
        ' Manual selection means choosing a model directly; otherwise the model is left to
        ' automatic selection and the capacity requirements become editable.
        If ManualSelectionCheckBox.Checked Then
            ModelComboBox.Enabled = True
            RequirementsOfCapacityGroupBox.Enabled = False
        Else
            ModelComboBox.Enabled = False
            RequirementsOfCapacityGroupBox.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' OKボタン押下イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        ' 入力値を元にクラスを生成
        _rowData = New EquipmentSelectionIndoorUnit
        _rowData.UnitName = UnitNameTextBox.Text
        If _parentForm.FloorMode = FloorModeType.Multiple Then
            ' In single-floor mode the floor index is left at the new object's default value.
            _rowData.FloorSelectedIndex = FloorComboBox.SelectedIndex
        End If
        _rowData.RoomName = RoomNameComboBox.Text
        _rowData.TypeList = _parentForm.IndoorUnitDivisionList
        _rowData.typeindex = IndoorUnitTypeComboBox.SelectedIndex
        If ManualSelectionCheckBox.Checked Then
            ' マニュアルの場合
            _rowData.ModelList = _indoorUnitModelList
            ' Stored one-based, so the first model (index 0) is saved as 1 and an empty selection
            ' (-1) as 0.
            _rowData.ModelIndex = ModelComboBox.SelectedIndex + 1
            ' Manual rows keep no capacity requirements, so all three are zeroed.
            _rowData.Rated = 0
            _rowData.Sencible = 0
            _rowData.Heating = 0
            _rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード
        Else
            ' 自動選定の場合
            _rowData.ModelList = _indoorUnitModelList
            ' Zero marks that no model is picked by hand in automatic selection mode.
            _rowData.ModelIndex = 0
            ' CDbl relies on the Validating handler having left parseable text in the box.
            _rowData.Rated = CDbl(RatedCapacityTextBox.Text)
            _rowData.Sencible = CDbl(SensibleCapacityTextBox.Text)
            _rowData.Heating = CDbl(HeatingCapacityTextBox.Text)
            _rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.自動選定モード
        End If
        _rowData.CoolingDB = CDbl(CoolingDBTextBox.Text)
        _rowData.CoolingWB = CDbl(WBTextBox.Text)
        _rowData.HeatingDB = CDbl(HeatingDBTextBox.Text)

        If _mode = EditModeType.Add Then
            ' 新規作成モードの場合はそのまま継続（追加）
            _wizardIndoorUnitsPage.AddIndoorUnitDataRow(_rowData)
            ' The form stays open for the next entry, with the unit name replaced by the result of
            ' NumberIncrement.
            UnitNameTextBox.Text = Utilitys.TextTools.NumberIncrement(UnitNameTextBox.Text)
        Else
            ' 一覧から選択された編集の場合は、画面を閉じる
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Cancelボタン押下
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        ' Add mode may already have handed rows to the page, so Cancel only ends the dialog and
        ' does not undo those additions.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' 部屋名入力チェックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RoomNameComboBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RoomNameComboBox.Validating
        ' A name typed in the combo that is not yet known is added to the parent's shared list, so
        ' later dialogs offer it as well.
        If (RoomNameComboBox.Text <> "") Then
            If _parentForm.RoomNameList.ContainsValue(RoomNameComboBox.Text) = False Then
                ' 新規追加
                _parentForm.RoomNameList.Add(_parentForm.RoomNameList.Count, RoomNameComboBox.Text)
                ' The combo is rebuilt from the shared list so its positions match the list's
                ' order again.
                RoomNameComboBox.Items.Clear()
                For Each currentVal As String In _parentForm.RoomNameList.Values
                    RoomNameComboBox.Items.Add(currentVal)
                Next
                RoomNameComboBox.SelectedIndex = RoomNameComboBox.Items.Count - 1
            Else
                ' すでに存在する部屋名
                ' 選択中の部屋名を選択しなおす
                Dim index As Integer = 0
                ' Walks the list in display order to find the typed name's position and selects
                ' it, so the text matches an item exactly.
                For Each currentVal As String In _parentForm.RoomNameList.Values
                    If RoomNameComboBox.Text = currentVal Then
                        RoomNameComboBox.SelectedIndex = index
                        Exit For
                    End If
                    index += 1
                Next
            End If
        Else
            ' 空白は先頭を選択する
            RoomNameComboBox.SelectedIndex = 0
        End If
    End Sub
#End Region
End Class
End Namespace
